/*
 * Shows the memory timing profiles read from XTUInfo and lets the user pick Default, Custom, XMP1
 * or XMP2, plus a reference and ratio pair. It also routes the shared confirmation dialog to the
 * memory, CPU or GPU save paths. Lade_DIMM_profile_value fills the page. The radio and combo
 * handlers enable Save and show or hide SP_T_reference. Save only opens UC_DialogBox and records
 * its purpose in Dialogbox_number. Nothing is applied until the OK event runs Save_OC_MEM, then
 * Set_MemoryOC, which writes through XTUInfo.SetTuning and restarts Windows. ResetMemOc,
 * Dialogbox_number, SL_Init and ratio_SupportList are fields shared among these handlers.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using Intel.Overclocking.SDK.Tuning;

namespace CC
{
    public partial class Page_system_monitor : UserControl
    {
        /// <summary>
        /// Fills the memory page from XTUInfo.myMemoryData and XTUInfo.TuningControls, and assumes
        /// Memory_XMP_Profile holds at least four entries (indexes 0 to 3). Profiles 1, 3 and 4 go
        /// into read-only text fields. Profile 2 goes into editable combo boxes that later feed the
        /// Custom settings.
        /// </summary>
        private void Lade_DIMM_profile_value()
        {

            #region XTU4.2 DIMM Profile

            List<decimal> MemoryTuningList = new List<decimal>();
            decimal ActiveValue;

            #region XMP Profile 1
            // Profile 1 is only displayed here. Its fields are the reference values that
            // BTN_Reset_MemoryOC_Click compares against and the OK handler copies back into the
            // profile 2 boxes.
            int profile_value_num = 0;

            t_tCL1.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tCL.ToString();
            t_tRCD1.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRCD_tRP.ToString();
            t_tRas1.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRAS.ToString();
            t_tFAW1.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tFAW.ToString();
            t_tRFC1.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRFC.ToString();
            t_tRRD1.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRRD.ToString();
            t_tRTP1.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRTP.ToString();
            t_tWTR1.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tWTR.ToString();
            t_tWR1.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tWR.ToString();
            t_V1.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tVoltage.ToString();
            #endregion

            #region XMP Profile 2
            profile_value_num = 1;

            // A box gets the control's SupportedValues as its choices only when a control with
            // that id exists. Its Text is set from profile 2 in every case. Set_MemoryOC writes
            // each box back under the same id that filled it.
            if (XTUInfo.TuningControls.Exists(y => y.Id == 7) == true)
            {
                box_tCL2.ItemsSource = XTUInfo.TuningControls.Find(y => y.Id == 7).SupportedValues;
            }
            box_tCL2.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tCL.ToString();

            if (XTUInfo.TuningControls.Exists(y => y.Id == 8) == true)
            {
                box_tRCD2.ItemsSource = XTUInfo.TuningControls.Find(y => y.Id == 8).SupportedValues;
            }
            box_tRCD2.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRCD_tRP.ToString();

            if (XTUInfo.TuningControls.Exists(y => y.Id == 10) == true)
            {
                box_tRas2.ItemsSource = XTUInfo.TuningControls.Find(y => y.Id == 10).SupportedValues;
            }
            box_tRas2.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRAS.ToString();

            if (XTUInfo.TuningControls.Exists(y => y.Id == 40) == true)
            {
                box_tFAW2.ItemsSource = XTUInfo.TuningControls.Find(y => y.Id == 40).SupportedValues;
            }
            box_tFAW2.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tFAW.ToString();

            if (XTUInfo.TuningControls.Exists(y => y.Id == 21) == true)
            {
                box_tRFC2.ItemsSource = XTUInfo.TuningControls.Find(y => y.Id == 21).SupportedValues;
            }
            box_tRFC2.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRFC.ToString();

            if (XTUInfo.TuningControls.Exists(y => y.Id == 22) == true)
            {
                box_tRRD2.ItemsSource = XTUInfo.TuningControls.Find(y => y.Id == 22).SupportedValues;
            }
            box_tRRD2.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRRD.ToString();

            if (XTUInfo.TuningControls.Exists(y => y.Id == 25) == true)
            {
                box_tRTP2.ItemsSource = XTUInfo.TuningControls.Find(y => y.Id == 25).SupportedValues;
            }
            box_tRTP2.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRTP.ToString();

            if (XTUInfo.TuningControls.Exists(y => y.Id == 23) == true)
            {
                box_tWTR2.ItemsSource = XTUInfo.TuningControls.Find(y => y.Id == 23).SupportedValues;
            }
            box_tWTR2.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tWTR.ToString();

            if (XTUInfo.TuningControls.Exists(y => y.Id == 11) == true)
            {
                box_tWR2.ItemsSource = XTUInfo.TuningControls.Find(y => y.Id == 11).SupportedValues;
            }
            box_tWR2.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tWR.ToString();

            // Voltage choices come from the memory data rather than from a tuning control, so this
            // box is always given a list.
            box_tV2.ItemsSource = XTUInfo.myMemoryData.Memory_Voltage_Support_Value;
            box_tV2.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tVoltage.ToString();
            #endregion

            #region XMP Profile 3
            profile_value_num = 2;

            t_tCL3.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tCL.ToString();

            // A tCL of "0" is taken to mean the profile is absent, so its other fields stay unset
            // and the SP_T panel is shortened.
            if (t_tCL3.Text == "0")
            {
                #region NOT XMP 3
                SP_T.Height = 230;
                #endregion
            }
            else
            {
                #region tRCD_tRP
                t_tRCD3.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRCD_tRP.ToString();
                #endregion

                #region tRAS
                t_tRas3.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRAS.ToString();
                #endregion

                #region tFAW
                t_tFAW3.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tFAW.ToString();
                #endregion

                #region tRFC
                t_tRFC3.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRFC.ToString();
                #endregion

                #region tRRD
                t_tRRD3.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRRD.ToString();
                #endregion

                #region tRTP
                t_tRTP3.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRTP.ToString();
                #endregion

                #region tWTR
                t_tWTR3.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tWTR.ToString();
                #endregion

                #region tWR
                t_tWR3.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tWR.ToString();
                #endregion

                #region tVoltage
                t_V3.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tVoltage.ToString();
                #endregion
            }
            #endregion

            #region XMP Profile 4
            profile_value_num = 3;
            t_tCL4.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tCL.ToString();

            // Both presence checks set SP_T.Height, and this one runs second. With profile 3
            // missing and profile 4 present the height is 230. With profile 4 missing it ends at
            // 320, whether or not profile 3 exists.
            if (t_tCL4.Text == "0")
            {
                #region NOT XMP 4
                SP_T.Height = 320;
                #endregion
            }
            else
            {
                #region tRCD_tRP
                t_tRCD4.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRCD_tRP.ToString();
                #endregion

                #region tRAS
                t_tRas4.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRAS.ToString();
                #endregion

                #region tFAW
                t_tFAW4.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tFAW.ToString();
                #endregion

                #region tRFC
                t_tRFC4.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRFC.ToString();
                #endregion

                #region tRRD
                t_tRRD4.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRRD.ToString();
                #endregion

                #region tRTP
                t_tRTP4.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tRTP.ToString();
                #endregion

                #region tWTR
                t_tWTR4.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tWTR.ToString();
                #endregion

                #region tWR
                t_tWR4.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tWR.ToString();
                #endregion

                #region tVoltage
                t_V4.Text = XTUInfo.myMemoryData.Memory_XMP_Profile[profile_value_num].tVoltage.ToString();
                #endregion
            }
            #endregion

            #region Mem profile
            // The active value of control 64 selects which radio button starts checked. 0, 2 and 3
            // also remove SP_T_reference from SP_T. 1 leaves it in place and shows the reset
            // button. Any other value, or a missing control, leaves every radio button as it was.
            if (XTUInfo.TuningControls.Exists(x => x.Id == 64) == true)
            {
                string mem_profile = XTUInfo.TuningControls.Find(x => x.Id == 64).ActiveValue.ToString();
                if (mem_profile == "0") //Default
                {
                    RB_MEM_Default.IsChecked = true;
                    if (SP_T.Children.Contains(SP_T_reference) == true)
                    {
                        SP_T.Children.Remove(SP_T_reference);
                    }
                }
                else if (mem_profile == "1") //Custom
                {
                    RB_MEM_Custom.IsChecked = true;
                    BTN_Reset_MemoryOC.Visibility = Visibility.Visible;
                }
                else if (mem_profile == "2") //XMP1
                {
                    RB_MEM_XMP1.IsChecked = true;
                    if (SP_T.Children.Contains(SP_T_reference) == true)
                    {
                        SP_T.Children.Remove(SP_T_reference);
                    }
                }
                else if (mem_profile == "3") //XMP2
                {
                    RB_MEM_XMP2.IsChecked = true;
                    if (SP_T.Children.Contains(SP_T_reference) == true)
                    {
                        SP_T.Children.Remove(SP_T_reference);
                    }
                }
            }
            #endregion
            #endregion

            #region MSR
            // Control 73 fills box_reference, and its current value becomes the box text. That
            // text then picks the ratio range below.
            if (XTUInfo.TuningControls.Exists(x => x.Id == 73) == true)
            {
                box_reference.ItemsSource = XTUInfo.TuningControls.Find(x => x.Id == 73).SupportedValues;
                ActiveValue = XTUInfo.TuningControls.Find(x => x.Id == 73).ActiveValue;
                box_reference.Text = ActiveValue.ToString();
            }

            if (XTUInfo.TuningControls.Exists(x => x.Id == 19) == true)
            {
                // The full ratio list is kept in ratio_SupportList so
                // box_reference_SelectionChanged can cut a new range later without querying the
                // control again.
                ratio_SupportList = XTUInfo.TuningControls.Find(x => x.Id == 19).SupportedValues;

                int ratio_index = 0;
                int ratio_list_num = 0;

                // Both range bounds must be in the list, because IndexOf results feed GetRange
                // directly. For example, with a list of 8 through 31, "1.00" gives index 6 and
                // count 23 - 6 + 1 = 18, which is 14 to 31. Any other text gives index 0 and count
                // 13, which is 8 to 20.
                if (box_reference.Text == "1.00")
                {//14~31
                    ratio_index = ratio_SupportList.IndexOf(14);
                    ratio_list_num = ratio_SupportList.IndexOf(31) - ratio_SupportList.IndexOf(14) + 1;
                }
                else
                {//8~20
                    ratio_index = ratio_SupportList.IndexOf(8);
                    ratio_list_num = ratio_SupportList.IndexOf(20) - ratio_SupportList.IndexOf(8) + 1;
                }

                box_ratio.ItemsSource = ratio_SupportList.GetRange(ratio_index, ratio_list_num);

                ActiveValue = XTUInfo.TuningControls.Find(x => x.Id == 19).ActiveValue;
                box_ratio.Text = ActiveValue.ToString();
            }

            #endregion

            MemoryTuningList.Clear();
        }

        #region RB_MEM_Check

        /// <summary>
        /// Custom timing edits enable Save only when SL_Init is true. Changes made while it is
        /// false leave the button as it is.
        /// </summary>
        private void box_tCustom_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (SL_Init == true)
            {
                BTN_SAVE_MemoryOC.IsEnabled = true;
            }
        }

        /// <summary>
        /// Opens the confirmation dialog only if any profile 2 box differs from profile 1, with
        /// ResetMemOc set so the OK handler copies profile 1 back first. Default is checked and
        /// Save disabled at once, before the dialog is answered. So when OK is handled,
        /// Set_MemoryOC takes the Default branch.
        /// </summary>
        private void BTN_Reset_MemoryOC_Click(object sender, RoutedEventArgs e)
        {
            if (box_tCL2.Text.Equals(t_tCL1.Text) == false ||
                box_tRCD2.Text.Equals(t_tRCD1.Text) == false ||
                box_tRas2.Text.Equals(t_tRas1.Text) == false ||
                box_tFAW2.Text.Equals(t_tFAW1.Text) == false ||
                box_tRFC2.Text.Equals(t_tRFC1.Text) == false ||
                box_tRRD2.Text.Equals(t_tRRD1.Text) == false ||
                box_tRTP2.Text.Equals(t_tRTP1.Text) == false ||
                box_tWR2.Text.Equals(t_tWR1.Text) == false ||
                box_tWTR2.Text.Equals(t_tWTR1.Text) == false ||
                box_tV2.Text.Equals(t_V1.Text) == false)
            {
                ResetMemOc = true;
                BTN_SAVE_MemoryOC_Click(sender, e);
            }

            // When nothing differs, no dialog opens and no value is written. The page only
            // switches to Default with Save disabled.
            RB_MEM_Default.IsChecked = true;
            BTN_SAVE_MemoryOC.IsEnabled = false;

        }

        /// <summary>
        /// Saving is two-step: this only shows the dialog with Dialogbox_number 0, and the write
        /// happens in UC_DialogBox_OKEvent.
        /// </summary>
        private void BTN_SAVE_MemoryOC_Click(object sender, RoutedEventArgs e)
        {
            Show_dialog_box_MEM();
        }

        /// <summary>
        /// Default, XMP1 and XMP2 hide the reference and ratio row and the reset button. Only
        /// Custom shows them.
        /// </summary>
        private void RB_MEM_Default_Click(object sender, RoutedEventArgs e)
        {
            if (SP_T.Children.Contains(SP_T_reference) == true)
            {
                SP_T.Children.Remove(SP_T_reference);
            }

            BTN_SAVE_MemoryOC.IsEnabled = true;
            BTN_Reset_MemoryOC.Visibility = Visibility.Hidden;
        }

        private void RB_MEM_Custom_Click(object sender, RoutedEventArgs e)
        {
            // The row is inserted at index 1 only when absent, so repeated Custom clicks never add
            // the same element twice.
            if (SP_T.Children.Contains(SP_T_reference) == false)
            {
                SP_T.Children.Insert(1, SP_T_reference);
            }

            BTN_SAVE_MemoryOC.IsEnabled = true;
            BTN_Reset_MemoryOC.Visibility = Visibility.Visible;
        }

        /// <summary>
        /// A new reference rebuilds the ratio choices with the same 14 to 31 or 8 to 20 rule used
        /// at load. It works only while SL_Init is true, and it assumes an item is selected.
        /// </summary>
        private void box_reference_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (SL_Init == true)
            {
                box_ratio.ItemsSource = "";
                decimal ActiveValue;
                if (box_reference.SelectedItem.ToString() == "1.00")
                {//14~31
                    box_ratio.ItemsSource = ratio_SupportList.GetRange(ratio_SupportList.IndexOf(14), ratio_SupportList.IndexOf(31) - ratio_SupportList.IndexOf(14) + 1);
                }
                else
                {//8~20
                    box_ratio.ItemsSource = ratio_SupportList.GetRange(ratio_SupportList.IndexOf(8), ratio_SupportList.IndexOf(20) - ratio_SupportList.IndexOf(8) + 1);
                }

                // box_ratio is reset to control 19's current active value, not to the ratio the
                // user last picked.
                ActiveValue = XTUInfo.TuningControls.Find(x => x.Id == 19).ActiveValue;
                box_ratio.Text = ActiveValue.ToString();

                BTN_SAVE_MemoryOC.IsEnabled = true;
            }
        }

        private void RB_MEM_XMP1_Click(object sender, RoutedEventArgs e)
        {
            if (SP_T.Children.Contains(SP_T_reference) == true)
            {
                SP_T.Children.Remove(SP_T_reference);
            }

            BTN_SAVE_MemoryOC.IsEnabled = true;
            BTN_Reset_MemoryOC.Visibility = Visibility.Hidden;
        }

        private void RB_MEM_XMP2_Click(object sender, RoutedEventArgs e)
        {
            if (SP_T.Children.Contains(SP_T_reference) == true)
            {
                SP_T.Children.Remove(SP_T_reference);
            }

            BTN_SAVE_MemoryOC.IsEnabled = true;
            BTN_Reset_MemoryOC.Visibility = Visibility.Hidden;
        }

        /// <summary>
        /// Applies the page state: it picks the memory profile from the checked radio button,
        /// writes Custom timings if needed, writes ratio and reference, then forces a restart. It
        /// runs on the dispatcher, queued from Save_OC_MEM after the OK handler finishes.
        /// </summary>
        private void Set_MemoryOC()
        {
            bool Status;
            int Set_Custom_DIMM = 0;

            #region MemoryOC Memory Mode Change

            if (RB_MEM_Default.IsChecked == false)
            {
                _memoc = true;
            }
            else
            {
                _memoc = false;
            }

            // _memoc is true only when Default is not checked, and it is passed to
            // Update_FanAuto_Status with 2.
            Update_FanAuto_Status(2, _memoc);

            // Control 64 gets 0, 2 or 3 directly for Default, XMP1 or XMP2. Custom only sets a
            // flag here, so its timings can be converted before anything is written.
            if (RB_MEM_Default.IsChecked == true)
            {
                XTUInfo.SetTuning.Tune(64u, 0u, out Status);
            }
            else if (RB_MEM_Custom.IsChecked == true)
            {
                Set_Custom_DIMM = 1;
            }
            else if (RB_MEM_XMP1.IsChecked == true)
            {
                XTUInfo.SetTuning.Tune(64u, 2u, out Status);
            }
            else if (RB_MEM_XMP2.IsChecked == true)
            {
                XTUInfo.SetTuning.Tune(64u, 3u, out Status);
            }

            if (Set_Custom_DIMM == 1)
            {
                // All nine timing boxes are converted before any Tune call. Text that fails
                // Convert.ToDecimal stops the method before control 64 is switched to Custom.
                decimal tCL = Convert.ToDecimal(box_tCL2.Text);
                decimal tRCD_tRP = Convert.ToDecimal(box_tRCD2.Text);
                decimal tRAS = Convert.ToDecimal(box_tRas2.Text);
                decimal tFAW = Convert.ToDecimal(box_tFAW2.Text);
                decimal tRFC = Convert.ToDecimal(box_tRFC2.Text);
                decimal tRRD = Convert.ToDecimal(box_tRRD2.Text);
                decimal tRTP = Convert.ToDecimal(box_tRTP2.Text);
                decimal tWR = Convert.ToDecimal(box_tWR2.Text);
                decimal tWTR = Convert.ToDecimal(box_tWTR2.Text);

                // Control 64 is set to 1 before the individual timings, each written under the id
                // that supplied its box's choices in Lade_DIMM_profile_value.
                XTUInfo.SetTuning.Tune(64u, 1u, out Status);

                XTUInfo.SetTuning.Tune(7u, tCL, out Status);
                XTUInfo.SetTuning.Tune(8u, tRCD_tRP, out Status);
                XTUInfo.SetTuning.Tune(10u, tRAS, out Status);
                XTUInfo.SetTuning.Tune(40u, tFAW, out Status);
                XTUInfo.SetTuning.Tune(21u, tRFC, out Status);
                XTUInfo.SetTuning.Tune(22u, tRRD, out Status);
                XTUInfo.SetTuning.Tune(11u, tWR, out Status);
                XTUInfo.SetTuning.Tune(25u, tRTP, out Status);
                XTUInfo.SetTuning.Tune(23u, tWTR, out Status);

                // Voltage is not sent through XTUInfo but split into two bytes for SendToHKTray.
                // For example, 1200 is 0x04B0, so TuningVoltageLsb gets 0x04 (the high byte),
                // TuningVoltageMsb gets 0xB0, and the message carries 0xB0 then 0x04.
                ushort MemoryTuningVoltage = Convert.ToUInt16(box_tV2.Text);
                byte TuningVoltageLsb = (byte)(MemoryTuningVoltage >> 8);
                byte TuningVoltageMsb = (byte)(MemoryTuningVoltage & 0x00ff);
                Global.garnelia_msg.SendToHKTray(273, TuningVoltageMsb, TuningVoltageLsb);
            }
            #endregion

            // Ratio and reference are written for every profile choice, not only Custom. Control
            // 19 is written before control 73.
            decimal MSR_reference = Convert.ToDecimal(box_reference.Text);
            decimal MSR_ratio = Convert.ToDecimal(box_ratio.Text);

            XTUInfo.SetTuning.Tune(19u, MSR_ratio, out Status);
            XTUInfo.SetTuning.Tune(73u, MSR_reference, out Status);

            // After a half-second pause, shutdown.exe with "-f -r -t 0" restarts the machine at
            // once and forces running applications to close.
            System.Threading.Thread.Sleep(500);

            System.Diagnostics.Process.Start("shutdown.exe", "-f -r -t 0");
        }
        #endregion

        #region Internal Dialog Box
        /// <summary>
        /// Runs on the dispatcher and dispatches on Dialogbox_number, which the Show_dialog_box_*
        /// method that opened the dialog last set: 0 memory, 1 CPU, 2 GPU.
        /// </summary>
        private void UC_DialogBox_OKEvent()
        {
            this.Dispatcher.BeginInvoke(new Action(() =>
           {
               Console.WriteLine("get ok event");
               if (Dialogbox_number == 0)
               {
                   // On a reset confirmation, the profile 1 values are copied into the Custom
                   // boxes before saving. ResetMemOc is then cleared so a later ordinary save is
                   // not affected.
                   if (ResetMemOc == true)
                   {
                       box_tCL2.Text = t_tCL1.Text;
                       box_tRCD2.Text = t_tRCD1.Text;
                       box_tRas2.Text = t_tRas1.Text;
                       box_tFAW2.Text = t_tFAW1.Text;
                       box_tRFC2.Text = t_tRFC1.Text;
                       box_tRRD2.Text = t_tRRD1.Text;
                       box_tRTP2.Text = t_tRTP1.Text;
                       box_tWR2.Text = t_tWR1.Text;
                       box_tWTR2.Text = t_tWTR1.Text;
                       box_tV2.Text = t_V1.Text;
                       ResetMemOc = false;
                   }

                   // Save_OC_MEM queues a further dispatcher call, so Set_MemoryOC runs only after
                   // this handler has hidden the dialog and started the timer.
                   Save_OC_MEM();
               }
               else if (Dialogbox_number == 1)
               {
                   Save_OC_CPU();
               }
               else if (Dialogbox_number == 2)
               {
                   Save_OC_GPU();
               }

               // Both OK and Cancel end the same way: the dialog is hidden, a full collection is
               // forced, and SystemMonitor_timer is started.
               UC_DialogBox.Visibility = Visibility.Hidden;

               GC.Collect();
               GC.WaitForPendingFinalizers();

               SystemMonitor_timer.Start();
           }));
        }

        private void UC_DialogBox_CancelEvent()
        {
            // Clearing ResetMemOc means a cancelled reset does not copy profile 1 values on a
            // later OK.
            ResetMemOc = false;
            UC_DialogBox.Visibility = Visibility.Hidden;

            GC.Collect();
            GC.WaitForPendingFinalizers();

            SystemMonitor_timer.Start();
        }

        /// <summary>
        /// Each Show_dialog_box_* sets Dialogbox_number before showing the dialog, because the OK
        /// event reads it to choose the save path.
        /// </summary>
        void Show_dialog_box_MEM()
        {
            Dialogbox_number = 0;
            UC_DialogBox.Show(1, 0);
        }

        void Show_dialog_box_CPU()
        {
            Dialogbox_number = 1;
            UC_DialogBox.Show(0, 0);
        }

        void Show_dialog_box_GPU()
        {
            Dialogbox_number = 2;
            UC_DialogBox.Show(0, 1);
        }

        /// <summary>
        /// Save is disabled before the settings are applied, so it stays off even though
        /// Set_MemoryOC ends in a restart.
        /// </summary>
        private void Save_OC_MEM()
        {
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                BTN_SAVE_MemoryOC.IsEnabled = false;
                Set_MemoryOC();
            }));
        }
        #endregion

        #region GPUOC
        /// <summary>
        /// GPU details are refreshed only when Set_GPU_Number returns 0. Any other result leaves
        /// the displayed clocks and data unchanged.
        /// </summary>
        private void RBTN_GPU1_Checked(object sender, RoutedEventArgs e)
        {
            int set_num;
            set_num = Set_GPU_Number(0);
            if (set_num == 0)
            {
                GPU_BASE_Value.Text = Get_GPU_Base_Clock().ToString();
                GPU_BOOST_Value.Text = Get_GPU_Boost_Clock().ToString();
                Read_NVIDIA_Data();
            }
        }

        private void RBTN_GPU2_Checked(object sender, RoutedEventArgs e)
        {
            int set_num;
            set_num = Set_GPU_Number(1);
            if (set_num == 0)
            {
                GPU_BASE_Value.Text = Get_GPU_Base_Clock().ToString();
                GPU_BOOST_Value.Text = Get_GPU_Boost_Clock().ToString();
                Read_NVIDIA_Data();
            }
        }

        /// <summary>
        /// Like Save_OC_MEM, this is queued on the dispatcher, so the CPU settings apply after the
        /// OK handler has finished.
        /// </summary>
        private void Save_OC_CPU()
        {
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                Set_CPUOC();
                BTN_SAVE_CPUOC.IsEnabled = false;

                Check_CPU_OC_Status();
            }));
        }

        /// <summary>
        /// Applies core and VRAM offsets for GPU 0, and for GPU 1 when more than one GPU is
        /// reported. Each value is stored in Global.RW_REG and sent with Set_CoreOC or Set_MEMOC.
        /// </summary>
        private void Save_OC_GPU()
        {
            int offset_value;

            // _gpuoc starts false and becomes true if any single offset is above zero. Zero or
            // negative offsets all leave it false.
            _gpuoc = false;
            BTN_SAVE_GPUOC.IsEnabled = false;

            // Convert.ToInt16 on an empty selection (null) gives 0, so an unset combo box counts
            // as no offset.
            offset_value = Convert.ToInt16(comboBox_GPUMinc.SelectedValue);
            Global.RW_REG.GPUOC_Freq = offset_value;
            Set_CoreOC(0, offset_value);

            if (offset_value > 0)
            {
                _gpuoc = true;
            }

            offset_value = Convert.ToInt16(comboBox_VRAMinc.SelectedValue);
            Global.RW_REG.GPUMOC_Freq = offset_value;
            Set_MEMOC(0, offset_value);

            if (offset_value > 0)
            {
                _gpuoc = true;
            }

            if (Get_GPU_TotalNumber() > 1)
            {
                offset_value = Convert.ToInt16(comboBox_GPUMinc1.SelectedValue);
                Global.RW_REG.GPUOC2_Freq = offset_value;
                Set_CoreOC(1, offset_value);
                if (offset_value > 0)
                {
                    _gpuoc = true;
                }

                offset_value = Convert.ToInt16(comboBox_VRAMinc1.SelectedValue);
                Global.RW_REG.GPUMOC2_Freq = offset_value;
                Set_MEMOC(1, offset_value);
                if (offset_value > 0)
                {
                    _gpuoc = true;
                }
            }

            // Update_FanAuto_Status gets 0 with the GPU flag here, while Set_MemoryOC passes 2
            // with _memoc.
            Update_FanAuto_Status(0, _gpuoc);
        }
        #endregion
    }
}
