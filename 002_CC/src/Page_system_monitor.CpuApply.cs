/*
 * Moves CPU tuning values between the tuning controls in XTUInfo and the page's combo boxes, in
 * both directions. Read_XTU_DefaultINFO fills the boxes with default power limits, ratios and
 * voltage offset and clears the overclock flag. Set_CPUOC compares each box with the cached value
 * in XTUInfo.myCPUData and writes only the entries that differ. For voltage it also records
 * override and offset in the registry, then reloads the controls and re-reads the current
 * settings. Check_CPU_OC_Status raises _cpuoc when any core ratio box exceeds its control default,
 * and both paths report that flag through Update_FanAuto_Status.
 */
namespace CC
{
    using System;
    using System.Linq;
    using System.Management;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Controls.Primitives;
    using System.Windows.Media.Animation;
    using Intel.Overclocking.SDK.Tuning;
    using Microsoft.Win32;




    public partial class Page_system_monitor : UserControl
    {
        /// <summary>
        /// Fills the CPU boxes with default values and resets the voltage UI to adaptive mode. A
        /// box is filled only when its tuning control exists or a myCPUData default is nonzero;
        /// otherwise the box keeps whatever text it already had.
        /// </summary>
        private void Read_XTU_DefaultINFO()
        {
            decimal value;
            if (XTUInfo.TuningControls.Find(x => x.Id == 48) != null)
            {
                // The PL1 default is divided by 1000 and shown with three decimals, so 45000
                // becomes "45.000". Set_CPUOC compares against this same "#0.000" format.
                value = (decimal)XTUInfo.myCPUData.PL1_Default / 1000;
                comboBox_CPUPL1Minc.Text = value.ToString("#0.000");
            }
            // A nonzero PLTime default in myCPUData wins; the default of control 66 is used only
            // when that value is zero.
            if (XTUInfo.myCPUData.PLTime_Default != 0)
            {
                value = (decimal)XTUInfo.myCPUData.PLTime_Default;
                comboBox_CPUPLTMinc.Text = value.ToString();
            }
            else if (XTUInfo.TuningControls.Find(x => x.Id == 66) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 66).DefaultValue;
                comboBox_CPUPLTMinc.Text = value.ToString();
            }

            if (XTUInfo.TuningControls.Find(x => x.Id == 49) != null)
            {
                value = ((decimal)XTUInfo.myCPUData.PL2_Default) / 1000;
                comboBox_CPUPL2Minc.Text = value.ToString("#0.000");
            }
            // A nonzero VR default in myCPUData takes priority over control 102. If it equals
            // uint.MaxValue, auto is checked, but the number is still written into the box.
            if (XTUInfo.myCPUData.VR_Default != 0)
            {
                value = (decimal)XTUInfo.myCPUData.VR_Default;
                comboBox_CPUVRMinc.Text = value.ToString("#0.00");
                check_VRAuto.IsChecked = value.Equals((decimal)uint.MaxValue) ? true : false;
            }
            else if (XTUInfo.TuningControls.Find(x => x.Id == 102) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 102).DefaultValue;
                // The default is compared as text against the same sentinel that Set_CPUOC writes
                // when auto is checked. A match only ticks auto and leaves the VR box untouched.
                if (value.ToString() == "79228162514264337593543950335")
                {
                    check_VRAuto.IsChecked = true;
                }
                else
                {
                    check_VRAuto.IsChecked = false;
                    comboBox_CPUVRMinc.Text = value.ToString("#0.00");
                    // The VR limit grid is made visible only in this branch, when the control
                    // default is a real value.
                    grid_VRlimit.Visibility = Visibility.Visible;
                }
            }


