using System;
using Microsoft.Win32;

namespace CC
{
    /// <summary>
    /// The control centre's shared objects; MainWindow creates most of them when it loads.
    /// </summary>
    public static class Global
    {
        public static RWReg RW_REG;
        public static RWIni RW_ini;
        public static language MultiLang;
        public static Garnelia_MSG garnelia_msg;
        public static Support_BIT support_bit;
        public static kb_color kb_color = new kb_color();
        /// <summary>The keyboard LED array, 33 bytes, as the tray sends and takes it.</summary>
        public static byte[] kled_kb_array = new byte[33];

        /// <summary>The keyboard's layout language, as the tray stores it under UI.</summary>
        public static int Flexikey_LED_Language
        {
            get { return Convert.ToInt32(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\UI", "KB_language", 0)); }
        }
    }

    /// <summary>
    /// The keyboard's zone colours and states, as the LED page shows them.
    /// </summary>
    public class kb_color
    {
        public System.Windows.Media.Color all, left, mid, right, TP, LOGO, LightBar;
        public int _iKbLeft, _iKbMid, _iKbRight, _iKbTp, _iKbLogo, _iKbAutoLightBar;
        public int _iKbStatus, _iKbBrightness, _iKbMode, _iKbSleepLEDTimer;
    }
}
