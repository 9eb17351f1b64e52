/*
 * Reads and switches the active Windows power plan through powrprof, passing a zero root key to
 * both calls. The getter receives a GUID in a buffer that the system allocates, copies the GUID
 * out, then frees that buffer.
 */
using System;
using System.Runtime.InteropServices;

namespace HkeyTray
{
    /// <summary>
    /// The active power plan, through powrprof.
    /// </summary>
    public static class CallingVariations
    {
        [DllImport("powrprof.dll")]
        private static extern uint PowerGetActiveScheme(IntPtr UserRootPowerKey, out IntPtr ActivePolicyGuid);

        [DllImport("powrprof.dll")]
        private static extern uint PowerSetActiveScheme(IntPtr UserRootPowerKey, ref Guid SchemeGuid);

        [DllImport("kernel32.dll")]
        private static extern IntPtr LocalFree(IntPtr hMem);

        public static Guid GetActivePowerPlanGUID()
        {
            IntPtr active;
            PowerGetActiveScheme(IntPtr.Zero, out active);
            Guid plan = (Guid)Marshal.PtrToStructure(active, typeof(Guid));
            // The GUID was already copied out of the buffer, so releasing the buffer here leaves
            // the returned plan unaffected.
            LocalFree(active);
            return plan;
        }

        public static void SetActivePowerPlanGUID(Guid plan)
        {
            PowerSetActiveScheme(IntPtr.Zero, ref plan);
        }
    }
}
