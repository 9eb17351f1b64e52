/*
 * Shows one key step as a name, a down or up arrow and an editable delay, and reports delay edits
 * through DelayTimeChangeEvent. UpdateKeyUI fills the display. Each key release in the delay box
 * parses the text, caps it and writes it back before the event fires with the key's name,
 * direction and delay. A change in hit testing swaps the editable box for a read-only label.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace CC.UControl
{
    public partial class UserControl_ExpressKey : UserControl
    {
        public UserControl_ExpressKey()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Handlers receive the key name, then true for a press (down arrow) or false for a release
        /// (up arrow), then the delay.
        /// </summary>
        public delegate void DelayTimeHandler(string KeyName,bool action, int delay_time);
        public event DelayTimeHandler DelayTimeChangeEvent;

        public void UpdateKeyUI(string KeyName,bool action,int delay_time) 
        {
            T_KeyName.Text = KeyName;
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
            bool b = true;
            try 
            {
                // Text of 70000 is capped to 60000. Text that does not parse, such as an empty box
                // or letters, becomes 0 in the catch.
                delay_time = Convert.ToInt32(TB_Delay_Time.Text);
                if(delay_time > 60000) 
                {
                    delay_time = 60000;
                }
            }
            catch 
            {
                delay_time= 0;
            }
            TB_Delay_Time.Text = delay_time.ToString();
            // The direction is read back from whichever arrow UpdateKeyUI left visible.
            if (path_down.Visibility == Visibility.Visible) 
            {
                b = true; 
            }
            else 
            {
                b = false;
            }
            DelayTimeChangeEvent(T_KeyName.Text,b,delay_time);
        }

        private void main_IsHitTestVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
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
