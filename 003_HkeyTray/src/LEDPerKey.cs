/*
 * Drives a per-key RGB keyboard through the native perkey_api.dll and keeps every setting in the
 * registry, so each property read or write goes straight to the registry. Init, or Resume after
 * it, checks the feature flag, reads the layout byte on one keyboard type, and calls SetKB_Mode,
 * which replays either the stored per-key static colors or the stored effect mode.
 * Load_PerKey_Effet chooses the effect and always ends with a brightness-and-speed command. Only
 * effect mode 5 enables myKB_Hook, whose KeyPress events become per-key commands. Brightness steps
 * and the on/off toggle rewrite the registry and then send command 0x09.
 */
using Test1;
using Microsoft.Win32;
using System;
using System.Runtime.InteropServices;
using System.Threading;

namespace HkeyTray
{
    public class LEDPerKey
    {
        const UInt32 MAPVK_VK_TO_VSC = (0x0);

        /// <summary>
        /// Init calls this before its GetLedData read; Resume does not call it again.
        /// </summary>
        [DllImport("perkey_api.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern IntPtr InitPerkeyIo();

        /// <summary>
        /// Every LED command in this class goes through this call: the first byte selects the
        /// command and the four data bytes are its arguments, for example 0x01 with a key code and
        /// R, G, B for one static key.
        /// </summary>
        [DllImport("perkey_api.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void SetLEDStatus(byte cmd, byte data0, byte data1, byte data2, byte data3);

        /// <summary>
        /// Init calls this with command 0x11, type 0x01 and a one-byte buffer, passing the buffer
        /// length as size.
        /// </summary>
        [DllImport("perkey_api.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int GetLedData(byte cmd, byte type, byte[] arr, byte size);

        [DllImport("user32.dll", CharSet = CharSet.Unicode, SetLastError = true, CallingConvention = CallingConvention.StdCall, ThrowOnUnmappableChar = false)]
        private static extern UInt32 MapVirtualKey(UInt32 uCode, UInt32 uMapType);
        
        /// <summary>
        /// Created and subscribed only in Init, so it stays null when the feature flag is off.
        /// SetKB_Mode and the loaders dereference it, so Init must run before Resume or any loader.
        /// </summary>
        private Class1 myKB_Hook;
        /// <summary>
        /// The per-key type from the high nibble of the byte read in Init. It stays 0 unless the
        /// keyboard type check there passes, and only a value of 1 enables the extra writes for the
        /// a5a9 entry in Load_PerKey_Static.
        /// </summary>
        private int Perkey_type = 0;

        /// <summary>
        /// Writes first-run defaults: on, brightness 8, mode 1 and speed 2, plus zeroed breath,
        /// blink and ripple colors with their status flags at 0. StaticStatus and EffectMode are
        /// not written, so they read back as 0 and the next SetKB_Mode plays effect mode 0.
        /// </summary>
        public void OnFirstRun()
        {
            if (!Global.features.SupportPerkeydKB)
                return;
            Registry.SetValue(Global.KB_reg_path, "KBStatus", 1);
            Registry.SetValue(Global.KB_reg_path, "KBbrightness", 8);
            Registry.SetValue(Global.KB_reg_path, "KbMode", 1);
            Registry.SetValue(Global.KB_reg_path, "KBSpeed", 2);
            // The trailing backslash matches the path form the Perkey_* properties below use to
            // read these same values.
            Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "BreathStatus", 0);
            Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "BlinkStatus", 0);
            Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "RippleStatus", 0);
            Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Breath_R", 0);
            Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Breath_G", 0);
            Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Breath_B", 0);
            Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Blink_R", 0);
            Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Blink_G", 0);
            Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Blink_B", 0);
            Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Ripple_R", 0);
            Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Ripple_G", 0);
            Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Ripple_B", 0);
        }

        private void Read_Reg()
        {
        }

        /// <summary>
        /// Must run once before Resume, SetKB_Mode or any loader. It creates myKB_Hook, opens the
        /// native interface and then restores the stored lighting.
        /// </summary>
        public void Init()
        {
            if (!Global.features.SupportPerkeydKB)
            {
                return;
            }

            myKB_Hook = new Class1();
            // Subscribed here but left disabled; only effect mode 5 in Load_PerKey_Effet turns it
            // on.
            myKB_Hook.KeyPress += new EventHandler(MyKB_Hook_KeyPress);

            string subkey = "Software\\ControlCenter2.0\\LED\\PKB";
            RegistryKey RG_1 = Registry.CurrentUser.CreateSubKey(subkey);

            // Opened before the GetLedData read and every SetLEDStatus that follows.
            InitPerkeyIo();
            DebugLog.WriteDbgLog2Outlog("Perkey Init OK");

            // The layout byte is read only for this keyboard type. For any other type, Perkey_type
            // keeps its current value and both registry entries are left as they are.
            if (Global.myDevice.myEC.UnknownKBType == 0xf3)
            {
                byte[] pram = new byte[1];
                GetLedData(0x11, 0x01, pram, System.Convert.ToByte(pram.Length));
                // The low nibble is the language and the high nibble the per-key type; a byte of
                // 0x21 gives language 1 and type 2.
                int kb_language =( pram[0] & 0x0f);
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\UI\\", "KB_language", kb_language,RegistryValueKind.DWord);
                int perkey_type = (pram[0] >> 4) & 0x0f;
                Perkey_type = perkey_type;
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\LED\\", "PerKey_Type", perkey_type, RegistryValueKind.DWord);
            }

            // When static colors are in use, all colors are cleared and a 100 ms pause follows
            // before SetKB_Mode rewrites the keys.
            if (Perkey_StaticStatus == 1)
            {
                Perkey_SetClearAll();
                Thread.Sleep(100);
            }

            SetKB_Mode();

        }

        /// <summary>
        /// Repeats Init's restore steps without creating the hook, reopening the native interface
        /// or rereading the layout byte, so it relies on Init having run in this process.
        /// </summary>
        public void Resume()
        {
            if (!Global.features.SupportPerkeydKB)
            {
                return;
            }
            string subkey = "Software\\ControlCenter2.0\\LED\\PKB";
            RegistryKey RG_1 = Registry.CurrentUser.CreateSubKey(subkey);
            DebugLog.WriteDbgLog2Outlog("Perkey Init OK");
            if (Perkey_StaticStatus == 1)
            {
                Perkey_SetClearAll();
                Thread.Sleep(100);
            }

            SetKB_Mode();
        }

        /// <summary>
        /// Sends command 0x20 with first data byte 1; UnOverrideBootEffectCmd sends the same
        /// command with 0.
        /// </summary>
        public void OverrideBootEffectCmd()
        {
            SetLEDStatus(0x20, 1,0x00, 0, 0);
        }
        public void UnOverrideBootEffectCmd()
        {
            SetLEDStatus(0x20, 0x00, 0x00, 0, 0);
        }
        /// <summary>
        /// Disables the hook first, so it stays off unless Load_PerKey_Effet re-enables it for mode
        /// 5. With KBStatus 0 it sends only the zero-data 0x09 command; otherwise StaticStatus
        /// decides whether the static colors or the effect are replayed.
        /// </summary>
        private void SetKB_Mode()
        {
            myKB_Hook.Enable = false;
            if (KBStatus == 0)
            {
                SetLEDStatus(0x09, 0x00, 0, 0, 0);
            }
            else
            {
                if (Perkey_StaticStatus == 1)
                {
                    Load_PerKey_Static();
                }
                else
                {
                    Load_PerKey_Effet(Perkey_EffectMode);
                }
            }
        }

        /// <summary>
        /// Rebuilds static lighting from the Static registry subkey. Each value name is a hex key
        /// code and each value a packed 0xRRGGBB DWord, as written by Set_Perkey_Static_RGB. It
        /// does not set StaticStatus, so that flag is left to the callers.
        /// </summary>
        public void Load_PerKey_Static()
        {
            myKB_Hook.Enable = false;
            // Sent before the stored keys are replayed, with key byte 0 and all color bytes 0.
            Perkey_SetStaticKeyRGB(0x00, 0x00, 0x00, 0x00);


            RegistryKey RG_1 = Registry.CurrentUser.CreateSubKey("Software\\ControlCenter2.0\\LED\\PKB\\Static");
            byte r = 0;
            byte g = 0;
            byte b = 0;
            foreach (string valueName in RG_1.GetValueNames())
            {
                // The cast needs a DWord value; a value of any other type throws
                // InvalidCastException. For 0xFF8000 the shifts give r 255, g 128 and b 0, and the
                // byte cast drops any bits above bit 23.
                int i444 = (int)RG_1.GetValue(valueName);//按键颜色值
                r = (byte)(i444 >> 16);
                g = (byte)(i444 >> 8 & 0xff);
                b = (byte)(i444 & 0xff);
                // These two names get extra key codes before the general path below also writes
                // them. So a5a9 with type 1 writes 0xa6, 0xa8, 0xa9 and 0xa5, and 6f writes 78, 79
                // and 0x6f.
                if (valueName.Equals("a5a9") && Perkey_type == 1)
                {
                    Perkey_SetStaticKeyRGB(0xa6, r, g, b);
                    Perkey_SetStaticKeyRGB(0xa8, r, g, b);
                }
                if (valueName.Equals("6f"))
                {
                    Perkey_SetStaticKeyRGB(78, r, g, b);
                    Perkey_SetStaticKeyRGB(79, r, g, b);
                }
                // A name holds one or two key bytes: for 6f, vk is 0x006F and only 0x6f is
                // written. For a5a9 the short is negative, but the shift and byte casts still give
                // vkhigh 0xa5 and vklow 0xa9. A name that is not valid hex throws FormatException.
                short vk = Convert.ToInt16(valueName, 16);//按键码
                byte vkhigh = (byte)(vk >> 8);
                byte vklow = (byte)(vk & 0xff);
                Perkey_SetStaticKeyRGB(vklow, r, g, b);
                // A zero high byte means a single-key entry, so no second write is made.
                if (vkhigh > 0)
                {
                    Perkey_SetStaticKeyRGB(vkhigh, r, g, b);
                }
            }
            // Applies brightness and speed last, or the zero-data command when KBStatus is not 1.
            Perkey_SetLedBrightnessAndSpeed();
        }

        /// <summary>
        /// Stores StaticStatus 0 and the mode first, so SetKB_Mode replays this effect after Init
        /// or Resume. A mode outside 0 to 6 sends no effect command but still reaches the
        /// brightness step.
        /// </summary>
        public void Load_PerKey_Effet(int mode)
        {
            Perkey_StaticStatus = 0;
            Perkey_EffectMode = mode;
            myKB_Hook.Enable = false;
            switch (mode)
            {
                case 0:
                    //波纹
                    Perkey_SetWave();
                    break;
                case 1:
                    //呼吸
                    if (Perkey_BreathStatus == 0)
                    {
                        Perkey_SetBreathRandomColor(); //随机颜色
                    }
                    else
                    {
                        Perkey_SetBreathWithColor(Breath_R, Breath_G, Breath_B);//指定颜色
                    }
                    break;
                case 2:
                    //闪烁
                    if (Perkey_BlinkStatus == 0)
                    {
                        Perkey_SetBlinkRandomColor();//随机颜色
                    }
                    else
                    {
                        Perkey_SetBlinkWithColor(Blink_R, Blink_G, Blink_B);//指定颜色
                    }
                    break;
                case 3:
                    //随机
                    Perkey_SetRandom();
                    break;
                case 4:
                    //扫描
                    Perkey_SetScan();
                    break;
                case 5:
                    //波心
                    Perkey_SetRippon();
                    // Only this mode sends key presses to MyKB_Hook_KeyPress; every other branch
                    // leaves the hook disabled from the line above.
                    if (myKB_Hook.Enable == false)
                    {
                        myKB_Hook.Enable = true;
                    }
                    break;
                case 6:
                    Perkey_SetSnake();
                    break;
            }

            Perkey_SetLedBrightnessAndSpeed();

        }

        /// <summary>
        /// Handles only events whose Status is 0 and sends the key code as a command chosen by
        /// RippleStatus. Statuses 0 and 2 send 0xff then the key on commands 0x07 and 0x08; 1 and 3
        /// send the key and the stored ripple color. Any other status sends nothing.
        /// </summary>
        private void MyKB_Hook_KeyPress(object sender, EventArgs e)//这个模式下，键盘按钮响应，发到keypress事件里，处理后直接控制硬件
        {
            KeyboardEventArgs keyboardEventArgs = e as KeyboardEventArgs;
            if (keyboardEventArgs.Status == 0)
            {
                uint vk = (uint)(int)keyboardEventArgs.KeyValue;
                // A code whose bits above the low byte are exactly 0xE0 gets bit 0x80 set: 0xE04B
                // becomes 0xE0CB, and the byte casts below send 0xCB.
                if (vk >> 8 == 0xE0)
                {
                    vk = vk | 0x80;
                }
                // A code of zero after that step is skipped, so no command goes out for it.
                if (vk == 0)
                {
                    return;
                }
                Console.WriteLine(vk.ToString());
                if (Perkey_RippleStatus == 0)
                {
                    SetLEDStatus(0x07, 0xff, (byte)vk, 0, 0);
                }
                else if (Perkey_RippleStatus == 1)
                {
                    SetLEDStatus(0x07, (byte)vk, (byte)Ripple_R, (byte)Ripple_G, (byte)Ripple_B);
                }
                else if (Perkey_RippleStatus == 2)
                {
                    SetLEDStatus(0x08, 0xff, (byte)vk, 0, 0);
                }
                else if (Perkey_RippleStatus == 3)
                {
                    SetLEDStatus(0x08, (byte)vk, (byte)Ripple_R, (byte)Ripple_G, (byte)Ripple_B);
                }
            }
        }
        public void Perkey_SetClearAll()//清除所有颜色
        {
            // Command 0x00 also starts the wave, random, scan and snake effects below, which
            // differ only in the first data byte; 12 is the value used for clearing.
            SetLEDStatus(0x00, 12, 0, 0, 0);//清除所有颜色
        }
        /// <summary>
        /// Also writes BreathStatus 0, so later replays keep the random breath.
        /// </summary>
        private void Perkey_SetBreathRandomColor()//随机色呼吸灯
        {
            SetLEDStatus(0x0a, 0x00, 0, 0, 0);
            Perkey_BreathStatus = 0;
        }
        private void Perkey_SetBreathWithColor(byte red, byte green, byte blue)//指定色呼吸灯
        {
            // An all-zero color is sent as 255, 0, 0; any other color is sent as given.
            if (red == 0 && green == 0 && blue == 0)
                red = 255;
            SetLEDStatus(0x0a, 0xaa, red, green, blue);
        }

        private void Perkey_SetStatic()//无参数
        {
        }
        private void Perkey_SetWave()//无参数
        {
            SetLEDStatus(0x00, 0x04, 0, 0, 0);
        }
        private void Perkey_SetBlinkRandomColor()//随机色闪烁
        {
            SetLEDStatus(0x0b, 0x00, 0, 0, 0);
        }
        private void Perkey_SetBlinkWithColor(byte red, byte green, byte blue)//指定色闪烁
        {
            // Same all-zero rule as the breath color: 0, 0, 0 becomes 255, 0, 0.
            if (red == 0 && green == 0 && blue == 0)
                red = 255;
            SetLEDStatus(0x0b, 0xaa, red, green, blue);
        }
        /// <summary>
        /// Command 0x01 sets one key; Load_PerKey_Static calls this once for each key code.
        /// </summary>
        private void Perkey_SetStaticKeyRGB(byte key, byte red, byte green, byte blue)//指定按键颜色
        {
            SetLEDStatus(0x01, key, red, green, blue);
        }
        /// <summary>
        /// Starts the mode-5 effect with zero data; MyKB_Hook_KeyPress sends the command for each
        /// key press later.
        /// </summary>
        private void Perkey_SetRippon()
        {
            SetLEDStatus(0x07, 0x00, 0, 0, 0);
        }

        /// <summary>
        /// Public form of the 0x07 key-press command. RippleStatus 1 sends the key with the stored
        /// ripple color; every other status, including 2 and 3, sends 0xff then the key on 0x07.
        /// </summary>
        public void Perkey_SetRipponColor(int key)
        {
            if (Perkey_RippleStatus == 1)
            {
                SetLEDStatus(0x07, (byte)key, (byte)Ripple_R, (byte)Ripple_G, (byte)Ripple_B);
            }
            else
            {
                SetLEDStatus(0x07, 0xff, (byte)key, 0, 0);
            }
        }
        private void Perkey_SetScan()//无参数
        {
            SetLEDStatus(0x00, 0x0a, 0, 0, 0);
        }

        private void Perkey_SetSnake()//无参数
        {
            SetLEDStatus(0x00, 0x0b, 0, 0, 0);
        }
        private void Perkey_SetRandom()
        {
            SetLEDStatus(0x00, 0x09, 0, 0, 0);
        }


        /// <summary>
        /// Only KBStatus 1 sends the stored brightness and speed; any other status sends the same
        /// zero-data 0x09 command that SetKB_Mode sends for status 0.
        /// </summary>
        public void Perkey_SetLedBrightnessAndSpeed()//亮度速度
        {
            if (KBStatus == 1)
            {
                SetLEDStatus(0x09, KBbrightness, KBSpeed, 0, 0);
            }
            else
            {
                SetLEDStatus(0x09, 0x00, 0, 0, 0);
            }
        }
        /// <summary>
        /// Steps brightness along 10, 6, 4, 2 and stops at 2. A stored value outside those four,
        /// such as the 8 written by OnFirstRun, is left as it is and sent again. The new value is
        /// stored before it is sent.
        /// </summary>
        public void Perkey_SetKBbrightnessDown()
        {
            if (KBbrightness == 10)
            {
                KBbrightness = 6;
            }
            else if (KBbrightness == 6)
            {
                KBbrightness = 4;
            }
            else if (KBbrightness == 4)
            {
                KBbrightness = 2;
            }
            else if (KBbrightness == 2)
            {
                KBbrightness = 2;
            }
            SetLEDStatus(0x09, KBbrightness, KBSpeed, 0, 0);
        }
        /// <summary>
        /// Mirror of the step down: 2, 4, 6, 10, stopping at 10, with any other value sent
        /// unchanged.
        /// </summary>
        public void Perkey_SetKBbrightnessUp()
        {
            if (KBbrightness == 2)
            {
                KBbrightness = 4;
            }
            else if (KBbrightness == 4)
            {
                KBbrightness = 6;
            }
            else if (KBbrightness == 6)
            {
                KBbrightness = 10;
            }
            else if (KBbrightness == 10)
            {
                KBbrightness = 10;
            }
            SetLEDStatus(0x09, KBbrightness, KBSpeed, 0, 0);
        }

        /// <summary>
        /// Passes the stored KBSleepTimer as the data of WMI call 0x79 with command 0x18; a missing
        /// value gives 0.
        /// </summary>
        public void SetKBLEDSleepTimer()
        {
            int cmd = 0x18;
            Global.wmi.SetWMI(0x79, cmd, (uint)KBSleepTimer());
        }

        /// <summary>
        /// Toggles KBStatus and returns the new value: turning on replays the static or effect
        /// setting, and turning off sends the zero-data 0x09 command. A stored status other than 0
        /// or 1 is left unchanged and returned as it is.
        /// </summary>
        public int SetKbStatus()
        {
            switch (KBStatus)
            {
                case 0:
                    KBStatus = 1;
                    if (Perkey_StaticStatus == 1)
                    {
                        Load_PerKey_Static();
                    }
                    else
                    {
                        Load_PerKey_Effet(Perkey_EffectMode);
                    }
                    break;
                case 1:
                    KBStatus = 0;
                    SetLEDStatus(0x09, 0x00, 0, 0, 0);
                    break;
            }
            return KBStatus;
        }
        
        public int KBType()
        {
            return Convert.ToInt16(Registry.GetValue(Global.KB_reg_path, "KBType", "0"));
        }
        /// <summary>
        /// Like the other properties, each get reads the registry again. A missing value or key
        /// gives 0, and a stored value above 255 makes Convert.ToByte throw OverflowException.
        /// </summary>
        public byte KBStatus
        {
            get { return Convert.ToByte(Registry.GetValue(Global.KB_reg_path, "KBStatus", "0")); }
            set { Registry.SetValue(Global.KB_reg_path, "KBStatus", value, RegistryValueKind.DWord); }
        }
        public byte KBbrightness
        {
            get { return Convert.ToByte(Registry.GetValue(Global.KB_reg_path, "KBbrightness", "0")); }
            set { Registry.SetValue(Global.KB_reg_path, "KBbrightness", value, RegistryValueKind.DWord); }
        }
        public byte KBSpeed
        {
            get { return Convert.ToByte(Registry.GetValue(Global.KB_reg_path, "KBSpeed", "0")); }
            set { Registry.SetValue(Global.KB_reg_path, "KBSpeed", value, RegistryValueKind.DWord); }
        }
        public int KBSleepTimer()
        {
            return Convert.ToInt16(Registry.GetValue(Global.KB_reg_path, "KBSleepTimer", "0"));
        }
        public int KB_RGB_Mode
        {
            get { return Convert.ToInt16(Registry.GetValue(Global.KB_reg_path, "KB_RGB_Mode", "0")); }
            set { Registry.SetValue(Global.KB_reg_path, "KB_RGB_Mode", value, RegistryValueKind.DWord); }
        }
        /// <summary>
        /// Writes R, G and B under a subkey named by part; Get_KB_R, Get_KB_G and Get_KB_B read
        /// them back one at a time.
        /// </summary>
        public void Set_KB_RGB(string part, int R, int G, int B)
        {
            Registry.SetValue(Global.KB_reg_path + @"\" + part, "R", R, RegistryValueKind.DWord);
            Registry.SetValue(Global.KB_reg_path + @"\" + part, "G", G, RegistryValueKind.DWord);
            Registry.SetValue(Global.KB_reg_path + @"\" + part, "B", B, RegistryValueKind.DWord);
        }
        public int Get_KB_R(string part)
        {
            return Convert.ToInt32(Registry.GetValue(Global.KB_reg_path + @"\" + part, "R", "0").ToString());
        }
        public int Get_KB_G(string part)
        {
            return Convert.ToInt32(Registry.GetValue(Global.KB_reg_path + @"\" + part, "G", "0").ToString());
        }
        public int Get_KB_B(string part)
        {
            return Convert.ToInt32(Registry.GetValue(Global.KB_reg_path + @"\" + part, "B", "0").ToString());
        }

        /// <summary>
        /// Packs the color as 0xRRGGBB, the layout Load_PerKey_Static unpacks: 255, 128, 0 is
        /// stored as 16744448. id becomes the value name, so it must be the hex key code that the
        /// loader parses.
        /// </summary>
        public void Set_Perkey_Static_RGB(string id, byte R,byte G, byte B)
        {
            int RGB = ((R<<16) + (G<<8) + B);
            Registry.SetValue(Global.KB_Perkey_reg_path + @"\Static", id, RGB, RegistryValueKind.DWord);
        }
        public int Get_Perkey_Static_RGB(string id)
        {
            return Convert.ToInt32(Registry.GetValue(Global.KB_Perkey_reg_path + @"\Static", id, "0").ToString());
        }

        /// <summary>
        /// Written by Load_PerKey_Effet, and read by SetKB_Mode and SetKbStatus to pick the effect.
        /// </summary>
        public int Perkey_EffectMode
        {
            get { return Convert.ToInt32(Registry.GetValue(Global.KB_Perkey_reg_path + @"\", "EffectMode", "0")); }
            set { Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "EffectMode", value, RegistryValueKind.DWord); }
        }
        public int Perkey_BlinkStatus
        {
            get { return Convert.ToInt32(Registry.GetValue(Global.KB_Perkey_reg_path + @"\", "BlinkStatus", "0")); }
            set { Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "BlinkStatus", value, RegistryValueKind.DWord); }
        }
        public int Perkey_BreathStatus
        {
            get { return Convert.ToInt32(Registry.GetValue(Global.KB_Perkey_reg_path + @"\", "BreathStatus", "0")); }
            set { Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "BreathStatus", value, RegistryValueKind.DWord); }
        }
        /// <summary>
        /// Selects the command MyKB_Hook_KeyPress sends on each key press; only values 0 to 3 send
        /// anything.
        /// </summary>
        public int Perkey_RippleStatus
        {
            get { return Convert.ToInt32(Registry.GetValue(Global.KB_Perkey_reg_path + @"\", "RippleStatus", "0")); }
            set { Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "RippleStatus", value, RegistryValueKind.DWord); }
        }
        /// <summary>
        /// A value of 1 makes Init, Resume, SetKB_Mode and SetKbStatus use the stored static
        /// colors; any other value uses Perkey_EffectMode. Load_PerKey_Effet sets it to 0, and
        /// nothing in this class sets it to 1.
        /// </summary>
        public int Perkey_StaticStatus
        {
            get { return Convert.ToInt32(Registry.GetValue(Global.KB_Perkey_reg_path + @"\", "StaticStatus", "0")); }
            set { Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "StaticStatus", value, RegistryValueKind.DWord); }
        }
        public byte Breath_R
        {
            get { return Convert.ToByte(Registry.GetValue(Global.KB_Perkey_reg_path + @"\", "Breath_R", "0")); }
            set { Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Breath_R", value, RegistryValueKind.DWord); }
        }
        public byte Breath_G
        {
            get { return Convert.ToByte(Registry.GetValue(Global.KB_Perkey_reg_path + @"\", "Breath_G", "0")); }
            set { Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Breath_G", value, RegistryValueKind.DWord); }
        }
        public byte Breath_B
        {
            get { return Convert.ToByte(Registry.GetValue(Global.KB_Perkey_reg_path + @"\", "Breath_B", "0")); }
            set { Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Breath_B", value, RegistryValueKind.DWord); }
        }
        public byte Blink_R
        {
            get { return Convert.ToByte(Registry.GetValue(Global.KB_Perkey_reg_path + @"\", "Blink_R", "0")); }
            set { Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Blink_R", value, RegistryValueKind.DWord); }
        }
        public byte Blink_G
        {
            get { return Convert.ToByte(Registry.GetValue(Global.KB_Perkey_reg_path + @"\", "Blink_G", "0")); }
            set { Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Blink_G", value, RegistryValueKind.DWord); }
        }
        public byte Blink_B
        {
            get { return Convert.ToByte(Registry.GetValue(Global.KB_Perkey_reg_path + @"\", "Blink_B", "0")); }
            set { Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Blink_B", value, RegistryValueKind.DWord); }
        }
        public byte Ripple_R
        {
            get { return Convert.ToByte(Registry.GetValue(Global.KB_Perkey_reg_path + @"\", "Ripple_R", "0")); }
            set { Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Ripple_R", value, RegistryValueKind.DWord); }
        }
        public byte Ripple_G
        {
            get { return Convert.ToByte(Registry.GetValue(Global.KB_Perkey_reg_path + @"\", "Ripple_G", "0")); }
            set { Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Ripple_G", value, RegistryValueKind.DWord); }
        }
        public byte Ripple_B
        {
            get { return Convert.ToByte(Registry.GetValue(Global.KB_Perkey_reg_path + @"\", "Ripple_B", "0")); }
            set { Registry.SetValue(Global.KB_Perkey_reg_path + @"\", "Ripple_B", value, RegistryValueKind.DWord); }
        }
    }
}
