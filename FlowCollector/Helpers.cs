using System;
using System.IO;
using System.Net;
using System.Text;

/// <summary>Folder helpers.</summary>
public static class PathHelpers
{
    /// <summary>Creates the folder when absent; false when it cannot be had.</summary>
    public static bool EnsurePathExists(string path)
    {
        try
        {
            Directory.CreateDirectory(path);
            return true;
        }
        catch
        {
            return false;
        }
    }
}

/// <summary>IPv4 addresses as numbers: a.b.c.d is a&lt;&lt;24 | b&lt;&lt;16 | c&lt;&lt;8 | d.</summary>
public static class AddressHelpers
{
    public static string IPv4ToString(uint address)
    {
        return string.Format("{0}.{1}.{2}.{3}", address >> 24, (address >> 16) & 255, (address >> 8) & 255, address & 255);
    }

    public static uint StringToIPV4(string address)
    {
        return (uint)NetworkConverter.ToUInt64(IPAddress.Parse(address).GetAddressBytes());
    }

    /// <summary>From IPAddress.Address, which holds the address bytes in memory order.</summary>
    public static uint AddressToUInt(long address)
    {
        return (uint)NetworkConverter.ToUInt64(BitConverter.GetBytes((uint)address));
    }
}

/// <summary>Conversions between numbers and bytes.</summary>
public static class NetworkConverter
{
    /// <summary>Big-endian bytes (network order) as a number; 0 for null.</summary>
    public static ulong ToUInt64(byte[] value)
    {
        ulong result = 0;
        if (value != null)
            foreach (byte b in value)
                result = result << 8 | b;
        return result;
    }

    /// <summary>Eight bytes in network order.</summary>
    public static byte[] GetBytes(ulong value)
    {
        byte[] result = new byte[8];
        for (int i = 7; i >= 0; i--, value >>= 8)
            result[i] = (byte)value;
        return result;
    }

    /// <summary>The int that the bytes make in this machine's order, as BitConverter wrote them.</summary>
    public static int BytesToInt32(byte[] value)
    {
        return BitConverter.ToInt32(value, 0);
    }

    /// <summary>The bytes as hex text, e.g. a MAC address "001122AABBCC"; null for null.</summary>
    public static string GetHexString(byte[] value)
    {
        return value == null ? null : BitConverter.ToString(value).Replace("-", string.Empty);
    }
}
