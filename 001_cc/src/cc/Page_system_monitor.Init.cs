/*
 * Sets up and runs a WPF page that shows live GPU, CPU, memory and fan readings and holds the
 * tuning tabs for each part. Init_SystemMonitor_UI and InitCPUXTU attach handlers to one shared
 * DispatcherTimer, remove tabs that the hardware flags or OEM ini settings rule out, load
 * translated labels and ini-set text colours, and copy current Intel Overclocking SDK tuning
 * values into the CPU controls. Open_UI starts the timer and matches the fan radio buttons and tab
 * set to Global.RW_REG, and Close_UI stops it. Ticks alternate through SystemMonitor_Readcount
 * between an NVIDIA/WMI/CPU read and a fan read.
 */
using System.Collections.Generic;
using System;
using System.Runtime.InteropServices;
using System.Management;
using Microsoft.Win32;
using System.Threading;
using System.Windows.Interop;
using System.Windows.Media.Animation;
using Intel.Overclocking.SDK.DataVault;
using Intel.Overclocking.SDK.Tuning;
using Intel.Overclocking.SDK.CodeLibrary;
using Intel.Overclocking.SDK.Common;
using Intel.Overclocking.SDK.Limits;
using Intel.Overclocking.SDK.Statistics;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Threading;

namespace CC
{
    /// <summary>
    /// Page_system_monitor.xaml 的互動邏輯
    /// </summary>
    public partial class Page_system_monitor : System.Windows.Controls.UserControl
    {
        /// <summary>
        /// Shared by both tick handlers: Init_SystemMonitor_UI sets its one-second interval and
        /// adds SystemMonitor_timer_Tick, and InitCPUXTU adds XTU_timer_Tick. It only runs between
        /// Open_UI and Close_UI.
        /// </summary>
        private DispatcherTimer SystemMonitor_timer = new DispatcherTimer();
        DispatcherTimer check_XTU_Service = new DispatcherTimer();

        /// <summary>
        /// Flips between 0 and 1 on each tick and decides which read a tick queues, so each kind of
        /// read runs every other second.
        /// </summary>
        int SystemMonitor_Readcount = 0;
        /// <summary>
        /// Set to true only at the end of InitCPUXTU, after the XTU settings and DIMM profile have
        /// been loaded.
        /// </summary>
        bool SL_Init = false;
        /// <summary>
        /// Set to true only after Init_SystemMonitor_UI has built the fan controls and pruned the
        /// tabs.
        /// </summary>
        bool SL_Fan_Init = false;
        bool ResetMemOc = false;

        /// <summary>
        /// These three flags stay false unless the matching OEM ini key under CPUFunction reads
        /// exactly "1". UpdateUI_CPUOC uses them to decide whether to fill the VR, voltage and
        /// power-limit controls.
        /// </summary>
        bool SupportVR = false;
        bool SupportVoltage = false;
        bool SupportPL = false;

        /// <summary>
        /// Set when the CPU colour in the ini can't be parsed. Open_UI then copies the tab's fill
        /// onto info_CPU each time the page opens.
        /// </summary>
        bool Change_CPUSkinColor = false;

        /// <summary>
        /// Read_NVIDIA_Data recomputes the offset from the difference between the current and old
        /// clock values, but only when that difference is not zero.
        /// </summary>
        int Current_GPU_clock = 0;
        int OLD_GPU_clock = 0;
        int Current_GPU_clock_offset = 0;
        bool CPU_MEM_GPU_OCStatus = false;  //false = CPU_MEM_GPU, true = GPU_CPU_MEM
        int Current_CPU_clock = 0;
        int OLD_CPU_clock = 0;
        int Current_CPU_clock_offset = 0;

        bool _cpuoc = false;
        List<decimal> ratio_SupportList = new List<decimal>();
        bool _memoc = false;
        int Dialogbox_number = 0;
        bool _gpuoc = false;

        public Page_system_monitor()
        {
            InitializeComponent();

        }

        #region InitiaizeUI

