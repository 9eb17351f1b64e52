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
        private int SystemMonitor_Readcount;
        private bool SL_Init;
        private bool SL_Fan_Init;
        private bool ResetMemOc;
        private bool SupportVR;
        private bool SupportVoltage;
        private bool SupportPL;
        /// <summary>
        /// Two samples are kept because rate-type performance counters in System.Diagnostics
        /// produce a value only from the difference between two consecutive samples, as
        /// CounterSample.Calculate(old, new) does. A single sample gives such a counter nothing to
        /// compare against.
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
        /// The internal fields from here on hold elements named in the page's markup. They stay
        /// null until InitializeComponent has connected them, so code that runs before that must
        /// not touch them. Renaming one of these fields also means renaming its x:Name in the
        /// markup.
        /// </summary>
        internal Page_system_monitor userControl;
        internal Grid page_system_monitor;
        internal Rectangle bg_system_info_dgpu;
        internal Rectangle bg_system_setting;
        internal Rectangle bg_system_setting_tab;
        internal Rectangle bg_system_setting_tab_shadow;
        internal Grid info_temp_fan_gpu;
        internal Rectangle system_temperature_layer1;
        internal Rectangle system_temperature_layer2;
        internal Image Image_Page_SystemMonitor_system_gpu_temperature_layer3_png;
        internal TextBlock T_100;
        internal TextBlock T_80;
        internal TextBlock T_60;
        internal TextBlock T_40;
        internal TextBlock T_20;
        internal TextBlock T_0;
        internal TextBlock T_unit;
        internal TextBlock T_temp;
        internal Rectangle GPUTemp_needle_layer1;
        internal Rectangle GPUTemp_needle_layer2;
        internal TextBlock GPUTemp_value;
        internal Grid grid_GPUfan;
        internal UserControl_FAN UC_FAN_GPU;
        internal TextBlock F_speed;
        internal TextBlock F_RPM;
        internal TextBlock F_unit;
        internal TextBlock T_GPUFan_percent_value;
        internal TextBlock T_GPUFan_RPM_value;
        internal Grid info_temp_fan_cpu;
        internal Rectangle system_temperature_layer3;
        internal Rectangle system_temperature_layer4;
        internal Image Image_Page_SystemMonitor_system_gpu_temperature_layer3_png1;
        internal TextBlock T_1;
        internal TextBlock T_2;
        internal TextBlock T_3;
        internal TextBlock T_4;
        internal TextBlock T_5;
        internal TextBlock T_6;
        internal TextBlock T_cpu_temp_value;
        internal TextBlock T_unit1;
        internal TextBlock T_temp1;
        internal Rectangle CPUTemp_needle_layer1;
        internal Rectangle CPUTemp_needle_layer2;
        internal Grid grid_CPUfan;
        internal UserControl_FAN UC_FAN_CPU;
        internal TextBlock F_speed2;
        internal TextBlock F_RPM2;
        internal TextBlock F_unit2;
        internal TextBlock T_CPUFan_percent_value;
        internal TextBlock T_CPUFan_RPM_value;
        internal Grid Info_Clock;
        internal Image Image_Page_SystemMonitor_clock_clock_dotted_line_png;
        internal Grid GPU_VRAM_Clock_layer;
        internal Rectangle R_mem5;
        internal Rectangle R_mem4;
        internal Rectangle R_mem3;
        internal Rectangle R_mem2;
        internal Rectangle R_mem1;
        internal Rectangle R_mem1_layer;
        internal Rectangle R_mem2_layer;
        internal Rectangle R_mem3_layer;
        internal Rectangle R_mem4_layer;
        internal Rectangle R_mem5_layer;
        internal TextBlock VRAMClock_Value;
        internal TextBlock T_clock_1_Copy;
        internal TextBlock T_clock_1_Copy1;
        internal TextBlock T_clock_1_Copy2;
        internal TextBlock T_clock_1_Copy3;
        internal TextBlock T_clock_1_Copy4;
        internal TextBlock T_clock_1_Copy5;
        internal TextBlock T_clock_1_Copy6;
        internal TextBlock T_clock_1_Copy7;
        internal TextBlock T_clock_1_Copy8;
        internal Grid CPU_RAM_Clock_layer;
        internal Rectangle R_CPU_mem5;
        internal Rectangle R_CPU_mem4;
        internal Rectangle R_CPU_mem3;
        internal Rectangle R_CPU_mem2;
        internal Rectangle R_CPU_mem1;
        internal Rectangle R_CPUmem1_layer;
        internal Rectangle R_CPUmem2_layer;
        internal Rectangle R_CPUmem3_layer;
        internal Rectangle R_CPUmem4_layer;
        internal Rectangle R_CPUmem5_layer;
        internal TextBlock RAMClock_Value;
        internal TextBlock T_clock_1_Copy9;
        internal TextBlock T_clock_1_Copy10;
        internal TextBlock T_clock_1_Copy11;
        internal TextBlock T_clock_1_Copy12;
        internal TextBlock T_clock_1_Copy13;
        internal TextBlock T_clock_1_Copy14;
        internal TextBlock T_clock_1_Copy15;
        internal TextBlock T_clock_1_Copy16;
        internal TextBlock T_clock_1_Copy17;
        internal TextBlock T_VRAM;
        internal TextBlock T_RAM;
        internal UserControl_CoreClock UC_GPUCoreClock;
        internal Grid info_Clock_GPU;
        internal TextBlock info_GPU;
        internal TextBlock GPU_Unit2;
        internal TextBlock GPU_NAME_Value;
        internal Image ic_gpu_name;
        internal TextBlock T_GPU_BASE;
        internal TextBlock GPU_Unit;
        internal TextBlock T_Utilization;
        internal TextBlock T_GPU_BOOST;
        internal TextBlock GPU_Unit1;
        internal TextBlock GPU_BASE_Value;
        internal TextBlock GPU_BOOST_Value;
        internal TextBlock GPU_util_value;
        internal Rectangle gpu_unilization_layer1;
        internal Grid gpu_unilization_layer3;
        internal Rectangle gpu_unilization_layer2;
        internal Image Image_Page_SystemMonitor_clock_gpu_clock_layer3_png;
        internal TextBlock GPU_Core_Value2;
        internal TextBlock GPU_Core_Value1;
        internal TextBlock GPU_Core_Value;
        internal RadioButton RBTN_GPU1;
        internal RadioButton RBTN_GPU2;
        internal UserControl_CoreClock UC_CPUCoreClock;
        internal Grid info_Clock_CPU;
        internal TextBlock info_CPU;
        internal TextBlock CPU_Unit3;
        internal TextBlock CPU_NAME_Value;
        internal Image ic_gpu_name1;
        internal TextBlock T_CPU_TurboMin;
        internal TextBlock CPU_Unit4;
        internal TextBlock T_CPU_util;
        internal TextBlock T_CPU_TurboMax;
        internal TextBlock CPU_Unit5;
        internal TextBlock CPU_TurboMin_Value;
        internal TextBlock CPU_TurboMax_Value;
        internal TextBlock CPU_util_value;
        internal Rectangle cpu_unilization_layer1;
        internal Grid cpu_unilization_layer3;
        internal Rectangle cpu_unilization_layer2;
        internal Image Image_Page_SystemMonitor_clock_gpu_clock_layer3_png1;
        internal TextBlock CPU_Core_Value2;
        internal TextBlock CPU_Core_Value1;
        internal TextBlock CPU_Core_Value;
        internal Grid Setting;
        internal Grid Setting_GPU;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_ic_gpu_setting_png;
        internal TextBlock T_GPUSET;
        internal StackPanel SP_GPUOC;
        internal StackPanel SP_G0;
        internal StackPanel SP_G1;
        internal Grid G_GPUOC1;
        internal Grid grid_GPU_Core_inc;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_icon_core_increment_png;
        internal Rectangle R_sliderGPU_CoreINC;
        internal TextBlock T_CoreIncMin;
        internal TextBlock T_CoreIncMax;
        internal Slider slider_CoreInc;
        internal Grid G_T_GPU_CoreINC;
        internal TextBlock T_GPU_CoreINC;
        internal ComboBox comboBox_GPUMinc;
        internal Grid grid_GPU_MEM_inc;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_icon_memory_increment_png;
        internal Rectangle R_sliderGPU_CoreINC1;
        internal TextBlock T_MEMIncMin;
        internal TextBlock T_MEMIncMax;
        internal Slider slider_VRAMInc;
        internal Grid G_T_GPU_MemINC;
        internal TextBlock T_GPU_MemINC;
        internal ComboBox comboBox_VRAMinc;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_btn_gpu1_nomal_png;
        internal StackPanel SP_G2;
        internal Grid G_GPUOC2;
        internal System.Windows.Shapes.Path GPUOC2_line;
        internal Grid grid_GPU_Core_inc1;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_icon_core_increment_png1;
        internal Rectangle R_sliderGPU_CoreINC2;
        internal TextBlock T_CoreIncMin1;
        internal TextBlock T_CoreIncMax1;
        internal Slider slider_CoreInc1;
        internal Grid G_T_GPU_CoreINC1;
        internal TextBlock T_GPU_CoreINC1;
        internal ComboBox comboBox_GPUMinc1;
        internal Grid grid_GPU_MEM_inc1;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_icon_memory_increment_png1;
        internal Rectangle R_sliderGPU_CoreINC3;
        internal TextBlock T_MEMIncMin1;
        internal TextBlock T_MEMIncMax1;
        internal Slider slider_VRAMInc1;
        internal Grid G_T_GPU_MemINC1;
        internal TextBlock T_GPU_MemINC1;
        internal ComboBox comboBox_VRAMinc1;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_btn_gpu1_nomal_png1;
        internal Grid Grid_save_reset_GPU;
        internal WrapPanel WP_save_reset_GPU;
        internal Button BTN_Reset_GPUOC;
        internal Button BTN_SAVE_GPUOC;
        internal Grid Setting_FAN;
        internal Grid Grid_save_reset_fan;
        internal WrapPanel WP_save_reset_fan;
        internal Button BTN_Reset_Fan;
        internal Button BTN_SAVE_Fan;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_ic_gpu_setting_png_Copy;
        internal TextBlock T_FANSET;
        internal Grid grid_fan_auto;
        internal System.Windows.Shapes.Path path2;
        internal Rectangle R_slider_fan_auto_offset;
        internal TextBlock T_FanAuto_;
        internal TextBlock T_FanAutoOffset;
        internal TextBlock T_FanAutoMin;
        internal TextBlock T_FanAutoMax;
        internal Slider slider_FAN_AutoOffset;
        internal ComboBox comboBox_FanAutoOffset;
        internal Grid grid_fan_custom;
        internal System.Windows.Shapes.Path path1;
        internal StackPanel SP_customFan3;
        internal StackPanel SP_FanTable_GPU2;
        internal UserControl_FanTable2 UC_FanTable_GPU2;
        internal StackPanel SP_customFan2;
        internal StackPanel SP_FanTable_GPU1;
        internal UserControl_FanTable2 UC_FanTable_GPU1;
        internal StackPanel SP_customFan1;
        internal StackPanel SP_FanTable_CPU;
        internal UserControl_FanTable2 UC_FanTable_CPU;
        internal RadioButton RB_customFanCPU;
        internal RadioButton RB_customFanGPU1;
        internal RadioButton RB_customFanGPU2;
        internal RadioButton RB_FAN_auto;
        internal RadioButton RB_FAN_max;
        internal RadioButton RB_FAN_custom;
        internal RadioButton RB_FAN_Maxq;
        internal Grid Setting_MEM;
        internal System.Windows.Shapes.Path path_Copy;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_ic_gpu_setting_png_Copy1;
        internal TextBlock T_MEMSET;
        internal Grid Grid_save_reset_GPU_Copy1;
        internal WrapPanel WP_save_reset_GPU2;
        internal Button BTN_Reset_MemoryOC;
        internal Button BTN_SAVE_MemoryOC;
        internal StackPanel SP_P_Copy;
        internal StackPanel SP_P;
        internal TextBlock t_DIMMprofile;
        internal RadioButton RB_MEM_Default;
        internal RadioButton RB_MEM_Custom;
        internal RadioButton RB_MEM_XMP1;
        internal RadioButton RB_MEM_XMP2;
        internal ScrollViewer SV_MemorySetting;
        internal StackPanel SP_T;
        internal StackPanel SP_t_value;
        internal StackPanel SP_t;
        internal TextBlock t_tCL2;
        internal TextBlock t_tRCD;
        internal TextBlock t_tRas;
        internal TextBlock t_tFAW;
        internal TextBlock t_tRFC;
        internal TextBlock t_tRRD;
        internal TextBlock t_tRTP;
        internal TextBlock t_tWR;
        internal TextBlock t_tWTR;
        internal TextBlock t_v;
        internal StackPanel SP_t_defult;
        internal TextBlock t_tCL1;
        internal TextBlock t_tRCD1;
        internal TextBlock t_tRas1;
        internal TextBlock t_tFAW1;
        internal TextBlock t_tRFC1;
        internal TextBlock t_tRRD1;
        internal TextBlock t_tRTP1;
        internal TextBlock t_tWR1;
        internal TextBlock t_tWTR1;
        internal TextBlock t_V1;
        internal TextBlock t_tCL;
        internal StackPanel SP_t_custom;
        internal ComboBox box_tCL2;
        internal ComboBox box_tRCD2;
        internal ComboBox box_tRas2;
        internal ComboBox box_tFAW2;
        internal ComboBox box_tRFC2;
        internal ComboBox box_tRRD2;
        internal ComboBox box_tRTP2;
        internal ComboBox box_tWR2;
        internal ComboBox box_tWTR2;
        internal ComboBox box_tV2;
        internal TextBlock t_t2_Foreground;
        internal StackPanel SP_t_xpm1;
        internal TextBlock t_tCL3;
        internal TextBlock t_tRCD3;
        internal TextBlock t_tRas3;
        internal TextBlock t_tFAW3;
        internal TextBlock t_tRFC3;
        internal TextBlock t_tRRD3;
        internal TextBlock t_tRTP3;
        internal TextBlock t_tWR3;
        internal TextBlock t_tWTR3;
        internal TextBlock t_V3;
        internal StackPanel SP_t_xpm2;
        internal TextBlock t_tCL4;
        internal TextBlock t_tRCD4;
        internal TextBlock t_tRas4;
        internal TextBlock t_tFAW4;
        internal TextBlock t_tRFC4;
        internal TextBlock t_tRRD4;
        internal TextBlock t_tRTP4;
        internal TextBlock t_tWR4;
        internal TextBlock t_tWTR4;
        internal TextBlock t_V4;
        internal StackPanel SP_T_reference;
        internal StackPanel SP_t_Copy;
        internal TextBlock t_reference;
        internal TextBlock t_ratio;
        internal StackPanel SP_t_defult_Copy;
        internal StackPanel SP_t_custom_reference;
        internal ComboBox box_reference;
        internal ComboBox box_ratio;
        internal TextBlock t_t2_Foreground1;
        internal StackPanel SP_setting_cpu;
        internal Grid Setting_CPU;
        internal System.Windows.Shapes.Path path;
        internal Image Image_Page_SystemMonitor_CPUGPUSetting_ic_gpu_setting_png_Copy2;
        internal TextBlock T_CPUSET;
        internal Grid Grid_save_reset_CPU;
        internal WrapPanel WP_save_reset_CPU;
        internal Button BTN_Reset_CPUOC;
        internal Button BTN_SAVE_CPUOC;
        internal ScrollViewer SV_CPUsetting;
        internal StackPanel SP_CPUsetList;
        internal StackPanel SP_ratioOverride;
        internal StackPanel SP_RATIO;
        internal Image Image_icon_overclock_png_Copy2;
        internal TextBlock t_ratio_override;
        internal StackPanel SP_ratio1;
        internal Grid grid_CPU_ratio1;
        internal Rectangle R_sliderCPU_RatioINC1;
        internal TextBlock T_ratioIncMin1;
        internal TextBlock T_ratioIncMax1;
        internal Slider SL_ratio1;
        internal Grid G_T_CPU_RatioINC1;
        internal TextBlock T_CPU_RatioINC1;
        internal ComboBox comboBox_CPURatioMinc1;
        internal TextBlock T_unit_x;
        internal StackPanel SP_ratio2;
        internal Grid grid_CPU_ratio2;
        internal Rectangle R_sliderCPU_RatioINC2;
        internal TextBlock T_ratioIncMin2;
        internal TextBlock T_ratioIncMax2;
        internal Slider SL_ratio2;
        internal Grid G_T_CPU_RatioINC2;
        internal TextBlock T_CPU_RatioINC2;
        internal ComboBox comboBox_CPURatioMinc2;
        internal TextBlock T_unit_x_Copy;
        internal StackPanel SP_ratio3;
        internal Grid grid_CPU_ratio3;
        internal Rectangle R_sliderCPU_RatioINC3;
        internal TextBlock T_ratioIncMin3;
        internal TextBlock T_ratioIncMax3;
        internal Slider SL_ratio3;
        internal Grid G_T_CPU_RatioINC3;
        internal TextBlock T_CPU_RatioINC3;
        internal ComboBox comboBox_CPURatioMinc3;
        internal TextBlock T_unit_x_Copy1;
        internal StackPanel SP_ratio4;
        internal Grid grid_CPU_ratio4;
        internal Rectangle R_sliderCPU_RatioINC4;
        internal TextBlock T_ratioIncMin4;
        internal TextBlock T_ratioIncMax4;
        internal Slider SL_ratio4;
        internal Grid G_T_CPU_RatioINC4;
        internal TextBlock T_CPU_RatioINC4;
        internal ComboBox comboBox_CPURatioMinc4;
        internal TextBlock T_unit_x_Copy2;
        internal StackPanel SP_ratio5;
        internal Grid grid_CPU_ratio5;
        internal Rectangle R_sliderCPU_RatioINC12;
        internal TextBlock T_ratioIncMin5;
        internal TextBlock T_ratioIncMax5;
        internal Slider SL_ratio5;
        internal Grid G_T_CPU_RatioINC5;
        internal TextBlock T_CPU_RatioINC5;
        internal ComboBox comboBox_CPURatioMinc5;
        internal TextBlock T_unit_x6;
        internal StackPanel SP_ratio6;
        internal Grid grid_CPU_ratio6;
        internal Rectangle R_sliderCPU_RatioINC13;
        internal TextBlock T_ratioIncMin6;
        internal TextBlock T_ratioIncMax6;
        internal Slider SL_ratio6;
        internal Grid G_T_CPU_RatioINC6;
        internal TextBlock T_CPU_RatioINC6;
        internal ComboBox comboBox_CPURatioMinc6;
        internal TextBlock T_unit_x_Copy3;
        internal StackPanel SP_ratio7;
        internal Grid grid_CPU_ratio7;
        internal Rectangle R_sliderCPU_RatioINC14;
        internal TextBlock T_ratioIncMin7;
        internal TextBlock T_ratioIncMax7;
        internal Slider SL_ratio7;
        internal Grid G_T_CPU_RatioINC7;
        internal TextBlock T_CPU_RatioINC7;
        internal ComboBox comboBox_CPURatioMinc7;
        internal TextBlock T_unit_x_Copy4;
        internal StackPanel SP_ratio8;
        internal Grid grid_CPU_ratio8;
        internal Rectangle R_sliderCPU_RatioINC15;
        internal TextBlock T_ratioIncMin8;
        internal TextBlock T_ratioIncMax8;
        internal Slider SL_ratio8;
        internal Grid G_T_CPU_RatioINC8;
        internal TextBlock T_CPU_RatioINC8;
        internal ComboBox comboBox_CPURatioMinc8;
        internal TextBlock T_unit_x_Copy5;
        internal StackPanel SP_CacheRatio;
        internal StackPanel SP_CRATIO;
        internal Image Image_icon_overclock_png_Copy6;
        internal TextBlock t_ratio_override1;
        internal StackPanel SP_CacheRatio1;
        internal Grid grid_CPU_ca;
        internal Rectangle R_sliderCPU_RatioINC5;
        internal TextBlock T_CratioMin;
        internal TextBlock T_CratioMax;
        internal Slider SL_Cratio;
        internal Grid G_T_CPU_CRatioINC;
        internal TextBlock T_CPU_CRatioINC;
        internal ComboBox comboBox_CPUCRatioMinc;
        internal TextBlock T_unit_x1;
        internal StackPanel SP_powerlimitset;
        internal StackPanel SP_powerlimit_onoff;
        internal Image Image_icon_overclock_png_Copy;
        internal TextBlock t_powerlimit;
        internal StackPanel SP_powerlimit_1;
        internal Grid grid_CPU_PL1;
        internal Rectangle R_sliderCPU_RatioINC6;
        internal TextBlock T_PL1Min;
        internal TextBlock T_PL1Max;
        internal Slider SL_powerlimit1;
        internal Grid G_T_CPU_PL1;
        internal TextBlock T_CPU_PL1;
        internal ComboBox comboBox_CPUPL1Minc;
        internal TextBlock T_unit_W;
        internal StackPanel SP_powerlimit_time;
        internal Grid grid_CPU_PLTime;
        internal Rectangle R_sliderCPU_RatioINC7;
        internal TextBlock T_PLTMin;
        internal TextBlock T_PLTMax;
        internal Slider SL_powerlimitTime;
        internal Grid G_T_CPU_PLT;
        internal TextBlock T_CPU_PLT;
        internal ComboBox comboBox_CPUPLTMinc;
        internal TextBlock T_unit_W1;
        internal StackPanel SP_powerlimit_2;
        internal Grid grid_CPU_PL2;
        internal Rectangle R_sliderCPU_RatioINC8;
        internal TextBlock T_PL2Min;
        internal TextBlock T_PL2Max;
        internal Slider SL_powerlimit2;
        internal Grid G_T_CPU_PL2;
        internal TextBlock T_CPU_PL2;
        internal ComboBox comboBox_CPUPL2Minc;
        internal TextBlock T_unit_W2;
        internal StackPanel SP_CPUVoltageSet;
        internal StackPanel SP_CPUVoltge;
        internal Image Image_icon_overclock_png_Copy3;
        internal TextBlock t_CPUVoltage;
        internal StackPanel SP_CPUVoltage_adaptive;
        internal RadioButton BTN_CPUAdaptive;
        internal StackPanel SP_CPUAdaptive;
        internal Grid grid_CPU_ratio1_Copy3;
        internal Rectangle R_sliderCPU_VRINC_Copy1;
        internal Grid CPUAdaptive_value;
        internal Rectangle R_sliderCPU_RatioINC11_Copy1;
        internal TextBlock T_CPUAdaptiveMin;
        internal TextBlock T_CPUAdaptiveMax;
        internal Slider SL_CPUAdaptive;
        internal Grid G_T_CPUAdaptiveINC;
        internal TextBlock T_CPUAdaptiveINC;
        internal ComboBox comboBox_CPUAdaptive;
        internal TextBlock T_unit_x3;
        internal StackPanel SP_CPUVoltage_override;
        internal RadioButton BTN_CPUOverride;
        internal StackPanel SP_override_override;
        internal Grid grid_CPU_ratio1_Copy;
        internal Rectangle R_sliderCPU_VRINC_Copy2;
        internal Grid CPUoverride_override_value;
        internal Rectangle R_sliderCPU_RatioINC11_Copy2;
        internal TextBlock T_CPUoverride_overrideMin;
        internal TextBlock T_CPUoverride_overrideMax;
        internal Slider SL_CPUoverride_override;
        internal Grid G_T_CPUoverride_overrideNC;
        internal TextBlock T_CPUoverride_overrideNC;
        internal ComboBox comboBox_CPUoverride_override;
        internal TextBlock T_unit_x4;
        internal Rectangle R_sliderCPU_RatioINC11_Copy;
        internal StackPanel SP_override_offset;
        internal Grid grid_CPU_ratio1_Copy1;
        internal Rectangle R_sliderCPU_VRINC_Copy3;
        internal Grid CPUoverrid_offset_value;
        internal Rectangle R_sliderCPU_RatioINC11;
        internal TextBlock T_CPUoverrid_offsetMin;
        internal TextBlock T_CPUoverrid_offsetMax;
        internal Slider SL_CPUoverrid_offset;
        internal Grid G_T_CPUoverrid_offsetINC;
        internal TextBlock T_CPUoverrid_offsetINC;
        internal ComboBox comboBox_CPUoverrid_offset;
        internal TextBlock T_unit_x5;
        internal Rectangle R_sliderCPU_RatioINC9;
        internal StackPanel SP_VRset;
        internal StackPanel SP_VRlimit_onoff;
        internal Image Image_icon_overclock_png_Copy1;
        internal TextBlock t_VRlimit;
        internal CheckBox check_VRAuto;
        internal StackPanel SP_VR;
        internal Grid grid_CPUVRlimit;
        internal Rectangle R_sliderCPU_VRINC_Copy;
        internal Grid grid_VRlimit;
        internal Rectangle R_sliderCPU_VRINC;
        internal TextBlock T_CVRMin;
        internal TextBlock T_CVRMax;
        internal Slider SL_VR;
        internal Grid G_T_CPU_VRINC;
        internal TextBlock T_CPU_VRINC;
        internal ComboBox comboBox_CPUVRMinc;
        internal TextBlock T_unit_x2;
        internal Grid Setting_PageBTN;
        internal StackPanel SP_SetPageBTN;
        internal StackPanel SP_RBTN_FAN;
        internal RadioButton RBTN_FAN;
        internal StackPanel SP_RBTN_CPU;
        internal RadioButton RBTN_CPU;
        internal StackPanel SP_RBTN_MEM;
        internal RadioButton RBTN_MEM;
        internal StackPanel SP_RBTN_GPU;
        internal RadioButton RBTN_GPU;
        internal Grid info_status;
        internal TextBlock T_CPU_voltage_Value;
        internal Image image_cpu_voltage;
        internal TextBlock T_CPU_voltage;
        internal TextBlock T_CPU_voltage_unit;
        internal TextBlock T_RAM_Size_Value;
        internal TextBlock T_RAM_Usage_Value;
        internal TextBlock T_RAM_Size;
        internal TextBlock T_RAM_Size_unit;
        internal TextBlock T_RAM_Size_Copy;
        internal TextBlock T_RAM_Size_unit_Copy;
        internal ProgressBar progressBar_RAM_Usage;
        internal UserControl_DialogBox UC_DialogBox;

        /// <summary>
        /// Each extern here resolves NVGPU_DLL.dll through the normal DLL search order on its first
        /// call, not when the class loads. A missing DLL surfaces at that first call as
        /// DllNotFoundException, a missing export as EntryPointNotFoundException, and a DLL built
        /// for the other process bitness as BadImageFormatException. Callers that must keep working
        /// on a machine without this DLL have to catch these around the call. A bool return is
        /// marshaled as a 4-byte Win32 BOOL by default, so the native function must return a 32-bit
        /// value there. A 1-byte bool would leave the upper bytes undefined.
        /// </summary>
        [DllImport("NVGPU_DLL.dll")]
        public static extern bool CheckGPU_Thermal();
        [DllImport("NVGPU_DLL.dll")]
        public static extern void CloseGPU_API();
        /// <summary>
        /// bool return, so the same 4-byte BOOL rule as CheckGPU_Thermal applies.
        /// </summary>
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
        /// Returned as IntPtr rather than string because a string return type makes the marshaler
        /// free the native buffer with CoTaskMemFree after copying it. As an IntPtr the marshaler
        /// leaves the buffer alone, and whoever owns it stays responsible for it. Read it with the
        /// Marshal.PtrToString method that matches the DLL's character width.
        /// </summary>
        [DllImport("NVGPU_DLL.dll")]
        public static extern IntPtr Get_GPU_name();
        /// <summary>
        /// Same pointer and ownership rule as Get_GPU_name.
        /// </summary>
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
        /// With no CharSet, the string parameter is passed as a null-terminated ANSI string. A path
        /// with characters outside the system code page reaches the DLL altered. The result is an
        /// IntPtr for the same ownership reason as Get_GPU_name.
        /// </summary>
        [DllImport("NVGPU_DLL.dll")]
        public static extern IntPtr Get_VFPointFile(string file_path);
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Get_Volt_range();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int InitGPU_API();
        /// <summary>
        /// bool return, so the same 4-byte BOOL rule as CheckGPU_Thermal applies.
        /// </summary>
        [DllImport("NVGPU_DLL.dll")]
        public static extern bool run_ReadOCinfo();
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Set_CoreOC(int index, int offset);
        [DllImport("NVGPU_DLL.dll")]
        public static extern int Set_GPU_Number(int number);
        /// <summary>
        /// E_Over travels as a 4-byte BOOL, the default for bool parameters, so the native
        /// signature must take a 32-bit integer type in that position. Otherwise OC_GPU, OC_M and
        /// OC_V are read from the wrong offsets.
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
        /// <summary>
        /// bool return, so the same 4-byte BOOL rule as CheckGPU_Thermal applies.
        /// </summary>
        [DllImport("NVGPU_DLL.dll")]
        public static extern bool Check_GPU_VRAM_Clock();
        /// <summary>
        /// CharSet.Unicode binds this to the wide export. bufferSize counts characters, not bytes,
        /// and must not exceed retStr.Capacity, or the native side may write past the builder's
        /// buffer. The return value is the number of characters copied, without the terminator. A
        /// value too long for the buffer comes back truncated rather than failing. SetLastError is
        /// not set, so Marshal.GetLastWin32Error does not reflect this call.
        /// </summary>
        [DllImport("kernel32.dll", CharSet=CharSet.Unicode)]
        public static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retStr, int bufferSize, string filePath);
        /// <summary>
        /// No CharSet is given here, so the marshaler uses ANSI. It binds to the A export and
        /// converts section, key and value through the system code page, so keep all three within
        /// characters that code page can represent. Reads in this class go through the Unicode
        /// entry point declared above.
        /// </summary>
        [DllImport("kernel32")]
        private static extern long WritePrivateProfileString(string section, string key, string val, string filePath);
    }
}
