/*
 * Builds the CPU tuning section of the system monitor page from the tuning controls in XTUInfo,
 * looked up by numeric Id. Each block handles one setting: power limits, VR, voltage, cache ratio
 * and the per-row ratio overrides. A block reads the control's active value and supported values,
 * fills the matching slider, min/max labels and combo box, and copies the starting value into
 * XTUInfo.myCPUData. When a control or capability flag is missing, the block removes its panel
 * from its parent stack panel instead. The ratio rows after control 29 reuse the list and slider
 * range built for the first ratio row, so the order of the blocks matters.
 */
using CC.SystemMonitor;
using System;
using System.Collections.Generic;
using System.Linq;

namespace CC
{
    /// <summary>
    /// Class for interaction logic for page_system_monitor.xaml
    /// 類別 page_system_monitor.xaml 的互動邏輯
    /// </summary>
    public partial class Page_system_monitor
    {
        /// <summary>
        /// Called once the tuning controls are loaded; the Current_* fields it sets in myCPUData
        /// are the starting values for later edits.
        /// </summary>
        private void Read_XTU_SetINFO()
        {
            // Reused by every block below; each block overwrites it before reading it.
            decimal idefaultvalue;
            // Reassigned per block; the value left after the control 29 block feeds the cache
            // ratio and all later ratio rows.
            List<decimal> XTUvalueList = new List<decimal>();
            // Supported values of the power-limit control (Id 48), shared by PL1 and PL2.
            List<decimal> PLvalueList = new List<decimal>();

            //load settings
            if (SupportPL)
            {
                // PL1 block, driven by control 48. Its filtered list is shared with the PL2
                // controls.
                if (XTUInfo.TuningControls.Find(x => x.Id == 48) != null)
                {
                    idefaultvalue = XTUInfo.TuningControls.Find(x => x.Id == 48).ActiveValue;
                    XTUvalueList = XTUInfo.TuningControls.Find(x => x.Id == 48).SupportedValues;
                    // Keeps the unfiltered control 48 list for the PL2 check below. It stays empty
                    // when control 48 is absent.
                    PLvalueList = XTUvalueList;
                    var SettingValueList = new List<decimal>();
                    for (int i = 0; i < XTUvalueList.Count; i++)
                    {
                        // Entries whose text equals the long marker value are left out of the list
                        // the user can pick from.
                        if (XTUvalueList[i].ToString() != "79228162514264337593543950335")
                            SettingValueList.Add(XTUvalueList[i]);
                    }
                    SL_powerlimit1.DataContext = SettingValueList;
                    // The slider maximum is the count of kept entries, and the labels show the
                    // first and last kept entries. SettingValueList must not be empty here, or
                    // index 0 throws.
                    SL_powerlimit1.Maximum = SettingValueList.Count;
                    T_PL1Min.Text = SettingValueList[0].ToString();
                    T_PL1Max.Text = SettingValueList[SettingValueList.Count - 1].ToString();
                    comboBox_CPUPL1Minc.ItemsSource = SettingValueList;

                    // PL2 has no value list of its own; it shows the same list object and range as
                    // PL1.
                    SL_powerlimit2.DataContext = SL_powerlimit1.DataContext;
                    SL_powerlimit2.Maximum = SL_powerlimit1.Maximum;

                    T_PL2Min.Text = T_PL1Min.Text;
                    T_PL2Max.Text = T_PL1Max.Text;
                    comboBox_CPUPL2Minc.ItemsSource = comboBox_CPUPL1Minc.ItemsSource;

                    // When the active value equals the first supported entry, the OEM PL1 default
                    // is shown instead. Otherwise the value is shown with three decimals, e.g. 45
                    // becomes "45.000".
                    if (idefaultvalue == XTUvalueList[0])
                    {
                        comboBox_CPUPL1Minc.Text = XTUInfo.myCPUData.PL1_Default.ToString();
                        XTUInfo.myCPUData.Current_PL1 = (int)XTUInfo.myCPUData.PL1_Default;
                    }
                    else
                    {
                        comboBox_CPUPL1Minc.Text = idefaultvalue.ToString("#.000");
                        XTUInfo.myCPUData.Current_PL1 = idefaultvalue;
                    }
                }
                else
                {
                    SP_powerlimitset.Children.Remove(SP_powerlimit_1);
                }

                // Power limit time block, driven by control 66, filtered the same way as PL1.
                if (XTUInfo.TuningControls.Find(new Predicate<Intel.Overclocking.SDK.Tuning.ClientTuningControl>(delegate (Intel.Overclocking.SDK.Tuning.ClientTuningControl X) { return X.Id == 66; })) != null)
                {
                    idefaultvalue = XTUInfo.TuningControls.Find(x => x.Id == 66).ActiveValue;
                    XTUvalueList = XTUInfo.TuningControls.Find(x => x.Id == 66).SupportedValues;

                    var SettingValueList = new List<decimal>();
                    for (int idx = 0; idx < XTUvalueList.Count; idx++)
                    {
                        if (XTUvalueList[idx].ToString() != "79228162514264337593543950335")
                            SettingValueList.Add(XTUvalueList[idx]);
                    }

                    SL_powerlimitTime.DataContext = SettingValueList;
                    SL_powerlimitTime.Maximum = SettingValueList.Count;
                    T_PLTMin.Text = SettingValueList[0].ToString();
                    T_PLTMax.Text = SettingValueList[SettingValueList.Count - 1].ToString();
                    comboBox_CPUPLTMinc.ItemsSource = SettingValueList;

                    comboBox_CPUPLTMinc.Text = idefaultvalue.ToString();
                    // The cast to int truncates a fractional time, e.g. 28.5 is stored as 28.
                    XTUInfo.myCPUData.Current_PLTime = (int)idefaultvalue;
                }
                else
                {
                    SP_powerlimitset.Children.Remove(SP_powerlimit_time);
                }

                // PL2 row is kept only if control 49 exists. Its value comes from control 47 when
                // present.
                if (XTUInfo.TuningControls.Find(new Predicate<Intel.Overclocking.SDK.Tuning.ClientTuningControl>(delegate (Intel.Overclocking.SDK.Tuning.ClientTuningControl X) { return X.Id == 49; })) != null)
                {
                    if (XTUInfo.TuningControls.Find(new Predicate<Intel.Overclocking.SDK.Tuning.ClientTuningControl>(delegate (Intel.Overclocking.SDK.Tuning.ClientTuningControl X) { return X.Id == 47; })) != null)
                    {
                        idefaultvalue = XTUInfo.TuningControls.Find(x => x.Id == 47).ActiveValue;
                    }
                    else
                    {
                        // Without control 47, the stored PL2 default is divided by 1000, e.g.
                        // 125000 becomes 125.
                        idefaultvalue = (decimal)XTUInfo.myCPUData.PL2_Default / 1000;
                    }

                    // The Count guard is needed because PLvalueList is empty when control 48 was
                    // absent. The first-entry rule then mirrors PL1 and shows the stored default.
                    if (PLvalueList.Count > 0 && idefaultvalue == PLvalueList[0])
                    {
                        comboBox_CPUPL2Minc.Text = XTUInfo.myCPUData.PL2_Default.ToString();
                        XTUInfo.myCPUData.Current_PL2 = (int)XTUInfo.myCPUData.PL2_Default;
                    }
                    else
                    {
                        comboBox_CPUPL2Minc.Text = idefaultvalue.ToString("#0.000");
                        XTUInfo.myCPUData.Current_PL2 = idefaultvalue;
                    }
                }
                else
                {
                    SP_powerlimitset.Children.Remove(SP_powerlimit_2);
                }
            }
            else
            {
                // Without power-limit support the whole group is removed, and the current values
                // are reset from the stored defaults with the same scaling as above.
                SP_CPUsetList.Children.Remove(SP_powerlimitset);
                //hide it and reset it
                XTUInfo.myCPUData.Current_PL1 = (int)XTUInfo.myCPUData.PL1_Default;
                XTUInfo.myCPUData.Current_PL2 = (decimal)XTUInfo.myCPUData.PL2_Default / 1000;
                XTUInfo.myCPUData.Current_PLTime = (int)XTUInfo.myCPUData.PLTime_Default;
            }

            //配置VR
            if (XTUInfo.TuningControls.Find(new Predicate<Intel.Overclocking.SDK.Tuning.ClientTuningControl>(delegate (Intel.Overclocking.SDK.Tuning.ClientTuningControl X) { return X.Id == 102; })) != null && SupportVR)
            {

                // VR block, used only when control 102 exists and SupportVR is set.
                idefaultvalue = XTUInfo.TuningControls.Find(x => x.Id == 102).ActiveValue;
                XTUvalueList = XTUInfo.TuningControls.Find(x => x.Id == 102).SupportedValues;

                //移除不支持的選項
                var SettingValueList = new List<decimal>();
                // Set when the marker value appears among the supported values. The auto checkbox
                // is then offered.
                bool setAuto = false;
                for (int i = 0; i < XTUvalueList.Count; i++)
                {
                    if (XTUvalueList[i].ToString() != "79228162514264337593543950335")
                        SettingValueList.Add(XTUvalueList[i]);
                    else
                        setAuto = true;
                }

                SL_VR.DataContext = SettingValueList;
                SL_VR.Maximum = SettingValueList.Count;
                T_CVRMin.Text = SettingValueList[0].ToString();
                T_CVRMax.Text = SettingValueList[SettingValueList.Count - 1].ToString();
                comboBox_CPUVRMinc.ItemsSource = SettingValueList;
                // With auto offered, an active value equal to the marker means auto is on. The
                // combo then shows the first real entry as the value to use if auto is later
                // cleared.
                if (setAuto)
                {
                    check_VRAuto.Visibility = System.Windows.Visibility.Visible;
                    if (idefaultvalue.ToString() == "79228162514264337593543950335")
                    {
                        check_VRAuto.IsChecked = true;
                        comboBox_CPUVRMinc.Text = SettingValueList[0].ToString();
                        XTUInfo.myCPUData.Current_VRAuto = true;
                        XTUInfo.myCPUData.Current_VR = SettingValueList[0];
                    }
                    else
                    {
                        XTUInfo.myCPUData.Current_VRAuto = false;
                        comboBox_CPUVRMinc.Text = idefaultvalue.ToString("#0.00");
                        XTUInfo.myCPUData.Current_VR = idefaultvalue;
                    }
                }
                else
                {
                    // No marker in the list, so the auto box is hidden and the active value is
                    // shown with two decimals.
                    XTUInfo.myCPUData.Current_VRAuto = false;
                    check_VRAuto.Visibility = System.Windows.Visibility.Hidden;
                    comboBox_CPUVRMinc.Text = idefaultvalue.ToString("#0.00");
                    XTUInfo.myCPUData.Current_VR = idefaultvalue;
                }
            }
            else
            {
                SP_CPUsetList.Children.Remove(SP_VRset);
            }

            //配置Voltage
            if (SupportVoltage)
            {
                // Voltage block. A nonzero active value of control 2 selects override mode, which
                // shows the override and offset panels. Zero selects adaptive mode, which shows
                // only the adaptive panel. Current_Voltage_mode records the choice for the
                // override value below.
                if (XTUInfo.TuningControls.Find(x => x.Id == 2).ActiveValue != 0)
                {
                    BTN_CPUOverride.IsChecked = true;
                    CPUAdaptive_value.Visibility = System.Windows.Visibility.Hidden;
                    CPUoverride_override_value.Visibility = System.Windows.Visibility.Visible;
                    CPUoverrid_offset_value.Visibility = System.Windows.Visibility.Visible;
                    XTUInfo.myCPUData.Current_Voltage_mode = true;
                }
                else
                {
                    BTN_CPUAdaptive.IsChecked = true;
                    CPUAdaptive_value.Visibility = System.Windows.Visibility.Visible;
                    CPUoverride_override_value.Visibility = System.Windows.Visibility.Hidden;
                    CPUoverrid_offset_value.Visibility = System.Windows.Visibility.Hidden;
                    XTUInfo.myCPUData.Current_Voltage_mode = false;
                }

                // Control 34's supported values feed both the adaptive slider and the
                // override-mode offset slider, and both start at its active value. Unlike the
                // filtered blocks, this list is used unfiltered.
                idefaultvalue = XTUInfo.TuningControls.Find(x => x.Id == 34).ActiveValue;
                XTUvalueList = XTUInfo.TuningControls.Find(x => x.Id == 34).SupportedValues;
                SL_CPUAdaptive.Maximum = XTUvalueList.Count;
                T_CPUAdaptiveMin.Text = XTUvalueList[0].ToString();
                T_CPUAdaptiveMax.Text = XTUvalueList[XTUvalueList.Count - 1].ToString();
                comboBox_CPUAdaptive.ItemsSource = XTUvalueList;
                comboBox_CPUAdaptive.SelectedItem = idefaultvalue;
                // The cast to int drops any fraction of the offset.
                XTUInfo.myCPUData.Current_Voltage_Offset = (int)idefaultvalue;

                SL_CPUoverrid_offset.Maximum = XTUvalueList.Count;
                T_CPUoverrid_offsetMin.Text = XTUvalueList[0].ToString();
                T_CPUoverrid_offsetMax.Text = XTUvalueList[XTUvalueList.Count - 1].ToString();
                comboBox_CPUoverrid_offset.ItemsSource = XTUvalueList;
                comboBox_CPUoverrid_offset.SelectedItem = idefaultvalue;

                // Override value from control 2. Its min label shows the second supported entry,
                // not the first.
                idefaultvalue = XTUInfo.TuningControls.Find(x => x.Id == 2).ActiveValue;
                XTUvalueList = XTUInfo.TuningControls.Find(x => x.Id == 2).SupportedValues;
                SL_CPUoverride_override.Maximum = XTUvalueList.Count;
                T_CPUoverride_overrideMin.Text = XTUvalueList[1].ToString();
                T_CPUoverride_overrideMax.Text = XTUvalueList[XTUvalueList.Count - 1].ToString();
                comboBox_CPUoverride_override.ItemsSource = XTUvalueList;
                // An active value of 0 means no override, so "1.250" is shown as the starting
                // text.
                if (idefaultvalue == 0)
                    comboBox_CPUoverride_override.Text = "1.250";
                else
                    comboBox_CPUoverride_override.Text = idefaultvalue.ToString("#.000");

                // The override value is kept only in override mode; adaptive mode stores 0.
                if (XTUInfo.myCPUData.Current_Voltage_mode)
                    XTUInfo.myCPUData.Current_Voltage_override = (int)idefaultvalue;
                else
                    XTUInfo.myCPUData.Current_Voltage_override = 0;
            }
            else
            {
                SP_CPUsetList.Children.Remove(SP_CPUVoltageSet);
            }

            //load ratio info
            if (XTUInfo.TuningControls.Find(new Predicate<Intel.Overclocking.SDK.Tuning.ClientTuningControl>(delegate (Intel.Overclocking.SDK.Tuning.ClientTuningControl X) { return X.Id == 29; })) != null)
            {
                // First ratio row, driven by control 29. Its possibly trimmed list and range are
                // reused by the cache ratio and rows 2 to 8.
                idefaultvalue = XTUInfo.TuningControls.Find(x => x.Id == 29).ActiveValue;
                XTUvalueList = XTUInfo.TuningControls.Find(x => x.Id == 29).SupportedValues;

                //換成自訂值
                List<string> OEMCustomMaxValueList = Global.RW_ini.Read_OEM_list("CacheRatioMax");

                // An OEM list under CacheRatioMax can cap the highest ratio offered. The list is
                // read as null when there is no such list.
                if (OEMCustomMaxValueList != null)
                {
                    // Uppercasing both sides makes the name match case-insensitive. If several OEM
                    // names are substrings of the CPU name, the last one in the list wins.
                    string NowCPUName = XTUInfo.myCPUData.CPU_NAME.ToUpper();
                    // Used as the cap when no OEM name matches.
                    string CustomMax = "80";

                    foreach (string CPUTypeName in OEMCustomMaxValueList)
                    {
                        if (NowCPUName.Contains(CPUTypeName.ToUpper()))
                            CustomMax = Global.RW_ini.Read_OEM("CacheRatioMax", CPUTypeName);
                    }

                    // The cap applies only if some entry's text equals CustomMax exactly.
                    // Everything after it is then removed. Example: values 30..50 (21 entries),
                    // cap "45" is found at index 15, and RemoveRange(16, 20 - 15) drops 46..50. If
                    // no entry matches, the list stays whole.
                    int restrictionvalue = XTUvalueList.FindIndex(x => x.ToString() == CustomMax);
                    if (restrictionvalue != -1)
                        XTUvalueList.RemoveRange(restrictionvalue + 1, (XTUvalueList.Count - 1) - restrictionvalue);
                }

                // Slider maximum is the count of the trimmed list.
                SL_ratio1.Maximum = XTUvalueList.Count;
                T_ratioIncMin1.Text = XTUvalueList[0].ToString();
                T_ratioIncMax1.Text = XTUvalueList[XTUvalueList.Count - 1].ToString();
                comboBox_CPURatioMinc1.ItemsSource = XTUvalueList;
                comboBox_CPURatioMinc1.Text = idefaultvalue.ToString();
                XTUInfo.myCPUData.Current_Ratio1 = (int)idefaultvalue;
            }
            else
            {
                // Removing SP_ratio1 hides the row. The later rows still copy SL_ratio1's range
                // and labels, which stay as the XAML defines them.
                SP_ratioOverride.Children.Remove(SP_ratio1);
            }

            if (XTUInfo.TuningControls.Find(new Predicate<Intel.Overclocking.SDK.Tuning.ClientTuningControl>(delegate (Intel.Overclocking.SDK.Tuning.ClientTuningControl X) { return X.Id == 76; })) != null)
            {
                idefaultvalue = XTUInfo.TuningControls.Find(x => x.Id == 76).ActiveValue;
                if (idefaultvalue == 0)//不知為何 有時會讀不到數值, 故抓其他的數字來做替代 
                    idefaultvalue = XTUInfo.TuningControls.Find(x => x.Id == 76).DefaultValue;

                // Cache ratio reuses the first ratio row's range, labels and list, so it must run
                // after the control 29 block.
                SL_Cratio.Maximum = SL_ratio1.Maximum;
                T_CratioMin.Text = T_ratioIncMin1.Text;
                T_CratioMax.Text = T_ratioIncMax1.Text;
                comboBox_CPUCRatioMinc.ItemsSource = XTUvalueList;
                comboBox_CPUCRatioMinc.Text = idefaultvalue.ToString();
                // The cast to int keeps only the whole ratio.
                XTUInfo.myCPUData.Current_CacheRatio = (int)idefaultvalue;
            }
            else
            {
                // Control 76 absent: the cache ratio panel is removed from the CPU settings list.
                SP_CPUsetList.Children.Remove(SP_CacheRatio);
            }

            if (XTUInfo.TuningControls.Find(new Predicate<Intel.Overclocking.SDK.Tuning.ClientTuningControl>(delegate (Intel.Overclocking.SDK.Tuning.ClientTuningControl X) { return X.Id == 30; })) != null)
            {
                // Ratio rows 2 to 8 (controls 30, 31, 32, 42, 43, 96, 97) differ only in Id and
                // widgets. Each takes its own active value but shares the first row's range,
                // labels and list.
                idefaultvalue = XTUInfo.TuningControls.Find(x => x.Id == 30).ActiveValue;
                SL_ratio2.Maximum = SL_ratio1.Maximum;
                T_ratioIncMin2.Text = T_ratioIncMin1.Text;
                T_ratioIncMax2.Text = T_ratioIncMax1.Text;
                comboBox_CPURatioMinc2.ItemsSource = XTUvalueList;
                comboBox_CPURatioMinc2.Text = idefaultvalue.ToString();
                XTUInfo.myCPUData.Current_Ratio2 = (int)idefaultvalue;
            }
            else
            {
                // A missing control removes only its own row from SP_ratioOverride. The other rows
                // keep their settings.
                SP_ratioOverride.Children.Remove(SP_ratio2);
            }

            if (XTUInfo.TuningControls.Find(new Predicate<Intel.Overclocking.SDK.Tuning.ClientTuningControl>(delegate (Intel.Overclocking.SDK.Tuning.ClientTuningControl X) { return X.Id == 31; })) != null)
            {
                idefaultvalue = XTUInfo.TuningControls.Find(x => x.Id == 31).ActiveValue;


                SL_ratio3.Maximum = SL_ratio1.Maximum;
                T_ratioIncMin3.Text = T_ratioIncMin1.Text;
                T_ratioIncMax3.Text = T_ratioIncMax1.Text;
                comboBox_CPURatioMinc3.ItemsSource = XTUvalueList;
                comboBox_CPURatioMinc3.Text = idefaultvalue.ToString();
                // Cast to int, like the other ratio rows.
                XTUInfo.myCPUData.Current_Ratio3 = (int)idefaultvalue;
            }
            else
            {
                SP_ratioOverride.Children.Remove(SP_ratio3);
            }

            if (XTUInfo.TuningControls.Find(new Predicate<Intel.Overclocking.SDK.Tuning.ClientTuningControl>(delegate (Intel.Overclocking.SDK.Tuning.ClientTuningControl X) { return X.Id == 32; })) != null)
            {
                idefaultvalue = XTUInfo.TuningControls.Find(x => x.Id == 32).ActiveValue;

                SL_ratio4.Maximum = SL_ratio1.Maximum;
                T_ratioIncMin4.Text = T_ratioIncMin1.Text;
                T_ratioIncMax4.Text = T_ratioIncMax1.Text;
                comboBox_CPURatioMinc4.ItemsSource = XTUvalueList;
                comboBox_CPURatioMinc4.Text = idefaultvalue.ToString();
                XTUInfo.myCPUData.Current_Ratio4 = (int)idefaultvalue;
            }
            else
            {
                // As with the other ratio rows, a missing control removes only this row.
                SP_ratioOverride.Children.Remove(SP_ratio4);
            }

            if (XTUInfo.TuningControls.Find(new Predicate<Intel.Overclocking.SDK.Tuning.ClientTuningControl>(delegate (Intel.Overclocking.SDK.Tuning.ClientTuningControl X) { return X.Id == 42; })) != null)
            {
                idefaultvalue = XTUInfo.TuningControls.Find(x => x.Id == 42).ActiveValue;
                SL_ratio5.Maximum = SL_ratio1.Maximum;
                T_ratioIncMin5.Text = T_ratioIncMin1.Text;
                T_ratioIncMax5.Text = T_ratioIncMax1.Text;
                comboBox_CPURatioMinc5.ItemsSource = XTUvalueList;
                comboBox_CPURatioMinc5.Text = idefaultvalue.ToString();
                XTUInfo.myCPUData.Current_Ratio5 = (int)idefaultvalue;
            }
            else
            {
                SP_ratioOverride.Children.Remove(SP_ratio5);
            }

            if (XTUInfo.TuningControls.Find(new Predicate<Intel.Overclocking.SDK.Tuning.ClientTuningControl>(delegate (Intel.Overclocking.SDK.Tuning.ClientTuningControl X) { return X.Id == 43; })) != null)
            {
                idefaultvalue = XTUInfo.TuningControls.Find(x => x.Id == 43).ActiveValue;
                SL_ratio6.Maximum = SL_ratio1.Maximum;
                T_ratioIncMin6.Text = T_ratioIncMin1.Text;
                T_ratioIncMax6.Text = T_ratioIncMax1.Text;
                comboBox_CPURatioMinc6.ItemsSource = XTUvalueList;
                comboBox_CPURatioMinc6.Text = idefaultvalue.ToString();
                XTUInfo.myCPUData.Current_Ratio6 = (int)idefaultvalue;
            }
            else
            {
                SP_ratioOverride.Children.Remove(SP_ratio6);
            }

            if (XTUInfo.TuningControls.Find(new Predicate<Intel.Overclocking.SDK.Tuning.ClientTuningControl>(delegate (Intel.Overclocking.SDK.Tuning.ClientTuningControl X) { return X.Id == 96; })) != null)
            {
                // Control 96 fills the seventh ratio row with the same shared range and list.
                idefaultvalue = XTUInfo.TuningControls.Find(x => x.Id == 96).ActiveValue;
                SL_ratio7.Maximum = SL_ratio1.Maximum;
                T_ratioIncMin7.Text = T_ratioIncMin1.Text;
                T_ratioIncMax7.Text = T_ratioIncMax1.Text;
                comboBox_CPURatioMinc7.ItemsSource = XTUvalueList;
                comboBox_CPURatioMinc7.Text = idefaultvalue.ToString();
                XTUInfo.myCPUData.Current_Ratio7 = (int)idefaultvalue;
            }
            else
            {
                SP_ratioOverride.Children.Remove(SP_ratio7);
            }

            if (XTUInfo.TuningControls.Find(new Predicate<Intel.Overclocking.SDK.Tuning.ClientTuningControl>(delegate (Intel.Overclocking.SDK.Tuning.ClientTuningControl X) { return X.Id == 97; })) != null)
            {
                // The last ratio row, control 97, follows the same pattern. Nothing after it
                // depends on XTUvalueList.
                idefaultvalue = XTUInfo.TuningControls.Find(x => x.Id == 97).ActiveValue;
                SL_ratio8.Maximum = SL_ratio1.Maximum;
                T_ratioIncMin8.Text = T_ratioIncMin1.Text;
                T_ratioIncMax8.Text = T_ratioIncMax1.Text;
                comboBox_CPURatioMinc8.ItemsSource = XTUvalueList;
                comboBox_CPURatioMinc8.Text = idefaultvalue.ToString();
                XTUInfo.myCPUData.Current_Ratio8 = (int)idefaultvalue;
            }
            else
            {
                SP_ratioOverride.Children.Remove(SP_ratio8);
            }
        }
    }
}
