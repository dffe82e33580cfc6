// Stand-in for WMI's System.Management (Mono's throws NotImplementedException): the classes and
// members that HardwareInfo calls, answering from this machine (/sys/class/dmi/id, the network
// interfaces, the root file system).
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Net.NetworkInformation;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;

[assembly: AssemblyVersion("4.0.0.0")]

namespace System.Management
{
    public class ManagementException : SystemException
    {
        internal ManagementException(string message) : base(message) { }
    }

    public class PropertyData
    {
        internal PropertyData(object value) { Value = value; }
        public object Value { get; }
    }

    public class PropertyDataCollection
    {
        private readonly IDictionary<string, object> m_Values;
        internal PropertyDataCollection(IDictionary<string, object> values) { m_Values = values; }

        public PropertyData this[string name] =>
            m_Values.TryGetValue(name, out object value) ? new PropertyData(value) : throw new ManagementException("Not found");
    }

    public class ManagementObject : IDisposable
    {
        private readonly string m_Path;
        private IDictionary<string, object> m_Values;

        public ManagementObject(string path) { m_Path = path; }
        internal ManagementObject(IDictionary<string, object> values) { m_Values = values; }

        // Binds a path "Class.Key=\"value\"" to the one instance whose key has that value.
        public void Get()
        {
            // Only a path naming one class, one key and a quoted value is accepted in this stub;
            // WMI also takes namespaced paths and paths with several keys.
            Match m = Regex.Match(m_Path ?? "", "^(\\w+)\\.(\\w+)=\"(.*)\"$");
            if (!m.Success) throw new ManagementException("Invalid object path");
            m_Values = Wmi.Instances(m.Groups[1].Value).FirstOrDefault(i =>
                i.TryGetValue(m.Groups[2].Value, out object key) && string.Equals(key as string, m.Groups[3].Value, StringComparison.OrdinalIgnoreCase))
                ?? throw new ManagementException("Not found");
        }

        public PropertyDataCollection Properties
        {
            get { if (m_Values == null) Get(); return new PropertyDataCollection(m_Values); }
        }

        public object this[string propertyName] => Properties[propertyName].Value;

        public void Dispose() { }
    }

    public class ManagementClass : ManagementObject
    {
        private readonly string m_ClassName;
        public ManagementClass(string path) : base(path) { m_ClassName = path; }

        public ManagementObjectCollection GetInstances() => new ManagementObjectCollection(Wmi.Instances(m_ClassName));
    }

    public class ManagementObjectCollection : IEnumerable, IDisposable
    {
        private readonly List<ManagementObject> m_Items;
        internal ManagementObjectCollection(IEnumerable<IDictionary<string, object>> items) { m_Items = items.Select(i => new ManagementObject(i)).ToList(); }

        public IEnumerator GetEnumerator() => m_Items.GetEnumerator();
        public void Dispose() { }
    }

    public class ManagementObjectSearcher
    {
        private readonly string m_Query;
        public ManagementObjectSearcher(string queryString) { m_Query = queryString; }

        // "SELECT a, b FROM Class": the class's instances with the selected properties alone.
        public ManagementObjectCollection Get()
        {
            Match m = Regex.Match(m_Query ?? "", "^\\s*select\\s+(.+?)\\s+from\\s+(\\w+)\\s*$", RegexOptions.IgnoreCase);
            if (!m.Success) throw new ManagementException("Invalid query");
            string[] names = m.Groups[1].Value.Split(',').Select(n => n.Trim()).ToArray();
            IEnumerable<IDictionary<string, object>> instances = Wmi.Instances(m.Groups[2].Value);
            // Only the bare "SELECT list FROM class" form is understood here, so a WHERE clause or
            // any other WQL makes Get throw, whereas WMI evaluates full WQL.
            if (names[0] != "*")
                instances = instances.Select(i => (IDictionary<string, object>)names.ToDictionary(n => n,
                    n => i.TryGetValue(n, out object v) ? v : throw new ManagementException("Invalid query"), StringComparer.OrdinalIgnoreCase));
            return new ManagementObjectCollection(instances);
        }
    }

    // The WMI classes that are queried, read from this machine.
    internal static class Wmi
    {
        internal static IEnumerable<IDictionary<string, object>> Instances(string className)
        {
            switch (className.ToLowerInvariant())
            {
                case "win32_bios":
                    return new[] { Props("SerialNumber", Dmi("product_serial")) };
                case "win32_computersystemproduct":
                    return new[] { Props("UUID", Dmi("product_uuid") ?? MachineId() ?? string.Empty) };
                // Only one disk instance is returned, so no other mounted file system is listed,
                // unlike WMI, which returns one instance per logical disk.
                case "win32_logicaldisk":
                    // The root file system is drive C:, its file system id the volume serial.
                    return new[] { Props("DeviceID", "C:", "VolumeSerialNumber", VolumeSerial("/")) };
                case "win32_networkadapterconfiguration":
                    return NetworkInterface.GetAllNetworkInterfaces()
                        .Where(n => n.NetworkInterfaceType != NetworkInterfaceType.Loopback)
                        .Select(n => Props("IPEnabled", n.OperationalStatus == OperationalStatus.Up && n.GetIPProperties().UnicastAddresses.Count > 0,
                            "MacAddress", Mac(n.GetPhysicalAddress())))
                        .ToList();
                // Only these four classes answer in this stub, and any other class name throws,
                // where WMI serves every class in its namespace.
                default:
                    throw new ManagementException("Invalid class");
            }
        }

        private static IDictionary<string, object> Props(params object[] pairs)
        {
            var d = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            for (int i = 0; i < pairs.Length; i += 2) d[(string)pairs[i]] = pairs[i + 1];
            return d;
        }

        private static string Dmi(string name)
        {
            try
            {
                string text = IO.File.ReadAllText("/sys/class/dmi/id/" + name).Trim();
                return text.Length > 0 ? text : null;
            }
            catch (Exception) { return null; }
        }

        // The system's machine id (32 hex digits) in UUID form, for machines without DMI.
        private static string MachineId()
        {
            try { return Guid.ParseExact(IO.File.ReadAllText("/etc/machine-id").Trim(), "N").ToString().ToUpperInvariant(); }
            catch (Exception) { return null; }
        }

        private static string Mac(PhysicalAddress address)
        {
            byte[] bytes = address.GetAddressBytes();
            return bytes.Length == 0 ? null : string.Join(":", bytes.Select(b => b.ToString("X2")));
        }

        [DllImport("libc", SetLastError = true)]
        private static extern int statvfs(string path, long[] buffer);

        private static string VolumeSerial(string path)
        {
            // struct statvfs (LP64): f_bsize, f_frsize, f_blocks, f_bfree, f_bavail, f_files, f_ffree, f_favail, f_fsid, ...
            var buffer = new long[16];
            if (statvfs(path, buffer) != 0) throw new ManagementException("Not found");
            return ((uint)buffer[8]).ToString("X8");
        }
    }
}
