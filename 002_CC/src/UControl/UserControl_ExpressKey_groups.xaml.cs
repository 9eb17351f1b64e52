/*
 * Holds a panel of key step controls built from a name, a direction and a delay, and relays each
 * key's delay edits through KeyDelayTimeChangeEvent. Callers add keys one at a time, clear them
 * with RemoveALL, and turn delay editing on or off. A grey overlay appears while the whole control
 * is disabled.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace CC.UControl
{
    public partial class UserControl_ExpressKey_groups : UserControl
    {
        public UserControl_ExpressKey_groups()
        {
            InitializeComponent();
        }

        public void AddKey(string KeyName, bool Make, int time) 
        {
            UserControl_ExpressKey ck = new UserControl_ExpressKey();
            ck.UpdateKeyUI(KeyName, Make, time);
            WPanel_Key.Children.Add(ck);
            // Every added key is wired to the same forwarder, so listeners get one event for all
            // keys and tell them apart by name.
            ck.DelayTimeChangeEvent += K_DelayTimeChangeEvent;
        }

        private void K_DelayTimeChangeEvent(string KeyName, bool action, int delay_time)
        {
            KeyDelayTimeChangeEvent(KeyName,action,delay_time);
        }
        public delegate void KeyDelayTimeHandler(string KeyName, bool action, int delay_time);
        public event KeyDelayTimeHandler KeyDelayTimeChangeEvent;

        public void Enable_DelayTime(bool enable) 
        {
            if (enable)
            {
                // WPF carries a false IsHitTestVisible down to the keys inside the panel, so they
                // stop taking mouse input.
                WPanel_Key.IsHitTestVisible = true;
            }
            else 
            {
                WPanel_Key.IsHitTestVisible = false;
            }
        }

        public void RemoveALL() 
        {
            WPanel_Key.Children.RemoveRange(0, WPanel_Key.Children.Count);
        }

        private void rectangle_IsEnabledChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (userControl.IsEnabled)
            {
                R_Disable.Visibility = Visibility.Hidden;
            }
            else 
            {
                R_Disable.Visibility = Visibility.Visible;
            }
        }
    }
}
