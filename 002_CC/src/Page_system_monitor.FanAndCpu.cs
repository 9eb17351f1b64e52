/*
 * Drives the fan-control and CPU parts of the system monitor page. Fan radio buttons are split in
 * two: the Checked handlers only switch which panels are visible, while the Click handlers run on
 * user clicks and send the chosen mode to the tray through Global.garnelia_msg. Because of that
 * split, Init_Fan_Set_UI can preselect the stored mode without sending anything. Custom mode edits
 * up to three fan tables, which are reordered across three stacked containers and then saved or
 * reset. The CPU part reads values through a CPU_XTU instance created in Init_CPU and refreshed by
 * Read_CPU_Data, and keeps overclocking sliders paired with combo boxes, with SL_Init gating the
 * ordering rules and the save button.
 */
using CC.SystemMonitor;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Management;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using static CC.Page_OSD;


namespace CC
{
    /// <summary>
    /// Page_system_monitor.xaml 的互動邏輯
    /// </summary>
    /// 

    public partial class Page_system_monitor : UserControl
    {

        //風扇控制init
        void Init_Fan_Set_UI()
        {
            // Preselects the radio button for the stored mode, and any value other than 1, 5 or 6
            // falls back to auto. Setting IsChecked in code raises only the Checked handlers, so
            // the panels update but no mode message is sent.
            switch (Global.RW_REG.FanMode()) //fan control mode 0=auto 1=max 5=maxQ 6=custom
            {
                case 1:
                    RB_FAN_max.IsChecked = true;
                    break;
                case 5:
                    RB_FAN_Maxq.IsChecked = true;
                    break;
                case 6:
                    RB_FAN_custom.IsChecked = true;
                    break;
                default:
                    RB_FAN_auto.IsChecked = true;
                    break;
            }

            // The auto-mode offset controls are used only when the OEM ini entry reads exactly
            // "1". Otherwise the auto grid is made fully transparent and disabled, but it is not
            // collapsed, so it keeps its layout space.
            if(Global.RW_ini.Read_OEM("ControlCenter", "SupportFanSpeedOffset") == "1")
            {
                int temp;
                List<decimal> T = new List<decimal>();
                temp = 100 - Global.RW_REG.Get_Fan_Table_duty(1, 1);
                temp =100;
                // With temp at 100, the loop builds the list 0 through 100, which is 101 entries.
                // So the slider maximum becomes 100 and the end labels read 0 and 100. Each item's
                // value equals its index, so slider position, combo index and offset are the same
                // number.
                for (int i = 0; i <= temp; i++)
                {
                    T.Add(i);
                }
                slider_FAN_AutoOffset.Maximum = T.Count - 1;
                T_FanAutoMin.Text = T[0].ToString();
                T_FanAutoMax.Text = T[T.Count - 1].ToString();
                comboBox_FanAutoOffset.ItemsSource = T;
                // The stored offset is written into the combo text. Selection changes on the combo
                // then move the slider through comboBox_FanAutoOffset_SelectionChanged.
                comboBox_FanAutoOffset.Text = Global.RW_REG.FanOffset().ToString();
            }
            else
            {
                grid_fan_auto.Opacity = 0;
                grid_fan_auto.IsEnabled = false;
            }
            // fan custom:

            UC_FanTable_CPU.FocusFanTableEvent += UC_FanTable_CPU_FocusFanTableEvent;

            // With 1 fan only the CPU table is used, and with 2 fans the CPU and GPU1 tables are
            // used. Any other count, including 0, initialises all three tables. Unused tables and
            // their selector buttons are Hidden, not Collapsed, so their space stays reserved.
            switch (Global.RW_REG.FanCount())
            {
                case 1:
                    UC_FanTable_CPU.Init(1);
                    UC_FanTable_GPU1.Visibility = Visibility.Hidden;
                    UC_FanTable_GPU2.Visibility = Visibility.Hidden;
                    RB_customFanGPU1.Visibility = Visibility.Hidden;
                    RB_customFanGPU2.Visibility = Visibility.Hidden;
                    break;
                case 2:
                    UC_FanTable_CPU.Init(1);
                    UC_FanTable_GPU1.Init(2);
                    UC_FanTable_GPU2.Visibility = Visibility.Hidden;
                    RB_customFanGPU2.Visibility = Visibility.Hidden;
                    UC_FanTable_GPU1.FocusFanTableEvent += UC_FanTable_GPU1_FocusFanTableEvent;
                    break;
                default:
                    UC_FanTable_CPU.Init(1);
                    UC_FanTable_GPU1.Init(2);
                    UC_FanTable_GPU2.Init(3);
                    UC_FanTable_GPU1.FocusFanTableEvent += UC_FanTable_GPU1_FocusFanTableEvent;
                    UC_FanTable_GPU2.FocusFanTableEvent += UC_FanTable_GPU2_FocusFanTableEvent;
                    break;
            }

        }

        
        private void comboBox_FanAutoOffset_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // The slider and combo mirror each other by index. The round trip stops because a WPF
            // slider or combo does not raise its change event when given the value it already has.
            slider_FAN_AutoOffset.Value = comboBox_FanAutoOffset.SelectedIndex;
        }

