/*
 * Declares the state and native bindings of a WPF UserControl page: flags and counters for clocks,
 * overclocking and dialogs, two performance-counter samples, P/Invoke entry points into
 * NVGPU_DLL.dll for reading GPU values and applying clock offsets, and kernel32 routines for
 * reading and writing INI-style profile files. Nothing here runs logic itself. Each native
 * function is resolved only when first called, so a missing DLL or export shows up as
 * DllNotFoundException or EntryPointNotFoundException at that call, not when the page loads.
 */
namespace CC
{
    using CC.SystemMonitor;
    using CC.UControl;
    using System;
    using System.Diagnostics;
    using System.IO;
    using System.Runtime.InteropServices;
    using System.Text;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Media.Animation;
    using System.Windows.Media.Effects;
    using System.Windows.Shapes;

    public partial class Page_system_monitor : UserControl
    {
        private CPU_XTU XTUInfo;
        /// <summary>
        /// Integer fields start at 0 by language default, so a zero here cannot be told apart from
        /// a count or clock that has not been set yet.
        /// </summary>
        private int SystemMonitor_Readcount;
        /// <summary>
        /// Boolean fields start false, so every Init, Support and OC flag reads as not initialised
        /// or not supported until code assigns it.
        /// </summary>
        private bool SL_Init;
        private bool SL_Fan_Init;
        private bool ResetMemOc;
        private bool SupportVR;
        private bool SupportVoltage;
        private bool SupportPL;
        /// <summary>
        /// CounterSample is a value type, so both fields start as default samples rather than null,
        /// and a null check cannot show whether a real reading has been stored.
        /// </summary>
        private CounterSample oldValue;
        private CounterSample newValue;
        private bool Change_CPUSkinColor;
        private int Current_GPU_clock;
        private int OLD_GPU_clock;
        private int Current_GPU_clock_offset;
        private bool CPU_MEM_GPU_OCStatus;
        private int Current_CPU_clock;
        private int OLD_CPU_clock;
        private int Current_CPU_clock_offset;
        private bool _cpuoc;
        private bool _memoc;
        private int Dialogbox_number;
        private bool _gpuoc;

        /// <summary>
        /// These imports use the default Winapi calling convention and ANSI string marshalling. A
        /// bool return is marshalled as a 4-byte Win32 BOOL, so the native side must return an
        /// int-sized value.
        /// </summary>
        [DllImport("NVGPU_DLL.dll")]
        public static extern bool CheckGPU_Thermal();
        [DllImport("NVGPU_DLL.dll")]
        public static extern void CloseGPU_API();
        [DllImport("NVGPU_DLL.dll")]
        public static extern bool Get_GPU_ALLInfo();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_Base_Clock();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_Boost_Clock();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_defaultMaxTemp();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_Graphics_Clock();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_LF();
        [DllImport("NVGPU_DLL.dll")]
        public static extern void Get_GPU_Max_Clock();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_Memory_base();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_Memory_boost();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_Memory_Clock();
        /// <summary>
        /// Both name functions return a raw native pointer rather than a managed string, so callers
        /// must convert it themselves. The declaration says nothing about who frees that memory.
        /// </summary>
        [DllImport("NVGPU_DLL.dll")]
        public static extern IntPtr Get_GPU_name();
        [DllImport("NVGPU_DLL.dll")]
        public static extern IntPtr Get_GPU_name2();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_Overclock_Max();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_Overclock_range();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_Overclock_rangeMax();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_Overclock_rangeMin();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_Processor_Clock();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_Pstate();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_Pstate_Freq(int LevelIndex, int modeIndex);
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_setF();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_Temp();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_TotalNumber();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_Util();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_GPU_Volt();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_Memory_OC_max();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_Memory_range();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_Memory_range_max();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_Memory_range_min();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_NVDeviceID(int number);
        /// <summary>
        /// The path is passed as an ANSI string, so characters outside the current code page may
        /// not survive the conversion, and the result is another raw pointer.
        /// </summary>
        [DllImport("NVGPU_DLL.dll")]
        public static extern IntPtr Get_VFPointFile(string file_path);
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_Volt_range();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int InitGPU_API();
        [DllImport("NVGPU_DLL.dll")]
        public static extern bool run_ReadOCinfo();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Set_CoreOC(int index, int offset);
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Set_GPU_Number(int number);
        /// <summary>
        /// E_Over is marshalled as a 4-byte BOOL, and the three offsets go through as plain 32-bit
        /// ints with no managed range checking, so callers must enforce any bounds.
        /// </summary>
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Set_GPU_OVERCLOCK(bool E_Over, int OC_GPU, int OC_M, int OC_V);
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Set_ManualMode(int number);
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Set_LinearMode(int number);
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Set_MEMOC(int index, int offset);
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Set_VFOffset(int number, int vfPointIdx, int freqOffsetkHz);
        [DllImport("NVGPU_DLL.dll")]
        public static extern bool Check_GPU_VRAM_Clock();
        /// <summary>
        /// CharSet.Unicode binds this to GetPrivateProfileStringW. The value is copied into retStr,
        /// which needs room for bufferSize characters. The return is the number of characters
        /// copied, excluding the terminating null, and def is used when the key is absent.
        /// </summary>
        [DllImport("kernel32.dll", CharSet=CharSet.Unicode)]
        public static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retStr, int bufferSize, string filePath);
        /// <summary>
        /// With no CharSet given, strings marshal as ANSI and the call binds to
        /// WritePrivateProfileStringA. Passing null for val removes the key, and passing null for
        /// key removes the whole section.
        /// </summary>
        [DllImport("kernel32")]
        private static extern long WritePrivateProfileString(string section, string key, string val, string filePath);
    }
}
