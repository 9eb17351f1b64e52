/*
 * Runs a hardware monitor page: it sets translated captions and skin colours, switches between
 * fan, CPU, memory and GPU setting panels, and polls sensors on one shared one-second dispatcher
 * timer. Init_SystemMonitor_UI configures that timer and its main handler, InitCPUXTU attaches a
 * second CPU handler, and Open_UI and Close_UI start and stop polling. The counter
 * SystemMonitor_Readcount alternates across ticks, so GPU and CPU readings share one tick and fan
 * readings take the next. GPU clock offsets are picked with paired combo boxes and sliders kept in
 * step by list index. Resetting them reports the combined overclock state to the tray through
 * Update_FanAuto_Status.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Threading;
using Microsoft.Win32;
using System.Runtime.InteropServices;
using System.Diagnostics.Eventing.Reader;
using CC;
using System.Linq.Expressions;
using System.Security.Permissions;
using System.Runtime.InteropServices.ComTypes;
using System.Security.Cryptography;
using static CC.Page_OSD;
using System.ServiceProcess;

namespace CC
{
    /// <summary>
    /// Page_system_monitor.xaml 的互動邏輯
    /// </summary>
    public partial class Page_system_monitor : System.Windows.Controls.UserControl
    {

        /// <summary>
        /// Both tick handlers hang off this one timer, so starting or stopping it in Open_UI and
        /// Close_UI controls all polling on the page.
        /// </summary>
        readonly DispatcherTimer SystemMonitor_timer = new DispatcherTimer();
        readonly DispatcherTimer check_XTU_Service = new DispatcherTimer();

        List<decimal> ratio_SupportList = new List<decimal>();

        public Page_system_monitor()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Loads CPU and memory tuning data and hooks CPU polling onto the shared timer. Each call
        /// adds one more Tick subscription, so calling it twice makes every CPU reading happen
        /// twice per tick.
        /// </summary>
        public void InitCPUXTU()
        {
            // Init_CPU runs whether or not CPU overclocking is supported; only the OEM flag reads
            // below depend on that support bit.
            Init_CPU();
            if (Global.support_bit.OC_CPU)
            {
                // Each OEM flag turns its feature on only when the ini value is exactly "1". Any
                // other value, including a missing one, leaves the flag as it already was.
                if (Global.RW_ini.Read_OEM("CPUFunction", "VR") == "1")
                {
                    SupportVR = true;
                }
                if (Global.RW_ini.Read_OEM("CPUFunction", "Voltage") == "1")
                {
                    SupportVoltage = true;
                }
                if (Global.RW_ini.Read_OEM("CPUFunction", "PL") == "1")
                {
                    SupportPL = true;
                }
                Read_XTU_SetINFO();
            }

            // This reads the shared OC_MEM bit, which Init_SystemMonitor_UI may rewrite from the
            // ini. Whether profiles load therefore depends on which of the two init methods runs
            // first.
            if (Global.support_bit.OC_MEM)
            {
                Lade_DIMM_profile_value();
            }
            SL_Init = true;
            // CPU reads start only after Open_UI starts the timer, because this handler does
            // nothing until the timer ticks.
            SystemMonitor_timer.Tick += new EventHandler(XTU_timer_Tick);
        }

        /// <summary>
        /// Builds the page: it selects the fan panel, sets up the timer and dialog events, removes
        /// page buttons for features that aren't supported, then applies captions and colours. A
        /// button removed from SP_SetPageBTN stays removed for the life of the control.
        /// </summary>
        public void Init_SystemMonitor_UI()
        {
            // Checking this radio button raises RBTN_FAN_Checked, which makes the fan panel the
            // visible one.
            RBTN_FAN.IsChecked = true;
            SystemMonitor_timer.Interval = TimeSpan.FromMilliseconds(1000);
            // This handler and XTU_timer_Tick share the timer. Attaching it a second time would
            // advance the read counter twice per tick.
            SystemMonitor_timer.Tick += new EventHandler(SystemMonitor_timer_Tick);
            UC_DialogBox.CancelEvent += new CC.UControl.UserControl_DialogBox.CancelHandler(UC_DialogBox_CancelEvent);
            UC_DialogBox.OKEvent += new CC.UControl.UserControl_DialogBox.OKHandler(UC_DialogBox_OKEvent);
            Init_Fan_Set_UI();
            Init_NVIDIA();
            // Without GPU overclock support the GPU page button is dropped and Init_NVIDIA_OC is
            // skipped, so its combo boxes and sliders stay empty.
            if (Global.support_bit.OC_GPU == false)
            {
                SP_SetPageBTN.Children.Remove(SP_RBTN_GPU);

            }else
            {
                Init_NVIDIA_OC();
            }
            

            if (Global.support_bit.OC_CPU == false)
            {
                SP_SetPageBTN.Children.Remove(SP_RBTN_CPU);
            }
            // The SupportMEMSetting ini entry overrides the shared memory support bit. "0" forces
            // it off and removes the button, "1" forces it on, and any other value keeps the
            // existing bit.
            string check_OC_MEM = Global.RW_ini.Read_OEM("ControlCenter", "SupportMEMSetting");
            if (check_OC_MEM == "0")
            {
                Global.support_bit.OC_MEM = false;
                SP_SetPageBTN.Children.Remove(SP_RBTN_MEM);
            }
            else if (check_OC_MEM == "1")
            {
                Global.support_bit.OC_MEM = true;
            }
            else
            {
                if(Global.support_bit.OC_MEM==false)
                {
                    SP_SetPageBTN.Children.Remove(SP_RBTN_MEM);
                }
            }

            // When SupportMaxqFan is set, RB_FAN_max is moved to a fixed margin and RB_FAN_Maxq is
            // shown. Otherwise the Maxq option is hidden but still takes up layout space.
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
        /// Sets the GPU info text colour from three OEM ini channels. Convert.ToByte throws on text
        /// that isn't a whole number from 0 to 255 (for example "300"), and the empty catch then
        /// leaves the foreground unchanged.
        /// </summary>
        private void LoadGPUSkinColor()
        {
            try
            {
                byte r = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "GPUSkinColorR"));
                byte g = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "GPUSkinColorG"));
                byte b = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "GPUSkinColorB"));

                SolidColorBrush myBrush_SkinsColor = new SolidColorBrush(Color.FromArgb(255, r, g, b));

                info_GPU.Foreground = myBrush_SkinsColor;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Works like LoadGPUSkinColor, but a bad channel value makes the CPU text fall back to the
        /// tab background fill. Change_CPUSkinColor records that fallback so Open_UI copies the
        /// fill again on each opening.
        /// </summary>
        private void LoadCPUSkinColor()
        {
            try
            {
                byte r = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "CPUSkinColorR"));
                byte g = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "CPUSkinColorG"));
                byte b = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "CPUSkinColorB"));

                SolidColorBrush myBrush_SkinsColor = new SolidColorBrush(Color.FromArgb(255, r, g, b));

                info_CPU.Foreground = myBrush_SkinsColor;
            }
            catch
            {
                Change_CPUSkinColor = true;
                info_CPU.Foreground = bg_system_setting_tab.Fill;
            }
        }

        /// <summary>
        /// Captions take whatever Translation returns at the moment this runs. Nothing here
        /// refreshes them later.
        /// </summary>
        private void LoadMultiLang()
        {
            T_temp.Text = Global.MultiLang.Translation("_Temperature");
            F_speed.Text = Global.MultiLang.Translation("_FanSpeed");
            T_temp1.Text = Global.MultiLang.Translation("_Temperature");
            F_speed2.Text = Global.MultiLang.Translation("_FanSpeed");
            T_Utilization.Text = Global.MultiLang.Translation("_Utilization");
            T_CPU_util.Text = Global.MultiLang.Translation("_Utilization");
            T_GPU_BOOST.Text = Global.MultiLang.Translation("_CoreBoost");
            T_GPU_BASE.Text = Global.MultiLang.Translation("_CoreBase");
            T_VRAM.Text = Global.MultiLang.Translation("_VRamClock");
            T_RAM.Text = Global.MultiLang.Translation("_MemoryClock");
            T_CPU_TurboMax.Text = Global.MultiLang.Translation("_TurboMax");
            T_CPU_TurboMin.Text = Global.MultiLang.Translation("_CoreBase");
            T_RAM_Size_Copy.Text = Global.MultiLang.Translation("_MemoryUsage");
            T_RAM_Size.Text = Global.MultiLang.Translation("_TotalMemorySize");
            T_CPU_voltage.Text = Global.MultiLang.Translation("_CPUVoltage");
            RBTN_FAN.Content = Global.MultiLang.Translation("_Fan");
            RBTN_CPU.Content = Global.MultiLang.Translation("_CPU");
            RBTN_MEM.Content = Global.MultiLang.Translation("_Memory");
            RBTN_GPU.Content = Global.MultiLang.Translation("_GPU");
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
            T_CPUSET.Text = Global.MultiLang.Translation("_CPUSetting");
            BTN_Reset_CPUOC.Content = Global.MultiLang.Translation("_Default");
            BTN_SAVE_CPUOC.Content = Global.MultiLang.Translation("_Save");

            // CPU tuning captions: per-core ratio rows, cache ratio, power limits, voltage modes
            // and VR limit.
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
            
            // Memory and GPU tuning panel captions. The second set of GPU increment labels belongs
            // to the two-GPU layout.
            T_MEMSET.Text = Global.MultiLang.Translation("_MemorySetting");
            t_DIMMprofile.Text = Global.MultiLang.Translation("_DIMMProfile");
            BTN_SAVE_MemoryOC.Content = Global.MultiLang.Translation("_Save");
            RB_MEM_Default.Content = Global.MultiLang.Translation("_Default");
            RB_MEM_Custom.Content = Global.MultiLang.Translation("_Custom");

            T_GPUSET.Text = Global.MultiLang.Translation("_GPUSetting");
            T_GPU_CoreINC.Text = Global.MultiLang.Translation("_CoreIncrement");
            T_GPU_MemINC.Text = Global.MultiLang.Translation("_MemoryIncrement");
            T_GPU_CoreINC1.Text = Global.MultiLang.Translation("_CoreIncrement");
            T_GPU_MemINC1.Text = Global.MultiLang.Translation("_MemoryIncrement");
            BTN_Reset_GPUOC.Content = Global.MultiLang.Translation("_Default");
            BTN_SAVE_GPUOC.Content = Global.MultiLang.Translation("_Save");
        }

        /// <summary>
        /// Shows the page, notifies the tray, starts polling, and sets the fan-mode radio button
        /// from the stored fan mode.
        /// </summary>
        public void Open_UI()
        {
            // Reapplies the fallback CPU colour chosen by LoadCPUSkinColor whenever the custom
            // colour could not be read.
            if (Change_CPUSkinColor)
            {
                info_CPU.Foreground = bg_system_setting_tab.Fill;
            }
            Global.garnelia_msg.SendToHKTray(HotKeys.OpenSystemMonitorTab);
            SystemMonitor_timer.Start();
            page_system_monitor.Visibility = Visibility.Visible;

            // Fan mode mapping: 1 selects maximum, 5 selects Maxq, 6 selects custom, and anything
            // else selects automatic and re-runs Init_Fan_Set_UI. For example, FanMode() returning
            // 5 checks RB_FAN_Maxq.
            if (Global.RW_REG.FanMode() == 1)
            {
                RB_FAN_max.IsChecked = true;
            }    
            else if (Global.RW_REG.FanMode() == 5)
            {
                RB_FAN_Maxq.IsChecked = true;
            }
            else if(Global.RW_REG.FanMode() == 6)
            {
                RB_FAN_custom.IsChecked = true;
            } 
            else
            {
                RB_FAN_auto.IsChecked = true;
                Init_Fan_Set_UI();
            }
        }

        /// <summary>
        /// Stops all polling and hides the page. The fan gauges are zeroed so the next opening
        /// starts from 0 instead of showing the last readings.
        /// </summary>
        public void Close_UI()
        {
            Global.garnelia_msg.SendToHKTray(HotKeys.CloseSystemMonitorTab);

            SystemMonitor_timer.Stop();
            page_system_monitor.Visibility = Visibility.Hidden;
            UC_FAN_GPU.Value = 0;
            UC_FAN_CPU.Value = 0;
            // Forces a full collection and waits for finalizers before returning.
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Each of the four page radio buttons shows its own settings panel and hides the other
        /// three, so exactly one panel is visible after any of them fires.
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


        /// <summary>
        /// Advances the shared read counter between 0 and 1 on each tick so the GPU and fan reads
        /// alternate.
        /// </summary>
        private void SystemMonitor_timer_Tick(object sender, EventArgs e)
        {
            // The queued action runs only after this handler returns, so it sees the counter
            // already advanced below. A tick entered with 0 leaves 1 and reads fans; the next tick
            // leaves 0 and reads GPU data.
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
            // The counter only ever takes the values 0 and 1 here: 1 wraps to 0, and any other
            // value is incremented.
            if (SystemMonitor_Readcount == 1)
            {
                SystemMonitor_Readcount = 0;
            }
            else
            {
                SystemMonitor_Readcount++;
            }
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Queues a CPU read for ticks on which the shared counter is 0. Because the queued action
        /// runs after every Tick handler has returned, it sees the value set by
        /// SystemMonitor_timer_Tick whichever was attached first. CPU reads therefore land on the
        /// same ticks as GPU reads.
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
        /// <summary>
        /// The GPU is set up only when InitGPU_API returns 0. Only one or two GPUs are handled;
        /// with more than two, nothing past the name is filled in.
        /// </summary>
        private void Init_NVIDIA()
        {
            if (InitGPU_API() == 0)
            {
                RBTN_GPU1.IsChecked = true;
                // Marshal.PtrToStringUni reads a null-terminated UTF-16 string from the returned
                // pointer.
                string gpu_name = Marshal.PtrToStringUni(Get_GPU_name());
                GPU_NAME_Value.Text = "NVIDIA " + gpu_name;
                int gpu_total_number = Get_GPU_TotalNumber();

                if (gpu_total_number <= 2)
                {
                    if (gpu_total_number== 1)
                    {
                        RBTN_GPU2.Visibility = Visibility.Hidden;
                    }
                    // GPU 0 is selected before the clocks are read. GPU_BASE_Value's text is later
                    // parsed back as the base clock by Read_NVIDIA_Data.
                    if (Set_GPU_Number(0)==0)
                    {
                        GPU_BASE_Value.Text = Get_GPU_Base_Clock().ToString();
                        GPU_BOOST_Value.Text = Get_GPU_Boost_Clock().ToString();
                        Read_NVIDIA_Data();
                    }
                }
            }
        }
        /// <summary>
        /// Updates the GPU gauges for whichever GPU radio button is checked. The clock, VRAM and
        /// utilization parts run only when Check_GPU_VRAM_Clock is true, while temperature and the
        /// memory bar redraw run on every call.
        /// </summary>
        private void Read_NVIDIA_Data()
        {
            if (Check_GPU_VRAM_Clock())
            {
                int gpu_temp_new = 0;
                if (RBTN_GPU1.IsChecked == true)
                {
                    gpu_temp_new = Global.RW_REG.GpuTemp(0);
                }
                else if (RBTN_GPU2.IsChecked == true)
                {
                    gpu_temp_new = Global.RW_REG.GpuTemp(1);
                }
                   
                // The code treats a temperature reading of exactly 20 as the GPU being off. It
                // then shows "OFF" and drives the gauges to zero. With neither GPU radio button
                // checked, the reading stays 0 and counts as on.
                bool gpu_off = (gpu_temp_new == 20);
                    Current_GPU_clock = Get_GPU_Graphics_Clock();
                    // The core display and gauge change only when the clock differs from
                    // OLD_GPU_clock.
                    if (OLD_GPU_clock != Current_GPU_clock)
                    {
                        // Integer division over 19 steps, for example going from 1310 to 1500
                        // gives (190)/19 = 10.
                        Current_GPU_clock_offset = (Current_GPU_clock - OLD_GPU_clock) / 19;
                        if (gpu_off)
                        {
                            GPU_Core_Value.Text = "OFF";
                        }
                        else
                        {
                            GPU_Core_Value.Text = Current_GPU_clock.ToString();
                        }

                        // Gauge level: 0 when off, 3 at or below 139, otherwise clock/(base/20)+3
                        // in integer steps.
                        if (gpu_off)
                        {
                            UC_GPUCoreClock.core_clock(0);
                        }
                        else if (Current_GPU_clock <= 139)
                        {
                            UC_GPUCoreClock.core_clock(3);
                        }
                        else
                        {
                            int gpu_base = Convert.ToInt32(GPU_BASE_Value.Text);
                            if (gpu_base != 0)
                            {
                                // For example, base 1200 gives 1200/20 = 60, so a clock of 1500
                                // gives 1500/60 + 3 = 28.
                                int core_clock_value = (Current_GPU_clock / (gpu_base / 20)) + 3;
                                UC_GPUCoreClock.core_clock(core_clock_value);
                            }
                        }
                    }

                    // The VRAM clock is refreshed whether or not the core clock changed. A reading
                    // of 0 hides every memory bar.
                    if (gpu_off)
                    {
                        UpdateUI_VRAM_Clock(0);
                    }
                    else
                    {
                        UpdateUI_VRAM_Clock(Get_GPU_Memory_Clock());
                    }
                
                UpdateUI_GPUUtiliztion(Get_GPU_Util());
            }

            if (RBTN_GPU1.IsChecked == true)
            {
                UpdateUI_GPUTemp(Global.RW_REG.GpuTemp(0));
            }
            else if (RBTN_GPU2.IsChecked == true)
            {
                UpdateUI_GPUTemp(Global.RW_REG.GpuTemp(1));
            }

            // UpdateUI_VRAM_Clock leaves at most one memory bar visible, so this redraws only that
            // bar.
            if (R_mem1.Visibility == Visibility.Visible)
            {
                R_mem1.InvalidateVisual();
            }
            else if (R_mem2.Visibility == Visibility.Visible)
            {
                R_mem2.InvalidateVisual();
            }
            else if (R_mem3.Visibility == Visibility.Visible)
            {
                R_mem3.InvalidateVisual();
            }
            else if (R_mem4.Visibility == Visibility.Visible)
            {
                R_mem4.InvalidateVisual();
            }
            else if (R_mem5.Visibility == Visibility.Visible)
            {
                R_mem5.InvalidateVisual();
            }
        }

        /// <summary>
        /// Fills the core and VRAM offset pickers with values from MIN to MAX in steps of 5. The
        /// slider's position is the index into that list, so its Maximum is Count-1.
        /// </summary>
        private void Init_NVIDIA_OC()
        {
            List<decimal> Minc_SupportList = new List<decimal>();
            // For example, MIN -100 and MAX 100 give 41 entries and slider Maximum 40, while MIN 0
            // and MAX 12 give 0, 5 and 10. If MIN is above MAX the list is empty and indexing [0]
            // below throws ArgumentOutOfRangeException.
            for (int i = Global.RW_REG.GPU_CoreINC_MIN(); i <= Global.RW_REG.GPU_CoreINC_MAX(); i += 5)
            {
                Minc_SupportList.Add(i);
            }
            slider_CoreInc.Maximum = Minc_SupportList.Count - 1;

            T_CoreIncMin.Text = Minc_SupportList[0].ToString();
            T_CoreIncMax.Text = Minc_SupportList[Minc_SupportList.Count - 1].ToString();

            comboBox_GPUMinc.ItemsSource = Minc_SupportList;
            comboBox_GPUMinc.Text = Get_GPU_Overclock_range().ToString();

            List<decimal> VRAMinc_SupportList = new List<decimal>();
            for (int i = Global.RW_REG.GPU_VRAMINC_MIN(); i <= Global.RW_REG.GPU_VRAMINC_MAX(); i += 5)
            {
                VRAMinc_SupportList.Add(i);
            }
            slider_VRAMInc.Maximum = VRAMinc_SupportList.Count - 1;

            T_MEMIncMin.Text = VRAMinc_SupportList[0].ToString();
            T_MEMIncMax.Text = VRAMinc_SupportList[VRAMinc_SupportList.Count - 1].ToString();

            comboBox_VRAMinc.ItemsSource = VRAMinc_SupportList;
            comboBox_VRAMinc.Text = Get_Memory_range().ToString();
            // The second GPU gets its own lists. Its present offsets are read after
            // Set_GPU_Number(1), and the selection is then returned to GPU 0 so later reads go to
            // the first GPU again.
            if (Get_GPU_TotalNumber() > 1)
            {
                List<decimal> GPU1_Minc_SupportList = new List<decimal>();
                for (int i = Global.RW_REG.GPU_CoreINC_MIN(); i <= Global.RW_REG.GPU_CoreINC_MAX(); i += 5)
                {
                    GPU1_Minc_SupportList.Add(i);
                }
                slider_CoreInc1.Maximum = GPU1_Minc_SupportList.Count - 1;

                T_CoreIncMin1.Text = GPU1_Minc_SupportList[0].ToString();
                T_CoreIncMax1.Text = GPU1_Minc_SupportList[GPU1_Minc_SupportList.Count - 1].ToString();

                comboBox_GPUMinc1.ItemsSource = GPU1_Minc_SupportList;
                Set_GPU_Number(1);
                comboBox_GPUMinc1.Text = Get_GPU_Overclock_range().ToString();

                List<decimal> GPU1_VRAMinc_SupportList = new List<decimal>();
                for (int i = Global.RW_REG.GPU_VRAMINC_MIN(); i <= Global.RW_REG.GPU_VRAMINC_MAX(); i += 5)
                {
                    GPU1_VRAMinc_SupportList.Add(i);
                }
                slider_VRAMInc1.Maximum = GPU1_VRAMinc_SupportList.Count - 1;

                T_MEMIncMin1.Text = GPU1_VRAMinc_SupportList[0].ToString();
                T_MEMIncMax1.Text = GPU1_VRAMinc_SupportList[GPU1_VRAMinc_SupportList.Count - 1].ToString();

                comboBox_VRAMinc1.ItemsSource = GPU1_VRAMinc_SupportList;
                comboBox_VRAMinc1.Text = Get_Memory_range().ToString();
                Set_GPU_Number(0);
                // With two GPUs the single-GPU panel SP_G0 is removed, and with one the two-GPU
                // panel SP_G2 is removed.
                SP_GPUOC.Children.Remove(SP_G0);
            }
            else
            {
                SP_GPUOC.Children.Remove(SP_G2);
            }
            // Filling the controls above can raise slider ValueChanged, which enables Save.
            // Disabling it last starts the page with Save off.
            BTN_SAVE_GPUOC.IsEnabled = false;
        }

        private void UpdateUI_GPUCoreClock()
        {
            int core_new = Convert.ToInt16(GPU_Core_Value.Text) + Current_GPU_clock_offset;
            if(core_new < Current_GPU_clock && Current_GPU_clock_offset < 0 || core_new > Current_GPU_clock && Current_GPU_clock_offset >0)
            {
                GPU_Core_Value.Text = Current_GPU_clock.ToString();
            }
            else
            {
                GPU_Core_Value.Text = core_new.ToString();
            }
            
            if (SystemMonitor_Readcount == 19)
            {
                GPU_Core_Value.Text = Current_GPU_clock.ToString();
                OLD_GPU_clock = Current_GPU_clock;
            }
        }

        /// <summary>
        /// Moves the temperature needle as temp*1.8+135 degrees, so 50 gives 225 and 100 gives 315.
        /// It returns early when the shown text already equals the new value. After "OFF" is shown,
        /// another reading of 20 no longer matches the text and redraws again.
        /// </summary>
        private void UpdateUI_GPUTemp(int GPU_Temp_new)
        {
            if (GPUTemp_value.Text == GPU_Temp_new.ToString())
            {
                return;
            }
            var gpu_off = (GPU_Temp_new == 20);
            RotateTransform showDegrees = new RotateTransform((GPU_Temp_new * 1.8) + 135);
            GPUTemp_needle_layer1.RenderTransform = showDegrees;
            GPUTemp_needle_layer2.RenderTransform = showDegrees;
            if (gpu_off)
            {
                GPUTemp_value.Text = "OFF";
            }
            else
            {
                GPUTemp_value.Text = GPU_Temp_new.ToString();
            }
            

        }

        /// <summary>
        /// Bar width is util*3.72, so 100 gives 372 and 50 gives 186. It returns early when the
        /// value is unchanged.
        /// </summary>
        private void UpdateUI_GPUUtiliztion(int util)
        {
            if(GPU_util_value.Text == util.ToString())
            {
                return;
            }
            gpu_unilization_layer3.Width = util * 3.72;
            GPU_util_value.Text = util.ToString();
        }

        /// <summary>
        /// Picks which one of five bars to show for the VRAM clock. 0 shows none, up to 405 shows
        /// bar 1, and up to 810 shows bar 2. Below Get_Memory_OC_max shows bar 3, less than 10 at
        /// or above it shows bar 4, and the rest show bar 5. With a maximum of 7000: 6990 shows bar
        /// 3, 7005 shows bar 4 and 7020 shows bar 5.
        /// </summary>
        private void UpdateUI_VRAM_Clock(int clock)
        {
            if(VRAMClock_Value.Text == clock.ToString())
            {
                return;
            }
            R_mem1.Visibility = Visibility.Hidden;
            R_mem2.Visibility = Visibility.Hidden;
            R_mem3.Visibility = Visibility.Hidden;
            R_mem4.Visibility = Visibility.Hidden;
            R_mem5.Visibility = Visibility.Hidden;
            if (clock != 0)
            {
                if (clock <= 405)
                {
                    R_mem1.Visibility = Visibility.Visible;
                } 
                else if (clock <= 810)
                {
                    R_mem2.Visibility = Visibility.Visible;
                }
                else if (clock < Get_Memory_OC_max())
                {
                    R_mem3.Visibility = Visibility.Visible;
                }
                else if (clock - Get_Memory_OC_max() < 10)
                {
                    R_mem4.Visibility = Visibility.Visible;
                }
                else
                {
                    R_mem5.Visibility = Visibility.Visible;
                }
            }
            VRAMClock_Value.Text = clock.ToString();
        }

        /// <summary>
        /// Each combo box and slider pair mirror one another by index. The echo stops because
        /// setting an equal SelectedIndex or Value raises no further change event.
        /// </summary>
        private void comboBox_GPUMinc_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            slider_CoreInc.Value = comboBox_GPUMinc.SelectedIndex;
        }

        /// <summary>
        /// Any slider change enables Save, including one caused by a combo box selection.
        /// </summary>
        private void slider_CoreInc_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_GPUMinc.SelectedIndex = (int)slider_CoreInc.Value;
            BTN_SAVE_GPUOC.IsEnabled = true;
        }

        private void comboBox_VRAMinc_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            slider_VRAMInc.Value = comboBox_VRAMinc.SelectedIndex;
        }

        private void slider_VRAMInc_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_VRAMinc.SelectedIndex = (int)slider_VRAMInc.Value;
            BTN_SAVE_GPUOC.IsEnabled = true;
        }
        /// <summary>
        /// Same pairing for the second GPU's controls.
        /// </summary>
        private void comboBox_GPUMinc1_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            slider_CoreInc1.Value = comboBox_GPUMinc1.SelectedIndex;
        }

        private void slider_CoreInc1_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_GPUMinc1.SelectedIndex = (int)slider_CoreInc1.Value;
            BTN_SAVE_GPUOC.IsEnabled = true;
        }

        private void comboBox_VRAMinc1_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            slider_VRAMInc1.Value = comboBox_VRAMinc1.SelectedIndex;
        }

        private void slider_VRAMInc1_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_VRAMinc1.SelectedIndex = (int)slider_VRAMInc1.Value;
            BTN_SAVE_GPUOC.IsEnabled = true;
        }

        /// <summary>
        /// Saving goes through Show_dialog_box_GPU rather than applying the offsets here.
        /// </summary>
        private void BTN_SAVE_GPUOC_Click(object sender, RoutedEventArgs e)
        {
            Show_dialog_box_GPU();
        }

        /// <summary>
        /// Clears the stored core and memory frequencies and sets both offsets to 0 on GPU 0, and
        /// on GPU 1 when there is more than one. It then reloads the pickers from the hardware and
        /// reports the overclock state with _gpuoc cleared.
        /// </summary>
        private void BTN_Reset_GPUOC_Click(object sender, RoutedEventArgs e)
        {
            Global.RW_REG.GPUOC_Freq = 0;
            Global.RW_REG.GPUMOC_Freq = 0;
            Set_CoreOC(0, 0);
            Set_MEMOC(0, 0);
            if (Get_GPU_TotalNumber() > 1)
            {
                Global.RW_REG.GPUOC2_Freq = 0;
                Global.RW_REG.GPUMOC2_Freq = 0;
                Set_CoreOC(1, 0);
                Set_MEMOC(1, 0);
            }
            UpdateUI_GPUPOC();
            _gpuoc = false;
            Update_FanAuto_Status(0, _gpuoc);
        }


        /// <summary>
        /// Reloads the pickers from each GPU's present offsets and disables Save. With two GPUs,
        /// this leaves GPU 1 selected afterwards.
        /// </summary>
        public void UpdateUI_GPUPOC()
        {
            Set_GPU_Number(0);
            comboBox_GPUMinc.Text = Get_GPU_Overclock_range().ToString();
            comboBox_VRAMinc.Text = Get_Memory_range().ToString();
            if (Get_GPU_TotalNumber() > 1)
            {
                Set_GPU_Number(1);
                comboBox_GPUMinc1.Text = Get_GPU_Overclock_range().ToString();
                comboBox_VRAMinc1.Text = Get_Memory_range().ToString();
            }
            BTN_SAVE_GPUOC.IsEnabled = false;
        }

        /// <summary>
        /// GPU fan first, then CPU fan.
        /// </summary>
        private void Read_FAN_Data()
        {
            UpdateUI_GPUFan();
            UpdateUI_CPUFan();
        }
        /// <summary>
        /// Shows the checked GPU's fan speed and duty. With neither radio button checked, both stay
        /// 0.
        /// </summary>
        private void UpdateUI_GPUFan()
        {
            double rpm = 0;
            if (RBTN_GPU1.IsChecked == true)
            {
                rpm = Global.RW_REG.GPUFan_rpm();
            }
            else if (RBTN_GPU2.IsChecked == true)
            {
                rpm = Global.RW_REG.GPUFan2_rpm();
            }
                
            // A zero raw reading skips the formula and shows 0. Otherwise larger readings give
            // lower speeds: raw 1000 gives 60/0.0556521… = 1078.125, doubled to 2156.25 and
            // rounded to 2156.
            if (rpm != 0)
            {
                rpm = 60 / (5.565217391304348e-05 * rpm);
                rpm *= 2;
                rpm = System.Math.Round(rpm, 0);
                rpm = System.Math.Round(rpm, 0);
            }


            T_GPUFan_RPM_value.Text = rpm.ToString();

            int percent = 0;
            if (RBTN_GPU1.IsChecked == true)
            {
                // Duty 0..255 maps to a rounded percent, so 128 gives 50.196, shown as 50. The
                // gauge takes half of that in integer division, which is 25.
                percent = (int)System.Math.Round(((Global.RW_REG.GPUFan_duty() / 255.0) * 100), 0);
            }
            else if (RBTN_GPU2.IsChecked == true)
            {
                percent = (int)System.Math.Round(((Global.RW_REG.GPUFan2_duty() / 255.0) * 100), 0);
            }
               
            T_GPUFan_percent_value.Text = percent.ToString();

            UC_FAN_GPU.Value = percent/ 2;
        }
        /// <summary>
        /// Same speed formula and duty scaling as UpdateUI_GPUFan, for the CPU fan reading.
        /// </summary>
        private void UpdateUI_CPUFan()
        {
            double rpm = Global.RW_REG.CPUFan_rpm();
            if (rpm != 0)
            {
                rpm = 60 / (5.565217391304348e-05 * rpm);
                rpm *= 2;
                rpm = System.Math.Round(rpm, 0);
            }
            T_CPUFan_RPM_value.Text = rpm.ToString();

            int percent = (int)System.Math.Round(((Global.RW_REG.CPUFan_duty() / 255.0) * 100), 0);
            T_CPUFan_percent_value.Text = percent.ToString();

            UC_FAN_CPU.Value = percent/ 2;
        }
        /// <summary>
        /// Any active CPU, GPU or memory overclock sends 99 to the tray for
        /// Setting_FanCurveAve_value, and none sends 98. Only the three fields are read.
        /// </summary>
        private void Update_FanAuto_Status(int bit, bool OC_status)
        {
            CPU_MEM_GPU_OCStatus = _cpuoc || _gpuoc || _memoc;
            if (CPU_MEM_GPU_OCStatus)
            {
                Global.garnelia_msg.SendToHKTray(HotKeys.Setting_FanCurveAve_value, 99);
            }
            else
            {
                Global.garnelia_msg.SendToHKTray(HotKeys.Setting_FanCurveAve_value, 98);
            }
        }
    }
}
