/*
 * Displays one key entry: its name, an up or down arrow and an editable delay. UpdateKeyUI fills
 * these in without raising anything. Typing in the delay box clamps the number and reports name,
 * direction and delay through DelayTimeChangeEvent, which must have a subscriber.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace CC.UControl
{
    /// <summary>
    /// UserControl_ExpressKey.xaml 的交互逻辑
    /// </summary>
    public partial class UserControl_ExpressKey : UserControl
    {
        /// <summary>
        /// 快捷键改变委托事件
        /// </summary>
        public delegate void DelayTimeHandler(string KeyName, bool action, int delay_time);
        public event DelayTimeHandler DelayTimeChangeEvent;

        public UserControl_ExpressKey()
        {
            InitializeComponent();
        }

        public void UpdateKeyUI(string KeyName, bool action, int delay_time)
        {
            T_KeyName.Text = KeyName;
            // A value of true shows the down arrow; TB_Delay_Time_KeyUp later reads the direction
            // back from this visibility.
            if (action)
            {
                path_down.Visibility = Visibility.Visible;
                path_up.Visibility = Visibility.Hidden;
            }
            else
            {
                path_down.Visibility = Visibility.Hidden;
                path_up.Visibility = Visibility.Visible;
            }
            TB_Delay_Time.Text = delay_time.ToString();
        }

        private void TB_Delay_Time_KeyUp(object sender, KeyEventArgs e)
        {
            int delay_time = 0;
            bool down = true;
            try
            {
                // Text that is not a valid Int32 becomes 0 and values above 60000 become 60000, so
                // 70000 is shown as 60000; negative numbers pass through unchanged.
                delay_time = Convert.ToInt32(TB_Delay_Time.Text);
                if (delay_time > 60000) delay_time = 60000;
            }
            catch
            {
                delay_time = 0;
            }
            TB_Delay_Time.Text = delay_time.ToString();
            if (path_down.Visibility == Visibility.Visible)
                down = true;
            else
                down = false;
            DelayTimeChangeEvent(T_KeyName.Text, down, delay_time);

        }

        private void main_IsHitTestVisibleChanged(object sender, System.Windows.DependencyPropertyChangedEventArgs e)
        {
            // While the control is hit-testable the editable box is shown; otherwise it is swapped
            // for T_Delay_Time0.
            if (main.IsHitTestVisible)
            {
                T_Delay_Time0.Visibility = Visibility.Hidden;
                TB_Delay_Time.Visibility = Visibility.Visible;
            }
            else
            {
                T_Delay_Time0.Visibility = Visibility.Visible;
                TB_Delay_Time.Visibility = Visibility.Hidden;
            }
        }
    }
}
