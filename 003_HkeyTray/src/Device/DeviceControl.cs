using System.Management;

namespace HkeyTray.Device
{
    public class DeviceControl
    {
        /// <summary>
        /// True when a touchpad sits on the I2C bus as an "I2C HID Device".
        /// </summary>
        public bool FoundI2CHID()
        {
            ManagementObjectSearcher searcher = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_PnPEntity WHERE Name = 'I2C HID Device'");
            return searcher.Get().Count > 0;
        }
    }
}
