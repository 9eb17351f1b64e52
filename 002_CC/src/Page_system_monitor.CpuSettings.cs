/*
 * Fills the CPU tuning part of the system monitor page from XTUInfo.TuningControls and copies each
 * active value into XTUInfo.myCPUData, so the Current_* fields match what the page shows.
 * Read_XTU_SetINFO goes through the sections in order: power limits, VR, voltage, core ratio 1,
 * cache ratio, then ratios 2 to 8. It removes the panel of any section whose control is missing or
 * unsupported. Each voltage slider and its combo box update one another through their change
 * handlers, and a slider edit enables the save button only while SL_Init is true. Saving opens a
 * dialog; reset reloads defaults and reapplies them with the monitor timer stopped.
 */
using CC.SystemMonitor;
using System;
using System.Collections.Generic;
using System.IO.Ports;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace CC
{
    /// <summary>
    /// Page_system_monitor.xaml 的互動邏輯
    /// </summary>
    public partial class Page_system_monitor : UserControl
    {
        /// <summary>
        /// Copies the slider position into the paired combo box as an index, so slider value 3
        /// selects item 3. The combo box handler writes the index back, and the exchange ends
        /// because WPF raises neither event again when the value or index does not change.
        /// </summary>
        private void SL_CPUoverride_override_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_CPUoverride_override.SelectedIndex = (int)SL_CPUoverride_override.Value;
            // The save button is enabled only while SL_Init is true, so slider moves made while it
            // is false leave it disabled.
            if (SL_Init)
            {
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
        }

        /// <summary>
        /// Reverse half of the slider and combo box sync: picking an item moves the slider, and the
        /// slider handler then enables save.
        /// </summary>
        private void comboBox_CPUoverride_override_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_CPUoverride_override.Value = comboBox_CPUoverride_override.SelectedIndex;
        }

        /// <summary>
        /// Same two-way sync as the override pair, for the offset slider and combo box, with the
        /// same SL_Init gate on the save button.
        /// </summary>
        private void SL_CPUoverrid_offset_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_CPUoverrid_offset.SelectedIndex = (int)SL_CPUoverrid_offset.Value;
            if (SL_Init)
            {
                BTN_SAVE_CPUOC.IsEnabled = true;
            }
        }

        private void comboBox_CPUoverrid_offset_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_CPUoverrid_offset.Value = comboBox_CPUoverrid_offset.SelectedIndex;
        }

        /// <summary>
        /// No settings are written here; the button only opens the CPU dialog through
        /// Show_dialog_box_CPU.
        /// </summary>
        private void BTN_SAVE_CPUOC_Click(object sender, RoutedEventArgs e)
        {
            this.Show_dialog_box_CPU();
        }

        private void BTN_Reset_CPUOC_Click(object sender, RoutedEventArgs e)
        {
            // The monitor timer is stopped before the defaults are read and started again only
            // after Set_CPUOC, so no tick runs between reading the defaults and applying them.
            // Save is disabled because the page now shows the applied values.
            this.SystemMonitor_timer.Stop();
            this.Read_XTU_DefaultINFO();
            BTN_SAVE_CPUOC.IsEnabled = false;
            Set_CPUOC();
            this.SystemMonitor_timer.Start();
        }

        /// <summary>
        /// Every section has the same shape. It looks up a control by Id and takes its ActiveValue
        /// and SupportedValues. It sets the slider Maximum to the list count, labels the first and
        /// last entries as min and max, binds the list to the combo box, shows the active value and
        /// stores it in a Current_* field of myCPUData. If the control is missing, the section's
        /// panel is removed from its parent instead.
        /// </summary>
        private void Read_XTU_SetINFO()
        {
            // tmpValue and tmpList are reused by every section, so the cache ratio and ratios 2 to
            // 8 read whatever list the ratio 1 section last left in tmpList.
            decimal tmpValue = 0;
            List<decimal> tmpList = new List<decimal>();
            //powerlimit
            if (SupportPL)
            {
                if (XTUInfo.TuningControls.Find(x => x.Id == 48) != null)
                {
                    tmpValue = XTUInfo.TuningControls.Find(x => x.Id == 48).ActiveValue;
                    tmpList = XTUInfo.TuningControls.Find(x => x.Id == 48).SupportedValues;
                    List<decimal> tmpList_2 = new List<decimal>();
                    // Entries whose text equals the long sentinel number are skipped. Only the
                    // remaining values reach the slider, labels and combo box, while tmpList still
                    // holds all of them.
                    for (int i = 0; i < tmpList.Count; i++)
                    {
                        if (tmpList[i].ToString() != "79228162514264337593543950335")
                        {
                            tmpList_2.Add(tmpList[i]);
                        }
                    }
                    SL_powerlimit1.DataContext = tmpList_2;
                    SL_powerlimit1.Maximum = tmpList_2.Count;
                    // The min and max labels are the first and last filtered entries, so at least
                    // one entry must remain after filtering.
                    T_PL1Min.Text = tmpList_2[0].ToString();
                    T_PL1Max.Text = tmpList_2[(tmpList_2.Count) - 1].ToString();
                    comboBox_CPUPL1Minc.ItemsSource = tmpList_2;
                    // PL2 takes PL1's filtered list, slider maximum and labels instead of reading
                    // a list of its own.
                    SL_powerlimit2.DataContext = SL_powerlimit1.DataContext;
                    SL_powerlimit2.Maximum = SL_powerlimit1.Maximum;
                    T_PL2Min.Text = T_PL1Min.Text;
                    T_PL2Max.Text = T_PL1Max.Text;
                    comboBox_CPUPL2Minc.ItemsSource = comboBox_CPUPL1Minc.ItemsSource;
                    // The test compares against the first entry of the unfiltered list. If the
                    // active value equals it, the page shows PL1_Default and stores it cast to
                    // int, so 45.8 becomes 45.
                    if (tmpValue == tmpList[0])
                    {
                        comboBox_CPUPL1Minc.Text = XTUInfo.myCPUData.PL1_Default.ToString();
                        XTUInfo.myCPUData.Current_PL1 = (int)XTUInfo.myCPUData.PL1_Default;
                    }
                    else
                    {
                        // "#.000" has no required integer digit, so 0.5 shows as ".500" while 45
                        // shows as "45.000".
                        comboBox_CPUPL1Minc.Text = tmpValue.ToString("#.000");
                        XTUInfo.myCPUData.Current_PL1 = tmpValue;
                    }
                }
                else
                {
                    // A missing control 48 removes only the PL1 row; the PL time and PL2 rows are
                    // decided separately below.
                    SP_powerlimitset.Children.Remove(SP_powerlimit_1);
                }
                if (XTUInfo.TuningControls.Find(x => x.Id == 66) != null)
                {
                    tmpValue = XTUInfo.TuningControls.Find(x => x.Id == 66).ActiveValue;
                    tmpList = XTUInfo.TuningControls.Find(x => x.Id == 66).SupportedValues;
                    List<decimal> tmpList_2 = new List<decimal>();
                    for (int i = 0; i < tmpList.Count; i++)
                    {
                        if (tmpList[i].ToString() != "79228162514264337593543950335")
                        {
                            tmpList_2.Add(tmpList[i]);
                        }
                    }
                    SL_powerlimitTime.DataContext = tmpList_2;
                    SL_powerlimitTime.Maximum = tmpList_2.Count;
                    T_PLTMin.Text = tmpList_2[0].ToString();
                    T_PLTMax.Text = tmpList_2[tmpList_2.Count - 1].ToString();
                    comboBox_CPUPLTMinc.ItemsSource = tmpList_2;
                    comboBox_CPUPLTMinc.Text = tmpValue.ToString();
                    // The int cast drops any fraction, so 28.0 is stored as 28.
                    XTUInfo.myCPUData.Current_PLTime = (int)tmpValue;
                }
                else
                {
                    SP_powerlimitset.Children.Remove(SP_powerlimit_time);
                }
                // Whether the PL2 row stays depends on control 49, but its value comes from
                // control 47 when that exists, or else from PL2_Default divided by 1000, so 64000
                // gives 64.000.
                if (XTUInfo.TuningControls.Find(x => x.Id == 49) != null)
                {
                    if (XTUInfo.TuningControls.Find(x => x.Id == 47) != null)
                    {
                        tmpValue = XTUInfo.TuningControls.Find(x => x.Id == 47).ActiveValue;
                        tmpList = XTUInfo.TuningControls.Find(x => x.Id == 47).SupportedValues;
                    }
                    else
                    {
                        tmpValue = (decimal)XTUInfo.myCPUData.PL2_Default / 1000;
                    }
                    // The default branch needs control 47 and an active value equal to its first
                    // supported value. In that case the text shows PL2_Default undivided, while
                    // Current_PL2 stores it divided by 1000.
                    if (XTUInfo.TuningControls.Find(x => x.Id == 47) != null && tmpValue == tmpList[0])
                    {
                        comboBox_CPUPL2Minc.Text = XTUInfo.myCPUData.PL2_Default.ToString();
                        XTUInfo.myCPUData.Current_PL2 = (decimal)XTUInfo.myCPUData.PL2_Default / 1000;
                    }
                    else
                    {
                        comboBox_CPUPL2Minc.Text = tmpValue.ToString("#0.000");
                        XTUInfo.myCPUData.Current_PL2 = tmpValue;
                    }
                }
                else
                {
                    SP_powerlimitset.Children.Remove(SP_powerlimit_2);
                }
            }
            else
            {
                // With power limits unsupported, the whole panel is dropped and all three power
                // values fall back to their defaults, with PL2 again divided by 1000.
                SP_CPUsetList.Children.Remove(SP_powerlimitset);
                XTUInfo.myCPUData.Current_PL1 = (int)XTUInfo.myCPUData.PL1_Default;
                XTUInfo.myCPUData.Current_PL2 = (decimal)XTUInfo.myCPUData.PL2_Default / 1000;
                XTUInfo.myCPUData.Current_PLTime = (int)XTUInfo.myCPUData.PLTime_Default;
            }
            //VR
            if (XTUInfo.TuningControls.Find(x => x.Id == 102) != null && SupportVR)
            {
                tmpValue = XTUInfo.TuningControls.Find(x => x.Id == 102).ActiveValue;
                tmpList = XTUInfo.TuningControls.Find(x => x.Id == 102).SupportedValues;
                List<decimal> tmpList_2 = new List<decimal>();
                // tmpcheckList records whether the sentinel number appeared among the supported
                // values; that alone decides whether the auto checkbox is shown.
                bool tmpcheckList = false;
                for (int i = 0; i < tmpList.Count; i++)
                {
                    if (tmpList[i].ToString() != "79228162514264337593543950335")
                    {
                        tmpList_2.Add(tmpList[i]);
                    }
                    else
                    {
                        tmpcheckList = true;
                    }

                }
                SL_VR.DataContext = tmpList_2;
                SL_VR.Maximum = tmpList_2.Count;
                T_CVRMin.Text = tmpList_2[0].ToString();
                T_CVRMax.Text = tmpList_2[tmpList_2.Count - 1].ToString();
                comboBox_CPUVRMinc.ItemsSource = tmpList_2;
                if (tmpcheckList)
                {
                    check_VRAuto.Visibility = Visibility.Visible;
                    // When the active value is the sentinel, auto is checked and Current_VR takes
                    // the first filtered entry, because the sentinel itself is not in the combo
                    // list.
                    if (tmpValue.ToString() == "79228162514264337593543950335")
                    {
                        check_VRAuto.IsChecked = true;
                        comboBox_CPUVRMinc.Text = tmpList_2[0].ToString();
                        XTUInfo.myCPUData.Current_VRAuto = true;
                        XTUInfo.myCPUData.Current_VR = tmpList_2[0];
                    }
                    else
                    {
                        XTUInfo.myCPUData.Current_VRAuto = false;
                        // "#0.00" keeps a leading zero, so 1.5 shows as "1.50".
                        comboBox_CPUVRMinc.Text = tmpValue.ToString("#0.00");
                        XTUInfo.myCPUData.Current_VR = tmpValue;
                    }
                }
                else
                {
                    // Without the sentinel in the list, the checkbox is hidden and auto is stored
                    // as false.
                    XTUInfo.myCPUData.Current_VRAuto = false;
                    check_VRAuto.Visibility = Visibility.Hidden;
                    comboBox_CPUVRMinc.Text = tmpValue.ToString("#0.00");
                    XTUInfo.myCPUData.Current_VR = tmpValue;
                }
            }
            else
            {
                SP_CPUsetList.Children.Remove(SP_VRset);
            }
            //CPU Voltage
            if (SupportVoltage && XTUInfo.TuningControls.Find(x => x.Id == 2) != null && XTUInfo.TuningControls.Find(x => x.Id == 34) != null)
            {
                // A nonzero active value on control 2 means override mode, zero means adaptive.
                if (XTUInfo.TuningControls.Find(x => x.Id == 2).ActiveValue != 0)
                {
                    //BTN_CPUOverride
                    BTN_CPUOverride.IsChecked = true;
                    CPUAdaptive_value.Visibility = Visibility.Hidden; ;
                    CPUoverride_override_value.Visibility = Visibility.Visible;
                    CPUoverrid_offset_value.Visibility = Visibility.Visible;
                    XTUInfo.myCPUData.Current_Voltage_mode = true;
                }
                else
                {
                    BTN_CPUAdaptive.IsChecked = true;
                    CPUAdaptive_value.Visibility = Visibility.Visible; ;
                    CPUoverride_override_value.Visibility = Visibility.Hidden;
                    CPUoverrid_offset_value.Visibility = Visibility.Hidden;
                    XTUInfo.myCPUData.Current_Voltage_mode = false;
                }
                // Control 34 feeds both the adaptive combo box and the override-mode offset combo
                // box with the same list and active value. The offset is stored cast to int, so
                // -12.9 becomes -12.
                tmpValue = XTUInfo.TuningControls.Find(x => x.Id == 34).ActiveValue;
                tmpList = XTUInfo.TuningControls.Find(x => x.Id == 34).SupportedValues;
                SL_CPUAdaptive.Maximum = tmpList.Count;
                T_CPUAdaptiveMin.Text = tmpList[0].ToString();
                T_CPUAdaptiveMax.Text = tmpList[tmpList.Count - 1].ToString();
                comboBox_CPUAdaptive.ItemsSource = tmpList;
                // The active value is set as the selected item, not as text, unlike most other
                // combo boxes here.
                comboBox_CPUAdaptive.SelectedItem = tmpValue;
                XTUInfo.myCPUData.Current_Voltage_Offset = (int)tmpValue;
                //CPUoverride_offset
                SL_CPUoverrid_offset.Maximum = tmpList.Count;
                T_CPUoverrid_offsetMin.Text = tmpList[0].ToString();
                T_CPUoverrid_offsetMax.Text = tmpList[tmpList.Count - 1].ToString();
                comboBox_CPUoverrid_offset.ItemsSource = tmpList;
                comboBox_CPUoverrid_offset.SelectedItem = tmpValue;

                //CPUOverride_override
                tmpValue = XTUInfo.TuningControls.Find(x => x.Id == 2).ActiveValue;
                tmpList = XTUInfo.TuningControls.Find(x => x.Id == 2).SupportedValues;
                SL_CPUoverride_override.Maximum = tmpList.Count;
                // The minimum label uses the second supported entry and skips the first, while the
                // slider still spans the whole list.
                T_CPUoverride_overrideMin.Text = tmpList[1].ToString();
                T_CPUoverride_overrideMax.Text = tmpList[tmpList.Count - 1].ToString();
                comboBox_CPUoverride_override.ItemsSource = tmpList;
                // With an active value of 0, the combo box shows the fixed text "1.250" instead of
                // zero.
                if (tmpValue == 0)
                {
                    comboBox_CPUoverride_override.Text = "1.250"; ;
                }
                else
                {
                    comboBox_CPUoverride_override.Text = tmpValue.ToString("#.000");
                }
                // Current_Voltage_override holds the active value only in override mode and 0
                // otherwise, following the mode flag set above.
                if (XTUInfo.myCPUData.Current_Voltage_mode)
                {
                    XTUInfo.myCPUData.Current_Voltage_override = tmpValue;
                }
                else
                {
                    XTUInfo.myCPUData.Current_Voltage_override = 0;
                }
            }
            else
            {
                SP_CPUsetList.Children.Remove(SP_CPUVoltageSet);
            }
            //T_ratioOverride_1
            if (XTUInfo.TuningControls.Find(x => x.Id == 29) != null)
            {
                tmpValue = XTUInfo.TuningControls.Find(x => x.Id == 29).ActiveValue;
                tmpList = XTUInfo.TuningControls.Find(x => x.Id == 29).SupportedValues;
                // Read_OEM_list supplies CPU name fragments. If it returns null, the ratio list is
                // not trimmed.
                List<string> tmpitem = Global.RW_ini.Read_OEM_list("CacheRatioMax");
                if (tmpitem != null)
                {
                    string CPUType = XTUInfo.myCPUData.CPU_NAME.ToUpper();
                    // CustomMax starts as "80". Each fragment found in the CPU name, ignoring
                    // case, replaces it with that fragment's value from the OEM file, so the last
                    // match wins.
                    string CustomMax = "80";
                    foreach (string item in tmpitem)
                    {
                        if (CPUType.Contains(item.ToUpper()))
                        {
                            CustomMax = Global.RW_ini.Read_OEM("CacheRatioMax", item);
                        }
                    }
                    // The match is on text, so "80" finds an entry printed as "80" but not one
                    // printed as "80.0". If found, everything after it is removed: for a list from
                    // 8 to 100 in steps of 1 with CustomMax 80, the index is 72, Count minus 73 is
                    // 20, and 81 to 100 go, leaving 8 to 80.
                    int itemindex = tmpList.FindIndex(x => x.ToString() == CustomMax);
                    if (itemindex != -1)
                    {
                        tmpList.RemoveRange((itemindex + 1), tmpList.Count - (1 + itemindex));
                    }
                }
                SL_ratio1.Maximum = tmpList.Count;
                T_ratioIncMin1.Text = tmpList[0].ToString();
                T_ratioIncMax1.Text = tmpList[tmpList.Count - 1].ToString();
                comboBox_CPURatioMinc1.ItemsSource = tmpList;
                // The active ratio is shown as combo box text and stored as an int in
                // Current_Ratio1.
                comboBox_CPURatioMinc1.Text = tmpValue.ToString();
                XTUInfo.myCPUData.Current_Ratio1 = (int)tmpValue;
            }
            else
            {
                SP_ratioOverride.Children.Remove(SP_ratio1);
            }
            //CPU CacheRatioMax
            if (XTUInfo.TuningControls.Find(x => x.Id == 76) != null)
            {
                tmpValue = XTUInfo.TuningControls.Find(x => x.Id == 76).ActiveValue;
                // An active cache ratio of 0 falls back to the control's DefaultValue before it is
                // shown and stored.
                if (tmpValue == 0)
                {
                    tmpValue = XTUInfo.TuningControls.Find(x => x.Id == 76).DefaultValue;
                }
                // The cache ratio reuses ratio 1's slider maximum, labels and tmpList, so any OEM
                // trimming above applies to it too.
                SL_Cratio.Maximum = SL_ratio1.Maximum;
                T_CratioMin.Text = T_ratioIncMin1.Text;
                T_CratioMax.Text = T_ratioIncMax1.Text;
                comboBox_CPUCRatioMinc.ItemsSource = tmpList;
                comboBox_CPUCRatioMinc.Text = tmpValue.ToString();
                XTUInfo.myCPUData.Current_CacheRatio = (int)tmpValue;
            }
            else
            {
                SP_CPUsetList.Children.Remove(SP_CacheRatio);
            }
            //T_ratioOverride_2
            if (XTUInfo.TuningControls.Find(x => x.Id == 30) != null)
            {
                tmpValue = XTUInfo.TuningControls.Find(x => x.Id == 30).ActiveValue;
                // Ratios 2 to 8 all take ratio 1's bounds and list; only their active values come
                // from their own controls, and a missing control removes just its own row.
                SL_ratio2.Maximum = SL_ratio1.Maximum;
                T_ratioIncMin2.Text = T_ratioIncMin1.Text;
                T_ratioIncMax2.Text = T_ratioIncMax1.Text;
                comboBox_CPURatioMinc2.ItemsSource = tmpList;
                comboBox_CPURatioMinc2.Text = tmpValue.ToString();
                XTUInfo.myCPUData.Current_Ratio2 = (int)tmpValue;
            }
            else
            {
                SP_ratioOverride.Children.Remove(SP_ratio2);
            }
            //T_ratioOverride_3
            if (XTUInfo.TuningControls.Find(x => x.Id == 31) != null)
            {
                // Ratio 3 follows the same pattern, with its value cut to int for Current_Ratio3.
                tmpValue = XTUInfo.TuningControls.Find(x => x.Id == 31).ActiveValue;
                SL_ratio3.Maximum = SL_ratio1.Maximum;
                T_ratioIncMin3.Text = T_ratioIncMin1.Text;
                T_ratioIncMax3.Text = T_ratioIncMax1.Text;
                comboBox_CPURatioMinc3.ItemsSource = tmpList;
                comboBox_CPURatioMinc3.Text = tmpValue.ToString();
                XTUInfo.myCPUData.Current_Ratio3 = (int)tmpValue;
            }
            else
            {
                SP_ratioOverride.Children.Remove(SP_ratio3);
            }
            //T_ratioOverride_4
            if (XTUInfo.TuningControls.Find(x => x.Id == 32) != null)
            {
                tmpValue = XTUInfo.TuningControls.Find(x => x.Id == 32).ActiveValue;
                SL_ratio4.Maximum = SL_ratio1.Maximum;
                T_ratioIncMin4.Text = T_ratioIncMin1.Text;
                T_ratioIncMax4.Text = T_ratioIncMax1.Text;
                comboBox_CPURatioMinc4.ItemsSource = tmpList;
                comboBox_CPURatioMinc4.Text = tmpValue.ToString();
                XTUInfo.myCPUData.Current_Ratio4 = (int)tmpValue;
            }
            else
            {
                SP_ratioOverride.Children.Remove(SP_ratio4);
            }
            //T_ratioOverride_5
            if (XTUInfo.TuningControls.Find(x => x.Id == 42) != null)
            {
                // Controls 42 and 43 feed ratios 5 and 6 the same way, with each row removed on
                // its own when its control is absent.
                tmpValue = XTUInfo.TuningControls.Find(x => x.Id == 42).ActiveValue;
                SL_ratio5.Maximum = SL_ratio1.Maximum;
                T_ratioIncMin5.Text = T_ratioIncMin1.Text;
                T_ratioIncMax5.Text = T_ratioIncMax1.Text;
                comboBox_CPURatioMinc5.ItemsSource = tmpList;
                comboBox_CPURatioMinc5.Text = tmpValue.ToString();
                XTUInfo.myCPUData.Current_Ratio5 = (int)tmpValue;
            }
            else
            {
                SP_ratioOverride.Children.Remove(SP_ratio5);
            }
            //T_ratioOverride_6
            if (XTUInfo.TuningControls.Find(x => x.Id == 43) != null)
            {
                tmpValue = XTUInfo.TuningControls.Find(x => x.Id == 43).ActiveValue;
                SL_ratio6.Maximum = SL_ratio1.Maximum;
                T_ratioIncMin6.Text = T_ratioIncMin1.Text;
                T_ratioIncMax6.Text = T_ratioIncMax1.Text;
                comboBox_CPURatioMinc6.ItemsSource = tmpList;
                comboBox_CPURatioMinc6.Text = tmpValue.ToString();
                XTUInfo.myCPUData.Current_Ratio6 = (int)tmpValue;
            }
            else
            {
                SP_ratioOverride.Children.Remove(SP_ratio6);
            }
            //T_ratioOverride_7
            if (XTUInfo.TuningControls.Find(x => x.Id == 96) != null)
            {
                // Controls 96 and 97 feed ratios 7 and 8 the same way, still using ratio 1's list
                // and labels.
                tmpValue = XTUInfo.TuningControls.Find(x => x.Id == 96).ActiveValue;
                SL_ratio7.Maximum = SL_ratio1.Maximum;
                T_ratioIncMin7.Text = T_ratioIncMin1.Text;
                T_ratioIncMax7.Text = T_ratioIncMax1.Text;
                comboBox_CPURatioMinc7.ItemsSource = tmpList;
                comboBox_CPURatioMinc7.Text = tmpValue.ToString();
                XTUInfo.myCPUData.Current_Ratio7 = (int)tmpValue;
            }
            else
            {
                SP_ratioOverride.Children.Remove(SP_ratio7);
            }
            //T_ratioOverride_8
            if (XTUInfo.TuningControls.Find(x => x.Id == 97) != null)
            {
                tmpValue = XTUInfo.TuningControls.Find(x => x.Id == 97).ActiveValue;
                SL_ratio8.Maximum = SL_ratio1.Maximum;
                T_ratioIncMin8.Text = T_ratioIncMin1.Text;
                T_ratioIncMax8.Text = T_ratioIncMax1.Text;
                comboBox_CPURatioMinc8.ItemsSource = tmpList;
                comboBox_CPURatioMinc8.Text = tmpValue.ToString();
                XTUInfo.myCPUData.Current_Ratio8 = (int)tmpValue;
            }
            else
            {
                // This method removes rows but never adds a removed row back.
                SP_ratioOverride.Children.Remove(SP_ratio8);
            }
        }
    }
}
