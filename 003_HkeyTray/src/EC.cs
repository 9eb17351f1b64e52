/*
 * Reads and writes fan, keyboard and battery data exchanged through numbered WMI packages, which
 * Global.wmi leaves as byte arrays under the ControlCenter2.0\wmi registry key. Package 13 holds
 * fixed data: fan count, keyboard type, and the first and default fan-curve points. Package 12
 * holds live fan rpm, duty and battery words, and byte 14 of package 17 flags NumPad3Col support.
 * The buffer for package 14 is built here and sent back as the custom fan curve. The constructor
 * loads 13 and 17, then 12, then derives keyboard support flags. The Fan properties decode curve
 * points into percent, and SetCustomFan or OnFirstRun fill buffer 14, compute slopes and mirror
 * the results into ControlCenter2.0\EC registry keys.
 */
using System;
using System.Runtime.InteropServices;
using System.Management;
using System.Text;
using Microsoft.Win32;
using System.Windows.Forms;

namespace HkeyTray
{
    public class EC
    {
        /// <summary>
        /// Win32 call used only by OnFirstRun to read FanMode from oem.ini; it copies at most
        /// bufferSize characters into retStr and falls back to def when the entry is missing.
        /// </summary>
        [DllImport("kernel32", EntryPoint = "GetPrivateProfileString", CharSet = CharSet.Unicode)]
        public static extern int GetPrivateProfileString(string section, string key, 
        string def, StringBuilder retStr,int bufferSize, string filePath);

        /// <summary>
        /// Package 13 as raw bytes: byte 12 is the fan count, 15 the keyboard type and language, 16
        /// to 37 fan curve points, and bit 0 of 43 boot-effect support. It is null until UpdateInfo
        /// runs, and every getter that indexes it throws before then.
        /// </summary>
        private byte[] _ECData_WMI13;
        /// <summary>
        /// Package 12, refreshed by UpdateLiveInfo: rpm words at 2 to 7, battery words at 8 to 15,
        /// duty bytes at 16, 19 and 22.
        /// </summary>
        private byte[] _ECData_WMI12;
        private int _FanMode;
        private int _FanCount;
        private int _KBType;
        private int _KB_language;
        private int _UnknownKBType;
        private int _KBSupportSelectBootEffect;
        private int _KBSelectBootEffect;
        /// <summary>
        /// Cached curves. The getters overwrite T, D, rpm and duty on every read, while R12, R23
        /// and R34 are set only by Load_FAN_Rxx and so survive later reads.
        /// </summary>
        private FanArgs _Fan1;
        private FanArgs _Fan2;
        private FanArgs _Fan3;
        private FanArgs _Fan4;
        private BatteryInfo _battery;
        private int _offset;

