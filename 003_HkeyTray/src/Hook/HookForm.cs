using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using static HkeyTray.Mode;

namespace HkeyTray.Hook
{
    /// <summary>
    /// The hidden window that receives the control centre's commands: WM_COPYDATA with the command
    /// number in dwData and its bytes in lpData (wParam 3: the keyboard LED array). Each command is
    /// handed to the Features, EC, LedKB, LEDPerKey or Mode member that does its job.
    /// </summary>
    public class HookForm : Form
    {
        const int WM_COPYDATA = 0x4A;

        /// <summary>
        /// The native COPYDATASTRUCT: on x86 the same 4-byte fields as the control centre's.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        struct COPYDATASTRUCT
        {
            public IntPtr dwData;
            public int cbData;
            public IntPtr lpData;
        }

        /// <summary>
        /// Set when the form is only being replaced: closing it then tells the firmware nothing.
        /// </summary>
        public bool SkipSetWmi;

        /// <summary>
        /// While the control centre's system monitor page is open, the live readings (fans,
        /// battery) are refreshed at the page's pace, once a second.
        /// </summary>
        readonly Timer liveInfo = new Timer { Interval = 1000 };

        public HookForm()
        {
            Text = "HkeyTray";
            ShowInTaskbar = false;
            WindowState = FormWindowState.Minimized;
            liveInfo.Tick += delegate
            {
                if (Global.features.CcPageStatus == Global.CcPage.SystemMonitor)
                    Global.myDevice.myEC.UpdateLiveInfo();
                else
                    liveInfo.Stop();
            };
        }

        /// <summary>
        /// Show creates the window, so that it takes commands, but never makes it visible.
        /// </summary>
        protected override void SetVisibleCore(bool value)
        {
            if (!IsHandleCreated)
                CreateHandle();
            base.SetVisibleCore(false);
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            // The tray is going away: the firmware's wake state becomes "shutdown in Hkey".
            liveInfo.Dispose();
            if (!SkipSetWmi)
                Global.features.UpdateWolStatus(true);
            base.OnFormClosed(e);
        }

        protected override void WndProc(ref Message m)
        {
            if (m.Msg == WM_COPYDATA)
            {
                COPYDATASTRUCT cds = (COPYDATASTRUCT)Marshal.PtrToStructure(m.LParam, typeof(COPYDATASTRUCT));
                byte[] data = new byte[Math.Max(cds.cbData, 3)];
                if (cds.cbData > 0)
                    Marshal.Copy(cds.lpData, data, 0, cds.cbData);
                if (m.WParam.ToInt32() == 3)
                    LoadLedArray(data);
                else
                    Execute(cds.dwData.ToInt32(), data);
                return;
            }
            base.WndProc(ref m);
        }

        /// <summary>
        /// The control centre's keyboard LED array: stored and applied.
        /// </summary>
        private void LoadLedArray(byte[] data)
        {
            LedKB kb = Global.myDevice.myLedKB;
            kb.ArrayToData(data);
            kb.WrirteReg();
            kb.SetKB_Mode();
            kb.SetLEDKBOnOff();
        }

