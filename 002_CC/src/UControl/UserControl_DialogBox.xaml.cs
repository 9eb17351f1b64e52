/*
 * Shows a prompt whose icon, translated message and button labels are picked from two numeric
 * codes, then raises CancelEvent or OKEvent for the host to act on. Show resets both button labels
 * and the Cancel button's visibility on every call, so a layout chosen for an earlier message does
 * not carry over. OK hides the box at once and raises its event later from a separate thread.
 */
namespace CC.UControl {
    using System.Threading;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Controls.Primitives;

    /// <summary>
    /// UserControl_DialogBox
    /// </summary>
    public partial class UserControl_DialogBox : System.Windows.Controls.UserControl 
    {
        public delegate void CancelHandler();
        /// <summary>
        /// Raised directly from the Cancel click on the UI thread; the box is not hidden here, so
        /// subscribers decide what happens next.
        /// </summary>
        public event CancelHandler CancelEvent;
        public delegate void OKHandler();
        /// <summary>
        /// Raised from a worker thread rather than the UI thread, so handlers that touch WPF
        /// elements must marshal through a Dispatcher.
        /// </summary>
        public event OKHandler OKEvent;

        public UserControl_DialogBox() {
            InitializeComponent();
        }

        private void BTN_Cancel_Click(object sender, RoutedEventArgs e) {
            CancelEvent();
        }

        /// <summary>
        /// Runs on the thread started by BTN_OK_Click; the 50 ms pause comes after the box is
        /// already hidden.
        /// </summary>
        private void BackGroundOkEvetn() {
            Thread.Sleep(50);
            OKEvent();
        }

        private void BTN_OK_Click(object sender, RoutedEventArgs e) {
            // Hiding before the worker starts makes the box disappear immediately, with OKEvent
            // following about 50 ms later.
            UC_DialogBox.Visibility = Visibility.Hidden;
            Thread worker = new Thread(BackGroundOkEvetn);
            worker.Start();
        }

        /// <summary>
        /// icon 1 shows the restart image; 0 and every other value show the warning image.
        /// </summary>
        public void Show(int icon, int msg) {
            BTN_OK.Content = Global.MultiLang.Translation("_OK");
            BTN_Cancel.Content = Global.MultiLang.Translation("_Cancel");
            // Cases 6 and 8 below hide Cancel, so it is made visible again on each call.
            BTN_Cancel.Visibility = Visibility.Visible;
            switch (icon) {
                case 0:
                    Image_dialog_restart.Visibility = Visibility.Hidden;
                    Image_dialog_warning.Visibility = Visibility.Visible;
                    break;
                case 1:
                    Image_dialog_restart.Visibility = Visibility.Visible;
                    Image_dialog_warning.Visibility = Visibility.Hidden;
                    break;
                default:
                    Image_dialog_restart.Visibility = Visibility.Hidden;
                    Image_dialog_warning.Visibility = Visibility.Visible;
                    break;
            }
            // Codes 6 and 8 leave a single Yes button, and code 7 relabels the pair Yes/No. A code
            // outside 0–8 keeps whatever message text was shown before.
            switch (msg) {
                case 0:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_MsgCPUOC");
                    break;
                case 1:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_MsgGPUOC");
                    break;
                case 2:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_MsgRestart");
                    break;
                case 3:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_MsgS3");
                    break;
                case 4:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_MsgS4");
                    break;
                case 5:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_MsgSignOut");
                    break;
                case 6:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_MsgACExit");
                    BTN_Cancel.Visibility = Visibility.Hidden;
                    BTN_OK.Content = Global.MultiLang.Translation("_Yes");
                    break;
                case 7:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_BCancel");
                    BTN_OK.Content = Global.MultiLang.Translation("_Yes");
                    BTN_Cancel.Content = Global.MultiLang.Translation("_No");
                    break;
                case 8:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_MsgACKeep");
                    BTN_Cancel.Visibility = Visibility.Hidden;
                    BTN_OK.Content = Global.MultiLang.Translation("_Yes");
                    break;
            }
            UC_DialogBox.Visibility = Visibility.Visible;

        }

        private void UC_DialogBox_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e) {
        }
    }
}
