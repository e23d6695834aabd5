// Stand-in for WMI (System.Management) on machines that have no WMI service, such as Linux under
// Mono, whose System.Management throws NotImplementedException. It holds only what
// Registration.GetSysInfo calls and answers the classes it queries from this machine's own data.
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace System.Management
{
    public class SelectQuery
    {
        public SelectQuery(string className)
        {
            ClassName = className;
        }

        public string ClassName { get; }
    }

    public class ManagementObjectSearcher
    {
        private readonly SelectQuery query;

        public ManagementObjectSearcher(SelectQuery query)
        {
            this.query = query;
        }

        public ManagementObjectCollection Get()
        {
            return new ManagementObjectCollection(MachineData.Instances(query.ClassName));
        }
    }

    public class ManagementClass
    {
        private readonly string className;

        public ManagementClass(string className)
        {
            this.className = className;
        }

        public ManagementObjectCollection GetInstances()
        {
            return new ManagementObjectCollection(MachineData.Instances(className));
        }
    }

    public class ManagementObjectCollection : IEnumerable
    {
        private readonly List<ManagementObject> objects;

        internal ManagementObjectCollection(List<ManagementObject> objects)
        {
            this.objects = objects;
        }

        public IEnumerator GetEnumerator()
        {
            return objects.GetEnumerator();
        }
    }

    public class ManagementObject : IDisposable
    {
        private readonly string path;
        private Dictionary<string, object> properties;

        internal ManagementObject(Dictionary<string, object> properties)
        {
            this.properties = properties;
        }

        public ManagementObject(string path)
        {
            this.path = path;
        }

        public object this[string propertyName]
        {
            get
            {
                object value;
                // An unknown property gives null in this stub, while System.Management's indexer
                // throws a ManagementException.
                return properties != null && properties.TryGetValue(propertyName, out value) ? value : null;
            }
        }

        // Binds the object to the instance its path names, as WMI does; only the root drive "C:" is there.
        public void Get()
        {
            Match key = Regex.Match(path ?? "", "^win32_logicaldisk\\.deviceid=\"(.*)\"$", RegexOptions.IgnoreCase);
            // Only C: is found here, and any other path throws DriveNotFoundException; WMI binds
            // any existing drive and reports a missing instance with a ManagementException.
            if (!key.Success || !string.Equals(key.Groups[1].Value, "C:", StringComparison.OrdinalIgnoreCase))
                throw new DriveNotFoundException("Not found: " + path);
            properties = MachineData.Properties("VolumeSerialNumber", MachineData.RootDeviceNumber().ToString("X8"));
        }

        /// <summary>
        /// Releases nothing, whereas the real ManagementObject frees its WMI resources.
        /// </summary>
        public void Dispose()
        {
        }
    }

    internal static class MachineData
    {
        internal static Dictionary<string, object> Properties(string name, object value)
        {
            return new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase) { { name, value } };
        }

        internal static List<ManagementObject> Instances(string className)
        {
            var result = new List<ManagementObject>();
            // An unlisted class gives an empty collection here; WMI refuses an invalid class with
            // a ManagementException.
            switch (className.ToLowerInvariant())
            {
                case "win32_processor":
                    result.Add(new ManagementObject(Properties("ProcessorId", ProcessorId())));
                    break;
                case "win32_baseboard":
                    result.Add(new ManagementObject(Properties("SerialNumber", BoardSerial())));
                    break;
                case "win32_networkadapterconfiguration":
                    foreach (string adapter in Directory.GetDirectories("/sys/class/net").OrderBy(d => d, StringComparer.Ordinal))
                    {
                        var properties = Properties("MacAddress", ReadTrimmed(Path.Combine(adapter, "address")).ToUpperInvariant());
                        // IPEnabled here only means the link is up; in WMI it means TCP/IP is
                        // bound and enabled on the adapter.
                        properties["IPEnabled"] = ReadTrimmed(Path.Combine(adapter, "operstate")) == "up";
                        result.Add(new ManagementObject(properties));
                    }
                    break;
            }
            return result;
        }

        // Each identity line of the first processor in /proc/cpuinfo (family, model and stepping on
        // x86; implementer, variant, part and revision on Arm) as four hex digits.
        private static string ProcessorId()
        {
            string[] x86 = { "cpu family", "model", "stepping" };
            string[] arm = { "CPU implementer", "CPU variant", "CPU part", "CPU revision" };
            var lines = new Dictionary<string, string>();
            foreach (string line in File.ReadAllLines("/proc/cpuinfo"))
            {
                int colon = line.IndexOf(':');
                string name = colon > 0 ? line.Substring(0, colon).Trim() : null;
                if (name != null && !lines.ContainsKey(name))
                    lines[name] = line.Substring(colon + 1).Trim();
            }
            string[] names = lines.ContainsKey(x86[0]) ? x86 : arm;
            string id = "";
            foreach (string name in names)
            {
                string text = lines[name];
                int value = text.StartsWith("0x") ? int.Parse(text.Substring(2), NumberStyles.HexNumber) : int.Parse(text);
                id += value.ToString("X4");
            }
            return id.PadLeft(16, '0');
        }

        private static string BoardSerial()
        {
            string serial = "";
            try
            {
                serial = ReadTrimmed("/sys/class/dmi/id/board_serial");
            }
            catch (Exception)
            {
            }
            return serial.Length > 0 ? serial : ReadTrimmed("/etc/machine-id");
        }

        // The kernel's device number (major:minor) of the file system mounted at /.
        internal static uint RootDeviceNumber()
        {
            string device = null;
            foreach (string line in File.ReadAllLines("/proc/self/mountinfo"))
            {
                string[] fields = line.Split(' ');
                if (fields[4] == "/")
                    device = fields[2];
            }
            string[] numbers = device.Split(':');
            uint major = uint.Parse(numbers[0]), minor = uint.Parse(numbers[1]);
            return (minor & 0xff) | (major << 8) | ((minor & ~0xffu) << 12);
        }

        private static string ReadTrimmed(string file)
        {
            return File.ReadAllText(file).Trim();
        }
    }
}