        private void slider_FAN_AutoOffset_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_FanAutoOffset.SelectedIndex = (int)slider_FAN_AutoOffset.Value;
            // SL_Fan_Init keeps value changes made while it is false, such as those during setup,
            // from being sent to the tray.
            if (SL_Fan_Init)
            {
                // SelectedValue is the decimal offset from the list, converted to the single data
                // byte. The mode byte 0x00 matches auto in the FanMode numbering.
                byte data = Convert.ToByte(comboBox_FanAutoOffset.SelectedValue);
                Global.garnelia_msg.SendToHKTray(HotKeys.Setting_FanCurveAve_value,0x00,data);
            }
                
        }

        /// <summary>
        /// Checked handlers only change panel visibility, so they also run when IsChecked is set in
        /// code. Auto shows the offset grid and hides the custom editor and its save/reset buttons.
        /// </summary>
        private void RB_FAN_auto_Checked(object sender, RoutedEventArgs e)
        {
            grid_fan_custom.Visibility = Visibility.Hidden;
            grid_fan_auto.Visibility = Visibility.Visible;
            Grid_save_reset_fan.Visibility = Visibility.Hidden;
           

        }

        /// <summary>
        /// Click runs only on user clicks, and the IsChecked test skips clicks that leave the
        /// button unchecked. The current slider offset is sent with the mode byte, which is 0x02
        /// instead of 0x00 when CPU_MEM_GPU_OCStatus is true.
        /// </summary>
        private void RB_FAN_auto_Click(object sender, RoutedEventArgs e)
        {
            if (RB_FAN_auto.IsChecked == true)
            {
                if (!CPU_MEM_GPU_OCStatus)
                    Global.garnelia_msg.SendToHKTray(HotKeys.Setting_FanCurveAve_value,0x00, (byte)slider_FAN_AutoOffset.Value);
                else
                    Global.garnelia_msg.SendToHKTray(HotKeys.Setting_FanCurveAve_value, 0x02, (byte)slider_FAN_AutoOffset.Value);

            }

        }

        /// <summary>
        /// Max mode has no extra settings, so all three fan sub-panels are hidden.
        /// </summary>
        private void RB_FAN_max_Checked(object sender, RoutedEventArgs e)
        {
            grid_fan_custom.Visibility = Visibility.Hidden;
            grid_fan_auto.Visibility = Visibility.Hidden;
            Grid_save_reset_fan.Visibility = Visibility.Hidden;
        }

        /// <summary>
        /// Sends mode 0x01 with no data byte, matching max in the FanMode numbering.
        /// </summary>
        private void RB_FAN_max_Click(object sender, RoutedEventArgs e)
        {
            if (RB_FAN_max.IsChecked == true)
            {
                Global.garnelia_msg.SendToHKTray(HotKeys.Setting_FanCurveAve_value, 0x01);
            }
        }

        /// <summary>
        /// Same layout as max mode. Only the mode byte sent on click differs: 0x05 instead of 0x01.
        /// </summary>
        private void RB_FAN_Maxq_Checked(object sender, RoutedEventArgs e)
        {
            grid_fan_custom.Visibility = Visibility.Hidden;
            grid_fan_auto.Visibility = Visibility.Hidden;
            Grid_save_reset_fan.Visibility = Visibility.Hidden;
        }

        private void RB_FAN_Maxq_Click(object sender, RoutedEventArgs e)
        {
            if (RB_FAN_Maxq.IsChecked == true)
            {
                Global.garnelia_msg.SendToHKTray(HotKeys.Setting_FanCurveAve_value, 0x05);
            }
        }

        /// <summary>
        /// Custom is the only mode that shows the fan table editor together with the save and reset
        /// buttons.
        /// </summary>
        private void RB_FAN_custom_Checked(object sender, RoutedEventArgs e)
        {
            grid_fan_custom.Visibility = Visibility.Visible;
            grid_fan_auto.Visibility = Visibility.Hidden;
            Grid_save_reset_fan.Visibility = Visibility.Visible;

        }

        /// <summary>
        /// Choosing custom sends mode 0x06 at once, before any table edit is saved.
        /// </summary>
        private void RB_FAN_custom_Click(object sender, RoutedEventArgs e)
        {
            if (RB_FAN_custom.IsChecked == true)
            {

                Global.garnelia_msg.SendToHKTray(HotKeys.Setting_FanCurveAve_value, 0x06);
            }
        }

        /// <summary>
        /// Saves tables 1 to 3 in that order whatever FanCount reports, then resends mode 0x06. The
        /// first container is disabled while this runs. Save stays disabled until an edit turns it
        /// on again through UC_FanTable_MouseMove.
        /// </summary>
        private void BTN_SAVE_Fan_Click(object sender, RoutedEventArgs e)
        {
            SP_customFan1.IsEnabled = false;

            UC_FanTable_CPU.Save_FanTable(1);
            UC_FanTable_GPU1.Save_FanTable(2);
            UC_FanTable_GPU2.Save_FanTable(3);
            Global.garnelia_msg.SendToHKTray(HotKeys.Setting_FanCurveAve_value, 0x06);
            BTN_SAVE_Fan.IsEnabled = false;
            SP_customFan1.IsEnabled = true;

        }

        private void BTN_Reset_Fan_Click(object sender, RoutedEventArgs e)
        {
            // Uses the same fan-count cases as Init_Fan_Set_UI, so only tables that were
            // initialised are reset to their defaults and have their selection reset with
            // change_select_T(0).
            switch (Global.RW_REG.FanCount())
            {
                case 1:
                    UC_FanTable_CPU.Set_defult_FanTable(1);
                    UC_FanTable_CPU.change_select_T(0);
                    break;
                case 2:
                    UC_FanTable_CPU.Set_defult_FanTable(1);
                    UC_FanTable_GPU1.Set_defult_FanTable(2);
                    UC_FanTable_CPU.change_select_T(0);
                    UC_FanTable_GPU1.change_select_T(0);
                    break;
                default:
                    UC_FanTable_CPU.Set_defult_FanTable(1);
                    UC_FanTable_GPU1.Set_defult_FanTable(2);
                    UC_FanTable_GPU2.Set_defult_FanTable(3);
                    UC_FanTable_CPU.change_select_T(0);
                    UC_FanTable_GPU1.change_select_T(0);
                    UC_FanTable_GPU2.change_select_T(0);
                    break;
            }
                

            // After the reset, custom mode is resent and save is disabled, since there is no
            // pending edit left to store.
            Global.garnelia_msg.SendToHKTray(HotKeys.Setting_FanCurveAve_value, 0x06);
            BTN_SAVE_Fan.IsEnabled = false;
        }

        /// <summary>
        /// Save is enabled as soon as any table's Tag reads "1", and only save or reset turn it off
        /// again. All three Tags are read, including those of hidden tables.
        /// </summary>
        private void UC_FanTable_MouseMove(object sender, MouseEventArgs e)
        {
       
            object C = UC_FanTable_CPU.Tag;
            object G1 = UC_FanTable_GPU1.Tag;
            object G2 = UC_FanTable_GPU2.Tag;
            if (C.ToString() == "1" || G1.ToString()=="1" || G2.ToString()=="1")
            {
                BTN_SAVE_Fan.IsEnabled = true;
            }
        }

        /// <summary>
        /// Moves the chosen fan's table panel into SP_customFan1 and the others below it. Each
        /// container must hold at least one child, because RemoveAt(0) throws on an empty
        /// collection. Removal comes first because a WPF element can have only one parent and must
        /// leave its old container before being added to another.
        /// </summary>
        private void RB_customFanCPU_Checked(object sender, RoutedEventArgs e)
        {
            SP_customFan1.Children.RemoveAt(0);
            SP_customFan2.Children.RemoveAt(0);
            SP_customFan3.Children.RemoveAt(0);
            SP_customFan1.Children.Add(SP_FanTable_CPU);
            SP_customFan2.Children.Add(SP_FanTable_GPU1);
            SP_customFan3.Children.Add(SP_FanTable_GPU2);
            UC_FanTable_GPU1.change_select_T(0);

           
        }
        
        /// <summary>
        /// Same swap with GPU1 on top, and both other tables get change_select_T(0).
        /// </summary>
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

        /// <summary>
        /// Same swap with GPU2 on top, followed by CPU and GPU1 in the lower containers.
        /// </summary>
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
        /// Handler for the CPU table's FocusFanTableEvent. When the CPU selector is not already
        /// checked, it does the same reorder as RB_customFanCPU_Checked and then checks that radio
        /// button, so the selector matches the table the user worked in.
        /// </summary>
        private void UC_FanTable_CPU_FocusFanTableEvent()
        {
            if(RB_customFanCPU.IsChecked != true)
            {
                SP_customFan1.Children.RemoveAt(0);
                SP_customFan2.Children.RemoveAt(0);
                SP_customFan3.Children.RemoveAt(0);
                SP_customFan1.Children.Add(SP_FanTable_CPU);
                SP_customFan2.Children.Add(SP_FanTable_GPU1);
                SP_customFan3.Children.Add(SP_FanTable_GPU2);
                UC_FanTable_GPU1.change_select_T(0);
                RB_customFanCPU.IsChecked = true;
            }
        }

        /// <summary>
        /// Same as the CPU handler but for GPU1, guarded by the GPU1 radio button's state.
        /// </summary>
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
        /// Unlike the other two focus handlers, this one reorders without first checking whether
        /// the GPU2 radio button is already checked.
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

        #region CPU function

        /// <summary>
        /// Creates the CPU_XTU reader and fills the fields that do not change while running. It
        /// must run before Read_CPU_Data: XTUInfo is assigned here, and UpdateUI_CPU_freq parses
        /// CPU_TurboMin_Value.Text as the base clock.
        /// </summary>
        void Init_CPU()
        {
            #region CPU Info
            XTUInfo = new CPU_XTU();
            XTUInfo.init_xtu();
            CPU_NAME_Value.Text = XTUInfo.myCPUData.CPU_NAME;
            T_RAM_Size_Value.Text = XTUInfo.myMemoryData.size;
            CPU_TurboMin_Value.Text = XTUInfo.myCPUData.Turbo_min.ToString();
            // A Turbo_max of 0 is shown as "N/A" instead of a number.
            if (XTUInfo.myCPUData.Turbo_max.Equals(0))
            {
                CPU_TurboMax_Value.Text = "N/A";
            }
            else
            {
                CPU_TurboMax_Value.Text = XTUInfo.myCPUData.Turbo_max.ToString();
            }
            #endregion CPU Info

            Read_CPU_Data();
        }

        /// <summary>
        /// Calls Read_XTU_INFO once and then updates frequency, voltage, memory and temperature
        /// from XTUInfo. Utilisation comes from the performance counter instead.
        /// </summary>
        void Read_CPU_Data()
        {
            #region READ CPU INFO

            XTUInfo.Read_XTU_INFO();

            //cpu freq
            UpdateUI_CPU_freq();

            //cpu voltage
            T_CPU_voltage_Value.Text = XTUInfo.myCPUData.Current_voltage.ToString();

            //cpu utilization
            UpdateUI_CPUUtiliztion(GetCPUTotalUsage());

            //RAM clock
            UpdateUI_RAM_Clock(XTUInfo.myMemoryData.current_freq_speed);

            //RAM Usage
            progressBar_RAM_Usage.Value = XTUInfo.myMemoryData.Current_usage;

            //CPU temp
            UpdateUI_CPUTemp(XTUInfo.myCPUData.Current_Temp);

            //Ram Clock icon visibility
            if(R_CPU_mem1.Visibility == Visibility.Visible)
            {
                // Redraws whichever memory-clock icon is visible. UpdateUI_RAM_Clock leaves
                // exactly one of the five visible whenever the clock changes.
                R_CPU_mem1.InvalidateVisual();
            }
            if (R_CPU_mem2.Visibility == Visibility.Visible)
            {
                R_CPU_mem2.InvalidateVisual();
            }
            if (R_CPU_mem3.Visibility == Visibility.Visible)
            {
                R_CPU_mem3.InvalidateVisual();
            }
            if (R_CPU_mem4.Visibility == Visibility.Visible)
            {
                R_CPU_mem4.InvalidateVisual();
            }
            if (R_CPU_mem5.Visibility == Visibility.Visible)
            {
                R_CPU_mem5.InvalidateVisual();
            }


            #endregion READ CPU INFO
        }
        
        /// <summary>
        /// The gauge is redrawn only when the clock differs from OLD_CPU_clock, and OLD_CPU_clock
        /// is not written in this method.
        /// </summary>
        void UpdateUI_CPU_freq()
        {
            Current_CPU_clock = XTUInfo.myCPUData.Current_freq_speed;
            
            if (OLD_CPU_clock != Current_CPU_clock)
            {
                // One nineteenth of the change, using integer division. A move from 800 to 2700
                // gives 100.
                Current_CPU_clock_offset = (Current_CPU_clock - OLD_CPU_clock) / 19;
                CPU_Core_Value.Text = Current_CPU_clock.ToString();

                // Clocks of 139 or less pin the gauge at position 3.
                if(Current_CPU_clock <= 139)
                {
                    UC_CPUCoreClock.core_clock(3);
                }
                else
                {
                    // The base clock is read back from the text Init_CPU wrote, and a base of 0
                    // leaves the gauge where it was. Position is clock / (base / 20) + 3 with
                    // integer division. With base 2600 the step is 130, so a clock of 2600 gives
                    // 23 and a clock of 1300 gives 13.
                    int CPU_base_clock = Convert.ToInt32(CPU_TurboMin_Value.Text);
                    if (CPU_base_clock != 0)
                    {
                        int pos_temp = Current_CPU_clock / (CPU_base_clock / 20) + 3;
                        UC_CPUCoreClock.core_clock(pos_temp);
                    }
                }
            }
        }

        /// <summary>
        /// Returns early when the shown text already matches. The bar width is 3.72 per percent, so
        /// 100% is 372 units and 50% is 186. GetCPUTotalUsage caps the value at 100.
        /// </summary>
        void UpdateUI_CPUUtiliztion(int util)
        {
            if(CPU_util_value.Text == util.ToString())
            {
                return;
            }

            cpu_unilization_layer3.Width = ((double)util) * 3.72;

            
            CPU_util_value.Text = util.ToString();
        }

        void UpdateUI_CPUTemp(int CPU_Temp_new)
        {
            // The needle angle is temperature × 1.8 + 135 degrees. So 0 °C points at 135°, 50 °C
            // at 225° and 100 °C at 315°, which makes 0–100 a 180° sweep. One transform is shared
            // by both needle layers so they stay aligned.
            RotateTransform temp = new RotateTransform((double)CPU_Temp_new * 1.8 + 135d);
            CPUTemp_needle_layer1.RenderTransform = temp;
            CPUTemp_needle_layer2.RenderTransform = temp;
            // The text comes from XTUInfo rather than the argument. When called from
            // Read_CPU_Data, both hold the same value.
            T_cpu_temp_value.Text = XTUInfo.myCPUData.Current_Temp.ToString();
        }

        /// <summary>
        /// Skips the work when the shown value is unchanged. Otherwise it hides all five icons and
        /// shows the one for the clock's band.
        /// </summary>
        void UpdateUI_RAM_Clock(int clock)
        {
            if(RAMClock_Value.Text == clock.ToString())
            {
                return;
            }

            R_CPU_mem1.Visibility = Visibility.Hidden;
            R_CPU_mem2.Visibility = Visibility.Hidden;
            R_CPU_mem3.Visibility = Visibility.Hidden;
            R_CPU_mem4.Visibility = Visibility.Hidden;
            R_CPU_mem5.Visibility = Visibility.Hidden;

            // Bands are: up to 405, up to 810, below speed_max, from speed_max to 9 above it, then
            // anything higher. With speed_max 3200, a clock of 2400 shows icon 3, 3200 and 3209
            // show icon 4, and 3210 shows icon 5.
            if(clock <= 405)
            {
                R_CPU_mem1.Visibility = Visibility.Visible;
            }
            else if (clock <= 810)
            {
                R_CPU_mem2.Visibility = Visibility.Visible;
            }
            else if(clock < XTUInfo.myMemoryData.speed_max)
            {
                R_CPU_mem3.Visibility = Visibility.Visible;
            }
            else if(clock - XTUInfo.myMemoryData.speed_max < 10)
            {
                R_CPU_mem4.Visibility = Visibility.Visible;
            }
            else
            {
                R_CPU_mem5.Visibility = Visibility.Visible;
            }

            RAMClock_Value.Text = clock.ToString();
        }
        #endregion CPU function

        #region CPU OC init
        /// <summary>
        /// Returns whole-percent total utilisation from the "% Processor Utility" counter. A new
        /// counter object is made on every call, but samples persist in the newValue and oldValue
        /// fields, so each result covers the interval since the previous call. The first call finds
        /// BaseValue 0, only records a sample and returns 0.
        /// </summary>
        private int GetCPUTotalUsage()
        {
            //CPU Uti影響整體效能 會影響OC掉頻 也會影響風扇控制
            int value = 0;
            PerformanceCounter Perf = new PerformanceCounter("Processor Information", "% Processor Utility", "_Total");
            try
            {
                if (newValue.BaseValue == 0L)
                {
                    newValue = Perf.NextSample();
                    return 0;
                }

                oldValue = newValue;

                newValue = Perf.NextSample();

                // CounterSample.Calculate turns the two raw samples into a percentage.
                float f = CounterSample.Calculate(oldValue, newValue); //小數點
                value = (int)f;
                // Rounds half up using the first decimal digit. For 37.6, 376 mod 10 is 6, giving
                // 38; 37.4 stays 37.
                if (((f * Convert.ToSingle("10")) % Convert.ToSingle("10")) >= Convert.ToSingle("5"))
                {
                    value = (int)f + 1; //四捨五入;
                }
                // Clamped so the bar drawn by UpdateUI_CPUUtiliztion is at most 372 wide.
                if (value > 100)
                {
                    value = 100;
                }
            }
            catch
            {
                throw;
            }

            return value;
        }

        #region CPU ratio

        /// <summary>
        /// The ratio sliders keep the order SL_Cratio ≥ ratio1 ≥ ratio2 ≥ … ≥ ratio8. Each handler
        /// pushes only its direct neighbours, and each pushed slider's own handler carries the
        /// chain on. For example, lowering ratio1 from 40 to 35 with ratio2 at 38 and ratio3 at 36
        /// sets ratio2 to 35, whose handler then sets ratio3 to 35.
        /// </summary>
        private void SL_ratio1_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_ratio1.Focus();
            // Ordering rules and enabling save apply only once SL_Init is true. Before that,
            // values are just mirrored into the combo.
            if (SL_Init)
            {
                if (SL_ratio1.Value < SL_ratio2.Value)
                {
                    SL_ratio2.Value = SL_ratio1.Value;
                }


                if (SL_Cratio.Value < SL_ratio1.Value)
                {
                    SL_Cratio.Value = SL_ratio1.Value;
                }
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
            // The combo index mirrors the slider, so a combo item's index must equal the ratio
            // value it stands for.
            comboBox_CPURatioMinc1.SelectedIndex = (int)SL_ratio1.Value;
            SL_ratio1.Focus();
        }

        /// <summary>
        /// Keeps ratio2 between its neighbours by lowering ratio3 or raising ratio1.
        /// </summary>
        private void SL_ratio2_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_ratio2.Focus();
            if (SL_Init)
            {
                if (SL_ratio2.Value < SL_ratio3.Value)
                {
                    SL_ratio3.Value = SL_ratio2.Value;
                }

                if (SL_ratio2.Value > SL_ratio1.Value)
                {
                    SL_ratio1.Value = SL_ratio2.Value;
                }
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
            comboBox_CPURatioMinc2.SelectedIndex = (int)SL_ratio2.Value;
            SL_ratio2.Focus();
        }

        private void SL_ratio3_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_ratio3.Focus();
            if (SL_Init)
            {
                if (SL_ratio3.Value < SL_ratio4.Value)
                {
                    SL_ratio4.Value = SL_ratio3.Value;
                }

                if (SL_ratio3.Value > SL_ratio2.Value)
                {
                    SL_ratio2.Value = SL_ratio3.Value;
                }
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
            comboBox_CPURatioMinc3.SelectedIndex = (int)SL_ratio3.Value;
            SL_ratio3.Focus();
        }

        private void SL_ratio4_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_ratio4.Focus();
            if (SL_Init)
            {
                if (SL_ratio4.Value > SL_ratio3.Value)
                {
                    SL_ratio3.Value = SL_ratio4.Value;
                }

                if (SL_ratio4.Value < SL_ratio5.Value)
                {
                    SL_ratio5.Value = SL_ratio4.Value;
                }
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
            comboBox_CPURatioMinc4.SelectedIndex = (int)SL_ratio4.Value;
            SL_ratio4.Focus();
        }

        private void SL_ratio5_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_ratio5.Focus();
            if (SL_Init)
            {
                if (SL_ratio5.Value > SL_ratio4.Value)
                {
                    SL_ratio4.Value = SL_ratio5.Value;
                }

                if (SL_ratio5.Value < SL_ratio6.Value)
                {
                    SL_ratio6.Value = SL_ratio5.Value;
                }
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
            comboBox_CPURatioMinc5.SelectedIndex = (int)SL_ratio5.Value;
            SL_ratio5.Focus();
        }

        private void SL_ratio6_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_ratio6.Focus();
            if (SL_Init)
            {
                if (SL_ratio6.Value > SL_ratio5.Value)
                {
                    SL_ratio5.Value = SL_ratio6.Value;
                }

                if (SL_ratio6.Value < SL_ratio7.Value)
                {
                    SL_ratio7.Value = SL_ratio6.Value;
                }
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
            comboBox_CPURatioMinc6.SelectedIndex = (int)SL_ratio6.Value;
            SL_ratio6.Focus();
        }

        private void SL_ratio7_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_ratio7.Focus();
            if (SL_Init)
            {
                if (SL_ratio7.Value > SL_ratio6.Value)
                {
                    SL_ratio6.Value = SL_ratio7.Value;
                }

                if (SL_ratio7.Value < SL_ratio8.Value)
                {
                    SL_ratio8.Value = SL_ratio7.Value;
                }
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
            comboBox_CPURatioMinc7.SelectedIndex = (int)SL_ratio7.Value;
            SL_ratio7.Focus();
        }

        /// <summary>
        /// The last slider has no lower neighbour. Raising ratio8 to 45 lifts ratio7, then each
        /// higher slider in turn, up to SL_Cratio.
        /// </summary>
        private void SL_ratio8_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_ratio8.Focus();
            if (SL_Init)
            {
                if (SL_ratio8.Value > SL_ratio7.Value)
                {
                    SL_ratio7.Value = SL_ratio8.Value;
                }
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
            comboBox_CPURatioMinc8.SelectedIndex = (int)SL_ratio8.Value;
            SL_ratio8.Focus();
        }

        /// <summary>
        /// Combo boxes write their index back to the slider, whose handler applies the ordering.
        /// Writing the same value raises no further event, which ends the loop.
        /// </summary>
        private void comboBox_CPURatioMinc1_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_ratio1.Value = comboBox_CPURatioMinc1.SelectedIndex;
            comboBox_CPURatioMinc1.Focus();
        }

        private void comboBox_CPURatioMinc2_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_ratio2.Value = comboBox_CPURatioMinc2.SelectedIndex;
            comboBox_CPURatioMinc2.Focus();
        }

        private void comboBox_CPURatioMinc3_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_ratio3.Value = comboBox_CPURatioMinc3.SelectedIndex;
            comboBox_CPURatioMinc3.Focus();
        }

        private void comboBox_CPURatioMinc4_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_ratio4.Value = comboBox_CPURatioMinc4.SelectedIndex;
            comboBox_CPURatioMinc4.Focus();
        }

        private void comboBox_CPURatioMinc5_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_ratio5.Value = comboBox_CPURatioMinc5.SelectedIndex;
            comboBox_CPURatioMinc5.Focus();
        }

        private void comboBox_CPURatioMinc6_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_ratio6.Value = comboBox_CPURatioMinc6.SelectedIndex;
            comboBox_CPURatioMinc6.Focus();
        }

        private void comboBox_CPURatioMinc7_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_ratio7.Value = comboBox_CPURatioMinc7.SelectedIndex;
            comboBox_CPURatioMinc7.Focus();
        }

        private void comboBox_CPURatioMinc8_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_ratio8.Value = comboBox_CPURatioMinc8.SelectedIndex;
            comboBox_CPURatioMinc8.Focus();
        }

        /// <summary>
        /// Only raising SL_Cratio above ratio1 moves ratio1. A lower SL_Cratio leaves ratio1
        /// unchanged.
        /// </summary>
        private void SL_Cratio_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_Cratio.Focus();
            if (SL_Init)
            {
                if (SL_Cratio.Value > SL_ratio1.Value)
                {
                    SL_ratio1.Value = SL_Cratio.Value;
                }
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
            comboBox_CPUCRatioMinc.SelectedIndex = (int)SL_Cratio.Value;


        }

        private void comboBox_CPUCRatioMinc_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_Cratio.Value = comboBox_CPUCRatioMinc.SelectedIndex;
        }

        #endregion CPU ratio

        #region CPU power Limit

        /// <summary>
        /// Keeps PL1 ≤ PL2 by raising PL2. Unlike the ratio rules, this check runs even while
        /// SL_Init is false, and only the save button waits for SL_Init.
        /// </summary>
        private void SL_powerlimit1_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            if (SL_powerlimit1.Value > SL_powerlimit2.Value)
            {
                SL_powerlimit2.Value = SL_powerlimit1.Value;
            }

            comboBox_CPUPL1Minc.SelectedIndex = (int)SL_powerlimit1.Value;
            if (SL_Init)
            {
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
        }

        private void comboBox_CPUPL1Minc_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_powerlimit1.Value = comboBox_CPUPL1Minc.SelectedIndex;
        }

        /// <summary>
        /// The time slider has no ordering rule. It only mirrors its combo and enables save.
        /// </summary>
        private void SL_powerlimitTime_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_CPUPLTMinc.SelectedIndex = (int)SL_powerlimitTime.Value;
            if (SL_Init)
            {
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
        }

        private void comboBox_CPUPLTMinc_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_powerlimitTime.Value = comboBox_CPUPLTMinc.SelectedIndex;
        }

        /// <summary>
        /// Mirror of the PL1 rule: a PL2 below PL1 pulls PL1 down to match it.
        /// </summary>
        private void SL_powerlimit2_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            if (SL_powerlimit2.Value < SL_powerlimit1.Value)
            {
                SL_powerlimit1.Value = SL_powerlimit2.Value;
            }

            comboBox_CPUPL2Minc.SelectedIndex = (int)SL_powerlimit2.Value;
            if (SL_Init)
            {
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
        }

        private void comboBox_CPUPL2Minc_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_powerlimit2.Value = comboBox_CPUPL2Minc.SelectedIndex;
        }

        #endregion CPU power Limit

        #region CPU VR

        private void comboBox_CPUVRMinc_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_VR.Value = comboBox_CPUVRMinc.SelectedIndex;
        }

        /// <summary>
        /// The VR slider and combo mirror each other by index, and changes enable save once SL_Init
        /// is true.
        /// </summary>
        private void SL_VR_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_CPUVRMinc.SelectedIndex = (int)SL_VR.Value;
            if (SL_Init)
            {
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
        }

        /// <summary>
        /// A click shows the limit grid only when it leaves auto unchecked. Hiding the grid on
        /// check is done by check_VRAuto_Checked, which also runs when IsChecked is set in code.
        /// </summary>
        private void check_VRAuto_Click(object sender, RoutedEventArgs e)
        {
            if (check_VRAuto.IsChecked == false)
            {
                grid_VRlimit.Visibility = Visibility.Visible;
            }
            if (SL_Init)
            {
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
        }

        private void check_VRAuto_Checked(object sender, RoutedEventArgs e)
        {
            grid_VRlimit.Visibility = Visibility.Hidden;
        }

        #endregion CPU VR

        #region CPU Adaptive
        /// <summary>
        /// Before SL_Init these clicks change nothing. Override shows the override and offset
        /// values and hides the adaptive one, while BTN_CPUAdaptive_Click does the reverse. Save is
        /// enabled even when a click leaves the button unchecked.
        /// </summary>
        private void BTN_CPUOverride_Click(object sender, RoutedEventArgs e)
        {
            if (SL_Init)
            {
                if (BTN_CPUOverride.IsChecked == true)
                {
                    CPUAdaptive_value.Visibility = Visibility.Hidden;
                    CPUoverride_override_value.Visibility = Visibility.Visible;
                    CPUoverrid_offset_value.Visibility = Visibility.Visible;
                }
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
        }

        private void BTN_CPUAdaptive_Click(object sender, RoutedEventArgs e)
        {
            if (SL_Init)
            {
                if (BTN_CPUAdaptive.IsChecked == true)
                {
                    CPUAdaptive_value.Visibility = Visibility.Visible;
                    CPUoverride_override_value.Visibility = Visibility.Hidden;
                    CPUoverrid_offset_value.Visibility = Visibility.Hidden;
                }
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
        }

        /// <summary>
        /// The adaptive value slider mirrors comboBox_CPUAdaptive by index, and changes enable save
        /// once SL_Init is true.
        /// </summary>
        private void SL_CPUAdaptive_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_CPUAdaptive.SelectedIndex = (int)SL_CPUAdaptive.Value;
            if (SL_Init)
            {
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
        }

        private void comboBox_CPUAdaptive_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_CPUAdaptive.Value = comboBox_CPUAdaptive.SelectedIndex;
        }

        #endregion  CPU Adaptive

        #endregion CPU OC init
    }
}
