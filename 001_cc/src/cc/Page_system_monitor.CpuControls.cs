/*
 * Keeps each CPU tuning slider and its paired combo box in step: the slider's Value and the combo
 * box's SelectedIndex hold the same integer, so moving either one updates the other. Ratio sliders
 * 4 to 8 stay in non-increasing order, and SL_ratio1 is kept at or above SL_Cratio. The power
 * limit handlers keep PL1 at or below PL2. Once SL_Init is true, any edit enables BTN_SAVE_CPUOC,
 * so values set while it is false do not turn the button on. Reset stops the monitor timer, loads
 * and applies default values, then restarts the timer.
 */
using System.Windows;
using System.Windows.Controls;
using Intel.Overclocking.SDK.Integration;
using Intel.Overclocking.SDK.XTU;
using Microsoft.Expression.Drawing;
using System.Windows.Threading;

namespace CC
{
    /// <summary>
    /// Page_system_monitor.xaml 的交互逻辑
    /// </summary>
    public partial class Page_system_monitor : UserControl
    {
        #region CPU
        /// <summary>
        /// Keeps ratio 4 between its neighbours: ratio 3 may not drop below it and ratio 5 may not
        /// rise above it.
        /// </summary>
        private void SL_ratio4_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_ratio4.Focus();
            // The ordering rules run only once SL_Init is true, so values loaded before that are
            // left as given.
            if (SL_Init)
            {
                // Example: ratio3=40, ratio4=40, ratio5=38; dragging ratio 4 to 37 leaves ratio 3
                // alone but lowers ratio 5 to 37. Setting ratio 5 runs SL_ratio5_ValueChanged,
                // which may in turn lower ratio 6, so one drag can ripple down the chain.
                if (SL_ratio4.Value > SL_ratio3.Value)
                    SL_ratio3.Value = SL_ratio4.Value;
                if (SL_ratio4.Value < SL_ratio5.Value)
                    SL_ratio5.Value = SL_ratio4.Value;
                BTN_SAVE_CPUOC.IsEnabled = true;

            }
            // The (int) cast truncates: a slider value of 35.6 selects index 35. The combo box
            // handler then writes 35 back to the slider. That second ValueChanged call selects the
            // index already chosen, so the back-and-forth stops there.
            comboBox_CPURatioMinc4.SelectedIndex = (int)SL_ratio4.Value;
            SL_ratio4.Focus();
        }

        /// <summary>
        /// Same rule one step down: ratio 4 is raised to meet ratio 5, and ratio 6 is lowered to
        /// meet it.
        /// </summary>
        private void SL_ratio5_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_ratio5.Focus();
            if (SL_Init)
            {
                if (SL_ratio5.Value > SL_ratio4.Value)
                    SL_ratio4.Value = SL_ratio5.Value;
                if (SL_ratio5.Value < SL_ratio6.Value)
                    SL_ratio6.Value = SL_ratio5.Value;
                BTN_SAVE_CPUOC.IsEnabled = true;

            }

