using System;
using Microsoft.Win32;

namespace HkeyTray
{
    public class AirplaneMode
    {
        /// <summary>
        /// Set on models whose airplane mode is not the tray's to switch.
        /// </summary>
        public bool Disable_Airplane
        {
            get { return Convert.ToBoolean(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0", "Disable_Airplane", null)); }
        }
    }
}