            // Ratio boxes 1 to 8 take the defaults of controls 29, 30, 31, 32, 42, 43, 96 and 97
            // in that order, and the cache ratio box takes control 76. Set_CPUOC writes back to
            // these same IDs.
            if (XTUInfo.TuningControls.Find(x => x.Id == 29) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 29).DefaultValue;
                comboBox_CPURatioMinc1.Text = value.ToString();
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 30) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 30).DefaultValue;
                comboBox_CPURatioMinc2.Text = value.ToString();
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 31) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 31).DefaultValue;
                comboBox_CPURatioMinc3.Text = value.ToString();
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 32) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 32).DefaultValue;
                comboBox_CPURatioMinc4.Text = value.ToString();
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 42) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 42).DefaultValue;
                comboBox_CPURatioMinc5.Text = value.ToString();
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 43) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 43).DefaultValue;
                comboBox_CPURatioMinc6.Text = value.ToString();
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 96) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 96).DefaultValue;
                comboBox_CPURatioMinc7.Text = value.ToString();
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 97) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 97).DefaultValue;
                comboBox_CPURatioMinc8.Text = value.ToString();
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 76) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 76).DefaultValue;
                comboBox_CPUCRatioMinc.Text = value.ToString();
            }

            // Defaults always show adaptive voltage mode: the adaptive panel is visible and both
            // override panels are hidden.
            BTN_CPUAdaptive.IsChecked = true;
            CPUAdaptive_value.Visibility = Visibility.Visible;
            CPUoverride_override_value.Visibility = Visibility.Hidden;
            CPUoverrid_offset_value.Visibility = Visibility.Hidden;

            // Three sources are tried in order. First is the top byte of the WMI value, then the
            // offset above 32768, then the raw offset. The result goes into both the adaptive and
            // offset boxes.
            int WMIValue = Global.RW_REG.WMI_69();
            if ((WMIValue >> 24) != 0)
            {
                // A nonzero top byte is scaled by -10, so 0x05000000 gives 5 and a value of -50.
                // Because >> on an int keeps the sign, a top byte of 0xFB gives -5 and a value of
                // +50.
                value = -(WMIValue >> 24) * 10;

            }
            else if (XTUInfo.myCPUData.voltage_offset > 32768)
            {
                // Offsets above 32768 are read as negative counted back from 65535, so 65485 gives
                // -50.
                value = -(65535 - XTUInfo.myCPUData.voltage_offset);

            }
            else
            {
                value = XTUInfo.myCPUData.voltage_offset;
            }

            comboBox_CPUoverrid_offset.Text = value.ToString();
            comboBox_CPUAdaptive.Text = value.ToString();
            comboBox_CPUoverride_override.Text = "0";
            // After defaults are loaded the CPU counts as not overclocked, and the fan state is
            // updated with that flag.
            _cpuoc = false;
            Update_FanAuto_Status(1, _cpuoc);

        }

        /// <summary>
        /// Writes every changed box to its tuning control and updates the myCPUData cache before
        /// each write. A box counts as changed when the cached value, formatted as on load, differs
        /// from its text. Convert throws on non-numeric text, leaving earlier writes applied and
        /// later ones skipped.
        /// </summary>
        private void Set_CPUOC()
        {
            decimal valueToSerialize = 0;
            // Power limit boxes are considered only when SupportPL is set. Both PL values are
            // written as typed, without the divide by 1000 used on load.
            if (SupportPL)
            {
                if (XTUInfo.myCPUData.Current_PL1.ToString("#0.000") != comboBox_CPUPL1Minc.Text)
                {
                    XTUInfo.myCPUData.Current_PL1 = Convert.ToDecimal(comboBox_CPUPL1Minc.Text);
                    XTUInfo.Write_XTU(48, XTUInfo.myCPUData.Current_PL1);
                }
                if (XTUInfo.myCPUData.Current_PLTime.ToString() != comboBox_CPUPLTMinc.Text)
                {
                    XTUInfo.myCPUData.Current_PLTime = Convert.ToUInt16(comboBox_CPUPLTMinc.Text);
                    XTUInfo.Write_XTU(66, XTUInfo.myCPUData.Current_PLTime);
                }
                if (XTUInfo.myCPUData.Current_PL2.ToString("#0.000") != comboBox_CPUPL2Minc.Text)
                {
                    XTUInfo.myCPUData.Current_PL2 = Convert.ToDecimal(comboBox_CPUPL2Minc.Text);
                    XTUInfo.Write_XTU(47, XTUInfo.myCPUData.Current_PL2);
                }
            }
            if (SupportVR)
            {
                // A write happens when either the VR number or the auto checkbox differs from the
                // cache. Either change sends a single write to control 102.
                if (XTUInfo.myCPUData.Current_VR.ToString("#0.00") != comboBox_CPUVRMinc.Text || XTUInfo.myCPUData.Current_VRAuto != check_VRAuto.IsChecked)
                {
                    if (check_VRAuto.IsChecked == true)
                    {
                        // In auto mode the sentinel is written instead of the box value, and
                        // Current_VR is left unchanged.
                        valueToSerialize = Convert.ToDecimal("79228162514264337593543950335");
                        XTUInfo.myCPUData.Current_VRAuto = true;
                    }
                    else
                    {
                        XTUInfo.myCPUData.Current_VRAuto = false;
                        XTUInfo.myCPUData.Current_VR = Convert.ToDecimal(comboBox_CPUVRMinc.Text);
                        valueToSerialize = Convert.ToDecimal(XTUInfo.myCPUData.Current_VR);
                    }
                    XTUInfo.Write_XTU(102, valueToSerialize);
                }

            }
            // Each ratio box is parsed as Int16, so text outside -32768..32767 or with decimals
            // throws. Only ratios that differ from the cache are written.
            if (XTUInfo.myCPUData.Current_Ratio1.ToString() != comboBox_CPURatioMinc1.Text)
            {
                XTUInfo.myCPUData.Current_Ratio1 = Convert.ToInt16(comboBox_CPURatioMinc1.Text);
                XTUInfo.Write_XTU(29, XTUInfo.myCPUData.Current_Ratio1);
            }
            if (XTUInfo.myCPUData.Current_Ratio2.ToString() != comboBox_CPURatioMinc2.Text)
            {
                XTUInfo.myCPUData.Current_Ratio2 = Convert.ToInt16(comboBox_CPURatioMinc2.Text);
                XTUInfo.Write_XTU(30, XTUInfo.myCPUData.Current_Ratio2);
            }
            if (XTUInfo.myCPUData.Current_Ratio3.ToString() != comboBox_CPURatioMinc3.Text)
            {
                XTUInfo.myCPUData.Current_Ratio3 = Convert.ToInt16(comboBox_CPURatioMinc3.Text);
                XTUInfo.Write_XTU(31, XTUInfo.myCPUData.Current_Ratio3);
            }
            if (XTUInfo.myCPUData.Current_Ratio4.ToString() != comboBox_CPURatioMinc4.Text)
            {
                XTUInfo.myCPUData.Current_Ratio4 = Convert.ToInt16(comboBox_CPURatioMinc4.Text);
                XTUInfo.Write_XTU(32, XTUInfo.myCPUData.Current_Ratio4);
            }
            if (XTUInfo.myCPUData.Current_Ratio5.ToString() != comboBox_CPURatioMinc5.Text)
            {
                XTUInfo.myCPUData.Current_Ratio5 = Convert.ToInt16(comboBox_CPURatioMinc5.Text);
                XTUInfo.Write_XTU(42, XTUInfo.myCPUData.Current_Ratio5);
            }
            if (XTUInfo.myCPUData.Current_Ratio6.ToString() != comboBox_CPURatioMinc6.Text)
            {
                XTUInfo.myCPUData.Current_Ratio6 = Convert.ToInt16(comboBox_CPURatioMinc6.Text);
                XTUInfo.Write_XTU(43, XTUInfo.myCPUData.Current_Ratio6);
            }
            if (XTUInfo.myCPUData.Current_Ratio7.ToString() != comboBox_CPURatioMinc7.Text)
            {
                XTUInfo.myCPUData.Current_Ratio7 = Convert.ToInt16(comboBox_CPURatioMinc7.Text);
                XTUInfo.Write_XTU(96, XTUInfo.myCPUData.Current_Ratio7);
            }
            if (XTUInfo.myCPUData.Current_Ratio8.ToString() != comboBox_CPURatioMinc8.Text)
            {
                XTUInfo.myCPUData.Current_Ratio8 = Convert.ToInt16(comboBox_CPURatioMinc8.Text);
                XTUInfo.Write_XTU(97, XTUInfo.myCPUData.Current_Ratio8);
            }
            if (XTUInfo.myCPUData.Current_CacheRatio.ToString() != comboBox_CPUCRatioMinc.Text)
            {
                XTUInfo.myCPUData.Current_CacheRatio = Convert.ToInt16(comboBox_CPUCRatioMinc.Text);
                XTUInfo.Write_XTU(76, XTUInfo.myCPUData.Current_CacheRatio);
            }

            if (SupportVoltage)
            {
                // The XTUInfo subkey under the ControlCenter2.0 key is created if absent. The
                // registry values below are written to it.
                RegistryKey CCKey = Registry.CurrentUser.OpenSubKey("Software\\ControlCenter2.0", true);
                if (!CCKey.GetSubKeyNames().Contains("XTUInfo"))
                {
                    CCKey.CreateSubKey("XTUInfo");
                }
                if (BTN_CPUOverride.IsChecked == true)
                {
                    // Override mode rewrites all three voltage values when the override box, the
                    // offset box or the stored mode differs from the UI.
                    if (XTUInfo.myCPUData.Current_Voltage_override.ToString() != comboBox_CPUoverride_override.Text ||
                        XTUInfo.myCPUData.Current_Voltage_Offset.ToString() != comboBox_CPUoverrid_offset.Text ||
                        XTUInfo.myCPUData.Current_Voltage_mode != BTN_CPUOverride.IsChecked)
                    {
                        XTUInfo.myCPUData.Current_Voltage_mode = true;
                        XTUInfo.myCPUData.Current_Voltage_override = Convert.ToDecimal(comboBox_CPUoverride_override.Text);
                        XTUInfo.myCPUData.Current_Voltage_Offset = Convert.ToInt16(comboBox_CPUoverrid_offset.Text);
                        XTUInfo.Write_XTU(2, XTUInfo.myCPUData.Current_Voltage_override);
                        XTUInfo.Write_XTU(34, XTUInfo.myCPUData.Current_Voltage_Offset);
                        // The override is stored as an integer DWORD in thousandths, so 1.250 is
                        // saved as 1250.
                        Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Voltage_Override", (int)(XTUInfo.myCPUData.Current_Voltage_override * 1000), RegistryValueKind.DWord);
                        if (XTUInfo.myCPUData.Current_Voltage_Offset < 0)
                        {
                            // A negative offset is stored as its magnitude with bit 31 set. For
                            // example, -50 gives 50 + 0x80000000 = 0x80000032, and the int cast
                            // keeps those bits for the DWORD.
                            long ss = XTUInfo.myCPUData.Current_Voltage_Offset * -1;
                            ss += 0x80000000;
                            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Voltage_Offset", (int)ss, RegistryValueKind.DWord);
                        }
                        else
                        {
                            // Zero and positive offsets are stored unchanged.
                            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Voltage_Offset", XTUInfo.myCPUData.Current_Voltage_Offset, RegistryValueKind.DWord);
                        }
                    }
                }
                else
                {
                    // Adaptive mode reads its offset from the adaptive box, not the offset box
                    // used in override mode.
                    if (XTUInfo.myCPUData.Current_Voltage_Offset.ToString() != comboBox_CPUAdaptive.Text ||
                        XTUInfo.myCPUData.Current_Voltage_mode != BTN_CPUOverride.IsChecked)
                    {
                        // Switching to adaptive clears the cached override to 0 and writes 0 to
                        // control 2, so the registry also records an override of 0.
                        XTUInfo.myCPUData.Current_Voltage_mode = false;
                        XTUInfo.myCPUData.Current_Voltage_override = 0;
                        XTUInfo.myCPUData.Current_Voltage_Offset = Convert.ToInt16(comboBox_CPUAdaptive.Text);
                        XTUInfo.Write_XTU(2, (decimal)0);
                        XTUInfo.Write_XTU(34, XTUInfo.myCPUData.Current_Voltage_Offset);
                        Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Voltage_Override", (int)(XTUInfo.myCPUData.Current_Voltage_override * 1000), RegistryValueKind.DWord);
                        if (XTUInfo.myCPUData.Current_Voltage_Offset < 0)
                        {
                            long ss = XTUInfo.myCPUData.Current_Voltage_Offset * -1;
                            ss += 0x80000000;
                            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Voltage_Offset", (int)ss, RegistryValueKind.DWord);
                        }
                        else
                        {
                            Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Voltage_Offset", XTUInfo.myCPUData.Current_Voltage_Offset, RegistryValueKind.DWord);
                        }
                    }
                }
            }
            // After all writes the tuning controls are fetched again so the reload sees current
            // values. Read_XTU_SetINFO runs with SL_Init false, and the flag is set back to true
            // once it returns.
            XTUInfo.Write_package2_WMI3();
            XTUInfo.TuningControls = XTUInfo.tuningInfo.GetAvailableControls();
            SL_Init = false;
            Read_XTU_SetINFO();
            SL_Init = true;
        }

        /// <summary>
        /// Recomputes _cpuoc from the eight core ratio boxes and passes the result to
        /// Update_FanAuto_Status. The cache ratio box is not checked.
        /// </summary>
        private void Check_CPU_OC_Status()
        {
            _cpuoc = false;
            decimal value;
            // Each ratio counts as overclocked only when its control exists and the box value is
            // strictly greater than the control default. With a default of 45, "45" leaves the
            // flag alone and "47" sets it.
            if (XTUInfo.TuningControls.Find(x => x.Id == 29) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 29).DefaultValue;
                // Convert.ToDecimal throws on empty or non-numeric box text, which stops the check
                // before the fan status update.
                if (Convert.ToDecimal(comboBox_CPURatioMinc1.Text) > value)
                {
                    _cpuoc = true;
                }
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 30) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 30).DefaultValue;
                if (Convert.ToDecimal(comboBox_CPURatioMinc2.Text) > value)
                {
                    _cpuoc = true;
                }
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 31) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 31).DefaultValue;
                if (Convert.ToDecimal(comboBox_CPURatioMinc3.Text) > value)
                {
                    _cpuoc = true;
                }
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 32) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 32).DefaultValue;
                if (Convert.ToDecimal(comboBox_CPURatioMinc4.Text) > value)
                {
                    _cpuoc = true;
                }
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 42) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 42).DefaultValue;
                if (Convert.ToDecimal(comboBox_CPURatioMinc5.Text) > value)
                {
                    _cpuoc = true;
                }
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 43) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 43).DefaultValue;
                if (Convert.ToDecimal(comboBox_CPURatioMinc6.Text) > value)
                {
                    _cpuoc = true;
                }
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 96) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 96).DefaultValue;
                if (Convert.ToDecimal(comboBox_CPURatioMinc7.Text) > value)
                {
                    _cpuoc = true;
                }
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 97) != null)
            {
                value = XTUInfo.TuningControls.Find(x => x.Id == 97).DefaultValue;
                if (Convert.ToDecimal(comboBox_CPURatioMinc8.Text) > value)
                {
                    _cpuoc = true;
                }
            }
            // The flag starts false and any single ratio above its default sets it to true, so the
            // fan update sees true if at least one ratio exceeds its default.
            Update_FanAuto_Status(1, _cpuoc);
        }
    }
}
