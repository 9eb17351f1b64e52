/*
 * Holds one settings profile (AirplaneMode, CCD, HeadPhone, the keyboard sleep timer and a power
 * mode) and moves it between presets, the registry key HKCU\Software\ControlCenter2.0\<mode name>,
 * and the hardware. The constructor fills the private fields from a preset or from the registry.
 * Write2Reg saves those fields, and SetAll sends each one through Global.features before recording
 * it via the public properties. Those properties read the registry, not the fields, so the key
 * must exist before any getter runs.
 */
using System;
using Microsoft.Win32;

namespace HkeyTray
{
    public class Mode
    {
        public enum CommandType
        {
            System,
            HKeyTray,
            KB
        }
        public enum ModeType
        {
            def_quiet,
            def_pwrsaving,
            def_performance,
            def_entertainment,
            quiet,
            pwrsaving,
            performance,
            entertainment,
            all,
            none
        }
        /// <summary>
        /// Cast to uint for the hardware call and stored as a DWORD, so member order fixes the
        /// values 0, 1 and 2.
        /// </summary>
        public enum PowerConverationMode
        {
            Performance,
            EnergyStar,
            Balanced
        }
        /// <summary>
        /// Kept as a plain int in _HeadPhone and in the registry, so these explicit numbers are
        /// what persist. No member uses 1.
        /// </summary>
        public enum HeadPhoneType
        {
            mute = 0,
            direct = 2,
            music = 3,
            game = 4,
            theater = 5,
            recovery = 6
        }
        /// <summary>
        /// The three fixed presets set every field. Entertainment loads its fields from its
        /// registry key, so that key must already hold all five DWORD values or the unboxing casts
        /// throw. Any other ModeType not listed leaves every field, Name included, at its default.
        /// </summary>
        public Mode(ModeType _mode)
        {
            switch (_mode)
            {
                case ModeType.performance:
                    Name = _mode;
                    _AirplaneMode = 0;
                    _CCD = 1;
                    _HeadPhone = (int)HeadPhoneType.game;
                    _KB_Sleep_time = 30;
                    PowerConveration = PowerConverationMode.Performance;
                    break;
                case ModeType.pwrsaving:
                    Name = _mode;
                    _AirplaneMode = 1;
                    _CCD = 0;
                    _HeadPhone = (int)HeadPhoneType.direct;
                    _KB_Sleep_time = 15;
                    PowerConveration = PowerConverationMode.EnergyStar;
                    break;
                case ModeType.quiet:
                    Name = _mode;
                    _AirplaneMode = 0;
                    _CCD = 1;
                    _HeadPhone = (int)HeadPhoneType.direct;
                    _KB_Sleep_time = 30;
                    PowerConveration = PowerConverationMode.Balanced;
                    break;
                case ModeType.entertainment:
                    Name = _mode;
                    LoadRegData();
                    break;
                case ModeType.def_entertainment:
                    Name = _mode;
                    _AirplaneMode = 0;
                    _CCD = 1;
                    _HeadPhone = (int)HeadPhoneType.direct;
                    _KB_Sleep_time = 30;
                    PowerConveration = (PowerConverationMode)Global.features.DefaultPowerConverationMode;
                    break;
                default:
                    break;
            }
            // This runs after the switch, so a unified timer overrides even a value entertainment
            // loaded from the registry.
            if (Global.features.UnifiedKBSleepTimer)
            {
                _KB_Sleep_time = 30;
            }
        }

        private ModeType _Name;
        public ModeType Name
        {
            get
            {
                return _Name;
            }
            set
            {
                _Name = value;
            }
        }

        private PowerConverationMode _PowerConveration;
        private int _AirplaneMode;
        private int _KB_Sleep_time;
        private int _KB_Sleep_time_status;
        private int _HeadPhone;
        private int _CCD;

