/*
 * Reads and writes settings under HKCU\Software\ControlCenter2.0 through Registry.GetValue and
 * SetValue with full key paths, so no key handle stays open. Static helpers convert each read,
 * falling back to 0, false or a given text when a value or its key is missing, and write DWORD or
 * string values. The instance holds two pieces of state. One is a copy of the WMI_12 fan package,
 * which UpdateWMI12 loads and the fan getters decode. The other is the current mode name, which
 * picks the subkey for the mode-bound toggles.
 */
using System;
using Microsoft.Win32;

namespace CC
{
    /// <summary>
    /// The control centre's window onto HKCU\Software\ControlCenter2.0, the key the tray writes
    /// and reads too: each value sits under the subkey and name the tray uses for it.
    /// </summary>
    public class RWReg
    {
        /// <summary>
        /// Every other key path is built on this one, so changing it moves every value the class
        /// touches.
        /// </summary>
        const string Root = "HKEY_CURRENT_USER\\Software\\ControlCenter2.0";
        const string EC = Root + "\\EC";
        const string LED = Root + "\\LED";
        const string PKB = LED + "\\PKB";
        const string UI = Root + "\\UI";
        const string GPU = Root + "\\GPU";
        const string WMI = Root + "\\wmi";
        const string Battery = Root + "\\BatteryUtility";

        /// <summary>
        /// Stays all zero until UpdateWMI12 runs, so the fan getters read 0 before the first
        /// update.
        /// </summary>
        private byte[] wmi12 = new byte[256];
        /// <summary>
        /// Names the subkey that ModeKey points at, and keeps this default until LoadCurrentMode or
        /// the CurrentMode setter changes it.
        /// </summary>
        private string currentMode = "entertainment";
        /// <summary>
        /// Only LoadCurrentMode sets this, so callers can read it but not change it.
        /// </summary>
        private string currentMode2 = "null";

        /// <summary>
        /// GetValue returns missing when the name is absent and null when the key itself is absent,
        /// so the ?? makes both cases give missing.
        /// </summary>
        private static int Int(string key, string name, int missing = 0)
        {
            return Convert.ToInt32(Registry.GetValue(key, name, missing) ?? missing);
        }

        /// <summary>
        /// A missing key or name passes null to Convert.ToBoolean, which gives false; a stored
        /// DWORD is true when it is nonzero.
        /// </summary>
        private static bool Bool(string key, string name)
        {
            return Convert.ToBoolean(Registry.GetValue(key, name, null));
        }

        private static string Text(string key, string name, string missing)
        {
            return Convert.ToString(Registry.GetValue(key, name, missing) ?? missing);
        }

        /// <summary>
        /// SetValue creates the key path if it does not exist yet, so writes need no setup.
        /// </summary>
        private static void Set(string key, string name, int value)
        {
            Registry.SetValue(key, name, value, RegistryValueKind.DWord);
        }

        private static void Set(string key, string name, string value)
        {
            Registry.SetValue(key, name, value, RegistryValueKind.String);
        }

        /// <summary>
        /// This path is rebuilt on every use, so after a mode change the mode-bound toggles use the
        /// new mode's subkey at once.
        /// </summary>
        private string ModeKey { get { return Root + "\\" + currentMode; } }

        // Fans and battery: package 12, as the tray stores it (EC reads the same bytes).
        public void UpdateWMI12()
        {
            // A missing value leaves a fresh zeroed 256-byte buffer. The getters below index up to
            // byte 22, so a stored value needs at least 23 bytes.
            wmi12 = (byte[])Registry.GetValue(WMI, "WMI_12", null) ?? new byte[256];
        }
        /// <summary>
        /// Speeds are big-endian 16-bit pairs: bytes 0x0B and 0xB8 give 11 * 256 + 184 = 3000.
        /// </summary>
        public int CPUFan_rpm() { return (wmi12[2] << 8) + wmi12[3]; }
        public int GPUFan_rpm() { return (wmi12[4] << 8) + wmi12[5]; }
        public int GPUFan2_rpm() { return (wmi12[6] << 8) + wmi12[7]; }
        /// <summary>
        /// Duties are single raw bytes at offsets 16, 19 and 22, with no scaling.
        /// </summary>
        public int CPUFan_duty() { return wmi12[16]; }
        public int GPUFan_duty() { return wmi12[19]; }
        public int GPUFan2_duty() { return wmi12[22]; }
        public int GpuTemp(int index) { return Int(GPU, "GpuTemp" + index); }

        public int FanCount() { return Int(EC, "FanCount"); }
        public int FanMode() { return Int(EC, "FanMode"); }
        public int FanOffset() { return Int(EC, "FanOffset"); }
        public int FanOCMode { get { return Int(EC, "FanOCMode"); } }
        public bool SupportMaxqFan { get { return Bool(EC, "SupportMaxQ_FAN"); } }
        /// <summary>Duty of curve point (1–3) of fan (1–3), in percent.</summary>
        public int Get_Fan_Table_duty(int fan, int point) { return Int(EC + "\\Fan" + fan, "D" + point); }

