// The firmware's register file, part of the firmware stand-in (see Management.cs): values by
// method index and sub-index, and the data packages 7, 12, 13, 14 and 17. It starts as a machine
// with three fans, a battery and a three-zone RGB keyboard, and lives as long as the process; it
// also holds the Windows keys of the machine (HKLM) that the tray reads.
using System;
using System.Collections.Generic;
using Microsoft.Win32;

namespace System.Management
{
    internal static class Firmware
    {
        static readonly Dictionary<long, uint> registers = new Dictionary<long, uint>();
        static readonly Dictionary<uint, byte[]> packages = new Dictionary<uint, byte[]>();

        /// <summary>Set methods whose value a get method of another index reads back.</summary>
        static readonly Dictionary<long, uint> readBack = new Dictionary<long, uint>
        {
            { Key(42, 0), 9 },      // touchpad
            { Key(34, 0), 6 },      // camera
            { Key(121, 11), 84 },   // GPU switch
            { Key(121, 0x18), 66 }, // keyboard LED sleep timer
            { Key(121, 15), 68 },   // touchpad LED frame
        };

        internal static byte Brightness = 80;

        const string RadioState = "SYSTEM\\CurrentControlSet\\Control\\RadioManagement\\SystemRadioState";

        static Firmware()
        {
            // The machine's own Windows keys that the tray reads: the radio state (0 radios on),
            // which the radio switch (GetValue 109) flips; one wired network adapter; fast startup
            // off.
            using (RegistryKey radio = Registry.LocalMachine.CreateSubKey(RadioState))
                if (radio.GetValue("") == null) radio.SetValue("", 0);
            using (RegistryKey adapter = Registry.LocalMachine.CreateSubKey("SYSTEM\\CurrentControlSet\\Control\\Class\\{4D36E972-E325-11CE-BFC1-08002BE10318}\\0000"))
                if (adapter.GetValue("DeviceInstanceID") == null) adapter.SetValue("DeviceInstanceID", "PCI\\VEN_10EC&DEV_8168\\1");
            using (RegistryKey power = Registry.LocalMachine.CreateSubKey("SYSTEM\\CurrentControlSet\\Control\\Session Manager\\Power"))
                if (power.GetValue("HiberbootEnabled") == null) power.SetValue("HiberbootEnabled", 0);
            packages[13] = Package(new Dictionary<int, byte>
            {
                // zone colours left, mid, right
                { 2, 255 }, { 3, 0 }, { 4, 0 }, { 5, 0 }, { 6, 255 }, { 7, 0 }, { 8, 0 }, { 9, 0 }, { 10, 255 },
                { 12, 3 },   // fans
                { 15, 0x02 }, // keyboard type 2 (three-zone RGB), language 0
                // fan curves: T1, D1 (0-255), then the default T2, D2, T3, D3
                { 16, 40 }, { 17, 77 }, { 18, 60 }, { 19, 128 }, { 20, 80 }, { 21, 204 },
                { 24, 45 }, { 25, 89 }, { 26, 65 }, { 27, 140 }, { 28, 85 }, { 29, 217 },
                { 32, 50 }, { 33, 102 }, { 34, 70 }, { 35, 153 }, { 36, 90 }, { 37, 230 },
                { 43, 0x01 }, // boot effect selectable
            });
            packages[12] = Package(new Dictionary<int, byte>
            {
                // fan speeds, high byte first: 3000, 3200, 2800 rpm
                { 2, 0x0B }, { 3, 0xB8 }, { 4, 0x0C }, { 5, 0x80 }, { 6, 0x0A }, { 7, 0xF0 },
                // battery: 12048 mV, currents
                { 8, 0x10 }, { 9, 0x2F }, { 10, 0xE8 }, { 11, 0x03 }, { 12, 0x00 }, { 13, 0x00 }, { 14, 0x64 },
                // fan duties
                { 16, 40 }, { 19, 45 }, { 22, 35 },
            });
            packages[17] = Package(new Dictionary<int, byte> { { 14, 1 } });
            // battery utility data: version 1, made 2020/3/15, 120 cycles, 4500 of 5000 mAh
            packages[7] = Package(new Dictionary<int, byte>
            {
                { 0, 1 }, { 2, 0x6F }, { 3, 0x50 }, { 4, 120 }, { 6, 0x94 }, { 7, 0x11 }, { 8, 0x88 }, { 9, 0x13 }, { 20, 100 },
            });
        }

        static long Key(uint index, uint subIndex) { return ((long)index << 32) | subIndex; }

        static byte[] Package(Dictionary<int, byte> bytes)
        {
            var package = new byte[256];
            foreach (var b in bytes) package[b.Key] = b.Value;
            return package;
        }

        /// <summary>The firmware's methods: GetValue, SetValue, GetPackage, SetPackage, and
        /// GetPowerStateForBluetooth (package 7).</summary>
        internal static object Invoke(string method, ManagementBaseObject inParams)
        {
            uint index = Convert.ToUInt32(inParams["Index"] ?? 0u);
            uint subIndex = Convert.ToUInt32(inParams["SubIndex"] ?? 0u);
            lock (registers)
            {
                switch (method)
                {
                    case "GetValue":
                        if (index == 109)
                            using (RegistryKey radio = Registry.LocalMachine.CreateSubKey(RadioState))
                                radio.SetValue("", (int)radio.GetValue("", 0) == 0 ? 1 : 0);
                        uint value;
                        return registers.TryGetValue(Key(index, subIndex), out value) ? value : 0u;
                    case "SetValue":
                        uint data = Convert.ToUInt32(inParams["Data"]);
                        registers[Key(index, subIndex)] = data;
                        uint getter;
                        if (readBack.TryGetValue(Key(index, subIndex), out getter)) registers[Key(getter, 0)] = data;
                        return 0u;
                    case "GetPackage":
                    case "GetPowerStateForBluetooth":
                        var package = new ManagementBaseObject();
                        package["bytes"] = (byte[])packages[method == "GetPackage" ? index : 7].Clone();
                        return package;
                    case "SetPackage":
                        packages[index] = (byte[])((byte[])inParams["Data"]).Clone();
                        return 0u;
                }
            }
            throw new ManagementException("Invalid method");
        }

        /// <summary>The machine's other WMI classes.</summary>
        internal static IEnumerable<ManagementObject> Instances(string className)
        {
            switch (className.ToLowerInvariant())
            {
                case "wmimonitorid":
                    yield return new ManagementObject(className, new Dictionary<string, object> { { "InstanceName", "DISPLAY\\PNL0001\\4&1a2b3c4d&0&UID0_0" } });
                    break;
                case "wmimonitorbrightness":
                    yield return new ManagementObject(className, new Dictionary<string, object> { { "CurrentBrightness", Brightness } });
                    break;
                case "wmimonitorbrightnessmethods":
                    yield return new ManagementObject("WmiMonitorBrightnessMethods", new Dictionary<string, object>());
                    break;
                case "win32_pointingdevice":
                    yield return new ManagementObject(className, new Dictionary<string, object> { { "PNPDeviceID", "ACPI\\PNP0F13\\4&2B3C4D5E&0" } });
                    break;
                case "win32_networkadapter":
                    yield return new ManagementObject(className, new Dictionary<string, object> { { "NetConnectionID", "Ethernet" }, { "NetEnabled", true } });
                    break;
                case "win32_pnpentity":
                    yield return new ManagementObject(className, new Dictionary<string, object> { { "Name", "PS/2 Compatible Mouse" } });
                    break;
            }
        }
    }
}
