/*
 * Shows a confirmation overlay whose icon, message and button labels are chosen by integer codes
 * passed to Show, with all text taken from Global.MultiLang translations. OK hides the overlay at
 * once and raises OKEvent about 50 ms later on a new thread, so OK handlers run off the UI thread
 * and must use a Dispatcher to touch WPF elements. Cancel raises CancelEvent directly on the UI
 * thread and leaves hiding the overlay to its handler. Both events are raised without a null
 * check, so handlers must be attached before either button can be clicked.
 */
using System.Threading;
using System.Windows;
using System.Windows.Controls;

namespace CC.UControl
{
    /// <summary>
    /// UserControl_DialogBox.xaml 的互動邏輯
    /// </summary>
    public partial class UserControl_DialogBox : UserControl
    {
        //取消的委型
        public delegate void CancelHandler();
        //确定的委型
        public delegate void OKHandler();
        public event CancelHandler CancelEvent;
        public event OKHandler OKEvent;

        public UserControl_DialogBox()
        {
            InitializeComponent();
        }

        private void BTN_Cancel_Click(object sender, RoutedEventArgs e)
        {
            // The overlay stays visible here; a CancelEvent handler has to hide it if needed.
            CancelEvent();
        }

        private void BackGroundOkEvetn()
        {
            // Runs on the thread started by BTN_OK_Click, after the overlay has already been set
            // hidden on the UI thread.
            Thread.Sleep(50);
            OKEvent();
        }
        private void BTN_OK_Click(object sender, RoutedEventArgs e)
        {
            UC_DialogBox.Visibility = Visibility.Hidden;
            // A new Thread is a foreground thread by default, so it keeps the process alive until
            // the OKEvent handlers return.
            Thread T1 =new Thread(BackGroundOkEvetn);
            T1.Start();
        }

        public void Show(int icon, int msg)
        {

            // Labels and Cancel visibility are reset on every call, and only cases 6 and
            // 8 hide Cancel.
            BTN_Cancel.Visibility = System.Windows.Visibility.Visible;
            BTN_OK.Content = Global.MultiLang.Translation("_OK");
            //取消
            BTN_Cancel.Content = Global.MultiLang.Translation("_Cancel");

            // Only code 1 shows the restart image; 0 and any other code show the warning image.
            switch (icon)
            {
                //显示图标2
                case 0:
                    Image_dialog_restart.Visibility = System.Windows.Visibility.Hidden;
                    Image_dialog_warning.Visibility = System.Windows.Visibility.Visible;
                    break;
                //显示图标1
                case 1:

                    Image_dialog_restart.Visibility = System.Windows.Visibility.Visible;
                    Image_dialog_warning.Visibility = System.Windows.Visibility.Hidden;
                    break;
                //显示图标2
                default:
                    Image_dialog_restart.Visibility = System.Windows.Visibility.Hidden;
                    Image_dialog_warning.Visibility = System.Windows.Visibility.Visible;
                    break;
            }

            // Codes 0 to 9 each pick a translation key. Any other code keeps the text left by the
            // previous call, while the buttons still get their reset labels.
            switch (msg)
            {
                //CPU 超频提示
                case 0:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_MsgCPUOC");
                    break;
                //GPU 超频提示
                case 1:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_MsgGPUOC");
                    break;
                //换肤重启
                case 2:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_MsgRestart");
                    break;
                //睡眠指示
                case 3:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_MsgS3");
                    break;
                //休眠指示
                case 4:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_MsgS4");
                    break;
                //注销指示
                case 5:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_MsgSignOut");
                    break;
                //ACPI 模式选择提示
                case 6:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_MsgACExit");
                    BTN_Cancel.Visibility = System.Windows.Visibility.Hidden;
                    //是
                    BTN_OK.Content = Global.MultiLang.Translation("_Yes");
                    break;
                // Codes 7 and 9 relabel the buttons Yes and No but keep both visible.
                case 7:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_BCancel");
                    //是
                    BTN_OK.Content = Global.MultiLang.Translation("_Yes");
                    //否
                    BTN_Cancel.Content = Global.MultiLang.Translation("_No");
                    break;
                //ACPI 模式安全提示
                case 8:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_MsgACKeep");
                    BTN_Cancel.Visibility = System.Windows.Visibility.Hidden;
                    //是
                    BTN_OK.Content = Global.MultiLang.Translation("_Yes");
                    break;
                case 9:
                    T_Dialog_info.Text = Global.MultiLang.Translation("_BFinishExit");
                    BTN_OK.Content = Global.MultiLang.Translation("_Yes");
                    BTN_Cancel.Content = Global.MultiLang.Translation("_No");
                    break;
                default:
                    break;
            }
            // The overlay is made visible only after all its content has been set.
            this.UC_DialogBox.Visibility = System.Windows.Visibility.Visible;
        }

        private void UC_DialogBox_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (UC_DialogBox.Visibility == Visibility.Visible)
            {
            }
        }
    }
}