        public int AirplaneMode
        {
            get
            {
                // An enum concatenates as its member name, giving for example
                // Software\ControlCenter2.0\quiet. A missing key makes OpenSubKey return null, and
                // a missing value makes GetValue return null; either one makes this getter throw.
                RegistryKey registryKey = Registry.CurrentUser.OpenSubKey("Software\\ControlCenter2.0\\" + Name, false);
                return (int)registryKey.GetValue("AirplaneMode");
            }
            set
            {
                // Only the entertainment profile persists on set. For other modes the assignment
                // changes nothing, not even _AirplaneMode.
                if (_Name == ModeType.entertainment)
                {
                    string keyName = "Software\\ControlCenter2.0\\" + Name;
                    RegistryKey regkeyTemp = Registry.CurrentUser.CreateSubKey(keyName);
                    regkeyTemp.SetValue("AirplaneMode", value, RegistryValueKind.DWord);
                }
            }
        }
        public int CCD
        {
            get
            {
                RegistryKey registryKey = Registry.CurrentUser.OpenSubKey("Software\\ControlCenter2.0\\" + Name, false);
                return (int)registryKey.GetValue("CCD");
            }
            set
            {
                if (_Name == ModeType.entertainment)
                {
                    string keyName = "Software\\ControlCenter2.0\\" + Name;
                    RegistryKey regkeyTemp = Registry.CurrentUser.CreateSubKey(keyName);
                    regkeyTemp.SetValue("CCD", value, RegistryValueKind.DWord);
                }
            }
        }

        public int HeadPhone
        {
            get
            {
                RegistryKey registryKey = Registry.CurrentUser.OpenSubKey("Software\\ControlCenter2.0\\" + Name, false);
                return (int)registryKey.GetValue("HeadPhone");
            }
            set
            {
                if (_Name == ModeType.entertainment)
                {
                    string keyName = "Software\\ControlCenter2.0\\" + Name;
                    RegistryKey regkeyTemp = Registry.CurrentUser.CreateSubKey(keyName);
                    regkeyTemp.SetValue("HeadPhone", value, RegistryValueKind.DWord);
                }
            }
        }

        public int KB_Sleep_time
        {
            get
            {
                RegistryKey registryKey = Registry.CurrentUser.OpenSubKey("Software\\ControlCenter2.0\\" + Name, false);
                return KB_Sleep_time = (int)registryKey.GetValue("KBSleepTimer");
            }
            set
            {
                // With a unified timer, every mode's key records the timer; otherwise only
                // entertainment does.
                if (Global.features.UnifiedKBSleepTimer)
                {
                    string keyName = "Software\\ControlCenter2.0\\" + Name;
                    RegistryKey regkeyTemp = Registry.CurrentUser.CreateSubKey(keyName);
                    regkeyTemp.SetValue("KBSleepTimer", value, RegistryValueKind.DWord);
                }
                else if (_Name == ModeType.entertainment)
                {
                    string keyName = "Software\\ControlCenter2.0\\" + Name;
                    RegistryKey regkeyTemp = Registry.CurrentUser.CreateSubKey(keyName);
                    regkeyTemp.SetValue("KBSleepTimer", value, RegistryValueKind.DWord);
                }
            }
        }

        /// <summary>
        /// Unlike the settings above, this one lives only in memory.
        /// </summary>
        public PowerConverationMode PowerConveration
        {
            get
            {
                return _PowerConveration;
            }
            set
            {
                _PowerConveration = value;
            }
        }

        public void Write2Reg()
        {
            string keyName = "Software\\ControlCenter2.0\\" + Name;
            // Deleting first leaves only the five values written below. Passing false means a
            // missing key is not an error.
            Registry.CurrentUser.DeleteSubKey(keyName, false);
            RegistryKey regkeyTemp1 = Registry.CurrentUser.CreateSubKey(keyName);
            regkeyTemp1.SetValue("AirplaneMode", _AirplaneMode, RegistryValueKind.DWord);
            regkeyTemp1.SetValue("CCD", _CCD, RegistryValueKind.DWord);
            regkeyTemp1.SetValue("HeadPhone", _HeadPhone, RegistryValueKind.DWord);
            regkeyTemp1.SetValue("KBSleepTimer", _KB_Sleep_time, RegistryValueKind.DWord);
            if (_Name == ModeType.entertainment)
            {
                // Entertainment always stores the feature-wide default, not this instance's
                // PowerConveration.
                regkeyTemp1.SetValue("PowerConveration", Global.features.DefaultPowerConverationMode, RegistryValueKind.DWord);
            }
            else
            {
                regkeyTemp1.SetValue("PowerConveration", this.PowerConveration, RegistryValueKind.DWord);
            }
        }

