using System;
using System.Management;
using System.Windows.Forms;

namespace HkeyTray.BrightnessFile
{
    public enum PowerLineStatus
    {
        Offline = 0,
        Online = 1,
        Unknown = 255
    }

    /// <summary>
    /// The power line and battery level, as Global.BAT_PowerStatus; UpdatePowerInfo refreshes them.
    /// </summary>
    public class BAT_PowerStatus
    {
        public PowerLineStatus PowerLineStatus;
        public int BatteryLifePercent;

        public void UpdatePowerInfo()
        {
            PowerStatus power = SystemInformation.PowerStatus;
            PowerLineStatus = (PowerLineStatus)power.PowerLineStatus;
            BatteryLifePercent = (int)Math.Round(power.BatteryLifePercent * 100);
        }
    }

    /// <summary>
    /// The display brightness in percent, through root\WMI's WmiMonitorBrightness, as
    /// Global.brightness. The display keeps one level, for AC and DC alike.
    /// </summary>
    public class Brightness
    {
        const string Scope = "root\\WMI";

        public int Read_AC_Brightness()
        {
            foreach (ManagementObject monitor in new ManagementObjectSearcher(Scope, "SELECT * FROM WmiMonitorBrightness").Get())
                return Convert.ToInt32(monitor["CurrentBrightness"]);
            return 0;
        }

        public void Write_AC_DC_Brightness(int value)
        {
            foreach (ManagementObject monitor in new ManagementObjectSearcher(Scope, "SELECT * FROM WmiMonitorBrightnessMethods").Get())
                monitor.InvokeMethod("WmiSetBrightness", new object[] { (uint)1, (byte)value });
        }
    }
}