        /// <summary>
        /// The CPU-tuning part of setup. The ini VR, voltage and power-limit switches are read only
        /// when the CPU supports tuning. Because Init_SystemMonitor_UI may rewrite
        /// Global.support_bit.OC_MEM, the DIMM profile load here sees that override only if this
        /// method runs afterwards.
        /// </summary>
        public void InitCPUXTU()
        {
            Init_CPU();

            if (Global.support_bit.OC_CPU)
            {
                if (Global.RW_ini.Read_OEM("CPUFunction", "VR") == "1") SupportVR = true;
                if (Global.RW_ini.Read_OEM("CPUFunction", "Voltage") == "1") SupportVoltage = true;
                if (Global.RW_ini.Read_OEM("CPUFunction", "PL") == "1") SupportPL = true;
                Read_XTU_SetINFO();
            }

            if (Global.support_bit.OC_MEM)
            {
                Lade_DIMM_profile_value();
            }

            SL_Init = true;
            // This handler goes onto the same timer as SystemMonitor_timer_Tick, so no second
            // timer is started for CPU reads.
            SystemMonitor_timer.Tick += new EventHandler(XTU_timer_Tick);
            UpdateUI_ModeV2();
        }

        /// <summary>
        /// Builds the monitor page: it sets the timer interval, hooks the dialog box events, and
        /// starts the fan and NVIDIA controls. It then removes the GPU, CPU or memory tab buttons
        /// the platform can't use, then applies translated text and colours.
        /// </summary>
        public void Init_SystemMonitor_UI()
        {
            RBTN_FAN.IsChecked = true;
            SystemMonitor_timer.Interval = TimeSpan.FromMilliseconds(1000);
            SystemMonitor_timer.Tick += new EventHandler(SystemMonitor_timer_Tick);

            // Both dialog-box handlers are attached once here. Calling this method again would
            // attach them a second time.
            UC_DialogBox.CancelEvent += new UControl.UserControl_DialogBox.CancelHandler(UC_DialogBox_CancelEvent);
            UC_DialogBox.OKEvent += new UControl.UserControl_DialogBox.OKHandler(UC_DialogBox_OKEvent);

            Init_Fan_Set_UI();
            Init_NVIDIA();

            if (!Global.support_bit.OC_GPU) this.SP_SetPageBTN.Children.Remove(this.SP_RBTN_GPU);
            else
            {
                Init_NVIDIA_OC();
            }

            if (!Global.support_bit.OC_CPU)
            {
                this.SP_SetPageBTN.Children.Remove(this.SP_RBTN_CPU);
            }

            // The OEM key overrides hardware detection. "0" turns memory tuning off and hides its
            // tab, "1" turns it on, and any other value (for example a missing key) keeps the
            // detected flag and hides the tab only if that flag is false.
            string MEMOCString = Global.RW_ini.Read_OEM("ControlCenter", "SupportMEMSetting");
            if (MEMOCString == "0")
            {
                Global.support_bit.OC_MEM = false;
                this.SP_SetPageBTN.Children.Remove(this.SP_RBTN_MEM);
            }
            else if (MEMOCString == "1")
            {
                Global.support_bit.OC_MEM = true;
            }
            else
            {
                if (!Global.support_bit.OC_MEM)
                {
                    this.SP_SetPageBTN.Children.Remove(this.SP_RBTN_MEM);
                }
            }

            // When Max-Q fan mode is supported, RB_FAN_max is moved to a fixed margin before
            // RB_FAN_Maxq is shown. Otherwise Max-Q stays hidden and the layout is left as it is.
            if (Global.RW_REG.SupportMaxqFan)
            {
                RB_FAN_max.Margin = new Thickness(334.667, 235, 0, 0);
                RB_FAN_Maxq.Visibility = Visibility.Visible;
            }
            else
            {
                RB_FAN_Maxq.Visibility = Visibility.Hidden;
            }

            SL_Fan_Init = true;

            LoadMultiLang();

            LoadGPUSkinColor();
            LoadCPUSkinColor();
        }

