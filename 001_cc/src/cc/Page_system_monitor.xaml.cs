/*
 * Declares native imports and per-instance state for the system monitor user control. The imports
 * are static extern functions from NVGPU_DLL.dll that return integers, Booleans or raw pointers,
 * plus two kernel32 functions that read and write values in INI-style profile files. The runtime
 * resolves each import only on its first call, so creating the control does not load the native
 * libraries.
 */
using System;
using System.Text;

using System.Globalization;   // for CultureInfo class

// GPU 정보
using System.Management; // Add this namespace for ManagementObjectSearcher
using Microsoft.Win32;

using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Interop;
using System.Windows.Controls;
using System.Windows.Forms;
using System.Windows.Media.Animation;

using System.Diagnostics;  // 휘발성 메모리(RAM) 정보

using CC.SystemMonitor;

namespace CC
{
    /// <summary>
    /// Page_system_monitor.xaml에 대한 상호 작용 논리
    /// </summary>
    public partial class Page_system_monitor : System.Windows.Controls.UserControl
    {
        #region CPU GPU Info

        #region GPU INFO

        /// <summary>
        /// NVGPU_DLL.dll is looked up lazily on the first call. If it cannot be found, that call
        /// throws DllNotFoundException, and a missing export throws EntryPointNotFoundException, so
        /// the failure comes on first use rather than when the page loads.
        /// </summary>
        [DllImport("NVGPU_DLL.dll")] public static extern int InitGPU_API();
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_Pstate();
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_LF();
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_setF();
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_Volt();
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_Temp();
        /// <summary>
        /// With default marshaling, a bool return is read as a 4-byte Win32 BOOL, so any nonzero
        /// native result becomes true and zero becomes false.
        /// </summary>
        [DllImport("NVGPU_DLL.dll")] public static extern bool CheckGPU_Thermal();
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_defaultMaxTemp();
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_Graphics_Clock();
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_Memory_Clock();
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_Processor_Clock();
        /// <summary>
        /// The bool argument is likewise passed as a 4-byte BOOL, so true is sent as 1 and false as
        /// 0.
        /// </summary>
        [DllImport("NVGPU_DLL.dll")] public static extern int Set_GPU_OVERCLOCK(bool E_Over, int OC_GPU, int OC_M, int OC_V);
        [DllImport("NVGPU_DLL.dll")] public static extern void Get_GPU_Max_Clock();
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_Boost_Clock();
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_Base_Clock();
        [DllImport("NVGPU_DLL.dll")] public static extern bool Get_GPU_ALLInfo();
        
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_Pstate_Freq(int LevelIndex, int modeIndex);
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_Overclock_range();                                    // GPU 범위 (Max 포함)
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_Overclock_Max();
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_Overclock_rangeMax();                                 // GPU 범위(+)
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_Overclock_rangeMin();                                 //                (-)
        
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_Memory_range();                                           // 메모리 범위
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_Memory_range_max();                                       // 최대 범위
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_Memory_range_min();                                       // 최소 범위
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_Memory_OC_max();

        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_Memory_boost();
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_Memory_base();

        [DllImport("NVGPU_DLL.dll")] public static extern int Get_Volt_range();
        /// <summary>
        /// The returned IntPtr is handed back untouched, and the marshaler neither copies nor frees
        /// the memory behind it. A caller must convert it while it is still valid, for example with
        /// Marshal.PtrToStringAnsi.
        /// </summary>
        [DllImport("NVGPU_DLL.dll")] public static extern IntPtr Get_GPU_name();
        [DllImport("NVGPU_DLL.dll")] public static extern IntPtr Get_GPU_name2();
        
        [DllImport("NVGPU_DLL.dll")] public static extern void CloseGPU_API();

        [DllImport("NVGPU_DLL.dll")] public static extern bool run_ReadOCinfo();
        
        [DllImport("NVGPU_DLL.dll")] public static extern int Set_GPU_Number(int number);
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_TotalNumber();
        /// <summary>
        /// No CharSet is given, so file_path is marshaled as a null-terminated ANSI string in a
        /// temporary buffer that lasts only for the duration of the call.
        /// </summary>
        [DllImport("NVGPU_DLL.dll")] public static extern IntPtr Get_VFPointFile(string file_path);
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_NVDeviceID(int number);

        [DllImport("NVGPU_DLL.dll")] public static extern int Set_VFOffset(int number, int vfPointIdx, int freqOffsetkHz);
        [DllImport("NVGPU_DLL.dll")] public static extern int Set_ManualMode(int number);
        
        [DllImport("NVGPU_DLL.dll")] public static extern int Set_LinearMode(int number);
        [DllImport("NVGPU_DLL.dll")] public static extern int Get_GPU_Util();
        [DllImport("NVGPU_DLL.dll")] public static extern int Set_CoreOC(int index, int offset);
        [DllImport("NVGPU_DLL.dll")] public static extern int Set_MEMOC(int index, int offset);
        [DllImport("NVGPU_DLL.dll")] public static extern bool Check_GPU_VRAM_Clock();
        #endregion

        /// <summary>
        /// One instance is created for each control when the page is constructed.
        /// </summary>
        CPU_XTU XTUInfo = new CPU_XTU();

        /// <summary>
        /// Rate-style performance counters yield a value only from two raw samples taken at
        /// different times, so a previous and a current sample are kept as a pair.
        /// </summary>
        private CounterSample oldValue;
        private CounterSample newValue;
        #endregion

        /// <summary>
        /// CharSet.Unicode binds GetPrivateProfileStringW, and bufferSize counts characters. The
        /// return value is the number of characters copied into retStr, not counting the
        /// terminating null. When the key is missing, def is copied instead.
        /// </summary>
        [DllImport("kernel32", CharSet = CharSet.Unicode)]
        public static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retStr, int bufferSize, string filePath);

        /// <summary>
        /// With no CharSet, this binds the ANSI export and marshals all four strings as ANSI.
        /// </summary>
        [DllImport("kernel32")]
        private static extern long WritePrivateProfileString(string section, string key, string val, string filePath);

    }
}
