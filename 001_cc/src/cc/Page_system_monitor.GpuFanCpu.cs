/*
 * Drives the GPU, fan and CPU sections of the system monitor page. It builds the GPU overclock
 * offset pickers, refreshes gauges and text from readings in Global.RW_REG and XTUInfo, and sends
 * fan-mode requests through Global.garnelia_msg.SendToHKTray. Each offset slider is paired with a
 * combo box: the slider value is an index into the combo box's item list, and each change handler
 * copies its value to the other. The flags _cpuoc, _gpuoc and _memoc are combined into
 * CPU_MEM_GPU_OCStatus, which RB_FAN_auto_Click reads to choose which auto fan mode to send.
 * Init_CPU must run before Read_CPU_Data, because it creates XTUInfo and fills the turbo text that
 * UpdateUI_CPU_freq parses.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Xml.Serialization;
using OverClock;
using CC.SystemMonitor;

namespace CC
{
    public partial class Page_system_monitor : UserControl
    {
        /// <summary>
        /// Fills the core and memory offset pickers for GPU 0, and for GPU 1 when
        /// Get_GPU_TotalNumber reports more than one GPU. It then removes the panel the layout does
        /// not need and leaves Save disabled.
        /// </summary>
        private void Init_NVIDIA_OC()
        {
            // Entries run from GPU_CoreINC_MIN to GPU_CoreINC_MAX in steps of 5. For example, MIN
            // -100 and MAX 100 give 41 entries, and index 20 holds 0. If MAX minus MIN is not a
            // multiple of 5, the last entry is the largest MIN+5k that does not exceed MAX. MIN
            // must not exceed MAX, otherwise the list is empty and indexing [0] below throws.
            List<decimal> kvp_GPUMinc = new List<decimal>();

            for (int i = (int)Global.RW_REG.GPU_CoreINC_MIN(); i <= (int)Global.RW_REG.GPU_CoreINC_MAX(); i += 5)
            {
                kvp_GPUMinc.Add(i);
            }

            // The slider works in item indexes, not in offset values, so its maximum is the last
            // index of the list.
            this.slider_CoreInc.Maximum = kvp_GPUMinc.Count - 1;

            this.T_CoreIncMin.Text = kvp_GPUMinc[0].ToString();
            this.T_CoreIncMax.Text = kvp_GPUMinc[kvp_GPUMinc.Count - 1].ToString();

            this.comboBox_GPUMinc.ItemsSource = kvp_GPUMinc;
            // Shows the stored offset. If this text matches an item, the resulting selection
            // change moves the slider through comboBox_GPUMinc_SelectionChanged.
            this.comboBox_GPUMinc.Text = (Get_GPU_Overclock_range()).ToString();


            List<decimal> kvp_VRAMinc = new List<decimal>();

            for (int i = (int)Global.RW_REG.GPU_VRAMINC_MIN(); i <= (int)Global.RW_REG.GPU_VRAMINC_MAX(); i += 5)
            {
                kvp_VRAMinc.Add(i);
            }

            slider_VRAMInc.Maximum = kvp_VRAMinc.Count - 1;

            T_MEMIncMin.Text = kvp_VRAMinc[0].ToString();
            T_MEMIncMax.Text = kvp_VRAMinc[kvp_VRAMinc.Count - 1].ToString();

            this.comboBox_VRAMinc.ItemsSource = kvp_VRAMinc;
            this.comboBox_VRAMinc.Text = Get_Memory_range().ToString();

            // The reads for the second GPU are placed between Set_GPU_Number(1) and
            // Set_GPU_Number(0), so GPU number 0 is selected again once this block ends.
            if (Get_GPU_TotalNumber() > 1)
            {
                List<decimal> kvp_GPUMinc1 = new List<decimal>();

                for (int i = (int)Global.RW_REG.GPU_CoreINC_MIN(); i <= (int)Global.RW_REG.GPU_CoreINC_MAX(); i += 5)
                {
                    kvp_GPUMinc1.Add(i);
                }

                slider_CoreInc1.Maximum = kvp_GPUMinc1.Count - 1;

                T_CoreIncMin1.Text = kvp_GPUMinc1[0].ToString();
                T_CoreIncMax1.Text = kvp_GPUMinc1[kvp_GPUMinc1.Count - 1].ToString();

                this.comboBox_GPUMinc1.ItemsSource = kvp_GPUMinc1;
                Set_GPU_Number(1);
                this.comboBox_GPUMinc1.Text = (Get_GPU_Overclock_range()).ToString();

                List<decimal> kvp_VRAMinc1 = new List<decimal>();

                for (int i = (int)Global.RW_REG.GPU_VRAMINC_MIN(); i <= (int)Global.RW_REG.GPU_VRAMINC_MAX(); i += 5)
                {
                    kvp_VRAMinc1.Add(i);
                }

                slider_VRAMInc1.Maximum = kvp_VRAMinc1.Count - 1;

                T_MEMIncMin1.Text = kvp_VRAMinc1[0].ToString();
                T_MEMIncMax1.Text = kvp_VRAMinc1[kvp_VRAMinc1.Count - 1].ToString();

                this.comboBox_VRAMinc1.ItemsSource = kvp_VRAMinc1;
                this.comboBox_VRAMinc1.Text = Get_Memory_range().ToString();
                Set_GPU_Number(0);

                // With two or more GPUs the SP_G0 panel is taken out of SP_GPUOC. With one GPU,
                // SP_G2 is removed in the else branch instead.
                SP_GPUOC.Children.Remove(SP_G0);
            }
            else
            {
                SP_GPUOC.Children.Remove(SP_G2);
            }
            // Filling the controls above can raise the slider ValueChanged handlers, and those
            // enable Save. Disabling it last means setup alone never leaves Save enabled.
            this.BTN_SAVE_GPUOC.IsEnabled = false;
        }

        /// <summary>
        /// Moves the displayed core clock toward Current_GPU_clock by Current_GPU_clock_offset on
        /// each call. On read 19 it sets the display to the exact value and records it as
        /// OLD_GPU_clock. Convert.ToInt16 throws on non-numeric text or on values outside the Int16
        /// range.
        /// </summary>
        private void UpdateUI_GPUCoreClock()
        {
            int offset = Convert.ToInt16(GPU_Core_Value.Text) + Current_GPU_clock_offset;

            // Stops overshoot in the step's direction. For example, a display of 1590, a step of
            // +10 and a target of 1595 give 1600, which is above the target with a positive step,
            // so 1595 is shown instead.
            if ((offset < Current_GPU_clock) && (Current_GPU_clock_offset < 0) ||
                (offset > Current_GPU_clock) && (Current_GPU_clock_offset > 0))
                GPU_Core_Value.Text = Current_GPU_clock.ToString();
            else
                GPU_Core_Value.Text = offset.ToString();

            if (SystemMonitor_Readcount == 19)
            {
                GPU_Core_Value.Text = Current_GPU_clock.ToString();
                OLD_GPU_clock = Current_GPU_clock;
            }
        }

        /// <summary>
        /// Rotates both needle layers by the temperature and updates the text, returning early when
        /// the text already shows this reading.
        /// </summary>
        private void UpdateUI_GPUTemp(int GPU_Temp_new)
        {
            if (GPUTemp_value.Text == GPU_Temp_new.ToString()) { return; }


            // A reading of exactly 20 is shown as "OFF". Because "OFF" never equals "20", the
            // early return above never skips that reading, so it is applied again on every call.
            bool OFF = (GPU_Temp_new == 20);



            // The angle is linear in the reading: 20 gives 171 degrees, 50 gives 225 and 100 gives
            // 315.
            double ANGLE = GPU_Temp_new * 1.8 + 135;
            var xAngle = new RotateTransform(ANGLE);
            GPUTemp_needle_layer1.RenderTransform = xAngle;
            GPUTemp_needle_layer2.RenderTransform = xAngle;

            if (OFF)
                GPUTemp_value.Text = "OFF";
            else
                GPUTemp_value.Text = GPU_Temp_new.ToString();
        }

        private void UpdateUI_GPUUtiliztion(int util)
        {
            if (GPU_util_value.Text != util.ToString())
            {
                // The bar width scales by 3.72 per percent, so 50 gives 186 and 100 gives 372.
                gpu_unilization_layer3.Width = util * 3.72;
                GPU_util_value.Text = util.ToString();
            }
        }

        /// <summary>
        /// Lights exactly one of the five R_mem indicators based on the memory clock, or none for
        /// 0. The whole method is skipped when the text already shows this clock, so a change in
        /// Get_Memory_OC_max alone does not re-band until the clock changes.
        /// </summary>
        private void UpdateUI_VRAM_Clock(int clock)
        {
            if (VRAMClock_Value.Text == clock.ToString()) { return; }

            R_mem1.Visibility = System.Windows.Visibility.Hidden;
            R_mem2.Visibility = System.Windows.Visibility.Hidden;
            R_mem3.Visibility = System.Windows.Visibility.Hidden;
            R_mem4.Visibility = System.Windows.Visibility.Hidden;
            R_mem5.Visibility = System.Windows.Visibility.Hidden;

            // Bands are checked in order. With a maximum M of 7000: 405 lights R_mem1, 800 lights
            // R_mem2, 6999 lights R_mem3, 7000 to 7009 light R_mem4, and 7010 lights R_mem5.
            if (clock == 0) { }
            else if (clock <= 405) R_mem1.Visibility = System.Windows.Visibility.Visible;
            else if (clock <= 810) R_mem2.Visibility = System.Windows.Visibility.Visible;
            else if (clock < (double)Get_Memory_OC_max()) R_mem3.Visibility = System.Windows.Visibility.Visible;
            else if ((clock - (double)Get_Memory_OC_max()) < 10) R_mem4.Visibility = System.Windows.Visibility.Visible;
            else R_mem5.Visibility = System.Windows.Visibility.Visible;

            VRAMClock_Value.Text = clock.ToString();
        }

        /// <summary>
        /// Setting the slider raises slider_CoreInc_ValueChanged, which writes the same index back.
        /// WPF raises no further change event when a value is set to what it already holds, so the
        /// pair does not loop.
        /// </summary>
        private void comboBox_GPUMinc_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            slider_CoreInc.Value = comboBox_GPUMinc.SelectedIndex;
        }

        /// <summary>
        /// Any slider movement, including one caused by the combo box, marks the GPU settings as
        /// changed by enabling Save.
        /// </summary>
        private void slider_CoreInc_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_GPUMinc.SelectedIndex = (int)slider_CoreInc.Value;

            this.BTN_SAVE_GPUOC.IsEnabled = true;
        }

        private void comboBox_VRAMinc_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            slider_VRAMInc.Value = comboBox_VRAMinc.SelectedIndex;
        }

        private void slider_VRAMInc_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_VRAMinc.SelectedIndex = (int)slider_VRAMInc.Value;
            this.BTN_SAVE_GPUOC.IsEnabled = true;
        }

        private void comboBox_GPUMinc1_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            slider_CoreInc1.Value = comboBox_GPUMinc1.SelectedIndex;
        }

        private void slider_CoreInc1_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_GPUMinc1.SelectedIndex = (int)slider_CoreInc1.Value;
            this.BTN_SAVE_GPUOC.IsEnabled = true;
        }

        private void comboBox_VRAMinc1_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            slider_VRAMInc1.Value = comboBox_VRAMinc1.SelectedIndex;
        }

        private void slider_VRAMInc1_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_VRAMinc1.SelectedIndex = (int)slider_VRAMInc1.Value;
            this.BTN_SAVE_GPUOC.IsEnabled = true;
        }

        private void BTN_SAVE_GPUOC_Click(object sender, RoutedEventArgs e)
        {
            Show_dialog_box_GPU();
        }

        /// <summary>
        /// Writes zero to the stored core and memory offsets and applies zero through Set_CoreOC
        /// and Set_MEMOC for GPU 0. It does the same for GPU 1 when there is more than one GPU.
        /// </summary>
        private void BTN_Reset_GPUOC_Click(object sender, RoutedEventArgs e)
        {
            Global.RW_REG.GPUOC_Freq  = 0;
            Global.RW_REG.GPUMOC_Freq = 0;

            Set_CoreOC(0, 0);
            Set_MEMOC(0, 0);

            if (Get_GPU_TotalNumber() > 1)
            {
                Global.RW_REG.GPUOC2_Freq  = 0;
                Global.RW_REG.GPUMOC2_Freq = 0;

                Set_CoreOC(1, 0);
                Set_MEMOC(1, 0);
            }

            // Reloads the pickers from the values just written, which also disables Save.
            UpdateUI_GPUPOC();

            // Clearing _gpuoc before Update_FanAuto_Status means the combined status used there no
            // longer counts the GPU.
            _gpuoc = false;
            Update_FanAuto_Status(0, _gpuoc);
        }


        /// <summary>
        /// Reloads the offset combo boxes for each GPU, choosing each GPU with Set_GPU_Number
        /// before its reads, then disables Save.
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
            this.BTN_SAVE_GPUOC.IsEnabled = false;
        }

        private void Read_FAN_Data()
        {
            UpdateUI_GPUFan();
            UpdateUI_CPUFan();
        }
        /// <summary>
        /// Reads the fan of whichever GPU radio button is checked. When neither is checked, both
        /// RPM and percent stay 0.
        /// </summary>
        private void UpdateUI_GPUFan()
        {
            double fan_speed = 0;

            if (RBTN_GPU1.IsChecked == true)
                fan_speed = Global.RW_REG.GPUFan_rpm();
            else if (RBTN_GPU2.IsChecked == true)
                fan_speed = Global.RW_REG.GPUFan2_rpm();

            // A raw value r becomes 2 × 60 / (5.565217391304348E-05 × r), rounded. For example, r
            // = 1000 gives 1078.125 × 2 = 2156.25, which rounds to 2156. A raw 0 is shown as 0
            // without the division.
            if (fan_speed != 0)
            {
                fan_speed = 60 / (5.565217391304348E-05 * fan_speed);
                fan_speed *= 2;
                fan_speed = Math.Round(fan_speed, 0);

                fan_speed = Math.Round(fan_speed, 0);
            }

            this.T_GPUFan_RPM_value.Text = fan_speed.ToString();

            int GPUFan_speed = 0;
            // The duty on a 0–255 scale becomes a rounded percent. For example, 128 gives 50.2,
            // which rounds to 50.
            if (RBTN_GPU1.IsChecked == true)
                GPUFan_speed = (int)Math.Round((Global.RW_REG.GPUFan_duty() / 255.0 * 100), 0);
            else if (RBTN_GPU2.IsChecked == true)
                GPUFan_speed = (int)Math.Round((Global.RW_REG.GPUFan2_duty() / 255.0 * 100), 0);

            this.T_GPUFan_percent_value.Text = GPUFan_speed.ToString();

            // Integer division halves the percent for the gauge: 50 gives 25 and 51 also gives 25.
            this.UC_FAN_GPU.Value = GPUFan_speed / 2;
        }

        /// <summary>
        /// Same RPM and duty arithmetic as UpdateUI_GPUFan, applied to the CPU fan registers.
        /// </summary>
        private void UpdateUI_CPUFan()
        {
            double fan_speed = Global.RW_REG.CPUFan_rpm();

            if (fan_speed != 0)
            {
                fan_speed = 60 / (5.565217391304348E-05 * fan_speed);
                fan_speed *= 2;
                fan_speed = Math.Round(fan_speed, 0);
            }

            this.T_CPUFan_RPM_value.Text = fan_speed.ToString();

            int GPUFan_speed = (int)Math.Round((Global.RW_REG.CPUFan_duty() / 255.0 * 100), 0);

            this.T_CPUFan_percent_value.Text = GPUFan_speed.ToString();

            this.UC_FAN_CPU.Value = GPUFan_speed / 2;
        }

        /// <summary>
        /// Sends fan mode 98 to the tray when SupportNewMode is set. Otherwise it sends 99 while
        /// any of the CPU, GPU or memory flags is set, and 98 when none is.
        /// </summary>
        private void Update_FanAuto_Status(int bit, bool OC_status)
        {
            if (Global.RW_REG.SupportNewMode)
            {
                Global.garnelia_msg.SendToHKTray((int)HotKey_Class.HotKeyEvents.Fan_Mode, 98);
            }
            else
            {

                // This stored value is reused later by RB_FAN_auto_Click to choose between mode 0
                // and mode 2.
                CPU_MEM_GPU_OCStatus = _cpuoc | _gpuoc | _memoc;
                if (CPU_MEM_GPU_OCStatus)
                    Global.garnelia_msg.SendToHKTray((int)HotKey_Class.HotKeyEvents.Fan_Mode, 99);
                else
                    Global.garnelia_msg.SendToHKTray((int)HotKey_Class.HotKeyEvents.Fan_Mode, 98);
            }

        }

        /// <summary>
        /// Selects the radio button for the stored fan mode, sets up the auto-offset picker when
        /// the OEM setting allows it, and initialises one fan table per reported fan.
        /// </summary>
        private void Init_Fan_Set_UI()
        {
            // Mode 1 selects max, 5 selects Maxq, 6 selects custom, and any other value selects
            // auto. Setting IsChecked from code raises the Checked handlers, which set grid
            // visibility, but not the Click handlers, so no fan mode is sent here.
            if (Global.RW_REG.FanMode() == 1)
                RB_FAN_max.IsChecked = true;
            else if (Global.RW_REG.FanMode() == 5)
                RB_FAN_Maxq.IsChecked = true;
            else if (Global.RW_REG.FanMode() == 6)
                RB_FAN_custom.IsChecked = true;
            else
                RB_FAN_auto.IsChecked = true;
            // The offset picker is built only when the OEM ini value is exactly "1"; otherwise the
            // auto grid is made invisible and disabled.
            if (Global.RW_ini.Read_OEM("ControlCenter", "SupportFanSpeedOffset") == "1")
            {
                var OffsetMax = 100 - Global.RW_REG.Get_Fan_Table_duty(1, 1);
                OffsetMax = 100;
                // Offsets run from 0 to OffsetMax in steps of 1, so each slider index equals the
                // offset value: 101 entries for 0 to 100.
                List<decimal> kvp_FanOffset = new List<decimal>();

                for (int i = 0; i <= OffsetMax; i++)
                {
                    kvp_FanOffset.Add(i);
                }

                slider_FAN_AutoOffset.Maximum = kvp_FanOffset.Count - 1;

                this.T_FanAutoMin.Text = kvp_FanOffset[0].ToString();
                this.T_FanAutoMax.Text = kvp_FanOffset[kvp_FanOffset.Count - 1].ToString();

                this.comboBox_FanAutoOffset.ItemsSource = kvp_FanOffset;
                this.comboBox_FanAutoOffset.Text = Global.RW_REG.FanOffset().ToString();
            }
            else
            {
                // This uses opacity rather than Visibility, so RB_FAN_auto_Checked setting the
                // grid Visible still leaves it unseen.
                this.grid_fan_auto.Opacity = 0;
                this.grid_fan_auto.IsEnabled = false;
            }

            UC_FanTable_CPU.FocusFanTableEvent += UC_FanTable_CPU_FocusFanTableEvent;
            // A count of 1 initialises only the CPU table and hides both GPU tables and their
            // radio buttons. A count of 2 adds GPU1 and hides GPU2. Any other count, including 0,
            // initialises all three tables. Focus events are subscribed only for the tables that
            // are initialised.
            if (Global.RW_REG.FanCount() == 1)
            {
                UC_FanTable_CPU.Init(1);
                this.UC_FanTable_GPU1.Visibility = System.Windows.Visibility.Hidden;
                this.UC_FanTable_GPU2.Visibility = System.Windows.Visibility.Hidden;
                this.RB_customFanGPU1.Visibility = System.Windows.Visibility.Hidden;
                this.RB_customFanGPU2.Visibility = System.Windows.Visibility.Hidden;
            }
            else if (Global.RW_REG.FanCount() == 2)
            {
                UC_FanTable_CPU.Init(1);
                UC_FanTable_GPU1.Init(2);
                UC_FanTable_GPU1.FocusFanTableEvent += UC_FanTable_GPU1_FocusFanTableEvent;
                this.UC_FanTable_GPU2.Visibility = System.Windows.Visibility.Hidden;
                this.RB_customFanGPU2.Visibility = System.Windows.Visibility.Hidden;
            }
            else
            {
                UC_FanTable_CPU.Init(1);
                UC_FanTable_GPU1.Init(2);
                UC_FanTable_GPU2.Init(3);
                UC_FanTable_GPU1.FocusFanTableEvent += UC_FanTable_GPU1_FocusFanTableEvent;
                UC_FanTable_GPU2.FocusFanTableEvent += UC_FanTable_GPU2_FocusFanTableEvent;
            }
        }

        private void comboBox_FanAutoOffset_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            slider_FAN_AutoOffset.Value = comboBox_FanAutoOffset.SelectedIndex;
        }

        /// <summary>
        /// Mirrors the slider into the combo box, and sends mode 0 with the offset once SL_Fan_Init
        /// is set, so loading the picker sends nothing. Offsets of 0 to 100 fit in a byte for
        /// Convert.ToByte.
        /// </summary>
        private void slider_FAN_AutoOffset_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_FanAutoOffset.SelectedIndex = (int)slider_FAN_AutoOffset.Value;
            if (SL_Fan_Init)
            {
                var offsetV = Convert.ToByte(comboBox_FanAutoOffset.SelectedValue);
                Global.garnelia_msg.SendToHKTray((int)HotKey_Class.HotKeyEvents.Fan_Mode, 0, offsetV);
            }
        }

        /// <summary>
        /// The Checked handlers only switch which grids are visible; the matching Click handlers
        /// send the mode, which keeps mode messages tied to user clicks.
        /// </summary>
        private void RB_FAN_auto_Checked(object sender, RoutedEventArgs e)
        {
            grid_fan_custom.Visibility = System.Windows.Visibility.Hidden;
            grid_fan_auto.Visibility = System.Windows.Visibility.Visible;
            Grid_save_reset_fan.Visibility = System.Windows.Visibility.Hidden;
        }

        /// <summary>
        /// Auto mode is sent as 0 when no overclock is active and as 2 when one is, together with
        /// the current offset.
        /// </summary>
        private void RB_FAN_auto_Click(object sender, RoutedEventArgs e)
        {
            if (RB_FAN_auto.IsChecked == true)
            {
                if (!(CPU_MEM_GPU_OCStatus))
                    Global.garnelia_msg.SendToHKTray((int)HotKey_Class.HotKeyEvents.Fan_Mode, 0, (byte)slider_FAN_AutoOffset.Value);
                else
                    Global.garnelia_msg.SendToHKTray((int)HotKey_Class.HotKeyEvents.Fan_Mode, 2, (byte)slider_FAN_AutoOffset.Value);
            }
        }

        private void RB_FAN_max_Checked(object sender, RoutedEventArgs e)
        {
            grid_fan_custom.Visibility = System.Windows.Visibility.Hidden;
            grid_fan_auto.Visibility = System.Windows.Visibility.Hidden;
            Grid_save_reset_fan.Visibility = System.Windows.Visibility.Hidden;
        }

        private void RB_FAN_max_Click(object sender, RoutedEventArgs e)
        {
            if (RB_FAN_max.IsChecked == true)
                Global.garnelia_msg.SendToHKTray((int)HotKey_Class.HotKeyEvents.Fan_Mode, 1);
        }

        private void RB_FAN_Maxq_Checked(object sender, RoutedEventArgs e)
        {
            grid_fan_custom.Visibility = System.Windows.Visibility.Hidden;
            grid_fan_auto.Visibility = System.Windows.Visibility.Hidden;
            Grid_save_reset_fan.Visibility = System.Windows.Visibility.Hidden;
        }

        private void RB_FAN_Maxq_Click(object sender, RoutedEventArgs e)
        {
            if (RB_FAN_Maxq.IsChecked == true)
            {
                Global.garnelia_msg.SendToHKTray((int)HotKey_Class.HotKeyEvents.Fan_Mode, 5);
            }
        }

        private void RB_FAN_custom_Checked(object sender, RoutedEventArgs e)
        {
            grid_fan_custom.Visibility = System.Windows.Visibility.Visible;
            grid_fan_auto.Visibility = System.Windows.Visibility.Hidden;
            Grid_save_reset_fan.Visibility = System.Windows.Visibility.Visible;
        }

        private void RB_FAN_custom_Click(object sender, RoutedEventArgs e)
        {
            if (RB_FAN_custom.IsChecked == true)
                Global.garnelia_msg.SendToHKTray((int)HotKey_Class.HotKeyEvents.Fan_Mode, 6);
        }

        /// <summary>
        /// Saves all three tables under indexes 1 to 3 and then sends mode 6. SP_customFan1 is
        /// disabled during the saves, and Save is disabled once they are done.
        /// </summary>
        private void BTN_SAVE_Fan_Click(object sender, RoutedEventArgs e)
        {
            SP_customFan1.IsEnabled = false;

            UC_FanTable_CPU.Save_FanTable(1);
            UC_FanTable_GPU1.Save_FanTable(2);
            UC_FanTable_GPU2.Save_FanTable(3);
            Global.garnelia_msg.SendToHKTray((int)HotKey_Class.HotKeyEvents.Fan_Mode, 6);
            this.BTN_SAVE_Fan.IsEnabled = false;

            SP_customFan1.IsEnabled = true;
        }

        /// <summary>
        /// Restores defaults only for the tables that exist for the fan count, using the same
        /// grouping as Init_Fan_Set_UI. It resets each table's selection to 0 and then sends mode
        /// 6.
        /// </summary>
        private void BTN_Reset_Fan_Click(object sender, RoutedEventArgs e)
        {
            switch (Global.RW_REG.FanCount())
            {
                case 1:
                    {
                        UC_FanTable_CPU.Set_defult_FanTable(1);
                        UC_FanTable_CPU.change_select_T(0);
                        break;
                    }
                case 2:
                    {
                        UC_FanTable_CPU.Set_defult_FanTable(1);
                        UC_FanTable_GPU1.Set_defult_FanTable(2);
                        UC_FanTable_CPU.change_select_T(0);
                        UC_FanTable_GPU1.change_select_T(0);
                        break;
                    }
                default:
                    {
                        UC_FanTable_CPU.Set_defult_FanTable(1);
                        UC_FanTable_GPU1.Set_defult_FanTable(2);
                        UC_FanTable_GPU2.Set_defult_FanTable(3);
                        UC_FanTable_CPU.change_select_T(0);
                        UC_FanTable_GPU1.change_select_T(0);
                        UC_FanTable_GPU2.change_select_T(0);
                        break;
                    }
            }

            Global.garnelia_msg.SendToHKTray((int)HotKey_Class.HotKeyEvents.Fan_Mode, 6);

            this.BTN_SAVE_Fan.IsEnabled = false;
        }

        /// <summary>
        /// Enables Save when any table's Tag reads "1". All three Tags must be non-null, because
        /// ToString is called on each of them.
        /// </summary>
        private void UC_FanTable_MouseMove(object sender, MouseEventArgs e)
        {
            Object Fan1V1 = UC_FanTable_CPU.Tag;
            Object Fan1V2 = UC_FanTable_GPU1.Tag;
            Object Fan1V3 = UC_FanTable_GPU2.Tag;
            if (Fan1V1.ToString() == "1" || Fan1V2.ToString() == "1" || Fan1V3.ToString() == "1")
            {
                this.BTN_SAVE_Fan.IsEnabled = true;
            }
        }

        /// <summary>
        /// Places the CPU table first and the GPU tables after it. Each host panel holds one child.
        /// </summary>
        private void RB_customFanCPU_Checked(object sender, RoutedEventArgs e)
        {
            // Every host is emptied before any table is added, because a WPF element can have only
            // one logical parent and must be detached before it is added elsewhere.
            SP_customFan1.Children.RemoveAt(0);
            SP_customFan2.Children.RemoveAt(0);
            SP_customFan3.Children.RemoveAt(0);
            SP_customFan1.Children.Add(SP_FanTable_CPU);
            SP_customFan2.Children.Add(SP_FanTable_GPU1);
            SP_customFan3.Children.Add(SP_FanTable_GPU2);

            UC_FanTable_GPU1.change_select_T(0);

        }

        private void RB_customFanGPU1_Checked(object sender, RoutedEventArgs e)
        {
            SP_customFan1.Children.RemoveAt(0);
            SP_customFan2.Children.RemoveAt(0);
            SP_customFan3.Children.RemoveAt(0);
            SP_customFan1.Children.Add(SP_FanTable_GPU1);
            SP_customFan2.Children.Add(SP_FanTable_CPU);
            SP_customFan3.Children.Add(SP_FanTable_GPU2);

            UC_FanTable_CPU.change_select_T(0);
            UC_FanTable_GPU2.change_select_T(0);
        }

        private void RB_customFanGPU2_Checked(object sender, RoutedEventArgs e)
        {
            SP_customFan1.Children.RemoveAt(0);
            SP_customFan2.Children.RemoveAt(0);
            SP_customFan3.Children.RemoveAt(0);
            SP_customFan1.Children.Add(SP_FanTable_GPU2);
            SP_customFan2.Children.Add(SP_FanTable_GPU1);
            SP_customFan3.Children.Add(SP_FanTable_CPU);

            UC_FanTable_CPU.change_select_T(0);
            UC_FanTable_GPU1.change_select_T(0);

        }

        /// <summary>
        /// Brings the CPU table to the front when it gains focus, unless its radio button is
        /// already checked.
        /// </summary>
        private void UC_FanTable_CPU_FocusFanTableEvent()
        {
            if (RB_customFanCPU.IsChecked != true)
            {
                SP_customFan1.Children.RemoveAt(0);
                SP_customFan2.Children.RemoveAt(0);
                SP_customFan3.Children.RemoveAt(0);
                SP_customFan1.Children.Add(SP_FanTable_CPU);
                SP_customFan2.Children.Add(SP_FanTable_GPU1);
                SP_customFan3.Children.Add(SP_FanTable_GPU2);

                UC_FanTable_GPU1.change_select_T(0);

                // Checking the radio button keeps the selector in step with the panel order just
                // applied.
                RB_customFanCPU.IsChecked = true;
            }
        }

        private void UC_FanTable_GPU1_FocusFanTableEvent()
        {
            if (RB_customFanGPU1.IsChecked != true)
            {
                SP_customFan1.Children.RemoveAt(0);
                SP_customFan2.Children.RemoveAt(0);
                SP_customFan3.Children.RemoveAt(0);
                SP_customFan1.Children.Add(SP_FanTable_GPU1);
                SP_customFan2.Children.Add(SP_FanTable_CPU);
                SP_customFan3.Children.Add(SP_FanTable_GPU2);

                UC_FanTable_CPU.change_select_T(0);
                UC_FanTable_GPU2.change_select_T(0);

                RB_customFanGPU1.IsChecked = true;
            }
        }

        /// <summary>
        /// Same rearrangement for the GPU2 table, with GPU2 placed first.
        /// </summary>
        private void UC_FanTable_GPU2_FocusFanTableEvent()
        {
            SP_customFan1.Children.RemoveAt(0);
            SP_customFan2.Children.RemoveAt(0);
            SP_customFan3.Children.RemoveAt(0);
            SP_customFan1.Children.Add(SP_FanTable_GPU2);
            SP_customFan2.Children.Add(SP_FanTable_GPU1);
            SP_customFan3.Children.Add(SP_FanTable_CPU);

            UC_FanTable_CPU.change_select_T(0);
            UC_FanTable_GPU1.change_select_T(0);

            RB_customFanGPU2.IsChecked = true;
        }


        /// <summary>
        /// Creates XTUInfo and fills the fixed CPU text before the first read. Read_CPU_Data and
        /// UpdateUI_CPU_freq depend on both.
        /// </summary>
        private void Init_CPU()
        {
            XTUInfo = new CPU_XTU();
            XTUInfo.init_xtu();

            this.CPU_NAME_Value.Text = XTUInfo.myCPUData.CPU_NAME;
            this.T_RAM_Size_Value.Text = XTUInfo.myMemoryData.size;

            CPU_TurboMin_Value.Text = XTUInfo.myCPUData.Turbo_min.ToString();
            // A turbo maximum of 0 is shown as "N/A".
            if (XTUInfo.myCPUData.Turbo_max.Equals(0))
            {
                CPU_TurboMax_Value.Text = "N/A";
            }
            else
            {
                CPU_TurboMax_Value.Text = XTUInfo.myCPUData.Turbo_max.ToString();
            }
            Read_CPU_Data();
        }

        /// <summary>
        /// Refreshes the XTU readings first, so every update below uses values from the same read.
        /// </summary>
        private void Read_CPU_Data()
        {
            XTUInfo.Read_XTU_INFO();

            UpdateUI_CPU_freq();

            this.T_CPU_voltage_Value.Text = XTUInfo.myCPUData.Current_voltage.ToString();
            UpdateUI_CPUUtiliztion(GetCPUTotalUsage());

            UpdateUI_RAM_Clock(XTUInfo.myMemoryData.current_freq_speed);

            this.progressBar_RAM_Usage.Value = XTUInfo.myMemoryData.Current_usage;

            UpdateUI_CPUTemp(XTUInfo.myCPUData.Current_Temp);

            // Redraws whichever RAM indicator is currently lit.
            if (R_CPU_mem1.Visibility == System.Windows.Visibility.Visible) R_CPU_mem1.InvalidateVisual();
            if (R_CPU_mem2.Visibility == System.Windows.Visibility.Visible) R_CPU_mem2.InvalidateVisual();
            if (R_CPU_mem3.Visibility == System.Windows.Visibility.Visible) R_CPU_mem3.InvalidateVisual();
            if (R_CPU_mem4.Visibility == System.Windows.Visibility.Visible) R_CPU_mem4.InvalidateVisual();
            if (R_CPU_mem5.Visibility == System.Windows.Visibility.Visible) R_CPU_mem5.InvalidateVisual();

        }
        /// <summary>
        /// Updates the CPU clock text and core gauge only when the reading differs from
        /// OLD_CPU_clock.
        /// </summary>
        private void UpdateUI_CPU_freq()
        {
            Current_CPU_clock = XTUInfo.myCPUData.Current_freq_speed;           
                
            if (OLD_CPU_clock != Current_CPU_clock)
            {
                    // Integer division splits the change into 19 steps. For example, going from
                    // 800 to 2700 gives a step of 100.
                    Current_CPU_clock_offset = (Current_CPU_clock - OLD_CPU_clock) / 19;

                CPU_Core_Value.Text = Current_CPU_clock.ToString();

                // Clocks of 139 or less set the gauge to 3. Above that, the gauge value is the
                // clock divided by one twentieth of the CPU_TurboMin_Value text, plus 3.
                if (Current_CPU_clock <= 139)
                    UC_CPUCoreClock.core_clock(3);
                else
                {
                    int turbomax = Convert.ToInt32(CPU_TurboMin_Value.Text);
                    if (turbomax != 0)
                    {
                        int clock_N;
                        // For example, a text of 4000 gives a divisor of 200, so a clock of 2700
                        // gives 13 + 3 = 16. A text below 20 makes the divisor 0, and the division
                        // then throws.
                        clock_N = Current_CPU_clock / (turbomax / 20) + 3;
                        UC_CPUCoreClock.core_clock(clock_N);
                    }
                }
            }
        }
        private void UpdateUI_CPUUtiliztion(int util)
        {
            if (CPU_util_value.Text != util.ToString())
            {
                cpu_unilization_layer3.Width = util * 3.72;
                this.CPU_util_value.Text = util.ToString();
            }
        }

        /// <summary>
        /// Unlike the GPU gauge, this always rotates the needle, with no early return when the
        /// reading is unchanged.
        /// </summary>
        private void UpdateUI_CPUTemp(int CPU_Temp_new)
        {
            double ANGLE = CPU_Temp_new * 1.8 + 135;
            var xAngle = new RotateTransform(ANGLE);
            CPUTemp_needle_layer1.RenderTransform = xAngle;
            CPUTemp_needle_layer2.RenderTransform = xAngle;

            // The text comes from XTUInfo rather than from the parameter. Read_CPU_Data passes
            // that same field, so both agree on that path.
            this.T_cpu_temp_value.Text = XTUInfo.myCPUData.Current_Temp.ToString();
        }

        /// <summary>
        /// Same five-band indicator logic as UpdateUI_VRAM_Clock, measured against
        /// myMemoryData.speed_max, except that a clock of 0 lights the first band.
        /// </summary>
        private void UpdateUI_RAM_Clock(int clock)
        {
            if (RAMClock_Value.Text == clock.ToString()) { return; }


            R_CPU_mem1.Visibility = System.Windows.Visibility.Hidden;
            R_CPU_mem2.Visibility = System.Windows.Visibility.Hidden;
            R_CPU_mem3.Visibility = System.Windows.Visibility.Hidden;
            R_CPU_mem4.Visibility = System.Windows.Visibility.Hidden;
            R_CPU_mem5.Visibility = System.Windows.Visibility.Hidden;

            if (clock <= 405) R_CPU_mem1.Visibility = System.Windows.Visibility.Visible;
            else if (clock <= 810) R_CPU_mem2.Visibility = System.Windows.Visibility.Visible;
            else if (clock < XTUInfo.myMemoryData.speed_max) R_CPU_mem3.Visibility = System.Windows.Visibility.Visible;
            else if ((clock - XTUInfo.myMemoryData.speed_max) < 10) R_CPU_mem4.Visibility = System.Windows.Visibility.Visible;
            else R_CPU_mem5.Visibility = System.Windows.Visibility.Visible;

            RAMClock_Value.Text = clock.ToString();
        }

        //CPU_Utilization
        int GetCPUTotalUsage()
        {
            // Counter values come from two samples kept in the fields oldValue and newValue. The
            // result covers the time between successive calls.
            int totalutilization = 0;
            PerformanceCounter pc = new PerformanceCounter("Processor Information", "% Processor Utility", "_Total");

            try
            {
                // When no sample has been taken yet, the method only takes one and returns 0; a
                // usage figure needs two samples.
                if (newValue.BaseValue == 0)
                {
                    newValue = pc.NextSample();
                    return 0;                    
                }
                oldValue = newValue;
                newValue = pc.NextSample();
                float usage = CounterSample.Calculate(oldValue, newValue);
                totalutilization = (int)usage;

                // Rounds half up from the first decimal: 42.65 gives 426.5 % 10 = 6.5, which
                // becomes 43, while 42.4 stays 42.
                if (((usage*10)%10) >= 5)
                {
                    totalutilization = (int)usage + 1;
                }

                // Results above 100 are capped at 100.
                if (totalutilization > 100) { totalutilization = 100; }
            }
            catch
            {
                throw;
            }

            return totalutilization;
        }

        /// <summary>
        /// Keeps ratio1 ≥ ratio2 and SL_Cratio ≥ ratio1. Setting another slider raises its own
        /// handler, so a change cascades: lowering ratio1 from 40 to 35 while ratio2 is 38 sets
        /// ratio2 to 35, and that handler then lowers ratio3 if it is above 35.
        /// </summary>
        private void SL_ratio1_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_ratio1.Focus();
            // These checks and the Save enable apply only once SL_Init is set, so the initial load
            // does not push sliders or mark the settings as changed.
            if (SL_Init)
            {
                if ((SL_ratio1.Value < SL_ratio2.Value)) SL_ratio2.Value = SL_ratio1.Value;
                if (SL_Cratio.Value < SL_ratio1.Value) SL_Cratio.Value = SL_ratio1.Value;
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
            // The combo box index follows the slider whether or not SL_Init is set.
            comboBox_CPURatioMinc1.SelectedIndex = (int)SL_ratio1.Value;
            SL_ratio1.Focus();
        }

        /// <summary>
        /// Keeps ratio2 between ratio3 and ratio1 by pushing whichever neighbour is out of order.
        /// </summary>
        private void SL_ratio2_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_ratio2.Focus();
            if (SL_Init)
            {
                if (SL_ratio2.Value < SL_ratio3.Value) SL_ratio3.Value = SL_ratio2.Value;
                if (SL_ratio2.Value > SL_ratio1.Value) SL_ratio1.Value = SL_ratio2.Value;
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
            comboBox_CPURatioMinc2.SelectedIndex = (int)SL_ratio2.Value;
            SL_ratio2.Focus();
        }

        /// <summary>
        /// Keeps ratio3 between ratio4 and ratio2 in the same way.
        /// </summary>
        private void SL_ratio3_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_ratio3.Focus();
            if (SL_Init)
            {
                if (SL_ratio3.Value < SL_ratio4.Value) SL_ratio4.Value = SL_ratio3.Value;
                if (SL_ratio3.Value > SL_ratio2.Value) SL_ratio2.Value = SL_ratio3.Value;
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
            comboBox_CPURatioMinc3.SelectedIndex = (int)SL_ratio3.Value;
            SL_ratio3.Focus();
        }


    }

}
