/*
 * Starts the tray's helper programs, drives NVIDIA GPU clock tuning and holds the shared objects
 * that other classes reach through Global. GPU loads NVGPU_DLL.dll again inside each call and
 * looks up the exports it needs by name. It calls InitGPU_API first and calls the other exports
 * only when that returns 0. Clock offsets and their limits are values under
 * HKCU\Software\ControlCenter2.0\GPU, so each property read sees whatever was last stored there.
 * Load_Custom_INI and the mode methods use the GPU count, names and IDs that GetGPU_Info fills, so
 * GetGPU_Info has to run before them.
 */
using System;
using System.IO;
using System.Text;
using Microsoft.Win32;
using System.Management;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Threading;
using System.ServiceProcess;
using System.Collections.Generic;
using HkeyTray.BrightnessFile;
using static HkeyTray.Mode;

namespace HkeyTray
{ 
    /// <summary>
    /// Starts and stops the helper executables found in the application's startup folder, but only
    /// when the SystemMonitor page feature flag equals 1.
    /// </summary>
    public class Flexikey
    {
        /// <summary>
        /// Runs stkey.exe with a fixed argument, waits, and then starts ComboKeyTray.exe. If either
        /// file is absent the method returns at that point, so a missing stkey.exe also keeps
        /// ComboKeyTray.exe from starting. Any exception raised while starting either program is
        /// swallowed by the empty catch.
        /// </summary>
        public void Init()
        {
            if (Global.features.Support_Page_SystemMonitor == 1)
            { 
                try
                {
                    string stkeypath = System.Windows.Forms.Application.StartupPath + "\\stkey.exe";
                    if (File.Exists(stkeypath) == false)
                        return;
                    Process stKeyProc = new Process();
                    stKeyProc.StartInfo.FileName = stkeypath;
                    stKeyProc.StartInfo.Arguments = "2";
                    stKeyProc.StartInfo.CreateNoWindow = true;
                    stKeyProc.StartInfo.UseShellExecute = false;
                    stKeyProc.Start();
                    // Close only releases this Process object's resources; the started program
                    // keeps running.
                    stKeyProc.Close();
                    // Blocks the calling thread for 500 ms between the two launches.
                    Thread.Sleep(500);

                    string flexikeypath = System.Windows.Forms.Application.StartupPath + "\\ComboKeyTray.exe";
                    if (File.Exists(flexikeypath) == false)
                        return;
                    
                    Process flexikeyproc = new Process();
                    flexikeyproc.StartInfo.FileName = flexikeypath;
                    flexikeyproc.StartInfo.CreateNoWindow = true;
                    flexikeyproc.StartInfo.UseShellExecute = false;
                    flexikeyproc.Start();
                    flexikeyproc.Close();
                }
                catch{ }
            }
        }

        /// <summary>
        /// Kills each running process named ComboKeyTray (the name is given without .exe). With
        /// none running, the loop does nothing. There is no try block, so an exception from finding
        /// or killing a process reaches the caller.
        /// </summary>
        public void CloseFlexiKey()
        {
            if (Global.features.Support_Page_SystemMonitor == 1) { 
                Process[] myproc = Process.GetProcessesByName("ComboKeyTray");
                foreach (Process item in myproc)
                {
                    // Looks the process up again by Id before calling Kill. If it has exited in
                    // between, GetProcessById throws ArgumentException.
                    Process.GetProcessById(item.Id).Kill();
                }
            }
        }
    }

    /// <summary>
    /// Reads NVIDIA GPU data through NVGPU_DLL.dll and applies core and memory clock offsets and
    /// frequency locks. It handles GPU index 0 and, when the DLL reports two or more GPUs, also
    /// index 1.
    /// </summary>
    public class GPU
    {
        /// <summary>
        /// Set from Get_GPU_name for the first GPU. Read_custom_list removes the spaces and matches
        /// OEM.ini keys against the result.
        /// </summary>
        public string GPUName = "";
        /// <summary>
        /// Set only when GetGPU_Info finds two or more GPUs. Read_custom_list uses it for setting
        /// names that contain the character 2.
        /// </summary>
        public string GPUName2 = "";
        /// <summary>
        /// Core offset limits reported by the DLL for GPU 0. Load_Custom_INI writes them as
        /// GPUOCMax and GPUOCMin when OEM.ini gives no override.
        /// </summary>
        public int GPUOCMax;
        public int GPUOCMin;
        /// <summary>
        /// Memory offset limits reported by the DLL for GPU 0, written as MEMOCMax and MEMOCMin
        /// when OEM.ini gives no override.
        /// </summary>
        public int MEMOCMax;
        public int MEMOCMin;
        public int GPUOCRange;
        public int MemoryOCRange;
        /// <summary>
        /// Starts at 1400 and is replaced by Get_GPU_Base_Clock once InitGPU_API succeeds.
        /// SetGPU_SituationalMode passes this value to the frequency lock in power-saving mode.
        /// </summary>
        public int NVBaseClock = 1400;
        /// <summary>
        /// Device ID of GPU 0, which Load_Custom_INI stores as the registry value ID.
        /// </summary>
        public int NVdeviceID;
        /// <summary>
        /// Number of GPUs reported by the DLL, 0 until GetGPU_Info succeeds. Each second-GPU branch
        /// tests it for 2 or more; Load_Custom_INI writes the equivalent test as &gt; 1.
        /// </summary>
        public int GPU_TotalNumber;

