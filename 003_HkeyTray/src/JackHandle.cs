/*
 * Scans the system's device list through SetupAPI to find a high-definition audio device and
 * classify it by the vendor tag in its hardware ID. GetAudioDeviceType walks every device, keeps
 * those whose setup class equals AudioGuid, reads each one's hardware ID through
 * GetStringPropertyForDevice and queries its device node status. Native failures become exceptions
 * through CheckError. Running past the last device is also turned into an exception, so the scan
 * always ends in one catch unless a vendor match returns first.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace HkeyTray
{
    public class JackHandle
    {
        #region setupapi methods

        /// <summary>
        /// SetupDiGetClassDevsW flags. Only DIGCF_ALLCLASSES is passed, so the empty class GUID is
        /// ignored and all classes are listed, including devices that are not present.
        /// </summary>
        private const uint DIGCF_DEFAULT            = 0x00000001;   // only valid with DIGCF_DEVICEINTERFACE
        private const uint DIGCF_PRESENT            = 0x00000002;
        private const uint DIGCF_ALLCLASSES         = 0x00000004;
        private const uint DIGCF_PROFILE            = 0x00000008;
        private const uint DIGCF_DEVICEINTERFACE    = 0x00000010;

        private const uint ERROR_INVALID_DATA       = 13;
        private const uint ERROR_NO_MORE_ITEMS      = 259;
        private const uint ERROR_ELEMENT_NOT_FOUND  = 1168;


        /// <summary>
        /// Matches the native SP_DEVINFO_DATA layout. cbSize must hold the managed size of this
        /// struct, because SetupAPI checks it.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct SP_DEVINFO_DATA
        {
            public uint cbSize;
            public Guid classGuid;
            public uint devInst;
            public IntPtr reserved;
        }

        [DllImport(@"setupapi.dll", EntryPoint = "SetupDiEnumDeviceInfo", SetLastError = true)]
        private static extern bool SetupDiEnumDeviceInfo(
            IntPtr deviceInfoSet,
            uint memberIndex,
            out SP_DEVINFO_DATA deviceInfoData);


        [DllImport(@"setupapi.dll", EntryPoint = "SetupDiDestroyDeviceInfoList", SetLastError = true)]
        private static extern bool SetupDiDestroyDeviceInfoList(
            IntPtr handle);

        [DllImport(@"setupapi.dll", EntryPoint = "SetupDiGetClassDevsW", SetLastError = true)]
        private static extern IntPtr SetupDiGetClassDevsW(
            [In]    ref Guid ClassGuid,
            [MarshalAs(UnmanagedType.LPWStr)]
                    string Enumerator,
                    IntPtr parent,
                    uint Flags);
        #endregion

        internal enum Scopes
        {
            Global = 0x00000001,
            ConfigSpecific = 0x00000002,
            ConfigGeneral = 0x00000004
        }
        internal enum StateChangeAction
        {
            Enable = 0x00000001, /* enable device */
            Disable = 0x00000002, /* disable device */
            PropChange = 0x00000003, /* general propchange */
            Start = 0x00000004, /* start device */
            Stop = 0x00000005, /* stop device */
        }

        // Audio GUID
        Guid AudioGuid = new Guid(0x4d36e96c, 0xe325, 0x11ce, 0xbf, 0xc1, 0x08, 0x00, 0x2b, 0xe1, 0x03, 0x18);

        #region setup class APIs
        [DllImport(@"setupapi.dll", EntryPoint = "SetupDiChangeState", SetLastError = true)]
        private static extern bool SetupDiChangeState(IntPtr deviceInfoSet, [In] ref SP_DEVINFO_DATA deviceInfoData);

        #region Device Installation Functions (SetupAPI)

        [DllImport(@"setupapi.dll", EntryPoint = "SetupDiGetDeviceRegistryPropertyW", SetLastError = true)]
        private static extern bool SetupDiGetDeviceRegistryPropertyW(
            IntPtr DeviceInfoSet,
            [In] ref SP_DEVINFO_DATA DeviceInfoData,
            uint Property,
            out uint PropertyRegDataType,
            IntPtr PropertyBuffer,
            uint PropertyBufferSize,
            [In, Out] ref uint RequiredSize
            );
        #endregion
        #endregion
        #region config manager APIs
        private const uint DIF_PROPERTYCHANGE = 0x00000012;
        private const int CR_SUCCESS = 0;

        #region Device status flags
        /// <summary>
        /// GetAudioDeviceType returns these as its result: 1 for a VEN_10EC ID, 2 for a VEN_1106 ID
        /// or when a node status can't be read, and 0 in every other case.
        /// </summary>
        private const int DeviceFailed = 0;
        private const int DeviceDisabled = 1;
        private const int DeviceStopping = 2;
        private const int DeviceRunning = 3;
        private const int DeviceProblem = 4;
        #endregion

        #region config manager error codes
        private const int DN_HAS_PROBLEM = 0x00000400;  /* value is SetupAPI only */
        private const int CM_PROB_DISABLED = 22;
        #endregion

        #region CM_Get_DevNode_Status flags
        private const int DN_PRIVATE_PROBLEM = 0x00008000;
        private const int DN_STARTED = 0x00000008;
        #endregion
        #endregion

        /// <summary>
        /// Fills pulStatus with DN_ bits and pulProblemNumber with a CM_PROB_ code. The caller only
        /// compares the return value with CR_SUCCESS.
        /// </summary>
        [DllImport(@"setupapi.dll", EntryPoint = "CM_Get_DevNode_Status", SetLastError = true)]
        private static extern int CM_Get_DevNode_Status(ref int pulStatus, ref int pulProblemNumber, uint dnDevInst, int ulFlags);

        /// <summary>
        /// Looks for an HD audio device: 1 for Realtek, 2 for VIA or when its status can't be read, 0 otherwise.
        /// </summary>
        /// <returns>audiodevice</returns>
        public int GetAudioDeviceType()
        {
            Guid Guid = Guid.Empty;
            IntPtr devInfo = IntPtr.Zero;
            bool HDAudio = false;
            int Status = DeviceFailed;
            try
            {
                devInfo = SetupDiGetClassDevsW(ref Guid, null, IntPtr.Zero, DIGCF_ALLCLASSES);
                // Any nonzero last error throws here, so an unusable device list lands in the
                // catch and the method returns 0.
                CheckError("SetupDiGetClassDevs", -1);

                SP_DEVINFO_DATA devdata = new SP_DEVINFO_DATA();
                devdata.cbSize = (uint)Marshal.SizeOf(devdata);
                uint member = 0;
                while (true)
                {
                    // The bool result is ignored. Success and end of list are told apart only by
                    // the last Win32 error.
                    SetupDiEnumDeviceInfo(devInfo, member, out devdata);
                    // Reaching the end throws with an explicit nonzero code, which is the loop's
                    // only non-return exit. Control passes through the empty catch, and HDAudio
                    // then decides the result.
                    if (Marshal.GetLastWin32Error() == ERROR_NO_MORE_ITEMS)
                        CheckError("No device found matching filter.", 0x000cffff);
                    CheckError("SetupDiEnumDeviceInfo", -1);
                    if (devdata.classGuid == AudioGuid)
                    {
                        // A hardware ID property is a multi-string, so the decoded text holds all
                        // IDs separated by NULs, and Contains searches every one of them.
                        string ComponetId = GetStringPropertyForDevice(devInfo, devdata, 1 /*SPDRP_HARDWAREID*/);
                        if (ComponetId != null && ComponetId.Contains("HDAUDIO"))
                        {
                            int CmStatus = 0;
                            int statutcode = 0;
                            HDAudio = true;
                            // A failed status query skips the vendor checks for this device, sets
                            // Status to 2 and lets the scan continue. A VEN_10EC device found
                            // later still returns 1.
                            if (CM_Get_DevNode_Status(ref CmStatus, ref statutcode, devdata.devInst, 0x00) != CR_SUCCESS)
                            {
                                Status = DeviceStopping;
                            }
                            else if (ComponetId.Contains("VEN_10EC"))//Realtek
                            {
                                return DeviceDisabled;
                            }
                            else if (ComponetId.Contains("VEN_1106"))//VIA
                            {
                                return DeviceStopping;
                            }
                        }
                    }
                    member++;
                }
            }
            catch { }
            // Example: a single HD audio device with neither vendor tag and a readable status
            // gives 0; if its status can't be read, the result is 2.
            if (HDAudio)
            {
                if (devInfo != IntPtr.Zero)
                {
                    SetupDiDestroyDeviceInfoList(devInfo);
                }
                return Status;
            }
            return DeviceFailed;
        }

        /// <summary>
        /// A lasterror of -1 means read the thread's last Win32 error; any other value is used as
        /// given. A nonzero code throws, so passing an invented code forces an exception.
        /// </summary>
        private static void CheckError(string message, int lasterror = -1)
        {
            int err = (lasterror == -1) ? Marshal.GetLastWin32Error() : lasterror;
            if (err != 0)
            {
                throw new ApplicationException(String.Format("Error disabling hardware device (Code {0}): {1}", err, message));
            }
        }

        /// <summary>
        /// Reads one device registry property into a fixed 512-byte unmanaged buffer and decodes
        /// the bytes as UTF-16. It returns null for ERROR_INVALID_DATA, which SetupAPI reports for
        /// a property the device lacks. Any other failure, including a value longer than 512 bytes,
        /// throws.
        /// </summary>
        private static string GetStringPropertyForDevice(IntPtr info, SP_DEVINFO_DATA devdata, uint propId)
        {
            uint proptype;
            uint needed = 0;
            IntPtr buffer = IntPtr.Zero;
            try
            {
                const int size = 512;
                buffer = Marshal.AllocHGlobal(size);
                needed = 0;
                bool ok = SetupDiGetDeviceRegistryPropertyW(info, ref devdata, (uint)propId, out proptype, buffer, size, ref needed);
                int lasterr = ok ? 0 : Marshal.GetLastWin32Error();
                if (lasterr == ERROR_INVALID_DATA)
                {
                    return null;
                }
                CheckError("SetupDiGetDeviceProperty", lasterr);
                Byte[] bytes = new byte[needed];
                Marshal.Copy(buffer, bytes, 0, (int)needed);
                return Encoding.Unicode.GetString(bytes);
            }
            finally
            {
                // Freeing in finally covers the null return and thrown errors as well.
                if (buffer != IntPtr.Zero)
                    Marshal.FreeHGlobal(buffer);
            }
        }
    }
}
