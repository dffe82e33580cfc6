/// <summary>
/// The constructor always sets IsBlocked to false and ignores isOutgoing.
/// </summary>
public struct Ipv4Address
{
    public uint Address;
    public int Port;
    public int Timeout;
    public bool IsBlocked;

    public Ipv4Address(uint addr, int hash2, int hash3, bool isOutgoing)
    {
        Address = addr;
        Port = hash2;
        Timeout = hash3;
        IsBlocked = false;
    }

    public override string ToString()
    {
        // The text is the address prefixed with "*".
        return "*" + AddressHelpers.IPv4ToString(Address);
    }
}