        // Modes: CurrentMode2 is the tray's situational mode.
        public void LoadCurrentMode()
        {
            // Missing values fall back to the same defaults the fields start with.
            currentMode = Text(Root, "CurrentMode", "entertainment");
            currentMode2 = Text(Root, "CurrentMode2", "null");
        }
        public string CurrentMode
        {
            get { return currentMode; }
            // The field is updated as well as the registry, so ModeKey follows the new mode at
            // once.
            set { currentMode = value; Set(Root, "CurrentMode", value); }
        }
        public string CurrentMode2 { get { return currentMode2; } }
        public bool SupportNewMode { get { return Bool(Root, "SupportNewMode"); } }
        public bool SupportFanLess { get { return Bool(Root, "SupportFanLess"); } }

        // Toggles: the tray's Features keeps TouchPad, CCD and LeftWinKey at the root, and its Mode
        // keeps AirplaneMode and HeadPhone under the current mode's key.
        public int TouchPad { get { return Int(Root, "TouchPad"); } set { Set(Root, "TouchPad", value); } }
        public int CCD { get { return Int(Root, "CCD"); } set { Set(Root, "CCD", value); } }
        /// <summary>
        /// AirplaneMode is stored per mode: after a mode change, reads and writes use the new
        /// mode's subkey and leave the old mode's value as it was.
        /// </summary>
        public int AirplaneMode { get { return Int(ModeKey, "AirplaneMode"); } set { Set(ModeKey, "AirplaneMode", value); } }
        public int HeadPhone { get { return Int(ModeKey, "HeadPhone"); } }
        public int Get_LeftWinKey() { return Int(Root, "LeftWinKey"); }
        public bool Get_DisableAirplane() { return Bool(Root, "Disable_Airplane"); }
        public bool Get_SupportDocking() { return Bool(Root, "SupportDocking"); }
        public int Get_DockingStatus() { return Int(Root, "DockingStatus"); }
        public int FlexiAccessStatus { get { return Int(Root, "FlexiAccessStatus"); } set { Set(Root, "FlexiAccessStatus", value); } }

        // Firmware values the tray keeps under wmi.
        public int WMI_6() { return Int(WMI, "WMI_6"); }
        public int WMI_8() { return Int(WMI, "WMI_8"); }
        public int WMI_69() { return Int(WMI, "WMI_69"); }
        public int Get_GPUSwitchStatus() { return Int(WMI, "WMI_84"); }

        // GPU overclock, as the tray's GPU class reads it.
        public int GPUOC_Freq { set { Set(GPU, "GPUOC_Freq", value); } }
        public int GPUOC2_Freq { set { Set(GPU, "GPUOC2_Freq", value); } }
        public int GPUMOC_Freq { set { Set(GPU, "GPUMOC_Freq", value); } }
        public int GPUMOC2_Freq { set { Set(GPU, "GPUMOC2_Freq", value); } }
        /// <summary>
        /// The limits come from GPUOCMax, GPUOCMin, MEMOCMax and MEMOCMin, and a missing limit
        /// reads 0.
        /// </summary>
        public int GPU_CoreINC_MAX() { return Int(GPU, "GPUOCMax"); }
        public int GPU_CoreINC_MIN() { return Int(GPU, "GPUOCMin"); }
        public int GPU_VRAMINC_MAX() { return Int(GPU, "MEMOCMax"); }
        public int GPU_VRAMINC_MIN() { return Int(GPU, "MEMOCMin"); }

