namespace HkeyTray
{
    /// <summary>
    /// Follows the battery for Features: the firmware's battery-low events dim or restore the
    /// screen, and while the check runs, BatteryLowControl_Check restores it once the power is back.
    /// </summary>
    public class PowerNotify
    {
        private System.Windows.Forms.Timer batteryCheck = new System.Windows.Forms.Timer();

        public PowerNotify()
        {
            batteryCheck.Interval = 60000;
            batteryCheck.Tick += (sender, e) => Global.features.BatteryLowControl_Check();
        }

        public void UpdateCheckStatus()
        {
            batteryCheck.Start();
        }

        public void StopBatteryCheck()
        {
            batteryCheck.Stop();
        }

        public void ECBatteryLowAction(bool BATLow)
        {
            if (BATLow)
                Global.features.BatteryLowControl_Setting();
            else
                Global.features.BatteryLowControl_Restore();
        }
    }
}
