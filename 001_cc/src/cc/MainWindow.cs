/*
 * Runs the main window of a control-center program that reads and sets device state (fans,
 * keyboard lighting, camera, touchpad, battery) through pages held in the XAML. The constructor
 * shows a loading window on its own STA thread, and Window_Loaded builds the Global helper objects
 * and then closes it. window_ContentRendered then shows either a battery-only layout or the full
 * menu, depending on an OEM ini value. WndProc receives WM_COPYDATA messages and copies their
 * payload. A worker thread, under msgLock, stores wParam and dwData in fields and dispatches on
 * them, and UI changes are posted back to the dispatcher. Window size, saved size and the
 * full-screen flag are scaled from a 2560x1440 reference and kept in Global.RW_REG.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Media;
using System.Windows.Interop;
using System.Windows.Threading;
using System.ServiceProcess;
using Microsoft.Win32;
using System.Runtime;
using System.Diagnostics;
using System.Threading;
using System.Windows.Media.Imaging;

namespace CC
{
    /// <summary>
    /// MainWindow.xaml 的互動邏輯
    /// </summary>
    public partial class MainWindow : Window
    {
        //---------------------------------------------- WMI Event -------------------------------------------------//
        int cc_WParam = 0;
        /// <summary>
        /// Together with cc_WParam, this holds the wParam and dwData of the message being handled.
        /// Both are written inside msgLock just before ExecMessageCommand reads them, so they only
        /// form a matching pair while that lock is held.
        /// </summary>
        int Garnelia_WMI_Command = 0;
        /// <summary>
        /// Serialises the worker threads that WndProc starts, one per message, so that only one
        /// message is handled at a time. Nothing shown makes them run in arrival order.
        /// </summary>
        private readonly object msgLock = new object();
        DispatcherTimer SystemMonitor_timer = new DispatcherTimer();

        /// <summary>
        /// Mirrors the block that lParam points to for message 74. dwData carries the command
        /// number, cbData the payload byte count, and lpData the source address, read as a 32-bit
        /// value, that RtlMoveMemory copies from.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct COPYDATASTRUCT
        {
            public int dwData; //Two Value
            public int cbData;
            public uint lpData;
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct COPYDATASTRUCT1
        {
            public int dwData; //Two Value
            public int cData; //Length of Char Array
            [MarshalAs(UnmanagedType.LPStr)]
            public string lpData;
        }

        [DllImport("user32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        static extern Int32 RegisterWindowMessage(String lpString);

        /// <summary>
        /// Used by WndProc to copy cbData bytes from the sender's address into a managed array, so
        /// the data can be kept after the message returns.
        /// </summary>
        [DllImport("kernel32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern bool RtlMoveMemory(Byte[] byteArray, UInt32 lpvSource, Int32 cbCopy);

        [DllImport("User32.dll", EntryPoint = "SendMessage")]
        private static extern Int32 SendMessageData(Int32 hWnd, Int32 Msg, Int32 wParam, ref COPYDATASTRUCT lParam);

        [DllImport("user32.dll")]
        private static extern Int32 ShowWindow(Int32 hwnd, Int32 command);

        [DllImport("user32.dll")]
        public static extern Int32 FindWindow(string lpClassName, string lpWindowName);
        [DllImport("user32.dll")]
        public static extern IntPtr SetForegroundWindow(IntPtr hWnd);

        /// <summary>
        /// The field initializer creates a loading window on the UI thread, and ThreadStartingPoint
        /// replaces it with one created on the splash thread. CloseWindowSafe closes whichever
        /// instance the field holds when Window_Loaded reaches that call.
        /// </summary>
        loading loadingWindwos = new loading();

        // loading Widwos
        void ThreadStartingPoint()
        {
            // A window belongs to the dispatcher of the thread that created it, so this one is
            // served by the splash thread's own message loop rather than by the busy main thread.
            loadingWindwos = new loading();
            loadingWindwos.Show();
            // Starts the message loop for this thread, and the window would process no messages
            // without it. The loop blocks until this thread's dispatcher shuts down, and because
            // the thread is a background thread it does not keep the process alive.
            System.Windows.Threading.Dispatcher.Run();
        }

        /// <summary>
        /// Closes a window that may belong to another thread. Invoke blocks the caller until Close
        /// has run on the owner thread.
        /// </summary>
        void CloseWindowSafe(Window w)
        {
            if (w.Dispatcher.CheckAccess()) // 如果你是建立人，你就自己關，否則用別人幫你關
                w.Close();
            else
                w.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal,
                  new ThreadStart(w.Close));
        }

        /// <summary>
        /// Design size in the 2560x1440 reference space. Load_windowStyle scales it to the primary
        /// screen to get maxW and maxH.
        /// </summary>
        double _dbRawWidth = 1920, _dbRawHeight = 1080;        // 1080P
        /// <summary>
        /// Set in Load_windowStyle and reused by WindowFitSize to restore the size cap, and by the
        /// title-bar drag handler to detect a window at full width.
        /// </summary>
        double maxW = 1920;  //視窗最大值
        double maxH = 1080;

        /// <summary>
        /// Set only in the system-monitor branch of Init_Main_UI, when the OEM ini flag is "1".
        /// Init_Main_UI then reads it to keep or remove the Flexikey page.
        /// </summary>
        bool Support_Page_Flexikey = false;

        /// <summary>
        /// Executable folder, set in Window_Loaded. Every optional override image under its image
        /// subfolder is looked up from here, so it must be set before LoadCustomIcon and the page
        /// handlers run.
        /// </summary>
        string CC_Path = "";

        /// <summary>
        /// Polling timer started by Init_Main_UI. Its first tick comes after 1 ms and the tick
        /// handler then switches it to 1 second. It stops once the XTU3SERVICE service is installed
        /// and running.
        /// </summary>
        DispatcherTimer CheckXTUService = new DispatcherTimer();
        /// <summary>
        /// WPF windows need an STA thread, so the splash thread is set to STA before it starts. It
        /// is a background thread so it cannot block process exit.
        /// </summary>
        public MainWindow()
        {
            InitializeComponent();

            Thread newWindowThread = new Thread(new ThreadStart(ThreadStartingPoint));
            newWindowThread.SetApartmentState(ApartmentState.STA);
            newWindowThread.IsBackground = true;
            newWindowThread.Start();
        }

        #region -- base UI --
        // 載入 Windows
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // Kept hidden during setup. window_ContentRendered makes it visible once a layout has
            // been chosen.
            this.Visibility = Visibility.Hidden;
            // Global.RW_REG and Global.RW_ini are created first because later steps read them,
            // including Load_windowStyle, Init_Main_UI and the OEM customer check. CreateSubKey
            // opens the key if it already exists and creates it if not.
            Global.RW_REG = new RWReg();
            Global.RW_ini = new RWIni();

            String path = @"Software\ControlCenter2.0\UI";
            RegistryKey key = Registry.CurrentUser.CreateSubKey(path);

            path = @"Software\ControlCenter2.0\LED\PKB";
            key = Registry.CurrentUser.CreateSubKey(path);


            // Windows Forms' StartupPath is the directory that holds the executable, with no
            // trailing separator, hence the leading backslash in the image paths.
            CC_Path = System.Windows.Forms.Application.StartupPath;
            page_extra_setting.Update_Skin_color();

            // Must be created before LoadMultiLang, which calls Translation on it.
            Global.MultiLang = new language();

            LoadMultiLang();
            LoadCustomIcon();

            // garnelia_msg must exist before window_ContentRendered, the close button and
            // window_Closed send to the tray through it.
            Global.support_bit = new Support_BIT();
            Global.garnelia_msg = new Garnelia_MSG();

            Global.support_bit.Init_WMI();

            // Closes the splash window only after all Global objects are built.
            CloseWindowSafe(loadingWindwos); // Close loading Window

        }

        /// <summary>
        /// Runs after the first render. OEM customer "10" gets a battery-only layout: the other
        /// pages and the main menu are hidden, the alternate title style is shown, and title
        /// dragging is disabled. Every other customer gets Init_Main_UI. Both paths end by sending
        /// 271.
        /// </summary>
        private void window_ContentRendered(object sender, EventArgs e)
        {
            Load_windowStyle();

            if (Global.RW_ini.Read_OEM("info", "customer") == "10")
            {
                page_system_monitor.Visibility = Visibility.Hidden;
                page_extra_setting.Visibility = Visibility.Hidden;
                page_led_device.Visibility = Visibility.Hidden;
                page_flexikey.Visibility = Visibility.Hidden;
                page_basic_setting.Visibility = Visibility.Hidden;

                page_battery_refresh.Visibility = Visibility.Visible;
                page_battery_refresh.init();
                main_menu.Visibility = Visibility.Hidden;

                main_windowStyle_forBAT.Visibility = Visibility.Visible;
                main_windowStyle.Visibility = Visibility.Hidden;

                page_battery_refresh.Open_UI();
                // A disabled element receives no mouse input, so the title-bar drag handlers never
                // fire in this layout.
                title_move.IsEnabled = false;
                this.Visibility = Visibility.Visible;
            }
            else
            {
                this.Visibility = Visibility.Visible;

                Init_Main_UI();

                // Keyboard types 2, 6 and 22 are the only values that also send 542. For example,
                // a type of 6 sends 542 and then 271, while a type of 3 sends only 271.
                int kb_type = Global.RW_REG.KBType();

                if ((kb_type.Equals(2) || kb_type.Equals(6)) ||
                    kb_type.Equals(22))
                {
                    Global.garnelia_msg.SendToHKTray(542); //HotKeyGUI 
                }

            }

            Global.garnelia_msg.SendToHKTray(271); //HotKeyGUI 
        }

        // 切換多語言
        private void LoadMultiLang()
        {
            // Each menu button label is looked up by key in the current language.
            RBTN_SYS.Content = Global.MultiLang.Translation("_SystemMonitor");
            RBTN_Basic.Content = Global.MultiLang.Translation("_BasicSetting");
            RBTN_LED.Content = Global.MultiLang.Translation("_LEDDevice");
            RBTN_Extra.Content = Global.MultiLang.Translation("_ExtraSetting");
        }

        // 自訂圖標
        private void LoadCustomIcon()
        {
            // logo
            string imagePath_logo = CC_Path + @"\image\logo.png";
            // Each image is optional. If the file is missing, the Source set in XAML stays in
            // place.
            if (File.Exists(imagePath_logo))
            {
                BitmapImage bitmapImage = new BitmapImage();
                bitmapImage.BeginInit();
                // The path built from StartupPath is absolute, so the URI resolves to that file on
                // disk.
                bitmapImage.UriSource = new Uri(imagePath_logo, UriKind.RelativeOrAbsolute);
                bitmapImage.EndInit();
                Image_logo.Source = bitmapImage;
            }

            // title
            string imagePath_title = CC_Path + @"\image\title.png";
            if (File.Exists(imagePath_title))
            {
                BitmapImage bitmapImage = new BitmapImage();
                bitmapImage.BeginInit();
                bitmapImage.UriSource = new Uri(imagePath_title, UriKind.RelativeOrAbsolute);
                bitmapImage.EndInit();
                Image_title.Source = bitmapImage;
            }
        }
        #endregion


        #region -- WMI page --
        /// <summary>
        /// This is the earliest point at which the window has an HwndSource. The hook is what lets
        /// WndProc see raw Windows messages such as WM_COPYDATA, which WPF does not raise as
        /// events.
        /// </summary>
        protected override void OnSourceInitialized(EventArgs e)
        {
            base.OnSourceInitialized(e);

            HwndSource source = PresentationSource.FromVisual(this) as HwndSource;
            source.AddHook(WndProc);
        }

        /// <summary>
        /// Only message 74 (WM_COPYDATA) is acted on. handled is never set and zero is always
        /// returned, so WPF's own handling still runs for every message.
        /// </summary>
        private IntPtr WndProc(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled)
        {
            // wParam is read on the UI thread. ToInt32 throws OverflowException if the value does
            // not fit in an int.
            int msgWParam = wParam.ToInt32();


            if (msg == 74) //(int)CWM.COPYDATA)
            {
                COPYDATASTRUCT cdata = new COPYDATASTRUCT();
                Type mytype = cdata.GetType();
                // The sender's memory is only valid while this message is being handled. For that
                // reason the header is read and the payload copied here, synchronously, before any
                // worker thread starts.
                cdata = (COPYDATASTRUCT)Marshal.PtrToStructure(lParam, typeof(COPYDATASTRUCT));
                // Rejects a negative length, or a non-zero length with a zero address. A length of
                // 0 passes and produces an empty array.
                if (cdata.cbData < 0 || (cdata.cbData > 0 && cdata.lpData == 0))
                    return IntPtr.Zero;
                Byte[] copyBytes = new Byte[cdata.cbData];
                RtlMoveMemory(copyBytes, cdata.lpData, cdata.cbData);
                int msgCommand = cdata.dwData;

                // Each message gets its own thread. Setting both fields and calling
                // ExecMessageCommand inside one lock stops another message from overwriting
                // cc_WParam partway through.
                Thread workerProc = new Thread(() =>
                {
                    lock (msgLock)
                    {
                        cc_WParam = msgWParam;
                        Garnelia_WMI_Command = msgCommand;
                        ExecMessageCommand(copyBytes);
                    }
                });
                workerProc.Start();
            }

            return IntPtr.Zero;
        }

        /// <summary>
        /// Runs on a worker thread and dispatches on cc_WParam. For 2, a short payload is a hotkey
        /// event and a longer one a package. For 3, the payload holds LED data. Any other value
        /// does nothing. Example: wParam 2, dwData 1 and bytes {0x03,1,0,0} reach Get_Hotkey_Info
        /// and become code 0x0103.
        /// </summary>
        public void ExecMessageCommand(object a)
        {
            byte[] copyBytes = (byte[])a;
            if (cc_WParam == 1) //M39 SYSMON
            {
            }
            else if (cc_WParam == 2) //KCHeartBeat
            {
                // Payloads of 0 to 3 bytes also take this branch, and Get_Hotkey_Info drops them.
                // Only exactly 4 bytes reach Update_Event, and 5 or more go to ExecPackage.
                if (copyBytes.Length < 5)
                    Get_Hotkey_Info(Garnelia_WMI_Command, copyBytes);
                else
                    ExecPackage(copyBytes);
            }
            else if (cc_WParam == 3) //LED_UPDATE
            {
                // Index 32 is the highest one read below, so at least 33 bytes are needed.
                if (copyBytes.Length < 33)
                    return;

                // Keeps a reference to this message's own array, which no later message reuses.
                // Bytes 1-18 are six RGB triples, bytes 19-28 single settings, and bytes 30-32 the
                // colour for all zones. Bytes 0 and 29 are not read here.
                Global.kled_kb_array = copyBytes;

                // Example: bytes 30, 31 and 32 equal to 255, 0 and 0 make the all-zones colour
                // pure red.
                Global.kb_color.all = Color.FromRgb(Global.kled_kb_array[30], Global.kled_kb_array[31], Global.kled_kb_array[32]);
                Global.kb_color.left = Color.FromRgb(Global.kled_kb_array[1], Global.kled_kb_array[2], Global.kled_kb_array[3]);
                Global.kb_color.mid = Color.FromRgb(Global.kled_kb_array[4], Global.kled_kb_array[5], Global.kled_kb_array[6]);
                Global.kb_color.right = Color.FromRgb(Global.kled_kb_array[7], Global.kled_kb_array[8], Global.kled_kb_array[9]);
                Global.kb_color.TP = Color.FromRgb(Global.kled_kb_array[10], Global.kled_kb_array[11], Global.kled_kb_array[12]);
                Global.kb_color.LOGO = Color.FromRgb(Global.kled_kb_array[13], Global.kled_kb_array[14], Global.kled_kb_array[15]);
                Global.kb_color.LightBar = Color.FromRgb(Global.kled_kb_array[16], Global.kled_kb_array[17], Global.kled_kb_array[18]);
                Global.kb_color._iKbLeft = Global.kled_kb_array[19];
                Global.kb_color._iKbMid = Global.kled_kb_array[20];
                Global.kb_color._iKbRight = Global.kled_kb_array[21];
                Global.kb_color._iKbTp = Global.kled_kb_array[22];
                Global.kb_color._iKbLogo = Global.kled_kb_array[23];
                Global.kb_color._iKbAutoLightBar = Global.kled_kb_array[24];
                Global.kb_color._iKbStatus = Global.kled_kb_array[25];
                Global.kb_color._iKbBrightness = Global.kled_kb_array[26];
                Global.kb_color._iKbMode = Global.kled_kb_array[27];
                Global.kb_color._iKbSleepLEDTimer = Global.kled_kb_array[28];
            }
            else if (cc_WParam == 4) // BIOS RGB Setting to WIN
            {
                return;
            }
            else if (cc_WParam == 5) //WMI from AE
            {
            }
        }

        /// <summary>
        /// BeginInvoke queues the callback on the UI thread and returns at once. The array is
        /// passed in as object and cast back inside the callback.
        /// </summary>
        public void ExecPackage(object a)
        {
            #region ExecPackage
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                byte[] copyBytes = (byte[])a;

                int i = 0;
                while (i < copyBytes.Length)
                {
                    i++;
                }

            }), new object[] { });
            #endregion
        }
        #endregion


        #region -- wmi event --
        /// <summary>
        /// Builds the event code from the dwData command in the high byte and the first payload
        /// byte in the low byte. Shift binds tighter than |. Example: FuncNumber 2 and bytes[0]
        /// 0x05 give 0x0205, which calls UpdateKbStatus(bytes[1]).
        /// </summary>
        private void Get_Hotkey_Info(Int32 FuncNumber, Object FuncData)
        {
            Byte[] bytes = (Byte[])FuncData;
            // Null or short payloads are dropped, because bytes 0 to 3 are all read below.
            if (bytes == null || bytes.Length < 4)
                return;
            Int32 msgCode = FuncNumber << 8 | bytes[0];

            Update_Event(msgCode, bytes[1], bytes[2], bytes[3]);
        }

        /// <summary>
        /// Called from a worker thread, so all page and control updates are posted to the UI
        /// dispatcher. The byte values are captured by the closure. Debug.WriteLine is compiled
        /// only into debug builds.
        /// </summary>
        private void Update_Event(int case_index, byte value1, byte value2, byte value3)
        {
            Debug.WriteLine("Receive Cmd: " + case_index + ", value: " + value1);
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                // Codes 0x01xx come from dwData 1 and codes 0x02xx from dwData 2. The cases are
                // not in numeric order, and unknown codes fall to default and change nothing.
                switch (case_index)
                {
                    case 0x0102: //WMIGetSDKVersion - Changed System 
                        page_system_monitor.UpdateUI_ModeV2();
                        break;

                    case 0x0103: //WMICmdTPLockOnOff
                        Global.RW_REG.TouchPad = value1;
                        // Only 1 counts as on, and any other value shows off. The lock-key,
                        // camera, airplane and docking cases below follow the same rule.
                        page_basic_setting.UIUpdateTPStatus((value1 == 1) ? true : false);
                        break;

                    case 0x0104: //WMICmdO12Fn9OnOff - Camera On/Off
                        Global.RW_REG.CCD = value1;
                        page_basic_setting.CB_Camera.IsChecked = (value1 == 1) ? true : false;
                        break;

                    case 0x0105: //WMICmdFnF11OnOff - Air Pane Mode
                        Global.RW_REG.AirplaneMode = value1;
                        page_basic_setting.CB_airplane.IsChecked = (value1 == 1) ? true : false;
                        break;

                    case 0x0106: //WMICmdLockKeyOnOff = 262: //FlexiKey
                        page_flexikey.Flexikey_Disable_Enable();
                        break;

                    case 0x0107: //WMICmdCapslock = 263
                        page_basic_setting.CB_caps_lock.IsChecked = (value1 == 1) ? true : false;
                        break;

                    case 0x0108: //WMICmdScrolllock = 264
                        page_basic_setting.CB_scroll_lock.IsChecked = (value1 == 1) ? true : false;
                        break;

                    case 0x0109: //WMICmdNumlock = 265
                        page_basic_setting.CB_num_lock.IsChecked = (value1 == 1) ? true : false;
                        break;

                    case 0x010A: //WMICmdSetFanAuto = 266
                        // The fan state is shown on the system-monitor page when that page is
                        // supported, and on the basic page otherwise. Example: value 2 selects
                        // Auto on the basic page but matches no branch on the system-monitor page,
                        // so its radio buttons stay as they were.
                        if (Global.RW_REG.Support_Page_SystemMonitor() == 1)
                        {
                            if (value1 == 0 /*CM_AUTO*/)
                            {
                                page_system_monitor.RB_FAN_auto.IsChecked = true;
                                // Auto mode also restores the offset slider from the value saved
                                // through RW_REG.
                                page_system_monitor.slider_FAN_AutoOffset.Value = Global.RW_REG.FanOffset();
                            }
                            else if (value1 == 1 /*CM_MAX*/)
                            {
                                page_system_monitor.RB_FAN_max.IsChecked = true;
                            }
                            else if (value1 == 5) //CM_MAXQ
                            {
                                page_system_monitor.RB_FAN_Maxq.IsChecked = true;
                            }
                            else if (value1 == 6) //CM_CUSTOM
                            {
                                page_system_monitor.RB_FAN_custom.IsChecked = true;
                            }
                        }
                        else
                        {
                            if (value1 == 0 || value1 == 2) //Auto , //Manual  
                            {
                                page_basic_setting.RB_Fan_Auto.IsChecked = true;
                                page_basic_setting.slider_FAN_AutoOffset.Value = Global.RW_REG.FanOffset();
                            }
                            else if (value1 == 1) //Max  
                            {
                                page_basic_setting.RB_Fan_Max.IsChecked = true;
                            }
                        }
                        break;

                    // A keyboard-mode change refreshes both the basic-page control and the LED
                    // page's sleep timer.
                    case 0x010B: //WMICmdLongKeyKModeShift = 267:
                        page_basic_setting.userControl.UpdateUI();
                        page_led_device.LoadKBSleepTimer();
                        break;

                    case 0x010C: // Battery Thresholds Full Status
                        page_battery_refresh.Update_Battery_Full_Status();
                        break;

                    case 0x0111: // Battery Thresholds Full Discharge Status
                        page_battery_refresh.Update_Battery_FullDischarge_Status();
                        break;

                    case 0x010D: //WMICmdSetPowerSavingMode = 269
                        page_basic_setting.CB_Docking.IsChecked = (value1 == 1) ? true : false;
                        break;

                    case 0x010E: //WMICmdBatteryOutNotify = 270
                        page_battery_refresh.ACOutEvent();
                        break;

                    case 0x010F: // Model Info Page Update
                        page_basic_setting.UpdateUI_ModeV2();
                        page_system_monitor.UpdateUI_ModeV2();
                        break;
                    //
                    case 0x0200: //WMICmdLogoOnOff = 512:
                        // These codes are recognised but change nothing in the UI.
                        break;

                    case 0x0201: //WMICmdLYOnOff = 513:
                        break;

                    case 0x0202: //WMICmdTouchpadOnOff = 514:
                        break;

                    // 0x0203, 0x0204 and 0x0206 all pass value1 to the same brightness update.
                    case 0x0203: //WMICmdBDEvent
                        page_led_device.UpdateBrightnessStatus(value1);
                        break;

                    case 0x0205: //WMICmdLEDOnOff
                        page_led_device.UpdateKbStatus(value1);
                        break;

                    case 0x0206: //WMICmdLEDBrightness
                        page_led_device.UpdateBrightnessStatus(value1);
                        break;

                    case 0x0204: //WMICmdKBModeChange = 516:
                        page_led_device.UpdateBrightnessStatus(value1);
                        break;

                    // Both face-camera on/off codes re-enable the radio buttons before refreshing
                    // the shown information.
                    case 0x0240: //WMICmdFaceMSGUpdate rgb camera delcare update - WMICmdFaceCameraOnOff
                        page_extra_setting.RB_FA_ON.IsEnabled = true;
                        page_extra_setting.RB_FA_OFF.IsEnabled = true;
                        page_extra_setting.Update_FA_IP();
                        break;

                    case 0x0241: //WMICmdFaceIRCameraOnOff
                        page_extra_setting.RB_FA_ON.IsEnabled = true;
                        page_extra_setting.RB_FA_OFF.IsEnabled = true;
                        page_extra_setting.Update_FA_IP();
                        break;

                    case 0x0242: //WMIBIOSFaceIRInfoUpdate update UI  value1 //m_value[1]= Ip address ,here only ip
                        page_extra_setting.Update_FA_IP();
                        break;

                    case 0x0243: //WMICmdFaceCameraChipData Update UI
                        page_extra_setting.Update_FA_IP();
                        break;
                    //
                    case 0x0244: // GPU_POC
                        // Triggered by code 0x0244 (dwData 2, first byte 0x44) and only asks the
                        // system-monitor page to refresh its GPU display.
                        page_system_monitor.UpdateUI_GPUPOC();
                        break;

                    case 0x0110: //Detach Address Change
                        break;

                    default:
                        break;
                }
            }), new object[] { });
        }
        #endregion
        /// <summary>
        /// Status is read only after IsInstallXTU3SERVICE confirms the service exists, because
        /// &amp;&amp; short-circuits and reading the status of a missing service throws
        /// InvalidOperationException. After Stop, setting Interval does not restart the timer.
        /// </summary>
        private void CheckXTUService_Tick(object sender, EventArgs e)
        {
            ServiceController s = new ServiceController();
            s.ServiceName = "XTU3SERVICE"; //XTU3SERVICE //XTU3SERVICE //XTU3SERVICE
            if (IsInstallXTU3SERVICE() && s.Status == ServiceControllerStatus.Running)
            {
                CheckXTUService.Stop();
                page_system_monitor.InitCPUXTU();
            }

            CheckXTUService.Interval = TimeSpan.FromSeconds(1);
        }

        /// <summary>
        /// Compares every installed service's name with an exact, case-sensitive string match. It
        /// returns false when there is no match.
        /// </summary>
        private bool IsInstallXTU3SERVICE()
        {
            string serviceName = "XTU3SERVICE";
            ServiceController[] services = ServiceController.GetServices();
            foreach (ServiceController service in services)
            {
                if (service.ServiceName == serviceName)
                    return true;
            }
            return false;
        }

        // 載入 System
        private void Init_Main_UI()
        {
            page_basic_setting.Init();
            page_extra_setting.Init();

            if (Global.RW_REG.Support_Page_SystemMonitor() == 1)
            {
                // Setting IsChecked raises the Checked handler, which opens the page.
                RBTN_SYS.IsChecked = true;
                page_system_monitor.Init_SystemMonitor_UI();

                if (Global.RW_ini.Read_OEM("ControlCenter", "SupportFlexikey") == "1")
                    Support_Page_Flexikey = true;

                CheckXTUService.Interval = TimeSpan.FromMilliseconds(1);
                CheckXTUService.Tick += new EventHandler(CheckXTUService_Tick);
                CheckXTUService.Start();
            }
            else
            {
                // Removing the menu entry and clearing its container means the page can never be
                // selected, so Basic becomes the starting page.
                SP_menu.Children.Remove(SP_RBTN_SYS);
                SP_page_system_monitor.Children.Clear();
                RBTN_Basic.IsChecked = true;
            }

            if (Global.RW_REG.Support_Page_LEDDevice() == 1) //show led page
            {
                page_led_device.Init_UI();

            }
            else //remove led page
            {
                SP_menu.Children.Remove(SP_RBTN_LED);
                SP_page_led_device.Children.Clear();
            }

            if (Support_Page_Flexikey == false)
            {
                SP_menu.Children.Remove(SP_RBTN_Flexikey);
                SP_page_flexikey.Children.Clear();
            }
            else
            {
                page_flexikey.Init();
            }

            // The StartUpPage property must be set on the Application before this runs, because a
            // missing key yields null and ToString then throws. "3" selects LED, "5" selects
            // Extra, and any other value keeps the page chosen above.
            switch (System.Windows.Application.Current.Properties["StartUpPage"].ToString())
            {
                case "3":
                    RBTN_LED.IsChecked = true;
                    break;

                case "5":
                    RBTN_Extra.IsChecked = true;
                    break;
            }

            // Forces a full collection and waits for finalizers once page setup is finished. The
            // page-change handlers do the same.
            Thread.Sleep(1);
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Close raises Closed, whose handler also sends 272 and shuts down the dispatcher.
        /// </summary>
        private void BTN_close_Click(object sender, RoutedEventArgs e)
        {
            Global.garnelia_msg.SendToHKTray(272); //HotKeyGUI 
            this.Close();
        }

        private void BTN_min_Click(object sender, RoutedEventArgs e)
        {
            this.WindowState = WindowState.Minimized;
        }

        /// <summary>
        /// Runs only on user clicks. The code sets IsChecked in other places, and that does not
        /// raise Click, so those sites cause no recursion here.
        /// </summary>
        private void Check_FullSrceen_Click(object sender, RoutedEventArgs e)
        {
            if (Check_FullSrceen.IsChecked == true)
            {
                WindowFullSrceen();
            }
            else
            {
                WindowFitSize();
            }
        }


        #region -- window style --
        /// <summary>
        /// Computes the size cap, restores the saved size or the full-screen state, sets minimum
        /// sizes and centres the window. Example on a 1920x1080 screen: _sx = 2560/1920 ≈ 1.333,
        /// giving maxW 1440 and maxH 810, a VB_Style of 375 x 57.75, MinWidth 375 and MinHeight
        /// 257.75.
        /// </summary>
        private void Load_windowStyle()
        {
            //convert RawWidth and Height to maxW and maxH
            double SWidth = System.Windows.SystemParameters.PrimaryScreenWidth;
            double SHeight = System.Windows.SystemParameters.PrimaryScreenHeight;
            float _sx, _sy;

            // SystemParameters reports the screen in device-independent units, so the ratio
            // already accounts for DPI scaling.
            _sx = 2560f / (float)SWidth;
            _sy = 1440f / (float)SHeight;

            maxW = System.Math.Round(_dbRawWidth / _sx, 0); //_dbRawWidth, _dbRawHeight = 1920, 1080;        // 1080P
            maxH = System.Math.Round(_dbRawHeight / _sy, 0);

            this.MaxWidth = maxW;
            this.MaxHeight = maxH;
            VB_main.Width = this.MaxWidth;
            VB_main.Height = this.MaxHeight;

            // A saved width of 0 means no size has been stored yet. The window then opens at the
            // cap, and that size is saved.
            if (Global.RW_REG.window_Width == 0)
            {
                this.Width = this.MaxWidth;
                this.Height = this.MaxHeight;
                Global.RW_REG.window_Width = (int)this.Width;
                Global.RW_REG.window_Height = (int)this.Height;
            }
            else
            {
                this.Width = Global.RW_REG.window_Width;
                this.Height = Global.RW_REG.window_Height;
            }

            VB_Style.Width = 500 / _sx;//50%
            VB_Style.Height = 77 / _sy;//50%
            MinWidth = VB_Style.Width ;
            MinHeight = VB_Style.Height + 200;

            Check_FullSrceen.IsChecked = false;
            if (Global.RW_REG.window_FullSrceen == 1)
            {
                // The caps are lifted so that Maximized can fill the screen. Width and Height are
                // set to NaN so that the window's own size does not fix it.
                this.MaxWidth = double.PositiveInfinity;
                this.MaxHeight = double.PositiveInfinity;
                this.Width = Double.NaN;
                this.Height = Double.NaN;
                WindowState = WindowState.Maximized;
                Check_FullSrceen.IsChecked = true;

                VB_main.Width = this.Width;
                VB_main.Height = this.Height;
            }
            else
                Topmost = false;

            // Centres the window on the primary screen. It is clamped to 0 when the saved size is
            // larger than the screen.
            window.Left = (SWidth - this.Width) / 2;
            window.Top = (SHeight - this.Height) / 2;

            if (window.Left < 0) window.Left = 0;
            if (window.Top < 0) window.Top = 0;

        }

        /// <summary>
        /// Returns to windowed mode. It relies on maxW and maxH already computed by
        /// Load_windowStyle, and it restores the last saved size. The position is only clamped, not
        /// re-centred. It clears the full-screen flag in both the checkbox and RW_REG.
        /// </summary>
        private void WindowFitSize()
        {
            double SWidth = System.Windows.SystemParameters.PrimaryScreenWidth;
            double SHeight = System.Windows.SystemParameters.PrimaryScreenHeight;
            float _sx, _sy;

           
            _sx = 2560f / (float)SWidth;
            _sy = 1440f / (float)SHeight;

            this.WindowState = WindowState.Normal;

            this.MaxWidth = maxW;
            this.MaxHeight = maxH;
            VB_main.Width = this.MaxWidth;
            VB_main.Height = this.MaxHeight;

            this.Width = Global.RW_REG.window_Width;
            this.Height = Global.RW_REG.window_Height;

            VB_Style.Width = 500 / _sx;//50%
            VB_Style.Height = 77 / _sy;//50%
            MinWidth = VB_Style.Width;
            MinHeight = VB_Style.Height + 200;

            if (window.Left < 0) window.Left = 0;
            if (window.Top < 0) window.Top = 0;

            Check_FullSrceen.IsChecked = false;
            Global.RW_REG.window_FullSrceen = 0;
        }

        /// <summary>
        /// Going through Normal first makes the change to Maximized a real state change, even if
        /// the window was maximized before the caps were lifted. A NaN size on VB_main lets it
        /// stretch to fill the window.
        /// </summary>
        private void WindowFullSrceen()
        {
            this.Visibility = Visibility.Hidden;
            this.WindowState = WindowState.Normal;

            this.MaxWidth = double.PositiveInfinity;
            this.MaxHeight = double.PositiveInfinity;
            WindowState = WindowState.Maximized;


            this.Visibility = Visibility.Visible;

            VB_main.Width = Double.NaN;
            VB_main.Height = Double.NaN;

            Check_FullSrceen.IsChecked = true;

            Global.RW_REG.window_FullSrceen = 1;
        }

        /// <summary>
        /// Outside full-screen mode, a maximize from any source switches into full-screen mode. Any
        /// other resize is saved, and the int cast drops fractions, so 1439.6 is stored as 1439.
        /// </summary>
        private void window_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            if (Check_FullSrceen.IsChecked != true) //recordWH
            {
                if (this.WindowState == System.Windows.WindowState.Maximized)
                    WindowFullSrceen();
                else
                {
                    Global.RW_REG.window_Width = (int)this.Width;
                    Global.RW_REG.window_Height = (int)this.Height;
                }
            }
        }

        /// <summary>
        /// Any state other than Maximized, including Minimized, saves the flag as 0. This means
        /// minimizing from full screen clears the saved full-screen setting.
        /// </summary>
        private void window_StateChanged(object sender, EventArgs e)
        {
            if (WindowState == System.Windows.WindowState.Maximized)
            {
                Global.RW_REG.window_FullSrceen = 1;
            }
            else
                Global.RW_REG.window_FullSrceen = 0;
        }

        /// <summary>
        /// A window within one unit of maxW is shrunk by half a unit each way before dragging.
        /// Example: with maxW 1440, a width of 1440 becomes 1439.5. DragMove needs the left button
        /// held, which this event guarantees.
        /// </summary>
        private void title_move_MouseLeftButtonDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            if (this.Width >= (maxW - 1))
            {
                this.Width = this.Width - 0.5;
                this.Height = this.Height - 0.5;
            }
            DragMove();
        }

        /// <summary>
        /// Dragging the title bar of a maximized window drops it back to its saved windowed size
        /// and clears the full-screen flag.
        /// </summary>
        private void title_move_MouseMove(object sender, System.Windows.Input.MouseEventArgs e)
        {
            if (e.LeftButton == System.Windows.Input.MouseButtonState.Pressed)
            {
                if (WindowState == WindowState.Maximized)
                    WindowFitSize();
            }
        }
        #endregion


        #region -- page change -- 
        /// <summary>
        /// Every page handler follows the same pattern. It uses the menu image from the image
        /// folder if one exists, or the packaged resource otherwise. It then closes the other four
        /// pages and opens its own. The background grid is visible only for the system-monitor and
        /// basic pages.
        /// </summary>
        private void RBTN_SYS_Checked(object sender, RoutedEventArgs e)
        {
            BitmapImage bitmapImage = new BitmapImage();
            string imagePath = CC_Path + @"\image\PSM.png";
            // BitmapImage takes UriSource only between BeginInit and EndInit, and loading starts
            // at EndInit.
            bitmapImage.BeginInit();
            if (File.Exists(imagePath))
                bitmapImage.UriSource = new Uri(imagePath, UriKind.RelativeOrAbsolute);
            else
                bitmapImage.UriSource = new Uri("Image/main/ic_system_monitor.png", UriKind.Relative);
            bitmapImage.EndInit();
            Image_main_menu.Source = bitmapImage;

            page_basic_setting.Close_UI();
            page_extra_setting.Close_UI();
            page_led_device.Close_UI();
            page_flexikey.Close_UI();

            page_system_monitor.Open_UI();
            grid_backgroundImage.Visibility = Visibility.Visible;
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }


        /// <summary>
        /// Uses PLED.png as the override image and shows the LED page with the background grid
        /// hidden.
        /// </summary>
        private void RBTN_LED_Checked(object sender, RoutedEventArgs e)
        {
            BitmapImage bitmapImage = new BitmapImage();
            string imagePath = CC_Path + @"\image\PLED.png";
            bitmapImage.BeginInit();
            if (File.Exists(imagePath))
                bitmapImage.UriSource = new Uri(imagePath, UriKind.RelativeOrAbsolute);
            else
                bitmapImage.UriSource = new Uri("Image/main/ic_led_device.png", UriKind.Relative);
            bitmapImage.EndInit();
            Image_main_menu.Source = bitmapImage;

            page_system_monitor.Close_UI();
            page_basic_setting.Close_UI();
            page_extra_setting.Close_UI();
            page_flexikey.Close_UI();

            page_led_device.Open_UI();
            grid_backgroundImage.Visibility = Visibility.Hidden;

            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Uses PES.png as the override image and shows the extra-settings page with the background
        /// grid hidden.
        /// </summary>
        private void RBTN_Extra_Checked(object sender, RoutedEventArgs e)
        {
            BitmapImage bitmapImage = new BitmapImage();
            string imagePath = CC_Path + @"\image\PES.png";
            bitmapImage.BeginInit();
            if (File.Exists(imagePath))
                bitmapImage.UriSource = new Uri(imagePath, UriKind.RelativeOrAbsolute);
            else
                bitmapImage.UriSource = new Uri("Image/main/ic_extra_setting.png", UriKind.Relative);
            bitmapImage.EndInit();
            Image_main_menu.Source = bitmapImage;

            page_system_monitor.Close_UI();
            page_basic_setting.Close_UI();
            page_led_device.Close_UI();
            page_flexikey.Close_UI();

            page_extra_setting.Open_UI();
            grid_backgroundImage.Visibility = Visibility.Hidden;

            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Uses PFK.png as the override image and shows the Flexikey page with the background grid
        /// hidden.
        /// </summary>
        private void RBTN_FlexiKey_Checked(object sender, RoutedEventArgs e)
        {
            BitmapImage bitmapImage = new BitmapImage();
            string imagePath = CC_Path + @"\image\PFK.png";
            bitmapImage.BeginInit();
            if (File.Exists(imagePath))
                bitmapImage.UriSource = new Uri(imagePath, UriKind.RelativeOrAbsolute);
            else
                bitmapImage.UriSource = new Uri("Image/main/ic_flexikey.png", UriKind.Relative);
            bitmapImage.EndInit();
            Image_main_menu.Source = bitmapImage;

            page_system_monitor.Close_UI();
            page_basic_setting.Close_UI();
            page_extra_setting.Close_UI();
            page_led_device.Close_UI();

            page_flexikey.Open_UI();
            grid_backgroundImage.Visibility = Visibility.Hidden;

            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Uses PBS.png as the override image and shows the basic page with the background grid
        /// visible.
        /// </summary>
        private void RBTN_Basic_Checked(object sender, RoutedEventArgs e)
        {
            BitmapImage bitmapImage = new BitmapImage();
            string imagePath = CC_Path + @"\image\PBS.png";
            bitmapImage.BeginInit();
            if (File.Exists(imagePath))
                bitmapImage.UriSource = new Uri(imagePath, UriKind.RelativeOrAbsolute);
            else
                bitmapImage.UriSource = new Uri("Image/main/ic_basic_setting.png", UriKind.Relative);
            bitmapImage.EndInit();
            Image_main_menu.Source = bitmapImage;

            page_system_monitor.Close_UI();
            page_extra_setting.Close_UI();
            page_led_device.Close_UI();
            page_flexikey.Close_UI();

            page_basic_setting.Open_UI();
            grid_backgroundImage.Visibility = Visibility.Visible;

            GC.Collect();
            GC.WaitForPendingFinalizers();
        }
        #endregion

        /// <summary>
        /// Also runs after BTN_close_Click. InvokeShutdown ends this thread's message loop, which
        /// stops the main UI.
        /// </summary>
        private void window_Closed(object sender, EventArgs e)
        {
            Global.garnelia_msg.SendToHKTray(272); //HotKeyGUI 

            // stop app
            this.Dispatcher.InvokeShutdown();
        }
    }
}
