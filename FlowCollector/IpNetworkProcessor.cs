using System;

/// <summary>IPv4 text and ranges as numbers (a.b.c.d is a&lt;&lt;24 | b&lt;&lt;16 | c&lt;&lt;8 | d).</summary>
public static class IpNetworkProcessor
{
    public static long IP2Int(string address) => AddressHelpers.StringToIPV4(address);

    public static string Long2IP(long address) => AddressHelpers.IPv4ToString((uint)address);

    /// <summary>"a.b.c.d/n" as its first and last address.</summary>
    public static void CIRDNetworkToIpRange(string network, out uint from, out uint to)
    {
        string[] parts = network.Split('/');
        int bits = int.Parse(parts[1]);
        uint mask = bits == 0 ? 0 : uint.MaxValue << (32 - bits);
        from = AddressHelpers.StringToIPV4(parts[0]) & mask;
        to = from | ~mask;
    }
}
