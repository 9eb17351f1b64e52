using System.IO;

namespace HkeyTray.Properties
{
    internal static class Resources
    {
        /// <summary>
        /// A short silent WAV that Beeper plays.
        /// </summary>
        internal static Stream nosound
        {
            get { return typeof(Resources).Assembly.GetManifestResourceStream("HkeyTray.Properties.nosound.wav"); }
        }
    }
}
