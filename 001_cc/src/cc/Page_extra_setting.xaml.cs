/*
 * Code-behind for a settings page that shows and changes several extra options: a custom skin
 * color, a GPU mode switch, headphone effect modes, an ESS readout, and a phone-link feature that
 * runs through an external helper process. Init must run first. It hides the sections that the
 * Global.support_bit flags rule out, loads the current values from Global.RW_REG, attaches the
 * dialog and timer handlers, and then loads translated labels. Open_UI and Close_UI show or hide
 * the page, send message codes to the tray through Global.garnelia_msg, and start or stop the ESS
 * polling. Most changes are written back through Global.RW_REG or sent as tray messages rather
 * than applied here.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Diagnostics;
using System.Windows.Input;
using System.Runtime.InteropServices;

using System.Threading;
using System.Net;
using System.Net.Sockets;

namespace CC
{
    public partial class Page_extra_setting : UserControl
    {
        /// <summary>
        /// DispatcherTimer ticks on the UI thread, so GetESSTick can write T_ESS_vaule directly. It
        /// only gets a tick handler when ESS is supported, and it runs only between Open_UI and
        /// Close_UI.
        /// </summary>
        private System.Windows.Threading.DispatcherTimer PollingTimer = new System.Windows.Threading.DispatcherTimer();
        /// <summary>
        /// Stays true until Init has loaded the slider from the registry, so that first assignment
        /// does not open the restart dialog in SL_GPUSwitch_ValueChanged.
        /// </summary>
        private bool _init = true;

        /// <summary>
        /// Native entry point imported from hp.dll, taking and returning a 32-bit integer.
        /// </summary>
        [DllImport("hp.dll", EntryPoint = "Set_effect")]
        public static extern Int32 Set_effect(Int32 effect);

        /// <summary>
        /// Default English texts, replaced by the translated strings at the end of LoadMultiLang.
        /// </summary>
        private string Lang_Connected = "Connected";
        private string Lang_Disconnected = "Disconnected";
        public Page_extra_setting()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Attaches event handlers and a timer tick, so it is meant to run once, before Open_UI.
        /// </summary>
        public void Init()
        {
            // The name box shows Environment.UserDomainName, not a value read from Global.RW_REG.
            string _value = Environment.UserDomainName;
            T_NB_name.Text = _value;

            if (!Global.support_bit.Switch_MSHybrid_DGPU)
            {
                grid_switch.Visibility = Visibility.Hidden;
            }
            else
            {
                // Both the slider and the radio buttons reflect the stored mode: 0 checks MSHybrid
                // and any other value checks Discrete. _init is still true here, so the slider
                // change shows no dialog.
                SL_GPUSwitch.Value = Global.RW_REG.Get_GPUSwitchStatus();
                if (SL_GPUSwitch.Value == 0)
                    RBTN_GPUSwitch_MSHybrid.IsChecked = true;
                else
                    RBTN_GPUSwitch_Discrete.IsChecked = true;

                // The dialog handlers are only wired when the GPU switch section is shown, since
                // only that section opens the dialog.
                UC_DialogBox.CancelEvent += UC_DialogBox_CancelEvent;
                UC_DialogBox.OKEvent += UC_DialogBox_OKEvent;
            }

            // hp
            if (!Global.support_bit._3DHP)
            {
                // Removing the panel, rather than hiding it, lets the remaining items in
                // SP_Hpadphone close the gap.
                SP_Hpadphone.Children.Remove(SP_HP);
            }
            else
            {
                Update_HP_Status(Global.RW_REG.HeadPhone);
            }

            // ESS
            if (!Global.support_bit.ESS)
            {
                SP_Hpadphone.Children.Remove(SP_ESS);
            }

            // The whole headphone section is hidden only when both the 3DHP and ESS features are
            // absent.
            if(!Global.support_bit._3DHP && !Global.support_bit.ESS)
            {
                grid_Headphone.Visibility = Visibility.Hidden;
            }

            // A return of 0 hides the phone-link grid and 1 shows it; any other value leaves the
            // visibility from the XAML. Open_UI may hide it again later based on OC_GPU.
            if (Global.RW_REG.Support_Page_SystemMonitor() == 0)
            {
                grid_FA.Visibility = Visibility.Hidden;
            }
            else if (Global.RW_REG.Support_Page_SystemMonitor() == 1)
            {
                grid_FA.Visibility = Visibility.Visible;
            }

            // The one-second interval is set even without ESS, but then no tick handler is
            // attached and Open_UI never starts the timer.
            PollingTimer.Interval = TimeSpan.FromMilliseconds(1000);
            if (Global.support_bit.ESS)
                PollingTimer.Tick += new EventHandler(GetESSTick);

            // Cleared before LoadMultiLang, so from here on any slider change opens the
            // confirmation dialog.
            _init = false;
            LoadMultiLang();
        }

        private void LoadMultiLang()
        {
            T_SkinColor.Text = Global.MultiLang.Translation("_ChangeSkinColor");

            T_HPI.Text = Global.MultiLang.Translation("_HeadphoneImpedance");

            T_HP.Text = Global.MultiLang.Translation("_Headphone");
            CB_HP_music.Content = Global.MultiLang.Translation("_MUSIC");
            CB_HP_game.Content = Global.MultiLang.Translation("_GAME");
            CB_HP_theater.Content = Global.MultiLang.Translation("_THEATER");
            CB_HP_direct.Content = Global.MultiLang.Translation("_DIRECT");

            // GPU Switch
            t_GPUSwitch.Text = Global.MultiLang.Translation("_GPU Switch");
            RBTN_GPUSwitch_MSHybrid.Content = Global.MultiLang.Translation("_MSHybrid");
            RBTN_GPUSwitch_Discrete.Content = Global.MultiLang.Translation("_Discrete");

            T_IPAddress.Text = Global.MultiLang.Translation("_IPAddress");
            tb_port_txt.Text = Global.MultiLang.Translation("_Port");
            RB_FA_ON.Content = Global.MultiLang.Translation("_ON");
            RB_FA_OFF.Content = Global.MultiLang.Translation("_OFF");

            BTN_QRCode.Content = Global.MultiLang.Translation("_QRCode");

            // Kept in fields rather than written to a control, unlike the other translated
            // strings.
            Lang_Disconnected = Global.MultiLang.Translation("_Disconnected");
            Lang_Connected = Global.MultiLang.Translation("_Connected");
        }
        /// <summary>
        /// Shows the page, tells the tray it opened, refreshes the phone-link section and starts
        /// ESS polling.
        /// </summary>
        public void Open_UI()
        {
            main.Visibility = Visibility.Visible;
            // The message code is written as a sum; Close_UI sends the next code up, 260 + 29.
            Global.garnelia_msg.SendToHKTray(259 + 29);

            // Without OC_GPU the phone-link grid is hidden on every open, whatever Init decided.
            if (!Global.support_bit.OC_GPU)
            {
                grid_FA.Visibility = Visibility.Hidden;
            }
            else
            {
                // Update_FA_IP sets the phone icon opacity from the client name, but the line
                // after it overrides that. Status 2 shows the icon at full opacity; statuses 1 and
                // 3 dim it to 0.2. Any other status checks OFF and dims the icon.
                if (Global.RW_REG.FlexiAccessStatus == 1)
                {
                    Update_FA_IP();
                    RB_FA_ON.IsChecked = true;
                    Image_Page_ExtraSetting_ic_phone_png.Opacity = 0.2;
                }
                else if (Global.RW_REG.FlexiAccessStatus == 2)
                {
                    Update_FA_IP();
                    RB_FA_ON.IsChecked = true;
                    Image_Page_ExtraSetting_ic_phone_png.Opacity = 1;
                }
                else if (Global.RW_REG.FlexiAccessStatus == 3)
                {
                    Update_FA_IP();
                    RB_FA_ON.IsChecked = true;
                    Image_Page_ExtraSetting_ic_phone_png.Opacity = 0.2;
                }
                else
                {
                    RB_FA_OFF.IsChecked = true;
                    Image_Page_ExtraSetting_ic_phone_png.Opacity = 0.2;
                }
            }

            if (Global.support_bit.ESS)
            {
                // The IsEnabled check keeps repeated opens from restarting the timer.
                if (!PollingTimer.IsEnabled)
                    PollingTimer.Start();
            }
        }

        /// <summary>
        /// Mirrors Open_UI: it hides the page, stops ESS polling and sends the closing message
        /// code.
        /// </summary>
        public void Close_UI()
        {
            main.Visibility = Visibility.Hidden;
            if (PollingTimer.IsEnabled)
                PollingTimer.Stop();
            Global.garnelia_msg.SendToHKTray(260 + 29);

            // Forces a full garbage collection and then blocks until pending finalizers have
            // finished.
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Reads ten RGB triplets from the OEM ini section CustomSkinColor, for keys
        /// MainSkinColorCustomR1 through MainSkinColorCustomB10, and paints RB_Skin_1 to RB_Skin_10
        /// with them.
        /// </summary>
        private void Load_custom_skin_color()
        {

            try
            {
                for (int i = 1; i <= 10; i++)
                {
                    // Convert.ToByte throws on text that is not a number or lies outside 0 to 255.
                    // The empty catch then ends the whole loop, so that button and all later ones
                    // keep their previous background.
                    byte MainSkincol_R = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "MainSkinColorCustomR" + i));
                    byte MainSkincol_G = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "MainSkinColorCustomG" + i));
                    byte MainSkincol_B = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "MainSkinColorCustomB" + i));

                    // match general color
                    Color _color = Color.FromArgb(255, MainSkincol_R, MainSkincol_G, MainSkincol_B);
                    Brush _new_color = new SolidColorBrush(_color);

                    if (i == 1) RB_Skin_1.Background = _new_color;
                    else if (i == 2) RB_Skin_2.Background = _new_color;
                    else if (i == 3) RB_Skin_3.Background = _new_color;
                    else if (i == 4) RB_Skin_4.Background = _new_color;
                    else if (i == 5) RB_Skin_5.Background = _new_color;
                    else if (i == 6) RB_Skin_6.Background = _new_color;
                    else if (i == 7) RB_Skin_7.Background = _new_color;
                    else if (i == 8) RB_Skin_8.Background = _new_color;
                    else if (i == 9) RB_Skin_9.Background = _new_color;
                    else if (i == 10) RB_Skin_10.Background = _new_color;
                }
            }
            catch { }
        }
        /// <summary>
        /// Repaints the ten swatches, then checks the one matching the stored window_Color. A
        /// stored value outside 1 to 10 checks nothing.
        /// </summary>
        public void Update_Skin_color()
        {
            Load_custom_skin_color();

            switch (Global.RW_REG.window_Color)
            {
                case 1:
                    RB_Skin_1.IsChecked = true;
                    break;
                case 2:
                    RB_Skin_2.IsChecked = true;
                    break;
                case 3:
                    RB_Skin_3.IsChecked = true;
                    break;
                case 4:
                    RB_Skin_4.IsChecked = true;
                    break;
                case 5:
                    RB_Skin_5.IsChecked = true;
                    break;
                case 6:
                    RB_Skin_6.IsChecked = true;
                    break;
                case 7:
                    RB_Skin_7.IsChecked = true;
                    break;
                case 8:
                    RB_Skin_8.IsChecked = true;
                    break;
                case 9:
                    RB_Skin_9.IsChecked = true;
                    break;
                case 10:
                    RB_Skin_10.IsChecked = true;
                    break;
            }
        }

        /* Skin Color interactive function */
        private void RB_Skin_Color_Checked(object sender, RoutedEventArgs e)
        {
            int window_color_value = 2;

            if (RB_Skin_1.IsChecked == true)
            {
                window_color_value = 1;
                userControl_Extra.BorderBrush = RB_Skin_1.Background;
            }
            else if (RB_Skin_2.IsChecked == true)
            {
                window_color_value = 2;
                userControl_Extra.BorderBrush = RB_Skin_2.Background;
            }
            else if (RB_Skin_3.IsChecked == true)
            {
                window_color_value = 3;
                userControl_Extra.BorderBrush = RB_Skin_3.Background;
            }
            else if (RB_Skin_4.IsChecked == true)
            {
                window_color_value = 4;
                userControl_Extra.BorderBrush = RB_Skin_4.Background;
            }
            else if (RB_Skin_5.IsChecked == true)
            {
                window_color_value = 5;
                userControl_Extra.BorderBrush = RB_Skin_5.Background;
            }
            else if (RB_Skin_6.IsChecked == true)
            {
                window_color_value = 6;
                userControl_Extra.BorderBrush = RB_Skin_6.Background;
            }
            else if (RB_Skin_7.IsChecked == true)
            {
                window_color_value = 7;
                userControl_Extra.BorderBrush = RB_Skin_7.Background;
            }
            else if (RB_Skin_8.IsChecked == true)
            {
                window_color_value = 8;
                userControl_Extra.BorderBrush = RB_Skin_8.Background;
            }
            else if (RB_Skin_9.IsChecked == true)
            {
                window_color_value = 9;
                userControl_Extra.BorderBrush = RB_Skin_9.Background;
            }
            else if (RB_Skin_10.IsChecked == true)
            {
                window_color_value = 10;
                userControl_Extra.BorderBrush = RB_Skin_10.Background;
            }
            // Saves the choice, so Update_Skin_color can restore it next time.
            Global.RW_REG.window_Color = window_color_value;
        }





        /* Flexi-Access function */
        private void BTN_FA_QR_close_Click(object sender, RoutedEventArgs e)
        {
            // Hiding the QR panel re-enables the button that opened it, which BTN_QRCode_Click had
            // disabled.
            grid_FA_QR.Visibility = Visibility.Hidden;
            BTN_QRCode.IsEnabled = true;
        }

        private void QR_I_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Process.Start with a link opens it in the default handler. Any failure, such as no
            // handler, is ignored.
            try
            {
                Process.Start("https://itunes.apple.com/app/flexiaccess/id1170989382?mt=8");
            }
            catch { }
        }

        private void QR_A_MouseDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                Process.Start("https://play.google.com/store/apps/details?id=com.fa.flexiaccess");
            }
            catch { }
        }

        private void BTN_QRCode_Click(object sender, RoutedEventArgs e)
        {
            // The button is disabled while the QR panel is open, so it cannot be opened twice.
            BTN_QRCode.IsEnabled = false;
            grid_FA_QR.Visibility = Visibility.Visible;
        }

        /// <summary>
        /// Refreshes the connection status, port and local IPv4 address for the phone link. If the
        /// local address no longer matches the stored FA_IP, it restarts the helper process.
        /// </summary>
        public void Update_FA_IP()
        {
            string PhoneName = "";

            PhoneName = Global.RW_REG.FA_ClientName;
            // An empty FA_ClientName means no phone is connected: the status reads Disconnected,
            // the name is cleared and the icon is dimmed.
            if (PhoneName.Length ==0)
            {
                T_connect_staus.Text = "Disconnected";
                T_phome_name.Text = "";
                Image_Page_ExtraSetting_ic_phone_png.Opacity = 0.2;
            }
            else
            {
                T_connect_staus.Text = "Connected";
                T_phome_name.Text = PhoneName;
                Image_Page_ExtraSetting_ic_phone_png.Opacity = 1f;
            }

            try
            {
                string Port = Global.RW_REG.FA_Port;
                tb_port_value.Text = Port;
                // An empty port clears the IP field and skips the address lookup, so the helper is
                // not restarted.
                if (Port.Equals(string.Empty))
                {
                    T_IP_value.Text = string.Empty;
                }
                else
                {
                    string hostName = Dns.GetHostName();
                    IPHostEntry ipEntry = Dns.GetHostEntry(hostName);
                    string myIP = "";

                    // Each IPv4 address overwrites myIP, so the last one wins. For example, with
                    // an IPv6 address followed by two IPv4 addresses, the second IPv4 address is
                    // shown.
                    foreach (IPAddress ip in ipEntry.AddressList)
                    {
                        if (ip.AddressFamily == AddressFamily.InterNetwork)
                        {
                            Console.WriteLine("Local IP: " + ip.ToString());
                            myIP = ip.ToString();
                        }
                    }
                    T_IP_value.Text = myIP;

                    // Open_FA20_exe sets FlexiAccessStatus to 1, so a changed address also resets
                    // the stored status.
                    if (Global.RW_REG.FA_IP != myIP)
                        Open_FA20_exe();
                }
            }
            catch
            {
                // Any exception in this block, including a failed DNS lookup, leaves the port
                // field empty. The IP field keeps whatever it held before.
                tb_port_value.Text = string.Empty;
            }
        }

        /// <summary>
        /// Kills every running process named FASer21, starts a new hidden instance, and records
        /// status 1. GetProcessesByName takes the name without the .exe extension.
        /// </summary>
        private void Open_FA20_exe()
        {
            Process[] FAI;
            string script = "FASer21";
            //kill exist
            FAI = Process.GetProcessesByName(script);
            foreach (Process p in FAI)
            {
                Process proc = Process.GetProcessById(p.Id);
                proc.Kill();
            }
            // open new
            Process myProcess = new System.Diagnostics.Process();
            myProcess.StartInfo.FileName = "FASer21.exe";
            // With UseShellExecute false and CreateNoWindow true, the helper starts without a
            // console window. The file name is resolved against the current directory and the
            // application directory.
            myProcess.StartInfo.CreateNoWindow = true;
            myProcess.StartInfo.UseShellExecute = false;
            myProcess.Start();
            // Close only releases this Process object's handle; the helper keeps running.
            myProcess.Close();
            Global.RW_REG.FlexiAccessStatus = 1;
        }

        /// <summary>
        /// Ends every FASer21 instance by name and records status 0, which Open_UI shows as OFF.
        /// </summary>
        private void Close_FA20_exe()
        {
            Process[] FAI;
            string script = "FASer21";
            FAI = Process.GetProcessesByName(script);
            foreach (Process p in FAI)
            {
                Process proc = Process.GetProcessById(p.Id);
                proc.Kill();
            }
            Global.RW_REG.FlexiAccessStatus = 0;
        }

        /// <summary>
        /// Both phone-link buttons are disabled as soon as either one is clicked.
        /// </summary>
        private void RB_FA_OFF_Click(object sender, RoutedEventArgs e)
        {
            // disable
            RB_FA_ON.IsEnabled = false;
            RB_FA_OFF.IsEnabled = false;

            if (RB_FA_OFF.IsChecked == true)
            {
                // Stops the helper, clears the IP, status and port fields, and then sends message
                // code 576 to the tray.
                Close_FA20_exe();
                T_IP_value.Text = "";
                T_connect_staus.Text = "";
                tb_port_value.Text = "";
                Global.garnelia_msg.SendToHKTray(576);
            }
        }

        private void RB_FA_ON_Click(object sender, RoutedEventArgs e)
        {
            // disable
            RB_FA_ON.IsEnabled = false;
            RB_FA_OFF.IsEnabled = false;

            if (RB_FA_ON.IsChecked == true)
            {
                // After a fresh start, Update_FA_IP may start the helper a second time if the
                // stored FA_IP differs from the address it finds.
                Open_FA20_exe();
                Update_FA_IP();
            }
        }

        // 3DHP
        private void CB_HP_music_Click(object sender, RoutedEventArgs e)
        {
            // Each headphone mode sends message code 270 with its own value: direct 2, music 3,
            // game 4, theater 5. Update_HP_Status maps the same values back to these checkboxes.
            Global.garnelia_msg.SendToHKTray(270, 3);
        }

        private void CB_HP_game_Click(object sender, RoutedEventArgs e)
        {
            Global.garnelia_msg.SendToHKTray(270, 4);
        }

        private void CB_HP_theater_Click(object sender, RoutedEventArgs e)
        {
            Global.garnelia_msg.SendToHKTray(270, 5);
        }

        private void CB_HP_direct_Click(object sender, RoutedEventArgs e)
        {
            Global.garnelia_msg.SendToHKTray(270, 2);
        }

        /// <summary>
        /// Values other than 2 to 5 leave every mode checkbox as it was.
        /// </summary>
        private void Update_HP_Status(int data)
        {
            switch (data)
            {
                case 2:
                    CB_HP_direct.IsChecked = true;
                    break;
                case 3:
                    CB_HP_music.IsChecked = true;
                    break;
                case 4:
                    CB_HP_game.IsChecked = true;
                    break;
                case 5:
                    CB_HP_theater.IsChecked = true;
                    break;
            }
        }

        // ESS 
        private void GetESSTick(object sender, EventArgs e)
        {
            // Each tick reads the current code through Global.RW_REG.WMI_8 and passes it to
            // GetESS.
            int data = Global.RW_REG.WMI_8();
            GetESS(data);
        }

        /// <summary>
        /// Codes 0 to 4 map to range texts and 0xff maps to Unknown. Any other code leaves the
        /// previous text in place.
        /// </summary>
        private void GetESS(int data)
        {
            switch (data)
            {
                case 0:
                    T_ESS_vaule.Text = "< 48";
                    break;
                case 1:
                    T_ESS_vaule.Text = "49-96";
                    break;
                case 2:
                    T_ESS_vaule.Text = "97-240";
                    break;
                case 3:
                    T_ESS_vaule.Text = "241-630";
                    break;
                case 4:
                    T_ESS_vaule.Text = "> 631";
                    break;
                case 0xff:
                    T_ESS_vaule.Text = "Unknown";
                    break;
            }
        }

        // GPU Switch
        private void SL_GPUSwitch_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            // After Init, every slider change syncs the radio buttons and opens the confirmation
            // dialog. Checking a radio button sets the slider to the value it already has, so the
            // handlers do not loop.
            if(!_init)
            {
                if (SL_GPUSwitch.Value == 0)
                    RBTN_GPUSwitch_MSHybrid.IsChecked = true;
                else
                    RBTN_GPUSwitch_Discrete.IsChecked = true;

                // Nothing is written yet; only the dialog's OK handler sends the new mode and
                // restarts the machine.
                UC_DialogBox.Show(1, 2);
            }
        }

        private void RBTN_GPUSwitch_MSHybrid_Checked(object sender, RoutedEventArgs e)
        {
            SL_GPUSwitch.Value = 0;
        }

        private void RBTN_GPUSwitch_Discrete_Checked(object sender, RoutedEventArgs e)
        {
            SL_GPUSwitch.Value = 1;
        }

        private void UC_DialogBox_OKEvent()
        {
            // BeginInvoke queues the work on the page's dispatcher thread, where the slider can be
            // read.
            Dispatcher.BeginInvoke(new Action(() =>
            {
                Console.WriteLine("get ok event");
                // Slider value 1 sends message 259 with argument 1; any other value sends 259 with
                // 0.
                if (SL_GPUSwitch.Value == 1)
                    Global.garnelia_msg.SendToHKTray(259, 1);
                else
                    Global.garnelia_msg.SendToHKTray(259, 0);

                // Waits one second after sending the message, then forces an immediate restart
                // with no delay (-f -r -t 0).
                Thread.Sleep(1000);
                Process.Start("shutdown.exe", "-f -r -t 0");  // Restart directly
            }));
        }

        private void UC_DialogBox_CancelEvent()
        {
            // Restores the slider from the registry. If the value changes,
            // SL_GPUSwitch_ValueChanged runs and calls UC_DialogBox.Show again. Hiding the dialog
            // afterwards keeps it closed.
            SL_GPUSwitch.Value = Global.RW_REG.Get_GPUSwitchStatus();
            if (SL_GPUSwitch.Value == 0)
                RBTN_GPUSwitch_MSHybrid.IsChecked = true;
            else
                RBTN_GPUSwitch_Discrete.IsChecked = true;

            UC_DialogBox.Visibility = Visibility.Hidden;
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }
    }
}
