/*
 * Runs the extra-settings page: skin colour, headphone mode, the ESS reading, the GPU switch and
 * the phone link helper. Init must run first. It fills controls from Global.RW_REG and
 * Global.support_bit, hides unsupported sections and wires the ESS timer. Open_UI and Close_UI
 * then start and stop the page's live parts each time it is shown or hidden. User choices go
 * either to the registry wrapper or to the tray through Global.garnelia_msg. A GPU switch is only
 * sent once UC_DialogBox raises its OK event, and it then restarts the machine.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Threading;
using System.Windows.Input;
using System.Net;
using System.Net.Sockets;

namespace CC
{
    public partial class Page_extra_setting : System.Windows.Controls.UserControl
    {
        /// <summary>
        /// Polls the ESS value once a second while the page is open; its Tick handler is attached
        /// only in Init, and only when ESS is supported.
        /// </summary>
        private DispatcherTimer PollingTimer = new DispatcherTimer();
        /// <summary>
        /// Stays true until Init has set the controls, so SL_GPUSwitch_ValueChanged ignores the
        /// slider value Init loads from the registry and does not open the restart dialog.
        /// </summary>
        private bool _init = true;
        /// <summary>
        /// Default status words, replaced by translated text in LoadMultiLang.
        /// </summary>
        private String Lang_Disconnected = "Disconnected";
        private String Lang_Connected = "Connected";

        public Page_extra_setting()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Native entry point that takes one int and returns an int.
        /// </summary>
        [DllImport("hp.dll")]
        public static extern int Set_effect(int effect);

        public void Init()
        {
            // On a computer not joined to a domain this returns the computer name, which is then
            // shown as the notebook name.
            System.String username = Environment.UserDomainName;
            T_NB_name.Text = username;

            if (Global.support_bit.Switch_MSHybrid_DGPU)
            {
                // The slider holds 0 for the hybrid mode and any other value for discrete, and the
                // radio buttons mirror it.
                SL_GPUSwitch.Value = Global.RW_REG.Get_GPUSwitchStatus();

                if(SL_GPUSwitch.Value == 0)
                {
                    RBTN_GPUSwitch_MSHybrid.IsChecked = true; 
                }
                else
                {
                    RBTN_GPUSwitch_Discrete.IsChecked = true;
                }

                // The dialog handlers are attached only when GPU switching is supported, since
                // only that section opens the dialog.
                UC_DialogBox.CancelEvent += UC_DialogBox_CancelEvent;
                UC_DialogBox.OKEvent += UC_DialogBox_OKEvent;
            }
            else
            {
                grid_switch.Visibility = Visibility.Hidden;
            }

            if (Global.support_bit._3DHP == false)
            {
                // Each unsupported headphone panel is removed from the stack rather than hidden,
                // so it takes no room.
                SP_Hpadphone.Children.Remove(SP_HP);
            }
            else
            {
                Update_HP_Status(Global.RW_REG.HeadPhone);
            }

            if (Global.support_bit.ESS == false)
            {
                SP_Hpadphone.Children.Remove(SP_ESS);
            }

            // Once both panels are gone, the whole headphone area is hidden so no empty frame is
            // left.
            if((Global.support_bit._3DHP == false) && (Global.support_bit.ESS == false))
            {
                grid_Headphone.Visibility = Visibility.Hidden;
            }

            // Only 0 and 1 change visibility; any other result leaves grid_FA as the XAML declared
            // it. Open_UI can still hide it again based on OC_GPU.
            if(Global.RW_REG.Support_Page_SystemMonitor() == 0)
            {
                grid_FA.Visibility = Visibility.Hidden;
            }
            else if (Global.RW_REG.Support_Page_SystemMonitor() == 1)
            {
                grid_FA.Visibility = Visibility.Visible;
            }

            PollingTimer.Interval = TimeSpan.FromMilliseconds(1000);

            if (Global.support_bit.ESS)
            {
                // The timer is only started later, in Open_UI.
                PollingTimer.Tick += GetESSTick;
            }

            // Cleared before translation so later slider changes made by the user open the
            // confirmation dialog.
            _init = false;
            LoadMultiLang();
        }

        private void LoadMultiLang()
        {
            // Each control's text comes from a translation key, so a missing key shows whatever
            // Translation returns for it.
            T_SkinColor.Text = Global.MultiLang.Translation("_ChangeSkinColor");
            T_HPI.Text = Global.MultiLang.Translation("_HeadphoneImpedance");
            T_HP.Text = Global.MultiLang.Translation("_Headphone");
            CB_HP_music.Content = Global.MultiLang.Translation("_MUSIC");
            CB_HP_game.Content = Global.MultiLang.Translation("_GAME");
            CB_HP_theater.Content = Global.MultiLang.Translation("_THEATER");
            CB_HP_direct.Content = Global.MultiLang.Translation("_DIRECT");
            t_GPUSwitch.Text = Global.MultiLang.Translation("_GPU Switch");
            RBTN_GPUSwitch_MSHybrid.Content = Global.MultiLang.Translation("_MSHybrid");
            RBTN_GPUSwitch_Discrete.Content = Global.MultiLang.Translation("_Discrete");
            T_IPAddress.Text = Global.MultiLang.Translation("_IPAddress");
            tb_port_txt.Text = Global.MultiLang.Translation("_Port");
            RB_FA_ON.Content = Global.MultiLang.Translation("_ON");
            RB_FA_OFF.Content = Global.MultiLang.Translation("_OFF");
            BTN_QRCode.Content = Global.MultiLang.Translation("_QRCode");


            Lang_Disconnected = Global.MultiLang.Translation("_Disconnected");
            Lang_Connected = Global.MultiLang.Translation("_Connected");
}

        /// <summary>
        /// Shows the page, tells the tray to open FPS, sets the phone link radio buttons and icon
        /// from the stored status, and starts ESS polling.
        /// </summary>
        public void Open_UI()
        {
            main.Visibility = Visibility.Visible;

            Global.garnelia_msg.SendToHKTray((int)Garnelia_msg.SendMessage.Open_FPS);

            if (Global.support_bit.OC_GPU == false)
            {
                grid_FA.Visibility = Visibility.Hidden;
            }
            else
            {
                // Statuses 1, 2 and 3 all mean the link is on and refresh the address first. The
                // opacity set here runs after Update_FA_IP, so it wins: only status 2 shows a
                // full-strength phone icon, and 1 and 3 dim it to 0.2.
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
                    Image_Page_ExtraSetting_ic_phone_png.Opacity = .2;
                }
                else
                {
                    RB_FA_OFF.IsChecked = true;
                    Image_Page_ExtraSetting_ic_phone_png.Opacity = 0.2;
                }
            }

            // The IsEnabled check keeps a second Open_UI call from restarting a timer that is
            // already running.
            if (Global.support_bit.ESS && (PollingTimer.IsEnabled == false))
            {
                PollingTimer.Start();
            }
        }

        /// <summary>
        /// Reverses Open_UI: it hides the page, stops ESS polling and tells the tray to close FPS.
        /// </summary>
        public void Close_UI()
        {
            main.Visibility = Visibility.Hidden;

            if (PollingTimer.IsEnabled)
            {
                PollingTimer.Stop();
            }

            Global.garnelia_msg.SendToHKTray((int)Garnelia_msg.SendMessage.Close_FPS);

            // Forces a full collection, then waits for finalizers, so memory held by the hidden
            // page is released now.
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Reads ten custom RGB triples from the OEM ini and paints skin buttons 1 to 10 with them,
        /// fully opaque.
        /// </summary>
        private void Load_custom_skin_color()
        {
            // Convert.ToByte throws on text that is not a number from 0 to 255. The empty catch
            // then stops the loop: buttons before the bad entry keep their new colours and the
            // rest keep their XAML colours.
            try
            {
                for (int i = 1; i < 11; i++)
                {
                    byte tmp_r = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "MainSkinColorCustomR" + i));
                    byte tmp_g = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "MainSkinColorCustomG" + i));
                    byte tmp_b = Convert.ToByte(Global.RW_ini.Read_OEM("CustomSkinColor", "MainSkinColorCustomB" + i));

                    // For example, R=255, G=128, B=0 gives an opaque orange brush.
                    var brush = new SolidColorBrush(System.Windows.Media.Color.FromArgb(255, tmp_r, tmp_g, tmp_b));

                    if (i == 1)
                    {
                        RB_Skin_1.Background = brush;
                    }
                    else if (i == 2)
                    {
                        RB_Skin_2.Background = brush;
                    }
                    else if (i == 3)
                    {
                        RB_Skin_3.Background = brush;
                    }
                    else if (i == 4)
                    {
                        RB_Skin_4.Background = brush;
                    }
                    else if (i == 5)
                    {
                        RB_Skin_5.Background = brush;
                    }
                    else if (i == 6)
                    {
                        RB_Skin_6.Background = brush;
                    }
                    else if (i == 7)
                    {
                        RB_Skin_7.Background = brush;
                    }
                    else if (i == 8)
                    {
                        RB_Skin_8.Background = brush;
                    }
                    else if (i == 9)
                    {
                        RB_Skin_9.Background = brush;
                    }
                    else if (i == 10)
                    {
                        RB_Skin_10.Background = brush;
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Colours the skin buttons, then checks the one matching the stored window_Color. A value
        /// outside 1 to 10 leaves the current check as it is.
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

        /// <summary>
        /// Finds the checked skin button, copies its background to the page border and stores its
        /// number. If none is checked, 2 is stored and the border is left unchanged.
        /// </summary>
        private void RB_Skin_Color_Checked(object sender, RoutedEventArgs e)
        {
            int skinNum = 2;

            if (RB_Skin_1.IsChecked == true)
            {
                skinNum = 1;
                userControl_Extra.BorderBrush = RB_Skin_1.Background;
            }
            else if (RB_Skin_2.IsChecked == true)
            {
                skinNum = 2;
                userControl_Extra.BorderBrush = RB_Skin_2.Background;
            }
            else if (RB_Skin_3.IsChecked == true)
            {
                skinNum = 3;
                userControl_Extra.BorderBrush = RB_Skin_3.Background;
            }
            else if (RB_Skin_4.IsChecked == true)
            {
                skinNum = 4;
                userControl_Extra.BorderBrush = RB_Skin_4.Background;
            }
            else if (RB_Skin_5.IsChecked == true)
            {
                skinNum = 5;
                userControl_Extra.BorderBrush = RB_Skin_5.Background;
            }
            else if (RB_Skin_6.IsChecked == true)
            {
                skinNum = 6;
                userControl_Extra.BorderBrush = RB_Skin_6.Background;
            }
            else if (RB_Skin_7.IsChecked == true)
            {
                skinNum = 7;
                userControl_Extra.BorderBrush = RB_Skin_7.Background;
            }
            else if (RB_Skin_8.IsChecked == true)
            {
                skinNum = 8;
                userControl_Extra.BorderBrush = RB_Skin_8.Background;
            }
            else if (RB_Skin_9.IsChecked == true)
            {
                skinNum = 9;
                userControl_Extra.BorderBrush = RB_Skin_9.Background;
            }
            else if (RB_Skin_10.IsChecked == true)
            {
                skinNum = 10;
                userControl_Extra.BorderBrush = RB_Skin_10.Background;
            }

            // Writes the chosen skin number back, so the next Update_Skin_color checks the same
            // button.
            Global.RW_REG.window_Color = skinNum;
        }

        private void BTN_FA_QR_close_Click(object sender, RoutedEventArgs e)
        {
            // Re-enabling the QR button here pairs with BTN_QRCode_Click, which disables it while
            // the panel is open.
            grid_FA_QR.Visibility = Visibility.Hidden;

            BTN_QRCode.IsEnabled = true;
        }

        private void QR_I_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Opens the phone app's store page through the default handler. Any failure to launch
            // is ignored.
            try
            {
                Process.Start("https://itunes.apple.com/app/flexiaccess/id1170989382?mt=8");
            }
            catch
            {
                //do nothing
            }
        }

        private void QR_A_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Same as QR_I_MouseDown, for the other store's page.
            try
            {
                Process.Start("https://play.google.com/store/apps/details?id=com.fa.flexiaccess");
            }
            catch
            {
                //do nothing
            }
        }

        private void BTN_QRCode_Click(object sender, RoutedEventArgs e)
        {
            BTN_QRCode.IsEnabled = false;
            grid_FA_QR.Visibility = Visibility.Visible;
        }

        /// <summary>
        /// Shows the connection state from the stored client name, then the port and this PC's IPv4
        /// address. If the address differs from the stored FA_IP, the helper process is restarted.
        /// </summary>
        public void Update_FA_IP()
        {
            String tmp_Name = "";

            tmp_Name = Global.RW_REG.FA_ClientName;

            // An empty client name means no phone is attached: the status reads disconnected and
            // the icon is dimmed.
            if (tmp_Name.Length == 0)
            {
                T_connect_staus.Text = "Disconnected";
                T_phome_name.Text = "";
                Image_Page_ExtraSetting_ic_phone_png.Opacity = 0.2;
            }
            else
            {
                T_connect_staus.Text = "Connected";
                T_phome_name.Text = tmp_Name;
                Image_Page_ExtraSetting_ic_phone_png.Opacity = 1;
            }

            try
            {
                string tmp_port = Global.RW_REG.FA_Port;

                tb_port_value.Text = tmp_port;

                // Without a stored port there is nothing to connect to, so no address is looked
                // up.
                if (tmp_port.Equals(String.Empty))
                {
                    T_IP_value.Text = String.Empty;
                }
                else
                {
                    IPHostEntry host;
                    string localIP = "";

                    host = Dns.GetHostEntry(Dns.GetHostName());

                    foreach (IPAddress ip in host.AddressList)
                    {
                        if (ip.AddressFamily == AddressFamily.InterNetwork)
                        {
                            Console.WriteLine("Local IP: " + ip.ToString());
                            localIP = ip.ToString();
                        }
                    }

                    T_IP_value.Text = localIP;

                    // A mismatch means the stored address is stale, so the helper is restarted.
                    // Open_FA20_exe also sets the status to 1.
                    if (Global.RW_REG.FA_IP != localIP)
                    {
                        Open_FA20_exe();
                    }
                }
            }
            catch
            {
                // A DNS or launch failure leaves the port box empty.
                tb_port_value.Text = String.Empty;
            }
        }

        /// <summary>
        /// Kills every running FASer21 process, then starts a fresh one with no window, so only one
        /// instance runs. It sets the stored status to 1.
        /// </summary>
        private void Open_FA20_exe()
        {
            Process[] processes = Process.GetProcessesByName("FASer21");
            foreach (Process p in processes)
            {
                Process closequickTime = Process.GetProcessById(p.Id);
                closequickTime.Kill();
            }

            Process myProcess = new Process();
            myProcess.StartInfo.FileName = "FASer21.exe";
            myProcess.StartInfo.CreateNoWindow = true;
            myProcess.StartInfo.UseShellExecute = false;
            myProcess.Start();
            // Close only frees this Process object's handle; the started program keeps running.
            myProcess.Close();

            Global.RW_REG.FlexiAccessStatus = 1;
        }
        /// <summary>
        /// Kills every FASer21 process and sets the stored status to 0, which Open_UI reads as off.
        /// </summary>
        private void Close_FA20_exe()
        {
            Process[] processes = Process.GetProcessesByName("FASer21");
            foreach (Process p in processes)
            {
                Process closequickTime = Process.GetProcessById(p.Id);
                closequickTime.Kill();
            }

            Global.RW_REG.FlexiAccessStatus = 0;
        }

        private void RB_FA_OFF_Click(object sender, RoutedEventArgs e)
        {
            // Both radio buttons are disabled as soon as either is clicked.
            RB_FA_ON.IsEnabled = false;
            RB_FA_OFF.IsEnabled = false;

            if (RB_FA_OFF.IsChecked == true)
            {
                // The helper is stopped before the fields are cleared and the tray is told to
                // close FAdebuginfo.
                Close_FA20_exe();

                T_IP_value.Text = "";
                T_connect_staus.Text = "";
                tb_port_value.Text = "";

                Global.garnelia_msg.SendToHKTray((int)Garnelia_msg.SendMessage.Close_FAdebuginfo);
            }
        }

        private void RB_FA_ON_Click(object sender, RoutedEventArgs e)
        {
            RB_FA_ON.IsEnabled = false;
            RB_FA_OFF.IsEnabled = false;

            if (RB_FA_ON.IsChecked == true)
            {
                // The helper is started first, so Update_FA_IP then finds the status already set
                // to 1.
                Open_FA20_exe();
                Update_FA_IP();
            }
        }

        /// <summary>
        /// Each headphone button sends its own mode byte to the tray under the Headphone message.
        /// </summary>
        private void CB_HP_music_Click(object sender, RoutedEventArgs e)
        {
            Global.garnelia_msg.SendToHKTray((int)Garnelia_msg.SendMessage.Headphone, (byte)Garnelia_msg.ctrl_data_Headphone.HP_Music);
        }

        private void CB_HP_game_Click(object sender, RoutedEventArgs e)
        {
            Global.garnelia_msg.SendToHKTray((int)Garnelia_msg.SendMessage.Headphone, (byte)Garnelia_msg.ctrl_data_Headphone.HP_Game);
        }

        private void CB_HP_theater_Click(object sender, RoutedEventArgs e)
        {
            Global.garnelia_msg.SendToHKTray((int)Garnelia_msg.SendMessage.Headphone, (byte)Garnelia_msg.ctrl_data_Headphone.HP_Theater);
        }

        private void CB_HP_direct_Click(object sender, RoutedEventArgs e)
        {
            Global.garnelia_msg.SendToHKTray((int)Garnelia_msg.SendMessage.Headphone, (byte)Garnelia_msg.ctrl_data_Headphone.HP_Direct);
        }

        /// <summary>
        /// Checks the box matching a stored headphone mode. A value matching no mode leaves every
        /// box as it was.
        /// </summary>
        private void Update_HP_Status(int data)
        {
            switch (data)
            {
                case (int)Garnelia_msg.ctrl_data_Headphone.HP_Music:
                    CB_HP_music.IsChecked = true;
                    break;

                case (int)Garnelia_msg.ctrl_data_Headphone.HP_Game:
                    CB_HP_game.IsChecked = true;

                    break;

                case (int)Garnelia_msg.ctrl_data_Headphone.HP_Theater:
                    CB_HP_theater.IsChecked = true;

                    break;

                case (int)Garnelia_msg.ctrl_data_Headphone.HP_Direct:
                    CB_HP_direct.IsChecked = true;
                    break;
            }
        }

        /// <summary>
        /// Reads the value through WMI_8 on each tick and shows it.
        /// </summary>
        private void GetESSTick(object sender, EventArgs e)
        {
            int data = Global.RW_REG.WMI_8();

            GetESS(data);
        }

        /// <summary>
        /// Turns codes 0 to 4 into range text, such as 2 giving "97-240", and 0xff into "Unknown".
        /// Any other code leaves the previous text showing.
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

        /// <summary>
        /// Syncs the radio buttons to the slider and asks the user to confirm. The switch itself is
        /// only sent from UC_DialogBox_OKEvent.
        /// </summary>
        private void SL_GPUSwitch_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            if (_init) return;

            // Setting an already checked radio button raises no new Checked event, and the radio
            // handlers set the slider to the value it already has, which raises no new
            // ValueChanged. That keeps the two controls from triggering each other endlessly.
            if(SL_GPUSwitch.Value == 0)
            {
                RBTN_GPUSwitch_MSHybrid.IsChecked = true;
            }
            else
            {
                RBTN_GPUSwitch_Discrete.IsChecked = true;
            }

            UC_DialogBox.Show(1, 2);  
        }

        private void RBTN_GPUSwitch_MSHybrid_Checked(object sender, RoutedEventArgs e)
        {
            // Moving the slider from here raises its ValueChanged handler, which opens the
            // confirmation dialog.
            SL_GPUSwitch.Value = 0;
        }

        private void RBTN_GPUSwitch_Discrete_Checked(object sender, RoutedEventArgs e)
        {
            SL_GPUSwitch.Value = 1;
        }

        private void UC_DialogBox_OKEvent()
        {
            // Queued on the page's dispatcher because the dialog raises this as a plain callback,
            // and the slider must be read on its own thread.
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                System.Console.WriteLine("get ok event");

                // Slider 1 sends DISCRETE; any other value sends OPTIMUS.
                if (SL_GPUSwitch.Value == 1)
                {
                   Global.garnelia_msg.SendToHKTray((int)Garnelia_msg.SendMessage.GPU_Switch, (byte)Garnelia_msg.ctrl_data_GPUSwitchMode.DISCRETE);
                }
                else
                {
                    Global.garnelia_msg.SendToHKTray((int)Garnelia_msg.SendMessage.GPU_Switch, (byte)Garnelia_msg.ctrl_data_GPUSwitchMode.OPTIMUS);
                }

                // Waits one second after the message is sent, before the restart is started.
                Thread.Sleep(1000);

                // Forces running programs closed and restarts the machine with no delay.
                System.Diagnostics.Process.Start("shutdown.exe", "-f -r -t 0");
            }));
        }

        private void UC_DialogBox_CancelEvent()
        {
            // Cancelling restores the slider and radio buttons to the mode stored in the registry.
            // Since _init is false, this change can raise ValueChanged again.
            SL_GPUSwitch.Value = Global.RW_REG.Get_GPUSwitchStatus();

            if (SL_GPUSwitch.Value == 0)
            {
                RBTN_GPUSwitch_MSHybrid.IsChecked = true;
            }
            else
            {
                RBTN_GPUSwitch_Discrete.IsChecked = true;
            }

            UC_DialogBox.Visibility = Visibility.Hidden;

            GC.Collect();
            GC.WaitForPendingFinalizers();
        }
    }
}
