// Stand-in for the firmware (the root\WMI ACPI methods behind GARNELIA_GET) and for the other WMI
// classes HkeyTray reads (WmiMonitorID, WmiMonitorBrightness, Win32_PointingDevice,
// Win32_NetworkAdapter, Win32_PnPEntity), in the shape of the System.Management members that
// HkeyTray calls. Mono's own System.Management throws NotImplementedException, so HkeyTray builds
// against this assembly where the OS is not Windows. The firmware answers from its register file
// (Firmware.cs): set calls change it and get calls read it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace System.Management
{
    public class ObjectGetOptions { }
    public class InvokeMethodOptions { }

    public class ManagementBaseObject
    {
        internal readonly Dictionary<string, object> values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        public object this[string propertyName]
        {
            get { return values.ContainsKey(propertyName) ? values[propertyName] : null; }
            set { values[propertyName] = value; }
        }

        public object GetPropertyValue(string propertyName)
        {
            return this[propertyName];
        }

        public PropertyDataCollection Properties
        {
            get { return new PropertyDataCollection(this); }
        }
    }

    public class PropertyData
    {
        public object Value { get; internal set; }
    }

    public class PropertyDataCollection
    {
        readonly ManagementBaseObject owner;
        internal PropertyDataCollection(ManagementBaseObject owner) { this.owner = owner; }
        public PropertyData this[string propertyName] { get { return new PropertyData { Value = owner[propertyName] }; } }
    }

    public class ManagementObject : ManagementBaseObject
    {
        readonly string className;

        internal ManagementObject(string className, IDictionary<string, object> properties)
        {
            this.className = className;
            foreach (var p in properties) values[p.Key] = p.Value;
        }

        /// <summary>path is Class.Key='value'; only the firmware's GARNELIA_GET instance is here.</summary>
        public ManagementObject(string scopeString, string pathString, ObjectGetOptions options)
        {
            className = pathString.Split('.')[0];
            if (className != "GARNELIA_GET") throw new ManagementException("Not found");
        }

        public ManagementBaseObject GetMethodParameters(string methodName)
        {
            return new ManagementBaseObject();
        }

        public ManagementBaseObject InvokeMethod(string methodName, ManagementBaseObject inParameters, InvokeMethodOptions options)
        {
            var outParams = new ManagementBaseObject();
            outParams["Data"] = Firmware.Invoke(methodName, inParameters ?? new ManagementBaseObject());
            return outParams;
        }

        public object InvokeMethod(string methodName, object[] args)
        {
            if (className == "WmiMonitorBrightnessMethods" && methodName == "WmiSetBrightness")
                Firmware.Brightness = Convert.ToByte(args[1]);
            else
                throw new ManagementException("Invalid method");
            return 0u;
        }
    }

    public class ManagementException : Exception
    {
        public ManagementException(string message) : base(message) { }
    }

    public class ManagementObjectCollection : IEnumerable
    {
        readonly List<ManagementObject> items;
        internal ManagementObjectCollection(List<ManagementObject> items) { this.items = items; }
        public int Count { get { return items.Count; } }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
    }

    public class ManagementObjectSearcher
    {
        static readonly Regex Wql = new Regex(@"^\s*select\s+\*\s+from\s+(\w+)(?:\s+where\s+(\w+)\s*=\s*'([^']*)')?\s*$", RegexOptions.IgnoreCase);
        readonly string query;

        public ManagementObjectSearcher(string scope, string queryString)
        {
            query = queryString;
        }

        /// <summary>SELECT * FROM class [WHERE property = 'value'] over the machine's classes.</summary>
        public ManagementObjectCollection Get()
        {
            Match m = Wql.Match(query);
            if (!m.Success) throw new ManagementException("Invalid query");
            var found = Firmware.Instances(m.Groups[1].Value)
                .Where(i => !m.Groups[2].Success || Convert.ToString(i[m.Groups[2].Value]) == m.Groups[3].Value)
                .ToList();
            return new ManagementObjectCollection(found);
        }
    }

    public class EventWatcherOptions
    {
        public EventWatcherOptions(object context, TimeSpan timeout, int blockSize) { }
    }

    public delegate void EventArrivedEventHandler(object sender, EventArrivedEventArgs e);

    public class EventArrivedEventArgs : EventArgs
    {
        public ManagementBaseObject NewEvent { get; internal set; }
    }

    /// <summary>Nothing here changes the monitor or the network on its own, so no event arrives.</summary>
    public class ManagementEventWatcher
    {
        public ManagementEventWatcher(string scope, string query, EventWatcherOptions options) { }
        public event EventArrivedEventHandler EventArrived;
        public void Start() { }
    }
}
