using System;
using System.Diagnostics;

namespace CC
{
    /// <summary>
    /// The battery and power line, as the basic-setting and battery-refresh pages read them.
    /// </summary>
    public class other_Class
    {
        public enum PowerLineStatus
        {
            Offline = 0,
            Online = 1,
            Unknown = 255
        }

        [Flags]
        public enum BatteryChargeStatus
        {
            High = 1,
            Low = 2,
            Critical = 4,
            Charging = 8,
            NoSystemBattery = 128,
            Unknown = 255
        }

        public class battery
        {
            /// <summary>The power plan that battery refresh discharges under.</summary>
            const string BatteryUtilityPlan = "b8e25e5a-43c4-4d0d-9e2b-7c4a3f1b2d6e";

            public PowerLineStatus PowerLineStatus;
            public BatteryChargeStatus BatteryChargeStatus;
            public int BatteryLifePercent;

            public void UpdatePowerInfo()
            {
                System.Windows.Forms.PowerStatus power = System.Windows.Forms.SystemInformation.PowerStatus;
                PowerLineStatus = (PowerLineStatus)power.PowerLineStatus;
                BatteryChargeStatus = (BatteryChargeStatus)power.BatteryChargeStatus;
                BatteryLifePercent = (int)Math.Round(power.BatteryLifePercent * 100);
            }

            /// <summary>Makes the battery-refresh plan, a copy of the high-performance one, active.</summary>
            public void Import_BatteryUtility_PowerPlan()
            {
                PowerCfg("/duplicatescheme SCHEME_MIN " + BatteryUtilityPlan);
                PowerCfg("/setactive " + BatteryUtilityPlan);
            }

            /// <summary>Returns to the balanced plan and removes the battery-refresh plan.</summary>
            public void Delete_BatteryUtility_PowerPlan()
            {
                PowerCfg("/setactive SCHEME_BALANCED");
                PowerCfg("/delete " + BatteryUtilityPlan);
            }

            private static void PowerCfg(string arguments)
            {
                Process powercfg = Process.Start(new ProcessStartInfo("powercfg", arguments) { CreateNoWindow = true, UseShellExecute = false });
                powercfg.WaitForExit();
            }
        }
    }
}