        /// <summary>
        /// Second-GPU limits. GetGPU_Info fills only the second GPU's name and device ID, so these
        /// hold whatever was assigned to them (0 by default) when Load_Custom_INI writes them out.
        /// </summary>
        public int GPUOCMax2;
        public int GPUOCMin2;
        public int MEMOCMax2;
        public int MEMOCMin2;
        public int GPUOCRange2;
        public int MemoryOCRange2;
        public int NVdeviceID2;

        public int SupportGPUOC_WMI;
        public int SupportGPUcustom_WMI;
        public int NVIDAI_Lock_Frequency;
        public int NVIDAI_Lock_Frequency2;
        /// <summary>
        /// OnFirstRun sets this. While it is true, Load_Custom_INI copies the default offsets it
        /// has just written into the active offsets.
        /// </summary>
        public bool GPUFirstRun = false;// First Run entertainment mode

        
        /// <summary>
        /// Win32 dynamic loading. Each GPU method loads the DLL, resolves exports by name and frees
        /// it within the same call, instead of keeping it loaded.
        /// </summary>
        [DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Auto)]
        static extern IntPtr LoadLibrary(string name);
        [DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Ansi)]
        static extern IntPtr GetProcAddress(IntPtr hModule, string name);

        [DllImport("kernel32", SetLastError = true, CharSet = CharSet.Auto)]
        static extern bool FreeLibrary(IntPtr hModule);

        /// <summary>
        /// Delegate signatures for the DLL exports, used with
        /// Marshal.GetDelegateForFunctionPointer. Each must match its native export's parameters
        /// and return type.
        /// </summary>
        private delegate int InitGPU_API();
        private delegate int Get_GPU_TotalNumber();
        /// <summary>
        /// Returns a pointer to a UTF-16 string, which the code reads with Marshal.PtrToStringUni.
        /// </summary>
        private delegate IntPtr Get_GPU_name();
        private delegate int Get_GPU_Overclock_Max();
        private delegate int Get_GPU_Overclock_rangeMax();
        private delegate int Get_GPU_Overclock_rangeMin();
        private delegate int Set_GPU_Number(int number);
        private delegate int Set_CoreOC(int index, int offset);
        private delegate int Set_MEMOC(int index, int offset);
        private delegate int Get_Memory_range_max();
        private delegate int Get_Memory_range_min();
        private delegate int Get_NVDeviceID(int number);
        private delegate int Get_GPU_Base_Clock();
        private delegate void Lock_Frequency(int GPUindex, int freqkHz);

        /// <summary>
        /// Read_custom_list reads a single INI value through this, passing a default string and a
        /// buffer length in characters.
        /// </summary>
        [DllImport("kernel32", CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
        public static extern int GetPrivateProfileString(string section, string key, string def, System.Text.StringBuilder retStr, int bufferSize, string filePath);

        [DllImport("kernel32")]
        private static extern long WritePrivateProfileString(string section, string key, string val, string filePath);

        /// <summary>
        /// Fills the buffer with the section's key=value entries, each ending in a null character,
        /// with one extra null after the last. bufferSize counts characters, not bytes.
        /// </summary>
        [DllImport("kernel32.dll", CharSet = CharSet.Unicode)]
        private static extern int GetPrivateProfileSection(string lpAppName, byte[] lpszReturnBuffer, int bufferSize, string filePath); 
        /// <summary>
        /// Sets the active and default offsets of both GPU slots to 0 in the registry. Unless
        /// SupportNewMode is set, it also resets the entertainment values to the text "null". It
        /// then sets GPUFirstRun and writes the UI value Support_Page_SystemMonitor as 1.
        /// </summary>
        public void OnFirstRun()
        {
            string keyPath = "Software\\ControlCenter2.0\\GPU\\";
            // CreateSubKey opens the key, or creates it if it is absent, and returns it writable.
            RegistryKey rk = Registry.CurrentUser.CreateSubKey(keyPath);
            rk.SetValue("GPUOC_Freq", 0, RegistryValueKind.DWord);
            rk.SetValue("GPUOC2_Freq", 0, RegistryValueKind.DWord);
            rk.SetValue("GPUMOC_Freq", 0, RegistryValueKind.DWord);
            rk.SetValue("GPUMOC2_Freq", 0, RegistryValueKind.DWord);

            rk.SetValue("GPUOC_Freq_Default", 0, RegistryValueKind.DWord);
            rk.SetValue("GPUOC2_Freq_Default", 0, RegistryValueKind.DWord);
            rk.SetValue("GPUMOC_Freq_Default", 0, RegistryValueKind.DWord);
            rk.SetValue("GPUMOC2_Freq_Default", 0, RegistryValueKind.DWord);

            if (Global.features.SupportNewMode == false)
            {
                // The text "null" is the marker that SetGPU_SituationalMode_NoSupportFn3 tests to
                // mean no saved entertainment value.
                rk.SetValue("GPUOC_Freq_User", "null", RegistryValueKind.String);
                rk.SetValue("GPUOC2_Freq_User", "null", RegistryValueKind.String);
                rk.SetValue("GPUMOC_Freq_User", "null", RegistryValueKind.String);
                rk.SetValue("GPUMOC2_Freq_User", "null", RegistryValueKind.String);
            }
            
            GPUFirstRun = true;
            Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\UI\\", "Support_Page_SystemMonitor", 1);
        }

        /// <summary>
        /// Returns 9999 when the DLL or any export it needs cannot be found; otherwise it returns
        /// InitGPU_API's result. Only when that result is 0 does it read the count, name, ranges,
        /// device ID and base clock of GPU 0, plus the name and ID of GPU 1 when the count is 2 or
        /// more. On a 9999 return, fields already read keep their new values.
        /// </summary>
        public int GetGPU_Info()
        {
            IntPtr pDll = IntPtr.Zero;
            pDll = LoadLibrary("NVGPU_DLL.dll");
            if (pDll == IntPtr.Zero)
                return 9999;
           
            IntPtr pAddressOfFunctionToCall = GetProcAddress(pDll, "InitGPU_API");
            if (pAddressOfFunctionToCall == IntPtr.Zero)
                return 9999;
            
            InitGPU_API CallDLL_InitGPU_API = (InitGPU_API)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(InitGPU_API));
            // A non-zero result skips every read below; the library is freed and that result is
            // returned.
            int ret = CallDLL_InitGPU_API();
            if (ret == 0)
            {
                pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_GPU_TotalNumber");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                    return 9999;
                Get_GPU_TotalNumber CallDLL_Get_GPU_TotalNumber = (Get_GPU_TotalNumber)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(Get_GPU_TotalNumber));
                GPU_TotalNumber = CallDLL_Get_GPU_TotalNumber();

                pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_GPU_name");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                    return 9999;
                Get_GPU_name CallDLL_Get_GPU_name = (Get_GPU_name)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(Get_GPU_name));
                GPUName = Marshal.PtrToStringUni(CallDLL_Get_GPU_name());

                pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_GPU_Overclock_rangeMax");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                    return 9999;
                Get_GPU_Overclock_rangeMax CallDLL_Get_GPU_Overclock_rangeMax = (Get_GPU_Overclock_rangeMax)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(Get_GPU_Overclock_rangeMax));
                GPUOCMax = CallDLL_Get_GPU_Overclock_rangeMax();

                pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_GPU_Overclock_rangeMin");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                    return 9999;
                Get_GPU_Overclock_rangeMin CallDLL_Get_GPU_Overclock_rangeMin = (Get_GPU_Overclock_rangeMin)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(Get_GPU_Overclock_rangeMin));
                GPUOCMin = CallDLL_Get_GPU_Overclock_rangeMin();

                pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_Memory_range_max");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                    return 9999;
                Get_Memory_range_max CallDLL_Get_Memory_range_max = (Get_Memory_range_max)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(Get_Memory_range_max));
                MEMOCMax = CallDLL_Get_Memory_range_max();

                pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_Memory_range_min");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                    return 9999;
                Get_Memory_range_min CallDLL_Get_Memory_range_min = (Get_Memory_range_min)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(Get_Memory_range_min));
                MEMOCMin = CallDLL_Get_Memory_range_min();
                
                pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_NVDeviceID");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                    return 9999;
                Get_NVDeviceID CallDLL_Get_NVDeviceID = (Get_NVDeviceID)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(Get_NVDeviceID));
                NVdeviceID = CallDLL_Get_NVDeviceID(0);

                pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_GPU_Base_Clock");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                    return 9999;
                Get_GPU_Base_Clock CallDLL_Get_GPU_Base_Clock = (Get_GPU_Base_Clock)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(Get_GPU_Base_Clock));
                NVBaseClock = CallDLL_Get_GPU_Base_Clock();


                // Get_GPU_name takes no index, so Set_GPU_Number(1) is called before it to get the
                // second name. Get_NVDeviceID is passed index 1 directly instead.
                if (GPU_TotalNumber >= 2)
                {
                    pAddressOfFunctionToCall = GetProcAddress(pDll, "Set_GPU_Number");
                    if (pAddressOfFunctionToCall == IntPtr.Zero)
                        return 9999;
                    Set_GPU_Number CallDLL_Set_GPU_Number = (Set_GPU_Number)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(Set_GPU_Number));
                    CallDLL_Set_GPU_Number(1);
                    
                    pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_GPU_name");
                    if (pAddressOfFunctionToCall == IntPtr.Zero)
                        return 9999;
                    Get_GPU_name CallDLL_Get_GPU_name2 = (Get_GPU_name)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(Get_GPU_name));
                    GPUName2 = Marshal.PtrToStringUni(CallDLL_Get_GPU_name2());

                    pAddressOfFunctionToCall = GetProcAddress(pDll, "Get_NVDeviceID");
                    if (pAddressOfFunctionToCall == IntPtr.Zero)
                        return 9999;
                    Get_NVDeviceID CallDLL_Get_NVDeviceID2 = (Get_NVDeviceID)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(Get_NVDeviceID));
                    NVdeviceID2 = CallDLL_Get_NVDeviceID2(1);
                }
            }

            FreeLibrary(pDll);
            return ret;
        }
        // 加载常规消费模式下的超频设置
        public void Load_OC()
        {
            // Applies the offsets currently stored in the registry: GPUOC_Freq and GPUMOC_Freq to
            // index 0 and, with two or more GPUs, the "2" values to index 1. Each Set_Increment
            // call loads and frees the DLL on its own.
            Set_Increment(0, GPUOC_Freq, GPUMOC_Freq);
            if (GPU_TotalNumber >= 2)
            {
                Set_Increment(1, GPUOC2_Freq, GPUMOC2_Freq);
            }
        }

        /// <summary>
        /// Sets the core offset and then the memory offset for one GPU index, only when InitGPU_API
        /// returns 0. A missing DLL or export makes it return without applying anything further. If
        /// Set_CoreOC exists but Set_MEMOC does not, the core offset is applied on its own. The
        /// mode code passes 0, 0 to zero both offsets.
        /// </summary>
        public void Set_Increment(int index, int CORE_Freq, int MEM_Freq)
        {
            IntPtr pDll = IntPtr.Zero;
            pDll = LoadLibrary("NVGPU_DLL.dll");
            if (pDll == IntPtr.Zero)
                return;
            
            IntPtr pAddressOfFunctionToCall = GetProcAddress(pDll, "InitGPU_API");
            if (pAddressOfFunctionToCall == IntPtr.Zero)
                return;
            InitGPU_API CallInitGPU_API = (InitGPU_API)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(InitGPU_API));
            int ret = CallInitGPU_API();
            if (ret == 0)
            {
                pAddressOfFunctionToCall = GetProcAddress(pDll, "Set_CoreOC");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                    return;
                Set_CoreOC CallDLL_Set_CoreOC = (Set_CoreOC)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(Set_CoreOC));
                CallDLL_Set_CoreOC(index, CORE_Freq);

                pAddressOfFunctionToCall = GetProcAddress(pDll, "Set_MEMOC");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                    return;
                Set_MEMOC CallDLL_Set_MEMOC = (Set_MEMOC)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(Set_MEMOC));
                CallDLL_Set_MEMOC(index, MEM_Freq);
            }
            FreeLibrary(pDll);
        }
        /// <summary>
        /// Passes the same value for GPU 0 and, when two or more GPUs are known, for GPU 1. The
        /// mode code passes 0 in every mode except power saving, where it passes NVBaseClock.
        /// </summary>
        public void Set_NVIDIA_Lock_Frequency(int Freq)
        {
            IntPtr pDll = IntPtr.Zero;
            pDll = LoadLibrary("NVGPU_DLL.dll");
            if (pDll == IntPtr.Zero)
                return;
            IntPtr pAddressOfFunctionToCall = GetProcAddress(pDll, "InitGPU_API");
            if (pAddressOfFunctionToCall == IntPtr.Zero)
                return;
            InitGPU_API CallInitGPU_API = (InitGPU_API)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(InitGPU_API));
            int ret = CallInitGPU_API();
            if (ret == 0)
            {
                pAddressOfFunctionToCall = GetProcAddress(pDll, "Lock_Frequency");
                if (pAddressOfFunctionToCall == IntPtr.Zero)
                    return;
                Lock_Frequency CallDLL_Lock_Frequency = (Lock_Frequency)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, typeof(Lock_Frequency));
                CallDLL_Lock_Frequency(0, Freq);
                if (GPU_TotalNumber >= 2)
                {
                    CallDLL_Lock_Frequency(1, Freq);
                }
                   
            }
            FreeLibrary(pDll);
        }
        /// <summary>
        /// Writes the GPU identity to the registry, then the limits and default offsets. Without
        /// OEM.ini beside the executable, it writes the DLL's ranges and zero defaults for both
        /// slots and returns. With OEM.ini, each value comes from a section named GPU1 or GPU2 plus
        /// CoreMin, CoreMax, VRAMMin, VRAMMax, CoreDefault or VRAMDefault, provided one of that
        /// section's keys matches the GPU name. Otherwise the DLL range, or 0 for a default, is
        /// written.
        /// </summary>
        public void Load_Custom_INI()
        {
            // Folder of the running executable's main module; OEM.ini is looked for there.
            string GPUOCPath = System.IO.Path.GetDirectoryName(System.Diagnostics.Process.GetCurrentProcess().MainModule.FileName);
            string OEM_INI_Path = GPUOCPath + "\\OEM.ini"; // 对应GPU型号的自定义参数均保存在OEM.ini文件中
            string regPath = "HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU";
            Registry.SetValue(regPath, "ID", NVdeviceID, RegistryValueKind.DWord);
            Registry.SetValue(regPath, "Name", GPUName, RegistryValueKind.String);
            // The second GPU's name and ID are stored only when more than one GPU was found.
            if (GPU_TotalNumber > 1)
            {
                Registry.SetValue(regPath, "ID2", NVdeviceID2, RegistryValueKind.DWord);
                Registry.SetValue(regPath, "Name2", GPUName2, RegistryValueKind.String);
            }

            if (!File.Exists(OEM_INI_Path))
            {
                Registry.SetValue(regPath, "GPUOCMax", GPUOCMax, RegistryValueKind.DWord);
                Registry.SetValue(regPath, "GPUOCMin", GPUOCMin, RegistryValueKind.DWord);
                Registry.SetValue(regPath, "MEMOCMax", MEMOCMax, RegistryValueKind.DWord);
                Registry.SetValue(regPath, "MEMOCMin", MEMOCMin, RegistryValueKind.DWord);
                Registry.SetValue(regPath, "GPUOCMax2", GPUOCMax2, RegistryValueKind.DWord);
                Registry.SetValue(regPath, "GPUOCMin2", GPUOCMin2, RegistryValueKind.DWord);
                Registry.SetValue(regPath, "MEMOCMax2", MEMOCMax2, RegistryValueKind.DWord);
                Registry.SetValue(regPath, "MEMOCMin2", MEMOCMin2, RegistryValueKind.DWord);

                Registry.SetValue(regPath, "GPUOC_Freq_Default", 0, RegistryValueKind.DWord);
                Registry.SetValue(regPath, "GPUMOC_Freq_Default", 0, RegistryValueKind.DWord);
                Registry.SetValue(regPath, "GPUOC2_Freq_Default", 0, RegistryValueKind.DWord);
                Registry.SetValue(regPath, "GPUMOC2_Freq_Default", 0, RegistryValueKind.DWord);

                return;
            }


            if (Read_custom_list("GPU1CoreMin", OEM_INI_Path, "GPUOCMin") == false)
            {
                Registry.SetValue(regPath, "GPUOCMin", GPUOCMin, RegistryValueKind.DWord);
            }
            if (Read_custom_list("GPU1CoreMax", OEM_INI_Path, "GPUOCMax") == false)
            {
                Registry.SetValue(regPath, "GPUOCMax", GPUOCMax, RegistryValueKind.DWord);
            }
            if (Read_custom_list("GPU1VRAMMin", OEM_INI_Path, "MEMOCMin") == false)
            {
                Registry.SetValue(regPath, "MEMOCMin", MEMOCMin, RegistryValueKind.DWord);
            }
            if (Read_custom_list("GPU1VRAMMax", OEM_INI_Path, "MEMOCMax") == false)
            {
                Registry.SetValue(regPath, "MEMOCMax", MEMOCMax, RegistryValueKind.DWord);
            }
            if (Read_custom_list("GPU1CoreDefault", OEM_INI_Path, "GPUOC_Freq_Default") == false)
            {
                Registry.SetValue(regPath, "GPUOC_Freq_Default", 0, RegistryValueKind.DWord);
            }
            if (Read_custom_list("GPU1VRAMDefault", OEM_INI_Path, "GPUMOC_Freq_Default") == false)
            {
                Registry.SetValue(regPath, "GPUMOC_Freq_Default", 0, RegistryValueKind.DWord);
            }

            // This step has to come after the default writes above: on first run with the
            // custom-WMI feature, the active offsets are seeded from them, so they read back the
            // OEM default or 0.
            if (GPUFirstRun)
            {
                if (Global.features.SupportGPUcustom_WMI == 1)
                {
                    GPUOC_Freq = GPUOC_Freq_Default;
                    GPUMOC_Freq = GPUMOC_Freq_Default;
                }
            }

            // The GPU2 sections are read only with more than one GPU. The SetRegName values passed
            // here all contain 2, so Read_custom_list matches them against GPUName2.
            if (GPU_TotalNumber > 1)
            {
                if (Read_custom_list("GPU2CoreMin", OEM_INI_Path, "GPUOCMin2") == false)
                {
                    Registry.SetValue(regPath, "GPUOCMin2", GPUOCMin2, RegistryValueKind.DWord);
                }
                if (Read_custom_list("GPU2CoreMax", OEM_INI_Path, "GPUOCMax2") == false)
                {
                    Registry.SetValue(regPath, "GPUOCMax2", GPUOCMax2, RegistryValueKind.DWord);
                }
                if (Read_custom_list("GPU2VRAMMin", OEM_INI_Path, "MEMOCMin2") == false)
                {
                    Registry.SetValue(regPath, "MEMOCMin2", MEMOCMin2, RegistryValueKind.DWord);
                }
                if (Read_custom_list("GPU2VRAMMax", OEM_INI_Path, "MEMOCMax2") == false)
                {
                    Registry.SetValue(regPath, "MEMOCMax2", MEMOCMax2, RegistryValueKind.DWord);
                }
                if (Read_custom_list("GPU2CoreDefault", OEM_INI_Path, "GPUOC2_Freq_Default") == false)
                {
                    Registry.SetValue(regPath, "GPUOC2_Freq_Default", 0, RegistryValueKind.DWord);
                }
                if (Read_custom_list("GPU2VRAMDefault", OEM_INI_Path, "GPUMOC2_Freq_Default") == false)
                {
                    Registry.SetValue(regPath, "GPUMOC2_Freq_Default", 0, RegistryValueKind.DWord);
                }

                if (GPUFirstRun)
                {
                    if (Global.features.SupportGPUcustom_WMI == 1)
                    {
                        GPUOC2_Freq = GPUOC2_Freq_Default;
                        GPUMOC2_Freq = GPUMOC2_Freq_Default;
                    }
                }
            }
        }


        /// <summary>
        /// Searches one OEM.ini section for a key that appears in the GPU name. On the first match
        /// it writes that key's integer value to the registry under SetRegName and returns true. It
        /// returns false when the section is empty or absent, when no key matches, or when the
        /// first matching value is not an integer. For example, a name "ABC 1234 X" becomes
        /// "ABC1234X"; key "1234x" upper-cased is "1234X", which is contained, so its value (say
        /// 150) is written.
        /// </summary>
        public bool Read_custom_list(string section, string path, string SetRegName)
        {
           
            string regPath = "HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU";
            // 32767 UTF-16 characters of two bytes each. The character count passed to
            // GetPrivateProfileSection is therefore Length / 2.
            byte[] contents = new byte[32767 * 2];
            GetPrivateProfileSection(section, contents, contents.Length / 2, path);  

            // Decodes the buffer and drops the trailing nulls before splitting. For example,
            // "a=1\0b=2\0\0…" gives ["a=1", "b=2"]. An absent section leaves the buffer all zero,
            // which becomes [""] and is caught just below.
            string[] a = Encoding.Unicode.GetString(contents).Trim('\0').Split('\0');
            if (a.Length == 0)
                return false;

            if (a.Length == 1 && a[0] == "")
                return false;

            List<string> keys = new List<string>();
            foreach (string str in a)
            {
                // Keeps the text before the first '=' as the key name.
                keys.Add(str.Substring(0, str.IndexOf("=")));
            }
            StringBuilder str1 = new StringBuilder(255);
            string CoreFreq = "null";
            string value = "null";
            int size = 255;
            int valueInt = 0;
            if (keys != null)
            {
                string Hardware_keyName = "";
                // Any SetRegName containing the character 2, such as GPUOCMin2 or
                // GPUOC2_Freq_Default, selects the second GPU's name.
                if (SetRegName.Contains("2"))
                {
                    Hardware_keyName = GPUName2.Replace(" ", "");
                }
                else
                {
                    Hardware_keyName = GPUName.Replace(" ", "");
                }
   
                foreach (string item in keys)
                {
                    // Only the key is upper-cased. The name keeps its own case, so its letters
                    // must already be upper case for a match.
                    if (Hardware_keyName.Contains(item.ToUpper()))// find 
                    {
                        // Reads with default "null" into a 255-character buffer, so a key whose
                        // value cannot be read comes back as "null" and fails the test below.
                        GetPrivateProfileString(section, item, CoreFreq, str1, size, path); // 获取Core频率
                        value = str1.ToString();
                        // TryParse accepts any Int32, but the value is then converted with
                        // Convert.ToInt16, which throws OverflowException outside -32768 to 32767.
                        if (value == "null" || int.TryParse(value, out valueInt) == false) // 有值，且不是整数
                            return false;

                        Registry.SetValue(regPath, SetRegName, Convert.ToInt16(value), RegistryValueKind.DWord);
                        return true;
                    }
                }
                // No key in the section occurred in the GPU name.
                return false;
            }
            else
                return false;
        }

        // Performance
        public int GPUOC_Freq
        {
            // Each offset property reads or writes the registry on every access, with no caching,
            // and a missing value reads as 0. The getter goes through Convert.ToInt16, so a stored
            // value outside the Int16 range throws OverflowException.
            get { return Convert.ToInt16(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUOC_Freq", "0")); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUOC_Freq", value, RegistryValueKind.DWord); }
        }

        public int GPUOC2_Freq
        {
            get { return Convert.ToInt16(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUOC2_Freq", "0")); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUOC2_Freq", value, RegistryValueKind.DWord); }
        }
        public int GPUOC_Freq_Default
        {
            get { return Convert.ToInt16(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUOC_Freq_Default", "0")); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUOC_Freq_Default", value, RegistryValueKind.DWord); }
        }

        public int GPUOC2_Freq_Default
        {
            get { return Convert.ToInt16(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUOC2_Freq_Default", "0")); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUOC2_Freq_Default", value, RegistryValueKind.DWord); }
        }
        public int GPUMOC_Freq
        {
            get { return Convert.ToInt16(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUMOC_Freq", "0")); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUMOC_Freq", value, RegistryValueKind.DWord); }
        }

        public int GPUMOC2_Freq
        {
            get { return Convert.ToInt16(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUMOC2_Freq", "0")); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUMOC2_Freq", value, RegistryValueKind.DWord); }
        }
        public int GPUMOC_Freq_Default
        {
            get { return Convert.ToInt16(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUMOC_Freq_Default", "0")); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUMOC_Freq_Default", value, RegistryValueKind.DWord); }
        }

        public int GPUMOC2_Freq_Default
        {
            get { return Convert.ToInt16(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUMOC2_Freq_Default", "0")); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUMOC2_Freq_Default", value, RegistryValueKind.DWord); }
        }

        // Entertainment
        public string GPUOC_Freq_User
        {
            // Entertainment values are stored as strings and read back as "null" when the value is
            // absent.
            get { return Convert.ToString(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUOC_Freq_User", "null")); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUOC_Freq_User", value, RegistryValueKind.String); }
        }
        public string GPUMOC_Freq_User
        {
            get { return Convert.ToString(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUMOC_Freq_User", "null")); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUMOC_Freq_User", value, RegistryValueKind.String); }
        }

        public string GPUOC2_Freq_User
        {
            get { return Convert.ToString(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUOC2_Freq_User", "null")); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUOC2_Freq_User", value, RegistryValueKind.String); }
        }

        public string GPUMOC2_Freq_User
        {
            get { return Convert.ToString(Registry.GetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUMOC2_Freq_User", "null")); }
            set { Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\GPU", "GPUMOC2_Freq_User", value, RegistryValueKind.String); }
        }

        /// <summary>
        /// Chooses by CurrentMode2. Performance passes 0 to the lock and applies the saved offsets.
        /// Power saving locks to NVBaseClock and zeroes the offsets. Quiet passes 0 to the lock and
        /// zeroes the offsets. Any other mode passes 0 to the lock, then applies the OEM defaults
        /// when the custom-WMI flag is 1 and zeroes the offsets otherwise. For example, power
        /// saving with two GPUs gives Lock_Frequency(0, NVBaseClock), Lock_Frequency(1,
        /// NVBaseClock), then 0, 0 offsets on index 0 and index 1, loading the DLL three times.
        /// </summary>
        public void SetGPU_SituationalMode()
        {
            if (Global.myDevice.CurrentMode2 == ModeType.performance)
            {
                Set_NVIDIA_Lock_Frequency(0);
                Load_OC();
            }
            else
            {
                if (Global.myDevice.CurrentMode2 == ModeType.pwrsaving)
                {
                    Set_NVIDIA_Lock_Frequency(NVBaseClock);
                    Set_Increment(0, 0, 0);
                    if (GPU_TotalNumber >= 2)
                        Set_Increment(1, 0, 0);
                }
                else if (Global.myDevice.CurrentMode2 == ModeType.quiet)
                {
                    Set_NVIDIA_Lock_Frequency(0);
                    Set_Increment(0, 0, 0);
                    if (GPU_TotalNumber >= 2)
                        Set_Increment(1, 0, 0);
                }
                else
                {
                    Set_NVIDIA_Lock_Frequency(0);
                    if (Global.features.SupportGPUcustom_WMI == 0)
                    {
                        Set_Increment(0, 0, 0);    // clear  
                        if (GPU_TotalNumber >= 2)
                            Set_Increment(1, 0, 0);    // clear
                    }
                    else
                    {
                        Set_Increment(0, GPUOC_Freq_Default, GPUMOC_Freq_Default);
                        if (GPU_TotalNumber >= 2)
                        {
                            Set_Increment(1, GPUOC2_Freq_Default, GPUMOC2_Freq_Default);
                        }
                    }
                       
                }
            }
        }

        /// <summary>
        /// Acts only when the custom-WMI flag is 1. It rewrites the active offsets from the saved
        /// entertainment values when GPUOC_Freq_User holds one. Otherwise it uses 0 in power-saving
        /// and quiet modes, or the OEM defaults in other modes. It then applies the result with
        /// Load_OC. Unlike SetGPU_SituationalMode it switches on CurrentMode and does not call the
        /// frequency lock.
        /// </summary>
        public void SetGPU_SituationalMode_NoSupportFn3()
        {
            if (Global.features.SupportGPUcustom_WMI == 0)
                return;
            // Only GPUOC_Freq_User decides the branch; the other three saved values are read in
            // the same branch. Load_def_entertainment and OnFirstRun reset them together.
            if (GPUOC_Freq_User == "null")
            {
                // 平衡模式与强劲模式下，GPU处理均为默认模式
                if (Global.myDevice.CurrentMode == ModeType.pwrsaving || Global.myDevice.CurrentMode == ModeType.quiet)
                {
                    GPUOC_Freq = 0;
                    GPUMOC_Freq = 0;
                    if (GPU_TotalNumber >= 2)
                    {
                        GPUOC2_Freq = 0;
                        GPUMOC2_Freq = 0;
                    }
                }
                else 
                {
                    GPUOC_Freq = Convert.ToInt16(GPUOC_Freq_Default);
                    GPUMOC_Freq = Convert.ToInt16(GPUMOC_Freq_Default);
                    
                    if (GPU_TotalNumber >= 2)
                    {
                        GPUOC2_Freq = Convert.ToInt16(GPUOC2_Freq_Default);
                        GPUMOC2_Freq = Convert.ToInt16(GPUMOC2_Freq_Default);
                    }
                }
            }
            else
            {
                // Saved text such as "-50" becomes -50 through Convert.ToInt16 before being stored
                // as a DWORD.
                GPUOC_Freq = Convert.ToInt16(GPUOC_Freq_User);
                GPUMOC_Freq = Convert.ToInt16(GPUMOC_Freq_User);

                if (GPU_TotalNumber >= 2)
                {
                    GPUOC2_Freq = Convert.ToInt16(GPUOC2_Freq_User);
                    GPUMOC2_Freq = Convert.ToInt16(GPUMOC2_Freq_User);
                }
            }

            Load_OC();
        }

        /// <summary>
        /// Sets the saved entertainment values back to "null", so the next
        /// SetGPU_SituationalMode_NoSupportFn3 falls back to the mode-based values. The second
        /// GPU's values are reset only when two or more GPUs are known.
        /// </summary>
        public void Load_def_entertainment()
        {
            GPUOC_Freq_User = "null";
            GPUMOC_Freq_User = "null";
            if (GPU_TotalNumber >= 2)
            {
                GPUOC2_Freq_User = "null";
                GPUMOC2_Freq_User = "null";
            }
        }
    }

    /// <summary>
    /// The hub through which every class reaches the others: Program.Main creates its objects.
    /// </summary>
    public static class Global
    {
        /// <summary>
        /// Registry paths of the keyboard lighting settings and the per-key lighting settings below
        /// them.
        /// </summary>
        public const string KB_reg_path = "HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\LED";
        public const string KB_Perkey_reg_path = "HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\LED\\PKB";

        /// <summary>
        /// Static references that stay null until assigned. Flexikey and GPU read features and
        /// myDevice directly, which throws NullReferenceException if they are reached before
        /// assignment.
        /// </summary>
        public static Features features;
        public static WMI wmi;
        public static MyDevice myDevice;
        public static Brightness brightness;
        public static BAT_PowerStatus BAT_PowerStatus;
        public static XTU XTUInfo;
        /// <summary>0 on the first run (no ControlCenter2.0 key yet), 1 after.</summary>
        public static int HkeyStatus;

        /// <summary>The control centre's pages, numbered as its command line opens them.</summary>
        public enum CcPage
        {
            /// <summary>
            /// With default enum numbering, None is 0, SystemMonitor 1 and so on up to
            /// BatteryRefresh 6.
            /// </summary>
            None,
            SystemMonitor,
            BasicSetting,
            LEDDevice,
            FlexiKey,
            ExtraSetting,
            BatteryRefresh
        }
    }

    /// <summary>
    /// The machine's devices and its current performance modes.
    /// </summary>
    public class MyDevice
    {
        /// <summary>
        /// Each device object is created together with its MyDevice, so GPU state lives as long as
        /// the MyDevice that Global.myDevice refers to.
        /// </summary>
        public EC myEC = new EC();
        public GPU myGPU = new GPU();
        public LedKB myLedKB = new LedKB();
        public LEDPerKey myLEDPerKey = new LEDPerKey();
        public AirplaneMode myAirplaneMode = new AirplaneMode();
        /// <summary>
        /// CurrentMode drives SetGPU_SituationalMode_NoSupportFn3 and CurrentMode2 drives
        /// SetGPU_SituationalMode. Both start as entertainment, which falls into the final else
        /// branch of each method.
        /// </summary>
        public ModeType CurrentMode = ModeType.entertainment;
        public ModeType CurrentMode2 = ModeType.entertainment;
    }
}
