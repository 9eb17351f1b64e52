/*
 * Central feature and settings hub for the hotkey tray process. Most properties are plain holders
 * or read and write values under the per-user settings key, and hardware requests go to firmware
 * through Global.wmi GetWMI and SetWMI. Native helpers are loaded per call with LoadLibrary,
 * GetProcAddress and FreeLibrary, and helper executables are started through RunEXE without
 * waiting for them. Stress-test detection combines a process-name bit mask, the last mask sent
 * (NBCStatus) and the Limit_* flags to lock or release GPU clocks and CPU voltage offsets.
 * GetGPUOC, GetLock_NVIDIA_clock and Get_CPU_vcore_reduce must run first, because they fill the
 * GPU count, base clock and lock values that the trigger and lock methods read.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using System.Management;
using HkeyTray.Properties;
using HkeyTray.Hook;
using HkeyTray.Device;
using HkeyTray.BrightnessFile;
using System.Media;
using static HkeyTray.Mode;

using System.ServiceProcess;

namespace HkeyTray
{
    /// <summary>
    /// Several members reach state through Global.features instead of this. They see this object's
    /// values only when Global.features refers to this instance, so keep both paths in mind when
    /// changing a field's meaning.
    /// </summary>
    public class Features
    {
        #region features flag, must be private
        /// <summary>
        /// The fields in this region back plain get/set properties further down and nothing
        /// validates them. A string stays null until a caller assigns it, and comparisons such as
        /// Customer == "10" are then simply false.
        /// </summary>
        private int _pci_id;
        private string _LogoLed;
        private string _sbxinit;
        private string _hardware_detection;
        private string _PCIe_ssd;
        private string _ShowOSD;
        private string _Manufacture;
        private string _Support3LedKB;
        private string _SupportPerkeyKB;
        private string _SupportWhiteLedKB;
        private bool _SupportTpColor;
        private bool _SupportLightbar;
        private bool _SupportLogoColor;
        private string _SupportTPLEDframe;
        private string _FanAuto2OC;
        private string _FanSpeed_Backup;
        private string _isSbxTmpOff;
        private string _OnDc15;
        private string _SupportGPUOC;
        private string _sbx;
        private string _sbx_notify;
        private string _hp;
        private string _stereo;
        private string _Lock2Direct;
        private string _SupportCustomOc;
        private string _SupportFlexiAccess;
        private string _HotkeyStatus;
        private int _LeftWinKey;
        private int _TouchPad;
        private bool _bAudio_UV_LED;
        private string _GarneliaProductName;
        /// <summary>
        /// Backs Customer. The code compares it to "10" in the model-specific workarounds and
        /// battery-low methods, and to "11" in SetWakeUpOnLan.
        /// </summary>
        private string strCustomer;
        /// <summary>
        /// Backs SupportBIOS_Airplane. No method in this class reads it.
        /// </summary>
        private bool _SupportBIOS_Airplane;
        #endregion

        #region flag
        /// <summary>
        /// Holds the current HookForm. It is null until the first Hook_Timer tick, and each later
        /// tick closes the old form and replaces it.
        /// </summary>
        private Hook.HookForm hf;

        public bool USB_Patch;
        public bool SupportEnergyStar;
        public bool SupportWlanSlideSwitch;
        public bool LightSensor;
        

        /// <summary>
        /// Its tick calls Beeper every 2500 ms while running. The constructor sets the interval and
        /// handler but does not start it, and ESS_Beep_stop stops it.
        /// </summary>
        public System.Windows.Forms.Timer D3E_Sound_Timer = new System.Windows.Forms.Timer();
        /// <summary>
        /// ESS_Beep_stop stops this timer together with D3E_Sound_Timer.
        /// </summary>
        public System.Windows.Forms.Timer ESS_Beep = new System.Windows.Forms.Timer();
        /// <summary>
        /// Its 500 ms tick first stops the timer, so each Start produces exactly one HookForm
        /// rebuild.
        /// </summary>
        public System.Windows.Forms.Timer Hook_Timer = new System.Windows.Forms.Timer();

        public bool SupportWhiteLedKB;
        public bool ShowOSD_WhiteLedKB;
        public bool Support3LedKB;
        public bool SupportPerkeydKB;
        public bool IsCcOpen;
        public bool IsCcOpening;
        public bool IsKbOpen;
        public bool IsPowerNotify;

        /// <summary>
        /// Defaults to true, so macro keys count as supported until another part of the program
        /// clears the flag.
        /// </summary>
        public bool MacroKeySupport = true;
        public bool UseCCenter = true;


        public Global.CcPage CcPageStatus;

        public int PCbeep;
        public int RescanUSBDev;
        public int DefaultPowerConverationMode;
        public int EnergyStarBrightness;


        public int TouchPadSave;

        public int BR_GPU;
        public int BatteryChargeControl;

        /// <summary>
        /// UpdateBattery4Es sets it to 0 when the stored es_status is "1", and to 1 otherwise.
        /// </summary>
        public int BatteryCharge;
        public string CustomerProductName = "";
        /// <summary>
        /// The workaround and trigger methods search this string with Contains for model
        /// substrings, so a partial match is enough to enable a model-specific path.
        /// </summary>
        public string GarneliaProductName = "";
        public System.Windows.Forms.Timer DockingTimer = new System.Windows.Forms.Timer();
        public System.Windows.Forms.Timer ReLoadRegTimer = new System.Windows.Forms.Timer();


        public int Volume;
        public int L_Vol;
        public int R_Vol;
        public int PC_Beep;

        public int WMI5;
        public int WMI6;
        public int WMI7;
        public int AudioVender;
        public int WakeUpLanState;

        public bool SupportGamingGroup;
        public bool SupportTpColor;
        public bool SupportLightbar;
        public bool LWinKeySupport;
        public bool FanSpeedSupport;
        public bool SupportCheckNotAirplaneOsd;
        public bool SupportUsbHubReset;
        public bool SupportBootChangeCPUVoltage;
        public bool WakeUpLanSupport;
        public bool CustomFanSupport;
        public bool USB_HUB_FIX;
        public bool HDD_Smart;
        public bool SupportTpSmbios;
        public bool SupportWmi3dHp;
        public bool SupportLogoColor;
        public bool IsSupend;

        public bool SupportFanAuto2OC;
        public bool SupportMSHybrid_dGPUSwicth;

        public bool SupportCPUOC;
        public bool SupportXTU_Fan;
        public bool SupportEss;
        /// <summary>
        /// Starts true. This class only stores it.
        /// </summary>
        public bool GPU_Trubo = true;
        public bool SupportXMP;

        public bool Need3gSolution;
        public bool Support6WhKb;

        public bool SupportOptionWhiteKB;
        public bool NoSupportHW_KB_Type;

        public bool UnifiedKBSleepTimer;
        public bool Support8ColorKB;
        public bool Support8ColorKBCustom;

        public bool SupportTPLEDframe;

        public bool OCLoadDefault;

        /// <summary>
        /// The first GPU's values. GetGPUOC fills them from the GPU helper DLL, and the fields
        /// ending in 2 hold the second GPU's values when the DLL reports two or more GPUs.
        /// </summary>
        public int GPUOCMax;
        public int GPUOCRange;
        public int MemoryOCRange;
        public int NVdeviceID;

        public int GPUOCMax2;
        public int GPUOCRange2;
        public int MemoryOCRange2;
        public int NVdeviceID2;
        /// <summary>
        /// Stays 0 until GetGPUOC runs. Set_NVIDIA_Lock_Frequency, LockGPUBase and
        /// Set_NVIDIA_MemoryDown lock GPU index 1 only when this is at least 2, so calling them
        /// before GetGPUOC touches only index 0.
        /// </summary>
        public int GPU_TotalNumber;
        public int SupportGPUOC_WMI;
        public int SupportGPUcustom_WMI;
        public int SupportKBLEDsleep_WMI;
        
        /// <summary>
        /// These are lock clocks derived by GetLock_NVIDIA_clock from percentages of NVBaseClock. A
        /// value of 0 means no lock, and the trigger methods skip the lock call for zero values in
        /// several branches.
        /// </summary>
        public int NVIDIA_Lock_2burn;
        public int NVIDIA_Lock_NBC;
        public int NVIDIA_Lock_burnintest;
        public int NVIDIA_Lock_aida64;
        public int NVIDIA_Lock_Unigine;
        public int NVIDIA_Lock_RealBench;
        public string GPUName = "";
        public string GPUName2 = "";

        /// <summary>
        /// These are negative CPU voltage offsets. Get_CPU_vcore_reduce builds each from one byte
        /// of a WMI value, multiplied by 10 and negated, and 0 means no offset.
        /// </summary>
        public int vcore_2burn;
        public int vcore_nbc;
        public int vcore_aida64;
        public int vcore_base;
        /// <summary>
        /// The two Trigger flags gate the branches of TriggerCheckAPP_New and are cleared at the
        /// end of a pass that does not return early. The two Running flags record that a lock was
        /// applied, so the release paths know something must be undone.
        /// </summary>
        public bool NBC_CPU_Trigger;
        public bool NBC_GPU_Trigger;
        public bool NBC_CPU_Running;
        public bool NBC_GPU_Running;
        /// <summary>
        /// This 1400 is only the starting value. GetGPUOC replaces it from the DLL, and
        /// GetLock_NVIDIA_clock replaces it from myGPU before deriving the lock clocks.
        /// </summary>
        public int NVBaseClock = 1400;

        /// <summary>
        /// ESS_Beep_Tick uses Beep_ON_Time as the duration of each 1000 Hz beep, in milliseconds as
        /// the kernel32 Beep call expects.
        /// </summary>
        public int Beep_ON_Time;
        public int Beep_OFF_Time;

        /// <summary>
        /// Set after the brightness-event handler runs AuxSwitch and cleared when a brightness of 0
        /// is reported. The helper therefore runs at most once per stretch of non-zero brightness
        /// events.
        /// </summary>
        public bool NVSR_workaround;
        public bool CheckUnigine;

        public bool SupportNewMode;

        private int _iDCBrightness;
        /// <summary>
        /// Starts at 100. No member of this class reads or writes it after that.
        /// </summary>
        private int _iACBrightness = 100;
        /// <summary>
        /// Starts at -1, which LS_Status reports until a caller stores another value.
        /// </summary>
        private int _LS_Status = -1;
        private int _iPowerLineStatus;

        private int _iTouchPad;
        private int _iCcd;
        private int _iSilent;
        private int _EnergyStar15C;
        private int _iAirplaneMode;
        private bool _bIsResume;
        private int _iWhiteLedKb;

        private int _iSounDev;
        private string _strOSArchitecture = "";
        private string _strOSVersion = "";
        private int _PC_Beep_Source;


        private Guid _guidPowerPlan;
        /// <summary>
        /// Starts true. The FanExists setter only stores the value and triggers nothing.
        /// </summary>
        private bool _FanExists = true;
        /// <summary>
        /// Created in the constructor and used by StartBatterCheck, OnSystemResume and
        /// GetECBatteryLow. The latter two call it without a null check and rely on the constructor
        /// having run.
        /// </summary>
        PowerNotify pwrNotify;


        private string _strTenkey = "";
        private int _SoundByOnkyo;


        private bool _SupportFanLess;
        private bool _OnSystemResume;
        private bool _LoadDefault;
        private bool _SupportEthernetLED;
        private bool _SynapticsFix;
        /// <summary>
        /// TriggerCheckAPP1 sets it and the release methods clear it. While it is set, the release
        /// branches in TriggerCheckAPP_New lock to NVBaseClock instead of passing 0.
        /// </summary>
        private bool Trigger_WMI106 = false;

        private bool SupportBATLowControl = true;
        private bool _SupportI2C_TP;

        /// <summary>
        /// String copies of firmware readings kept for other parts of the program.
        /// NvsrSolutionCheck returns false straight away when WMI_84_GPUSwicth is "1".
        /// </summary>
        public string WMI_9_TP = "1";
        public string WMI_6_CCD = "1";
        public string WMI_17_Silent = "0";
        public string WMI_61_WhiteKb = "1";
        public string WMI_119_BCharge = "0";
        public string WMI_68_TPLEDframe = "0";
        public string WMI_84_GPUSwicth = "0";

        private bool _Support_MAXQ_FAN = false;
        private bool _Adapter230W = false;

        private bool _SupportDocking;
        public bool IsHotkeyFirstRun;
        public bool IsShutdown;

        /// <summary>
        /// Set_NVIDIA_Lock_Frequency forwards a non-zero clock only while at least one of
        /// Limit_CPU, Limit_GPU or Limit_GPUTrubo is true. Limit_CPUVcore blocks both
        /// SetCPU_Voltage_Offset overloads and tells Release_CPU_Voltage_Offset to restore the
        /// saved offset.
        /// </summary>
        public bool Limit_CPU = false;
        public bool Limit_GPU = false;
        public bool Limit_GPUTrubo = false;
        public bool Limit_CPUVcore = false;
        public int Limit_CPUVcore_Override = 0;
        public int Limit_CPUVcore_Offset = 0;
        private int _TalkBIOS3G;

        private const byte VK_RETURN = 13;
        private const uint KEYEVENTF_KEYUP = 2u;
        #endregion

        /// <summary>
        /// Wires both timers' intervals and handlers but starts neither. It also creates the
        /// PowerNotify instance that the battery-check members call.
        /// </summary>
        public Features()
        {
            D3E_Sound_Timer.Interval = 2500;
            D3E_Sound_Timer.Tick += new EventHandler(D3E_Sound_Timer_Tick);
            Hook_Timer.Interval = 500;
            Hook_Timer.Tick += new EventHandler(Hook_Timer_Tick);
            pwrNotify = new PowerNotify();
        }

        #region native
        /// <summary>
        /// Fills the buffer with the section's "key=value" lines, each ended by a NUL. GetKeys and
        /// GetValues split that buffer on NUL.
        /// </summary>
        [DllImport("kernel32.dll")]
        private static extern int GetPrivateProfileSection(string lpAppName, byte[] lpszReturnBuffer, int nSize, string lpFileName);

        [DllImport("Kernel32.dll")]
        private static extern bool Wow64EnableWow64FsRedirection(bool Wow64FsEnableRedirection);

        /// <summary>
        /// Used by CheckCPU_GPU_OC to read one value from the oem.ini file next to the executable.
        /// </summary>
        [DllImport("kernel32", CharSet = CharSet.Unicode)]
        public static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retStr, int bufferSize, string filePath);

        /// <summary>
        /// Each native call site loads its DLL, resolves exports by name, wraps each address in a
        /// delegate with Marshal.GetDelegateForFunctionPointer, calls it and then frees the
        /// library. A delegate must not be called after FreeLibrary.
        /// </summary>
        [DllImport("kernel32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern IntPtr LoadLibrary(string name);

        [DllImport("kernel32.dll", CharSet = CharSet.Ansi, SetLastError = true)]
        private static extern IntPtr GetProcAddress(IntPtr hModule, string name);

        [DllImport("kernel32", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern bool FreeLibrary(IntPtr hModule);
        #endregion

        #region GamingGroup
        /// <summary>
        /// Stored as a string under the settings key. A missing value reads as null, which
        /// Convert.ToBoolean turns into false. Set_NVIDIA_Lock_Frequency reads it on every call and
        /// forces the clock to 0 while it is true.
        /// </summary>
        public bool IsCPU_GPU_OC
        {
            get { return Convert.ToBoolean(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "CPU_GPU_OC", null)); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "CPU_GPU_OC", value); }
        }

        #region XTU
        /// <summary>
        /// Each XTUInfo property reads through Convert.ToInt32. A missing key gives null and a
        /// missing value gives the passed default, and both become 0.
        /// </summary>
        public int Voltage_Override
        {
            get { return Convert.ToInt32(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\XTUInfo", "Voltage_Override", 0)); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\XTUInfo", "Voltage_Override", value); }
        }
        public int PL1_Default
        {
            get { return Convert.ToInt32(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\XTUInfo", "PL1_Default", 0)); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\XTUInfo", "PL1_Default", value); }
        }
        public int PL2_Default
        {
            get { return Convert.ToInt32(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\XTUInfo", "PL2_Default", 0)); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\XTUInfo", "PL2_Default", value); }
        }
        public int VR_Default
        {
            get { return Convert.ToInt32(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\XTUInfo", "VR_Default", 0)); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\XTUInfo", "VR_Default", value); }
        }
        public int PLTime_Default
        {
            get { return Convert.ToInt32(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\XTUInfo", "PLTime_Default", 0)); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\XTUInfo", "PLTime_Default", value); }
        }
        /// <summary>
        /// Stores a signed offset as a DWORD with the sign in bit 31 and the magnitude in the low
        /// bits, rather than in two's complement. For example, -50 is written as 0x80000032 and
        /// read back as -50.
        /// </summary>
        public long Voltage_Offset
        {
            get
            {
                long val = Convert.ToInt64(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\XTUInfo", "Voltage_Offset", 0));
                // Registry.GetValue returns a DWORD as a signed int. A value with bit 31 set
                // therefore arrives negative, for example 0x80000032 arrives as -2147483598.
                // Masking with 0x7fffffff leaves 50, and negating gives -50.
                if (val < 0)
                {
                    val &= 0x7fffffff;
                    val = 0 - val;
                }
                return (int)val;
            }
            set
            {
                // For -50, negating gives 50 and OR-ing with 0x80000000 gives 2147483698. That
                // number does not fit an int, so the cast below wraps it to -2147483598, whose bit
                // pattern is the 0x80000032 that the getter expects.
                if (value < 0)
                {
                    value = 0 - value;
                    value |= 0x80000000;
                }
                int int_value = (int)value;
                // The explicit DWord kind stores the wrapped int bit for bit. Positive offsets are
                // written unchanged.
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\XTUInfo", "Voltage_Offset", int_value, RegistryValueKind.DWord);
            }
        }
        #endregion

        #endregion

        #region FN
        //FN
        public int LeftWinKeys
        {
            // Casts the stored object directly to int. A value written by this setter is a DWORD
            // and reads back fine, but a missing value (null) or a string value makes the cast
            // throw.
            get { return (int)Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "LeftWinKey", null); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "LeftWinKey", value); } 
        }
        public int TouchPad
        {
            // Same direct cast as LeftWinKeys. GetTouchPad and SetTouchPad write this value before
            // it is normally read.
            get { return (int)Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "TouchPad", null); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "TouchPad", value); } 
        }

        public int CCD
        {
            // GetCCD and SetCCD keep this registry copy in step with the firmware value.
            get { return (int)Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "CCD", null); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "CCD", value); }

        }

        public int Support_Page_SystemMonitor
        {
            // Stored under the UI subkey and read with the same direct int cast, so it must exist
            // as a DWORD before it is read.
            get { return (int)Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\UI", "Support_Page_SystemMonitor", null); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\UI", "Support_Page_SystemMonitor", value); }

        }

        public bool SupportHW_P_state
        {
            // Registry.SetValue stores a bool as the string "True" or "False", and
            // Convert.ToBoolean parses that string back. When it is true, SetPowerPlan does
            // nothing.
            get { return Convert.ToBoolean(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "SupportHW_P_state", null)); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "SupportHW_P_state", value); }
        }

        public bool Support3dHeadphone
        {
            // Every 3D headphone method and OpenSbxApp return at once when this reads false, which
            // includes when the value is missing.
            get { return Convert.ToBoolean(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "Support3dHeadphone", null)); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "Support3dHeadphone", value); }
        }
        #endregion

        #region Features
        /// <summary>
        /// The properties in this region only pass values through to their backing fields. Other
        /// parts of the program fill them, usually from configuration.
        /// </summary>
        public int Pci_id
        {
            get { return _pci_id; }
            set { _pci_id = value; }
        }

        public string LogoLed
        {
            get { return _LogoLed; }
            set { _LogoLed = value; }
        }
        public string Sbxinit
        {
            get { return _sbxinit; }
            set { _sbxinit = value; }
        }
        public string Hardware_detection
        {
            get { return _hardware_detection; }
            set { _hardware_detection = value; }
        }
        public string PCIe_ssd
        {
            get { return _PCIe_ssd; }
            set { _PCIe_ssd = value; }
        }
        public string ShowOSD
        {
            get { return _ShowOSD; }
            set { _ShowOSD = value; }
        }
        public string Manufacture
        {
            get { return _Manufacture; }
            set { _Manufacture = value; }
        }

        /// <summary>
        /// Backed by strCustomer. The code compares it to the codes "10" and "11".
        /// </summary>
        public string Customer
        {
            get { return strCustomer; }
            set { strCustomer = value; }
        }

        public string OSArchitecture
        {
            // Read-only, with no setter.
            get { return _strOSArchitecture; }
        }

        public string OSVersion
        {
            get { return _strOSVersion; }
            set { _strOSVersion = value; }
        }

        #endregion



        #region Function
        // report system version    for frmAbout
        [DllImport("kernel32.dll")]
        public static extern bool GetVersionEx([In, Out] OSVersionInfo osvi);

        /// <summary>
        /// Sequential layout so the runtime lays the fields out in the order GetVersionEx writes
        /// them. A caller must set dwOSVersionInfoSize to the structure size before passing it.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public class OSVersionInfo
        {
            public int dwOSVersionInfoSize;
            public int dwMajorVersion;
            public int dwMinorVersion;
            public int dwBuildNumber;
            public int dwPlatformId;
            /// <summary>
            /// Marshals as an inline fixed buffer of 128 characters instead of a pointer, matching
            /// the fixed array in the native structure.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
            public string szCSDVersion;
        }

        /// <summary>
        /// Reads SupportHW_P_state from the registry on every call and changes the active power
        /// plan only when it is false.
        /// </summary>
        public void SetPowerPlan(Guid pwrPlan)
        {
            if (!SupportHW_P_state)
                CallingVariations.SetActivePowerPlanGUID(pwrPlan);
        }

        public int SoundByOnkyo
        {
            get { return _SoundByOnkyo; }
            set { _SoundByOnkyo = value; }
        }

        /// <summary>
        /// Returns 99 when no render endpoint yields the value or when anything throws. Otherwise
        /// it returns the value from the last endpoint in enumeration order that has an
        /// FxProperties subkey holding a readable int.
        /// </summary>
        public int getSoundeffect()
        {
            int iret = 99;
            try
            {
                RegistryKey keyLocalMachine;

                // Opening HKLM with the view that matches the OS bitness lets a 32-bit process on
                // a 64-bit OS read the 64-bit MMDevices keys instead of the redirected ones.
                if (Environment.Is64BitOperatingSystem)
                {
                    keyLocalMachine = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64);
                }
                else
                {
                    keyLocalMachine = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32);
                }

                string subKey = "SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\MMDevices\\Audio\\Render";
                // If the Render key is absent, OpenSubKey returns null and the foreach throws. The
                // outer catch turns that into the 99 result.
                using (RegistryKey key = keyLocalMachine.OpenSubKey(subKey))
                {
                    foreach (string n in key.GetSubKeyNames())
                    {
                        string subkey1 = subKey + "\\" + n + "\\FxProperties";
                        // OpenSubKey returns null when an endpoint has no FxProperties subkey, so
                        // such endpoints are skipped.
                        RegistryKey key1 = keyLocalMachine.OpenSubKey(subkey1);
                        if (key1 != null)
                        {
                            try
                            {
                                // If the value is missing or not an int, the cast throws. The
                                // inner catch swallows it and iret keeps the earlier endpoint's
                                // value or 99.
                                iret = (int)key1.GetValue("{1da5d803-d492-4edd-8c23-e0c0ffee7f0e},5");
                            }
                            catch
                            {
                            }
                        }

                    }
                }
            }
            catch
            {
            }

            return iret;
        }



        /// <summary>
        /// Starts the console tool that matches the OS bitness, with the number as its only
        /// argument. RunEXE does not wait, so the change may not be applied when this method
        /// returns.
        /// </summary>
        public void setSoundeffect(int data)
        {
            string state = Convert.ToString(data);
            if (Environment.Is64BitOperatingSystem)
            {
                RunEXE("SysFxTool_Console64.exe", state);
            }
            else
            {
                RunEXE("SysFxTool_Console.exe", state);
            }
        }

        /// <summary>
        /// This delegate has no UnmanagedFunctionPointer attribute, so the runtime uses its default
        /// calling convention for the export. The same holds for every delegate declared in this
        /// class.
        /// </summary>
        private delegate int GetSB();
        /// <summary>
        /// Returns 9999 when the DLL or its GetSB export cannot be found. Otherwise it returns the
        /// export's own result, and a result of 9999 is also logged as a failure, so callers cannot
        /// tell a load failure from that result.
        /// </summary>
        public int GetSbxStatus()
        {
            IntPtr pDll = IntPtr.Zero;
            pDll = LoadLibrary("THXDll.dll");
            if (pDll == IntPtr.Zero)
            {
                return 9999;
            }

            IntPtr pAddressOfFunctionToCall = GetProcAddress(pDll, "GetSB");

            if (pAddressOfFunctionToCall == IntPtr.Zero)
            {
                DebugLog.WriteDbgLog2Outlog("SetSB fail");
                return 9999;
            }

            GetSB GetGSB = (GetSB)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(GetSB));

            int ret = GetGSB();
            // The library is freed right after the single call, so each status query loads and
            // unloads the DLL again.
            FreeLibrary(pDll);

            if (ret == 9999)
            {
                DebugLog.WriteDbgLog2Outlog("GetSbx Fail");
                return ret;
            }

            DebugLog.WriteDbgLog2Outlog("GetSbx OK");
            return ret;

        }
        private delegate int GetSoundStatus();
        /// <summary>
        /// Same load, call and free pattern as GetSbxStatus, but for the GetSoundStatus export,
        /// with the same 9999 convention for failure.
        /// </summary>
        public int GetSoundDeviceStatus()
        {
            IntPtr pDll = IntPtr.Zero;
            pDll = LoadLibrary("THXDll.dll");
            if (pDll == IntPtr.Zero)
            {
                return 9999;
            }
            IntPtr pAddressOfFunctionToCall = GetProcAddress(pDll, "GetSoundStatus");

            if (pAddressOfFunctionToCall == IntPtr.Zero)
            {
                DebugLog.WriteDbgLog2Outlog("GetSoundStatus fail");
                return 9999;
            }

            GetSoundStatus SoundStatus = (GetSoundStatus)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(GetSoundStatus));

            int ret = SoundStatus();
            FreeLibrary(pDll);

            if (ret == 9999)
            {
                DebugLog.WriteDbgLog2Outlog("GetSoundStatus Fail");
                return ret;
            }

            DebugLog.WriteDbgLog2Outlog("GetSoundStatus  OK");
            return ret;
        }

        private delegate int SetSB(int status);
        /// <summary>
        /// Queries the current state first and returns when it already equals data, so a repeated
        /// request does not call SetSB. That query loads and frees the DLL once, and the set path
        /// loads it again.
        /// </summary>
        public void SetSbOnOff(int data)
        {
            if (GetSbxStatus() == data)
            {
                return;
            }

            IntPtr pDll = IntPtr.Zero;

            pDll = LoadLibrary("THXDll.dll");

            // If GetSbxStatus failed because the DLL is missing, this second load fails too and
            // the method returns quietly.
            if (pDll == IntPtr.Zero)
            {
                return;
            }

            IntPtr pAddressOfFunctionToCall = GetProcAddress(pDll, "SetSB");

            if (pAddressOfFunctionToCall == IntPtr.Zero)
            {
                DebugLog.WriteDbgLog2Outlog("SetSB fail");
                return;
            }

            SetSB sb = (SetSB)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(SetSB));

            // The return value of SetSB is not checked. "SetSB OK" is logged whenever the call
            // returns.
            int ret = sb(data);
            FreeLibrary(pDll);

            DebugLog.WriteDbgLog2Outlog("SetSB OK");
        }

        /// <summary>
        /// Delegates for the GPU helper DLL exports. The no-argument getters report on whichever
        /// GPU the DLL currently has selected, and Set_GPU_Number changes that selection.
        /// </summary>
        private delegate int InitGPU_API();
        private delegate int Set_GPU_Number(int number);
        private delegate int Get_GPU_TotalNumber();
        private delegate IntPtr Get_GPU_name();
        private delegate int Get_GPU_Overclock_Max();
        private delegate int Get_GPU_Overclock_range();
        private delegate int Get_Memory_range();
        private delegate int Get_NVDeviceID(int number);
        private delegate int Get_GPU_Base_Clock();
        private delegate int Get_DeviceID(int number);
        private delegate int Get_VFPointFile(string file_path);

        /// <summary>
        /// Initialises the GPU helper DLL and caches the GPU count, first GPU name, overclock
        /// maximum and ranges, device ID and base clock into public fields. It returns the init
        /// code (0 or 252) on success, 9999 when the DLL or an export is missing, or any other init
        /// code unchanged after logging it.
        /// </summary>
        public int GetGPUOC()
        {
            IntPtr pDll = IntPtr.Zero;
            pDll = LoadLibrary("NVGPU_DLL.dll");
            if (pDll == IntPtr.Zero)
            {
                return 9999;
            }
            IntPtr pAddressOfFunctionToCall = GetProcAddress(pDll, "InitGPU_API");

            if (pAddressOfFunctionToCall == IntPtr.Zero)
            {
                DebugLog.WriteDbgLog2Outlog("init fail");
                return 9999;
            }

            InitGPU_API GPU_API = (InitGPU_API)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(InitGPU_API));

            int ret = GPU_API();
            // Both 0 and 252 from InitGPU_API count as usable here. LockGPUBase,
            // Set_NVIDIA_Lock_Frequency and Set_NVIDIA_MemoryDown accept only 0.
            if (ret == 0 || ret == 252)
            {
                DebugLog.WriteDbgLog2Outlog("InitGPU_API  OK");
                pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_GPU_TotalNumber");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                {
                    DebugLog.WriteDbgLog2Outlog("Get_GPU_TotalNumber fail");
                    return 9999;
                }
                Get_GPU_TotalNumber GPU_total = (Get_GPU_TotalNumber)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(Get_GPU_TotalNumber));
                // The count is read before anything else because the second-GPU block below, and
                // every later lock call, branch on GPU_TotalNumber.
                GPU_TotalNumber = GPU_total();

                pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_GPU_name");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                {
                    DebugLog.WriteDbgLog2Outlog("GetGPU name fail");
                    return 9999;
                }
                Get_GPU_name GPU1_name = (Get_GPU_name)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(Get_GPU_name));

                // PtrToStringUni copies the UTF-16 text into a managed string, so GPUName stays
                // valid after FreeLibrary releases the DLL's memory.
                GPUName = Marshal.PtrToStringUni(GPU1_name());

                pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_GPU_Overclock_Max");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                {
                    DebugLog.WriteDbgLog2Outlog("GetGPU oc max fail");
                    return 9999;
                }
                Get_GPU_Overclock_Max GPU1_oc = (Get_GPU_Overclock_Max)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(Get_GPU_Overclock_Max));
                GPUOCMax = GPU1_oc();

                pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_GPU_Overclock_range");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                {
                    DebugLog.WriteDbgLog2Outlog("Get_GPU_Overclock_range fail");
                    return 9999;
                }
                Get_GPU_Overclock_range GPU1_rang = (Get_GPU_Overclock_range)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(Get_GPU_Overclock_range));
                GPUOCRange = GPU1_rang();

                pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_Memory_range");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                {
                    DebugLog.WriteDbgLog2Outlog("Get_Memory_range fail");
                    return 9999;
                }
                Get_Memory_range Mem1_rang = (Get_Memory_range)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(Get_Memory_range));
                MemoryOCRange = Mem1_rang();

                pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_NVDeviceID");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                {
                    DebugLog.WriteDbgLog2Outlog("Get_NVDeviceID fail");
                    return 9999;
                }
                Get_NVDeviceID GPU1_devID = (Get_NVDeviceID)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(Get_NVDeviceID));
                // The device-ID export takes an explicit index, unlike the other getters. Index 0
                // is the first GPU.
                NVdeviceID = GPU1_devID(0);

                pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_GPU_Base_Clock");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                {
                    DebugLog.WriteDbgLog2Outlog("Get_GPU_Base_Clock fail");
                    return 9999;
                }
                Get_GPU_Base_Clock NVBase = (Get_GPU_Base_Clock)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(Get_GPU_Base_Clock));
                // Replaces the 1400 default. GetLock_NVIDIA_clock later overwrites NVBaseClock
                // again from myGPU.
                NVBaseClock = NVBase();

                // Only with two or more GPUs does the code switch the DLL to index 1 and read the
                // second set into the fields ending in 2.
                if (GPU_TotalNumber >= 2)
                {                    

                    pAddressOfFunctionToCall = GetProcAddress(pDll, "Set_GPU_Number");
                    if (pAddressOfFunctionToCall == IntPtr.Zero)
                    {
                        DebugLog.WriteDbgLog2Outlog("Set_GPU_Number2 fail");
                        return 9999;
                    }
                    Set_GPU_Number GPU1id = (Set_GPU_Number)Marshal.GetDelegateForFunctionPointer(
                        pAddressOfFunctionToCall, typeof(Set_GPU_Number));
                    // A non-zero result from Set_GPU_Number skips the second GPU's fields, which
                    // keep their earlier values, but the method still returns the init code as
                    // success.
                    int val = GPU1id(1);

                    if (val == 0)
                    {
                        pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_GPU_name");
                        if (pAddressOfFunctionToCall == IntPtr.Zero)
                        {
                            DebugLog.WriteDbgLog2Outlog("GetGPU name2 fail");
                            return 9999;
                        }
                        GPU1_name = (Get_GPU_name)Marshal.GetDelegateForFunctionPointer(
                            pAddressOfFunctionToCall, typeof(Get_GPU_name));

                        GPUName2 = Marshal.PtrToStringUni(GPU1_name());

                        pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_GPU_Overclock_Max");
                        if (pAddressOfFunctionToCall == IntPtr.Zero)
                        {
                            DebugLog.WriteDbgLog2Outlog("GetGPU oc max2 fail");
                            return 9999;
                        }
                        GPU1_oc = (Get_GPU_Overclock_Max)Marshal.GetDelegateForFunctionPointer(
                            pAddressOfFunctionToCall, typeof(Get_GPU_Overclock_Max));
                        GPUOCMax2 = GPU1_oc();

                        pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_GPU_Overclock_range");
                        if (pAddressOfFunctionToCall == IntPtr.Zero)
                        {
                            DebugLog.WriteDbgLog2Outlog("Get_GPU_Overclock_range2 fail");
                            return 9999;
                        }
                        GPU1_rang = (Get_GPU_Overclock_range)Marshal.GetDelegateForFunctionPointer(
                            pAddressOfFunctionToCall, typeof(Get_GPU_Overclock_range));
                        GPUOCRange2 = GPU1_rang();

                        pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_Memory_range");
                        if (pAddressOfFunctionToCall == IntPtr.Zero)
                        {
                            DebugLog.WriteDbgLog2Outlog("Get_Memory_range2 fail");
                            return 9999;
                        }
                        Mem1_rang = (Get_Memory_range)Marshal.GetDelegateForFunctionPointer(
                            pAddressOfFunctionToCall, typeof(Get_Memory_range));
                        MemoryOCRange2 = Mem1_rang();

                        NVdeviceID2 = GPU1_devID(2);

                    }
                }

            }
            else
            {
                DebugLog.WriteDbgLog2Outlog("InitGPU_API Fail" + ret.ToString());
            }
            // The library is freed on both the success and the init-failure paths. Only the
            // export-missing returns above leave before this line.
            FreeLibrary(pDll);

            return ret;
        }
        /// <summary>
        /// Turns a native address into a uint so it fits COPYDATASTRUCT.lpData, which is declared
        /// as UInt32. Only SendMessageToCC calls it.
        /// </summary>
        [DllImport("DataAddress.dll")]
        private static extern uint DataAddress(IntPtr data1);

        /// <summary>
        /// Reads WMI item 84 directly. NvsrSolutionCheck reads the cached string WMI_84_GPUSwicth
        /// instead.
        /// </summary>
        public int GetGPUSwitch()
        {
            return Global.wmi.GetWMI(84);
        }

        public int EnergyStar15C
        {
            get { return _EnergyStar15C; }
            set { _EnergyStar15C = value; }
        }


        /// <summary>
        /// The getter refreshes the field from SystemInformation.PowerStatus on every read, so a
        /// value stored through the setter is lost on the next read. With the .NET enum, 0 is
        /// offline, 1 is online and 255 is unknown.
        /// </summary>
        public int PowerLineStatus
        {
            get
            {
                PowerStatus p = SystemInformation.PowerStatus;
                _iPowerLineStatus = (int)p.PowerLineStatus;
                return _iPowerLineStatus;
            }
            set { _iPowerLineStatus = value; }
        }

        public int LS_Status
        {
            get { return _LS_Status; }
            set { _LS_Status = value; }
        }

        public int TalkBIOS3G
        {
            get { return _TalkBIOS3G; }
            set { _TalkBIOS3G = value; }
        }


        public bool Audio_UV_LED
        {
            get { return _bAudio_UV_LED; }
            set { _bAudio_UV_LED = value; }
        }


        public int SoundDevStatus
        {
            get { return _iSounDev; }
        }


        /// <summary>
        /// Restarts battery checking only when pwrNotify exists. OnSystemResume calls the same
        /// method without that check.
        /// </summary>
        public void StartBatterCheck()
        {
            if (pwrNotify != null)
            {
                pwrNotify.UpdateCheckStatus();
            }
        }

        public int PC_Beep_Source
        {
            get { return _PC_Beep_Source; }
            set { _PC_Beep_Source = value; }
        }

        /// <summary>
        /// Stored as a "True" or "False" string under the settings key, and a missing value reads
        /// as false.
        /// </summary>
        public bool SupportFanLess
        {
            get { return Convert.ToBoolean(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "SupportFanLess", null)); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "SupportFanLess", value); }
        }

        public bool FanExists
        {
            get { return _FanExists; }
            set {
                 _FanExists = value;
            }

        }

        /// <summary>
        /// The getter always reads the registry and ignores _SupportDocking. The setter writes
        /// both, so the field matters only to code that reads it directly.
        /// </summary>
        public bool SupportDocking
        {
            get { return Convert.ToBoolean(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "SupportDocking", null)); }
            set
            {
                _SupportDocking = value;
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "SupportDocking", value);
            }

        }
        public int DockingStatus
        {
            // Convert.ToInt32 turns a missing value (null) into 0.
            get { return Convert.ToInt32(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "DockingStatus", null)); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "DockingStatus", value); }
        }



        /// <summary>
        /// The setter does more than store the flag: true restarts battery checking and false stops
        /// it. Assigning the same value again repeats that call.
        /// </summary>
        public bool OnSystemResume
        {
            get { return _OnSystemResume; }
            set
            {
                _OnSystemResume = value;
                if (_OnSystemResume)
                {
                    pwrNotify.UpdateCheckStatus();
                }
                else
                {
                    pwrNotify.StopBatteryCheck();
                }
            }

        }

        /// <summary>
        /// Read by SetFanAuto2OC, Get_CPU_vcore_reduce and CheckCPU_GPU_OC, which each restore a
        /// default when it is true.
        /// </summary>
        public bool LoadDefault
        {
            get { return _LoadDefault; }
            set
            {
                _LoadDefault = value;
            }

        }

        public bool SupportEthernetLED
        {
            get { return _SupportEthernetLED; }
            set
            {
                _SupportEthernetLED = value;
            }

        }

        public bool SynapticsFix
        {
            get { return _SynapticsFix; }
            set
            {
                _SynapticsFix = value;
            }

        }
        public bool SupportI2C_TP
        {
            get { return _SupportI2C_TP; }
            set { _SupportI2C_TP = value; }
        }

        public bool SupportBIOS_Airplane
        {
            get { return _SupportBIOS_Airplane; }
            set { _SupportBIOS_Airplane = value; }
        }

        public string Tenkey_Status
        {
            get
            {
                // The cast requires the stored value to be a string. The setter writes a string,
                // so values it wrote read back correctly.
                _strTenkey = (string)Registry.GetValue("HKEY_CURRENT_USER\\Software\\hotkey\\", "TenKey_Status", 1);
                return _strTenkey;
            }
            set
            {
                _strTenkey = value;
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\hotkey\\", "TenKey_Status", _strTenkey);
            }
        }

        #endregion

        #region ESS
        /// <summary>
        /// Passes the EC battery-low state straight to PowerNotify, which decides the action.
        /// </summary>
        public void GetECBatteryLow(bool BATLow)
        {
            pwrNotify.ECBatteryLowAction(BATLow);
        }
        #endregion

        #region Wol setting
        /// <summary>
        /// Builds one code from the last true condition checked. Shutdown gives 8, otherwise Fast
        /// Startup gives 4, otherwise S5 Wake-on-LAN gives 2, otherwise Allow Wakeup gives 1, and
        /// otherwise the code is 0. For example, with Wake-on-LAN and Fast Startup both on and no
        /// shutdown, data ends as 4.
        /// </summary>
        public void UpdateWolStatus(bool IsShutdown)
        {

            bool Wol = GetS5WakupOnLan();
            bool AllowWakeup = GetAllowWakeup();
            bool FastStartup = GetFastStartup();
            // 22 is the sub-function passed with WMI method 121. Other setters use the same 121
            // method with other sub-functions, some written in hex.
            int cmd = 22;
            uint data = 0;
            if (AllowWakeup)
                data = 1; //AllowWakeup on WolPacket

            if (Wol)
                data = 2; //Wol

            if (FastStartup)
                data = 4; //FastStartup

            // IsShutdown overrides every earlier choice, but the three registry readers above
            // still run first.
            if (IsShutdown)
            {
                data = 8; //shutdown in Hkey
            }

            Global.wmi.SetWMI(121, cmd, data);
            DebugLog.WriteDbgLog2Outlog("UpdateWol = " + data.ToString());

        }


        /// <summary>
        /// Returns true when the matched adapter's S5WakeOnLan value reads "1". A missing value
        /// also counts as "1" through the default argument, and no matching adapter gives false.
        /// </summary>
        private bool GetS5WakupOnLan()
        {
            string RegPath = GetRegPath();

            if (RegPath == null)
                return false;

            String S5WakeOnLan = Registry.GetValue(RegPath, "S5WakeOnLan", "1").ToString();

            if (S5WakeOnLan == "1")
                return true;

            return false;
        }


        /// <summary>
        /// Maps the adapter's PnPCapabilities value to an allow-wakeup flag. 0, 0x100 and any value
        /// not listed give true, while 0x10, 0x18 and 0x118 give false. A missing value defaults to
        /// 0x10 and so gives false, and no matching adapter also gives false.
        /// </summary>
        private bool GetAllowWakeup()
        {
            string RegPath = GetRegPath();
            if (RegPath == null)
                return false;

            UInt32 PnPCapabilities = Convert.ToUInt32(Registry.GetValue(RegPath, "PnPCapabilities", 0x10));

            bool AllowWakeup = false;
            switch (PnPCapabilities)
            {
                case 0:
                    AllowWakeup = true;
                    break;
                case 0x10:
                    AllowWakeup = false;
                    break;
                case 0x18:
                    AllowWakeup = false;
                    break;
                case 0x100:
                    AllowWakeup = true;
                    break;
                case 0x118:
                    AllowWakeup = false;
                    break;
                default:

                    AllowWakeup = true;
                    break;
            }
            return AllowWakeup;
        }

        /// <summary>
        /// Runs only when the product name contains the model string tested below or the customer
        /// code is "10". For every adapter class subkey whose DeviceInstanceID contains the USB ID
        /// string, it writes "*SelectiveSuspend" as the string "0" unless it already reads "0".
        /// </summary>
        public void Workaround_MIVOLIX_USBLan()
        {
            if (Global.features.GarneliaProductName.Contains("S510WU") || Global.features.Customer == "10")
            {
                try
                {
                    string PID = "USB\\VID_0BDA&PID_8153";
                    string DID = "1";
                    RegistryKey rgkchild = null;
                    RegistryKey key_FORMALLY_SEEN = Registry.LocalMachine.OpenSubKey("SYSTEM\\CurrentControlSet\\Control\\Class\\{4D36E972-E325-11CE-BFC1-08002BE10318}");
                    string[] subkes = key_FORMALLY_SEEN.GetSubKeyNames();
                    foreach (string k in subkes)
                    {
                        rgkchild = key_FORMALLY_SEEN.OpenSubKey(k);
                        // Subkeys without DeviceInstanceID give null and are skipped here, so the
                        // scan goes on to later subkeys.
                        DID = (string)rgkchild.GetValue("DeviceInstanceID");
                        if (DID != null)
                        {
                            if (DID.Contains(PID))
                            {
                                // RegistryKey.ToString returns the key's full name starting with
                                // HKEY_LOCAL_MACHINE, which is the form Registry.GetValue and
                                // SetValue take.
                                string SubKeypath = rgkchild.ToString();

                                string SelectiveSuspend = Registry.GetValue(SubKeypath, "*SelectiveSuspend", "1").ToString();
                                if (SelectiveSuspend != "0")
                                {
                                    // Writing under HKLM can throw when access is denied. The
                                    // catch then ends the whole scan silently, so later matching
                                    // adapters stay untouched.
                                    Registry.SetValue(SubKeypath, "*SelectiveSuspend", "0");
                                }
                            }
                        }

                    }
                }
                catch
                {

                }
            }
        }

        /// <summary>
        /// Uses firmware item 0x0F to pick the path: 1 starts the docking helper and anything else
        /// stops it. Both helpers repeat the model and customer gate, so each can also be called on
        /// its own.
        /// </summary>
        public void Workaround_MIVOLIX_Docking()
        {
            if (Global.features.GarneliaProductName.Contains("S510WU") || Global.features.Customer == "10")
            {
                if (Global.wmi.GetWMI(0x0F) == 1)
                {
                    Workaround_MIVOLIX_Docking_IN();
                }
                else
                {
                    Workaround_MIVOLIX_Docking_OUT();
                }
            }
        }


        /// <summary>
        /// Starts WEDocking.exe by bare file name with no window. Process.Close only releases this
        /// object's handle and leaves the helper running, and a start failure is ignored.
        /// </summary>
        public void Workaround_MIVOLIX_Docking_IN()
        {
            if (Global.features.GarneliaProductName.Contains("S510WU") || Global.features.Customer == "10")
            {
                try
                {

                    Process p = new Process();
                    p.StartInfo.FileName = "WEDocking.exe";
                    p.StartInfo.CreateNoWindow = true;
                    p.StartInfo.UseShellExecute = false;
                    p.Start();
                    p.Close();

                }
                catch
                {

                }
            }
        }
        
        /// <summary>
        /// Kills every WEDocking process and waits for each to exit before moving on. An exception
        /// from one kill ends the loop, so later instances keep running.
        /// </summary>
        public void Workaround_MIVOLIX_Docking_OUT()
        {
            if (Global.features.GarneliaProductName.Contains("S510WU") || Global.features.Customer == "10")
            {
                try
                {
                    Process[] myproc = Process.GetProcessesByName("WEDocking");
                    foreach (Process item in myproc)
                    {
                        Process p = Process.GetProcessById(item.Id);
                        p.Kill();
                        p.WaitForExit(); //don't finish until its really away

                    }
                }
                catch 
                {

                }
            }
        }


        /// <summary>
        /// Returns the full key name of the first adapter class subkey whose DeviceInstanceID
        /// contains the USB ID string. It returns null when no subkey matches, or when it reaches a
        /// subkey without DeviceInstanceID before any match.
        /// </summary>
        private string GetRegPath()
        {
            string PID = "USB\\VID_0BDA&PID_8153";
            string DID = "1";
            RegistryKey rgkchild = null;
            RegistryKey key_FORMALLY_SEEN = Registry.LocalMachine.OpenSubKey("SYSTEM\\CurrentControlSet\\Control\\Class\\{4D36E972-E325-11CE-BFC1-08002BE10318}");
            string[] subkes = key_FORMALLY_SEEN.GetSubKeyNames();
            foreach (string k in subkes)
            {
                rgkchild = key_FORMALLY_SEEN.OpenSubKey(k);
                DID = (string)rgkchild.GetValue("DeviceInstanceID");
                if (DID == null)
                    return null;

                if (DID.Contains(PID))
                {
                    return rgkchild.ToString();

                }

            }
            return null;
        }

        /// <summary>
        /// Reads the value as text, and the "1" default makes a missing value count as enabled. A
        /// DWORD 1 converts to "1", and any other value gives false.
        /// </summary>
        private bool GetFastStartup()
        {
            String HiberbootEnabled = Registry.GetValue("HKEY_LOCAL_MACHINE\\SYSTEM\\CurrentControlSet\\Control\\Session Manager\\Power", "HiberbootEnabled", "1").ToString();

            if (HiberbootEnabled == "1")
                return true;

            return false;
        }

        /// <summary>
        /// Returns false at once when the cached GPU-switch reading is "1". Otherwise it returns
        /// true after starting AuxSwitch only when a connected panel's EDID matches the oem.ini
        /// list.
        /// </summary>
        public bool NvsrSolutionCheck()
        {
            if (Global.features.WMI_84_GPUSwicth == "1")
            {
                return false;
            }
            if (IsNvsrEdid())
            {
                RunAuxSwitch();
                return true;
            }
            return false;

        }
        /// <summary>
        /// Reads a section into a 2048-byte buffer, decodes it as ASCII, trims the trailing NULs
        /// and splits on NUL. Each entry is cut before its "=". Every entry must contain "=", so an
        /// empty or missing section, which splits into one empty entry, makes Substring throw.
        /// </summary>
        private List<string> GetKeys(string iniFile, string category)
        {
            Byte[] buffer = new Byte[2048];

            GetPrivateProfileSection(category, buffer, 2048, iniFile);

            string[] tmp = Encoding.ASCII.GetString(buffer).
                            Trim('\0').Split('\0');

            List<string> result = new List<string>();

            foreach (string entry in tmp)
            {
                result.Add(entry.Substring(0, entry.IndexOf("=")));
            }

            return result; 
        }
        /// <summary>
        /// Returns exactly the 8 characters after each "=". For example, "X=1234ABCDzz" yields
        /// "1234ABCD". A value shorter than 8 characters, or an empty section, makes Substring
        /// throw, which IsNvsrEdid's catch turns into false.
        /// </summary>
        private List<string> GetValues(string iniFile, string category)
        {
            Byte[] buffer = new Byte[2048];

            GetPrivateProfileSection(category, buffer, 2048, iniFile);

            string[] tmp = Encoding.ASCII.GetString(buffer).
                            Trim('\0').Split('\0');

            List<string> result = new List<string>();

            foreach (string entry in tmp)
            {
                int idx = entry.IndexOf("=");
                result.Add(entry.Substring(idx + 1,8));
            }

            return result;
        }
        /// <summary>
        /// Matches each monitor reported by WMI against the NVSR_EDID list in oem.ini and returns
        /// true on the first match. Any exception, from the ini parsing, a missing EDID value or a
        /// short array, returns false.
        /// </summary>
        private bool IsNvsrEdid()
        {
            try
            {
                byte[] EDID;
                string keyname = "";
                List<string> NvsrKeyList = new List<string>();
                NvsrKeyList = GetValues(Application.StartupPath + "\\oem.ini", "NVSR_EDID");
                ManagementObjectSearcher searcher1 = new ManagementObjectSearcher("root\\WMI", "SELECT * FROM WmiMonitorID");
                foreach (ManagementObject Info in searcher1.Get())
                {
                    // Replace removes every "_0" in the instance name, not only a trailing one, to
                    // form the device path under the Enum key.
                    keyname = Info["InstanceName"].ToString().Replace("_0", "");
                    bool result = false;
                    EDID = (byte[])Registry.GetValue("HKEY_LOCAL_MACHINE\\SYSTEM\\CurrentControlSet\\Enum\\" + keyname + "\\Device Parameters", "EDID", "");
                    // Builds an 8-digit uppercase hex string from EDID bytes 12 to 15 in order.
                    // For example, bytes 0x12, 0x34, 0x56, 0x78 give "12345678". List.Contains
                    // compares case-sensitively, so the oem.ini values must use uppercase hex to
                    // match.
                    string matchstr = string.Format("{0:X2}", EDID[12]) + string.Format("{0:X2}", EDID[13]) + string.Format("{0:X2}", EDID[14]) + string.Format("{0:X2}", EDID[15]);
                    DebugLog.WriteDbgLog2Outlog("EDID=" + matchstr);
                    if (NvsrKeyList.Contains(matchstr))
                    {
                        result = true;
                    }
                    if (result)
                    {
                        return true;
                    }
                }
            }
            catch
            {
                return false;
            }

            return false;
        }

        /// <summary>
        /// Starts AuxSwitch.exe only from the application folder and returns quietly when the file
        /// is absent. The helper is not waited for.
        /// </summary>
        public void RunAuxSwitch()
        {
            
            {
                string fname = Application.StartupPath + "\\AuxSwitch.exe";
                if (!File.Exists(fname))
                    return;
                DebugLog.WriteDbgLog2Outlog("RunAuxSwitch");
                Process p = new Process();
                p.StartInfo.FileName = fname;
                p.StartInfo.CreateNoWindow = true;
                p.StartInfo.UseShellExecute = false;
                p.Start();
                p.Close();
            }
        }

        #endregion

        #region OEM setting
        /// <summary>
        /// Packs the timeout into sub-function 0x18 as seconds shifted left 8 with 0xff in the low
        /// byte. For example, 30 seconds becomes (30 &lt;&lt; 8) | 0xff = 0x1EFF = 7935, while 0 is
        /// sent as plain 0.
        /// </summary>
        public void SetKBLEDSleepTimer(int a)
        {
            DebugLog.WriteDbgLog2Outlog("SetKBLEDSleepTimer: " + a.ToString() + " sec");
            if (a == 0)
            {
                Global.wmi.SetWMI(121, 0x18, (uint)a);
                return;
            }
            a = (a << 8) | 0xff;
            Global.wmi.SetWMI(121, 0x18, (uint)a);
        }

        /// <summary>
        /// Sends the EC's stored boot-effect selection to firmware only when the EC reports support
        /// as exactly 1.
        /// </summary>
        public void SetKBSelectBootEffect()
        {
            if (Global.myDevice.myEC.KB_SupportKBSelectBootEffect == 1)
            {
                int KB_SelectBootEffect_data = Global.myDevice.myEC.KB_SelectBootEffect;
                DebugLog.WriteDbgLog2Outlog("KBSelectBootEffect: " + KB_SelectBootEffect_data.ToString());
                Global.wmi.SetWMI(121, 0x1E, (uint)KB_SelectBootEffect_data);
            }
        }

        /// <summary>
        /// Reads WMI item 66 and treats 65535 as 0. It then swaps 0 and 2 (0 returns 2 and 2
        /// returns 0) and passes every other value through unchanged.
        /// </summary>
        public int GetKBLEDSleepTimer_Defult()
        {
            int a = Global.wmi.GetWMI(66);
            if (a == 65535)
            {
                a = 0;
            }
            int b = a;
            if (b == 0)
            {
                return 2;
            }
            else if (b == 2)
            {
                return 0;
            }
            return b;
        }
        #endregion
        //========================== FanAuto2OC Start ==========================
        #region FanAuto2OC
        private void SetFanAuto2OC()
        {
            // On first run or when defaults are being loaded, it sends value 2 to sub-function
            // 0x10 first. The saved GPU fan offset is then always reapplied. That offset is parsed
            // with Convert.ToUInt16, so a non-numeric or negative stored string throws here.
            if (Global.features.IsHotkeyFirstRun || Global.features.LoadDefault)
                Global.wmi.SetWMI(121, 0x10, 2);

            uint GPUOffset = Convert.ToUInt16(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\", "GPUFanOffset", "0").ToString());
            SetGPUFanSpeedOffset(GPUOffset);
        }

        public int SupportCustomOc
        {
            get
            {
                // Reads the value as text and treats an empty string like "0". Int16 parsing then
                // gives the flag, and CheckFanAuto2OC acts only when it equals 1. The setter
                // stores the number as a string.
                string SupportCustomOC = Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\", "SupportCustomOc", "0").ToString();
                if (SupportCustomOC == "")
                    SupportCustomOC = "0";
                return Convert.ToInt16(SupportCustomOC);
            }
            set
            {
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\", "SupportCustomOc", value.ToString());
            }
        }
        public bool Support_MAXQ_FAN
        {
            // The getter always reads the EC subkey value, which CheckNV_MaxQ writes. The setter
            // only updates the private field, so assigning this property does not change what the
            // getter returns.
            get { return Convert.ToBoolean(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\EC", "SupportMaxQ_FAN", null)); }
            set
            {
                _Support_MAXQ_FAN = value;
            }
        }

        public bool Adapter230W
        {
            get { return _Adapter230W; }
            set
            {
                _Adapter230W = value;
            }
        }

        /// <summary>
        /// Turns on FanAuto2OC, both in the registry as "1" and in the SupportFanAuto2OC field,
        /// only when custom OC is 1, CPU OC and XMP are both unsupported, and the stored GPU OC
        /// value is "0". Otherwise it changes nothing.
        /// </summary>
        public void CheckFanAuto2OC()
        {
            if (SupportCustomOc == 1)
            {
                string val_s = Registry.GetValue("HKEY_CURRENT_USER\\Software\\hotkey\\", "SupportGPUOC", "0").ToString();
                // !(val_s != "0") is simply val_s == "0". A missing value defaults to "0" and
                // therefore passes.
                if (!Global.features.SupportCPUOC && !Global.features.SupportXMP && !(val_s != "0"))
                {
                    Registry.SetValue("HKEY_CURRENT_USER\\Software\\hotkey", "FanAuto2OC", "1");
                    SupportFanAuto2OC = true;
                }

            }
        }

        #endregion

        //========================== FanAuto2OC End ==========================

        #region TriggerCheckAPP

        public bool CheckAIDA64()
        {
            // Lowercases each running process name and returns true as soon as one contains the
            // substring tested below. It returns false when none do.
            foreach (Process p in Process.GetProcesses())
            {
                if (p.ProcessName.ToLower().Contains("aida64"))
                {
                    return true;
                }
            }
            return false;
        }
        //==== #108 Start
        public void TriggerCheckAPP()
        {
            // Each recognised substring sets one bit of val: 1, 2, 4, 16, 32, 64, 128, 256 and 512
            // in the order tested. One process can set several bits, and the tests are plain
            // substring matches on the lowercased name.
            uint val = 0;

            Process[] appProcess;

            appProcess = Process.GetProcesses();

            try
            {
                foreach (Process p in appProcess)
                {
                    string pName = p.ProcessName.ToLower();

                    if (pName.Contains("furmark"))
                        val = val | 1;
                    if (pName.Contains("prime95") || pName.Contains("prime"))
                        val = val | 2;
                    if (pName.Contains("aida64"))
                        val = val | 4;
                    if (pName.Contains("metro"))
                        val = val | 16;
                    if (pName.Contains("3dmark06"))
                        val = val | 32;
                    if (pName.Contains("witcher3"))
                        val = val | 64;
                    if (pName.Contains("bit"))
                        val = val | 128;
                    if (pName.Contains("3dmark11"))
                        val = val | 256;
                    if (pName.Contains("heaven"))
                        val = val | 512;

                }
            }
            catch
            {
                // If reading a process name throws, the whole pass is abandoned and NBCStatus, the
                // locks and the firmware status stay as they were.
                return;
            }

            // Acts only when the mask differs from the last one sent, so repeated polling with
            // unchanged processes costs one enumeration and nothing else. NBCStatus is updated
            // before the branches run.
            if (NBCStatus != val)
            {
                SetAPPStatus(val);
                NBCStatus = val;
                DebugLog.WriteDbgLog2Outlog("Send NBC Flag: " + val.ToString());
            }
            else
            {
                return;
            }
            // The branches form a priority chain and only the first match runs. For example, val =
            // 7 (bits 1, 2 and 4) takes this first branch and never reaches the bit 1 plus bit 4
            // branch. Limit_CPU and Limit_GPU are set before the lock call, because
            // Set_NVIDIA_Lock_Frequency turns the clock into 0 while all limit flags are false.
            if ((val & (0x00000001 << 0)) == (0x00000001 << 0) && (val & (0x00000001 << 1)) == (0x00000001 << 1))
            {
                DebugLog.WriteDbgLog2Outlog("NBC Start");
                if (NVIDIA_Lock_NBC != 0)
                {
                    Limit_CPU = true;
                    Limit_GPU = true;
                    Set_NVIDIA_Lock_Frequency(NVIDIA_Lock_NBC);
                }
                if (vcore_nbc != 0)
                {
                    // SetCPU_Voltage_Offset runs vcore.exe only while Limit_CPUVcore is false.
                    // Setting the flag after the call lets this first offset through and blocks
                    // later ones until Release_CPU_Voltage_Offset clears it.
                    Global.features.SetCPU_Voltage_Offset(vcore_nbc);
                    Limit_CPUVcore = true;
                }
            }
            else if ((val & (0x00000001 << 0)) == (0x00000001 << 0) && (val & (0x00000001 << 2)) == (0x00000001 << 2))
            {
                DebugLog.WriteDbgLog2Outlog("China NBC Start");
                if (NVIDIA_Lock_2burn != 0)
                {
                    Limit_CPU = true;
                    Limit_GPU = true;
                    Set_NVIDIA_Lock_Frequency(NVIDIA_Lock_2burn);
                }
                if (vcore_2burn != 0)
                {
                    Global.features.SetCPU_Voltage_Offset(vcore_2burn);
                    Limit_CPUVcore = true;
                }
            }
            else if ((val & (0x00000001 << 0)) == (0x00000001 << 0))
            {
                // Bit 1 alone, or bit 1 with bits other than 2 and 4, changes only the CPU offset
                // and leaves the GPU clock unlocked.
                DebugLog.WriteDbgLog2Outlog("furmark Start");
                if (vcore_nbc != 0)
                {
                    Global.features.SetCPU_Voltage_Offset(vcore_nbc);
                    Limit_CPUVcore = true;
                }
            }
            else if ((val & (0x00000001 << 1)) == (0x00000001 << 1))
            {
                DebugLog.WriteDbgLog2Outlog("prime95 Start");
                if (vcore_nbc != 0)
                {
                    Global.features.SetCPU_Voltage_Offset(vcore_nbc);
                    Limit_CPUVcore = true;
                }
            }
            else if ((val & (0x00000001 << 2)) == (0x00000001 << 2))
            {
                DebugLog.WriteDbgLog2Outlog("aida64 Start");
                if (vcore_aida64 != 0)
                {
                    Global.features.SetCPU_Voltage_Offset(vcore_aida64);
                    Limit_CPUVcore = true;
                }
                if (NVIDIA_Lock_aida64 != 0)
                {
                    Limit_CPU = true;
                    Limit_GPU = true;
                    Set_NVIDIA_Lock_Frequency(NVIDIA_Lock_aida64);
                }
            }
            else if ((val & (0x00000001 << 7)) == (0x00000001 << 7))
            {
                DebugLog.WriteDbgLog2Outlog("BurnIntest");
                if (NVIDIA_Lock_burnintest != 0)
                {
                    Limit_CPU = true;
                    Limit_GPU = true;
                    Set_NVIDIA_Lock_Frequency(NVIDIA_Lock_burnintest);
                }
            }
            else if ((val & (0x00000001 << 9)) == (0x00000001 << 9))
            {
                // Bit 512 causes a lock only while CheckUnigine is true. Otherwise the pass sends
                // the mask to firmware and changes nothing else.
                if (CheckUnigine)
                {
                    DebugLog.WriteDbgLog2Outlog("unigine");
                    if (NVIDIA_Lock_Unigine != 0)
                    {
                        Limit_CPU = true;
                        Limit_GPU = true;
                        Set_NVIDIA_Lock_Frequency(NVIDIA_Lock_Unigine);
                    }
                }
            }
            else
            {
                //No Special AP find.
                DebugLog.WriteDbgLog2Outlog("not found NBC AP");
                // Reached when none of bits 1, 2, 4, 128 or 512 are set. This includes masks such
                // as 16 or 256 alone, which are sent to firmware but release the locks here. The
                // unlock and restore happen only when a limit flag shows something was applied.
                if (Limit_CPU || Limit_GPU)
                {
                    Set_NVIDIA_Lock_Frequency(0);
                }
                if (Limit_CPUVcore)
                {
                    Global.features.Release_CPU_Voltage_Offset();
                }
                Limit_CPU = false;
                Limit_GPU = false;
                Limit_GPUTrubo = false;
            }


        }
        //#108 End
        public void TriggerCheckAPP1()
        {
            // Marks the firmware trigger and asks for a lock at NVBaseClock. The lock takes effect
            // only if a Limit flag is already set, because otherwise Set_NVIDIA_Lock_Frequency
            // turns it into 0.
            Trigger_WMI106 = true;
            Set_NVIDIA_Lock_Frequency(NVBaseClock);
        }


        #endregion

        #region ReleaseCheckAPP
        /// <summary>
        /// Undoes whatever TriggerCheckAPP applied: it unlocks the GPU when a clock limit was set
        /// and restores the saved CPU offset when Limit_CPUVcore was set. It then sends a 0 mask
        /// and clears every limit flag, so the next detection pass starts fresh.
        /// </summary>
        public void ReleaseCheckAPP()
        {
            Trigger_WMI106 = false;
            if (Limit_CPU || Limit_GPU)
            {
                Set_NVIDIA_Lock_Frequency(0);
            }
            if (Limit_CPUVcore)
            {
                Global.features.Release_CPU_Voltage_Offset();
            }

            DebugLog.WriteDbgLog2Outlog("NBC Stop");
            SetAPPStatus(0);
            NBCStatus = 0;
            Limit_CPU = false;
            Limit_GPU = false;
            Limit_GPUTrubo = false;
        }
        #endregion

        #region Trigger_New
        /// <summary>
        /// Builds the same process bit mask as TriggerCheckAPP for the first seven substrings, then
        /// reshapes it by adapter, trigger flags and model before choosing a lock. Enumeration here
        /// has no try/catch, so an exception reaches the caller.
        /// </summary>
        public void TriggerCheckAPP_New()
        {
            uint val = 0;

            Process[] appProcess;
            appProcess = Process.GetProcesses();
            foreach (Process p in appProcess)
            {
                string pName = p.ProcessName.ToLower();

                if (pName.Contains("furmark"))
                    val = val | 1;
                if (pName.Contains("prime95") || pName.Contains("prime"))
                    val = val | 2;
                if (pName.Contains("aida64"))
                    val = val | 4;
                if (pName.Contains("metro"))
                    val = val | 16;
                if (pName.Contains("3dmark06"))
                    val = val | 32;
                if (pName.Contains("witcher3"))
                    val = val | 64;
                if (pName.Contains("bit"))
                    val = val | 128;

            }
            // On the tested model with the 230 W adapter, either bit 1 or bit 4 without bit 2
            // becomes bits 1 and 4 together. For example, val = 1 becomes 5 and val = 4 becomes 5,
            // while any mask containing bit 2 is left alone.
            if (Global.features.Adapter230W)
            {
                if (Global.features.GarneliaProductName.Contains("P7577xDM"))
                {
                    if ((val & (0x0001)) == 1 && (val & (0x0002)) != 2)
                    {
                        val = val | (0x0004);
                    }
                    if ((val & (0x0004)) == 0x0004 && (val & (0x0002)) != 2)
                    {
                        val = val | (0x0001);
                    }

                }
            }
            if (Global.features.NBC_CPU_Trigger)
            {
                // With the CPU trigger set, only bits 1 and 4 survive (mask 0x05). For example,
                // val = 7 becomes 5, so the bit 2 branches below can no longer match.
                val = val & (0x05);
            }
            if (Global.features.NBC_GPU_Trigger)
            {
                // With the GPU trigger set, bit 4 is cleared (mask 0xfb). For example, val = 5
                // becomes 1, and bits 1, 2, 16, 32, 64 and 128 are kept.
                val = val & (0xfb);
            }
            if (Global.features.GarneliaProductName.Contains("W65KL"))
            {
                // For the first tested model, after a 100 ms pause, NBC1.exe gets "1" if any of
                // bits 1, 2 or 4 is set and "0" otherwise. No GPU lock or voltage change is made
                // on this path.
                Thread.Sleep(100);
                if ((val & (0x0001)) == 1 || (val & (0x0002)) == 2 || (val & (0x0004)) == 0x0004)
                {
                    RunEXE("NBC1.exe", "1");
                }
                else
                {
                    RunEXE("NBC1.exe", "0");
                }
            }
            else if (Global.features.GarneliaProductName.Contains("N85KP6"))
            {
                // On the second tested model, bits 1 and 2 together lock at NVIDIA_Lock_NBC, and
                // bits 1 and 4 together lock at NVIDIA_Lock_2burn and start NBC1.exe with "1".
                // Anything else unlocks (or locks at the base clock while Trigger_WMI106 is set)
                // and starts NBC1.exe with "0". These locks go through Set_NVIDIA_Lock_Frequency
                // and take effect only while a Limit flag is set.
                if ((val & (0x0001)) == 1 && (val & (0x0002)) == 2)
                {
                    Set_NVIDIA_Lock_Frequency(NVIDIA_Lock_NBC);
                }
                else if ((val & (0x0001)) == 1 && (val & (0x0004)) == 0x0004)
                {
                    Set_NVIDIA_Lock_Frequency(NVIDIA_Lock_2burn);
                    RunEXE("NBC1.exe", "1");
                }
                else
                {
                    if (!Trigger_WMI106)
                    {
                        Set_NVIDIA_Lock_Frequency(0);
                    }
                    else
                    {
                        Set_NVIDIA_Lock_Frequency(NVBaseClock);
                    }
                    RunEXE("NBC1.exe", "0");
                }
            }
            else if ((val & (0x0001)) == 1 && (val & (0x0004)) == 0x0004)
            {
                //Furmark + aida64
                if (NBC_CPU_Trigger)
                {
                    // Bits 1 and 4 are acted on only with the CPU trigger set, and only once per
                    // distinct mask. On an unchanged mask the return skips the trigger reset at
                    // the end of the method.
                    if (NBCStatus != val)
                    {
                        SetAPPStatus(val);
                        DebugLog.WriteDbgLog2Outlog("Talk BIOS AP");
                        NBCStatus = val;
                        Set_NVIDIA_Lock_Frequency(NVIDIA_Lock_2burn);
                        Global.features.SetCPU_Voltage_Offset(vcore_2burn);
                        NBC_CPU_Running = true;
                        DebugLog.WriteDbgLog2Outlog("Double Running");
                    }
                    else
                    {
                        return;
                    }
                }
            }
            else if (((val & (0x0001)) == 1 && (val & (0x0002)) == 2) || ((val & (0x0020)) == 32 || (val & (0x0040)) == 64))
            {
                //furmark+prime95 , 3D Mark06, witcher3
                if (NBC_GPU_Trigger)
                {
                    // Reached for bits 1 and 2 together, or for bit 32 or 64. It acts only with
                    // the GPU trigger set, applies the lock and offset once per distinct mask, and
                    // returns early on an unchanged mask.
                    if (NBCStatus != val)
                    {
                        SetAPPStatus(val);
                        DebugLog.WriteDbgLog2Outlog("Talk BIOS AP");
                        NBCStatus = val;
                        Set_NVIDIA_Lock_Frequency(NVIDIA_Lock_NBC);
                        Global.features.SetCPU_Voltage_Offset(vcore_nbc);
                        NBC_GPU_Running = true;
                        DebugLog.WriteDbgLog2Outlog("NBC Running");
                    }
                    else
                    {
                        return;
                    }
                }
            }
            else if ((val & (0x0002)) == 2)
            {
                //prime95 only , metro
                if (NBC_CPU_Trigger && NBCStatus == val)
                {
                    // Bit 2 without bit 1 causes no lock. The early return only skips the trigger
                    // reset when the CPU trigger is set and the mask is unchanged.
                    return;
                }
            }
            else if ((val & (0x0004)) == 0x0004)
            {
                //aida64 only
                if (NBC_CPU_Trigger)
                {
                    // Bit 4 alone, with the CPU trigger set, changes only the CPU offset to
                    // vcore_aida64. The GPU clock is left as it is.
                    if (NBCStatus != val)
                    {
                        SetAPPStatus(val);
                        DebugLog.WriteDbgLog2Outlog("Talk BIOS AP");
                        NBCStatus = val;
                        Global.features.SetCPU_Voltage_Offset(vcore_aida64);
                        NBC_CPU_Running = true;
                        DebugLog.WriteDbgLog2Outlog("NBC Running");
                    }
                    else
                    {
                        return;
                    }
                }
            }
            else if ((val & (0x0080)) == 0x0080)
            {
                if (NBC_GPU_Trigger)
                {
                    if (NBCStatus != val)
                    {
                        SetAPPStatus(val);
                        DebugLog.WriteDbgLog2Outlog("Talk BIOS AP");
                        NBCStatus = val;
                        // The GPU lock for bit 128 is skipped when its configured clock is 0.
                        // Unlike the other branches, an unchanged mask here falls through to the
                        // trigger reset.
                        if (NVIDIA_Lock_burnintest != 0)
                        {
                            Set_NVIDIA_Lock_Frequency(NVIDIA_Lock_burnintest);
                        }
                        NBC_GPU_Running = true;
                        DebugLog.WriteDbgLog2Outlog("BurnInTest Running");
                    }
                }
            }
            else
            {
                //其他OC软件
                if ((NBC_CPU_Running == true) || (NBC_GPU_Running == true))
                {
                    // Runs when no recognised combination matched and a lock is recorded as
                    // running. While Trigger_WMI106 is set, the GPU returns to NVBaseClock instead
                    // of being unlocked, and the CPU offset returns to vcore_base only when some
                    // offset is configured.
                    if (!Trigger_WMI106)
                    {
                        Set_NVIDIA_Lock_Frequency(0);
                    }
                    else
                    {
                        Set_NVIDIA_Lock_Frequency(NVBaseClock);
                    }
                    if (vcore_aida64 != 0 || vcore_2burn != 0 || vcore_nbc != 0)
                    {
                        Global.features.SetCPU_Voltage_Offset(vcore_base);
                    }
                    NBC_CPU_Running = false;
                    NBC_GPU_Running = false;
                    SetAPPStatus(0);
                    NBCStatus = 0;

                    DebugLog.WriteDbgLog2Outlog("Release All NBC");
                }
            }
            // Both triggers are consumed by one pass. The next pass needs them set again before
            // the guarded branches can act.
            NBC_CPU_Trigger = false;
            NBC_GPU_Trigger = false;
        }

        /// <summary>
        /// Does anything only while a Running flag is set, and clears Trigger_WMI106 and the
        /// firmware mask on each model path. The Running flags themselves stay set, so a later
        /// TriggerCheckAPP_New pass will run its release branch once more.
        /// </summary>
        public void ReleaseCheckAPP_New()
        {

            if ((NBC_CPU_Running == true) || (NBC_GPU_Running == true))
            {
                Trigger_WMI106 = false;
                if (Global.features.GarneliaProductName.Contains("W65KL"))
                {
                    RunEXE("NBC1.exe", "0");
                    Thread.Sleep(100);
                }
                else if (Global.features.GarneliaProductName.Contains("N85KP6"))
                {
                    Set_NVIDIA_Lock_Frequency(0);
                    RunEXE("NBC1.exe", "0");
                    Thread.Sleep(100);
                }
                else
                {
                    Set_NVIDIA_Lock_Frequency(0);
                    if (vcore_aida64 != 0 || vcore_2burn != 0 || vcore_nbc != 0)
                    {
                        Global.features.SetCPU_Voltage_Offset(vcore_base);
                    }
                }
                SetAPPStatus(0);
                NBCStatus = 0;
            }
        }

        #endregion

        #region GetLock GPU NBC AIDA64

        /// <summary>
        /// Holds the last mask sent to firmware through SetAPPStatus. Both detection methods
        /// compare against it to avoid sending duplicates, and the release methods reset it to 0.
        /// </summary>
        public uint NBCStatus = 0;

        /// <summary>
        /// Turns byte-packed firmware percentages into absolute lock clocks. For each byte, 0 means
        /// no lock (0), 1 means exactly NVBaseClock, and any other value n gives NVBaseClock minus
        /// n percent.
        /// </summary>
        public void GetLock_NVIDIA_clock()
        {
            int a = Global.wmi.GetWMI(64);
            // Only item 64 treats 0xfff as "no data". Item 63 below is used as read.
            if (a == 0xfff)
                a = 0;

            // Takes the base clock from myGPU here, replacing the value GetGPUOC stored, so this
            // method must run after myGPU has its clock.
            NVBaseClock = Global.myDevice.myGPU.NVBaseClock;

            int val = a;
            // The low byte feeds NVIDIA_Lock_2burn, the second byte feeds NVIDIA_Lock_NBC and the
            // third feeds NVIDIA_Lock_burnintest. Bits above 23 are ignored.
            int NVIDIA_Lock_NBC_Percent = val & 255;
            int NVIDIA_Lock_ = (val >> 8) & 255;
            int NVIDIA_Lock_burnintest_Percent = (val >> 16) & 255;
            if (NVIDIA_Lock_NBC_Percent == 0)
            {
                NVIDIA_Lock_2burn = 0;
            }
            else if (NVIDIA_Lock_NBC_Percent == 1)
            {
                NVIDIA_Lock_2burn = NVBaseClock;
            }
            else
            {
                // Uses integer arithmetic, for example 1400 - (1400 * 15) / 100 = 1400 - 210 =
                // 1190. The division truncates, so 1395 * 7 / 100 = 97 and gives 1298.
                NVIDIA_Lock_2burn = NVBaseClock - ((NVBaseClock * NVIDIA_Lock_NBC_Percent) / 100);
            }
            if (NVIDIA_Lock_ == 0)
            {
                NVIDIA_Lock_NBC = 0;
            }
            else if (NVIDIA_Lock_ == 1)
            {
                NVIDIA_Lock_NBC = NVBaseClock;
            }
            else
            {
                NVIDIA_Lock_NBC = NVBaseClock - ((NVBaseClock * NVIDIA_Lock_) / 100);
            }
            if (NVIDIA_Lock_burnintest_Percent == 0)
            {
                NVIDIA_Lock_burnintest = 0;
            }
            else if (NVIDIA_Lock_burnintest_Percent == 1)
            {
                NVIDIA_Lock_burnintest = NVBaseClock;
            }
            else
            {
                NVIDIA_Lock_burnintest = NVBaseClock - ((NVBaseClock * NVIDIA_Lock_burnintest_Percent) / 100);
            }
            DebugLog.WriteDbgLog2Outlog("NVBaseClock: " + NVBaseClock.ToString());
            DebugLog.WriteDbgLog2Outlog("NVIDIA_Lock_2burn: " + NVIDIA_Lock_2burn.ToString());
            DebugLog.WriteDbgLog2Outlog("NVIDIA_Lock_NBC: " + NVIDIA_Lock_NBC.ToString());
            DebugLog.WriteDbgLog2Outlog("NVIDIA_Lock_burnintest: " + NVIDIA_Lock_burnintest.ToString());

            // The same percentage rule applies to the three bytes of item 63, which fill
            // NVIDIA_Lock_aida64, NVIDIA_Lock_Unigine and NVIDIA_Lock_RealBench.
            a = Global.wmi.GetWMI(63);
            val = a;
            NVIDIA_Lock_aida64 = val & 255;
            NVIDIA_Lock_Unigine = (val >> 8) & 255;
            NVIDIA_Lock_RealBench = (val >> 16) & 255;
            if (NVIDIA_Lock_aida64 == 0)
            {
                NVIDIA_Lock_aida64 = 0;
            }
            else if (NVIDIA_Lock_aida64 == 1)
            {
                NVIDIA_Lock_aida64 = NVBaseClock;
            }
            else
            {
                NVIDIA_Lock_aida64 = NVBaseClock - ((NVBaseClock * NVIDIA_Lock_aida64) / 100);
            }
            if (NVIDIA_Lock_Unigine == 0)
            {
                NVIDIA_Lock_Unigine = 0;
            }
            else if (NVIDIA_Lock_Unigine == 1)
            {
                NVIDIA_Lock_Unigine = NVBaseClock;
            }
            else
            {
                NVIDIA_Lock_Unigine = NVBaseClock - ((NVBaseClock * NVIDIA_Lock_Unigine) / 100);
            }
            if (NVIDIA_Lock_RealBench == 0)
            {
                NVIDIA_Lock_RealBench = 0;
            }
            else if (NVIDIA_Lock_RealBench == 1)
            {
                NVIDIA_Lock_RealBench = NVBaseClock;
            }
            else
            {
                NVIDIA_Lock_RealBench = NVBaseClock - ((NVBaseClock * NVIDIA_Lock_RealBench) / 100);
            }

            DebugLog.WriteDbgLog2Outlog("NVIDIA_Lock_aida64: " + NVIDIA_Lock_aida64.ToString());
            DebugLog.WriteDbgLog2Outlog("NVIDIA_Lock_Unigine: " + NVIDIA_Lock_Unigine.ToString());
            DebugLog.WriteDbgLog2Outlog("NVIDIA_Lock_RealBench: " + NVIDIA_Lock_RealBench.ToString());

            // Ends by asking the DLL to unlock both GPUs, so the computed values are only stored
            // and no lock stays active after setup.
            Set_NVIDIA_Lock_Frequency(0);

        }
        #endregion

        /// <summary>
        /// Locks every GPU at NVBaseClock by calling Lock_Frequency directly. This skips the
        /// IsCPU_GPU_OC check in Set_NVIDIA_Lock_Frequency, and the method does nothing while any
        /// Limit flag is already set.
        /// </summary>
        public void LockGPUBase()
        {
            if (Limit_CPU || Limit_GPU || Limit_GPUTrubo)
            {
                return;
            }
            DebugLog.WriteDbgLog2Outlog("Set_NVIDIA_Lock_Frequency: " + NVBaseClock.ToString());
            IntPtr pDll = IntPtr.Zero;
            pDll = LoadLibrary("NVGPU_DLL.dll");
            if (pDll == IntPtr.Zero)
            {
                return;
            }
            IntPtr pAddressOfFunctionToCall = GetProcAddress(pDll, "InitGPU_API");

            if (pAddressOfFunctionToCall == IntPtr.Zero)
            {
                DebugLog.WriteDbgLog2Outlog("init fail");
                return;
            }

            InitGPU_API GPU_API = (InitGPU_API)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(InitGPU_API));

            int ret = GPU_API();
            // Only init result 0 leads to the lock. For any other result the code logs and falls
            // through, and Limit_GPUTrubo is still set at the end.
            if (ret == 0)
            {
                pAddressOfFunctionToCall = GetProcAddress(pDll, "Lock_Frequency");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                {
                    DebugLog.WriteDbgLog2Outlog("Lock_Frequency");
                    return;
                }
                Lock_Frequency GPU_Freq = (Lock_Frequency)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(Lock_Frequency));

                GPU_Freq(0, NVBaseClock);
                if (GPU_TotalNumber >= 2)
                {
                    GPU_Freq(1, NVBaseClock);
                }
            }
            else
            {
                DebugLog.WriteDbgLog2Outlog("InitGPU_API Fail" + ret.ToString());
            }
            FreeLibrary(pDll);
            DebugLog.WriteDbgLog2Outlog("Set NV Trubo OFF. " + Global.features.NVBaseClock.ToString());
            // This flag blocks further LockGPUBase calls, lets Set_NVIDIA_Lock_Frequency pass
            // non-zero clocks, and is what ReleasrLockGPUBase checks.
            Limit_GPUTrubo = true;
        }
        /// <summary>
        /// Unlocks only if LockGPUBase got as far as setting Limit_GPUTrubo. The flag is cleared
        /// before the call, and the call passes 0 regardless.
        /// </summary>
        public void ReleasrLockGPUBase()
        {
            if (Limit_GPUTrubo == true)
            {
                Limit_GPUTrubo = false;
                Set_NVIDIA_Lock_Frequency(0);
                DebugLog.WriteDbgLog2Outlog("Set NV Trubo ON. ");
            }
        }

        /// <summary>
        /// Unpacks firmware item 69 one byte per offset, each multiplied by 10 and negated. For
        /// example, 0x05040302 gives vcore_2burn -20, vcore_nbc -30, vcore_aida64 -40 and
        /// vcore_base -50. If the read throws, the earlier values stay.
        /// </summary>
        public void Get_CPU_vcore_reduce()
        {
            try
            {
                int val = Convert.ToInt32(Global.wmi.GetWMI(69));
                vcore_2burn = val & 255;
                vcore_2burn = vcore_2burn * 10;
                vcore_2burn = 0 - vcore_2burn;
                vcore_nbc = (val >> 8) & 255;
                vcore_nbc = vcore_nbc * 10;
                vcore_nbc = 0 - vcore_nbc;
                vcore_aida64 = (val >> 16) & 255;
                vcore_aida64 = vcore_aida64 * 10;
                vcore_aida64 = 0 - vcore_aida64;
                vcore_base = (val >> 24) & 255;
                vcore_base = vcore_base * 10;
                vcore_base = 0 - vcore_base;
            }
            catch
            {

            }
            // When the hotkey status is 0 or defaults are being loaded, the override is cleared
            // and vcore_base is stored as the boot offset through the sign-bit encoding of
            // Voltage_Offset.
            if ((int)Global.HkeyStatus == 0 || Global.features.LoadDefault)
            {
                Voltage_Override = 0;
                Voltage_Offset = Convert.ToInt32(vcore_base);
                return;
            }
        }

        /// <summary>
        /// Sends the detection mask to firmware through sub-function 0x17 of method 121. 0 tells it
        /// that no recognised load is running.
        /// </summary>
        private void SetAPPStatus(uint status)
        {
            Global.wmi.SetWMI(121, 0x17, status);

        }

        /// <summary>
        /// One signature serves both the core-clock export Lock_Frequency and the memory export
        /// Lock_Frequency_MEM.
        /// </summary>
        private delegate void Lock_Frequency(int GPUindex, int freqkHz);
        /// <summary>
        /// Applies a GPU core clock lock to index 0, and to index 1 when two GPUs are known. A
        /// clock of 0 unlocks.
        /// </summary>
        public void Set_NVIDIA_Lock_Frequency(int Freq)
        {
            // The precedence is fixed: while CPU/GPU OC is active the clock is always 0, and
            // otherwise it is forced to 0 unless at least one Limit flag is set. Callers therefore
            // set the limit flags before calling.
            if (IsCPU_GPU_OC)
            {
                Freq = 0;
                DebugLog.WriteDbgLog2Outlog("Now OC, Not lock GPU freq");
            }
            else if (Limit_CPU == false && Limit_GPU == false && Limit_GPUTrubo == false)
            {
                Freq = 0;
            }
            DebugLog.WriteDbgLog2Outlog("Set_NVIDIA_Lock_Frequency: " + Freq.ToString());
            IntPtr pDll = IntPtr.Zero;
            pDll = LoadLibrary("NVGPU_DLL.dll");
            if (pDll == IntPtr.Zero)
            {
                return;
            }
            IntPtr pAddressOfFunctionToCall = GetProcAddress(pDll, "InitGPU_API");

            if (pAddressOfFunctionToCall == IntPtr.Zero)
            {
                DebugLog.WriteDbgLog2Outlog("init fail");
                return;
            }

            InitGPU_API GPU_API = (InitGPU_API)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(InitGPU_API));

            int ret = GPU_API();
            if (ret == 0)
            {
                pAddressOfFunctionToCall = GetProcAddress(pDll, "Lock_Frequency");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                {
                    DebugLog.WriteDbgLog2Outlog("Lock_Frequency");
                    return;
                }
                Lock_Frequency GPU_Freq = (Lock_Frequency)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(Lock_Frequency));

                GPU_Freq(0, Freq);
                if (GPU_TotalNumber >= 2)
                {
                    GPU_Freq(1, Freq);
                }
            }
            else
            {
                DebugLog.WriteDbgLog2Outlog("InitGPU_API Fail" + ret.ToString());
            }
            FreeLibrary(pDll);
        }

        /// <summary>
        /// Sends 810 to the memory lock export when true and 0 when false. Unlike the core clock
        /// path, it does not consult IsCPU_GPU_OC or the Limit flags.
        /// </summary>
        public void Set_NVIDIA_MemoryDown(bool ststus)
        {
            int Freq = 0;
            if (ststus)
            {
                Freq = 810;
            }
            else
            {
                Freq = 0;
            }
            
            IntPtr pDll = IntPtr.Zero;
            pDll = LoadLibrary("NVGPU_DLL.dll");
            if (pDll == IntPtr.Zero)
            {
                return;
            }
            IntPtr pAddressOfFunctionToCall = GetProcAddress(pDll, "InitGPU_API");

            if (pAddressOfFunctionToCall == IntPtr.Zero)
            {
                DebugLog.WriteDbgLog2Outlog("init fail");
                return;
            }

            InitGPU_API GPU_API = (InitGPU_API)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(InitGPU_API));

            int ret = GPU_API();
            if (ret == 0)
            {
                pAddressOfFunctionToCall = GetProcAddress(pDll, "Lock_Frequency_MEM");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                {
                    DebugLog.WriteDbgLog2Outlog("Lock_Frequency_MEM");
                    return;
                }
                Lock_Frequency GPU_Freq = (Lock_Frequency)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(Lock_Frequency));

                GPU_Freq(0, Freq);
                if (GPU_TotalNumber >= 2)
                {
                    GPU_Freq(1, Freq);
                }
            }
            else
            {
                DebugLog.WriteDbgLog2Outlog("InitGPU_API Fail" + ret.ToString());
            }
            FreeLibrary(pDll);
        }

        #region PE329_Workaround_20150129
        /// <summary>
        /// The properties in this region are plain string holders. Other parts of the program
        /// assign and read them.
        /// </summary>
        public string FanAuto2OC
        {
            get { return _FanAuto2OC; }
            set
            {
                _FanAuto2OC = value;
            }
        }
        public string FanSpeed_Backup
        {
            get { return _FanSpeed_Backup; }
            set
            {
                _FanSpeed_Backup = value;
            }
        }

        public string IsSbxTmpOff
        {
            get { return _isSbxTmpOff; }
            set
            {
                _isSbxTmpOff = value;
            }
        }

        public string OnDc15
        {
            get { return _OnDc15; }
            set
            {
                _OnDc15 = value;
            }
        }

        public string SupportGPUOC
        {
            get { return _SupportGPUOC; }
            set { _SupportGPUOC = value; }
        }

        //===================
        public string Sbx
        {
            get { return _sbx; }
            set { _sbx = value; }
        }

        public string Sbx_notify
        {
            get { return _sbx_notify; }
            set { _sbx_notify = value; }
        }

        public string Hp
        {
            get { return _hp; }
            set { _hp = value; }
        }

        public string Stereo
        {
            get { return _stereo; }
            set { _stereo = value; }
        }

        public string Lock2Direct
        {
            get { return _Lock2Direct; }
            set { _Lock2Direct = value; }
        }

        public string SupportFlexiAccess
        {
            get { return _SupportFlexiAccess; }
            set { _SupportFlexiAccess = value; }

        }

        public string HotkeyStatus
        {
            get { return _HotkeyStatus; }
            set { _HotkeyStatus = value; }
        }
        #endregion
        #region 3g solution
        /// <summary>
        /// Declared without explicit values, so EXTERNAL is 0, INTEGRATED is 1 and HEADPHONE is 2.
        /// </summary>
        public enum enumPhoneJack
        {
            EXTERNAL,
            INTEGRATED,
            HEADPHONE
        }

        #endregion
        #region
        /// <summary>
        /// Declaration order fixes the numbers, from all = 0 through none = 5.
        /// </summary>
        public enum KbPart
        {
            all, left, mid, right, touchpad, none
        }
        #endregion

        #region CheckUsbMouseOut for (DeviceRegionSupport)S510WU_TPOff
        /// <summary>
        /// Returns false when any pointing device's PNPDeviceID contains "USB" in any letter case.
        /// It returns true when none does, including when WMI lists no pointing devices.
        /// </summary>
        private bool CheckUsbMouseOut()
        {
            ManagementObjectSearcher searcher1 = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_PointingDevice");
            foreach (ManagementObject Info in searcher1.Get())
            {
                if (Convert.ToString(Info["PNPDeviceID"]).ToUpper().Contains("USB"))
                {
                    return false;//USB Mouse Detected.
                }
            }
            return true;//USB Mouse Out.
        }

        /// <summary>
        /// Returns true when the Precision TouchPad "LeaveOnWithMouse" value is "0", or when the
        /// other stored setting equals 51. A missing LeaveOnWithMouse value defaults to "1", so it
        /// does not count.
        /// </summary>
        private bool Setting4UsbMouseInTpOff()
        {
            string val = "0";

            val = Registry.GetValue("HKEY_CURRENT_USER\\SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\PrecisionTouchPad", "LeaveOnWithMouse", "1").ToString();
            if (val == "0")
            {//Precision TouchPad including setting: Leave touchpad on when a mouse is connected
                return true;
            }

            try
            {
                val = Registry.GetValue("HKEY_CURRENT_USER\\SOFTWARE\\Synaptics\\SynTPEnh\\", "DisableIntPDFeature", "0").ToString();
            }
            catch
            {
                // A missing second key makes GetValue return null and ToString throw. This catch
                // turns that into null, which the check below treats as "setting not present".
                val = null;
            }

            if (val != null && val != "" && val != "0")
            {
                if (Convert.ToInt32(val) == 51)
                {//SYNAPTICS TouchPad including setting: Disable touchpad when external pointing device is connected
                    return true;
                }
            }

            return false;
        }
        #endregion

        #region TouchPad

        /// <summary>
        /// Reads the touchpad state from firmware item 9 on non-I2C systems, and from the Windows
        /// Precision TouchPad registry flag on I2C systems. Either way it mirrors the result into
        /// the TouchPad registry value.
        /// </summary>
        public int GetTouchPad()
        {
            if (!SupportI2C_TP)
            {
                int val = Global.wmi.GetWMI(9);
                TouchPad = val;
                DebugLog.WriteDbgLog2Outlog("TouchPas Status: " + val.ToString());
                return val;
            }
            else
            {
                if (GetI2C_TP())
                {
                    TouchPad = 1;
                    return 1;
                }
                TouchPad = 0;
                return 0;
            }
        }

        /// <summary>
        /// Writes the registry copy first, then applies the change. Non-I2C systems use firmware
        /// method 42. I2C systems toggle through the keyboard chord, where any non-zero value means
        /// enabled.
        /// </summary>
        public void SetTouchPad(int value)
        {
            TouchPad = value;
            if (!SupportI2C_TP)
            {
                Global.wmi.SetWMI(42, (uint)value);
            }
            else
            {
                SetI2C_TP(Convert.ToBoolean(value));
            }
            DebugLog.WriteDbgLog2Outlog("SetTouchPad " + value.ToString());
        }

        #endregion

        #region CCD

        /// <summary>
        /// Reading uses firmware item 6 while SetCCD writes through method 34. Both keep the CCD
        /// registry value in step.
        /// </summary>
        public int GetCCD()
        {
            int val = Global.wmi.GetWMI(6);
            CCD = val;
            return val;

        }

        public void SetCCD(int value)
        {
            CCD = value;
            Global.wmi.SetWMI(34, (uint)value);
            DebugLog.WriteDbgLog2Outlog("SetCCD " + value.ToString());
        }
        #endregion

        #region TouchPad_LEDframe

        /// <summary>
        /// The read comes from item 68, while SetTouchPad_LEDframe writes through sub-function 15
        /// of method 121.
        /// </summary>
        public int GetTouchPad_LEDframe()
        {
            return Global.wmi.GetWMI(68);
        }

        public void SetTouchPad_LEDframe(int value)
        {
            Global.wmi.SetWMI(121, 15, (uint)value);
            DebugLog.WriteDbgLog2Outlog("SetTouchPad_LEDframe " + value.ToString());
        }
        #endregion

        #region WhiteKB_Brightness

        public int GetWhiteKB_Brightness()
        {
            return Global.wmi.GetWMI(61);
        }
        #endregion

        #region PowerConverationMode

        public void SetPowerConverationMode(uint value)
        {
            Global.wmi.SetWMI(79, value);
            DebugLog.WriteDbgLog2Outlog("SetPowerConverationMode " + value.ToString());
        }
        #endregion

        #region Docking and WeCamera

        /// <summary>
        /// Returns firmware item 67. No member of this class calls it.
        /// </summary>
        private int GetDockingSupport()
        {
            return Global.wmi.GetWMI(67);
        }

        public void SetTenkey(uint data)
        {
            Global.wmi.SetWMI(21, data);
        }



        public void SetDocking(uint value)
        {
            Global.wmi.SetWMI(88, value);
        }

        public void SetMuteLed(uint value)
        {
            Global.wmi.SetWMI(87, value);
        }

        /// <summary>
        /// Starts rsch.exe with no arguments and does not wait for it.
        /// </summary>
        public void SetRescanUSBDev()
        {
            RunEXE("rsch.exe", "");
        }

        /// <summary>
        /// Maps the stored es_status to BatteryCharge: "1" gives 0, and anything else, including a
        /// missing value that defaults to "0", gives 1.
        /// </summary>
        public void UpdateBattery4Es()
        {

            if (Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\", "es_status", "0").ToString() == "1")
            { 
                BatteryCharge = 0;
            }
            else
            {
                BatteryCharge = 1;
            }
        }
        #endregion

        #region PowerPlan
        public Guid GetPowerPlan()
        {
            return CallingVariations.GetActivePowerPlanGUID();

        }
        #endregion

        #region FAN
        /// <summary>
        /// Returns 2 without touching firmware when fan speed reading is unsupported. Otherwise it
        /// returns firmware item 97.
        /// </summary>
        public int GetFanSpeed()
        {
            if (!FanSpeedSupport)
                return 2;
            return Global.wmi.GetWMI(97);
        }
        #endregion



        #region USB hub
        public void OpenUsbHubCheck()
        {
            RunEXE("P65_USB.exe", "");
        }

        #endregion

        #region DevCheck
        public void OpenDevCheck(string args)
        {
            RunEXE("devcheck.exe", args);
        }
        #endregion

        #region Battery charge

        public int GetBatteryCharge()
        {

            return Global.wmi.GetWMI(119);
        }
        #endregion

        /// <summary>
        /// Does nothing when the airplane device disables it. When the Windows radio state differs
        /// from data, it calls GetWMI(109) and discards the result, so data is used only for that
        /// comparison and for the log.
        /// </summary>
        public void SetAirplaneMode(int data)
        {
            if (Global.myDevice.myAirplaneMode.Disable_Airplane)
            {
                return;
            }

            if (GetAirplaneMode() != data)
            {
                int nouse = Global.wmi.GetWMI(109);
                DebugLog.WriteDbgLog2Outlog("SetAirplaneMode " + data.ToString());
            }

        }

        public int GetAirplaneMode()
        {
            // Reads the default value of SystemRadioState and casts it to int, so the value must
            // be a DWORD. A missing value gives the default 0.
            return (int)(Registry.GetValue("HKEY_LOCAL_MACHINE\\SYSTEM\\CurrentControlSet\\Control\\RadioManagement\\SystemRadioState", "", 0));
        }

        /// <summary>
        /// Applies the left-Win key setting through sub-function 5 of method 121 and then stores it
        /// in the registry. The setting is stored through Global.features rather than this.
        /// </summary>
        public void SetLWinKey(int data)
        {
            Global.wmi.SetWMI(121, 5, (uint)data);
            Global.features.LeftWinKeys = data;
            DebugLog.WriteDbgLog2Outlog("SetLWinKey " + data.ToString());
        }

        public void Set3DHeadPhone(int value)
        {
            // 0x79 is 121, the same method that other setters write in decimal. Sub-function 13
            // carries the value as given.
            Global.wmi.SetWMI(0x79, 13, (uint)value);
            DebugLog.WriteDbgLog2Outlog("Set3DHeadPhone " + value.ToString());
        }

        public void SetLCD_BackLight(int value)
        {
            Global.wmi.SetWMI(94, (uint)value);
            DebugLog.WriteDbgLog2Outlog("SetLCD_BackLight " + value.ToString());
        }

        public void SetGPUSwitch(int value)
        {
            Global.wmi.SetWMI(0x79, 11, (uint)value);
            DebugLog.WriteDbgLog2Outlog("SetGPUSwitch " + value.ToString());
        }

        public void SetMemoryVoltage(int value)
        {
            Global.wmi.SetWMI(0x79, 0x13, (uint)value);
            DebugLog.WriteDbgLog2Outlog("SetMemoryVoltage " + value.ToString());
        }

        /// <summary>
        /// Modes 0 and 2 first store and send the fan offset, and then every mode is set on the EC.
        /// The offset is ignored for other modes.
        /// </summary>
        public void SetFanMode(int value, int FanOffset)
        {
            if (value == 0 || value == 2)
            {
                Global.myDevice.myEC.Offset = FanOffset;
                Global.myDevice.myEC.SetFanSpeedOffset(FanOffset);
            }
            Global.myDevice.myEC.SetFanModeNotToCC(value);
        }

        public void SetACOff(int value)
        {
            Global.wmi.SetWMI(0x79, 28, (uint)value);
            DebugLog.WriteDbgLog2Outlog("SetACOff= " + value.ToString());
        }
        public void SetBatteryFlexiDischange(int value)
        {
            // 0x76 is 118, a different method from the 121 used by most setters here, with
            // sub-function 7.
            Global.wmi.SetWMI(0x76, 7, (uint)value);
            DebugLog.WriteDbgLog2Outlog("SetBatteryFlexiDischange= " + value.ToString());
        }
        public void SetBatteryRefresh(int value)
        {
            Global.wmi.SetWMI(0x79, 0x1d, (uint)value);
        }

        /// <summary>
        /// Sends one key press and release with scan code 0x45 and the extended-key flag. The local
        /// KEYEVENTF_KEYUP hides the class constant of the same name; both are 2.
        /// </summary>
        public void SetKBLedIndicator(byte key)
        {
            const int KEYEVENTF_EXTENDEDKEY = 0x1;
            const int KEYEVENTF_KEYUP = 0x2;
            keybd_event(key, 0x45, KEYEVENTF_EXTENDEDKEY | 0, 0);
            keybd_event(key, 0x45, KEYEVENTF_EXTENDEDKEY | KEYEVENTF_KEYUP, 0);
        }

        #region Support Internet LED
        /// <summary>
        /// Starts a WMI watcher for adapter operational-status events with a one-second timeout and
        /// a block size of 1, then syncs the LED once straight away. The watcher lives only in a
        /// local variable and keeps running after this method returns.
        /// </summary>
        public void EthernetLEDSupport()
        {
            String Scope = "root\\wmi";
            string Query = "select * from MSNdis_StatusOperationalStatus";
            System.Management.EventWatcherOptions wmiOpts = new System.Management.EventWatcherOptions(null, new System.TimeSpan(0, 0, 1), 1);
            ManagementEventWatcher wmiSender = new ManagementEventWatcher(Scope, Query, wmiOpts);
            
            wmiSender.EventArrived += new System.Management.EventArrivedEventHandler(watcher_EthernetLEDEventArrived);
            wmiSender.Start();
            //Initial EtherentLED

            try
            {
                // Looks only for the adapter whose connection name is exactly "Ethernet". A
                // renamed connection matches nothing and leaves the LED unchanged.
                ManagementObjectSearcher searcherModel = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_NetworkAdapter WHERE NetConnectionID = 'Ethernet'");
                foreach (ManagementObject Info in searcherModel.Get())
                {
                    if (Info["NetEnabled"].ToString() == "True")
                    {

                        SetEthernetLED(true);
                    }
                    else if (Info["NetEnabled"].ToString() == "False")
                    {
                        SetEthernetLED(false);
                    }
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// Every status event re-queries the named adapter and sets the LED from NetEnabled. Any
        /// exception, such as a null NetEnabled, is swallowed and leaves the LED as it was.
        /// </summary>
        private void watcher_EthernetLEDEventArrived(object sender, System.Management.EventArrivedEventArgs e)
        {
            try
            {
                //Listen Ethernet Network Setting
                ManagementObjectSearcher searcherModel = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_NetworkAdapter WHERE NetConnectionID = 'Ethernet'");
                foreach (ManagementObject Info in searcherModel.Get())
                {
                    if (Info["NetEnabled"].ToString() == "True")
                    {
                        //Ethernet is a valid device.
                        SetEthernetLED(true);

                    }
                    else if (Info["NetEnabled"].ToString() == "False")
                    {

                        SetEthernetLED(false);
                    }
                }
            }
            catch
            {

            }

        }
        #endregion


        #region GetSMBIOSINFO

        /// <summary>
        /// Starts GetSMBIOS.exe by bare file name with no window and no try/catch, so a missing
        /// file surfaces to the caller as an exception.
        /// </summary>
        public void OpenSMBIOSINFO()
        {
            Process p = new Process();
            p.StartInfo.FileName = "GetSMBIOS.exe";
            p.StartInfo.CreateNoWindow = true;
            p.StartInfo.UseShellExecute = false;
            p.Start();
            p.Close();
        }

        #endregion

        #region 3dHeadphone
        /// <summary>
        /// Delegates for the exports of hp.dll, used when SupportWmi3dHp is false.
        /// </summary>
        private delegate int SetRecovery();
        private delegate int SvanspEnable(bool data);
        private delegate int Set_effect(int status);
        private delegate int Set_Mute(bool effect);

        /// <summary>
        /// Kills the first running process whose name contains "hotkeyrtk" and stops looking, then
        /// starts hotkeyrtk.exe afresh. Any failure is swallowed, so the helper may end up neither
        /// restarted nor running.
        /// </summary>
        public void LaunchRealtekAudio()
        {
            if (!Support3dHeadphone)
            {
                return;
            }

            try
            {
                Process[] procs = Process.GetProcesses();
                foreach (Process proc in procs)
                {
                    if (proc.ProcessName.Contains("hotkeyrtk"))
                    {
                        proc.Kill();
                        break;
                    }
                }

                Process p = new Process();
                p.StartInfo.FileName = "hotkeyrtk.exe";
                p.StartInfo.CreateNoWindow = true;
                p.StartInfo.UseShellExecute = false;
                p.Start();
                p.Close();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Passes the flag to the DLL's SvanspEnable export and ignores its return value. There is
        /// no firmware path here, unlike the other headphone setters.
        /// </summary>
        public void Set3dHpStatus(bool data)
        {
            if (!Support3dHeadphone)
            {
                return;
            }

            IntPtr pDll = IntPtr.Zero;
            pDll = LoadLibrary("hp.dll");
            if (pDll == IntPtr.Zero)
            {
                return;
            }
            IntPtr pAddressOfFunctionToCall = GetProcAddress(pDll, "SvanspEnable");

            if (pAddressOfFunctionToCall == IntPtr.Zero)
            {
                DebugLog.WriteDbgLog2Outlog("SetStatus fail");
                return;
            }

            SvanspEnable SoundStatus = (SvanspEnable)Marshal.GetDelegateForFunctionPointer(
                    pAddressOfFunctionToCall, typeof(SvanspEnable));

            SoundStatus(data);
            FreeLibrary(pDll);

            DebugLog.WriteDbgLog2Outlog("Set3dHpStatus");
        }


        /// <summary>
        /// On firmware systems it sends 6 through sub-function 208; otherwise it calls the DLL's
        /// SetRecovery export. Sub-function 208 also carries mute (0 or 1) and mode (2 to 5), so 6
        /// is distinct from both.
        /// </summary>
        public void Set3dHpRecovery()
        {
            if (!Support3dHeadphone)
            {
                return;
            }
            if (SupportWmi3dHp)
            {
                Global.wmi.SetWMI(121, 208, 6);

            }
            else
            {
                IntPtr pDll = IntPtr.Zero;
                pDll = LoadLibrary("hp.dll");
                if (pDll == IntPtr.Zero)
                {
                    return;
                }
                IntPtr pAddressOfFunctionToCall = GetProcAddress(pDll, "SetRecovery");

                if (pAddressOfFunctionToCall == IntPtr.Zero)
                {
                    DebugLog.WriteDbgLog2Outlog("SetRecovery fail");
                    return;
                }

                SetRecovery status = (SetRecovery)Marshal.GetDelegateForFunctionPointer(
                        pAddressOfFunctionToCall, typeof(SetRecovery));

                status();
                FreeLibrary(pDll);

                DebugLog.WriteDbgLog2Outlog("Set3dHpRecovery");
            }
            DebugLog.WriteDbgLog2Outlog("Set3dHpRecovery");
        }

        /// <summary>
        /// The firmware path maps data to a code: 0 and 1 give 2, 2 gives 3, 3 gives 5, 4 gives 4,
        /// and anything else gives 2. The DLL path passes data to Set_effect unchanged.
        /// </summary>
        public void SetHeadPhone(int data)
        {
            if (!Support3dHeadphone)
            {
                return;
            }
            DebugLog.WriteDbgLog2Outlog("SetHeadPhone-mode");

            int status = 0;
            if (SupportWmi3dHp)
            {
                switch (data)
                {
                    case 0:
                        status = 2;
                        break;
                    case 1:
                        status = 2;
                        break;
                    case 2:
                        status = 3;
                        break;
                    case 3:
                        status = 5;
                        break;
                    case 4:
                        status = 4;
                        break;
                    default:
                        status = 2;
                        break;

                }

                Global.wmi.SetWMI(121, 208, (uint)status);
            }
            else
            {
                IntPtr pDll = IntPtr.Zero;
                pDll = LoadLibrary("hp.dll");
                if (pDll == IntPtr.Zero)
                {
                    return;
                }
                IntPtr pAddressOfFunctionToCall = GetProcAddress(pDll, "Set_effect");

                if (pAddressOfFunctionToCall == IntPtr.Zero)
                {
                    DebugLog.WriteDbgLog2Outlog("Set_effect fail");
                    return;
                }

                Set_effect effect = (Set_effect)Marshal.GetDelegateForFunctionPointer(
                        pAddressOfFunctionToCall, typeof(Set_effect));

                effect(data);
                FreeLibrary(pDll);
            }

        }

        /// <summary>
        /// The firmware path sends 0 for true and 1 for false through the same sub-function 208
        /// used for mode and recovery. The DLL path passes the bool as is.
        /// </summary>
        public void SetHeadPhone_Mute(bool effect)
        {
            if (!Support3dHeadphone)
            {
                return;
            }
            DebugLog.WriteDbgLog2Outlog("SetHeadPhone-mute");
            if (SupportWmi3dHp)
            {
                int status = 0;
                if (effect)
                {
                    status = 0; // no mute
                }
                else
                {
                    status = 1; // mute
                }
                Global.wmi.SetWMI(121, 208, (uint)status);

            }
            else
            {
                IntPtr pDll = IntPtr.Zero;
                pDll = LoadLibrary("hp.dll");
                if (pDll == IntPtr.Zero)
                {
                    return;
                }
                IntPtr pAddressOfFunctionToCall = GetProcAddress(pDll, "Set_Mute");

                if (pAddressOfFunctionToCall == IntPtr.Zero)
                {
                    DebugLog.WriteDbgLog2Outlog("Set_Mute fail");
                    return;
                }

                Set_Mute MUTE = (Set_Mute)Marshal.GetDelegateForFunctionPointer(
                        pAddressOfFunctionToCall, typeof(Set_Mute));

                MUTE(effect);

                FreeLibrary(pDll);
            }
        }

        /// <summary>
        /// Packs the index above the low byte and sends it through sub-function 16. For example,
        /// index 3 with data 1 gives (3 &lt;&lt; 8) | 1 = 769. Systems without the firmware path do
        /// nothing.
        /// </summary>
        public void SetHeadPhone_Extend(int index, int data)
        {
            if (!Support3dHeadphone)
            {
                return;
            }

            if (SupportWmi3dHp)
            {
                switch (data)
                {

                    case 1:
                        DebugLog.WriteDbgLog2Outlog("SetHeadPhone-reset");
                        break;
                    default:
                        break;
                }

                index = index << 8;
                data = index | data;
                Global.wmi.SetWMI(121, 16, (uint)data);
            }

        }
        #endregion

        #region GPUFanSpeed
        /// <summary>
        /// Scales a percentage to 0 to 255 and rounds with Math.Round, which rounds halves to even.
        /// For example, 100 gives 255, 50 gives 127.5 then 128, and 10 gives 25.5 then 26. Inputs
        /// above 100 scale past 255, for example 200 gives 510.
        /// </summary>
        public void SetGPUFanSpeedOffset(uint data)
        {
            data = (uint)Math.Round((255 * (((double)data) / 100)), 0);
            int method = (int)0x0E;
            Global.wmi.SetWMI(121, method, data);
        }

        /// <summary>
        /// Skips customer code "11" and systems without Wake-on-LAN support. It compares
        /// WakeUpLanState, as text, with the first adapter subkey that has an S5WakeOnLan string,
        /// and runs wklan.exe only for states 1 and 0 when they differ.
        /// </summary>
        public void SetWakeUpOnLan()
        {
            if (Customer == "11")
                return;
            if (WakeUpLanSupport)
            {
                try
                {
                    string S5WakeOnLan = "1";
                    string WakeUp = "2";

                    WakeUp = WakeUpLanState.ToString();

                    RegistryKey rgkchild = null;
                    RegistryKey key_FORMALLY_SEEN = Registry.LocalMachine.OpenSubKey("SYSTEM\\CurrentControlSet\\Control\\Class\\{4D36E972-E325-11CE-BFC1-08002BE10318}");
                    string[] subkes = key_FORMALLY_SEEN.GetSubKeyNames();
                    foreach (string k in subkes)
                    {
                        rgkchild = key_FORMALLY_SEEN.OpenSubKey(k);
                        // A non-string value makes this cast throw, and the catch ends the method.
                        // If no subkey has the value, S5WakeOnLan ends as null, never equals
                        // WakeUp, and the tool runs.
                        S5WakeOnLan = (string)rgkchild.GetValue("S5WakeOnLan");
                        string SubKeypath = rgkchild.ToString();
                        if (S5WakeOnLan != null)
                        {
                            break;
                        }
                    }
                    if (WakeUp == S5WakeOnLan)
                    {
                        return;
                    }

                    if (WakeUpLanState == 1)
                        RunEXE("wklan.exe", "1");
                    else if (WakeUpLanState == 0)
                        RunEXE("wklan.exe", "0");
                }
                catch
                {

                }
            }

        }

        #endregion

        #region ScreenRotation
        /// <summary>
        /// Converts the display orientation to degrees by multiplying its numeric value by 90; for
        /// example, a value of 2 gives 180. The enumerator call's result is discarded.
        /// </summary>
        protected int GetCurrentSettings()
        {
            Native.DisplaySettings.DisplaySettings settings = Native.DisplaySettings.DisplayManager.GetCurrentSettings();
            Native.DisplaySettings.DisplayManager.GetModesEnumerator();
            return ((int)settings.Orientation * 90);
        }


        /// <summary>
        /// Flips between 0 and 180 degrees only. 90 and 270 are left as they are, and the final
        /// orientation read is discarded.
        /// </summary>
        public void SetScreenRotateV()
        {
            try
            {
                int result = 0;
                result = GetCurrentSettings();
                if (result == 0)
                {
                    //此為0度
                    Native.DisplaySettings.DisplayManager.RotateScreen(Native.DisplaySettings.Orientation.Clockwise180);

                }
                else if (result == 180)
                {
                    //此為180度
                    Native.DisplaySettings.DisplayManager.RotateScreen(Native.DisplaySettings.Orientation.Default);
                }
                GetCurrentSettings();
            }
            catch
            { }
        }

        #endregion

        #region EthernetLED
        /// <summary>
        /// Sends 1 or 0 through sub-function 18 of method 121.
        /// </summary>
        public void SetEthernetLED(bool status)
        {
            if (status)
            {
                Global.wmi.SetWMI(121, 18, 1);
            }
            else
            {
                Global.wmi.SetWMI(121, 18, 0);
            }
        }
        #endregion

        #region hook
        [DllImport("user32.dll")]
        private static extern int FindWindow(
        string lpClassName,
        string lpWindowName
        );

        /// <summary>
        /// Message 0x4A in SendMessageToCC is WM_COPYDATA, which copies the described buffer to the
        /// receiving window during the call.
        /// </summary>
        [DllImport("User32.dll", EntryPoint = "SendMessage")]
        private static extern int SendMessageData(
            int hWnd,               // handle to destination window 
            int Msg,                // message 
            int wParam,             // first message parameter 
            ref COPYDATASTRUCT lParam  // second message parameter 
        );

        [DllImport("User32.dll")]
        private static extern int PostMessage(
            int hWnd,               // handle to destination window 
            int Msg,                // message 
            int wParam,             // first message parameter 
            ref COPYDATASTRUCT lParam  // second message parameter 
        );

        [DllImport("User32.dll")]
        public static extern int SendMessage(
            int hwnd,
            int msg,
            int wParam,
            ref COPYDATASTRUCT1 IParam
        );

        /// <summary>
        /// lpData holds the buffer address in the 32-bit form produced by DataAddress.
        /// </summary>
        public struct COPYDATASTRUCT
        {
            public int dwData;
            public int cbData;
            public UInt32 lpData;
        }


        /// <summary>
        /// This variant marshals lpData as a pointer to an ANSI copy of the string and is used with
        /// the public SendMessage overload.
        /// </summary>
        public struct COPYDATASTRUCT1
        {
            public int dwData;
            public int cData;
            [MarshalAs(UnmanagedType.LPStr)]
            public string lpData;
        }

        /// <summary>
        /// Finds the receiver by its exact window title and sends type as wParam and command as
        /// dwData. cbData is the array length, for example GetUpperBound 9 gives 10 bytes.
        /// SendMessage returns only after the receiver has handled the message, so the buffer only
        /// has to stay in place for that call.
        /// </summary>
        public void SendMessageToCC(int type, int command, byte[] byteArray)
        {
            COPYDATASTRUCT mystr = new COPYDATASTRUCT();
            int WINDOW_HANDLER = FindWindow(null, "Control Center 2.0");
            mystr.dwData = command;

            mystr.cbData = byteArray.GetUpperBound(0) + 1;
            mystr.lpData = DataAddress(Marshal.UnsafeAddrOfPinnedArrayElement(byteArray, 0));

            SendMessageData(WINDOW_HANDLER, 0x4A, type, ref mystr);
        }
        #endregion


        #region alt d sequence
        /// <summary>
        /// Fires every 2500 ms while D3E_Sound_Timer runs.
        /// </summary>
        private void D3E_Sound_Timer_Tick(object sender, EventArgs e)
        {
            Beeper();
        }

        /// <summary>
        /// Creates a new SoundPlayer for each call and plays the embedded resource. Play returns
        /// without waiting for the sound to finish.
        /// </summary>
        public void Beeper()
        {
            {
                SoundPlayer Nosound = new SoundPlayer();
                Nosound.Stream = Resources.nosound;
                Nosound.Play();
            }
        }


        #endregion

        #region ESS Beep 1k Hz
        [DllImport("kernel32.dll", EntryPoint = "Beep")]
        private static extern bool Beep(int dwFreq, int dwDuration);

        /// <summary>
        /// kernel32 Beep blocks for its duration, so this tick holds the UI thread for Beep_ON_Time
        /// milliseconds.
        /// </summary>
        private void ESS_Beep_Tick(object sender, EventArgs e)
        {
            Beep(1000, Beep_ON_Time);
        }

        /// <summary>
        /// Stops both timers on the instance reached through Global.features.
        /// </summary>
        public void ESS_Beep_stop()
        {
            Global.features.D3E_Sound_Timer.Stop();
            Global.features.ESS_Beep.Stop();
        }

        #endregion

        #region BatteryLowControl (xxx Brightness, keep xx% Battery if xxx w/o ACON , or xxx skip to battery)
        /// <summary>
        /// Runs only for the tested model or customer "10", and only on battery. It saves the
        /// screen brightness and blanks the screen the first time, refreshes the saved value while
        /// brightness stays above 0, and always records the current battery percent. The saved
        /// brightness of 0 doubles as "nothing saved".
        /// </summary>
        public void BatteryLowControl_Setting()
        {
            if (Global.features.GarneliaProductName.Contains("S510WU") || Global.features.Customer == "10")
            {
                Global.BAT_PowerStatus.UpdatePowerInfo();
                if(Global.BAT_PowerStatus.PowerLineStatus == BrightnessFile.PowerLineStatus.Online){
                    return;
                }
                byte bat_bk = Event_BA_KeepBrightness;
                byte bat_val = (byte)Global.BAT_PowerStatus.BatteryLifePercent;
                byte br_val = (byte)Global.brightness.Read_AC_Brightness();
                

 
                    // Traces: saved 0 with brightness 70 takes the second branch, so 70 is saved
                    // and the screen goes to 0. On the next call brightness reads 0 and 70 is
                    // saved, so neither branch runs and 70 is kept. If brightness was already 0 on
                    // the first call, 0 is saved and a later restore does nothing.
                    if (Global.brightness.Read_AC_Brightness() > 0 && bat_bk != 0)
                    {
                        bat_bk = br_val;                    
                    }
                    else if(bat_bk == 0)
                    {
                        bat_bk = br_val;
                        Global.brightness.Write_AC_DC_Brightness(0);
                        DebugLog.WriteDbgLog2Outlog("battery low Set brightness=0");                 
                    }

                Event_BA_KeepBrightness = bat_bk;
                // This battery level is the threshold BatteryLowControl_Check compares against. It
                // is overwritten on every call made on battery.
                Event_BA_KeepBattery = bat_val;
                 
                        
                
            }
        }
        /// <summary>
        /// Acts only when a brightness was saved. If the screen is still at 0 it restores the saved
        /// value; otherwise it rewrites the current brightness so a user change is kept. Clearing
        /// the saved value lets the next low-battery event save afresh.
        /// </summary>
        public void BatteryLowControl_Restore()
        {
            if (Global.features.GarneliaProductName.Contains("S510WU") || Global.features.Customer == "10")
            {
                byte bat_bk = Event_BA_KeepBrightness;

                if (bat_bk != 0)
                {
                    byte currentDisplayBrightness = (byte)Global.brightness.Read_AC_Brightness();
                    if (currentDisplayBrightness == 0)
                    {
                        Global.brightness.Write_AC_DC_Brightness(bat_bk);
                        DebugLog.WriteDbgLog2Outlog("battery low Restore brightness=" + bat_bk.ToString());
                    }
                    else
                    {
                        Global.brightness.Write_AC_DC_Brightness(currentDisplayBrightness);
                        DebugLog.WriteDbgLog2Outlog("battery low Restore brightness=" + currentDisplayBrightness.ToString());
                    }
                    Event_BA_KeepBrightness = 0;
                }
            }
        }

        /// <summary>
        /// Calls BatteryLowControl_Restore when a brightness is saved and the system is on AC or
        /// above the recorded level. For example, with a recorded 8%, a reading of 9% restores and
        /// a reading of 8% does not.
        /// </summary>
        public void BatteryLowControl_Check(){
            if (Global.features.GarneliaProductName.Contains("S510WU") || Global.features.Customer == "10")
            {
                byte bat_bk = Event_BA_KeepBrightness;
                byte bat_level = Event_BA_KeepBattery;
                if (bat_bk != 0)
                {
                    Global.BAT_PowerStatus.UpdatePowerInfo();
                    if (Global.BAT_PowerStatus.PowerLineStatus == BrightnessFile.PowerLineStatus.Online ||
                        Global.BAT_PowerStatus.BatteryLifePercent > bat_level
                        )
                        BatteryLowControl_Restore();
                }
            }
                                
        }


        public byte Event_BA_KeepBrightness
        {
            // Convert.ToByte turns a missing key (null) or the "0" default into 0. A stored number
            // above 255 would throw, but the setter only ever writes byte values.
            get { return Convert.ToByte(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\", "Event_BA_KeepBrightness", "0")); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\", "Event_BA_KeepBrightness", value, RegistryValueKind.DWord); }
             
             
        }
        public byte Event_BA_KeepBattery
        {
            get { return Convert.ToByte(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\", "Event_BA_KeepBattery", "0")); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\", "Event_BA_KeepBattery", value, RegistryValueKind.DWord); }
             
             
        }
        #endregion

        #region Hook Timer
        /// <summary>
        /// Stopping the timer first makes each Start a single rebuild. On a rebuild, the old form
        /// gets SkipSetWmi before Close so that its closing skips the WMI writes, then a new form
        /// is created and shown.
        /// </summary>
        private void Hook_Timer_Tick(object sender, EventArgs e)
        {
            Hook_Timer.Stop();
            if (hf == null)
            {
                hf = new HookForm();

            }
            else
            {
                hf.SkipSetWmi = true;
                hf.Close();
                hf = null;
                hf = new HookForm();
            }
            hf.Show();
           
            
        }
        #endregion
        #region Start PCI ode service

        /// <summary>
        /// Runs only when the stored PCIe_ssd flag is "1". It kills every diskmonitor process, then
        /// starts a new one. A failed kill ends the kill loop early, but the start is still
        /// attempted.
        /// </summary>
        public void OpenDiskMonitor()
        {
            try
            {
                string PCIe_ssd = Convert.ToString(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "PCIe_ssd", "0"));
                //NoSupport
                if (PCIe_ssd !=  "1")
                {
                    return;
                }

                try
                {
                    System.Diagnostics.Process[] procs = System.Diagnostics.Process.GetProcessesByName("diskmonitor");
                    foreach (System.Diagnostics.Process p in procs)
                    {
                        System.Diagnostics.Process p_to_kill = System.Diagnostics.Process.GetProcessById(p.Id);
                        p_to_kill.Kill();
                    }
                }
                catch
                {
                }

                RunEXE("diskmonitor.exe", "");
            }
            catch
            {

            }
        }

        #endregion

        #region Start 3dSound

        /// <summary>
        /// Starts hkysound.exe only when 3D headphone support is on. CloseSbxApp kills every
        /// instance by name.
        /// </summary>
        public void OpenSbxApp()
        {
            if (!Global.features.Support3dHeadphone)
            {
                return;
            }
            RunEXE("hkysound.exe", "");
        }

        public void CloseSbxApp()
        {
            try
            {
                string processName = "hkysound";
                System.Diagnostics.Process[] procs = System.Diagnostics.Process.GetProcessesByName(processName);
                foreach (System.Diagnostics.Process p in procs)
                {
                    System.Diagnostics.Process p_to_kill =
                          System.Diagnostics.Process.GetProcessById(p.Id);
                    p_to_kill.Kill();
                }
            }
            catch
            {

            }
        }

        #endregion
        #region SetVCore_Offset

        /// <summary>
        /// Acts only when the stored boot offset is non-zero. It then stores the new offset and
        /// override, runs vcore.exe with the offset only, and blocks the calling thread for one
        /// second. It always returns true.
        /// </summary>
        public bool SetCPU_Boot_Voltage_Offset(int cpu_override, int offset)
        {
            if (Voltage_Offset != 0)
            {
                DebugLog.WriteDbgLog2Outlog("SetCPU_Boot_Voltage_Offset");
                Voltage_Offset = offset;
                Voltage_Override = cpu_override;
                RunEXE("vcore.exe", offset.ToString());
                Thread.Sleep(1000);
            }
            return true;
        }

        /// <summary>
        /// Runs vcore.exe only while Limit_CPUVcore is false and returns true even when skipped.
        /// RunEXE catches its own exceptions, so the false path is not reached through it.
        /// </summary>
        public bool SetCPU_Voltage_Offset(int offset)
        {
            try
            {
                if (Limit_CPUVcore == false)
                {
                    RunEXE("vcore.exe", offset.ToString());
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        public bool SetCPU_Voltage_Offset(int cpu_override, int offset)
        {
            try
            {
                if (Limit_CPUVcore == false)
                {
                    // Override and offset go to vcore.exe separated by two spaces, while
                    // Release_CPU_Voltage_Offset uses one.
                    RunEXE("vcore.exe", cpu_override.ToString() + "  " + offset.ToString());
                    return true;
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Acts only while Limit_CPUVcore is set. It clears the flag and reruns vcore.exe with the
        /// stored override and the stored boot offset, decoded from the sign-bit form by
        /// Voltage_Offset.
        /// </summary>
        public void Release_CPU_Voltage_Offset()
        {
            decimal cpu_override = (decimal)Voltage_Override;
            decimal offset = (decimal)Voltage_Offset;
            if (Limit_CPUVcore == true)
            {
                DebugLog.WriteDbgLog2Outlog("Release_CPU_Voltage_Offset");
                Limit_CPUVcore = false;
                RunEXE("vcore.exe", cpu_override.ToString() + " " + Voltage_Offset.ToString());
            }
        }

        /// <summary>
        /// Starts the program by bare file name with no window and does not wait for it. Start
        /// failures are swallowed, and the "run" log line is written either way, so it does not
        /// prove the program started.
        /// </summary>
        public void RunEXE(string FileName, string Arguments)
        {

            try
            {
                Process vrcore = new Process();
                vrcore.StartInfo.FileName = FileName;
                vrcore.StartInfo.Arguments = Arguments;
                vrcore.StartInfo.CreateNoWindow = true;
                vrcore.StartInfo.UseShellExecute = false;
                vrcore.Start();
                vrcore.Close();
            }
            catch
            {
            }
            DebugLog.WriteDbgLog2Outlog("run " + FileName + " " + Arguments);
        }
        #endregion

        #region 关闭 Touch pad  for New LCD ppidtpd
        public bool GetI2C_TP()
        {
            // Convert.ToInt16 turns a missing key (null) into 0 and the "0" default into 0. Only a
            // stored 1 counts as enabled.
            if (Convert.ToInt16(Registry.GetValue("HKEY_CURRENT_USER\\SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\PrecisionTouchPad\\Status", "Enabled", "0")) == 1)
            {
                return true;
            }

            return false;
        }
        
        /// <summary>
        /// The chord toggles the touchpad, so it is sent only when the registry state differs from
        /// the request. A request that already matches sends nothing, and the method always returns
        /// true.
        /// </summary>
        public bool SetI2C_TP(bool status)
        {
            int Now_Status = Convert.ToInt16(Registry.GetValue("HKEY_CURRENT_USER\\SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\PrecisionTouchPad\\Status", "Enabled", "0"));
            if (status == false)
            {
                if (Now_Status == 1)
                {
                    Send_Win_Ctrl_F24();
                }
            }
            else
            {
                if (Now_Status == 0)
                {
                    Send_Win_Ctrl_F24();
                }
            }
            return true;
        }

        /// <summary>
        /// Presses Ctrl, left Win and F24, holds them 100 ms, then releases them; flag 0x2 marks
        /// key-up. The pause gives the system time to register the chord before release.
        /// </summary>
        private void Send_Win_Ctrl_F24()
        {
            
            keybd_event((byte)Keys.ControlKey, 0, 0, 0);
            keybd_event((byte)Keys.LWin, 0, 0, 0);
            keybd_event((byte)Keys.F24, 0, 0, 0);

            Thread.Sleep(100);

            keybd_event((byte)Keys.LWin, 0, 0x2, 0);
            keybd_event((byte)Keys.ControlKey, 0, 0x2, 0);
            keybd_event((byte)Keys.F24, 0, 0x2, 0);
        }

        [DllImport("user32.dll")]
        private static extern void keybd_event(byte bVk, byte bScan, uint dwFlags, int dwExtraInfo);
        #endregion



        /// <summary>
        /// 0x13 is method 19, called with the value as given.
        /// </summary>
        public void SetAirplaneHotkey(int data)
        {
            Global.wmi.SetWMI(0x13, (uint)data);
        }

        /// <summary>
        /// Caches whether an I2C HID touchpad exists. That flag decides the path GetTouchPad and
        /// SetTouchPad take, so this should run before them.
        /// </summary>
        public bool CheckI2C_TP()
        {
            DeviceControl dc = new DeviceControl();
            SupportI2C_TP = dc.FoundI2CHID();
            return SupportI2C_TP;
        }

        public void CheckNV_MaxQ()
        {
            bool status = false;

            // Requires the cached WMI_13 binary value to exist with at least 15 bytes. Byte 14
            // equal to 0x05 marks support.
            if (((byte[])Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\wmi", "WMI_13", null))[14] == 0x05)
            {
                status = true;
            }
            if (status)
            {
                Support_MAXQ_FAN = true;
                // FanMode 5 is written only the first time support is recorded, so a later user
                // choice is kept.
                if (Registry.CurrentUser.OpenSubKey("Software\\ControlCenter2.0\\EC").GetValue("SupportMaxQ_FAN") == null)
                {
                    Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\EC\\", "SupportMaxQ_FAN", true);
                    Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\EC\\", "FanMode", 5);
                }

            }
            else
            {
                // Without support, the value is written as "False" on every call, so a support
                // flag from an earlier run is cleared.
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\EC\\", "SupportMaxQ_FAN", false);
            }

        }

        /// <summary>
        /// Clears the OC flag, then on a defaults load runs CXTU.exe with "default". In the new
        /// mode, when CPU OC is supported and the XTU service is running, it makes sure a
        /// situational mode is stored and applies it to CPU and GPU. Otherwise it applies the GPU
        /// mode and sets the OC flag only when a GPU OC frequency is present, or asks CXTU.exe to
        /// check.
        /// </summary>
        public void CheckCPU_GPU_OC()
        {
            //IsCPU_GPU_OC equals true, if not ,equals fasle
            IsCPU_GPU_OC = false;
            if (Global.features.LoadDefault)
            {
                RunEXE("CXTU.exe", "default");
            }
            if (SupportNewMode)
            {
                if (Global.features.SupportCPUOC) // CPU OC
                {
                    ServiceController oServiceController1 = new ServiceController();
                    oServiceController1.ServiceName = "XTU3SERVICE";
                    ServiceControllerStatus oServiceControllerStatus1;
                    ServiceControllerStatus reqStatus1 = ServiceControllerStatus.Running;
                    oServiceControllerStatus1 = oServiceController1.Status;

                    if (oServiceControllerStatus1 == reqStatus1)
                    {

                        string CurrentMode2Reg = Convert.ToString(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "CurrentMode2", "null"));
                        // When no mode is stored, the oem.ini SituationalMode value picks it: "0"
                        // quiet, "1" pwrsaving, "2" performance, and anything else, including a
                        // missing value, entertainment. The choice is stored so later calls skip
                        // this step.
                        if (CurrentMode2Reg == "null")
                        {
                            StringBuilder situational = new StringBuilder(255);
                            GetPrivateProfileString("ControlCenter", "SituationalMode", "null", situational,
                                2585, Application.StartupPath + "\\oem.ini");
                            string CurrentMode = "entertainment";
                            if (situational.ToString() == "0")
                            {
                                CurrentMode = "quiet";
                            }
                            else if(situational.ToString() == "1")
                            {
                                CurrentMode = "pwrsaving";
                            }
                            else if (situational.ToString() == "2")
                            {
                                CurrentMode = "performance";
                            }
                            Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\", "CurrentMode2", CurrentMode.ToString());
                            CurrentMode2Reg = CurrentMode;

                        }

                        // Enum.Parse matches member names case-sensitively, so the stored
                        // CurrentMode2 text must exactly name a ModeType member.
                        Global.myDevice.CurrentMode2 = (ModeType)Enum.Parse(typeof(ModeType), CurrentMode2Reg);
                        Global.XTUInfo.SetCPU_SituationalMode();
                        Global.myDevice.myGPU.SetGPU_SituationalMode();
                    }                    
                }
            }
            else
            {
                try
                {
                    Global.myDevice.myGPU.SetGPU_SituationalMode_NoSupportFn3();
                    if (Global.myDevice.myGPU.GPUOC_Freq > 0)
                    {
                        IsCPU_GPU_OC = true;
                    }
                    else
                    {
                        RunEXE("CXTU.exe", "checkoc");
                    }
                }
                catch
                {
                }
            }

        }

        #region Enable Hotkey NVSR
        /// <summary>
        /// Subscribes to WMI brightness events with a one-second timeout and a block size of 1. The
        /// watcher is held only in a local variable and keeps delivering events after this method
        /// returns.
        /// </summary>
        private void SetMonitorEvent()
        {
            string Scope = "root\\wmi";

            string Query = "SELECT * FROM WmiMonitorBrightnessEvent";
            System.Management.EventWatcherOptions MonitorOpts = new System.Management.EventWatcherOptions(null, new System.TimeSpan(0, 0, 1), 1);
            ManagementEventWatcher wmiSender = new ManagementEventWatcher(Scope, Query, MonitorOpts);

            wmiSender.EventArrived += new System.Management.EventArrivedEventHandler(watcher_EventArrived);
            wmiSender.Start();

        }

        private void watcher_EventArrived(object sender, System.Management.EventArrivedEventArgs e)
        {
            // A reported brightness of "0" only re-arms the workaround. Any other value starts
            // AuxSwitch once and then waits for the next "0" before it can run again.
            string val = e.NewEvent.Properties["Brightness"].Value.ToString();
            DebugLog.WriteDbgLog2Outlog(val);
            if (val == "0")
            {
                NVSR_workaround = false;
                return;
            }
            try
            {
                if (NVSR_workaround == false)
                {
                    RunAuxSwitch();
                    NVSR_workaround = true;
                }
            }
            catch
            {

            }
        }
        #endregion

        #region Overrride Bootup Effect

        /// <summary>
        /// Applies only to per-key keyboards whose EC reports boot-effect selection support as 1. A
        /// selection of 1 sends the override command and any other value sends the un-override
        /// command.
        /// </summary>
        public void SetMCUOverrideBootEffect()
        {
            if (SupportPerkeydKB)
            {
                if (Global.myDevice.myEC.KB_SupportKBSelectBootEffect.Equals(1))
                {
                    if (Global.myDevice.myEC.KB_SelectBootEffect == 1)
                    {
                        Global.myDevice.myLEDPerKey.OverrideBootEffectCmd();
                        DebugLog.WriteDbgLog2Outlog("Perkey Set Override Boot Effect ON");
                    }
                    else
                    {
                        Global.myDevice.myLEDPerKey.UnOverrideBootEffectCmd();
                        DebugLog.WriteDbgLog2Outlog("Perkey Set Override Boot Effect OFF");
                    }
                }
            }
        }
        #endregion
    }
}