        /// <summary>
        /// Each RGB part comes from the OEM ini through Convert.ToByte. A non-numeric value or one
        /// above 255 throws, the catch swallows it, and info_GPU keeps its XAML colour. Alpha is
        /// fixed at 0xFF, so the colour is fully opaque.
        /// </summary>
        void LoadGPUSkinColor()
        {
            try
            {
                byte tR = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "GPUSkinColorR"));
                byte tG = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "GPUSkinColorG"));
                byte tB = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "GPUSkinColorB"));
                System.Windows.Media.Color color = System.Windows.Media.Color.FromArgb(0xFF, tR, tG, tB);
                System.Windows.Media.Brush brush = new System.Windows.Media.SolidColorBrush(color);
                info_GPU.Foreground = brush;
            }
            catch
            {

            }
        }

        /// <summary>
        /// Same parsing as the GPU colour. On failure the CPU text takes the settings tab's fill
        /// and Change_CPUSkinColor is set, so Open_UI reapplies that fill each time the page opens.
        /// </summary>
        void LoadCPUSkinColor()
        {
            try
            {
                byte tR = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "CPUSkinColorR"));
                byte tG = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "CPUSkinColorG"));
                byte tB = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "CPUSkinColorB"));
                System.Windows.Media.Color color = System.Windows.Media.Color.FromArgb(0xFF, tR, tG, tB);
                System.Windows.Media.Brush brush = new System.Windows.Media.SolidColorBrush(color);
                info_CPU.Foreground = brush;
            }
            catch
            {
                Change_CPUSkinColor = true;
                info_CPU.Foreground = bg_system_setting_tab.Fill;
            }

        }

        /// <summary>
        /// Fills every label, tab and button on the page from translation keys. Several controls
        /// share a key, for example _Temperature for both GPU temperature labels and _CoreBase for
        /// both T_GPU_BASE and T_CPU_TurboMin.
        /// </summary>
        void LoadMultiLang()
        {
            //GPU
            T_temp.Text = Global.MultiLang.Translation("_Temperature");
            F_speed.Text = Global.MultiLang.Translation("_FanSpeed");
            T_temp1.Text = Global.MultiLang.Translation("_Temperature");
            F_speed2.Text = Global.MultiLang.Translation("_FanSpeed");
            T_Utilization.Text = Global.MultiLang.Translation("_Utilization");
            //CPU
            T_CPU_util.Text = Global.MultiLang.Translation("_Utilization");
            T_GPU_BOOST.Text = Global.MultiLang.Translation("_CoreBoost");
            T_GPU_BASE.Text = Global.MultiLang.Translation("_CoreBase");
            //MEM
            T_VRAM.Text = Global.MultiLang.Translation("_VRamClock");
            T_RAM.Text = Global.MultiLang.Translation("_MemoryClock");
            T_CPU_TurboMax.Text = Global.MultiLang.Translation("_TurboMax");
            T_CPU_TurboMin.Text = Global.MultiLang.Translation("_CoreBase");
            T_RAM_Size_Copy.Text = Global.MultiLang.Translation("_MemoryUsage");
            T_RAM_Size.Text = Global.MultiLang.Translation("_TotalMemorySize");
            T_CPU_voltage.Text = Global.MultiLang.Translation("_CPUVoltage");

            //Tab
            RBTN_FAN.Content = Global.MultiLang.Translation("_Fan");
            RBTN_CPU.Content = Global.MultiLang.Translation("_CPU");
            RBTN_MEM.Content = Global.MultiLang.Translation("_Memory");
            RBTN_GPU.Content = Global.MultiLang.Translation("_GPU");



            //FAN Settimg
            T_FANSET.Text = Global.MultiLang.Translation("_FanSpeedSetting");
            RB_FAN_auto.Content = Global.MultiLang.Translation("_AUTOMATIC");
            RB_FAN_max.Content = Global.MultiLang.Translation("_MAXIMUM");
            RB_FAN_custom.Content = Global.MultiLang.Translation("_Custom");
            BTN_Reset_Fan.Content = Global.MultiLang.Translation("_Default");
            BTN_SAVE_Fan.Content = Global.MultiLang.Translation("_Save");
            RB_customFanCPU.Content = Global.MultiLang.Translation("_CPU");
            RB_customFanGPU1.Content = Global.MultiLang.Translation("_GPUFan");
            RB_customFanGPU2.Content = Global.MultiLang.Translation("_GPUFan2");
            T_FanAutoOffset.Text = Global.MultiLang.Translation("_Offset");

            //CPU Setting
            T_CPUSET.Text = Global.MultiLang.Translation("_CPUSetting");
            BTN_Reset_CPUOC.Content = Global.MultiLang.Translation("_Default");
            BTN_SAVE_CPUOC.Content = Global.MultiLang.Translation("_Save");
            t_ratio_override.Text = Global.MultiLang.Translation("_CPURatioOverride");
            T_CPU_RatioINC1.Text = Global.MultiLang.Translation("_1Core");
            T_CPU_RatioINC2.Text = Global.MultiLang.Translation("_2Core");
            T_CPU_RatioINC3.Text = Global.MultiLang.Translation("_3Core");
            T_CPU_RatioINC4.Text = Global.MultiLang.Translation("_4Core");
            T_CPU_RatioINC5.Text = Global.MultiLang.Translation("_5Core");
            T_CPU_RatioINC6.Text = Global.MultiLang.Translation("_6Core");
            T_CPU_RatioINC7.Text = Global.MultiLang.Translation("_7Core");
            T_CPU_RatioINC8.Text = Global.MultiLang.Translation("_8Core");
            t_ratio_override1.Text = Global.MultiLang.Translation("_CacheRationOverride");
            T_CPU_CRatioINC.Text = Global.MultiLang.Translation("_Cache");
            t_powerlimit.Text = Global.MultiLang.Translation("_PowerLimit");
            T_CPU_PL1.Text = Global.MultiLang.Translation("_PowerLimit1");
            T_CPU_PLT.Text = Global.MultiLang.Translation("_PowerLimitTime");
            T_CPU_PL2.Text = Global.MultiLang.Translation("_PowerLimit2");
            t_CPUVoltage.Text = Global.MultiLang.Translation("_CPUVoltage");
            BTN_CPUAdaptive.Content = Global.MultiLang.Translation("_Adaptive");
            BTN_CPUOverride.Content = Global.MultiLang.Translation("_Override");
            T_CPUAdaptiveINC.Text = Global.MultiLang.Translation("_Offset");
            T_CPUoverride_overrideNC.Text = Global.MultiLang.Translation("_Override");
            T_CPUoverrid_offsetINC.Text = Global.MultiLang.Translation("_Offset");
            t_VRlimit.Text = Global.MultiLang.Translation("_CPUVRLimit");
            check_VRAuto.Content = Global.MultiLang.Translation("_AUTOMATIC");
            T_CPU_VRINC.Text = Global.MultiLang.Translation("_VRLimit");

            //Memory Setting
            T_MEMSET.Text = Global.MultiLang.Translation("_MemorySetting");
            t_DIMMprofile.Text = Global.MultiLang.Translation("_DIMMProfile");
            BTN_SAVE_MemoryOC.Content = Global.MultiLang.Translation("_Save");
            RB_MEM_Default.Content = Global.MultiLang.Translation("_Default");
            RB_MEM_Custom.Content = Global.MultiLang.Translation("_Custom");

            //GPU Setting
            T_GPUSET.Text = Global.MultiLang.Translation("_GPUSetting");
            T_GPU_CoreINC.Text = Global.MultiLang.Translation("_CoreIncrement");
            T_GPU_MemINC.Text = Global.MultiLang.Translation("_MemoryIncrement");
            T_GPU_CoreINC1.Text = Global.MultiLang.Translation("_CoreIncrement");
            T_GPU_MemINC1.Text = Global.MultiLang.Translation("_MemoryIncrement");
            BTN_Reset_GPUOC.Content = Global.MultiLang.Translation("_Default");
            BTN_SAVE_GPUOC.Content = Global.MultiLang.Translation("_Save");
        }

        #endregion


        /// <summary>
        /// Called when the page is shown. It starts polling and selects the fan radio button that
        /// matches the fan mode stored in the registry layer: 1 for maximum, 5 for Max-Q, 6 for
        /// custom, and anything else for automatic, which also rebuilds the fan settings controls.
        /// </summary>
        public void Open_UI()
        {
            if (Change_CPUSkinColor) info_CPU.Foreground = bg_system_setting_tab.Fill;
            Global.garnelia_msg.SendToHKTray(268);
            // Starting the timer here and stopping it in Close_UI means no readings are taken
            // while the page is hidden.
            SystemMonitor_timer.Start();
            page_system_monitor.Visibility = Visibility.Visible;

            if (Global.RW_REG.FanMode() == 1)
            {
                RB_FAN_max.IsChecked = true;
            }
            else if (Global.RW_REG.FanMode() == 5)
            {
                RB_FAN_Maxq.IsChecked = true;
            }
            else if (Global.RW_REG.FanMode() == 6)
            {
                RB_FAN_custom.IsChecked = true;
            }
            else
            {
                RB_FAN_auto.IsChecked = true;
                Init_Fan_Set_UI();
            }

            //Update SP By Current Mode
            
            if (Global.RW_REG.SupportNewMode)
            {
                RBTN_FAN.IsChecked = true;
                this.SP_SetPageBTN.Children.Remove(this.SP_RBTN_CPU);
                this.SP_SetPageBTN.Children.Remove(this.SP_RBTN_GPU);
                if (Global.RW_REG.CurrentMode2 == "performance")
                {
                    if (Global.support_bit.OC_GPU) this.SP_SetPageBTN.Children.Add(this.SP_RBTN_GPU);
                    if (Global.support_bit.OC_CPU) this.SP_SetPageBTN.Children.Add(this.SP_RBTN_CPU);
                }
            }
        }

        /// <summary>
        /// Hides the page, stops polling, and sets both fan gauges back to 0 so the next open
        /// starts from an empty gauge. It then forces a full garbage collection.
        /// </summary>
        public void Close_UI()
        {
            Global.garnelia_msg.SendToHKTray(269);
            SystemMonitor_timer.Stop();
            page_system_monitor.Visibility = Visibility.Hidden;

            UC_FAN_GPU.Value = 0;
            UC_FAN_CPU.Value = 0;

            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// The same tab rebuild as in Open_UI, except that in performance mode it also refreshes
        /// the GPU and CPU tuning values each time a tab is added back. In any other mode it
        /// selects the Fan tab. It does nothing when new mode is not supported.
        /// </summary>
        public void UpdateUI_ModeV2()
        {
            if (Global.RW_REG.SupportNewMode)
            {
                this.SP_SetPageBTN.Children.Remove(this.SP_RBTN_CPU);
                this.SP_SetPageBTN.Children.Remove(this.SP_RBTN_GPU);
                if (Global.RW_REG.CurrentMode2 == "performance")
                {
                    if (Global.support_bit.OC_GPU)
                    {
                        this.SP_SetPageBTN.Children.Add(this.SP_RBTN_GPU);
                        UpdateUI_GPUPOC();
                    }

                    if (Global.support_bit.OC_CPU)
                    {
                        this.SP_SetPageBTN.Children.Add(this.SP_RBTN_CPU);
                        UpdateUI_CPUOC();
                    }

                }
                else
                {
                    RBTN_FAN.IsChecked = true;
                }
            }
        }

        /// <summary>
        /// Copies the active value of each XTU tuning control into its combo box, looking each
        /// control up by Id. Every lookup is guarded, so a control the CPU doesn't expose leaves
        /// its combo box unchanged.
        /// </summary>
        void UpdateUI_CPUOC()
        {
            decimal tMin;

            List<decimal> tList = new List<decimal>();

            #region PL
            //PL
            if (SupportPL)
            {
                //PL1
                if (XTUInfo.TuningControls.Find(x => x.Id == 48) != null)
                {
                    tMin = XTUInfo.TuningControls.Find(x => x.Id == 48).ActiveValue;
                    // "#.000" drops a leading zero, so 0.5 would show as ".500", while 45 shows as
                    // "45.000". The PL2 line below uses "#0.000", which keeps the zero.
                    comboBox_CPUPL1Minc.Text = tMin.ToString("#.000");
                }

                //PL1 T
                if (XTUInfo.TuningControls.Find(x => x.Id == 66) != null)
                {
                    tMin = XTUInfo.TuningControls.Find(x => x.Id == 66).ActiveValue;
                    comboBox_CPUPLTMinc.Text = tMin.ToString();
                }

                //PL2
                if (XTUInfo.TuningControls.Find(x => x.Id == 49) != null)
                {
                    if (XTUInfo.TuningControls.Find(x => x.Id == 47) != null)
                    {
                        tMin = XTUInfo.TuningControls.Find(x => x.Id == 47).ActiveValue;
                        comboBox_CPUPL2Minc.Text = tMin.ToString("#0.000");
                    }
                }
            }
            #endregion

            #region Voltage
            //CPUVR
            if (XTUInfo.TuningControls.Find(x => x.Id == 102) != null && SupportVR)
            {
                tMin = XTUInfo.TuningControls.Find(x => x.Id == 102).ActiveValue;
                // That string is decimal.MaxValue. An active value equal to it ticks the VR Auto
                // box instead of showing a number.
                if (tMin.ToString() == "79228162514264337593543950335")
                {
                    check_VRAuto.IsChecked = true;
                }
                else
                {
                    comboBox_CPUVRMinc.Text = tMin.ToString("#0.00");
                }
            }

            // A non-zero value for Id 2 selects override mode and shows both override fields. A
            // zero value selects adaptive mode and shows only the adaptive offset. In both cases
            // the value for Id 34 goes into both offset combo boxes as the selected item.
            if (SupportVoltage && XTUInfo.TuningControls.Find(x => x.Id == 2) != null && XTUInfo.TuningControls.Find(x => x.Id == 34) != null)
            {
                //CPU Voltage
                if (XTUInfo.TuningControls.Find(x => x.Id == 2).ActiveValue != 0)
                {
                    BTN_CPUOverride.IsChecked = true;
                    CPUAdaptive_value.Visibility = Visibility.Hidden;
                    CPUoverride_override_value.Visibility = Visibility.Visible;
                    CPUoverrid_offset_value.Visibility = Visibility.Visible;
                }
                else
                {
                    BTN_CPUAdaptive.IsChecked = true;
                    CPUAdaptive_value.Visibility = Visibility.Visible;
                    CPUoverride_override_value.Visibility = Visibility.Hidden;
                    CPUoverrid_offset_value.Visibility = Visibility.Hidden;
                }

                tMin = XTUInfo.TuningControls.Find(x => x.Id == 34).ActiveValue;
                comboBox_CPUAdaptive.SelectedItem = tMin;
                comboBox_CPUoverrid_offset.SelectedItem = tMin;
                tMin = XTUInfo.TuningControls.Find(x => x.Id == 2).ActiveValue;
                // When the override value is zero, the override box shows a default of "1.250"
                // instead of "0".
                if (tMin == 0) comboBox_CPUoverride_override.Text = "1.250"; else comboBox_CPUoverride_override.Text = tMin.ToString("#.000");
            }

            #endregion

            #region Ratio OC
            //0x1D
            if (XTUInfo.TuningControls.Find(x => x.Id == 29) != null)
            {
                tMin = XTUInfo.TuningControls.Find(x => x.Id == 29).ActiveValue;
                comboBox_CPURatioMinc1.Text = tMin.ToString();
            }

            //0x4C
            if (XTUInfo.TuningControls.Find(x => x.Id == 76) != null)
            {
                tMin = XTUInfo.TuningControls.Find(x => x.Id == 76).ActiveValue;
                comboBox_CPUCRatioMinc.Text = tMin.ToString();
            }

            //0x1E
            if (XTUInfo.TuningControls.Find(x => x.Id == 30) != null)
            {
                tMin = XTUInfo.TuningControls.Find(x => x.Id == 30).ActiveValue;
                comboBox_CPURatioMinc2.Text = tMin.ToString();
            }

            //0x1F
            if (XTUInfo.TuningControls.Find(x => x.Id == 31) != null)
            {
                tMin = XTUInfo.TuningControls.Find(x => x.Id == 31).ActiveValue;
                comboBox_CPURatioMinc3.Text = tMin.ToString();
            }

            //0x20
            if (XTUInfo.TuningControls.Find(x => x.Id == 32) != null)
            {
                tMin = XTUInfo.TuningControls.Find(x => x.Id == 32).ActiveValue;
                comboBox_CPURatioMinc4.Text = tMin.ToString();
            }

            //0x2A
            if (XTUInfo.TuningControls.Find(x => x.Id == 42) != null)
            {
                tMin = XTUInfo.TuningControls.Find(x => x.Id == 42).ActiveValue;
                comboBox_CPURatioMinc5.Text = tMin.ToString();
            }

            //0x2B
            if (XTUInfo.TuningControls.Find(x => x.Id == 43) != null)
            {
                tMin = XTUInfo.TuningControls.Find(x => x.Id == 43).ActiveValue;
                comboBox_CPURatioMinc6.Text = tMin.ToString();
            }

            //0x60
            if (XTUInfo.TuningControls.Find(x => x.Id == 96) != null)
            {
                tMin = XTUInfo.TuningControls.Find(x => x.Id == 96).ActiveValue;
                comboBox_CPURatioMinc7.Text = tMin.ToString();
            }

            //0x61
            if (XTUInfo.TuningControls.Find(x => x.Id == 97) != null)
            {
                tMin = XTUInfo.TuningControls.Find(x => x.Id == 97).ActiveValue;
                comboBox_CPURatioMinc8.Text = tMin.ToString();
            }
            #endregion

        }

        #region Tab

        /// <summary>
        /// Each tab handler makes its own settings panel visible and hides the other three, so
        /// exactly one panel is shown at a time.
        /// </summary>
        private void RBTN_GPU_Checked(object sender, RoutedEventArgs e)
        {
            Setting_GPU.Visibility = Visibility.Visible;
            Setting_MEM.Visibility = Visibility.Hidden;
            Setting_CPU.Visibility = Visibility.Hidden;
            Setting_FAN.Visibility = Visibility.Hidden;
        }

        private void RBTN_FAN_Checked(object sender, RoutedEventArgs e)
        {
            Setting_GPU.Visibility = Visibility.Hidden;
            Setting_MEM.Visibility = Visibility.Hidden;
            Setting_CPU.Visibility = Visibility.Hidden;
            Setting_FAN.Visibility = Visibility.Visible;
        }

        private void RBTN_MEM_Checked(object sender, RoutedEventArgs e)
        {
            Setting_GPU.Visibility = Visibility.Hidden;
            Setting_MEM.Visibility = Visibility.Visible;
            Setting_CPU.Visibility = Visibility.Hidden;
            Setting_FAN.Visibility = Visibility.Hidden;
        }

        private void RBTN_CPU_Checked(object sender, RoutedEventArgs e)
        {
            Setting_GPU.Visibility = Visibility.Hidden;
            Setting_MEM.Visibility = Visibility.Hidden;
            Setting_CPU.Visibility = Visibility.Visible;
            Setting_FAN.Visibility = Visibility.Hidden;
        }

        #endregion

        #region Timer

        /// <summary>
        /// The DispatcherTimer already runs this on the UI thread. BeginInvoke queues the work, so
        /// the queued action reads SystemMonitor_Readcount only after the toggle below has run. A
        /// tick that starts at 0 therefore does the fan read, and the next one does the NVIDIA and
        /// WMI reads.
        /// </summary>
        private void SystemMonitor_timer_Tick(object sender, EventArgs e)
        {
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                if (SystemMonitor_Readcount == 0)
                {
                    Read_NVIDIA_Data();
                    Global.RW_REG.UpdateWMI12();
                }
                else if (SystemMonitor_Readcount == 1)
                {
                    Read_FAN_Data();
                }
            }));

            if (SystemMonitor_Readcount == 1) SystemMonitor_Readcount = 0; else SystemMonitor_Readcount++;

            // A full garbage collection is forced on every tick, so each second does both the
            // reads and a GC pass.
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Queued like the monitor tick, so it reads the same counter after the toggle. The CPU
        /// read therefore happens on the same ticks as the NVIDIA/WMI read.
        /// </summary>
        private void XTU_timer_Tick(object sender, EventArgs e)
        {
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                if (SystemMonitor_Readcount == 0)
                {
                    Read_CPU_Data();
                }
            }));

            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        #endregion

        #region NVIDIA

        /// <summary>
        /// Starts the GPU API, and a return of 0 means it succeeded. The name is read as a UTF-16
        /// string from the returned pointer. Base and boost clocks are read only when there are one
        /// or two GPUs and selecting GPU 0 also returns 0. With one GPU the second GPU button is
        /// hidden, and with more than two only the name is shown.
        /// </summary>
        void Init_NVIDIA()
        {
            int initResult = InitGPU_API();
            if (initResult == 0)
            {
                RBTN_GPU1.IsChecked = true;
                string gpuName = Marshal.PtrToStringUni(Get_GPU_name());
                GPU_NAME_Value.Text = "NVIDIA " + gpuName;

                int gpuCount = Get_GPU_TotalNumber();
                if (gpuCount <= 2)
                {
                    if (gpuCount == 1) RBTN_GPU2.Visibility = Visibility.Hidden;

                    if (Set_GPU_Number(0) == 0)
                    {
                        // Read_NVIDIA_Data later parses GPU_BASE_Value.Text back into an integer
                        // to scale the core-clock gauge.
                        GPU_BASE_Value.Text = Get_GPU_Base_Clock().ToString();
                        GPU_BOOST_Value.Text = Get_GPU_Boost_Clock().ToString();
                        Read_NVIDIA_Data();
                    }
                }
            }
        }

        /// <summary>
        /// Runs only when Check_GPU_VRAM_Clock passes, and reads the GPU picked by RBTN_GPU1 or
        /// RBTN_GPU2. A temperature of exactly 20 is treated as the GPU being off: the core value
        /// shows "OFF" and the gauge and VRAM clock are set to 0.
        /// </summary>
        void Read_NVIDIA_Data()
        {
            if (Check_GPU_VRAM_Clock())
            {
                int gpuTemp = 0;
                if (RBTN_GPU1.IsChecked == true) gpuTemp = Global.RW_REG.GpuTemp(0);
                else if (RBTN_GPU2.IsChecked == true) gpuTemp = Global.RW_REG.GpuTemp(1);

                bool gpuOff = gpuTemp == 20;

                Current_GPU_clock = Get_GPU_Graphics_Clock();
                if (OLD_GPU_clock != Current_GPU_clock)
                {
                    // Integer division. For example, a clock of 1500 against an old value of 1310
                    // gives 190 / 19 = 10.
                    Current_GPU_clock_offset = (Current_GPU_clock - OLD_GPU_clock) / 19;

                    if (gpuOff) GPU_Core_Value.Text = "OFF"; else GPU_Core_Value.Text = Current_GPU_clock.ToString();

                    if (gpuOff) UC_GPUCoreClock.core_clock(0);
                    else if (Current_GPU_clock <= 139) UC_GPUCoreClock.core_clock(3);
                    else
                    {
                        int baseClock = Convert.ToInt32(GPU_BASE_Value.Text);
                        if (baseClock != 0)
                        {
                            int clockLevel = Current_GPU_clock / (baseClock / 20) + 3;
                            UC_GPUCoreClock.core_clock(clockLevel);
                        }
                    }
                }

                if (gpuOff) UpdateUI_VRAM_Clock(0); else UpdateUI_VRAM_Clock(Get_GPU_Memory_Clock());
                UpdateUI_GPUUtiliztion(Get_GPU_Util());
            }

            // Temperature is read again here and shown even when the VRAM check fails, so this
            // reading keeps updating on its own.
            if (RBTN_GPU1.IsChecked == true) UpdateUI_GPUTemp(Global.RW_REG.GpuTemp(0));
            else if (RBTN_GPU2.IsChecked == true) UpdateUI_GPUTemp(Global.RW_REG.GpuTemp(1));

            // Only the first visible R_mem element is redrawn. Once one is found, the else-if
            // chain stops.
            if (R_mem1.Visibility == Visibility.Visible) R_mem1.InvalidateVisual();
            else if (R_mem2.Visibility == Visibility.Visible) R_mem2.InvalidateVisual();
            else if (R_mem3.Visibility == Visibility.Visible) R_mem3.InvalidateVisual();
            else if (R_mem4.Visibility == Visibility.Visible) R_mem4.InvalidateVisual();
            else if (R_mem5.Visibility == Visibility.Visible) R_mem5.InvalidateVisual();
        }

        #endregion

    }
}