        public void LoadRegData()
        {
            // Needs the key that Write2Reg writes. Every value must be a DWORD, since each is
            // unboxed straight to int or to the enum.
            RegistryKey registryKey = Registry.CurrentUser.OpenSubKey("Software\\ControlCenter2.0\\" + Name, false);
            _AirplaneMode = (int)registryKey.GetValue("AirplaneMode");
            _CCD = (int)registryKey.GetValue("CCD");
            _HeadPhone = (int)registryKey.GetValue("HeadPhone");
            _KB_Sleep_time = (int)registryKey.GetValue("KBSleepTimer");
            _PowerConveration = (PowerConverationMode)registryKey.GetValue("PowerConveration");
        }

        public void SetAll()
        {
            // The steps run in a fixed order. Because of the empty catch, the first failing step
            // silently skips all later ones, including the final message.
            try
            {
                SetAirplaneMode(_AirplaneMode);
                SetCCD(_CCD);
                SetHeadPhone(_HeadPhone);
                SetKB_Sleep_time(_KB_Sleep_time);
                SetPowerConverationMode();
                byte[] SendValue = new byte[4];
                SendValue[0] = 0x0B;
                Global.features.SendMessageToCC(2, 0x01, SendValue);
            }
            catch { }
        }

        public void SetAirplaneMode(int value)
        {
            // The hardware is set first; the property setter then stores the value only under its
            // own entertainment-only rule.
            Global.features.SetAirplaneMode(value);
            AirplaneMode = value;
        }
        public void SetCCD(int value)
        {
            Global.features.SetCCD(value);
            CCD = value;
        }
        public void SetHeadPhone(int value)
        {
            Global.features.SetHeadPhone(value);
            HeadPhone = value;
        }
        public void SetKB_Sleep_time(int value)
        {
            // Zero or a set sign bit means the timer is off. The hardware timer gets 0, and the
            // stored timer keeps its low bits with the sign bit set. Example: a stored 30 becomes
            // 30 | Int32.MinValue = -2147483618, whose low 31 bits still read 30. Passing that
            // value again takes this branch and changes nothing.
            if (value == 0 || ((value & Int32.MinValue) == Int32.MinValue))
            {
                Global.features.SetKBLEDSleepTimer(0);
                KB_Sleep_time = KB_Sleep_time | Int32.MinValue;
				// Keyboards with these LED features get their brightness reapplied after the timer
				// is turned off.
				if (Global.features.Support3LedKB || Global.features.Support8ColorKB || Global.features.Support8ColorKBCustom)
					Global.myDevice.myLedKB.SetKbBrightness();
            }
            else
            {
                Global.features.SetKBLEDSleepTimer(value);
                KB_Sleep_time = value;
            }
        }
        public void SetKB_Sleep_Timer_NoCmd(int value)
        {
            // Same bookkeeping with no hardware command. In the off branch only the stored value
            // changes, and _KB_Sleep_time keeps its previous number.
            if (value == 0 || ((value & Int32.MinValue) == Int32.MinValue))
            {
                KB_Sleep_time = KB_Sleep_time | Int32.MinValue;
            }
            else
            {
                KB_Sleep_time = value;
                _KB_Sleep_time = value;
            }
        }
        public void SetPowerConverationMode()
        {
            // With hardware P-state support, no power mode is sent.
            if (!Global.features.SupportHW_P_state)
                Global.features.SetPowerConverationMode((uint)PowerConveration);
        }
    }
}
