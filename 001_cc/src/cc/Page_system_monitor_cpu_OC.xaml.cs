/*
 * Fills the CPU tuning page with default values from XTUInfo, writes back only the settings the
 * user changed, and flags whether any core ratio is above its default. Each setting is keyed by a
 * numeric tuning-control id; a box is filled only when XTUInfo.TuningControls holds that id, and
 * Set_CPUOC writes through XTUInfo.Write_XTU with ids and also mirrors VR, core ratios and
 * voltages under the XTUInfo registry key. XTUInfo.myCPUData is shared state: its Current_ fields
 * are compared as text with the boxes to spot changes and are updated before each write. After
 * writing, Set_CPUOC refreshes the control list and re-reads the applied values.
 * Read_XTU_DefaultINFO and Check_CPU_OC_Status both end by passing _cpuoc to
 * Update_FanAuto_Status.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Timers;
using System.Windows.Media.Animation;
using CC.SystemMonitor;

namespace CC
{
    /// <summary>
    /// Page_system_monitor.xaml 的互動邏輯
    /// </summary>
    public partial class Page_system_monitor : UserControl
    {
        /// <summary>
        /// Puts default values, not current ones, into every box and resets the voltage mode to
        /// adaptive, so calling it returns the page to defaults; nothing is written to XTU here,
        /// only the page controls change.
        /// </summary>
        void Read_XTU_DefaultINFO()
        {
            decimal temp;

            // Find returns null when the id is absent, and the matching box then keeps whatever
            // text it had. PL1 default is divided by 1000 for display, e.g. 45000 shows as 45.000.
            if (XTUInfo.TuningControls.Find(x => x.Id == 48) != null)
            {
                temp = (decimal)XTUInfo.myCPUData.PL1_Default / 1000;
                comboBox_CPUPL1Minc.Text = temp.ToString("#0.000");
            }

            // A nonzero PLTime default from myCPUData takes priority; only when it is 0 does the
            // DefaultValue of control 66 fill the box.
            if (XTUInfo.myCPUData.PLTime_Default != 0)
            {
                temp = XTUInfo.myCPUData.PLTime_Default;
                comboBox_CPUPLTMinc.Text = temp.ToString();
            }
            else if (XTUInfo.TuningControls.Find(x => x.Id == 66) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 66).DefaultValue;
                comboBox_CPUPLTMinc.Text = temp.ToString();
            }

            if (XTUInfo.TuningControls.Find(x => x.Id == 49) != null)
            {
                temp = (decimal)XTUInfo.myCPUData.PL2_Default / 1000;
                comboBox_CPUPL2Minc.Text = temp.ToString("#0.000");
            }

            // As with PLTime, a nonzero VR default from myCPUData wins over the DefaultValue of
            // control 102.
            if (XTUInfo.myCPUData.VR_Default != 0)
            {
                temp = XTUInfo.myCPUData.VR_Default;
                comboBox_CPUVRMinc.Text = temp.ToString("#0.00");

                check_VRAuto.IsChecked = ((temp.Equals(UInt32.MaxValue)) ? true : false);
            }
            else if (XTUInfo.TuningControls.Find(x => x.Id == 102) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 102).DefaultValue;
                // 79228162514264337593543950335 is decimal.MaxValue; a default equal to it is
                // treated as auto, so the checkbox is ticked and the value box and grid_VRlimit
                // are left as they were. Any other default is shown with two decimals and the
                // limit grid is made visible.
                if (temp.ToString().Equals(Convert.ToDecimal("79228162514264337593543950335").ToString()))
                {
                    check_VRAuto.IsChecked = true;
                }
                else
                {
                    check_VRAuto.IsChecked = false;
                    comboBox_CPUVRMinc.Text = temp.ToString("#0.00");
                    grid_VRlimit.Visibility = Visibility.Visible;
                }
            }

            // Eight core-ratio boxes map to ids 29, 30, 31, 32, 42, 43, 96 and 97 in that order;
            // the same id-to-box pairing is used by Set_CPUOC and Check_CPU_OC_Status, so any
            // change must be made in all three places.
            if (XTUInfo.TuningControls.Find(x => x.Id == 29) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 29).DefaultValue;
                comboBox_CPURatioMinc1.Text = temp.ToString();
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 30) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 30).DefaultValue;
                comboBox_CPURatioMinc2.Text = temp.ToString();
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 31) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 31).DefaultValue;
                comboBox_CPURatioMinc3.Text = temp.ToString();
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 32) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 32).DefaultValue;
                comboBox_CPURatioMinc4.Text = temp.ToString();
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 42) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 42).DefaultValue;
                comboBox_CPURatioMinc5.Text = temp.ToString();
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 43) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 43).DefaultValue;
                comboBox_CPURatioMinc6.Text = temp.ToString();
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 96) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 96).DefaultValue;
                comboBox_CPURatioMinc7.Text = temp.ToString();
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 97) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 97).DefaultValue;
                comboBox_CPURatioMinc8.Text = temp.ToString();
            }
            // Control 76 is the cache ratio, shown in comboBox_CPUCRatioMinc.
            if (XTUInfo.TuningControls.Find(x => x.Id == 76) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 76).DefaultValue;
                comboBox_CPUCRatioMinc.Text = temp.ToString();
            }

            // Default voltage mode is adaptive: the adaptive value panel is shown and both
            // override panels are hidden.
            BTN_CPUAdaptive.IsChecked = true;
            CPUAdaptive_value.Visibility = Visibility.Visible;
            CPUoverride_override_value.Visibility = Visibility.Hidden;
            CPUoverrid_offset_value.Visibility = Visibility.Hidden;

            int offset = Global.RW_REG.WMI_69();

            // A nonzero top byte of the WMI_69 result is read as a negative offset in steps of 10,
            // e.g. 0x05000000 gives 5 and a box value of -50.
            if (offset >> 24 != 0)
            {
                temp = -(offset >> 24) * 10;
            }
            else
            {
                // Otherwise voltage_offset is treated as a 16-bit value where anything above 32768
                // is negative, e.g. 65530 gives -(65535 - 65530) = -5, while 32768 itself stays
                // positive.
                if (XTUInfo.myCPUData.voltage_offset > 32768) temp = -(65535 - XTUInfo.myCPUData.voltage_offset);
                else temp = XTUInfo.myCPUData.voltage_offset;
            }
            // The same offset goes into both the override-offset and adaptive boxes so either mode
            // starts from it; the override voltage itself starts at 0.
            comboBox_CPUoverrid_offset.Text = temp.ToString();          
            comboBox_CPUAdaptive.Text = temp.ToString();
            comboBox_CPUoverride_override.Text = "0";

            // Defaults are not overclocked, so the flag is cleared before the fan status is
            // updated.
            _cpuoc = false;
            Update_FanAuto_Status(1, _cpuoc);
        }
        /// <summary>
        /// Each setting is written only when the box text differs from the stored Current_ value
        /// formatted the same way, so unchanged settings cause no XTU write. Convert calls throw
        /// FormatException on non-numeric or empty text, which stops the method after any earlier
        /// settings were already written.
        /// </summary>
        private void Set_CPUOC()
        {
            decimal temp = 0;

            if (SupportPL)
            {
                if (XTUInfo.myCPUData.Current_PL1.ToString("#0.000") != comboBox_CPUPL1Minc.Text)
                {
                    XTUInfo.myCPUData.Current_PL1 = Convert.ToDecimal(comboBox_CPUPL1Minc.Text);
                    // PL1 is written under control id 48; the box holds the value as shown, not
                    // multiplied back by 1000.
                    XTUInfo.Write_XTU(48, XTUInfo.myCPUData.Current_PL1);
                }

                if (XTUInfo.myCPUData.Current_PLTime.ToString() != comboBox_CPUPLTMinc.Text)
                {
                    // PLTime must fit an unsigned 16-bit value; negative or larger text throws
                    // OverflowException.
                    XTUInfo.myCPUData.Current_PLTime = Convert.ToUInt16(comboBox_CPUPLTMinc.Text);
                    XTUInfo.Write_XTU(66, XTUInfo.myCPUData.Current_PLTime);
                }

                if (XTUInfo.myCPUData.Current_PL2.ToString("#0.000") != comboBox_CPUPL2Minc.Text)
                {
                    XTUInfo.myCPUData.Current_PL2 = Convert.ToDecimal(comboBox_CPUPL2Minc.Text);
                    // PL2 is written under id 47.
                    XTUInfo.Write_XTU(47, XTUInfo.myCPUData.Current_PL2);
                }
            }

            if (SupportVR)
            {
                // A change is detected either in the VR value or in the auto checkbox state
                // compared with Current_VRAuto.
                if (XTUInfo.myCPUData.Current_VR.ToString("#0.00") != comboBox_CPUVRMinc.Text || check_VRAuto.IsChecked != XTUInfo.myCPUData.Current_VRAuto)
                {
                    if (check_VRAuto.IsChecked == true)
                    {
                        // Auto is sent as decimal.MaxValue, the same value Read_XTU_DefaultINFO
                        // recognises as auto; Current_VR is left unchanged in this case.
                        temp = Convert.ToDecimal("79228162514264337593543950335");
                        XTUInfo.myCPUData.Current_VRAuto = true;
                    }
                    else
                    {
                        XTUInfo.myCPUData.Current_VRAuto = false;
                        XTUInfo.myCPUData.Current_VR = Convert.ToDecimal(comboBox_CPUVRMinc.Text);
                        temp = Convert.ToDecimal(XTUInfo.myCPUData.Current_VR);
                    }

                    XTUInfo.Write_XTU(102, temp);

                    // VR is stored as a registry string, so the auto case is saved as the full
                    // decimal.MaxValue text.
                    Microsoft.Win32.Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "VR", temp, Microsoft.Win32.RegistryValueKind.String);
                }
            }


            // Each changed core ratio is written under its id and also stored as a DWord named
            // Ratio1 to Ratio8; values must fit a 16-bit signed integer.
            if (XTUInfo.myCPUData.Current_Ratio1.ToString() != comboBox_CPURatioMinc1.Text)
            {
                XTUInfo.myCPUData.Current_Ratio1 = Convert.ToInt16(comboBox_CPURatioMinc1.Text);
                XTUInfo.Write_XTU(29, XTUInfo.myCPUData.Current_Ratio1);
                Microsoft.Win32.Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Ratio1", XTUInfo.myCPUData.Current_Ratio1, Microsoft.Win32.RegistryValueKind.DWord);
            }
            if (XTUInfo.myCPUData.Current_Ratio2.ToString() != comboBox_CPURatioMinc2.Text)
            {
                XTUInfo.myCPUData.Current_Ratio2 = Convert.ToInt16(comboBox_CPURatioMinc2.Text);
                XTUInfo.Write_XTU(30, XTUInfo.myCPUData.Current_Ratio2);
                Microsoft.Win32.Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Ratio2", XTUInfo.myCPUData.Current_Ratio2, Microsoft.Win32.RegistryValueKind.DWord);
            }
            if (XTUInfo.myCPUData.Current_Ratio3.ToString() != comboBox_CPURatioMinc3.Text)
            {
                XTUInfo.myCPUData.Current_Ratio3 = Convert.ToInt16(comboBox_CPURatioMinc3.Text);
                XTUInfo.Write_XTU(31, XTUInfo.myCPUData.Current_Ratio3);
                Microsoft.Win32.Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Ratio3", XTUInfo.myCPUData.Current_Ratio3, Microsoft.Win32.RegistryValueKind.DWord);
            }
            if (XTUInfo.myCPUData.Current_Ratio4.ToString() != comboBox_CPURatioMinc4.Text)
            {
                XTUInfo.myCPUData.Current_Ratio4 = Convert.ToInt16(comboBox_CPURatioMinc4.Text);
                XTUInfo.Write_XTU(32, XTUInfo.myCPUData.Current_Ratio4);
                Microsoft.Win32.Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Ratio4", XTUInfo.myCPUData.Current_Ratio4, Microsoft.Win32.RegistryValueKind.DWord);
            }
            if (XTUInfo.myCPUData.Current_Ratio5.ToString() != comboBox_CPURatioMinc5.Text)
            {
                XTUInfo.myCPUData.Current_Ratio5 = Convert.ToInt16(comboBox_CPURatioMinc5.Text);
                XTUInfo.Write_XTU(42, XTUInfo.myCPUData.Current_Ratio5);
                Microsoft.Win32.Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Ratio5", XTUInfo.myCPUData.Current_Ratio5, Microsoft.Win32.RegistryValueKind.DWord);
            }
            if (XTUInfo.myCPUData.Current_Ratio6.ToString() != comboBox_CPURatioMinc6.Text)
            {
                XTUInfo.myCPUData.Current_Ratio6 = Convert.ToInt16(comboBox_CPURatioMinc6.Text);
                XTUInfo.Write_XTU(43, XTUInfo.myCPUData.Current_Ratio6);
                Microsoft.Win32.Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Ratio6", XTUInfo.myCPUData.Current_Ratio6, Microsoft.Win32.RegistryValueKind.DWord);
            }
            if (XTUInfo.myCPUData.Current_Ratio7.ToString() != comboBox_CPURatioMinc7.Text)
            {
                XTUInfo.myCPUData.Current_Ratio7 = Convert.ToInt16(comboBox_CPURatioMinc7.Text);
                XTUInfo.Write_XTU(96, XTUInfo.myCPUData.Current_Ratio7);
                Microsoft.Win32.Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Ratio7", XTUInfo.myCPUData.Current_Ratio7, Microsoft.Win32.RegistryValueKind.DWord);
            }
            if (XTUInfo.myCPUData.Current_Ratio8.ToString() != comboBox_CPURatioMinc8.Text)
            {
                XTUInfo.myCPUData.Current_Ratio8 = Convert.ToInt16(comboBox_CPURatioMinc8.Text);
                XTUInfo.Write_XTU(97, XTUInfo.myCPUData.Current_Ratio8);
                Microsoft.Win32.Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Ratio8", XTUInfo.myCPUData.Current_Ratio8, Microsoft.Win32.RegistryValueKind.DWord);
            }
            // The cache ratio is written to XTU but, unlike the core ratios, not stored in the
            // registry.
            if (XTUInfo.myCPUData.Current_CacheRatio.ToString() != comboBox_CPUCRatioMinc.Text)
            {
                XTUInfo.myCPUData.Current_CacheRatio = Convert.ToInt16(comboBox_CPUCRatioMinc.Text);
                XTUInfo.Write_XTU(76, XTUInfo.myCPUData.Current_CacheRatio);
            }

            if (SupportVoltage)
            {
                // The XTUInfo subkey is created under Software\ControlCenter2.0 if it does not yet
                // exist, before the voltage values are saved there.
                var name = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"Software\ControlCenter2.0", true);
                if (!name.GetSubKeyNames().Contains("XTUInfo"))
                {
                    name.CreateSubKey("XTUInfo");
                }
                // Override mode writes the override voltage under id 2 and the offset under id 34;
                // a switch from adaptive also counts as a change through the Current_Voltage_mode
                // comparison.
                if (BTN_CPUOverride.IsChecked == true)
                {

                    if (XTUInfo.myCPUData.Current_Voltage_override.ToString() != comboBox_CPUoverride_override.Text ||
                        XTUInfo.myCPUData.Current_Voltage_Offset.ToString() != comboBox_CPUoverrid_offset.Text ||
                        XTUInfo.myCPUData.Current_Voltage_mode != (bool)BTN_CPUOverride.IsChecked)
                    {
                        XTUInfo.myCPUData.Current_Voltage_mode = true;
                        XTUInfo.myCPUData.Current_Voltage_override = Convert.ToDecimal(comboBox_CPUoverride_override.Text);
                        XTUInfo.myCPUData.Current_Voltage_Offset = Convert.ToInt16(comboBox_CPUoverrid_offset.Text);
                        XTUInfo.Write_XTU(2, XTUInfo.myCPUData.Current_Voltage_override);
                        XTUInfo.Write_XTU(34, XTUInfo.myCPUData.Current_Voltage_Offset);
                        // The override voltage is saved in thousandths as an integer, e.g. 1.25
                        // becomes 1250.
                        Microsoft.Win32.Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Voltage_Override", (int)(XTUInfo.myCPUData.Current_Voltage_override * 1000), Microsoft.Win32.RegistryValueKind.DWord);

                        long Voltage_Offset = (Int64)(XTUInfo.myCPUData.Current_Voltage_Offset);

                        // A negative offset is saved as its magnitude with bit 31 set, e.g. -25
                        // becomes 0x80000019; the unchecked int cast keeps that bit pattern for
                        // the DWord.
                        if (Voltage_Offset < 0)
                        {
                            Voltage_Offset = -Voltage_Offset;
                            Voltage_Offset |= 0x80000000;
                        }

                        Microsoft.Win32.Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Voltage_Offset", (int)(Voltage_Offset), Microsoft.Win32.RegistryValueKind.DWord);
                    }
                }
                else
                {
                    // Adaptive mode sends 0 for id 2 and only the adaptive offset under id 34, and
                    // saves 0 as Voltage_Override.
                    if (XTUInfo.myCPUData.Current_Voltage_Offset.ToString() != comboBox_CPUAdaptive.Text ||
                        BTN_CPUOverride.IsChecked != XTUInfo.myCPUData.Current_Voltage_mode)
                    {
                        XTUInfo.myCPUData.Current_Voltage_mode = false;
                        XTUInfo.myCPUData.Current_Voltage_override = 0;
                        XTUInfo.myCPUData.Current_Voltage_Offset = Convert.ToInt16(comboBox_CPUAdaptive.Text);
                        XTUInfo.Write_XTU(2, 0);
                        XTUInfo.Write_XTU(34, XTUInfo.myCPUData.Current_Voltage_Offset);
                        Microsoft.Win32.Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Voltage_Override", (int)(XTUInfo.myCPUData.Current_Voltage_override * 1000), Microsoft.Win32.RegistryValueKind.DWord);

                        // Same sign-and-magnitude encoding as in the override branch, so both
                        // modes store the offset the same way.
                        long Voltage_Offset = (Int64)(XTUInfo.myCPUData.Current_Voltage_Offset);

                        if (Voltage_Offset < 0)
                        {
                            Voltage_Offset = -Voltage_Offset;
                            Voltage_Offset |= 0x80000000;
                        }

                        Microsoft.Win32.Registry.SetValue(@"HKEY_CURRENT_USER\Software\ControlCenter2.0\XTUInfo", "Voltage_Offset", (int)(Voltage_Offset), Microsoft.Win32.RegistryValueKind.DWord);
                    }
                }
            }

            // After the individual writes, Write_package2_WMI3 is called and the control list is
            // fetched again, so the re-read below sees values after the change.
            XTUInfo.Write_package2_WMI3();
            XTUInfo.TuningControls = XTUInfo.tuningInfo.GetAvailableControls();

            // Read_XTU_SetINFO runs while SL_Init is false, and the flag is set back to true after
            // it returns.
            SL_Init = false;
            Read_XTU_SetINFO();
            SL_Init = true;

        }

        /// <summary>
        /// Sets _cpuoc to true when any of the eight core-ratio boxes holds a value above that
        /// control's default; the cache ratio, power limits and voltages are not considered. Ids
        /// missing from TuningControls are skipped, and an empty or non-numeric box throws
        /// FormatException before the fan status is updated.
        /// </summary>
        private void Check_CPU_OC_Status()
        {
            _cpuoc = false;
            decimal temp;

            if (XTUInfo.TuningControls.Find(x => x.Id == 29) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 29).DefaultValue;
                if (Convert.ToDecimal(comboBox_CPURatioMinc1.Text) > temp) _cpuoc = true;
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 30) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 30).DefaultValue;
                if (Convert.ToDecimal(comboBox_CPURatioMinc2.Text) > temp) _cpuoc = true;
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 31) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 31).DefaultValue;
                if (Convert.ToDecimal(comboBox_CPURatioMinc3.Text) > temp) _cpuoc = true;
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 32) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 32).DefaultValue;
                if (Convert.ToDecimal(comboBox_CPURatioMinc4.Text) > temp) _cpuoc = true;
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 42) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 42).DefaultValue;
                if (Convert.ToDecimal(comboBox_CPURatioMinc5.Text) > temp) _cpuoc = true;
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 43) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 43).DefaultValue;
                if (Convert.ToDecimal(comboBox_CPURatioMinc6.Text) > temp) _cpuoc = true;
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 96) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 96).DefaultValue;
                if (Convert.ToDecimal(comboBox_CPURatioMinc7.Text) > temp) _cpuoc = true;
            }
            if (XTUInfo.TuningControls.Find(x => x.Id == 97) != null)
            {
                temp = XTUInfo.TuningControls.Find(x => x.Id == 97).DefaultValue;
                if (Convert.ToDecimal(comboBox_CPURatioMinc8.Text) > temp) _cpuoc = true;
            }
            // The result is passed with the same first argument, 1, used by Read_XTU_DefaultINFO.
            Update_FanAuto_Status(1, _cpuoc);
        }
    }
}
