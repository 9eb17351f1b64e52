using System;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Win32;
using HkeyTray.BrightnessFile;

namespace HkeyTray
{
    public static class Program
    {
        public static NotifyIcon trayIcon;

        [STAThread]
        public static void Main()
        {
            Start();
            Application.Run();
        }

        /// <summary>
        /// Creates Global's objects (the devices read the firmware data), runs the first-run and
        /// start-up steps, shows the tray icon and starts the window that takes the control
        /// centre's commands.
        /// </summary>
        public static void Start()
        {
            Global.HkeyStatus = Registry.CurrentUser.OpenSubKey("Software\\ControlCenter2.0") == null ? 0 : 1;
            Global.features = new Features();
            Global.features.IsHotkeyFirstRun = Global.HkeyStatus == 0;
            Global.wmi = new WMI();
            Global.brightness = new Brightness();
            Global.BAT_PowerStatus = new BAT_PowerStatus();
            Global.XTUInfo = new XTU();
            Global.myDevice = new MyDevice();
            if (Global.features.IsHotkeyFirstRun)
            {
                Global.myDevice.myEC.OnFirstRun();
                Global.myDevice.myGPU.OnFirstRun();
                Global.myDevice.myLedKB.OnFirstRun();
                Global.myDevice.myLEDPerKey.OnFirstRun();
                // The entertainment preset that Mode loads starts as the default one.
                Mode entertainment = new Mode(Mode.ModeType.def_entertainment);
                entertainment.Name = Mode.ModeType.entertainment;
                entertainment.Write2Reg();
            }
            // The GPU's name, ranges and IDs first: Load_Custom_INI stores them and the ranges; the
            // overclock check then runs the mode's GPU step and flags a stored overclock.
            Global.myDevice.myGPU.GetGPU_Info();
            Global.myDevice.myGPU.Load_Custom_INI();
            Global.features.CheckCPU_GPU_OC();
            Global.myDevice.myEC.UpdateCurrentFan();
            Global.myDevice.myLedKB.Init();
            Global.myDevice.myLEDPerKey.Init();
            Global.features.StartBatterCheck();
            trayIcon = new NotifyIcon { Icon = SystemIcons.Application, Text = "HkeyTray", Visible = true };
            if (new BatteryControl().Check_Battery_replacement())
                trayIcon.ShowBalloonTip(10000, "HkeyTray", "The battery has reached the end of its service life. Please have it replaced.", ToolTipIcon.Warning);
            Global.features.Hook_Timer.Start();
        }
    }
}
