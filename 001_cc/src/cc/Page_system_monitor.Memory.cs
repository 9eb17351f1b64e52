/*
 * Fills the memory-tuning panel from XTUInfo, responds to the profile radio buttons and combo
 * boxes, and writes the chosen profile through SetTuning.Tune before forcing an immediate restart.
 * The memory Save and Reset buttons open UC_DialogBox through Show_dialog_box_MEM. The shared
 * Dialogbox_number then tells the OK handler whether to run the memory, CPU or GPU save.
 * ResetMemOc carries a pending reset from the Reset button to the OK or Cancel handler.
 * ratio_SupportList, cached on load, is reused when the reference clock changes, and SL_Init keeps
 * handlers from enabling Save until it is set. The GPU part applies clock offsets per GPU and
 * records them in Global.RW_REG.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Forms;

using PwrMgmt;
using Message = System.Windows.Forms.Message;
using MessageBox = System.Windows.MessageBox;
using Button = System.Windows.Controls.Button;
using ComboBox = System.Windows.Controls.ComboBox;
using CheckBox = System.Windows.Controls.CheckBox;
using RadioButton = System.Windows.Controls.RadioButton;

using CC.FanControl;
using DTTray;
using CC.SystemMonitor;
using Meldatra.UOC;
using System.Resources;
using System.ServiceProcess;
using System.Diagnostics;
using Intel.Overclocking.SDK.Tuning;
using CC.UControl;
using static System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar;

namespace CC
{
    /// <summary>
    /// Interaction logic for Page_system_monitor.xaml
    /// </summary>

    public partial class Page_system_monitor : System.Windows.Controls.UserControl
    {
        /// <summary>
        /// Expects at least four entries in Memory_XMP_Profile, because indices 0 to 3 are read
        /// unconditionally; fewer entries throw on indexing.
        /// </summary>
        private void Lade_DIMM_profile_value()
        {
            decimal value;
            List<decimal> sl = new List<decimal>();
            // i picks the profile: index 0 fills the read-only t_*1 fields, 1 the editable box_*2
            // combos, and 2 and 3 the t_*3 and t_*4 fields.
            int i = 0;
            //Set DIMM profile1 value
            this.t_tCL1.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tCL.ToString();
            this.t_tRCD1.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRCD_tRP.ToString();
            this.t_tRas1.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRAS.ToString();
            this.t_tFAW1.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tFAW.ToString();
            this.t_tRFC1.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRFC.ToString();
            this.t_tRRD1.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRRD.ToString();
            this.t_tRTP1.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRTP.ToString();
            this.t_tWTR1.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tWTR.ToString();
            this.t_tWR1.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tWR.ToString();
            this.t_V1.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tVoltage.ToString();

            //Set DIMM profile2 support value
            i = 1;
            // A combo gets its drop-down list only if a tuning control with that Id exists, but
            // its Text is always set, so a missing control leaves the profile value with no
            // choices. The Ids (7 tCL, 8 tRCD/tRP, 10 tRAS, 40 tFAW, 21 tRFC, 22 tRRD, 25 tRTP, 23
            // tWTR, 11 tWR) are the same ones Set_MemoryOC writes for a Custom profile.
            if (this.XTUInfo.TuningControls.Exists(y => y.Id == 7))
                this.box_tCL2.ItemsSource = this.XTUInfo.TuningControls.Find(y => y.Id == 7).SupportedValues;
            this.box_tCL2.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tCL.ToString();
            if (this.XTUInfo.TuningControls.Exists(y => y.Id == 8))
                this.box_tRCD2.ItemsSource = this.XTUInfo.TuningControls.Find(y => y.Id == 8).SupportedValues;
            this.box_tRCD2.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRCD_tRP.ToString();
            if (this.XTUInfo.TuningControls.Exists(y => y.Id == 10))
                this.box_tRas2.ItemsSource = this.XTUInfo.TuningControls.Find(y => y.Id == 10).SupportedValues;
            this.box_tRas2.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRAS.ToString();
            if (this.XTUInfo.TuningControls.Exists(y => y.Id == 40))
                this.box_tFAW2.ItemsSource = this.XTUInfo.TuningControls.Find(y => y.Id == 40).SupportedValues;
            this.box_tFAW2.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tFAW.ToString();
            if (this.XTUInfo.TuningControls.Exists(y => y.Id == 21))
                this.box_tRFC2.ItemsSource = this.XTUInfo.TuningControls.Find(y => y.Id == 21).SupportedValues;
            this.box_tRFC2.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRFC.ToString();
            if (this.XTUInfo.TuningControls.Exists(y => y.Id == 22))
                this.box_tRRD2.ItemsSource = this.XTUInfo.TuningControls.Find(y => y.Id == 22).SupportedValues;
            this.box_tRRD2.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRRD.ToString();
            if (this.XTUInfo.TuningControls.Exists(y => y.Id == 25))
                this.box_tRTP2.ItemsSource = this.XTUInfo.TuningControls.Find(y => y.Id == 25).SupportedValues;
            this.box_tRTP2.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRTP.ToString();
            if (this.XTUInfo.TuningControls.Exists(y => y.Id == 23))
                this.box_tWTR2.ItemsSource = this.XTUInfo.TuningControls.Find(y => y.Id == 23).SupportedValues;
            this.box_tWTR2.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tWTR.ToString();
            if (this.XTUInfo.TuningControls.Exists(y => y.Id == 11))
                this.box_tWR2.ItemsSource = this.XTUInfo.TuningControls.Find(y => y.Id == 11).SupportedValues;
            this.box_tWR2.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tWR.ToString();
            // Voltage choices come from myMemoryData rather than a tuning control; Set_MemoryOC
            // sends the voltage through SendToHKTray instead of Tune.
            this.box_tV2.ItemsSource = this.XTUInfo.myMemoryData.Memory_Voltage_Support_Value;
            this.box_tV2.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tVoltage.ToString();

            //Set DIMM profile3 support value
            i = 2;
            this.t_tCL3.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tCL.ToString();
            // A tCL of "0" marks the profile as empty: its other fields are left untouched and the
            // SP_T panel height is changed. The profile-4 check below runs later, so if both are
            // empty the height ends at 320, not 230.
            if (this.t_tCL3.Text == "0")
            {
                SP_T.Height = 230;
            }
            else
            {
                this.t_tRCD3.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRCD_tRP.ToString();
                this.t_tRas3.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRAS.ToString();
                this.t_tFAW3.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tFAW.ToString();
                this.t_tRFC3.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRFC.ToString();
                this.t_tRRD3.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRRD.ToString();
                this.t_tRTP3.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRTP.ToString();
                this.t_tWTR3.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tWTR.ToString();
                this.t_tWR3.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tWR.ToString();
                this.t_V3.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tVoltage.ToString();
            }

            //Set DIMM profile4 support value
            i = 3;
            this.t_tCL4.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tCL.ToString();
            if (this.t_tCL4.Text == "0")
            {
                SP_T.Height = 320;
            }
            else
            {
                this.t_tRCD4.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRCD_tRP.ToString();
                this.t_tRas4.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRAS.ToString();
                this.t_tFAW4.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tFAW.ToString();
                this.t_tRFC4.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRFC.ToString();
                this.t_tRRD4.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRRD.ToString();
                this.t_tRTP4.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tRTP.ToString();
                this.t_tWTR4.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tWTR.ToString();
                this.t_tWR4.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tWR.ToString();
                this.t_V4.Text = this.XTUInfo.myMemoryData.Memory_XMP_Profile[i].tVoltage.ToString();
            }

            //Set DIMM profile active state
            if (this.XTUInfo.TuningControls.Exists(x => x.Id == 64))
            {
                // Control 64 is the profile selector: 0 Default, 1 Custom, 2 XMP1, 3 XMP2, the
                // same values Set_MemoryOC writes. Only Custom keeps the SP_T_reference row and
                // shows Reset. Any other value leaves every radio button unchanged.
                string profile = this.XTUInfo.TuningControls.Find(x => x.Id == 64).ActiveValue.ToString();
                if (profile == "0")
                {
                    RB_MEM_Default.IsChecked = true;
                    if (SP_T.Children.Contains(this.SP_T_reference)) SP_T.Children.Remove(this.SP_T_reference);
                }
                else if (profile == "1")
                {
                    RB_MEM_Custom.IsChecked = true;
                    this.BTN_Reset_MemoryOC.Visibility = Visibility.Visible;
                }
                else if (profile == "2")
                {
                    RB_MEM_XMP1.IsChecked = true;
                    if (SP_T.Children.Contains(this.SP_T_reference)) SP_T.Children.Remove(this.SP_T_reference);
                }
                else if (profile == "3")
                {
                    RB_MEM_XMP2.IsChecked = true;
                    if (SP_T.Children.Contains(this.SP_T_reference)) SP_T.Children.Remove(this.SP_T_reference);
                }
            }

            //Set Reference clock
            if (this.XTUInfo.TuningControls.Exists(x => x.Id == 73))
            {
                // Control 73 supplies the reference-clock choices, and its active value becomes
                // the box text that the ratio range below depends on.
                this.box_reference.ItemsSource = this.XTUInfo.TuningControls.Find(x => x.Id == 73).SupportedValues;
                value = this.XTUInfo.TuningControls.Find(x => x.Id == 73).ActiveValue;
                box_reference.Text = value.ToString();
            }

            //Set ratio
            if (this.XTUInfo.TuningControls.Exists(x => x.Id == 19))
            {
                // The full ratio list is cached so box_reference_SelectionChanged can rebuild the
                // range without querying control 19 again.
                this.ratio_SupportList = this.XTUInfo.TuningControls.Find(x => x.Id == 19).SupportedValues;
                int start_index = 0;
                int end_index = 0;
                // GetRange takes a start and a count, so end_index is a count. Example: with a
                // contiguous list 8..31, IndexOf(14)=6 and IndexOf(31)=23, giving count 23-6+1=18,
                // which shows ratios 14 to 31. If either bound is missing, IndexOf returns -1 and
                // GetRange throws ArgumentOutOfRangeException.
                if (box_reference.Text == "1.00")
                {
                    start_index = ratio_SupportList.IndexOf(14);
                    end_index = ratio_SupportList.IndexOf(31) - ratio_SupportList.IndexOf(14) + 1;
                }
                else
                {
                    start_index = ratio_SupportList.IndexOf(8);
                    end_index = ratio_SupportList.IndexOf(20) - ratio_SupportList.IndexOf(8) + 1;
                }
                this.box_ratio.ItemsSource = this.ratio_SupportList.GetRange(start_index, end_index);
                // The active ratio is written as text even when it lies outside the range just
                // shown in the list.
                value = this.XTUInfo.TuningControls.Find(x => x.Id == 19).ActiveValue;
                box_ratio.Text = value.ToString();
            }
            sl.Clear();
        }

        /// <summary>
        /// Shared by the custom timing combos. Changes raised while SL_Init is false, such as
        /// ItemsSource and Text set during loading, don't enable Save.
        /// </summary>
        private void box_tCustom_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            if (SL_Init) BTN_SAVE_MemoryOC.IsEnabled = true;
        }

        private void BTN_Reset_MemoryOC_Click(object sender, RoutedEventArgs e)
        {
            // Save is triggered only if some custom timing or the voltage differs from the
            // profile-1 text. The boxes are not copied back here: ResetMemOc makes the OK handler
            // do it after the user confirms.
            if (!(box_tCL2.Text.Equals(t_tCL1.Text) &&
                   box_tRCD2.Text.Equals(t_tRCD1.Text) &&
                   box_tRas2.Text.Equals(t_tRas1.Text) &&
                   box_tFAW2.Text.Equals(t_tFAW1.Text) &&
                   box_tRFC2.Text.Equals(t_tRFC1.Text) &&
                   box_tRRD2.Text.Equals(t_tRRD1.Text) &&
                   box_tRTP2.Text.Equals(t_tRTP1.Text) &&
                   box_tWR2.Text.Equals(t_tWR1.Text) &&
                   box_tWTR2.Text.Equals(t_tWTR1.Text)) ||
                   !box_tV2.Text.Equals(t_V1.Text))
            {
                ResetMemOc = true;
                BTN_SAVE_MemoryOC_Click(sender, e);
            }
            // Setting IsChecked in code raises Checked, not Click, so RB_MEM_Default_Click does
            // not run. Reset visibility and the SP_T_reference row are therefore left as they
            // were. If nothing differed, nothing is written.
            RB_MEM_Default.IsChecked = true;
            BTN_SAVE_MemoryOC.IsEnabled = false;
        }

        //SAVE DDR OC
        private void BTN_SAVE_MemoryOC_Click(object sender, RoutedEventArgs e)
        {
            Show_dialog_box_MEM();
        }

        /// <summary>
        /// The radio handlers only rearrange the panel and enable Save; nothing reaches the
        /// hardware until the dialog is confirmed.
        /// </summary>
        private void RB_MEM_Default_Click(object sender, RoutedEventArgs e)
        {
            if (SP_T.Children.Contains(this.SP_T_reference)) SP_T.Children.Remove(this.SP_T_reference);
            BTN_SAVE_MemoryOC.IsEnabled = true;
            BTN_Reset_MemoryOC.Visibility = Visibility.Hidden;
        }

        private void RB_MEM_Custom_Click(object sender, RoutedEventArgs e)
        {
            // Contains is checked before inserting because a WPF element cannot be added to a
            // panel twice. Index 1 places the row directly after SP_T's first child.
            if (!SP_T.Children.Contains(this.SP_T_reference)) SP_T.Children.Insert(1, this.SP_T_reference);
            BTN_SAVE_MemoryOC.IsEnabled = true;
            BTN_Reset_MemoryOC.Visibility = Visibility.Visible;
        }

        private void box_reference_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (SL_Init)
            {
                decimal value;
                int start_index = 0;
                int end_index = 0;
                // The ratio range is rebuilt with the same bounds as on load. Here the test uses
                // SelectedItem, while loading uses the box Text.
                this.box_ratio.ItemsSource = "";
                if (box_reference.SelectedItem.ToString() == "1.00")
                {
                    start_index = ratio_SupportList.IndexOf(14);
                    end_index = ratio_SupportList.IndexOf(31) - ratio_SupportList.IndexOf(14) + 1;
                }
                else
                {
                    start_index = ratio_SupportList.IndexOf(8);
                    end_index = ratio_SupportList.IndexOf(20) - ratio_SupportList.IndexOf(8) + 1;
                }
                this.box_ratio.ItemsSource = this.ratio_SupportList.GetRange(start_index, end_index);
                // Changing the reference resets the ratio box to the active value of control 19,
                // so any ratio the user picked earlier is discarded.
                value = this.XTUInfo.TuningControls.Find(x => x.Id == 19).ActiveValue;
                box_ratio.Text = value.ToString();
                BTN_SAVE_MemoryOC.IsEnabled = true;
            }
        }

        private void RB_MEM_XMP1_Click(object sender, RoutedEventArgs e)
        {
            if (SP_T.Children.Contains(this.SP_T_reference)) SP_T.Children.Remove(this.SP_T_reference);
            BTN_SAVE_MemoryOC.IsEnabled = true;
            BTN_Reset_MemoryOC.Visibility = Visibility.Hidden;
        }

        private void RB_MEM_XMP2_Click(object sender, RoutedEventArgs e)
        {
            if (SP_T.Children.Contains(this.SP_T_reference)) SP_T.Children.Remove(this.SP_T_reference);
            BTN_SAVE_MemoryOC.IsEnabled = true;
            BTN_Reset_MemoryOC.Visibility = Visibility.Hidden;
        }

        private void Set_MemoryOC()
        {
            bool rebootRequired = false;
            int item = 0;
            bool s;
            // This is true for any profile other than Default and also when IsChecked is null,
            // because a nullable bool compared with != true is true for null.
            _memoc = (RB_MEM_Default.IsChecked != true);
            // The fan-auto status is updated with category 2 before any tuning call; Save_OC_GPU
            // uses 0.
            Update_FanAuto_Status(2, _memoc);
            // Default, XMP1 and XMP2 write only the selector (0, 2, 3). Custom sets item so the
            // block below writes the selector and every timing.
            if (RB_MEM_Default.IsChecked == true)
            {
                s = XTUInfo.SetTuning.Tune(64, 0, out rebootRequired);
            }
            else if (RB_MEM_Custom.IsChecked == true)
            {
                item = 1;
            }
            else if (RB_MEM_XMP1.IsChecked == true)
            {
                s = XTUInfo.SetTuning.Tune(64, 2, out rebootRequired);
            }
            else if (RB_MEM_XMP2.IsChecked == true)
            {
                s = XTUInfo.SetTuning.Tune(64, 3, out rebootRequired);
            }
            if (item == 1)
            {
                decimal tCL, tRCD, tRas, tFAW, tRFC, tRRD, tRTP, tWR, tWTR;
                // Convert.ToDecimal parses with the current culture; empty or non-numeric box text
                // throws FormatException before anything is written.
                tCL = Convert.ToDecimal(box_tCL2.Text);
                tRCD = Convert.ToDecimal(box_tRCD2.Text);
                tRas = Convert.ToDecimal(box_tRas2.Text);
                tFAW = Convert.ToDecimal(box_tFAW2.Text);
                tRFC = Convert.ToDecimal(box_tRFC2.Text);
                tRRD = Convert.ToDecimal(box_tRRD2.Text);
                tRTP = Convert.ToDecimal(box_tRTP2.Text);
                tWR = Convert.ToDecimal(box_tWR2.Text);
                tWTR = Convert.ToDecimal(box_tWTR2.Text);
                // The selector is switched to Custom (1) before the individual timings are
                // written.
                s = XTUInfo.SetTuning.Tune(64, 1, out rebootRequired);
                s = XTUInfo.SetTuning.Tune(7, tCL, out rebootRequired);
                s = XTUInfo.SetTuning.Tune(8, tRCD, out rebootRequired);
                s = XTUInfo.SetTuning.Tune(10, tRas, out rebootRequired);
                s = XTUInfo.SetTuning.Tune(40, tFAW, out rebootRequired);
                s = XTUInfo.SetTuning.Tune(21, tRFC, out rebootRequired);
                s = XTUInfo.SetTuning.Tune(22, tRRD, out rebootRequired);
                s = XTUInfo.SetTuning.Tune(11, tWR, out rebootRequired);
                s = XTUInfo.SetTuning.Tune(25, tRTP, out rebootRequired);
                s = XTUInfo.SetTuning.Tune(23, tWTR, out rebootRequired);
                // The voltage text must parse as a UInt16 (0 to 65535), or Convert throws. It is
                // split into bytes and sent low byte first. Example: 1350 = 0x0546 gives arg2 =
                // 0x46 (70) and arg = 0x05 (5).
                int value = Convert.ToUInt16(box_tV2.Text);
                byte arg = (byte)(value >> 8);
                byte arg2 = (byte)(value & 0xFF);
                Global.garnelia_msg.SendToHKTray(273, arg2, arg);
            }
            // Reference and ratio are written for every profile, not only Custom, with the ratio
            // first. The restart that follows ignores rebootRequired and Tune's results.
            decimal reference = Convert.ToDecimal(box_reference.Text);
            decimal ratio = Convert.ToDecimal(box_ratio.Text);
            s = XTUInfo.SetTuning.Tune(19, ratio, out rebootRequired);
            s = XTUInfo.SetTuning.Tune(73, reference, out rebootRequired);
            System.Threading.Thread.Sleep(500);
            // shutdown.exe with -f -r -t 0 forces an immediate reboot, so nothing after this call
            // in the UI can be relied on to run.
            System.Diagnostics.Process.Start("shutdown.exe", "-f -r -t 0");
        }

        private void UC_DialogBox_OKEvent()
        {
            // Runs queued on the UI dispatcher. Dialogbox_number, set by the Show_dialog_box_*
            // methods, picks the save: 0 memory, 1 CPU, 2 GPU.
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                Console.WriteLine("get ok event");
                if (Dialogbox_number == 0)
                {
                    if (ResetMemOc)
                    {
                        // A confirmed reset copies the profile-1 values into the custom boxes
                        // before Save_OC_MEM reads them, then clears the flag.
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
                    Save_OC_MEM();
                }
                else if (Dialogbox_number == 1)
                    Save_OC_CPU();
                else if (Dialogbox_number == 2)
                    Save_OC_GPU();
                // Whichever save ran, the dialog is hidden, a full collection is forced and
                // SystemMonitor_timer is restarted.
                UC_DialogBox.Visibility = Visibility.Hidden;
                GC.Collect();
                GC.WaitForPendingFinalizers();
                SystemMonitor_timer.Start();
            }));
        }

        private void UC_DialogBox_CancelEvent()
        {
            // Clearing ResetMemOc on cancel stops a later plain Save from copying profile-1 values
            // over the user's custom timings.
            ResetMemOc = false;
            UC_DialogBox.Visibility = Visibility.Hidden;
            GC.Collect();
            GC.WaitForPendingFinalizers();
            SystemMonitor_timer.Start();
        }

        private void Show_dialog_box_MEM()
        {
            Dialogbox_number = 0;
            UC_DialogBox.Show(UControl.UserControl_DialogBox.DisplayItem.OC_MEMORY,0);
        }

        private void Show_dialog_box_CPU()
        {
            Dialogbox_number = 1;
            UC_DialogBox.Show(UControl.UserControl_DialogBox.DisplayItem.OC_CPU, 0);
        }

        private void Show_dialog_box_GPU()
        {
            Dialogbox_number = 2;
            // The GPU dialog reuses the OC_CPU display item and differs from the CPU one only by
            // the second argument, 1 instead of 0.
            UC_DialogBox.Show(UControl.UserControl_DialogBox.DisplayItem.OC_CPU, 1);
        }

        private void Save_OC_MEM()
        {
           
            // This second BeginInvoke queues the work behind the current dispatcher callback, so
            // the OK handler hides the dialog before Set_MemoryOC starts the reboot.
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                BTN_SAVE_MemoryOC.IsEnabled = false;
                this.Set_MemoryOC();
            }));
        }

        //...................................................................End of Memory page event

        private void RBTN_GPU1_Checked(object sender, RoutedEventArgs e)
        {
            // A return of 0 from Set_GPU_Number is treated as success; otherwise the clock fields
            // and NVIDIA data keep showing the previous GPU.
            if (Set_GPU_Number(0) == 0)
            {
                this.GPU_BASE_Value.Text = Get_GPU_Base_Clock().ToString();
                this.GPU_BOOST_Value.Text = Get_GPU_Boost_Clock().ToString();
                Read_NVIDIA_Data();
            }
        }

        private void RBTN_GPU2_Checked(object sender, RoutedEventArgs e)
        {
            if (Set_GPU_Number(1) == 0)
            {
                this.GPU_BASE_Value.Text = Get_GPU_Base_Clock().ToString();
                this.GPU_BOOST_Value.Text = Get_GPU_Boost_Clock().ToString();
                Read_NVIDIA_Data();
            }
        }

        // SAVE CPU OC
        private void Save_OC_CPU()
        {
            // Check_CPU_OC_Status runs only after Set_CPUOC has returned and Save has been
            // disabled.
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                Set_CPUOC();
                BTN_SAVE_CPUOC.IsEnabled = false;
                Check_CPU_OC_Status();
            }));
        }

        private void Save_OC_GPU()
        {
            // _gpuoc becomes true if any applied offset is positive; zero or negative offsets
            // leave it false. Example: core 0 and VRAM 100 gives true.
            _gpuoc = false;
            BTN_SAVE_GPUOC.IsEnabled = false;
            int offet;
            // Each offset is stored in Global.RW_REG before it is applied. Convert.ToInt16 on a
            // null SelectedValue returns 0, so an empty combo applies a zero offset.
            offet = Convert.ToInt16(comboBox_GPUMinc.SelectedValue);
            Global.RW_REG.GPUOC_Freq = offet;
            Set_CoreOC(0, offet);
            if (offet > 0) _gpuoc = true;
            offet = Convert.ToInt16(comboBox_VRAMinc.SelectedValue);
            Global.RW_REG.GPUMOC_Freq = offet;
            Set_MEMOC(0, offet);
            if (offet > 0) _gpuoc = true;
            // The second GPU's core and VRAM offsets are applied only when more than one GPU is
            // reported; otherwise their combos are ignored.
            if (Get_GPU_TotalNumber() > 1)
            {
                offet = Convert.ToInt16(comboBox_GPUMinc1.SelectedValue);
                Global.RW_REG.GPUOC2_Freq = offet;
                Set_CoreOC(1, offet);
                if (offet > 0) _gpuoc = true;
                offet = Convert.ToInt16(comboBox_VRAMinc1.SelectedValue);
                Global.RW_REG.GPUMOC2_Freq = offet;
                Set_MEMOC(1, offet);
                if (offet > 0) _gpuoc = true;
            }
            Update_FanAuto_Status(0, _gpuoc);
        }
    }
}
