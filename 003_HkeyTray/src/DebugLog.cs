using System.Diagnostics;

namespace HkeyTray
{
    public static class DebugLog
    {
        /// <summary>
        /// Writes a line to the debug output (OutputDebugString on Windows).
        /// </summary>
        public static void WriteDbgLog2Outlog(string message)
        {
            Trace.WriteLine("HkeyTray: " + message);
        }
    }
}
