/*
 * Runs a WPF page for power mode, fan control, device toggles, lock-key indicators, display
 * scaling and sleep or hibernate. Init, UpdateUI and OpenUIUpdate read settings from Global.RW_REG
 * and push them onto the controls. User clicks write some values back to Global.RW_REG and send
 * numbered messages through Global.garnelia_msg.SendToHKTray. While the page is open, a one-second
 * timer refreshes fan readings on every tick and battery state on every third tick. Sleep,
 * hibernate and the scaling change share one confirmation dialog, and Dialogbox_number tells the
 * shared OK handler which action to run.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using Microsoft.Win32;
using static CC.Page_OSD;

namespace CC
{
    /// <summary>
    /// Page_basic_setting.xaml 的互動邏輯
    /// </summary>
    public partial class Page_basic_setting : UserControl
    {
        #region import DLL
        /// <summary>
        /// The first argument picks hibernate (true) or sleep (false); UC_DialogBox_OKEvent calls
        /// this once the user confirms.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("Powrprof.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, ExactSpelling = true)]
        public static extern bool SetSuspendState(
        bool hiberate,
        bool forceCritical,
        bool disableWakeEvent);

        /// <summary>
        /// Init combines this with GetHibernateStatus to decide whether the hibernate button stays
        /// visible.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("powrprof.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, ExactSpelling = true)]
        public static extern Boolean IsPwrHibernateAllowed();

        [System.Runtime.InteropServices.DllImport("user32.dll")]
        private static extern void keybd_event(Byte bVk, Byte bScan, UInt32 dwFlags, UInt32 dwExtraInfo);

        /// <summary>
        /// UpdateKBLed reads the low bit of the result, which Win32 sets while the key's toggle is
        /// on.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        public static extern short GetKeyState(int keyCode);

        [System.Runtime.InteropServices.DllImport("brightness.dll")]
        public static extern int GetBrightness();

        /// <summary>
        /// Its only caller passes flag 4, right after SetLogPixels writes the new scaling value.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        public static extern int ExitWindowsEx(int operationFlag, int operationReason);

        [System.Runtime.InteropServices.DllImport("User32.dll")]
        private static extern bool SetCursorPos(int x, int y);
        #endregion

        #region EC value
        /// <summary>
        /// A single battery reader that UpdatePowerStatus refreshes in place on each call, instead
        /// of creating a new one each time.
        /// </summary>
        CC.other_Class.battery BAT_PowerStatus = new CC.other_Class.battery();
        /// <summary>
        /// UpdateKBLed reads these virtual-key codes; the lock-key click handlers pass the same
        /// values as literals.
        /// </summary>
        int VK_SCROLL = 0x91;//Scroll Lock
        int VK_NUMLOCK = 0x90; //Num Lock
        int VK_CAPITAL = 0x14; //Caps Lock
        #endregion
        #region Define timer
        /// <summary>
        /// Attached and started in Open_UI, stopped in Close_UI; each tick runs UpdateInfo.
        /// </summary>
        System.Windows.Threading.DispatcherTimer Battery_timer = new System.Windows.Threading.DispatcherTimer();
        /// <summary>
        /// Records which confirmation is showing (1 sleep, 2 hibernate, 3 display scaling) so the
        /// shared OK handler knows what to do.
        /// </summary>
        int Dialogbox_number;
        #endregion

        /// <summary>
        /// Cycles through 0, 1 and 2, so the battery is polled on one tick in three.
        /// </summary>
        int poll_cnt;

        /// <summary>
        /// Acts as a one-shot guard: LoadDefault stays true from a reset click until this timer's
        /// first tick, so extra reset clicks within about a second send nothing.
        /// </summary>
        System.Windows.Threading.DispatcherTimer LoadDefault_timer = new System.Windows.Threading.DispatcherTimer();
        bool LoadDefault;

        /// <summary>
        /// Flags for keybd_event: every synthetic lock-key press carries the extended flag, and the
        /// release also adds KEYUP.
        /// </summary>
        const uint KEYEVENTF_EXTENDEDKEY = 0x1;
        const uint KEYEVENTF_KEYUP = 0x2;

        public Page_basic_setting()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Returns true only when the ready drive whose root matches the system directory's first
        /// three characters (for example "C:\") is larger than 30 GiB. If no ready drive matches,
        /// sizeGB stays 0 and the result is false.
        /// </summary>
        public bool GetHibernateStatus()
        {
            string systemDrive = Environment.SystemDirectory.Substring(0, 3);
            double sizeGB = 0;
            foreach (System.IO.DriveInfo drive in System.IO.DriveInfo.GetDrives())
            {
                if (drive.IsReady && drive.Name == systemDrive)
                {
                    // Division happens in long arithmetic before the conversion to double, so it
                    // truncates to whole GiB: a 30.9 GiB drive gives 30, which is not above 30, so
                    // the method returns false.
                    sizeGB = drive.TotalSize / 1073741824L;
                }
            }
            if (sizeGB > 30)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Decides once which optional controls appear, subscribes to power and dialog events, and
        /// fills the fan offset choices. It then translates the labels and syncs every control
        /// through UpdateUI.
        /// </summary>
        public void Init()
        {
            if (Global.RW_REG.Get_LeftWinKey() == 0)
            {
                CB_Windows_DIS.IsChecked = false;
            }
            else
            {
                CB_Windows_DIS.IsChecked = true;
            }

            if (Global.RW_REG.WMI_6().Equals(2))
            {
                CB_Camera.Visibility = Visibility.Hidden;
            }
            else
            {
                CB_Camera.Visibility = Visibility.Visible;
            }

            if (!Global.RW_REG.Get_SupportDocking())
            {
                CB_Docking.Visibility = Visibility.Hidden;
            }
            else
            {
                // The docking box is set only when docking is supported, and it is checked only
                // for a status of exactly 1.
                CB_Docking.IsChecked = Global.RW_REG.Get_DockingStatus() == 1;
            }

            SystemEvents.PowerModeChanged += new PowerModeChangedEventHandler(powerModeChanged);
            UC_DialogBox.CancelEvent += new CC.UControl.UserControl_DialogBox.CancelHandler(UC_DialogBox_CancelEvent);
            UC_DialogBox.OKEvent += new CC.UControl.UserControl_DialogBox.OKHandler(UC_DialogBox_OKEvent);

            // The hibernate button is hidden if the OS refuses hibernation or if the system drive
            // is 30 GiB or smaller.
            if (!IsPwrHibernateAllowed() || !GetHibernateStatus())
            {
                btn_S4.Visibility = Visibility.Hidden;
            }

            if (Global.RW_REG.Get_DisableAirplane())
            {
                CB_airplane.Visibility = Visibility.Hidden;
            }

            // Builds 101 entries, 0 to 100, so a combo box index equals its offset value. The
            // slider maximum becomes Count - 1 = 100, so the slider value and the combo index can
            // be swapped freely.
            int maxOffset = 100;
            List<decimal> offsetList = new List<decimal>();
            for (int i = 0; i <= maxOffset; i++)
            {
                offsetList.Add(i);
            }
            slider_FAN_AutoOffset.Maximum = offsetList.Count - 1;
            T_FanAutoMin.Text = offsetList[0].ToString();
            T_FanAutoMax.Text = offsetList[offsetList.Count - 1].ToString();
            comboBox_FanAutoOffset.ItemsSource = offsetList;
            // The stored offset is used directly as an index, so it must be between 0 and 100 to
            // select an entry.
            comboBox_FanAutoOffset.SelectedIndex = Global.RW_REG.FanOffset();

            if (!Global.RW_REG.SupportFanLess)
            {
                RB_Fan_Silent.Visibility = Visibility.Hidden;
            }

            LoadMultiLang();
            UpdateUI();
        }

        private void LoadMultiLang()
        {
            CB_Camera.Content = Global.MultiLang.Translation("_Camera");
            CB_TP.Content = Global.MultiLang.Translation("_TouchPad");
            CB_Windows_DIS.Content = Global.MultiLang.Translation("_LeftWKey");
            CB_Docking.Content = Global.MultiLang.Translation("_Docking");
            TouchPadTalk.Text = Global.MultiLang.Translation("_TouchPadTalk");
            btn_S3.Content = Global.MultiLang.Translation("_Sleep");
            btn_S4.Content = Global.MultiLang.Translation("_Hibernate");
            RB_Fan_Auto.Content = Global.MultiLang.Translation("_AUTOMATIC");
            RB_Fan_Max.Content = Global.MultiLang.Translation("_MAXIMUM");
            RB_Fan_Silent.Content = Global.MultiLang.Translation("_Silent");
            T_Fan_Offset.Text = Global.MultiLang.Translation("_Offset");
            T_FAN_Speed.Text = Global.MultiLang.Translation("_FanSpeed");
            BTN_Reset_mode.Content = Global.MultiLang.Translation("_Default");
            RB_Entertainment.Content = Global.MultiLang.Translation("_Entertainment");
            RB_powerSaving.Content = Global.MultiLang.Translation("_PowerSaving");
            RB_Quite.Content = Global.MultiLang.Translation("_Quiet");
            RB_performance.Content = Global.MultiLang.Translation("_Performance");
        }

        /// <summary>
        /// Reloads the mode from Global.RW_REG and then picks the mode radio. When SupportNewMode
        /// is set, power-saving and reset are hidden and CurrentMode2 decides; otherwise
        /// CurrentMode does. Any unrecognised string selects Entertainment. It then refreshes
        /// device, fan, battery, key and brightness state.
        /// </summary>
        public void UpdateUI()
        {
            Global.RW_REG.LoadCurrentMode();
            if (Global.RW_REG.SupportNewMode)
            {
                RB_powerSaving.Visibility = Visibility.Hidden;
                BTN_Reset_mode.Visibility = Visibility.Hidden;
                if (Global.RW_REG.CurrentMode2 == "performance")
                {
                    RB_performance.IsChecked = true;
                }
                else if (Global.RW_REG.CurrentMode2 == "quiet")
                {
                    RB_Quite.IsChecked = true;
                }
                else
                {
                    RB_Entertainment.IsChecked = true;
                }
            }
            else if (Global.RW_REG.CurrentMode == "performance")
            {
                RB_performance.IsChecked = true;
            }
            else if (Global.RW_REG.CurrentMode == "pwrsaving")
            {
                RB_powerSaving.IsChecked = true;
            }
            else if (Global.RW_REG.CurrentMode == "quiet")
            {
                RB_Quite.IsChecked = true;
            }
            else
            {
                RB_Entertainment.IsChecked = true;
            }

            if (Global.RW_REG.CCD == 0)
            {
                CB_Camera.IsChecked = false;
            }
            else
            {
                CB_Camera.IsChecked = true;
            }

            if (Global.RW_REG.TouchPad == 0)
            {
                UIUpdateTPStatus(false);
            }
            else
            {
                UIUpdateTPStatus(true);
            }

            // The fan group is synced only when Support_Page_SystemMonitor returns 0 and hidden
            // when it returns 1; any other value leaves it untouched. FanMode 1 means maximum, 3
            // means silent, and anything else means automatic, with its offset restored.
            if (Global.RW_REG.Support_Page_SystemMonitor() == 0)
            {
                if (Global.RW_REG.FanMode() == 1)
                {
                    RB_Fan_Max.IsChecked = true;
                }
                else if (Global.RW_REG.FanMode() == 3)
                {
                    RB_Fan_Silent.IsChecked = true;
                }
                else
                {
                    RB_Fan_Auto.IsChecked = true;
                    // This raises ValueChanged, but the value now equals FanOffset(), so that
                    // handler sends no message back.
                    slider_FAN_AutoOffset.Value = Global.RW_REG.FanOffset();
                }
            }
            else if (Global.RW_REG.Support_Page_SystemMonitor() == 1)
            {
                grid_fan.Visibility = Visibility.Hidden;
            }

            UpdatePowerStatus();
            UpdateKBLed();
            UpdateBrightness();
            UpdateUI_CPUFan();
        }

        /// <summary>
        /// Reloads the mode and updates only the radio that CurrentMode2 selects; any value other
        /// than performance or quiet falls to Entertainment.
        /// </summary>
        public void UpdateUI_ModeV2()
        {
            Global.RW_REG.LoadCurrentMode();
            if (Global.RW_REG.CurrentMode2 == "performance")
            {
                RB_performance.IsChecked = true;
                return;
            }
            if (Global.RW_REG.CurrentMode2 == "quiet")
            {
                RB_Quite.IsChecked = true;
                return;
            }
            RB_Entertainment.IsChecked = true;
        }

        /// <summary>
        /// A zero reading stays 0 and skips the division. Otherwise, for example, a raw 1000 gives
        /// 60 / 0.05565… = 1078.125, doubled to 2156.25, and rounded to 2156.
        /// </summary>
        private void UpdateUI_CPUFan()
        {
            double rpm = Global.RW_REG.CPUFan_rpm();
            if (rpm != 0)
            {
                rpm = 60 / (5.565217391304348e-05 * rpm);
                rpm *= 2;
                rpm = Math.Round(rpm, 0);
            }
            TB_Fan_RPM.Text = rpm.ToString();

            // Scales a 0–255 duty to a percentage: 128 gives 50.196, which rounds to 50, and 255
            // gives 100.
            int dutyPercent = (int)Math.Round(Global.RW_REG.CPUFan_duty() / 255d * 100d, 0);
            T_Fan_Percent1.Text = dutyPercent.ToString();
        }

        /// <summary>
        /// Mirrors UpdateUI, with two differences. It does not call LoadCurrentMode, so it shows
        /// mode values already held in Global.RW_REG. It also applies the OEM flag that disables
        /// the fan offset controls.
        /// </summary>
        public void OpenUIUpdate()
        {
            if (Global.RW_REG.SupportNewMode)
            {
                if (Global.RW_REG.CurrentMode2 == "performance")
                {
                    RB_performance.IsChecked = true;
                }
                else if (Global.RW_REG.CurrentMode2 == "quiet")
                {
                    RB_Quite.IsChecked = true;
                }
                else
                {
                    RB_Entertainment.IsChecked = true;
                }
            }
            else if (Global.RW_REG.CurrentMode == "performance")
            {
                RB_performance.IsChecked = true;
            }
            else if (Global.RW_REG.CurrentMode == "pwrsaving")
            {
                RB_powerSaving.IsChecked = true;
            }
            else if (Global.RW_REG.CurrentMode == "quiet")
            {
                RB_Quite.IsChecked = true;
            }
            else
            {
                RB_Entertainment.IsChecked = true;
            }

            if (Global.RW_REG.CCD == 0)
            {
                CB_Camera.IsChecked = false;
            }
            else
            {
                CB_Camera.IsChecked = true;
            }

            if (Global.RW_REG.TouchPad == 0)
            {
                UIUpdateTPStatus(false);
            }
            else
            {
                UIUpdateTPStatus(true);
            }

            if (Global.RW_REG.Support_Page_SystemMonitor() == 0)
            {
                if (Global.RW_REG.FanMode() == 1)
                {
                    RB_Fan_Max.IsChecked = true;
                }
                else if (Global.RW_REG.FanMode() == 3)
                {
                    RB_Fan_Silent.IsChecked = true;
                }
                else
                {
                    RB_Fan_Auto.IsChecked = true;
                    slider_FAN_AutoOffset.Value = Global.RW_REG.FanOffset();
                }

                if (Global.RW_ini.Read_OEM("ControlCenter", "SupportFanSpeedOffset") == "0")
                {
                    // Opacity 0 plus disabled hides the offset grid and blocks input while keeping
                    // its layout space. Changing Visibility would not last, because the fan
                    // radios' Checked handlers set Visibility themselves.
                    grid_Fan_Ratio.Opacity = 0;
                    grid_Fan_Ratio.IsEnabled = false;
                }
            }
            else if (Global.RW_REG.Support_Page_SystemMonitor() == 1)
            {
                grid_fan.Visibility = Visibility.Hidden;
            }

            UpdatePowerStatus();
            UpdateKBLed();
            UpdateBrightness();
            UpdateUI_CPUFan();
        }

        /// <summary>
        /// Tells the tray the tab opened, shows the page, syncs it, and starts the one-second
        /// refresh. The reset guard timer gets its Tick handler only here, so LoadDefault can only
        /// clear after Open_UI has run.
        /// </summary>
        public void Open_UI()
        {
            Global.garnelia_msg.SendToHKTray(HotKeys.OpenSystemMonitorTab);
            main.Visibility = Visibility.Visible;
            OpenUIUpdate();

            Battery_timer.Interval = TimeSpan.FromSeconds(1);
            Battery_timer.Tick += new EventHandler(UpdateInfo);
            Battery_timer.Start();

            LoadDefault_timer.Interval = TimeSpan.FromSeconds(1);
            LoadDefault_timer.Tick += new EventHandler(DelayLoadDefault);

            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        public void Close_UI()
        {
            Global.garnelia_msg.SendToHKTray(HotKeys.CloseSystemMonitorTab);
            Battery_timer.Stop();
            // Removing an equal delegate detaches the one Open_UI added, so the next Open_UI
            // leaves a single UpdateInfo subscription.
            Battery_timer.Tick -= new EventHandler(UpdateInfo);
            main.Visibility = Visibility.Hidden;
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Each mode radio stores its mode string and sends message 263 with a byte: 1 quiet, 2
        /// power saving, 3 performance, 4 entertainment; the reset button sends 5.
        /// </summary>
        private void RB_Quite_Click(object sender, RoutedEventArgs e)
        {
            Global.RW_REG.CurrentMode = "quiet";
            Global.garnelia_msg.SendToHKTray(263, (byte)1);
        }

        private void RB_powerSaving_Click(object sender, RoutedEventArgs e)
        {
            Global.RW_REG.CurrentMode = "pwrsaving";
            Global.garnelia_msg.SendToHKTray(263, (byte)2);
            grid_device.InvalidateVisual();
            grid_led.InvalidateVisual();
        }

        private void RB_Entertainment_Click(object sender, RoutedEventArgs e)
        {
            Global.RW_REG.CurrentMode = "entertainment";
            Global.garnelia_msg.SendToHKTray(263, (byte)4);
        }

        private void RB_performance_Click(object sender, RoutedEventArgs e)
        {
            Global.RW_REG.CurrentMode = "performance";
            Global.garnelia_msg.SendToHKTray(263, (byte)3);
        }

        /// <summary>
        /// Ignores clicks while the guard is set; DelayLoadDefault clears it on the next tick of
        /// LoadDefault_timer.
        /// </summary>
        private void BTN_Reset_mode_Click(object sender, RoutedEventArgs e)
        {
            if (LoadDefault)
            {
                return;
            }
            Global.garnelia_msg.SendToHKTray(263, (byte)5);
            LoadDefault = true;
            LoadDefault_timer.Start();
        }

        /// <summary>
        /// Mirrors the checkbox into CCD and sends message 257 with 1 for checked or 0 for
        /// unchecked.
        /// </summary>
        private void CB_Camera_Click(object sender, RoutedEventArgs e)
        {
            if (CB_Camera.IsChecked == true)
            {
                Global.garnelia_msg.SendToHKTray(257, (byte)1);
                Global.RW_REG.CCD = 1;
                return;
            }
            Global.garnelia_msg.SendToHKTray(257, (byte)0);
            Global.RW_REG.CCD = 0;
        }

        /// <summary>
        /// Besides storing TouchPad and sending 258, it shows the TouchPadTalk hint only while the
        /// touch pad is off, as UIUpdateTPStatus does.
        /// </summary>
        private void CB_TP_Click(object sender, RoutedEventArgs e)
        {
            if (CB_TP.IsChecked == true)
            {
                Global.garnelia_msg.SendToHKTray(258, (byte)1);
                TouchPadTalk.Visibility = Visibility.Hidden;
                Global.RW_REG.TouchPad = 1;
                return;
            }
            Global.garnelia_msg.SendToHKTray(258, (byte)0);
            TouchPadTalk.Visibility = Visibility.Visible;
            Global.RW_REG.TouchPad = 0;
        }

        /// <summary>
        /// Only sends message 262; the checkbox's shown state comes from Get_LeftWinKey in Init.
        /// </summary>
        private void CB_Windows_DIS_Click(object sender, RoutedEventArgs e)
        {
            if (CB_Windows_DIS.IsChecked == true)
            {
                Global.garnelia_msg.SendToHKTray(262, (byte)1);
                return;
            }
            Global.garnelia_msg.SendToHKTray(262, (byte)0);
        }

        public void UIUpdateTPStatus(bool IsChecked)
        {
            if (IsChecked)
            {
                CB_TP.IsChecked = true;
                TouchPadTalk.Visibility = Visibility.Hidden;
                return;
            }
            CB_TP.IsChecked = false;
            TouchPadTalk.Visibility = Visibility.Visible;
        }

        /// <summary>
        /// Only StatusChange triggers a refresh. SystemEvents can raise this off the UI thread, so
        /// the refresh is queued on the page's dispatcher.
        /// </summary>
        private void powerModeChanged(object sender, PowerModeChangedEventArgs e)
        {
            if (e.Mode == PowerModes.StatusChange)
            {
                this.Dispatcher.BeginInvoke(new Action(() =>
                {
                    UpdatePowerStatus();
                }));
            }
        }

        /// <summary>
        /// Traced: with poll_cnt 0 the battery and fan both refresh; with 1 and 2 only the fan
        /// refreshes; then the counter wraps to 0.
        /// </summary>
        private void UpdateInfo(object sender, EventArgs e)
        {
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                if (poll_cnt % 3 == 0)
                {
                    UpdatePowerStatus();
                }
                UpdateUI_CPUFan();
                poll_cnt = (poll_cnt + 1) % 3;
            }));
        }

        private void DelayLoadDefault(object sender, EventArgs e)
        {
            LoadDefault_timer.Stop();
            LoadDefault = false;
        }

        private void UpdatePowerStatus()
        {
            BAT_PowerStatus.UpdatePowerInfo();
            float batteryPercent = BAT_PowerStatus.BatteryLifePercent;
            // Readings above 100 are shown as 100.
            if (batteryPercent > 100)
            {
                batteryPercent = 100;
            }
            T_BatteryValue.Text = batteryPercent.ToString();

            BitmapImage powerImage = new BitmapImage();
            powerImage.BeginInit();
            // Only Online shows the AC icon; every other line status shows the DC icon.
            if (BAT_PowerStatus.PowerLineStatus == CC.other_Class.PowerLineStatus.Online)
            {
                powerImage.UriSource = new Uri("Image/Page_BasicSetting/ic_power_status_ac.png", UriKind.Relative);
            }
            else
            {
                powerImage.UriSource = new Uri("Image/Page_BasicSetting/ic_power_status_dc.png", UriKind.Relative);
            }
            powerImage.EndInit();
            image_power.Source = powerImage;
        }

        private void UpdateBrightness()
        {
            CC.SystemMonitor.Brightness brightness = new CC.SystemMonitor.Brightness();
            UC_brightness.set_value_UI(brightness.Read_Brightness());
        }

        private void btn_lcd_off_Click(object sender, RoutedEventArgs e)
        {
            Global.garnelia_msg.SendToHKTray(260, (byte)0);
        }

        /// <summary>
        /// Shows the confirmation and records which action the OK handler must run; the hibernate
        /// button below works the same way.
        /// </summary>
        private void btn_S3_Click(object sender, RoutedEventArgs e)
        {
            UC_DialogBox.Show(0, 3);
            Dialogbox_number = 1;
        }

        private void btn_S4_Click(object sender, RoutedEventArgs e)
        {
            UC_DialogBox.Show(0, 4);
            Dialogbox_number = 2;
        }

        /// <summary>
        /// A press followed by a release flips Caps Lock. The checkbox is re-read from the real key
        /// state by UpdateKBLed, not from this click.
        /// </summary>
        private void CB_caps_lock_Click(object sender, RoutedEventArgs e)
        {
            keybd_event(0x14, 0x45, KEYEVENTF_EXTENDEDKEY | 0, 0);
            keybd_event(0x14, 0x45, KEYEVENTF_EXTENDEDKEY | KEYEVENTF_KEYUP, 0);
        }

        private void CB_num_lock_Click(object sender, RoutedEventArgs e)
        {
            keybd_event(0x90, 0x45, KEYEVENTF_EXTENDEDKEY | 0, 0);
            keybd_event(0x90, 0x45, KEYEVENTF_EXTENDEDKEY | KEYEVENTF_KEYUP, 0);
        }

        private void CB_scroll_lock_Click(object sender, RoutedEventArgs e)
        {
            keybd_event(0x91, 0x45, KEYEVENTF_EXTENDEDKEY | 0, 0);
            keybd_event(0x91, 0x45, KEYEVENTF_EXTENDEDKEY | KEYEVENTF_KEYUP, 0);
        }

        private void CB_airplane_Click(object sender, RoutedEventArgs e)
        {
            if (CB_airplane.IsChecked == true)
            {
                Global.garnelia_msg.SendToHKTray(264, (byte)1);
                return;
            }
            Global.garnelia_msg.SendToHKTray(264, (byte)0);
        }

        public void UpdateKBLed()
        {
            CB_scroll_lock.IsChecked = Convert.ToBoolean(GetKeyState(VK_SCROLL) & 1);
            CB_num_lock.IsChecked = Convert.ToBoolean(GetKeyState(VK_NUMLOCK) & 1);
            CB_caps_lock.IsChecked = Convert.ToBoolean(GetKeyState(VK_CAPITAL) & 1);

            if (Global.RW_REG.AirplaneMode == 1)
            {
                CB_airplane.IsChecked = true;
                return;
            }
            CB_airplane.IsChecked = false;
        }

        /// <summary>
        /// Dispatches on Dialogbox_number: 1 sleeps and 2 hibernates, both with forceCritical set.
        /// 3 writes LogPixels and then calls ExitWindowsEx with flag 4, which Win32 defines as a
        /// forced log-off. Any other value does nothing.
        /// </summary>
        private void UC_DialogBox_OKEvent()
        {
            if (Dialogbox_number == 1)
            {
                SetSuspendState(false, true, false);
                return;
            }
            if (Dialogbox_number == 2)
            {
                SetSuspendState(true, true, false);
                return;
            }
            if (Dialogbox_number == 3)
            {
                SetLogPixels();
                ExitWindowsEx(4, 0);
            }
        }

        /// <summary>
        /// Clears all three scaling checkboxes whichever dialog was cancelled, then hides the
        /// dialog.
        /// </summary>
        private void UC_DialogBox_CancelEvent()
        {
            Cancel_DPI();
            UC_DialogBox.Visibility = Visibility.Hidden;
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Records the scaling dialog before showing it, so OK routes to SetLogPixels.
        /// </summary>
        private void CB_DPI_100_Click(object sender, RoutedEventArgs e)
        {
            Dialogbox_number = 3;
            UC_DialogBox.Show(1, 5);
        }

        private void Cancel_DPI()
        {
            CB_DPI_100.IsChecked = false;
            CB_DPI_125.IsChecked = false;
            CB_DPI_150.IsChecked = false;
        }

        /// <summary>
        /// The first checked box wins, in the order 100, 125, 150, and none checked means 100.
        /// LogPixels = percent × 96 / 100, so 100 gives 96, 125 gives 120 and 150 gives 144. The
        /// value is stored as a DWORD under HKCU Control Panel\Desktop.
        /// </summary>
        private void SetLogPixels()
        {
            int scalePercent = 100;
            if (CB_DPI_100.IsChecked == true)
            {
                scalePercent = 100;
            }
            else if (CB_DPI_125.IsChecked == true)
            {
                scalePercent = 125;
            }
            else if (CB_DPI_150.IsChecked == true)
            {
                scalePercent = 150;
            }
            int logPixels = scalePercent * 96 / 100;
            Registry.CurrentUser.CreateSubKey("Control Panel\\Desktop").SetValue("LogPixels", logPixels, RegistryValueKind.DWord);
        }

        /// <summary>
        /// The offset grid is visible only while Automatic is checked; the Maximum and Silent
        /// Checked handlers hide it.
        /// </summary>
        private void RB_Fan_Auto_Checked(object sender, RoutedEventArgs e)
        {
            grid_Fan_Ratio.Visibility = Visibility.Visible;
        }

        /// <summary>
        /// Sends mode byte 0, or 2 when FanOCMode is non-zero, together with the current offset; an
        /// offset of 0–100 always fits in a byte.
        /// </summary>
        private void RB_Fan_Auto_Click(object sender, RoutedEventArgs e)
        {
            if (RB_Fan_Auto.IsChecked == true)
            {
                if (Global.RW_REG.FanOCMode == 0)
                {
                    Global.garnelia_msg.SendToHKTray(HotKeys.Setting_FanCurveAve_value, (byte)0, (byte)slider_FAN_AutoOffset.Value);
                    return;
                }
                Global.garnelia_msg.SendToHKTray(HotKeys.Setting_FanCurveAve_value, (byte)2, (byte)slider_FAN_AutoOffset.Value);
            }
        }

        private void RB_Fan_Max_Checked(object sender, RoutedEventArgs e)
        {
            grid_Fan_Ratio.Visibility = Visibility.Hidden;
        }

        private void RB_Fan_Max_Click(object sender, RoutedEventArgs e)
        {
            if (RB_Fan_Max.IsChecked == true)
            {
                // Maximum sends mode byte 1 with no offset, matching the FanMode value 1 that
                // UpdateUI reads.
                Global.garnelia_msg.SendToHKTray(HotKeys.Setting_FanCurveAve_value, (byte)1);
            }
        }

        /// <summary>
        /// Keeps the combo box in step, and sends nothing when the value already equals the stored
        /// offset, so restores from UpdateUI do not echo back to the tray.
        /// </summary>
        private void slider_FAN_AutoOffset_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            comboBox_FanAutoOffset.SelectedIndex = (int)slider_FAN_AutoOffset.Value;
            if (Global.RW_REG.FanOffset() == (int)slider_FAN_AutoOffset.Value)
            {
                return;
            }
            Global.garnelia_msg.SendToHKTray(HotKeys.Setting_FanCurveAve_value, (byte)(Global.RW_REG.FanOCMode == 0 ? 0 : 2), (byte)slider_FAN_AutoOffset.Value);
        }

        /// <summary>
        /// Writes the index back to the slider. Assigning a value a control already holds raises no
        /// further change event, which ends the slider–combo round trip.
        /// </summary>
        private void comboBox_FanAutoOffset_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            slider_FAN_AutoOffset.Value = comboBox_FanAutoOffset.SelectedIndex;
        }

        private void RB_Fan_Silent_Checked(object sender, RoutedEventArgs e)
        {
            grid_Fan_Ratio.Visibility = Visibility.Hidden;
        }

        private void RB_Fan_Silent_Click(object sender, RoutedEventArgs e)
        {
            if (RB_Fan_Silent.IsChecked == true)
            {
                // Silent sends mode byte 3 with no offset, matching the FanMode value 3 that
                // UpdateUI reads.
                Global.garnelia_msg.SendToHKTray(HotKeys.Setting_FanCurveAve_value, (byte)3);
            }
        }
    }
}
