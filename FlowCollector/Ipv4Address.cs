/// <summary>
/// IPv4 address with port, timeout and block flag; the constructor ignores isOutgoing and clears
/// IsBlocked, and ToString prefixes "*".
/// </summary>
public struct Ipv4Address
{
    public uint Address;
    public int Port;
    public int Timeout;
    public bool IsBlocked;

    public Ipv4Address(uint addr, int port, int timeout, bool isOutgoing)
    {
        Address = addr;
        Port = port;
        Timeout = timeout;
        IsBlocked = false;
    }

    public override string ToString()
    {
        return "*" + AddressHelpers.IPv4ToString(Address);
    }
}
