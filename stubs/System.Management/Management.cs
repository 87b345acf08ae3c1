// Stand-in for the .NET Framework's System.Management (WMI). WMI is Windows-only, and Mono's
// System.Management throws NotImplementedException on ManagementObjectSearcher.Get(). This holds
// only the members that NETLIB's NETRC._DEVICE calls, and answers "SELECT * FROM <class>" for
// Win32_MotherboardDevice, Win32_BaseBoard and Win32_Processor from /sys/class/dmi/id and
// /proc/cpuinfo. A property the machine does not give is null, as WMI gives it.
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace System.Management
{
    public class ManagementObjectSearcher : IDisposable
    {
        private readonly string className;

        public ManagementObjectSearcher(string queryString)
        {
            // Only the class name after FROM is kept. A select list is not applied, so every
            // property the stub fills in is returned, unlike WMI, which returns only the selected
            // ones.
            int from = queryString.IndexOf(" FROM ", StringComparison.OrdinalIgnoreCase);
            className = queryString.Substring(from + 6).Trim();
        }

        public ManagementObjectCollection Get()
        {
            switch (className.ToUpperInvariant())
            {
                case "WIN32_MOTHERBOARDDEVICE": return new ManagementObjectCollection(MotherboardDevice());
                case "WIN32_BASEBOARD": return new ManagementObjectCollection(BaseBoard());
                case "WIN32_PROCESSOR": return new ManagementObjectCollection(Processor());
            }
            // An unknown class throws NotSupportedException here, where WMI throws
            // ManagementException with the message "Invalid class".
            throw new NotSupportedException("Invalid class: " + className);
        }

        public void Dispose() { }

        private static ManagementObject MotherboardDevice()
        {
            return Obj(
                "Availability", null, "Caption", null, "ConfigManagerErrorCode", null,
                "ConfigManagerUserConfig", null, "CreationClassName", "Win32_MotherboardDevice",
                "Description", null, "DeviceID", null, "ErrorCleared", null,
                "ErrorDescription", null, "InstallDate", null, "LastErrorCode", null, "Name", null,
                "PNPDeviceID", null, "PowerManagementCapabilities", null, "PowerManagementSupported", null,
                "PrimaryBusType", Directory.Exists("/sys/bus/pci") ? "PCI" : null, "RevisionNumber", null,
                "SecondaryBusType", Directory.Exists("/sys/bus/isa") ? "ISA" : null, "Status", null, "StatusInfo", null,
                "SystemCreationClassName", "Win32_ComputerSystem", "SystemName", Environment.MachineName);
        }

        private static ManagementObject BaseBoard()
        {
            return Obj(
                "Manufacturer", Dmi("board_vendor"), "Product", Dmi("board_name"),
                "SerialNumber", Dmi("board_serial"), "Version", Dmi("board_version"));
        }

        // The first processor of /proc/cpuinfo. ProcessorId is CPUID leaf 1's EDX then EAX in hex,
        // rebuilt from the flags and family/model/stepping; Revision is model * 256 + stepping.
        private static ManagementObject Processor()
        {
            var cpu = new Dictionary<string, string>();
            foreach (string line in File.ReadLines("/proc/cpuinfo"))
            {
                if (line.Trim() == "") { if (cpu.Count > 0) break; continue; }
                int colon = line.IndexOf(':');
                if (colon > 0) cpu[line.Substring(0, colon).Trim()] = line.Substring(colon + 1).Trim();
            }
            string id = null;
            object revision = null;
            string family, model, stepping, flags;
            if (cpu.TryGetValue("cpu family", out family) && cpu.TryGetValue("model", out model)
                && cpu.TryGetValue("stepping", out stepping) && cpu.TryGetValue("flags", out flags))
            {
                int f = int.Parse(family), m = int.Parse(model), s = int.Parse(stepping);
                uint eax = (uint)(s | (m & 0xF) << 4 | Math.Min(f, 15) << 8 | (m >> 4) << 16 | Math.Max(f - 15, 0) << 20);
                uint edx = 0;
                var set = new HashSet<string>(flags.Split(' '));
                for (int bit = 0; bit < 32; bit++)
                    if (set.Contains(EdxFlags[bit])) edx |= 1u << bit;
                id = edx.ToString("X8") + eax.ToString("X8");
                revision = (ushort)((m << 8) | s);
            }
            return Obj(
                "Manufacturer", Value(cpu, "vendor_id"), "Name", Value(cpu, "model name"),
                "ProcessorId", id, "Revision", revision);
        }

        // Linux's names of the CPUID leaf 1 EDX bits 0 to 31 ("-" for reserved bits).
        private static readonly string[] EdxFlags = ("fpu vme de pse tsc msr pae mce cx8 apic - sep mtrr pge mca cmov "
            + "pat pse36 pn clflush - dts acpi mmx fxsr sse sse2 ss ht tm ia64 pbe").Split(' ');

        private static ManagementObject Obj(params object[] namesAndValues)
        {
            var mo = new ManagementObject();
            for (int i = 0; i < namesAndValues.Length; i += 2)
                mo.properties.Add(new PropertyData((string)namesAndValues[i], namesAndValues[i + 1]));
            return mo;
        }

        private static string Value(Dictionary<string, string> d, string key)
        {
            string v;
            return d.TryGetValue(key, out v) ? v : null;
        }

        private static string Dmi(string name)
        {
            try { return File.ReadAllText("/sys/class/dmi/id/" + name).Trim(); }
            catch (Exception) { return null; }
        }
    }

    public class ManagementObjectCollection : IEnumerable, IDisposable
    {
        private readonly ManagementObject[] items;
        internal ManagementObjectCollection(params ManagementObject[] items) { this.items = items; }
        public int Count { get { return items.Length; } }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
        public void Dispose() { }
    }

    public class ManagementBaseObject
    {
        internal readonly List<PropertyData> properties = new List<PropertyData>();

        public object GetPropertyValue(string propertyName) { return this[propertyName]; }

        // Names are matched ignoring case, as WMI does; an unknown name throws "Not found".
        public object this[string propertyName]
        {
            get
            {
                PropertyData p = properties.FirstOrDefault(x => string.Equals(x.Name, propertyName, StringComparison.OrdinalIgnoreCase));
                // WMI throws ManagementException for an unknown property, but this stub throws
                // KeyNotFoundException instead.
                if (p == null) throw new KeyNotFoundException("Not found: " + propertyName);
                return p.Value;
            }
        }
    }

    public class ManagementObject : ManagementBaseObject
    {
        public PropertyDataCollection Properties { get { return new PropertyDataCollection(properties); } }
    }

    public class PropertyDataCollection : IEnumerable
    {
        private readonly List<PropertyData> items;
        internal PropertyDataCollection(List<PropertyData> items) { this.items = items; }
        public int Count { get { return items.Count; } }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
    }

    public class PropertyData
    {
        internal PropertyData(string name, object value) { Name = name; Value = value; }
        public string Name { get; private set; }
        public object Value { get; private set; }
    }
}
