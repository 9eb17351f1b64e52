using System;
using System.Management;

namespace CC.SystemMonitor
{
    /// <summary>
    /// The display brightness in percent, through root\WMI's WmiMonitorBrightness, as the tray's
    /// BrightnessFile reads and writes it.
    /// </summary>
    public class Brightness
    {
        const string Scope = "root\\WMI";

        public int Read_Brightness()
        {
            foreach (ManagementObject monitor in new ManagementObjectSearcher(Scope, "SELECT * FROM WmiMonitorBrightness").Get())
                return Convert.ToInt32(monitor["CurrentBrightness"]);
            return 0;
        }

        public void Write_Brightness(int value)
        {
            foreach (ManagementObject monitor in new ManagementObjectSearcher(Scope, "SELECT * FROM WmiMonitorBrightnessMethods").Get())
                monitor.InvokeMethod("WmiSetBrightness", new object[] { (uint)1, (byte)value });
        }
    }
}
