namespace HkeyTray
{
    /// <summary>
    /// One fan's curve (temperatures T1–T4, duties D1–D4 in percent, slopes R12–R34) and its live
    /// speed and duty, as EC reads them from the firmware packages.
    /// </summary>
    public struct FanArgs
    {
        public int T1, T2, T3, T4;
        public int D1, D2, D3, D4;
        public int rpm;
        public int duty;
        public int R12, R23, R34;
    }

    /// <summary>
    /// The battery's live readings from package 12.
    /// </summary>
    public struct BatteryInfo
    {
        public int Voltage;
        public int TotalCurrent;
        public int Current;
    }
}
