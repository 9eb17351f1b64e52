namespace HkeyTray
{
    /// <summary>
    /// The CPU's tuning, applied by CXTU.exe beside the tray (as Features' own "default" and
    /// "checkoc" calls do), as Global.XTUInfo.
    /// </summary>
    public class XTU
    {
        /// <summary>
        /// Applies the CPU settings of the current situational mode (CurrentMode2).
        /// </summary>
        public void SetCPU_SituationalMode()
        {
            Global.features.RunEXE("CXTU.exe", Global.myDevice.CurrentMode2.ToString());
        }
    }
}
