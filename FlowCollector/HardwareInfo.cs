/*
 * Reads machine identifiers through WMI: the product UUID, a logical disk's volume serial number,
 * the MAC address of an IP-enabled adapter and the BIOS serial number, falling back to empty or
 * null when WMI has no matching instance.
 */
using System.Management;

internal sealed class HardwareInfo
{
    public static string GetMachineUuid()
    {
        return ReadProductUuid();
    }

    public static string ReadWmiProperty(string drive)
    {
        // drive is a bare letter: "C" queries device ID "C:".
        ManagementObject disk = new ManagementObject(string.Format("win32_logicaldisk.deviceid=\"{0}:\"", drive));
        disk.Get();
        return disk["VolumeSerialNumber"].ToString();
    }

    public static string GetIpEnabledMacAddress()
    {
        ManagementClass adapters = new ManagementClass("Win32_NetworkAdapterConfiguration");
        ManagementObjectCollection instances = adapters.GetInstances();
        string mac = null;
        foreach (ManagementObject adapter in instances)
        {
            // Returns the MAC address of the first adapter whose IPEnabled is true, disposing each
            // adapter it inspects; returns string.Empty when no adapter qualifies.
            if ((bool)adapter["IPEnabled"])
            {
                mac = adapter["MacAddress"].ToString();
                adapter.Dispose();
                return mac;
            }
            adapter.Dispose();
        }
        return string.Empty;
    }

    public static string GetSystemSerialNumber()
    {
        string serial = null;
        ManagementObjectSearcher searcher = new ManagementObjectSearcher("SELECT SerialNumber FROM Win32_BIOS");
        // Only the first BIOS instance is looked at. A null serial falls back to drive C's volume
        // serial, and with no instances the result stays null.
        foreach (ManagementObject item in searcher.Get())
        {
            if (item["SerialNumber"] != null)
            {
                serial = item["SerialNumber"].ToString();
                break;
            }
            serial = ReadWmiProperty("C");
            break;
        }
        return serial;
    }

    public static string ReadProductUuid()
    {
        ManagementClass products = new ManagementClass("Win32_ComputerSystemProduct");
        ManagementObjectCollection instances = products.GetInstances();
        string uuid = null;
        // Returns the UUID of the first instance only, or string.Empty when the class has none.
        foreach (ManagementObject product in instances)
        {
            uuid = product.Properties["UUID"].Value.ToString();
            product.Dispose();
            return uuid;
        }
        return string.Empty;
    }
}