        ///FAN MODE
        public int FanMode
        {
            // Unboxes the registry DWord directly, so the FanMode value must already exist
            // (OnFirstRun writes it); a missing value throws on the cast.
            get
            {
                _FanMode = (int)Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\EC", "FanMode", null);
                return _FanMode;
            }
            set
            {
                _FanMode = value;
                // Mode 0 is stored as 2 while FanOCMode is above zero, though the _FanMode field
                // keeps 0; the next get rereads the registry and returns 2. FanOCMode is read with
                // a text default of "0" and must fit a byte.
                if (value == 0 && Convert.ToByte(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\EC", "FanOCMode", "0")) > 0)
                {
                    value = 2;
                }
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\EC", "FanMode", value, RegistryValueKind.DWord);
            }
        }

        public int FanCount
        {
            // The setter only caches; each get replaces the cache from package byte 12.
            get { _FanCount = _ECData_WMI13[12]; return _FanCount; }
            set { _FanCount = value;}
        }

        public int KBType
        {
            // Low nibble of byte 15, except that a low nibble of 6 returns the whole byte: 0x06
            // gives 6 and 0x16 gives 22, which CheckKBSupport maps to Support8ColorKB and
            // Support8ColorKBCustom.
            get { _KBType = (_ECData_WMI13[15] & 0xF); if (_KBType.Equals(6)) _KBType = (_ECData_WMI13[15]); return _KBType; }
            set { _KBType = value; }
        }
        public int KB_language
        {
            // High nibble of byte 15, so 0x16 gives 1.
            get { _KB_language = (_ECData_WMI13[15] >> 4); return _KB_language; }
            set { _KB_language = value; }
        }
        public int UnknownKBType
        {
            get { _UnknownKBType = (_ECData_WMI13[15]); return _UnknownKBType; }
            set { _UnknownKBType = value; }
        }
        /// <summary>
        /// Stores only bit 0 of byte 43, then makes sure KBSelectBootEffect exists, creating it as
        /// 0 without touching a value already there. The SetValue below creates the LED key, so the
        /// following OpenSubKey finds it.
        /// </summary>
        public void Check_KB_SupportKBSelectBootEffect()
        {            
            _KBSupportSelectBootEffect = _ECData_WMI13[43] & 0x01;
            Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\LED", "SupportKBSelectBootEffect", _KBSupportSelectBootEffect, RegistryValueKind.DWord);

            RegistryKey myKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\ControlCenter2.0\\LED");
            string[] names = myKey.GetValueNames();
            myKey.Close();
            bool check_KBSelectBootEffect_exist = false;
            foreach (var name in names)
            {
                if (name == "KBSelectBootEffect")
                {
                    check_KBSelectBootEffect_exist = true;
                    break;
                }
                check_KBSelectBootEffect_exist = false;
            }
            if (!check_KBSelectBootEffect_exist)
            {
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\LED", "KBSelectBootEffect", 0, RegistryValueKind.DWord);
            }
        }
        public int KB_SupportKBSelectBootEffect
        {
            // Like FanMode, these unbox straight from the registry and need the value to exist;
            // Check_KB_SupportKBSelectBootEffect writes both.
            get { return (int)Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\LED", "SupportKBSelectBootEffect", null); }
        }
        public int KB_SelectBootEffect
        {
            get { return (int)Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\LED", "KBSelectBootEffect", null); }
            set { _KBSelectBootEffect = value; Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\LED", "KBSelectBootEffect", value, RegistryValueKind.DWord); }
        }
        
        
               
        

        /// <summary>
        /// Order matters: the Fan getters used by UpdateLiveInfo read package 13, and
        /// CheckKBSupport reads 13 and 17, so UpdateInfo must run first. Buffer 14 comes from a
        /// field initializer and is already zero-filled here, so its curve points are zero until a
        /// curve is loaded.
        /// </summary>
        public EC()
        {
            UpdateInfo();
            UpdateLiveInfo();
            CheckKBSupport();
        }

        /// <summary>
        /// Outgoing curve buffer. Indexes 2 to 13 hold T and D of points 2 and 3 for fans 1 to 3 in
        /// raw units, and 14 to 31 hold nine 16-bit slopes, high byte first. Indexes 0 and 1 are
        /// never written here.
        /// </summary>
        private byte[] _ECData_WMI14 = new byte[0xFF];//14
        /// <summary>
        /// UpdateInfo replaces this with the registry copy of package 17. That copy is null when
        /// the value is absent, or a zeroed 256-byte array when reading fails.
        /// </summary>
        private byte[] _ECData_WMI17 = new byte[0x100];

        public FanArgs Fan1
        {
            get
            {

                // Point 1 comes from package 13, and points 2 and 3 from buffer 14 as filled by
                // SetCustomFan or Load_Default_T_D_R. Duties are raw 0 to 255 scaled to percent,
                // so a raw 128 reads as 50.
                _Fan1.T1 = _ECData_WMI13[16];

                _Fan1.D1 = (byte)Math.Round(((double)_ECData_WMI13[17]) / 255 * 100, 0);

                _Fan1.T2 = _ECData_WMI14[2];//2

                _Fan1.D2 = (byte)Math.Round(((double)_ECData_WMI14[3]) / 255 * 100, 0);//3

                _Fan1.T3 = _ECData_WMI14[4];//4

                _Fan1.D3 = (byte)Math.Round(((double)_ECData_WMI14[5]) / 255 * 100, 0);//5

                // Point 4 is fixed at T 100 and D 100, so R34 always slopes toward it.
                _Fan1.T4 = 100;

                _Fan1.D4 = 100;

                // rpm is stored high byte first: [2]=0x0B and [3]=0xB8 give 3000.
                _Fan1.rpm = ((_ECData_WMI12[3]) + (_ECData_WMI12[2] << 8));

                // Raw duty byte, not converted to percent like the curve points.
                _Fan1.duty = _ECData_WMI12[16];


                

                // These checks pull equal neighbouring duties apart by lowering the earlier one,
                // so D2 and D3 both at 100 end as 98, 99, 100. Only the returned and cached copy
                // changes, not buffer 14. Unequal points are left in whatever order they have, and
                // the adjusted values feed Rate and OnFirstRun.
                if(_Fan1.D2 == _Fan1.D3)
                {
                    _Fan1.D2 = _Fan1.D2 - 1;
                }
                if (_Fan1.D3 == _Fan1.D4)
                {
                    _Fan1.D3 = _Fan1.D3 - 1;
                }
                if (_Fan1.D2 == _Fan1.D3)
                {
                    _Fan1.D2 = _Fan1.D2 - 1;
                }

                return _Fan1;
            }
            set
            {
                _Fan1 = value;
            }

        }
        public FanArgs Fan2
        {
            get
            {
                // Same decoding as Fan1 with fan 2's offsets: package 13 bytes 24 and 25, buffer
                // 14 bytes 6 to 9, rpm at 4 and 5, duty at 19.
                _Fan2.T1 = _ECData_WMI13[24];
                _Fan2.D1 = (byte)Math.Round(((double)_ECData_WMI13[25]) / 255 * 100, 0);

                _Fan2.T2 = _ECData_WMI14[6];
                _Fan2.D2 = (byte)Math.Round(((double)_ECData_WMI14[7]) / 255 * 100, 0);
                _Fan2.T3 = _ECData_WMI14[8];
                _Fan2.D3 = (byte)Math.Round(((double)_ECData_WMI14[9]) / 255 * 100, 0);

                _Fan2.T4 = 100;
                _Fan2.D4 = 100;

                _Fan2.rpm = ((_ECData_WMI12[5]) + (_ECData_WMI12[4] << 8));

                _Fan2.duty = _ECData_WMI12[19];
                if (_Fan2.D2 == _Fan2.D3)
                {
                    _Fan2.D2 = _Fan2.D2 - 1;
                }
                if (_Fan2.D3 == _Fan2.D4)
                {
                    _Fan2.D3 = _Fan2.D3 - 1;
                }
                if (_Fan2.D2 == _Fan2.D3)
                {
                    _Fan2.D2 = _Fan2.D2 - 1;
                }
                return _Fan2;
            }
            set
            {
                _Fan2 = value;
            }

        }
        public FanArgs Fan3
        {
            get
            {
                // Fan 3 uses package 13 bytes 32 and 33, buffer 14 bytes 10 to 13, rpm at 6 and 7
                // and duty at 22.
                _Fan3.T1 = _ECData_WMI13[32];
                _Fan3.D1 = (byte)Math.Round(((double)_ECData_WMI13[33]) / 255 * 100, 0);
                _Fan3.T2 = _ECData_WMI14[10];
                _Fan3.D2 = (byte)Math.Round(((double)_ECData_WMI14[11]) / 255 * 100, 0);
                _Fan3.T3 = _ECData_WMI14[12];
                _Fan3.D3 = (byte)Math.Round(((double)_ECData_WMI14[13]) / 255 * 100, 0);

                _Fan3.T4 = 100;
                _Fan3.D4 = 100;

                _Fan3.rpm = ((_ECData_WMI12[7]) + (_ECData_WMI12[6] << 8));

                _Fan3.duty = _ECData_WMI12[22];
                if (_Fan3.D2 == _Fan3.D3)
                {
                    _Fan3.D2 = _Fan3.D2 - 1;
                }
                if (_Fan3.D3 == _Fan3.D4)
                {
                    _Fan3.D3 = _Fan3.D3 - 1;
                }
                if (_Fan3.D2 == _Fan3.D3)
                {
                    _Fan3.D2 = _Fan3.D2 - 1;
                }
                return _Fan3;
            }
            set
            {
                _Fan3 = value;
            }

        }

        public FanArgs Fan4
        {
            get
            {
                // Fan 4 has no package data and returns whatever was last assigned to it.
                return _Fan4;
            }
            set
            {
                _Fan4 = value;
            }

        }
        public BatteryInfo Battery
        {
            get
            {
                // Battery words are stored low byte first, the reverse of the rpm words: [8]=0x10
                // and [9]=0x2F give 12048.
                _battery.Voltage = ((_ECData_WMI12[8]) + (_ECData_WMI12[9] << 8));
                // Adds two 16-bit words, bytes 10 to 11 and bytes 12 to 13, each low byte first.
                _battery.TotalCurrent = ((_ECData_WMI12[10]) + (_ECData_WMI12[11] << 8) + (_ECData_WMI12[12]) + (_ECData_WMI12[13] << 8));
                _battery.Current = ((_ECData_WMI12[14]) + (_ECData_WMI12[15] << 8));

                return _battery;
            }
            set
            {
                this._battery = value;
            }
        }
        public int Offset
        {
            get { return _offset; }
            set { _offset = value; }
        }
        public void UpdateInfo()
        {
            // The package is read back from the wmi registry value named in the call; a missing
            // value gives null rather than an exception.
            Global.wmi.GetWMIPackage(13, "WMI_13");
            _ECData_WMI13 = (byte[])Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\wmi", "WMI_13", null);
            
            // Any exception while fetching or casting package 17 leaves a zeroed 256-byte buffer,
            // so CheckKBSupport reports no NumPad3Col support. An absent value instead stores
            // null, which is handled separately there.
            try
            {
                Global.wmi.GetWMIPackage(17, "WMI_17");
                _ECData_WMI17 = (byte[])Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\wmi", "WMI_17", null);
            }
            catch
            {
                _ECData_WMI17 = new byte[0x100];
            }

        }

        public void UpdateLiveInfo()
        {
            Global.wmi.GetWMIPackage(12, "WMI_12");
            _ECData_WMI12 = (byte[])Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\wmi", "WMI_12", null);

            // The Battery key is deleted and recreated on each refresh, and false means no error
            // when it is absent. The Fan keys are only opened, so their curve values stay beside
            // the fresh rpm and duty.
            string SubKey = "Software\\ControlCenter2.0\\EC\\Battery";
            Registry.CurrentUser.DeleteSubKey(SubKey, false);
            RegistryKey MyReg = Registry.CurrentUser.CreateSubKey(SubKey);
            // Each Battery or FanN read recomputes the whole struct from the packages, so package
            // 12 must be loaded first, as the lines above ensure.
            MyReg.SetValue("Voltage", Battery.Voltage, RegistryValueKind.DWord);
            MyReg.SetValue("TotalCurrent", Battery.TotalCurrent, RegistryValueKind.DWord);
            MyReg.SetValue("Current", Battery.Current, RegistryValueKind.DWord);

            SubKey = "Software\\ControlCenter2.0\\EC\\Fan1";
            RegistryKey MyReg1 = Registry.CurrentUser.CreateSubKey(SubKey);
            MyReg1.SetValue("rpm", Fan1.rpm, RegistryValueKind.DWord);
            MyReg1.SetValue("duty", Fan1.duty, RegistryValueKind.DWord);

            SubKey = "Software\\ControlCenter2.0\\EC\\Fan2";
            RegistryKey MyReg2 = Registry.CurrentUser.CreateSubKey(SubKey);
            MyReg2.SetValue("rpm", Fan2.rpm, RegistryValueKind.DWord);
            MyReg2.SetValue("duty", Fan2.duty, RegistryValueKind.DWord);

            SubKey = "Software\\ControlCenter2.0\\EC\\Fan3";
            RegistryKey MyReg3 = Registry.CurrentUser.CreateSubKey(SubKey);
            MyReg3.SetValue("rpm", Fan3.rpm, RegistryValueKind.DWord);
            MyReg3.SetValue("duty", Fan3.duty, RegistryValueKind.DWord);

        }
        public void SetCustomFan()
        {
            // Reads the user curve in percent from the EC\FanN keys and stores it raw in buffer
            // 14. 50 percent becomes 127 after the truncating cast, and the Fan getters turn 127
            // back into 50. Each registry value must fit a byte or Convert.ToByte throws.
            string path = "HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\EC\\";

            _ECData_WMI14[2] = Convert.ToByte(Registry.GetValue(path + "Fan1", "T2", 0));
            _ECData_WMI14[3] = Convert.ToByte(Registry.GetValue(path + "Fan1", "D2", 0));
            _ECData_WMI14[3] = (byte)(_ECData_WMI14[3] * 2.55);
            _ECData_WMI14[4] = Convert.ToByte(Registry.GetValue(path + "Fan1", "T3", 0));
            _ECData_WMI14[5] = Convert.ToByte(Registry.GetValue(path + "Fan1", "D3", 0));
            _ECData_WMI14[5] = (byte)(_ECData_WMI14[5] * 2.55);

            _ECData_WMI14[6] = Convert.ToByte(Registry.GetValue(path + "Fan2", "T2", 0));
            _ECData_WMI14[7] = Convert.ToByte(Registry.GetValue(path + "Fan2", "D2", 0));
            _ECData_WMI14[7] = (byte)(_ECData_WMI14[7] * 2.55);
            _ECData_WMI14[8] = Convert.ToByte(Registry.GetValue(path + "Fan2", "T3", 0));
            _ECData_WMI14[9] = Convert.ToByte(Registry.GetValue(path + "Fan2", "D3", 0));
            _ECData_WMI14[9] = (byte)(_ECData_WMI14[9] * 2.55);

            _ECData_WMI14[10] = Convert.ToByte(Registry.GetValue(path + "Fan3", "T2", 0));
            _ECData_WMI14[11] = Convert.ToByte(Registry.GetValue(path + "Fan3", "D2", 0));
            _ECData_WMI14[11] = (byte)(_ECData_WMI14[11] * 2.55);
            _ECData_WMI14[12] = Convert.ToByte(Registry.GetValue(path + "Fan3", "T3", 0));
            _ECData_WMI14[13] = Convert.ToByte(Registry.GetValue(path + "Fan3", "D3", 0));
            _ECData_WMI14[13] = (byte)(_ECData_WMI14[13] * 2.55);

            // Must follow the writes above, since the slopes come from Fan getters that read these
            // bytes. It must also precede saving, since it fills bytes 14 to 31.
            Load_FAN_Rxx();

            // The buffer is saved under the same wmi key the other packages are read from, then
            // Global.wmi.WMI_14 is called.
            Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\wmi", "WMI_14", _ECData_WMI14);
            Global.wmi.WMI_14();

        }


        public void SetFanSpeedOffset(int data)
        {
            // The registry keeps the percent, while the call gets it scaled to 0 to 255, so 20
            // becomes 51. UpdateCurrentFan replays the stored value the same way.
            Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\EC", "FanOffset", data, RegistryValueKind.DWord);
            data = (int)Math.Round(255 * ((double)data / 100), 0);
            Global.wmi.SetWMI(121, 14, (uint)data);

        }
        public void SetFanModeNotToCC(int value)
        {
            // 99 and 98 set or clear the OC flag and reapply the mode only while the stored
            // FanMode is 0, the only case that reads the flag. In any other mode they return
            // without further changes.
            if (value == 99 || value == 98)
            {
                if (value == 99)
                {
                    Global.features.IsCPU_GPU_OC = true;
                }
                else
                {
                    Global.features.IsCPU_GPU_OC = false;
                }

                // Acts on the EC instance held in Global.myDevice, which need not be this one.
                if (Global.myDevice.myEC.FanMode == 0)
                {
                    value = 0;
                }
                else
                {
                    return;
                }
            }
            
                // Unlike SetFanMode, this stores the mode in the registry and sends nothing
                // through SendMessageToCC. Values with no case, such as 4, send no WMI call yet
                // are still stored.
                switch (value)
                {
                    case 0:
                        // Auto with the OC flag set sends the same code as mode 2.
                        if (Global.features.IsCPU_GPU_OC == true)
                        {
                            Global.wmi.SetWMI(121, 1, 2);
                            DebugLog.WriteDbgLog2Outlog("SetFanMode OC");
                        }
                        else
                        {
                            Global.wmi.SetWMI(121, 1, 0);
                            DebugLog.WriteDbgLog2Outlog("SetFanMode Auto");
                        }
                        break;
                    case 1:
                        Global.wmi.SetWMI(121, 1, 1);
                        DebugLog.WriteDbgLog2Outlog("SetFanMode Max");
                        break;
                    case 2:
                        Global.wmi.SetWMI(121, 1, 2);
                        DebugLog.WriteDbgLog2Outlog("SetFanMode OC");
                        break;
                    case 3:
                        Global.wmi.SetWMI(121, 1, 3);
                        DebugLog.WriteDbgLog2Outlog("SetFanMode Silent");
                        break;
                    case 5:
                        Global.wmi.SetWMI(121, 1, 5);
                        DebugLog.WriteDbgLog2Outlog("SetFanMode MAXQ");
                        break;
                    case 6:
                        Global.myDevice.myEC.SetCustomFan();
                        Global.wmi.SetWMI(121, 1, 6);
                        DebugLog.WriteDbgLog2Outlog("SetFanMode Custom");
                        break;
                }
            // Goes through the FanMode setter, so 0 can be stored as 2 when FanOCMode is set.
            Global.myDevice.myEC.FanMode = value;
        }
        public void SetFanMode(int value)
        {
            // Same switch as SetFanModeNotToCC, but the stored FanMode is left alone. Instead the
            // mode is reported through SendMessageToCC, even for a value with no case.
            byte[] values = new byte[4];
            switch (value)
            {
                case 0:
                    if (Global.features.IsCPU_GPU_OC == true)
                    {
                        Global.wmi.SetWMI(121, 1, 2);
                        DebugLog.WriteDbgLog2Outlog("SetFanMode OC");
                    }
                    else
                    {
                        Global.wmi.SetWMI(121, 1, 0);
                        DebugLog.WriteDbgLog2Outlog("SetFanMode Auto");
                    }
                    break;
                case 1:
                    Global.wmi.SetWMI(121, 1, 1);
                    DebugLog.WriteDbgLog2Outlog("SetFanMode Max");
                    break;
                case 2:
                    Global.wmi.SetWMI(121, 1, 2);
                    break;
                case 3:
                    Global.wmi.SetWMI(121, 1, 3);
                    DebugLog.WriteDbgLog2Outlog("SetFanMode Silent");
                    break;
                case 5:
                    Global.wmi.SetWMI(121, 1, 5);
                    DebugLog.WriteDbgLog2Outlog("SetFanMode MAXQ");
                    break;
                case 6:
                    Global.myDevice.myEC.SetCustomFan();
                    Global.wmi.SetWMI(121, 1, 6);
                    DebugLog.WriteDbgLog2Outlog("SetFanMode Custom");
                    break;
            }            
            // Byte 0 is the fixed tag 0x0A and byte 1 the mode, cut to a byte; the last two bytes
            // stay 0.
            values[0] = 0x0A;
            values[1] = (byte)value;
            Global.features.SendMessageToCC(2, 1, values);
        }
        private void Load_Default_T_D_R()
        {
            // Copies each fan's default points 2 and 3 from package 13 (fan 1 at 18 to 21, fan 2
            // at 26 to 29, fan 3 at 34 to 37) into buffer 14 unscaled, since both hold raw duty.
            // It neither saves nor sends the buffer.
            _ECData_WMI14[2] = _ECData_WMI13[18];
            _ECData_WMI14[3] = _ECData_WMI13[19];
            _ECData_WMI14[4] = _ECData_WMI13[20];
            _ECData_WMI14[5] = _ECData_WMI13[21];

            _ECData_WMI14[6] = _ECData_WMI13[26];
            _ECData_WMI14[7] = _ECData_WMI13[27];
            _ECData_WMI14[8] = _ECData_WMI13[28];
            _ECData_WMI14[9] = _ECData_WMI13[29];

            _ECData_WMI14[10] = _ECData_WMI13[34];
            _ECData_WMI14[11] = _ECData_WMI13[35];
            _ECData_WMI14[12] = _ECData_WMI13[36];
            _ECData_WMI14[13] = _ECData_WMI13[37];

            Load_FAN_Rxx();
        }


        /// <summary>
        /// Each R is the slope between neighbouring curve points, in raw duty units (percent times
        /// 2.55) per unit of T, scaled by 16. With T1=40, D1=30, T2=60, D2=50 this gives
        /// 20/20*2.55*16 = 40.8, stored as 41. Neighbouring points at the same T are a vertical
        /// step, taken over one degree.
        /// </summary>
        private static int Rate(int dFrom, int dTo, int tFrom, int tTo)
        {
            // Math.Max also covers a falling T, so a T3 above the fixed T4 of 100 gives a divisor
            // of 1. A falling duty yields a negative rate: D 60 to 50 over 20 gives -20.4, stored
            // as -20.
            return (int)Math.Round((double)(dTo - dFrom) / Math.Max(1, tTo - tFrom) * 2.55 * 16, 0);
        }

        private void Load_FAN_Rxx()
        {
            // Each Fan getter rebuilds T and D but leaves R, so assigning to the backing field
            // keeps the slopes for the reads further down. The getters also apply the equal-duty
            // adjustment, so the slopes use adjusted duties.
            _Fan1.R12 = Rate(Fan1.D1, Fan1.D2, Fan1.T1, Fan1.T2);
            _Fan1.R23 = Rate(Fan1.D2, Fan1.D3, Fan1.T2, Fan1.T3);
            _Fan1.R34 = Rate(Fan1.D3, Fan1.D4, Fan1.T3, Fan1.T4);

            _Fan2.R12 = Rate(Fan2.D1, Fan2.D2, Fan2.T1, Fan2.T2);
            _Fan2.R23 = Rate(Fan2.D2, Fan2.D3, Fan2.T2, Fan2.T3);
            _Fan2.R34 = Rate(Fan2.D3, Fan2.D4, Fan2.T3, Fan2.T4);

            _Fan3.R12 = Rate(Fan3.D1, Fan3.D2, Fan3.T1, Fan3.T2);
            _Fan3.R23 = Rate(Fan3.D2, Fan3.D3, Fan3.T2, Fan3.T3);
            _Fan3.R34 = Rate(Fan3.D3, Fan3.D4, Fan3.T3, Fan3.T4);

            // The slopes also go to the FanN keys here, because SetCustomFan reaches this method
            // without OnFirstRun.
            string path = "Software\\ControlCenter2.0\\EC\\";
            RegistryKey ECKey = Registry.CurrentUser.CreateSubKey(path);
            RegistryKey Fan1Key = Registry.CurrentUser.CreateSubKey(path + @"Fan1");
            Fan1Key.SetValue("R12", Fan1.R12, RegistryValueKind.DWord);                        
            Fan1Key.SetValue("R23", Fan1.R23, RegistryValueKind.DWord);            
            Fan1Key.SetValue("R34", Fan1.R34, RegistryValueKind.DWord);
            RegistryKey Fan2Key = Registry.CurrentUser.CreateSubKey(path + "Fan2");
            Fan2Key.SetValue("R12", Fan2.R12, RegistryValueKind.DWord);            
            Fan2Key.SetValue("R23", Fan2.R23, RegistryValueKind.DWord);            
            Fan2Key.SetValue("R34", Fan2.R34, RegistryValueKind.DWord);
            RegistryKey Fan3Key = Registry.CurrentUser.CreateSubKey(path + "Fan3");
            Fan3Key.SetValue("R12", Fan3.R12, RegistryValueKind.DWord);
            Fan3Key.SetValue("R23", Fan3.R23, RegistryValueKind.DWord);
            Fan3Key.SetValue("R34", Fan3.R34, RegistryValueKind.DWord);

            // Each slope is stored high byte first at the even index. A negative slope is kept as
            // 16-bit two's complement, so -20 puts 0xFF at the even index and 0xEC after it.
            _ECData_WMI14[15] = (byte)(Fan1.R12 & 0xFF);
            _ECData_WMI14[14] = (byte)(Fan1.R12 >> 8);
            _ECData_WMI14[17] = (byte)(Fan1.R23 & 0xFF);
            _ECData_WMI14[16] = (byte)(Fan1.R23 >> 8);
            _ECData_WMI14[19] = (byte)(Fan1.R34 & 0xFF);
            _ECData_WMI14[18] = (byte)(Fan1.R34 >> 8);
            _ECData_WMI14[21] = (byte)(Fan2.R12 & 0xFF);
            _ECData_WMI14[20] = (byte)(Fan2.R12 >> 8);
            _ECData_WMI14[23] = (byte)(Fan2.R23 & 0xFF);
            _ECData_WMI14[22] = (byte)(Fan2.R23 >> 8);
            _ECData_WMI14[25] = (byte)(Fan2.R34 & 0xFF);
            _ECData_WMI14[24] = (byte)(Fan2.R34 >> 8);
            _ECData_WMI14[27] = (byte)(Fan3.R12 & 0xFF);
            _ECData_WMI14[26] = (byte)(Fan3.R12 >> 8);
            _ECData_WMI14[29] = (byte)(Fan3.R23 & 0xFF);
            _ECData_WMI14[28] = (byte)(Fan3.R23 >> 8);
            _ECData_WMI14[31] = (byte)(Fan3.R34 & 0xFF);
            _ECData_WMI14[30] = (byte)(Fan3.R34 >> 8);
        }
        public void OnFirstRun()
        {
            // Must come first, since it puts the default points into buffer 14, which the Fan
            // getters read for the values saved below.
            Load_Default_T_D_R();
            string path = "Software\\ControlCenter2.0\\EC\\";
            RegistryKey ECKey = Registry.CurrentUser.CreateSubKey(path);

            // With DWord kind, SetValue converts the string to a number, so "0" is stored as 0. A
            // non-numeric FanMode in oem.ini makes the later SetValue throw.
            ECKey.SetValue("FanMode", "0", RegistryValueKind.DWord);
            ECKey.SetValue("FanOffset", "0", RegistryValueKind.DWord);
            ECKey.SetValue("FanCount", FanCount, RegistryValueKind.DWord);
            Global.features.CheckNV_MaxQ();

            StringBuilder temp = new StringBuilder(255);
            // "null" marks a missing entry; it and "Default" leave FanMode at 0. oem.ini is read
            // from the startup folder, up to 255 characters.
            string def = "null";
            int retval = 255;
            GetPrivateProfileString("ControlCenter", "FanMode", def, temp, retval,Application.StartupPath + @"\oem.ini");
            if (temp.ToString() != "null" && temp.ToString() != "Default")
            {
                ECKey.SetValue("FanMode", temp.ToString(), RegistryValueKind.DWord);
            }
            // The constructor also runs this; calling it again rewrites the same keyboard keys.
            CheckKBSupport();


            // Writes each fan's current, Default_* and slope values. The T and D here are percent
            // values after the equal-duty adjustment, not raw bytes.
            RegistryKey Fan1Key = Registry.CurrentUser.CreateSubKey(path + @"Fan1");
            Fan1Key.SetValue("T1", Fan1.T1, RegistryValueKind.DWord);
            Fan1Key.SetValue("D1", Fan1.D1, RegistryValueKind.DWord);
            Fan1Key.SetValue("T2", Fan1.T2, RegistryValueKind.DWord);
            Fan1Key.SetValue("D2", Fan1.D2, RegistryValueKind.DWord);
            Fan1Key.SetValue("T3", Fan1.T3, RegistryValueKind.DWord);
            Fan1Key.SetValue("D3", Fan1.D3, RegistryValueKind.DWord);
            // An int with no kind given is stored as a DWord as well.
            Fan1Key.SetValue("T4", 100);
            Fan1Key.SetValue("D4", 100);
            Fan1Key.SetValue("Default_T2", Fan1.T2, RegistryValueKind.DWord);
            Fan1Key.SetValue("Default_D2", Fan1.D2, RegistryValueKind.DWord);
            Fan1Key.SetValue("Default_T3", Fan1.T3, RegistryValueKind.DWord);
            Fan1Key.SetValue("Default_D3", Fan1.D3, RegistryValueKind.DWord);

            Fan1Key.SetValue("R12", Fan1.R12, RegistryValueKind.DWord);            
            Fan1Key.SetValue("R23", Fan1.R23, RegistryValueKind.DWord);            
            Fan1Key.SetValue("R34", Fan1.R34, RegistryValueKind.DWord);
            
            RegistryKey Fan2Key = Registry.CurrentUser.CreateSubKey(path + @"Fan2");
            Fan2Key.SetValue("T1", Fan2.T1, RegistryValueKind.DWord);
            Fan2Key.SetValue("D1", Fan2.D1, RegistryValueKind.DWord);
            Fan2Key.SetValue("T2", Fan2.T2, RegistryValueKind.DWord);
            Fan2Key.SetValue("D2", Fan2.D2, RegistryValueKind.DWord);
            Fan2Key.SetValue("T3", Fan2.T3, RegistryValueKind.DWord);
            Fan2Key.SetValue("D3", Fan2.D3, RegistryValueKind.DWord);
            Fan2Key.SetValue("T4", 100);
            Fan2Key.SetValue("D4", 100);
            Fan2Key.SetValue("Default_T2", Fan2.T2, RegistryValueKind.DWord);
            Fan2Key.SetValue("Default_D2", Fan2.D2, RegistryValueKind.DWord);
            Fan2Key.SetValue("Default_T3", Fan2.T3, RegistryValueKind.DWord);
            Fan2Key.SetValue("Default_D3", Fan2.D3, RegistryValueKind.DWord);
            
            Fan2Key.SetValue("R12", Fan2.R12, RegistryValueKind.DWord);
            Fan2Key.SetValue("R23", Fan2.R23, RegistryValueKind.DWord);
            Fan2Key.SetValue("R34", Fan2.R34, RegistryValueKind.DWord);
            RegistryKey Fan3Key = Registry.CurrentUser.CreateSubKey(path + @"Fan3");
            Fan3Key.SetValue("T1", Fan3.T1, RegistryValueKind.DWord);
            Fan3Key.SetValue("D1", Fan3.D1, RegistryValueKind.DWord);
            Fan3Key.SetValue("T2", Fan3.T2, RegistryValueKind.DWord);
            Fan3Key.SetValue("D2", Fan3.D2, RegistryValueKind.DWord);
            Fan3Key.SetValue("T3", Fan3.T3, RegistryValueKind.DWord);
            Fan3Key.SetValue("D3", Fan3.D3, RegistryValueKind.DWord);
            Fan3Key.SetValue("T4", 100);
            Fan3Key.SetValue("D4", 100);
            Fan3Key.SetValue("Default_T2", Fan3.T2, RegistryValueKind.DWord);
            Fan3Key.SetValue("Default_D2", Fan3.D2, RegistryValueKind.DWord);
            Fan3Key.SetValue("Default_T3", Fan3.T3, RegistryValueKind.DWord);
            Fan3Key.SetValue("Default_D3", Fan3.D3, RegistryValueKind.DWord);
            
            Fan3Key.SetValue("R12", Fan3.R12, RegistryValueKind.DWord);
            Fan3Key.SetValue("R23", Fan3.R23, RegistryValueKind.DWord);
            Fan3Key.SetValue("R34", Fan3.R34, RegistryValueKind.DWord);
        }
        public void UpdateCurrentFan()
        {
            // Convert.ToInt16 accepts the stored DWord; 20 percent sends 51, as in
            // SetFanSpeedOffset.
            int temp = Convert.ToInt16(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\EC\\", "FanOffset", 0));
            temp = (int)Math.Round(255 * (((double)temp) / 100), 0);
            Global.wmi.SetWMI(121, 14, (uint)temp);
            // Pushes the saved curve every time, whatever the mode.
            SetCustomFan();
            temp = Convert.ToInt16(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\EC\\", "FanMode", 0));
            // A stored 1 is not reapplied as 1: it becomes 5 where MAXQ fan mode is supported and
            // 0 otherwise.
            if (temp == 1)
            {
                if (Global.features.Support_MAXQ_FAN == true)
                {
                    temp = 5;
                }
                else
                {
                    temp = 0;
                }
            }
            // Stored before it is sent. The FanMode setter may store 2 while SetFanMode still
            // receives 0, which itself sends 2 when the OC flag is set.
            FanMode = temp;
            SetFanMode(temp);
        }


        private void CheckKBSupport()
        {
            RegistryKey MyReg;
            // Without a hardware keyboard type, the type comes from the LED\KBType registry value,
            // set to 1 when absent, and the LED page is shown only for type 1. This method only
            // ever sets feature flags true.
            if (Global.features.NoSupportHW_KB_Type)
            {
                Global.features.SupportOptionWhiteKB = true;
                Object temp = Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\LED", "KBType", null);
                if (temp == null)
                {
                    MyReg = Registry.CurrentUser.CreateSubKey("Software\\ControlCenter2.0\\LED");
                    MyReg.SetValue("KBType", 1, RegistryValueKind.DWord);
                    Global.features.Support6WhKb = true;
                    MyReg = Registry.CurrentUser.CreateSubKey("Software\\ControlCenter2.0\\UI");
                    MyReg.SetValue("Support_Page_LEDDevice", 1, RegistryValueKind.DWord);
                }
                else
                {
                    if (temp.ToString() == "1")
                    {
                        Global.features.Support6WhKb = true;
                        MyReg = Registry.CurrentUser.CreateSubKey("Software\\ControlCenter2.0\\UI");
                        MyReg.SetValue("Support_Page_LEDDevice", 1, RegistryValueKind.DWord);
                    }
                    else
                    {
                        MyReg = Registry.CurrentUser.CreateSubKey("Software\\ControlCenter2.0\\UI");
                        MyReg.SetValue("Support_Page_LEDDevice", 0, RegistryValueKind.DWord);
                    }
                }
            }
            else
            {
                // Maps the decoded KBType to one feature flag and records it. Any other value,
                // including 0, writes no KBType and sets no flag. Raw byte 243 is also accepted as
                // the per-key type.
                MyReg = Registry.CurrentUser.CreateSubKey("Software\\ControlCenter2.0\\LED");

                if (KBType == 1)
                {
                    Global.features.Support6WhKb = true;
                    MyReg.SetValue("KBType", 1, RegistryValueKind.DWord);

                }
                else if (KBType == 2)
                {
                    Global.features.Support3LedKB = true;
                    MyReg.SetValue("KBType", 2, RegistryValueKind.DWord);
                }
                else if (((KBType == 3) || UnknownKBType == 243))
                {
                    Global.features.SupportPerkeydKB = true;
                    MyReg.SetValue("KBType", 3, RegistryValueKind.DWord);
                }
                else if ((KBType == 6))
                {
                    Global.features.Support8ColorKB = true;
                    MyReg.SetValue("KBType", 6, RegistryValueKind.DWord);
                }
                else if ((KBType == 22))
                {
                    Global.features.Support8ColorKBCustom = true;
                    MyReg.SetValue("KBType", 22, RegistryValueKind.DWord);
                }
                // Null means package 17 was absent; a zeroed buffer from a failed read also lands
                // in the last branch.
                if (_ECData_WMI17 == null)//old bios
                {
                    MyReg.SetValue("SupportNumPad3Col", 0, RegistryValueKind.DWord);
                }
                else if (_ECData_WMI17[14].Equals(((byte)1)))
                {
                    MyReg.SetValue("SupportNumPad3Col", 1, RegistryValueKind.DWord);
                }
                else
                {
                    MyReg.SetValue("SupportNumPad3Col", 0, RegistryValueKind.DWord);
                }


                MyReg = Registry.CurrentUser.CreateSubKey("Software\\ControlCenter2.0\\UI");
                // Any nonzero decoded type shows the LED device page, even a type with no branch
                // above.
                if (KBType != 0)
                {
                    MyReg.SetValue("Support_Page_LEDDevice", 1, RegistryValueKind.DWord);
                }
                else
                {
                    MyReg.SetValue("Support_Page_LEDDevice", 0, RegistryValueKind.DWord);
                }
            }
            // MyReg points at the UI key on every path by now, so KB_language is written there and
            // not under LED.
            MyReg.SetValue("KB_language", KB_language, RegistryValueKind.DWord);

            // Runs last so both boot-effect values exist before KB_SupportKBSelectBootEffect or
            // KB_SelectBootEffect unbox them.
            Check_KB_SupportKBSelectBootEffect();
        }
    }
}
