/*
 * Gathers the processor, memory and tuning defaults once, refreshes live readings on demand,
 * applies single tuning values and stores the applied limits in the registry. init_xtu must run
 * first: it opens the tuning library, loads the control list that Default searches, fills
 * myCPUData and myMemoryData, then calls Read_XTU_INFO. Every reading goes through Query against
 * WMI, every write through the library's Tune, and Write_package2_WMI3 copies the Current_* fields
 * into the registry.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Management;
using Intel.Overclocking.SDK.Tuning;
using Microsoft.Win32;

namespace CC
{
    /// <summary>
    /// The CPU and memory tuning through the Intel tuning SDK (its service XTU3SERVICE), with the
    /// live readings from Windows' own WMI classes.
    /// </summary>
    public class CPU_XTU
    {
        /// <summary>
        /// Both fields point to the same library instance once init_xtu has run, and are null
        /// before that.
        /// </summary>
        public TuningLibrary tuningInfo;
        public TuningLibrary SetTuning;
        public List<TuningControl> TuningControls;
        public CPUData myCPUData = new CPUData();
        public MemoryData myMemoryData = new MemoryData();

        public class CPUData
        {
            public string CPU_NAME = "";
            /// <summary>
            /// Turbo_min takes WMI MaxClockSpeed in MHz, and Turbo_max is a tuning default scaled
            /// by 100.
            /// </summary>
            public int Turbo_min, Turbo_max;
            public int Current_freq_speed, Current_Temp;
            public decimal Current_voltage;
            public decimal PL1_Default, PL2_Default, PLTime_Default, VR_Default;
            public decimal Current_PL1, Current_PL2, Current_VR;
            public int Current_PLTime;
            public bool Current_VRAuto, Current_Voltage_mode;
            public decimal Current_Voltage_override;
            public int Current_Voltage_Offset, voltage_offset;
            public int Current_Ratio1, Current_Ratio2, Current_Ratio3, Current_Ratio4;
            public int Current_Ratio5, Current_Ratio6, Current_Ratio7, Current_Ratio8;
            public int Current_CacheRatio;
        }

        public class MemoryData
        {
            public string size = "";
            public int speed_max, current_freq_speed;
            public double Current_usage;
            public List<decimal> Memory_Voltage_Support_Value = new List<decimal>();
            public XMP_Profile[] Memory_XMP_Profile = new XMP_Profile[4];
        }

        public class XMP_Profile
        {
            public decimal tCL, tRCD_tRP, tRAS, tFAW, tRFC, tRRD, tRTP, tWTR, tWR, tVoltage;
        }

        /// <summary>
        /// Get runs the query at once, while Cast enumerates lazily; the default scope is
        /// root\CIMV2, and the temperature read passes root\WMI.
        /// </summary>
        private static IEnumerable<ManagementObject> Query(string wql, string scope = "root\\CIMV2")
        {
            return new ManagementObjectSearcher(scope, wql).Get().Cast<ManagementObject>();
        }

        /// <summary>
        /// An id missing from the control list yields 0, so every default read here silently
        /// becomes 0 rather than failing.
        /// </summary>
        private decimal Default(uint id)
        {
            TuningControl control = TuningControls.Find(x => x.Id == id);
            return control == null ? 0 : control.DefaultValue;
        }

        /// <summary>Opens the SDK and reads the processor, the memory and the tuning defaults.</summary>
        public void init_xtu()
        {
            tuningInfo = new TuningLibrary();
            SetTuning = tuningInfo;
            TuningControls = tuningInfo.GetAvailableControls();
            // With several processor objects, the last one's name and clock win.
            foreach (ManagementObject cpu in Query("SELECT * FROM Win32_Processor"))
            {
                myCPUData.CPU_NAME = Convert.ToString(cpu["Name"]).Trim();
                myCPUData.Turbo_min = Convert.ToInt32(cpu["MaxClockSpeed"]);
            }
            // The default of control 29 is multiplied by 100; a default of 47 gives 4700.
            myCPUData.Turbo_max = (int)Default(29) * 100;
            foreach (ManagementObject system in Query("SELECT * FROM Win32_ComputerSystem"))
                myMemoryData.size = (Convert.ToUInt64(system["TotalPhysicalMemory"]) >> 30) + " GB";
            foreach (ManagementObject dimm in Query("SELECT * FROM Win32_PhysicalMemory"))
                myMemoryData.speed_max = Math.Max(myMemoryData.speed_max, Convert.ToInt32(dimm["Speed"]));
            myCPUData.PL1_Default = Default(48);
            myCPUData.PL2_Default = Default(47);
            myCPUData.PLTime_Default = Default(66);
            myCPUData.VR_Default = Default(102);
            int offset = (int)Default(34);
            // Negative offsets are stored as 65535 plus the offset, so -50 becomes 65485; zero and
            // positive values pass through.
            myCPUData.voltage_offset = offset < 0 ? 65535 + offset : offset;
            // Memory voltages in mV, as the save sends them to the tray (command 273).
            for (decimal v = 1200; v <= 1500; v += 50)
                myMemoryData.Memory_Voltage_Support_Value.Add(v);
            for (int i = 0; i < myMemoryData.Memory_XMP_Profile.Length; i++)
            {
                // All four profiles get the same tuning defaults, with tVoltage at the lowest
                // supported value.
                myMemoryData.Memory_XMP_Profile[i] = new XMP_Profile
                {
                    tCL = Default(7), tRCD_tRP = Default(8), tRAS = Default(10), tFAW = Default(40), tRFC = Default(21),
                    tRRD = Default(22), tRTP = Default(25), tWTR = Default(23), tWR = Default(11), tVoltage = 1200
                };
            }
            Read_XTU_INFO();
        }

        /// <summary>Refreshes the live readings: clock, voltage, temperature and memory.</summary>
        public void Read_XTU_INFO()
        {
            foreach (ManagementObject cpu in Query("SELECT * FROM Win32_Processor"))
            {
                myCPUData.Current_freq_speed = Convert.ToInt32(cpu["CurrentClockSpeed"]);
                // WMI CurrentVoltage is divided by 10, so a reading of 12 becomes 1.2.
                myCPUData.Current_voltage = Convert.ToDecimal(cpu["CurrentVoltage"]) / 10;
            }
            foreach (ManagementObject zone in Query("SELECT * FROM MSAcpi_ThermalZoneTemperature", "root\\WMI"))
                myCPUData.Current_Temp = (int)(Convert.ToDouble(zone["CurrentTemperature"]) / 10 - 273.15);
            foreach (ManagementObject os in Query("SELECT * FROM Win32_OperatingSystem"))
            {
                double total = Convert.ToDouble(os["TotalVisibleMemorySize"]);
                // Both counts are in KB: 16,000,000 total and 4,000,000 free gives 75 percent.
                myMemoryData.Current_usage = Math.Round((total - Convert.ToDouble(os["FreePhysicalMemory"])) * 100 / total);
            }
            foreach (ManagementObject dimm in Query("SELECT * FROM Win32_PhysicalMemory"))
                myMemoryData.current_freq_speed = Convert.ToInt32(dimm["ConfiguredClockSpeed"]);
        }

        public void Write_XTU(int id, decimal value)
        {
            bool rebootRequired;
            // The int id is cast to uint before it is passed to the library's Tune.
            SetTuning.Tune((uint)id, value, out rebootRequired);
        }

        /// <summary>
        /// Stores the applied CPU limits under XTUInfo, where the tray reads them back.
        /// </summary>
        public void Write_package2_WMI3()
        {
            const string key = "HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\XTUInfo";
            // The Current_* values are stored under the *_Default names; the int casts truncate
            // fractions.
            Registry.SetValue(key, "PL1_Default", (int)myCPUData.Current_PL1, RegistryValueKind.DWord);
            Registry.SetValue(key, "PL2_Default", (int)myCPUData.Current_PL2, RegistryValueKind.DWord);
            Registry.SetValue(key, "PLTime_Default", myCPUData.Current_PLTime, RegistryValueKind.DWord);
            Registry.SetValue(key, "VR_Default", (int)myCPUData.Current_VR, RegistryValueKind.DWord);
            // Scaled to millivolts: an override of 1.25 is stored as 1250.
            Registry.SetValue(key, "Voltage_Override", (int)(myCPUData.Current_Voltage_override * 1000), RegistryValueKind.DWord);
        }
    }
}
