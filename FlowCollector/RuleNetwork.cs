/*
 * Represents an inclusive range of IP addresses held as two longs, with an optional description.
 * The bounds can come from numbers, from two address strings or from one network string, each
 * converted through IpNetworkProcessor. Contains tests membership, CompareTo orders ranges by
 * their start only, and ToString formats both bounds as addresses.
 */
using System;

[Serializable]
public sealed class RuleNetwork : IComparable
{
  private long fromIp;
  private long toIp;
  private string description;

  public RuleNetwork(long fromIp, long toIp)
  {
    this.fromIp = fromIp;
    this.toIp = toIp;
  }

  public RuleNetwork(string strFromIp, string strToIp)
  {
    this.fromIp = IpNetworkProcessor.IP2Int(strFromIp);
    this.toIp = IpNetworkProcessor.IP2Int(strToIp);
  }

  public RuleNetwork(string iPNetwork)
  {
    uint from;
    uint to;
    // The network string yields unsigned bounds, which are widened to long without changing their
    // value.
    IpNetworkProcessor.CIRDNetworkToIpRange(iPNetwork, out from, out to);
    this.fromIp = from;
    this.toIp = to;
  }

  public long GetFromIp() => this.fromIp;

  public void SetFromIp(long value) => this.fromIp = value;

  public long GetToIp() => this.toIp;

  public void SetToIp(long value) => this.toIp = value;

  public string GetDescription() => this.description;

  public void SetDescription(string value) => this.description = value;

  /// <summary>
  /// Both bounds are inclusive: with from 10 and to 20, the values 10 and 20 return true and 9 and
  /// 21 return false. If from is greater than to, nothing matches.
  /// </summary>
  public bool Contains(long value)
  {
    if (value < this.fromIp)
      return false;
    return value <= this.toIp;
  }

  public override string ToString()
  {
    // The format string is fetched from StringCache by id and receives the start address and then
    // the end address.
    string format = StringCache.GetString(888337845);
    return string.Format(format, IpNetworkProcessor.Long2IP(this.fromIp), IpNetworkProcessor.Long2IP(this.toIp));
  }

  public int CompareTo(object obj)
  {
    // Throws InvalidCastException for any other type and NullReferenceException for null. Equal
    // starts compare as 0.
    RuleNetwork other = (RuleNetwork) obj;
    return this.fromIp.CompareTo(other.GetFromIp());
  }
}