        // Keyboard, as the tray's LedKB and LEDPerKey keep it.
        public int KBType() { return Int(LED, "KBType"); }
        public int KB_language() { return Int(UI, "KB_language"); }
        public int KBStatus { get { return Int(LED, "KBStatus"); } }
        public int KBbrightness { get { return Int(LED, "KBbrightness"); } }
        // The sleep timer, in seconds, under the current mode's key; a set sign bit or 0 is off.
        public int KBSleepTimer { get { return Int(ModeKey, "KBSleepTimer") & int.MaxValue; } }
        /// <summary>
        /// Any positive value counts as on; 0, or a negative value with the sign bit set, counts as
        /// off.
        /// </summary>
        public int KBSleepTimerOn { get { return Int(ModeKey, "KBSleepTimer") > 0 ? 1 : 0; } }
        public int SelectBootEffect() { return Int(LED, "KBSelectBootEffect"); }
        /// <summary>
        /// Only exactly 1 means supported; any other number, or a missing value, gives false.
        /// </summary>
        public bool SupportSelectBootEffect() { return Int(LED, "SupportKBSelectBootEffect") == 1; }
        public int PerkeySpeed { get { return Int(LED, "KBSpeed"); } }
        public int Perkey_EffectMode { get { return Int(PKB, "EffectMode"); } }
        public int Perkey_StaticStatus { get { return Int(PKB, "StaticStatus"); } }
        public int Perkey_BreathStatus { get { return Int(PKB, "BreathStatus"); } }
        public int Perkey_BlinkStatus { get { return Int(PKB, "BlinkStatus"); } }
        public int Perkey_RippleStatus { get { return Int(PKB, "RippleStatus"); } }
        /// <summary>
        /// The byte cast keeps the low 8 bits, so a stored 300 reads as 44, and a missing value
        /// reads 0.
        /// </summary>
        public byte Breath_R { get { return (byte)Int(PKB, "Breath_R"); } }
        public byte Breath_G { get { return (byte)Int(PKB, "Breath_G"); } }
        public byte Breath_B { get { return (byte)Int(PKB, "Breath_B"); } }
        public byte Blink_R { get { return (byte)Int(PKB, "Blink_R"); } }
        public byte Blink_G { get { return (byte)Int(PKB, "Blink_G"); } }
        public byte Blink_B { get { return (byte)Int(PKB, "Blink_B"); } }
        public byte Ripple_R { get { return (byte)Int(PKB, "Ripple_R"); } }
        public byte Ripple_G { get { return (byte)Int(PKB, "Ripple_G"); } }
        public byte Ripple_B { get { return (byte)Int(PKB, "Ripple_B"); } }
        /// <summary>A key's static colour, 0xRRGGBB, under LED\PKB\Static where the tray replays it.</summary>
        public int Get_Perkey_Static_RGB(string id) { return Int(PKB + "\\Static", id); }
        /// <summary>
        /// Packs the colour as 0xRRGGBB: R=255, G=128, B=0 gives 0xFF8000, which is 16744448, the
        /// same layout Get_Perkey_Static_RGB returns.
        /// </summary>
        public void Set_Perkey_Static_RGB(string id, byte R, byte G, byte B) { Set(PKB + "\\Static", id, (R << 16) + (G << 8) + B); }

        // Pages and window.
        public int Support_Page_LEDDevice() { return Int(UI, "Support_Page_LEDDevice"); }
        public int Support_Page_SystemMonitor() { return Int(UI, "Support_Page_SystemMonitor"); }
        public int window_Color { get { return Int(UI, "window_Color"); } set { Set(UI, "window_Color", value); } }
        public int window_FullSrceen { get { return Int(UI, "window_FullSrceen"); } set { Set(UI, "window_FullSrceen", value); } }
        public int window_Height { get { return Int(UI, "window_Height"); } set { Set(UI, "window_Height", value); } }
        public int window_Width { get { return Int(UI, "window_Width"); } set { Set(UI, "window_Width", value); } }

        // FlexiKey and the FlexiAccess client.
        public int FlexiKey_KB_Enable { get { return Int(Root + "\\FlexiKey", "FlexiKey_KB_Enable"); } set { Set(Root + "\\FlexiKey", "FlexiKey_KB_Enable", value); } }
        public int FlexiKey_Mouse_Enable { get { return Int(Root + "\\FlexiKey", "FlexiKey_Mouse_Enable"); } set { Set(Root + "\\FlexiKey", "FlexiKey_Mouse_Enable", value); } }
        /// <summary>
        /// FA values are read as text with an empty fallback, so a DWORD stored there comes back as
        /// its decimal string.
        /// </summary>
        public string FA_ClientName { get { return Text(Root + "\\FA", "FA_ClientName", ""); } }
        public string FA_IP { get { return Text(Root + "\\FA", "FA_IP", ""); } }
        public string FA_Port { get { return Text(Root + "\\FA", "FA_Port", ""); } }

        // Battery refresh.
        public int OngoingStatus { get { return Int(Battery, "OngoingStatus"); } set { Set(Battery, "OngoingStatus", value); } }
        public int BAT_log_count { get { return Int(Battery, "BAT_log_count"); } set { Set(Battery, "BAT_log_count", value); } }
        public int Refresh_ElapsedTime_hh { get { return Int(Battery, "Refresh_ElapsedTime_hh"); } set { Set(Battery, "Refresh_ElapsedTime_hh", value); } }
        public int Refresh_ElapsedTime_mm { get { return Int(Battery, "Refresh_ElapsedTime_mm"); } set { Set(Battery, "Refresh_ElapsedTime_mm", value); } }
        public int Refresh_ElapsedTime_ss { get { return Int(Battery, "Refresh_ElapsedTime_ss"); } set { Set(Battery, "Refresh_ElapsedTime_ss", value); } }
        /// <summary>
        /// A missing refresh date reads as the text "null", not as a null reference.
        /// </summary>
        public string last_RefreshDate { get { return Text(Battery, "last_RefreshDate", "null"); } set { Set(Battery, "last_RefreshDate", value); } }
    }
}
