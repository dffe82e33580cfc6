/// <summary>
/// Pairs an address and port as a key; equality and hashing combine both fields.
/// </summary>
public struct EndpointKey
{
	public uint IpAddress;

	public int Port;

	public override int GetHashCode()
	{
		return this.IpAddress.GetHashCode() ^ this.Port.GetHashCode();
	}

	public override bool Equals(object obj)
	{
		EndpointKey other = (EndpointKey)obj;
		return other.IpAddress == this.IpAddress && other.Port == this.Port;
	}
}
