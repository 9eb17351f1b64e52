using System;
using System.Runtime.InteropServices;

namespace CC
{
    /// <summary>
    /// The commands to the tray: WM_COPYDATA to its window, the command number in dwData and its
    /// bytes in lpData (wParam 3 for the keyboard LED array), as the tray's HookForm reads them.
    /// </summary>
    public class Garnelia_MSG
    {
        const int WM_COPYDATA = 0x4A;

        [DllImport("user32.dll", EntryPoint = "FindWindow")]
        private static extern int FindWindow(string lpClassName, string lpWindowName);

        [DllImport("User32.dll", EntryPoint = "SendMessage")]
        private static extern int SendMessageData(int hWnd, int Msg, int wParam, ref MainWindow.COPYDATASTRUCT lParam);

        private static void Send(int wParam, int command, params byte[] data)
        {
            int tray = FindWindow(null, "HkeyTray");
            if (tray == 0)
                return;
            GCHandle pinned = GCHandle.Alloc(data, GCHandleType.Pinned);
            try
            {
                MainWindow.COPYDATASTRUCT cds = new MainWindow.COPYDATASTRUCT();
                cds.dwData = command;
                cds.cbData = data.Length;
                cds.lpData = (UInt32)pinned.AddrOfPinnedObject().ToInt64();
                SendMessageData(tray, WM_COPYDATA, wParam, ref cds);
            }
            finally
            {
                pinned.Free();
            }
        }

        public void SendToHKTray(int command) { Send(0, command); }
        public void SendToHKTray(int command, byte b0) { Send(0, command, b0); }
        public void SendToHKTray(int command, byte b0, byte b1) { Send(0, command, b0, b1); }
        public void SendToHKTray(int command, byte b0, byte b1, byte b2) { Send(0, command, b0, b1, b2); }
        public void SendToHKTray(int command, int b0) { Send(0, command, (byte)b0); }
        public void SendToHKTray(int command, int b0, byte b1) { Send(0, command, (byte)b0, b1); }
        public void SendToHKTray(int command, int b0, int b1, int b2) { Send(0, command, (byte)b0, (byte)b1, (byte)b2); }

        /// <summary>Sends Global.kled_kb_array, the keyboard LED array.</summary>
        public void SendArrayToHkeyTray()
        {
            Send(3, 0, Global.kled_kb_array);
        }
    }

    /// <summary>
    /// Command numbers and their data bytes, as the tray's receiver (HookForm) takes them.
    /// </summary>
    public class Garnelia_msg
    {
        public enum SendMessage
        {
            GPU_Switch = 259,
            Headphone = 270,
            Open_FPS = 288,
            Close_FPS = 289,
            Close_FAdebuginfo = 576
        }

        public enum ctrl_data_Headphone
        {
            HP_Direct = 2,
            HP_Music = 3,
            HP_Game = 4,
            HP_Theater = 5
        }

        public enum ctrl_data_GPUSwitchMode
        {
            OPTIMUS = 0,
            DISCRETE = 1
        }
    }

    public class Page_OSD
    {
        /// <summary>The system monitor's command numbers to the tray.</summary>
        public static class HotKeys
        {
            public const int Setting_FanCurveAve_value = 261;
            public const int OpenSystemMonitorTab = 268;
            public const int CloseSystemMonitorTab = 269;
        }
    }

    /// <summary>
    /// What the machine supports, from the firmware's package 13 that the tray stores under wmi:
    /// byte 43 carries the support bits (bit 0, the boot effect, is the tray's), package 17 byte 15
    /// the MSHybrid GPU switch.
    /// </summary>
    public class Support_BIT
    {
        public bool OC_CPU { get; set; }
        public bool OC_GPU { get; set; }
        public bool OC_MEM { get; set; }
        public bool ESS { get; private set; }
        public bool _3DHP { get; private set; }
        public bool LOGO { get; private set; }
        public bool LightBar { get; private set; }
        public bool Switch_MSHybrid_DGPU { get; private set; }

        public void Init_WMI()
        {
            const string wmi = "HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\wmi";
            byte[] package13 = (byte[])Microsoft.Win32.Registry.GetValue(wmi, "WMI_13", null) ?? new byte[256];
            byte[] package17 = (byte[])Microsoft.Win32.Registry.GetValue(wmi, "WMI_17", null) ?? new byte[256];
            int bits = package13[43];
            OC_CPU = (bits & 0x02) != 0;
            OC_GPU = (bits & 0x04) != 0;
            OC_MEM = (bits & 0x08) != 0;
            ESS = (bits & 0x10) != 0;
            _3DHP = (bits & 0x20) != 0;
            LOGO = (bits & 0x40) != 0;
            LightBar = (bits & 0x80) != 0;
            Switch_MSHybrid_DGPU = (package17[15] & 0x01) != 0;
        }
    }
}