        private void Execute(int command, byte[] data)
        {
            Features features = Global.features;
            LEDPerKey perkey = Global.myDevice.myLEDPerKey;
            switch (command)
            {
                case 257: features.SetCCD(data[0]); break;
                case 258: features.SetTouchPad(data[0]); break;
                case 259: features.SetGPUSwitch(data[0]); break;
                case 260: features.SetLCD_BackLight(data[0]); break;
                case 261: features.SetFanMode(data[0], data[1]); break;
                case 262: features.SetLWinKey(data[0]); break;
                case 263: SetMode(data[0]); break;
                case 264: features.SetAirplaneMode(data[0]); break;
                case 268: features.CcPageStatus = Global.CcPage.SystemMonitor; liveInfo.Start(); break;
                case 269: features.CcPageStatus = Global.CcPage.None; break;
                case 270: features.SetHeadPhone(data[0]); break;
                case 271: features.IsCcOpen = true; break;
                case 272: features.IsCcOpen = false; break;
                case 273: features.SetMemoryVoltage(data[0] | data[1] << 8); break;
                case 285: features.SetBatteryRefresh(data[0] | data[1] << 8 | data[2] << 16); break;
                case 526: Global.myDevice.myLedKB.SetKbBrightness(data[0]); break;
                case 528: features.SetKBLEDSleepTimer(data[0] == 0 ? 0 : data[1] | data[2] << 8); break;
                case 529: perkey.Resume(); break;
                case 530:
                    perkey.KBbrightness = data[0];
                    perkey.KBSpeed = data[1];
                    perkey.Perkey_SetLedBrightnessAndSpeed();
                    break;
                case 531:
                    perkey.Perkey_StaticStatus = 1;
                    perkey.Load_PerKey_Static();
                    break;
                case 532:
                    perkey.Breath_R = data[0]; perkey.Breath_G = data[1]; perkey.Breath_B = data[2];
                    perkey.Perkey_BreathStatus = 1;
                    perkey.Load_PerKey_Effet(1);
                    break;
                case 533:
                    perkey.Perkey_BreathStatus = 0;
                    perkey.Load_PerKey_Effet(1);
                    break;
                case 534:
                    perkey.Blink_R = data[0]; perkey.Blink_G = data[1]; perkey.Blink_B = data[2];
                    perkey.Perkey_BlinkStatus = 1;
                    perkey.Load_PerKey_Effet(2);
                    break;
                case 535:
                    perkey.Perkey_BlinkStatus = 0;
                    perkey.Load_PerKey_Effet(2);
                    break;
                case 536: perkey.Load_PerKey_Effet(0); break;
                case 537: perkey.Load_PerKey_Effet(3); break;
                case 538: perkey.Load_PerKey_Effet(4); break;
                case 539: perkey.Load_PerKey_Effet(6); break;
                case 540: SetRipple(perkey, 1, data); break;
                case 541: SetRipple(perkey, 0, data); break;
                case 542: features.SendMessageToCC(3, 542, Global.myDevice.myLedKB.DataToArray()); break;
                case 544:
                    Global.myDevice.myLedKB.OnFirstRun();
                    Global.myDevice.myLedKB.Init();
                    break;
                case 545: SetRipple(perkey, 3, data); break;
                case 546: SetRipple(perkey, 2, data); break;
                case 547:
                    Global.myDevice.myEC.KB_SelectBootEffect = data[0];
                    features.SetKBSelectBootEffect();
                    features.SetMCUOverrideBootEffect();
                    break;
            }
        }

        /// <summary>
        /// Ripple (status 0, 1) and reactive (2, 3) effects; the odd statuses carry their colour.
        /// </summary>
        private static void SetRipple(LEDPerKey perkey, int status, byte[] data)
        {
            if (status % 2 == 1)
            {
                perkey.Ripple_R = data[0]; perkey.Ripple_G = data[1]; perkey.Ripple_B = data[2];
            }
            perkey.Perkey_RippleStatus = status;
            perkey.Load_PerKey_Effet(5);
        }

        /// <summary>
        /// Power modes 1 quiet, 2 power saving, 3 performance, 4 entertainment; 5 resets
        /// entertainment to its defaults. The mode's preset is applied and becomes the current mode.
        /// </summary>
        private static void SetMode(byte mode)
        {
            ModeType[] modes = { ModeType.none, ModeType.quiet, ModeType.pwrsaving, ModeType.performance, ModeType.entertainment, ModeType.def_entertainment };
            Mode preset = new Mode(modes[mode]);
            if (preset.Name == ModeType.def_entertainment)
            {
                preset.Name = ModeType.entertainment;
                preset.Write2Reg();
                Global.myDevice.myGPU.Load_def_entertainment();
            }
            preset.SetAll();
            Global.myDevice.CurrentMode = preset.Name;
            if (!Global.features.SupportNewMode)
                Global.myDevice.myGPU.SetGPU_SituationalMode_NoSupportFn3();
        }
    }
}