            comboBox_CPURatioMinc5.SelectedIndex = (int)SL_ratio5.Value;
            SL_ratio5.Focus();
        }

        /// <summary>
        /// Raising ratio 6 above ratio 5 lifts ratio 5. That runs SL_ratio5_ValueChanged, which can
        /// lift ratio 4 in turn.
        /// </summary>
        private void SL_ratio6_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_ratio6.Focus();
            if (SL_Init)
            {
                if (SL_ratio6.Value > SL_ratio5.Value)
                    SL_ratio5.Value = SL_ratio6.Value;
                if (SL_ratio6.Value < SL_ratio7.Value)
                    SL_ratio7.Value = SL_ratio6.Value;
                BTN_SAVE_CPUOC.IsEnabled = true;

            }

            comboBox_CPURatioMinc6.SelectedIndex = (int)SL_ratio6.Value;
            SL_ratio6.Focus();
        }

        /// <summary>
        /// Same neighbour rule for ratio 7, bounded by ratio 6 above and ratio 8 below.
        /// </summary>
        private void SL_ratio7_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_ratio7.Focus();
            if (SL_Init)
            {
                if (SL_ratio7.Value > SL_ratio6.Value)
                    SL_ratio6.Value = SL_ratio7.Value;
                if (SL_ratio7.Value < SL_ratio8.Value)
                    SL_ratio8.Value = SL_ratio7.Value;
                BTN_SAVE_CPUOC.IsEnabled = true;

            }
            comboBox_CPURatioMinc7.SelectedIndex = (int)SL_ratio7.Value;
            SL_ratio7.Focus();
        }

        /// <summary>
        /// Ratio 8 is the last in the chain, so it only pushes ratio 7 upward and has no lower
        /// neighbour to clamp.
        /// </summary>
        private void SL_ratio8_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_ratio8.Focus();
            if (SL_Init)
            {
                if (SL_ratio8.Value > SL_ratio7.Value)
                    SL_ratio7.Value = SL_ratio8.Value;
                BTN_SAVE_CPUOC.IsEnabled = true;

            }

            comboBox_CPURatioMinc8.SelectedIndex = (int)SL_ratio8.Value;
            SL_ratio8.Focus();
        }

        /// <summary>
        /// Each combo box handler copies its SelectedIndex into the paired slider's Value. The
        /// slider's own handler then applies any ordering rule and the save-button update.
        /// </summary>
        private void comboBox_CPURatioMinc1_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_ratio1.Value = (double)comboBox_CPURatioMinc1.SelectedIndex;
            comboBox_CPURatioMinc1.Focus();
        }

        private void comboBox_CPURatioMinc2_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_ratio2.Value = (double)comboBox_CPURatioMinc2.SelectedIndex;
            comboBox_CPURatioMinc2.Focus();
        }

        private void comboBox_CPURatioMinc3_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_ratio3.Value = (double)comboBox_CPURatioMinc3.SelectedIndex;
            comboBox_CPURatioMinc3.Focus();
        }

        private void comboBox_CPURatioMinc4_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_ratio4.Value = (double)comboBox_CPURatioMinc4.SelectedIndex;
            comboBox_CPURatioMinc4.Focus();
        }

        private void comboBox_CPURatioMinc5_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_ratio5.Value = (double)comboBox_CPURatioMinc5.SelectedIndex;
            comboBox_CPURatioMinc5.Focus();
        }

        private void comboBox_CPURatioMinc6_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_ratio6.Value = (double)comboBox_CPURatioMinc6.SelectedIndex;
            comboBox_CPURatioMinc6.Focus();
        }

        private void comboBox_CPURatioMinc7_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_ratio7.Value = (double)comboBox_CPURatioMinc7.SelectedIndex;
            comboBox_CPURatioMinc7.Focus();
        }

        private void comboBox_CPURatioMinc8_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_ratio8.Value = (double)comboBox_CPURatioMinc8.SelectedIndex;
            comboBox_CPURatioMinc8.Focus();
        }

        /// <summary>
        /// The core ratio may not exceed ratio 1. Raising SL_Cratio above SL_ratio1 lifts SL_ratio1
        /// to match. Lowering SL_Cratio leaves ratio 1 unchanged.
        /// </summary>
        private void SL_Cratio_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            SL_Cratio.Focus();
            if (SL_Init)
            {
                if (SL_Cratio.Value > SL_ratio1.Value)
                    SL_ratio1.Value = SL_Cratio.Value;
                BTN_SAVE_CPUOC.IsEnabled = true;

            }
            // Unlike the ratio handlers, this one does not call Focus() on the slider after
            // updating the combo box.
            comboBox_CPUCRatioMinc.SelectedIndex = (int)SL_Cratio.Value;

        }

        private void comboBox_CPUCRatioMinc_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_Cratio.Value = (double)comboBox_CPUCRatioMinc.SelectedIndex;
        }

        /// <summary>
        /// Keeps PL1 at or below PL2 by raising PL2 when PL1 passes it. This check runs even while
        /// SL_Init is false, so loaded values are brought into order too; only enabling save waits
        /// for SL_Init.
        /// </summary>
        private void SL_powerlimit1_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            if (SL_powerlimit1.Value > SL_powerlimit2.Value)
                SL_powerlimit2.Value = SL_powerlimit1.Value;
            comboBox_CPUPL1Minc.SelectedIndex = (int)SL_powerlimit1.Value;
            if (SL_Init)
            {
                BTN_SAVE_CPUOC.IsEnabled = true;

            }
        }

        private void comboBox_CPUPL1Minc_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_powerlimit1.Value = (double)comboBox_CPUPL1Minc.SelectedIndex;
        }

        /// <summary>
        /// The time slider has no partner to check against; it only updates its combo box and the
        /// save button.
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
            SL_powerlimitTime.Value = (double)comboBox_CPUPLTMinc.SelectedIndex;
        }

        /// <summary>
        /// The mirror of the PL1 rule: lowering PL2 below PL1 drags PL1 down with it. Example:
        /// PL1=95, PL2=120; setting PL2 to 90 sets PL1 to 90. That runs the PL1 handler, which
        /// finds PL1 not above PL2 and changes nothing more.
        /// </summary>
        private void SL_powerlimit2_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            if (SL_powerlimit2.Value < SL_powerlimit1.Value)
                SL_powerlimit1.Value = SL_powerlimit2.Value;
            comboBox_CPUPL2Minc.SelectedIndex = (int)SL_powerlimit2.Value;
            if (SL_Init)
            {
                BTN_SAVE_CPUOC.IsEnabled = true;

            }
        }

        private void comboBox_CPUPL2Minc_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_powerlimit2.Value = (double)comboBox_CPUPL2Minc.SelectedIndex;
        }
        private void comboBox_CPUVRMinc_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_VR.Value = (double)comboBox_CPUVRMinc.SelectedIndex;
        }

        private void SL_VR_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_CPUVRMinc.SelectedIndex = (int)SL_VR.Value;
            if (SL_Init)
            {
                BTN_SAVE_CPUOC.IsEnabled = true;

            }
        }

        /// <summary>
        /// Click only shows grid_VRlimit when the box ends up unchecked. Hiding it when checked is
        /// done by check_VRAuto_Checked, which fires on every check, including one from code.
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
            grid_VRlimit.Visibility = Visibility.Collapsed;
        }

        /// <summary>
        /// The panel switch and the save-button update both wait for SL_Init. Before that, clicking
        /// changes the button's checked state but not which value panels are visible.
        /// </summary>
        private void BTN_CPUOverride_Click(object sender, RoutedEventArgs e)
        {
            if (SL_Init)
            {
                // Override mode hides the adaptive value panel and shows both the override and
                // offset panels; BTN_CPUAdaptive_Click does the reverse.
                if (BTN_CPUOverride.IsChecked == true)
                {
                    CPUAdaptive_value.Visibility = Visibility.Collapsed;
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
                    CPUoverride_override_value.Visibility = Visibility.Collapsed;
                    CPUoverrid_offset_value.Visibility = Visibility.Collapsed;
                }
                BTN_SAVE_CPUOC.IsEnabled = true;

            }
        }

        /// <summary>
        /// Same slider/combo pairing for the adaptive, override and offset values. None of these
        /// three has an ordering rule.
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
            SL_CPUAdaptive.Value = (double)comboBox_CPUAdaptive.SelectedIndex;
        }

        private void SL_CPUoverride_override_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_CPUoverride_override.SelectedIndex = (int)SL_CPUoverride_override.Value;
            if (SL_Init)
            {
                BTN_SAVE_CPUOC.IsEnabled = true;

            }
        }

        private void comboBox_CPUoverride_override_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SL_CPUoverride_override.Value = (double)comboBox_CPUoverride_override.SelectedIndex;
        }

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
            SL_CPUoverrid_offset.Value = (double)comboBox_CPUoverrid_offset.SelectedIndex;
        }

        /// <summary>
        /// Saving does nothing here directly; it opens the CPU dialog through Show_dialog_box_CPU
        /// and leaves the rest to it.
        /// </summary>
        private void BTN_SAVE_CPUOC_Click(object sender, RoutedEventArgs e)
        {
            Show_dialog_box_CPU();


        }

        /// <summary>
        /// Order matters: the timer stops first, Read_XTU_DefaultINFO loads the defaults, the save
        /// button is disabled, Set_CPUOC applies the values, and only then does the timer restart.
        /// No monitor tick therefore runs while the defaults are being read and applied.
        /// </summary>
        private void BTN_Reset_CPUOC_Click(object sender, RoutedEventArgs e)
        {
            SystemMonitor_timer.Stop();
            Read_XTU_DefaultINFO();
            BTN_SAVE_CPUOC.IsEnabled = false;
            Set_CPUOC();
            SystemMonitor_timer.Start();
        }

        #endregion
    }
}
