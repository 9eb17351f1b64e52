/*
 * Keeps the keyboard lighting settings in one shared KB object and moves them between several
 * stores: oem.ini and a binary registry value on first run, text and integer values under the LED
 * registry key, a packed byte array, and WMI commands sent through Global.wmi. OnFirstRun seeds
 * defaults and saves them with WrirteReg. Init then reloads them with ReadReg, sends brightness,
 * colours and mode through SetKB_Mode, and sends the zone on/off bit field through SetLEDKBOnOff.
 * The toggle and brightness methods change one field of the KB object, push it to the hardware,
 * and some of them also write the registry back.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using Microsoft.Win32;
using System.Threading;
using System.Management;

namespace HkeyTray
{
    public class LedKB
    {
        /// <summary>
        /// Reads one key from an INI file. OnFirstRun uses it to read the CustomLedColor section of
        /// oem.ini in the startup folder.
        /// </summary>
        [DllImport("kernel32", CharSet = CharSet.Unicode)]
        public static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retStr, int bufferSize, string filePath);

        [DllImport("kernel32", CharSet = CharSet.Unicode)]
        private static extern int GetPrivateProfileSection(string lpAppName, byte[] lpszReturnBuffer, int nSize, string lpFileName);
        /// <summary>
        /// These numbers match the _iKbMode case values in SetKB_Mode (0 random through 8 all).
        /// _iKbMode itself is stored as a plain int.
        /// </summary>
        public enum KB_Mode
        {
            random = 0,
            custom,
            breath,
            cycle,
            wave,
            dance,
            tempo,
            flash,
            all
        }
        /// <summary>
        /// The numeric values matter: SetKB_Color switches on (int)kbpart, so logo is 7 and
        /// lightbar is 8 there.
        /// </summary>
        public enum KbPart
        {
            all = 0,
            left,
            mid,
            right,
            touchpad,
            none,
            volume,
            logo,
            lightbar
        }
        /// <summary>
        /// Returns the same KB instance held in _myKB, so changes made through it alter the state
        /// that the setters later send and save.
        /// </summary>
        public KB myKB
        {
            get { return _myKB; }
            set { _myKB = value; }
        }
        /// <summary>
        /// Reused buffer for DataToArray. Only elements 1 to 32 are ever filled, and the same array
        /// is returned on every call.
        /// </summary>
        private byte[] _LedKBArray = new byte[255];
        private KB _myKB = new KB();

        public LedKB()
        {
        }
       
        /// <summary>
        /// Runs only when at least one of the three keyboard lighting features is supported. It
        /// sets fixed defaults, lets oem.ini or a stored registry value override the three zone
        /// colours, and saves everything.
        /// </summary>
        public void OnFirstRun()
        {
            if (!Global.features.Support3LedKB && !Global.features.Support8ColorKB && !Global.features.Support8ColorKBCustom) return;
            _myKB.left = Color.FromArgb(255, 0, 0);
            _myKB.mid = Color.FromArgb(0, 255, 0);
            _myKB.right = Color.FromArgb(0, 0, 255);
            _myKB.all = Color.FromArgb(0, 0, 255);
            _myKB.TP = Color.FromArgb(0, 0, 255);
            _myKB.LOGO = Color.FromArgb(0, 255, 0);
            _myKB.LightBar = Color.FromArgb(0, 0, 255);
            _myKB._iKbLeft = 1;
            _myKB._iKbMid = 1;
            _myKB._iKbRight = 1;
            _myKB._iKbTp = 1;
            _myKB._iKbLogo = 1;
            _myKB._iKblightbar = 1;
            _myKB._iKbAutoLightBar = 1;
            _myKB._iKbStatus = 1;
            _myKB._iKbBrightness = 4;
            _myKB._iKbMode = 1;
            // The sleep timer default comes from the hardware through a WMI read, not from a
            // constant.
            _myKB._iKbSleepLEDTimer = GetKBLEDSleepTimer_Defult();

            // One StringBuilder is reused for all three reads; each GetPrivateProfileString call
            // overwrites its contents.
            StringBuilder temp = new StringBuilder(255);
            string section = "CustomLedColor";
            string key = "KbLeftColor";
            // "null" is the sentinel returned when a key is absent, so each value is compared
            // against it.
            string def = "null";
            int bufferSize = 255;
            // Only a present KbLeftColor key sets this flag. The mid and right keys can still
            // override their colours, but they do not stop the registry fallback below.
            bool colorsetbyMBox = false;

            GetPrivateProfileString(section, key, def, temp, bufferSize, Application.StartupPath + @"\oem.ini");
            if (temp.ToString() != "null")
            {
                colorsetbyMBox = true;
                // Expected format is "R_G_B", e.g. "255_0_128" gives red 255, green 0, blue 128. A
                // value that does not split into exactly three parts leaves the default colour.
                string[] temp1 = temp.ToString().Split('_');
                if (temp1.Length == 3) _myKB.left = Color.FromArgb(Convert.ToByte(temp1[0]), Convert.ToByte(temp1[1]), Convert.ToByte(temp1[2]));
            }
            key = "KbMidColor";
            GetPrivateProfileString(section, key, def, temp, bufferSize, Application.StartupPath + @"\oem.ini");
            if (temp.ToString() != "null")
            {
                string[] temp1 = temp.ToString().Split('_');
                if (temp1.Length == 3) _myKB.mid = Color.FromArgb(Convert.ToByte(temp1[0]), Convert.ToByte(temp1[1]), Convert.ToByte(temp1[2]));
            }
            key = "KbRightColor";
            GetPrivateProfileString(section, key, def, temp, bufferSize, Application.StartupPath + @"\oem.ini");
            if (temp.ToString() != "null")
            {
                string[] temp1 = temp.ToString().Split('_');
                if (temp1.Length == 3) _myKB.right = Color.FromArgb(Convert.ToByte(temp1[0]), Convert.ToByte(temp1[1]), Convert.ToByte(temp1[2]));
            }

            if (!colorsetbyMBox)
            {
                // Fallback when oem.ini has no left colour: bytes 2–4, 5–7 and 8–10 of the WMI_13
                // binary value are read as RGB triples for left, mid and right.
                byte[] Colors = (byte[])Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\wmi", "WMI_13", null);
                _myKB.left = Color.FromArgb(Convert.ToByte(Colors[2]), Convert.ToByte(Colors[3]), Convert.ToByte(Colors[4]));
                _myKB.mid = Color.FromArgb(Convert.ToByte(Colors[5]), Convert.ToByte(Colors[6]), Convert.ToByte(Colors[7]));
                _myKB.right = Color.FromArgb(Convert.ToByte(Colors[8]), Convert.ToByte(Colors[9]), Convert.ToByte(Colors[10]));

                // When all three zones share one colour, the all-keys colour follows it, so mode 8
                // shows the same colour.
                if (_myKB.left == _myKB.mid && _myKB.left == _myKB.right) _myKB.all = _myKB.left;
            }

            // Saves the seeded values so the later ReadReg in Init finds every key present.
            WrirteReg();
        }

        /// <summary>
        /// The order matters: state is loaded first, then colours and mode are sent, and the on/off
        /// bit field is sent last.
        /// </summary>
        public void Init()
        {
            if (!Global.features.Support3LedKB && !Global.features.Support8ColorKB && !Global.features.Support8ColorKBCustom) return;
            ReadReg();
            SetKB_Mode();
            SetLEDKBOnOff();
        }
        /// <summary>
        /// Registry.GetValue returns the supplied default when a value is absent, so each current
        /// in-memory value acts as its own fallback. Integers are cast directly, and colours are
        /// stored as "R_G_B" text.
        /// </summary>
        public void ReadReg()
        {
            _myKB._iKbBrightness = (int)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KBbrightness", _myKB._iKbBrightness);
            _myKB._iKbStatus = (int)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KBStatus", _myKB._iKbStatus);
            _myKB._iKbMode = (int)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbMode", _myKB._iKbMode);
            _myKB._iKbLeft = (int)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbLeftStatus", _myKB._iKbLeft);
            _myKB._iKbMid = (int)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbMidStatus", _myKB._iKbMid);
            _myKB._iKbRight = (int)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbRightStatus", _myKB._iKbRight);
            _myKB._iKbTp = (int)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbTpStatus", _myKB._iKbTp);
            _myKB._iKbLogo = (int)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbLogoStatus", _myKB._iKbLogo);
            _myKB._iKblightbar = (int)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbLightbarStatus", _myKB._iKblightbar);
            _myKB._iKbAutoLightBar = (int)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "AutoLightBar", _myKB._iKbAutoLightBar);

            _myKB.left = StringToColor((string)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbLeft", ColorToString(_myKB.left)));
            _myKB.mid = StringToColor((string)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbMid", ColorToString(_myKB.mid)));
            _myKB.right = StringToColor((string)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbRight", ColorToString(_myKB.right)));
            _myKB.all = StringToColor((string)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbAll", ColorToString(_myKB.all)));
            _myKB.TP = StringToColor((string)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbTp", ColorToString(_myKB.TP)));
            _myKB.LOGO = StringToColor((string)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbLogo", ColorToString(_myKB.LOGO)));
            _myKB.LightBar = StringToColor((string)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbLightbar", ColorToString(_myKB.LightBar)));
        }

        /// <summary>
        /// Writes the full state back under the LED key. It includes no value for _iVolume or the
        /// sleep timer.
        /// </summary>
        public void WrirteReg()
        {

            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbLeft", ColorToString(_myKB.left));
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbMid", ColorToString(_myKB.mid));
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbRight", ColorToString(_myKB.right));
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbAll", ColorToString(_myKB.all));
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbTp", ColorToString(_myKB.TP));
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbLogo", ColorToString(_myKB.LOGO));
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbLightbar", ColorToString(_myKB.LightBar));

            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbLeftStatus", _myKB._iKbLeft);
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbMidStatus", _myKB._iKbMid);
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbRightStatus", _myKB._iKbRight);
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbTpStatus", _myKB._iKbTp);
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbLogoStatus", _myKB._iKbLogo);
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbLightbarStatus", _myKB._iKblightbar);
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "AutoLightBar", _myKB._iKbAutoLightBar);

            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KBStatus", _myKB._iKbStatus);
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KBbrightness", _myKB._iKbBrightness);
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbMode", _myKB._iKbMode);
        }
        /// <summary>
        /// Parses "R_G_B" text back into an opaque colour, e.g. "0_0_255" gives ARGB (255,0,0,255).
        /// Alpha is always forced to 255.
        /// </summary>
        private Color StringToColor(string color)
        {
            string[] sColor = color.Split('_');
            return Color.FromArgb(255, Convert.ToByte(sColor[0]), Convert.ToByte(sColor[1]), Convert.ToByte(sColor[2]));
        }
        /// <summary>
        /// Inverse of StringToColor. Alpha is dropped, e.g. Color (255,128,0) gives "255_128_0".
        /// </summary>
        private string ColorToString(Color color)
        {

            return color.R.ToString() + "_" + color.G.ToString() + "_" + color.B.ToString();
        }


        public void SetKbPartToggle(KbPart part) //Keyboard part select
        {
            // Zone toggling applies only in custom mode (1) and all mode (8), and only while the
            // keyboard light is on. In every case the current state is still written to the
            // registry at the end.
            if ((_myKB._iKbMode == 1 || _myKB._iKbMode == 8))
                 {
                if (_myKB._iKbStatus != 0 && _myKB._iKbStatus != 0)
                {
                    // Each branch flips one zone's status and resends the whole on/off bit field.
                    // Parts none and all match no branch and change nothing.
                    if (part == KbPart.left) {
                        _myKB._iKbLeft = SwitchColorOnOff(_myKB._iKbLeft);
                        SetLEDKBOnOff();
                    } else if (part == KbPart.mid) {
                        _myKB._iKbMid = SwitchColorOnOff(_myKB._iKbMid);
                        SetLEDKBOnOff();
                    } else if (part == KbPart.right) {
                        _myKB._iKbRight = SwitchColorOnOff(_myKB._iKbRight);
                        SetLEDKBOnOff();
                    } else if (part == KbPart.touchpad) {
                        _myKB._iKbTp = SwitchColorOnOff(_myKB._iKbTp);
                        SetLEDKBOnOff();
                    } else if (part == KbPart.lightbar) {
                        _myKB._iKblightbar = SwitchColorOnOff(_myKB._iKblightbar);
                        SetLEDKBOnOff();
                    } else if (part == KbPart.logo) {
                        _myKB._iKbLogo = SwitchColorOnOff(_myKB._iKbLogo);
                        SetLEDKBOnOff();
                    } else if (part == KbPart.volume) {
                        // _iVolume is toggled and sent, but WrirteReg does not save it.
                        _myKB._iVolume = SwitchColorOnOff(_myKB._iVolume);
                        SetLEDKBOnOff();
                    }
                }
            }
            WrirteReg();
        }
        /// <summary>
        /// Swaps 0 and 1. Any other value comes back unchanged, so a status outside 0/1 can never
        /// be toggled.
        /// </summary>
        public int SwitchColorOnOff(int status) //switch keyboard color
        {
            switch (status)
            {
                case 0:
                    return 1;
                case 1:
                    return 0;
                default: return status;
            }

        }
        /// <summary>
        /// Re-reads KBStatus from the registry before toggling, so the toggle starts from the
        /// stored value rather than only the in-memory one. A stored value other than 0 or 1 is
        /// left as it is, but it is still written back.
        /// </summary>
        public void SetKbStatus4FxKey() //switch keyboard either on or off
        {
            _myKB._iKbStatus = (int)Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KBStatus", _myKB._iKbStatus);
            switch (_myKB._iKbStatus)
            {
                case 0:
                    _myKB._iKbStatus = 1;
                    SetLEDKBOnOff();
                    break;
                case 1:
                    _myKB._iKbStatus = 0;
                    SetLEDKBOnOff();
                    break;
            }
            WrirteReg();
        }
        /// <summary>
        /// Brightness is always sent first, then the thread pauses 500 ms before the mode command.
        /// Colours and mode go out only with Support3LedKB or Support8ColorKB;
        /// Support8ColorKBCustom alone sends only brightness.
        /// </summary>
        public void SetKB_Mode()
        {
            UInt32 Data = 0x0;

            SetKbBrightness(_myKB._iKbBrightness);
            Thread.Sleep(500);
            if (Global.features.Support3LedKB || Global.features.Support8ColorKB) { 
                // A mode outside 0–8 matches no case and leaves Data at 0, the same value that
                // custom and all modes send.
                switch (_myKB._iKbMode) {
                    case 1: //custom
                        
                        SetKB_Color(KbPart.left, _myKB.left);
                        SetKB_Color(KbPart.mid, _myKB.mid);
                        SetKB_Color(KbPart.right, _myKB.right);
                        if (Global.features.SupportLogoColor) {
                            SetKB_Color(KbPart.logo, _myKB.LOGO);
                            DebugLog.WriteDbgLog2Outlog("Set Logo");
                        }
                        if (Global.features.SupportLightbar) SetKB_Color(KbPart.lightbar, _myKB.LightBar);
                        Data = 0x0;

                        break;
					case 2:  //breath
                       

                        SetKB_Color(KbPart.left, _myKB.left);
                        SetKB_Color(KbPart.mid, _myKB.mid);
                        SetKB_Color(KbPart.right, _myKB.right);
                        if (Global.features.SupportLogoColor) SetKB_Color(KbPart.logo, _myKB.LOGO);
                        if (Global.features.SupportLightbar) SetKB_Color(KbPart.lightbar, _myKB.LightBar);
                        // Builds the breath mode word: 2 << 16 = 0x20000, OR 0x10000000 gives
                        // 0x10020000, and OR 0xA000 gives 0x1002A000.
                        UInt32 index = 2;
                        index = index << 16;
                        index = index | 0x10000000;
                        Data = 0x0 | 0xA000 | index;
                        break;
                    case 0:  //Random
                        Data = 0x70000000;
                        break;
                    case 7:  //Blink
                        Data = 0xA0000000;
                        break;
                    case 6: //Tempo
                        Data = 0x90000000;
                        break;
                    case 5: //Dance
                        Data = 0x80000000;
                        break;
                    case 4:  //Wave
                        Data = 0xB0000000;
                        break;
                    case 3:  //Cycle
                        Data = 0x33010000;
                        break;
					case 8:  //all
                        // Mode 8 paints all three zones with the single all-keys colour. Logo and
                        // lightbar keep their own colours.
                        SetKB_Color(KbPart.left, _myKB.all);
                        SetKB_Color(KbPart.mid, _myKB.all);
                        SetKB_Color(KbPart.right, _myKB.all);
                        if (Global.features.SupportLogoColor) SetKB_Color(KbPart.logo, _myKB.LOGO);
                        if (Global.features.SupportLightbar) SetKB_Color(KbPart.lightbar, _myKB.LightBar);
                        Data = 0x0;
                        break;
                }
                // One mode command goes out after any per-zone colour commands, so the colours are
                // already set when the mode is applied.
                Global.wmi.SetWMI(103, Data);
            }
        }
        /// <summary>
        /// Sends one zone colour as a WMI index plus a packed 24-bit word.
        /// </summary>
        public void SetKB_Color(KbPart kbpart, Color _kb_color)
        {
            UInt32 Data = 0x0;
            Int32 index = 0;
            // Switches on the enum's number: left 0xF0, mid 0xF1, right 0xF2, lightbar (8) 0xF3,
            // logo (7) 0xF6. Touchpad, none, volume and all leave index 0.
            switch ((int)kbpart)
            {
                case 1: //left

                    index = 0xF0;
                    break;
                case 2: //mid:

                    index = 0xF1;
                    break;
                case 3: //right
                    index = 0xF2;
                    break;
				case 8: //all
                    index = 0xF3;
                    break;
                case 7: //Logo
                    index = 0xF6;
                    break;
            }
            // 8-colour hardware takes blue, red, green in bytes 2, 1, 0. For example
            // (R255,G0,B128) packs to 0x80FF00.
            if (Global.features.Support8ColorKB)
                Data = (UInt32)_kb_color.B << 16 | (UInt32)_kb_color.R << 8 | (UInt32)_kb_color.G;
            else
            {
                // On other hardware, blue is scaled from 0–255 down to 0–200 and rounded first,
                // e.g. 255 gives 200 and 128 gives 100.
                byte _BluePWMValue = (byte)Math.Round(200 / (double)255 * (_kb_color.B), 0);
				Console.WriteLine((int)_BluePWMValue);
                Data = (UInt32)_BluePWMValue << 16 | (UInt32)_kb_color.R << 8 | (UInt32)_kb_color.G;
            }
            Global.wmi.SetWMI(103, index, Data);

        }


        /// <summary>
        /// Unpacks the byte layout that DataToArray writes. Element 0 is ignored, colours sit in
        /// 1–18 and 30–32, statuses in 19–27, and the timer in 28–29. The parameter hides the field
        /// of the same name, so the field is not touched here.
        /// </summary>
        public void ArrayToData(byte[] _LedKBArray)
        {
            _myKB.left = Color.FromArgb(_LedKBArray[1], _LedKBArray[2], _LedKBArray[3]);
            _myKB.mid = Color.FromArgb(_LedKBArray[4], _LedKBArray[5], _LedKBArray[6]);
            _myKB.right = Color.FromArgb(_LedKBArray[7], _LedKBArray[8], _LedKBArray[9]);
            _myKB.TP = Color.FromArgb(_LedKBArray[10], _LedKBArray[11], _LedKBArray[12]);
            _myKB.LOGO = Color.FromArgb(_LedKBArray[13], _LedKBArray[14], _LedKBArray[15]);
            _myKB.LightBar = Color.FromArgb(_LedKBArray[16], _LedKBArray[17], _LedKBArray[18]);
            _myKB._iKbLeft = _LedKBArray[19];
            _myKB._iKbMid = _LedKBArray[20];
            _myKB._iKbRight = _LedKBArray[21];
            _myKB._iKbTp = _LedKBArray[22];
            _myKB._iKbLogo = _LedKBArray[23];
            // Element 24 holds the auto lightbar flag. The lightbar on/off status (_iKblightbar)
            // and _iVolume are not part of this layout.
            _myKB._iKbAutoLightBar = _LedKBArray[24];
            _myKB._iKbStatus = _LedKBArray[25];
            _myKB._iKbBrightness = _LedKBArray[26];
            _myKB._iKbMode = _LedKBArray[27];
            // The timer is rebuilt little-endian, e.g. bytes 0x2C and 0x01 give 44 + 256 = 300.
            _myKB._iKbSleepLEDTimer = (_LedKBArray[28] + (_LedKBArray[29] << 8));
            _myKB.all = Color.FromArgb(_LedKBArray[30], _LedKBArray[31], _LedKBArray[32]);

        }


        /// <summary>
        /// Packs the state into the shared buffer and returns that same array, so a held result
        /// changes when DataToArray runs again. Integer fields are truncated to one byte each.
        /// </summary>
        public byte[] DataToArray()
        {

            _LedKBArray[1] = _myKB.left.R;
            _LedKBArray[2] = _myKB.left.G;
            _LedKBArray[3] = _myKB.left.B;
            _LedKBArray[4] = _myKB.mid.R;
            _LedKBArray[5] = _myKB.mid.G;
            _LedKBArray[6] = _myKB.mid.B;
            _LedKBArray[7] = _myKB.right.R;
            _LedKBArray[8] = _myKB.right.G;
            _LedKBArray[9] = _myKB.right.B;
            _LedKBArray[10] = _myKB.TP.R;
            _LedKBArray[11] = _myKB.TP.G;
            _LedKBArray[12] = _myKB.TP.B;
            _LedKBArray[13] = _myKB.LOGO.R;
            _LedKBArray[14] = _myKB.LOGO.G;
            _LedKBArray[15] = _myKB.LOGO.B;
            _LedKBArray[16] = _myKB.LightBar.R;
            _LedKBArray[17] = _myKB.LightBar.G;
            _LedKBArray[18] = _myKB.LightBar.B;
            _LedKBArray[19] = (byte)(_myKB._iKbLeft);
            _LedKBArray[20] = (byte)(_myKB._iKbMid);
            _LedKBArray[21] = (byte)(_myKB._iKbRight);
            _LedKBArray[22] = (byte)(_myKB._iKbTp);
            _LedKBArray[23] = (byte)(_myKB._iKbLogo);
            _LedKBArray[24] = (byte)(_myKB._iKbAutoLightBar);
            _LedKBArray[25] = (byte)(_myKB._iKbStatus);
            _LedKBArray[26] = (byte)(_myKB._iKbBrightness);
            _LedKBArray[27] = (byte)(_myKB._iKbMode);

            // Only the low 16 bits of the timer are kept: 300 (0x12C) is stored as 0x2C, then
            // 0x01.
            _LedKBArray[28] = (byte)(_myKB._iKbSleepLEDTimer & 0xFF);
            _LedKBArray[29] = (byte)(_myKB._iKbSleepLEDTimer >> 8);
            _LedKBArray[30] = _myKB.all.R;
            _LedKBArray[31] = _myKB.all.G;
            _LedKBArray[32] = _myKB.all.B;


            return _LedKBArray;
        }

        /// <summary>
        /// Builds the zone on/off bit field sent at index 0xE0. Each status is shifted into its own
        /// bit and added, so statuses must be 0 or 1 to stay in their own bits.
        /// </summary>
        public void SetLEDKBOnOff()
        {
            int index = 0xE0;
            UInt32 LEDData = 0x0;
            UInt32 TpData = 0x7;
            UInt32 MuteData = 0x0;
            UInt32 Breath_Flash = 0x0;
            UInt32 KbNumLock = 0x0;
            UInt32 KbCapsLock = 0x0;
            UInt32 AudioMute = 0x0;

            if (_myKB._iKbStatus == 1)
            {
                KbCapsLock = 0x1;
                // The touchpad check reads the saved "KbTp" text, not _myKB.TP, so an unsaved
                // touchpad colour change is not seen here. A missing value counts as "0_0_255".
                string[] tp_temp1 = Convert.ToString(Registry.GetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KbTp", "0_0_255")).Split('_');
                // A black saved touchpad colour or a touchpad status of 0 selects 0x7 for the low
                // bits; otherwise 0x1 is used.
                if ((tp_temp1[0] == "0" && tp_temp1[1] == "0" && tp_temp1[2] == "0") || _myKB._iKbTp == 0)
                {
                    TpData = 0x7;
                }
                else
                {
                    TpData = 0x1;
                }

                if (Global.features.SupportLightbar) {
                    // With lightbar support, bit 15 carries the lightbar status. With every zone
                    // on, a non-black touchpad and volume 0, the result is 0x1 + 0x1000 + 0x2000 +
                    // 0x8000 + 0x70000 = 0x7B001.
                    LEDData = (LEDData | Breath_Flash | KbNumLock | TpData | MuteData)
                               + (UInt32)(KbCapsLock << 12)
                               + (UInt32)((UInt32)_myKB._iKbLogo << 13)
                               + (UInt32)((UInt32)_myKB._iVolume << 14)  //Volume
                               + (UInt32)((UInt32)_myKB._iKblightbar << 15)  //Lightbar
                               + (UInt32)((UInt32)_myKB._iKbLeft << 16)
                               + (UInt32)((UInt32)_myKB._iKbMid << 17)
                               + (UInt32)((UInt32)_myKB._iKbRight << 18);
                } else {
                    // Without lightbar support, bit 15 carries the touchpad status instead; the
                    // other bits are laid out the same way.
                    LEDData = (LEDData | Breath_Flash | KbNumLock | TpData | MuteData)
                               + (UInt32)(KbCapsLock << 12)
                               + (UInt32)((UInt32)_myKB._iKbLogo << 13)
                               + (UInt32)((UInt32)_myKB._iVolume << 14)  //Volume
                               + (UInt32)((UInt32)_myKB._iKbTp << 15)
                               + (UInt32)((UInt32)_myKB._iKbLeft << 16)
                               + (UInt32)((UInt32)_myKB._iKbMid << 17)
                               + (UInt32)((UInt32)_myKB._iKbRight << 18);
                }
            }
            else
            {
                // Light off: all of these terms are still 0 except TpData, so the word sent is
                // 0x7.
                LEDData = (Breath_Flash | KbNumLock | TpData | MuteData)
                           + (UInt32)(KbCapsLock << 12)
                           + (UInt32)(AudioMute << 13);
            }
            Global.wmi.SetWMI(103, index, LEDData);
        }
        /// <summary>
        /// Sends the in-memory timer value unchanged. Nothing here reads or saves it.
        /// </summary>
        public void SetKBLEDSleepTimer() //Sleeping Timer ON or OFF
        {
            int index = 0x18;
            Global.wmi.SetWMI(121, index, (UInt32)_myKB._iKbSleepLEDTimer);
        }
        /// <summary>
        /// Maps the hardware reading to the stored timer value: 0xFFFF is treated as 0, 0 becomes
        /// 2, 2 becomes 0, and any other reading passes through unchanged.
        /// </summary>
        public int GetKBLEDSleepTimer_Defult()
        {
            int data = Global.wmi.GetWMI((0x42));
            if (data == 0xFFFF) {
                data = 0x0;
            }
            if (data == 0x0) {
                return 2;
            }
            else if (data == 0x2) {
                return 0;
            }
            return data;
        }
        /// <summary>
        /// Sends the stored brightness level as a raw value: levels 1–4 map to 47, 95, 143 and 191
        /// (steps of 48), and any other level sends 0. The level is then saved.
        /// </summary>
        public void SetKbBrightness() //KB brighness setting
        {

            UInt32 Data = 0x00; //off

            switch (_myKB._iKbBrightness)
            {
                case 1:
                    Data = 47; //dark
                    break;
                case 2:
                    Data = 95; //mid
                    break;
                case 3:
                    Data = 143; //light
                    break;
                case 4:
                    Data = 191; //lightest
                    break;
                default: Data = 0;
                    break;
            }
            int index = 0xF4;
            Global.wmi.SetWMI(103, index, Data);
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KBbrightness", _myKB._iKbBrightness);
        }
        /// <summary>
        /// Same level table as the overload above, but the level is stored only when it maps to a
        /// nonzero value. For example, index 0 sends 0 and keeps the previous level in memory and
        /// in the registry.
        /// </summary>
        public void SetKbBrightness(int index)
        {
            UInt32 Data = 0x00;
            switch (index)
            {
                case 1:
                    Data = 47; //dark
                    break;
                case 2:
                    Data = 95; //mid
                    break;
                case 3:
                    Data = 143; //light
                    break;
                case 4:
                    Data = 191; //lightest
                    break;
                default:
                    Data = 0;
                    break;
            }
            int wmiindex = 0xF4;
            if (Data != 0) {
                _myKB._iKbBrightness = index;
            }
            Global.wmi.SetWMI(103, wmiindex, Data);
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\LED", "KBbrightness", _myKB._iKbBrightness);
        }
        /// <summary>
        /// Stops at level 1, so stepping down never reaches the 0 case. At level 1 the same value
        /// is simply sent again.
        /// </summary>
        public void SetKbBrightnessDown() //Keyboard brightness down
        {
            if (_myKB._iKbBrightness != 1)
            {
                _myKB._iKbBrightness--;
            }
            SetKbBrightness(_myKB._iKbBrightness);
        }
        /// <summary>
        /// Stops at level 4. A level already above 4 is still incremented and then sends 0.
        /// </summary>
        public void SetKbBrightnessUp() //Keyboard brightness up
        {
            if (_myKB._iKbBrightness != 4)
            {
                _myKB._iKbBrightness++;
            }
            SetKbBrightness(_myKB._iKbBrightness);
        }

        /// <summary>
        /// Toggles between 0 and 1 and sends the new bit field, but writes no registry value.
        /// Returns the resulting status, which is unchanged for any value other than 0 or 1.
        /// </summary>
        public int SetKbStatus() //Keyboard plus on or off
        {
            switch (_myKB._iKbStatus)
            {
                case 0:
                    _myKB._iKbStatus = 1;
                    SetLEDKBOnOff();
                    break;
                case 1:
                    _myKB._iKbStatus = 0;
                    SetLEDKBOnOff();
                    break;
            }
            return _myKB._iKbStatus;
        }
        /// <summary>
        /// Mutable state shared by every method above. Colours are RGB, and the _iKb status fields
        /// are used as 0/1 flags. _iKbBrightness is a level from 1 to 4, and _iKbMode holds a
        /// KB_Mode number.
        /// </summary>
        public class KB
        {
            public Color left;
            public Color mid;
            public Color right;
            public Color all;
            public Color TP;
            public Color LOGO;
            public Color LightBar;
            public int _iKbBrightness;
            public int _iKbStatus;
            public int _iKbMode;
            public int _iKbLeft;
            public int _iKbMid;
            public int _iKbRight;
            public int _iKbTp;
            public int _iVolume;  
            public int _iKbLogo;
            public int _iKblightbar;
            public int _iKbAutoLightBar;
            public int _iKbSleepLEDTimer;
        }


    }
}
