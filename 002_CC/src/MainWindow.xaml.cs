/*
 * Drives the main window of a settings application. While a splash window runs on its own STA
 * thread, the window creates the shared helpers in Global, sizes itself from the primary screen
 * and values saved in the registry, and then shows either a lone battery page or a tabbed set of
 * pages; which tabs appear depends on registry and INI support flags. Radio buttons switch tabs by
 * closing every other page and opening one. A WndProc hook copies WM_COPYDATA payloads and hands
 * them to worker threads, which either store keyboard LED colors in Global or turn a four-byte
 * record into an event code that Update_Event applies to page controls on the dispatcher.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Linq;
using Microsoft.Win32;
using System.Threading;
using System.ServiceProcess;
using System.Runtime.InteropServices;
using System.IO;
using System.Diagnostics;
using System.Windows.Threading;
using System.Management;
using System.Windows.Media.Animation;
using System.Windows.Interop;
using System.Drawing;
using System.Media;

using System.CodeDom.Compiler;
using Control = System.Windows.Controls.Control;
using MessageBox = System.Windows.MessageBox;
using Panel = System.Windows.Controls.Panel;
using Image = System.Windows.Controls.Image;
using CC;

namespace CC
{
    /// <summary>
    /// MainWindow.xaml 的互動邏輯
    /// </summary>
    public partial class MainWindow : Window
    {

      private DispatcherTimer SystemMonitor_timer = new DispatcherTimer();
      /// <summary>
      /// Splash window. ThreadStartingPoint replaces this instance with one created on the splash
      /// thread, and Window_Loaded closes whatever instance the field holds through
      /// CloseWindowSafe.
      /// </summary>
      loading loadingWindwos = new loading();
      /// <summary>
      /// Polls for the XTU3SERVICE service. Only Init_Main_UI starts it, and only when the system
      /// monitor page is supported; its own tick stops it once the service is running.
      /// </summary>
      private DispatcherTimer CheckXTUService = new DispatcherTimer();
        
        public MainWindow()
        {
            InitializeComponent();

            // The splash gets its own STA thread and dispatcher, so it can keep rendering while
            // this window's Loaded handler does its setup on the UI thread.
            Thread thread = new Thread(ThreadStartingPoint);
            thread.SetApartmentState(ApartmentState.STA);
            thread.IsBackground = true;//當窗口關閉，值接關閉後台的回圈程序
            thread.Start();
       }

        private void ThreadStartingPoint()
        {
           // A WPF window must be created and shown on an STA thread that runs a dispatcher.
           // Dispatcher.Run blocks here and pumps the splash's messages until that dispatcher
           // shuts down or the background thread ends with the process.
           loadingWindwos = new loading();
           loadingWindwos.Show();
           System.Windows.Threading.Dispatcher.Run();
        }
        /// <summary>
        /// A window may only be touched from the thread that owns it. A call from any other thread
        /// is therefore sent to the owner's dispatcher, and Invoke waits until Close has run there.
        /// </summary>
        private void CloseWindowSafe(Window w)
        {
           if (w.Dispatcher.CheckAccess())
           {
               w.Close();
           }
           else
           {
               w.Dispatcher.Invoke(DispatcherPriority.Normal, new ThreadStart(w.Close));
           }
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // The window stays hidden during setup; window_ContentRendered makes it visible once
            // the chosen layout is ready.
            this.Visibility = Visibility.Hidden;
            // The registry and INI helpers are created first because every later step reads
            // through them, including the sizing in window_ContentRendered.
            Global.RW_REG = new RWReg();
            Global.RW_ini = new RWIni();

            string registryPath = @"Software\ControlCenter2.0\UI";

            // CreateSubKey opens a key that already exists, so these calls only make sure both
            // keys are present under HKEY_CURRENT_USER before anything reads them.
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey(registryPath);
            registryPath = @"Software\ControlCenter2.0\LED\PKB";
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey(registryPath);
            // CC_Path must be set before LoadCustomIcon and the tab handlers run, because they
            // build image paths from it.
            CC_Path = System.Windows.Forms.Application.StartupPath;
            page_extra_setting.Update_Skin_color();

            // The translator must exist before LoadMultiLang reads the tab captions from it.
            Global.MultiLang = new language();
            LoadMultiLang();           
            LoadCustomIcon();

            Global.support_bit = new Support_BIT();
            Global.garnelia_msg = new Garnelia_MSG();
            Global.support_bit.Init_WMI();

            // Setup is finished, so the splash is closed on its own thread.
            CloseWindowSafe(loadingWindwos);
        }

      private void window_ContentRendered(object sender, EventArgs e)
      {
        // Sizing reads the saved size from Global.RW_REG, so Window_Loaded must already have
        // created it.
        Load_windowStyle();

        // An OEM customer value of "10" replaces the tabbed UI with the battery refresh page
        // alone. The menu and the other pages are hidden, the alternate title style is shown and
        // title dragging is turned off. Any other value runs the full Init_Main_UI.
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
          title_move.IsEnabled = false;
          this.Visibility = Visibility.Visible;
        }
        else
        {
          this.Visibility = Visibility.Visible;
          Init_Main_UI();
        }
      
        // Notifies the tray process through Global.garnelia_msg. The close paths send 272 through
        // the same call.
        Global.garnelia_msg.SendToHKTray(271);
        this.Topmost = false;
      }

        #region UI setting

        /// <summary>
        /// Design size of the window, measured on a 2560 by 1440 reference screen. Load_windowStyle
        /// scales it to the real primary screen, which gives 75 percent of the screen in each
        /// direction.
        /// </summary>
        private double _dbRawWidth = 1920.0D;
        private double _dbRawHeight = 1080.0D;

        /// <summary>
        /// Scaled maximum size. Load_windowStyle replaces these defaults; WindowFitSize and the
        /// title drag check then reuse the results.
        /// </summary>
        double maxW = 1920.0D;
        double maxH = 1080.0D;

       private void LoadMultiLang()
       {
          RBTN_SYS.Content = Global.MultiLang.Translation("_SystemMonitor");
          RBTN_Basic.Content = Global.MultiLang.Translation("_BasicSetting");
          RBTN_LED.Content = Global.MultiLang.Translation("_LEDDevice");
          RBTN_Extra.Content = Global.MultiLang.Translation("_ExtraSetting");
       }

        private string CC_Path = "";

        /// <summary>
        /// An image named logo.png or title.png in the image folder beside the executable replaces
        /// the matching header image. When a file is absent, that control's existing source is left
        /// unchanged.
        /// </summary>
        private void LoadCustomIcon()
        {
            string img = CC_Path + "\\image\\logo.png";
            if (System.IO.File.Exists(img))
            {
                BitmapImage bi = new BitmapImage();
                bi.BeginInit();
                bi.UriSource = new Uri(img, UriKind.RelativeOrAbsolute);
                bi.EndInit();
                Image_logo.Source = bi;
            }

            
            img = CC_Path + "\\image\\title.png";
            if (System.IO.File.Exists(img))
            {
                BitmapImage bi_title = new BitmapImage();
                bi_title.BeginInit();
                bi_title.UriSource = new Uri(img, UriKind.RelativeOrAbsolute);
                bi_title.EndInit();
                Image_title.Source = bi_title;
            }
        }

        #endregion    


        #region [Init Function]========================================================================

        /// <summary>
        /// Set only inside the system monitor branch of Init_Main_UI. The flexikey page can
        /// therefore appear only when the system monitor page is supported and the OEM INI enables
        /// it.
        /// </summary>
        private bool Support_Page_Flexikey = false;

      private void Init_Main_UI()
      {

         // The basic and extra pages are always initialized. The system monitor, LED and flexikey
         // pages are initialized only when supported; otherwise their menu entries are removed and
         // their containers emptied, so they cannot be reached.
         page_basic_setting.Init();
         page_extra_setting.Init();


         if (Global.RW_REG.Support_Page_SystemMonitor() == 1)
         {
            // Checking the radio button raises RBTN_SYS_Checked, which opens this page as the
            // first tab.
            RBTN_SYS.IsChecked = true;
            page_system_monitor.Init_SystemMonitor_UI();

            if (Global.RW_ini.Read_OEM("ControlCenter", "SupportFlexikey") == "1")
               Support_Page_Flexikey = true;           

            // The first tick comes after 1 ms. The tick handler then sets the interval to one
            // second for every later poll.
            CheckXTUService.Interval = TimeSpan.FromMilliseconds(1);
            CheckXTUService.Tick += CheckXTUService_Tick;
            CheckXTUService.Start();
         }
         else
         {
            SP_menu.Children.Remove(SP_RBTN_SYS);
            SP_page_system_monitor.Children.Clear();
            // Without the system monitor page, basic settings becomes the first tab.
            RBTN_Basic.IsChecked = true;
         }

         if (Global.RW_REG.Support_Page_LEDDevice() == 1)
         {
            page_led_device.Init_UI();
         }
         else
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

         // Application.Current.Properties must hold a StartUpPage value, because ToString is
         // called on it without a null check. A value of "3" opens the LED tab and "5" opens the
         // extra tab; any other value keeps the tab chosen above.
         switch (System.Windows.Application.Current.Properties["StartUpPage"].ToString())
         {
            case "3":
               RBTN_LED.IsChecked = true;
               break;
            case "5":
               RBTN_Extra.IsChecked = true;
               break;
         }

         // After the pages are built, a full collection runs and waits for pending finalizers. The
         // tab handlers repeat this after every switch.
         Thread.Sleep(1);
         GC.Collect();
         GC.WaitForPendingFinalizers();
      }
      #endregion 
      #region [Control button setting area]===================================================================================
      private void BTN_close_Click(object sender, RoutedEventArgs e)
        {
          Global.garnelia_msg.SendToHKTray(272);
          this.Close();
        }

        private void BTN_min_Click(object sender, RoutedEventArgs e)
        {
            this.WindowState = System.Windows.WindowState.Minimized;
        }

        private void Check_FullSrceen_Click(object sender, RoutedEventArgs e)
        {
            // WPF toggles the check box before raising Click, so a checked state here means the
            // user asked for full screen.
            if (Check_FullSrceen.IsChecked == true)
                WindowFullSrceen();
            else
                WindowFitSize();
        }

        #endregion

        #region [Window Style=============================================================================]
        /// <summary>
        /// The scale factors compare the 2560 by 1440 reference with the primary screen. On a 1920
        /// by 1080 screen both rates are 1.333, so maxW = round(1920 / 1.333) = 1440 and maxH =
        /// round(1080 / 1.333) = 810. The title viewbox then becomes 375 by 57.75, and the minimum
        /// height becomes 257.75.
        /// </summary>
        private void Load_windowStyle()
        {
            double maxScreenW = SystemParameters.PrimaryScreenWidth;
            double maxScreenH = SystemParameters.PrimaryScreenHeight;
            float dbgWidthRate;
            float dbgHeightRate;

            dbgWidthRate = 2560.0F / (float)maxScreenW;
            dbgHeightRate = 1440.0F / (float)maxScreenH;

            maxW = Math.Round(_dbRawWidth / dbgWidthRate, 0);
            maxH = Math.Round(_dbRawHeight / dbgHeightRate, 0);

            this.MaxWidth = maxW;
            this.MaxHeight = maxH;

            VB_main.Width = this.MaxWidth;
            VB_main.Height = this.MaxHeight;


            // A saved width of 0 means no size has been stored yet. The window then opens at its
            // maximum and saves that size; otherwise the saved width and height are restored.
            if (Global.RW_REG.window_Width == 0)
            {
                this.Width = this.MaxWidth;
                this.Height = this.MaxHeight;
                Global.RW_REG.window_Width = (int)this.Width;
                Global.RW_REG.window_Height = (int)this.Height;
            }
           else
            {
                this.Width = (double)Global.RW_REG.window_Width;
                this.Height = (double)Global.RW_REG.window_Height;
            }

            VB_Style.Width = 500 / dbgWidthRate;
            VB_Style.Height = 77 / dbgHeightRate;
            this.MinWidth = VB_Style.Width;
            this.MinHeight = VB_Style.Height + 200;

            Check_FullSrceen.IsChecked = false;
            // In saved full-screen mode the size limits are lifted, and Width and Height are set
            // to NaN so the maximized window and the VB_main viewbox take their size from the
            // screen.
            if (Global.RW_REG.window_FullSrceen == 1)
            {
                this.MaxWidth = Double.PositiveInfinity;
                this.MaxHeight = Double.PositiveInfinity;
                this.Width = System.Double.NaN;
                this.Height = System.Double.NaN;
                this.WindowState = System.Windows.WindowState.Maximized;

                Check_FullSrceen.IsChecked = true;
                VB_main.Width = this.Width;
                VB_main.Height = this.Height;
            }

            // Centers the window on the primary screen from its current Width and Height.
            window.Left = (double)((maxScreenW - this.Width) / 2);
            window.Top = (double)((maxScreenH - this.Height) / 2);

        }

        /// <summary>
        /// Leaves full-screen mode by returning to the Normal state, reapplying the maxW and maxH
        /// limits from Load_windowStyle (so that method must have run first) and restoring the
        /// width and height saved in Global.RW_REG.
        /// </summary>
        private void WindowFitSize()
        {
            double maxScreenW = SystemParameters.PrimaryScreenWidth;
            double maxScreenH = SystemParameters.PrimaryScreenHeight;
            float dbgWidthRate;
            float dbgHeightRate;

            dbgWidthRate = 2560.0F / (float)maxScreenW;
            dbgHeightRate = 1440.0F / (float)maxScreenH;

            this.WindowState = System.Windows.WindowState.Normal;
            this.MaxWidth = maxW;
            this.MaxHeight = maxH;

            VB_main.Width = this.MaxWidth;
            VB_main.Height = this.MaxHeight;


            this.Width = (double)Global.RW_REG.window_Width;
            this.Height = (double)Global.RW_REG.window_Height;

            VB_Style.Width = 500 / dbgWidthRate;
            VB_Style.Height = 77 / dbgHeightRate;
            this.MinWidth = VB_Style.Width;
            this.MinHeight = VB_Style.Height + 200;

            Check_FullSrceen.IsChecked = false;

            // Clearing the saved flag makes the next start, in Load_windowStyle, open at the
            // fitted size.
            Global.RW_REG.window_FullSrceen = 0;
        }

        /// <summary>
        /// The window is hidden during the switch from Normal to Maximized and shown again
        /// afterwards. The size limits are lifted before maximizing so the maximized window is not
        /// capped at maxW by maxH. Setting Maximized also raises window_StateChanged, which writes
        /// the same flag.
        /// </summary>
        private void WindowFullSrceen()
        {

            this.Visibility = Visibility.Hidden;
            this.WindowState = WindowState.Normal;
            this.MaxWidth = Double.PositiveInfinity;
            this.MaxHeight = Double.PositiveInfinity;
            this.WindowState = System.Windows.WindowState.Maximized;

            this.Visibility = Visibility.Visible;
            VB_main.Width = System.Double.NaN;
            VB_main.Height = System.Double.NaN;
            Check_FullSrceen.IsChecked = true;
            Global.RW_REG.window_FullSrceen = 1;
        }

        private void window_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            // Outside full-screen mode, reaching the Maximized state is turned into full-screen
            // mode. Any other resize saves the new size to Global.RW_REG, truncated to whole
            // units, and WindowFitSize later restores it from there.
            if (Check_FullSrceen.IsChecked != true)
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

        private void window_StateChanged(object sender, EventArgs e)
        {
            // Keeps the saved full-screen flag in step with the window state, so a restore from
            // maximized clears it as well.
            if (this.WindowState == System.Windows.WindowState.Maximized)
                Global.RW_REG.window_FullSrceen = 1;
            else
                Global.RW_REG.window_FullSrceen = 0;

        }

        private void title_move_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            //from fullscrcen to fixed width and height
            if (this.Width >= (maxW-1))
            {
                this.Width -= 0.5;
                this.Height -= 0.5;
            }

            // DragMove must be called while the left button is down, which is why it sits in this
            // button-down handler.
            this.DragMove();
            
        }

        private void title_move_MouseMove(object sender, MouseEventArgs e)
        {
            //from fullscrcen to fixed width and height

            if ((e.LeftButton == MouseButtonState.Pressed) && (this.WindowState == System.Windows.WindowState.Maximized))
            {
                WindowFitSize();
            }
        }

        #endregion

        #region Switch tab

        /// <summary>
        /// Every tab handler follows one pattern. It loads a header image from the image folder
        /// beside the executable if the file exists, otherwise from the bundled resource. It then
        /// calls Close_UI on every other page and Open_UI on the chosen one. The background grid is
        /// shown only for the system monitor and basic tabs.
        /// </summary>
        private void RBTN_SYS_Checked(object sender, RoutedEventArgs e)
        {
            BitmapImage Img = new BitmapImage();
            string imageFile = CC_Path + "\\image\\PSM.png";
            Img.BeginInit();
            if (System.IO.File.Exists(imageFile))
                Img.UriSource = new Uri(imageFile, UriKind.RelativeOrAbsolute);
            else
                Img.UriSource = new Uri("Image/main/ic_system_monitor.png", UriKind.Relative);
            Img.EndInit();
            Image_main_menu.Source = Img;

            page_basic_setting.Close_UI();
            page_extra_setting.Close_UI();
            page_led_device.Close_UI();          
            page_flexikey.Close_UI();
            page_system_monitor.Open_UI();
            grid_backgroundImage.Visibility = Visibility.Visible;
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        private void RBTN_LED_Checked(object sender, RoutedEventArgs e)
        {
            BitmapImage Img = new BitmapImage();
            string imageFile = CC_Path + "\\image\\PLED.png";
            Img.BeginInit();
            if (System.IO.File.Exists(imageFile))
                Img.UriSource = new Uri(imageFile, UriKind.RelativeOrAbsolute);
            else
                Img.UriSource = new Uri("Image/main/ic_led_device.png", UriKind.Relative);
            Img.EndInit();
            Image_main_menu.Source = Img;

            page_system_monitor.Close_UI();
            page_basic_setting.Close_UI();
            page_extra_setting.Close_UI();            
            page_flexikey.Close_UI();

            page_led_device.Open_UI();
            grid_backgroundImage.Visibility = Visibility.Hidden;
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        private void RBTN_Extra_Checked(object sender, RoutedEventArgs e)
        {
          BitmapImage Img = new BitmapImage();
          string imageFile = CC_Path + "\\image\\PES.png";
          Img.BeginInit();
          if (System.IO.File.Exists(imageFile))
            Img.UriSource = new Uri(imageFile, UriKind.RelativeOrAbsolute);
          else
            Img.UriSource = new Uri("Image/main/ic_extra_setting.png", UriKind.Relative);
          Img.EndInit();
          Image_main_menu.Source = Img;

          page_system_monitor.Close_UI();
          page_basic_setting.Close_UI();
          page_led_device.Close_UI();
          page_flexikey.Close_UI();
          page_extra_setting.Open_UI();

          grid_backgroundImage.Visibility = Visibility.Hidden;
          GC.Collect();
          GC.WaitForPendingFinalizers();
        }

        private void RBTN_FlexiKey_Checked(object sender, RoutedEventArgs e)
        {
          BitmapImage Img = new BitmapImage();
          string imageFile = CC_Path + "\\image\\PFK.png";
          Img.BeginInit();
          if (System.IO.File.Exists(imageFile))
            Img.UriSource = new Uri(imageFile, UriKind.RelativeOrAbsolute);
          else
            Img.UriSource = new Uri("Image/main/ic_flexikey.png", UriKind.Relative);
          Img.EndInit();
          Image_main_menu.Source = Img;

          page_system_monitor.Close_UI();
          page_basic_setting.Close_UI();
          page_extra_setting.Close_UI();
          page_led_device.Close_UI();
          page_flexikey.Open_UI();
          grid_backgroundImage.Visibility = Visibility.Hidden;
          GC.Collect();
          GC.WaitForPendingFinalizers();
        }
        private void RBTN_Basic_Checked(object sender, RoutedEventArgs e)
        {
          BitmapImage Img = new BitmapImage();
          string imageFile = CC_Path + "\\image\\PBS.png";
          Img.BeginInit();
          if (System.IO.File.Exists(imageFile))
            Img.UriSource = new Uri(imageFile, UriKind.RelativeOrAbsolute);
          else
            Img.UriSource = new Uri("Image/main/ic_basic_setting.png", UriKind.Relative);
          Img.EndInit();
          Image_main_menu.Source = Img;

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

        #region WMI defind
        /// <summary>
        /// The worker thread sets these under msgLock, from the message's wParam and
        /// COPYDATASTRUCT.dwData, just before ExecMessageCommand reads them, so they belong to the
        /// message being processed.
        /// </summary>
        int cc_WParam;
        private int Garnelia_WMI_Command;
        /// <summary>
        /// Serializes the worker threads started by WndProc, so the two fields above and
        /// ExecMessageCommand serve one message at a time.
        /// </summary>
        private readonly object msgLock = new object();
        /// <summary>
        /// Closing notifies the tray process with the same code as the close button, then shuts
        /// down this window's dispatcher, which ends the UI thread's message loop.
        /// </summary>
        private void window_Closed(object sender, EventArgs e)
        {
            Global.garnelia_msg.SendToHKTray(272);
            this.Dispatcher.InvokeShutdown();
        }

        /// <summary>
        /// Follows the Win32 COPYDATASTRUCT field order so Marshal.PtrToStructure can read the
        /// lParam of a WM_COPYDATA message. lpData is held as a 32-bit address, which RtlMoveMemory
        /// then reads from.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct COPYDATASTRUCT
        {
            public int dwData;
            public int cbData;
            public UInt32 lpData;
        }

        /// <summary>
        /// Variant in which lpData is marshalled as a pointer to an ANSI string.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct COPYDATASTRUCT1
        {
            public int dwData;
            public int cData;
            [MarshalAs(UnmanagedType.LPStr)]
            public string lpData;
        }
        [DllImport("user32.dll", EntryPoint = "RegisterWindowMessage", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern int RegisterWindowMessage(string lpString);

        /// <summary>
        /// Copies cbCopy bytes from the raw source address into the managed array.
        /// </summary>
        [DllImport("kernel32.dll", EntryPoint = "RtlMoveMemory", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern bool RtlMoveMemory(byte[] byteArray, UInt32 lpvSource, int cbCopy);

        // 第二个参数和WM_COPYDATA后的参数应一致,第四个参数可以根据需要进行修改
        [DllImport("User32.dll", EntryPoint = "SendMessage")]
        private static extern int SendMessageData(int hWnd, int Msg, int wParam, ref COPYDATASTRUCT lParam);

        [DllImport("user32.dll", EntryPoint = "ShowWindow")]
        private static extern int ShowWindow(int hwnd, int command);

        [DllImport("user32.dll", EntryPoint = "FindWindow")]
        public static extern int FindWindow(string lpClassName, string lpWindowName);

        [DllImport("user32.dll", EntryPoint = "SetForegroundWindow")]
        public static extern IntPtr SetForegroundWindow(IntPtr hWnd);


        /// <summary>
        /// The window handle exists only from OnSourceInitialized onward, so this is the earliest
        /// point at which a message hook can be attached. Every message sent to the window then
        /// passes through WndProc.
        /// </summary>
        protected override void OnSourceInitialized(EventArgs e)//應用程序窗口初始化完成。
        {
            base.OnSourceInitialized(e);
            //引用System.Windows.Interop名称空间
            HwndSource m_HwndSource = PresentationSource.FromVisual(this) as HwndSource;
            //为ProcessWindowsMessage增加监听
            m_HwndSource.AddHook(WndProc);
        }

        private IntPtr WndProc(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled)
        {
            // ExecMessageCommand branches on the message's wParam when it runs on the worker
            // thread: 2 means hotkey data and 3 means the keyboard LED array.
            int msgWParam = wParam.ToInt32();
            // 0x4A is WM_COPYDATA. Its data block belongs to the sender and is valid only while
            // the message is being handled, so the bytes are copied into a managed array here, on
            // the UI thread, before any worker sees them.
            if (msg == 0x4A)
            {

                COPYDATASTRUCT cds = new COPYDATASTRUCT();
                cds = (COPYDATASTRUCT)Marshal.PtrToStructure(lParam, typeof(COPYDATASTRUCT));
                // Messages with no data or a null data pointer are dropped before any copy is
                // made.
                if (cds.cbData <= 0 || cds.lpData == 0)
                    return IntPtr.Zero;
                byte[] mydata = new byte[cds.cbData];
                int msgCommand = cds.dwData;

                RtlMoveMemory(mydata, cds.lpData, (int)cds.cbData);
                // Processing runs off the UI thread. Update_Event marshals every control change
                // back through the dispatcher. One worker at a time holds the lock, so each reads
                // its own message's wParam and command.
                Thread t2 = new Thread(() =>
                {
                    lock (msgLock)
                    {
                        cc_WParam = msgWParam;
                        Garnelia_WMI_Command = msgCommand;
                        ExecMessageCommand(mydata);
                    }
                });
                // WndProc returns without waiting for the worker, so the sender's SendMessage can
                // complete before the data is processed.
                t2.Start();
            }

            // handled is never set, so WPF passes every message, WM_COPYDATA included, on to its
            // default handling.
            return IntPtr.Zero;
        }
        void CheckXTUService_Tick(object sender, EventArgs e)
      {
         // Status throws InvalidOperationException if no service with this name exists, so the
         // tick checks that the service is installed first.
         ServiceController childService = new ServiceController();
         childService.ServiceName = "XTU3SERVICE";
         if (IsInstallXTU3SERVICE() && childService.Status == ServiceControllerStatus.Running)
         {
            // Stopping the timer before InitCPUXTU means the page initialization runs once, on the
            // first tick that finds the service running.
            CheckXTUService.Stop();
            page_system_monitor.InitCPUXTU();
         }
         // On every tick that does not stop the timer, this moves polling from the initial 1 ms to
         // once a second.
         CheckXTUService.Interval = TimeSpan.FromSeconds(1);
      }
      /// <summary>
      /// Compares every installed service's name with an exact, case-sensitive match and returns
      /// false when none matches.
      /// </summary>
      private bool IsInstallXTU3SERVICE()
      {
         string ServiceName = @"XTU3SERVICE";
         ServiceController[] services = ServiceController.GetServices();
         foreach (ServiceController sc in services)
         {
            if (sc.ServiceName == ServiceName)
            {
               return true;
            }
         }
         return false;
      }
      #endregion

      #region Thread  

      /// <summary>
      /// Runs on a WndProc worker thread while msgLock is held. With wParam 2, a payload of exactly
      /// four bytes is a hotkey event for Get_Hotkey_Info, five or more bytes go to ExecPackage,
      /// and fewer than four are ignored. With wParam 3, a payload of at least 33 bytes is a
      /// keyboard LED snapshot. Any other wParam is ignored.
      /// </summary>
      public void ExecMessageCommand(object data)
        {
            //注意！！傳入數據交給 ExecMessageCommand 接收時必須先做類型轉換
            byte[] cds = (byte[])data;
            if (cds == null)
                return;
            if (cc_WParam == 2)
            {
                if(cds.Length < 5)
                {
                    if (cds.Length >= 4)
                        Get_Hotkey_Info(Garnelia_WMI_Command, cds);
                }
                else
                    ExecPackage(cds);
            }
            else if (cc_WParam == 3)
            {
                if (cds.Length < 33)
                    return;
                // The whole array replaces Global.kled_kb_array, and the values are copied out of
                // it on this worker thread, not through the dispatcher. Bytes 1 to 18 are six RGB
                // triples for left, middle, right, touch pad, logo and light bar. Bytes 19 to 28
                // are single-byte settings, and bytes 30 to 32 are the color for all zones.
                Global.kled_kb_array = cds;

                Global.kb_color.all = System.Windows.Media.Color.FromRgb(Global.kled_kb_array[30],
                     Global.kled_kb_array[31],
                     Global.kled_kb_array[32]);

                Global.kb_color.left = System.Windows.Media.Color.FromRgb(Global.kled_kb_array[1],
                     Global.kled_kb_array[2],
                     Global.kled_kb_array[3]);

                Global.kb_color.mid = System.Windows.Media.Color.FromRgb(Global.kled_kb_array[4],
                     Global.kled_kb_array[5],
                     Global.kled_kb_array[6]);

                Global.kb_color.right = System.Windows.Media.Color.FromRgb(Global.kled_kb_array[7],
                     Global.kled_kb_array[8],
                     Global.kled_kb_array[9]);

                Global.kb_color.TP = System.Windows.Media.Color.FromRgb(Global.kled_kb_array[10],
                     Global.kled_kb_array[11],
                     Global.kled_kb_array[12]);

                Global.kb_color.LOGO = System.Windows.Media.Color.FromRgb(Global.kled_kb_array[13],
                     Global.kled_kb_array[14],
                     Global.kled_kb_array[15]);

                Global.kb_color.LightBar = System.Windows.Media.Color.FromRgb(Global.kled_kb_array[16],
                     Global.kled_kb_array[17],
                     Global.kled_kb_array[18]);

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

        }
        public void ExecPackage(object data)
        {
            this.Dispatcher.BeginInvoke(new Action(() => //GUI主線程更新
            {
                byte[] cds = (byte[])data;
                for (int i = 0; i < cds.Length; i++)
                {
                }
            }));

        }
        /// <summary>
        /// Builds an event code from the command number in the high byte and the payload's first
        /// byte in the low byte, and passes bytes 1 to 3 as values. For command 1 with payload 03
        /// 01 00 00, the code is (1 &lt;&lt; 8) | 3 = 0x0103, the touch pad case, with value1 = 1.
        /// The payload must hold at least four bytes, which ExecMessageCommand checks.
        /// </summary>
        private void Get_Hotkey_Info(int FuncNumber, object FuncData)
        {
            byte[] FuncDataIndex = (byte[])FuncData;
            int event_Case_index = (FuncNumber << 8) | FuncDataIndex[0];
            Update_Event(event_Case_index,FuncDataIndex[1], FuncDataIndex[2], FuncDataIndex[3]);
        }

        /// <summary>
        /// BeginInvoke queues the switch on the UI thread and returns at once, so the worker leaves
        /// msgLock before any control changes. Each case runs later with the values captured here,
        /// and codes with no case fall to default and do nothing.
        /// </summary>
        private void Update_Event(int case_index, byte value1, byte value2, byte value3)
        {
         this.Dispatcher.BeginInvoke(new Action(() => //GUI主線程更新
         {
            switch (case_index)
            {
               case 0x0103://Touch pad event
                  {
                     // Switch-like cases store the new state in Global.RW_REG where a property
                     // exists and set the matching checkbox; a value1 of 1 means on and any other
                     // value means off.
                     Global.RW_REG.TouchPad = value1;
                     page_basic_setting.UIUpdateTPStatus((value1 == 1) ? true : false);

                     break;
                  }
               case 0x0104:
                  {

                     Global.RW_REG.CCD = value1;
                     page_basic_setting.CB_Camera.IsChecked = (value1 == 1) ? true : false;
                     break;
                  }
               case 0x0105:
                  {
                     Global.RW_REG.AirplaneMode = value1;
                     page_basic_setting.CB_airplane.IsChecked = (value1 == 1) ? true : false;
                     break;
                  }
               case 0x0106:
                  {
                     page_flexikey.Flexikey_Disable_Enable();
                     break;
                  }
               case 0x0107:
                  {
                     page_basic_setting.CB_caps_lock.IsChecked = (value1 == 1) ? true : false;
                     break;
                  }
               case 0x0108:
                  {
                     page_basic_setting.CB_scroll_lock.IsChecked = (value1 == 1) ? true : false;
                     break;
                  }
               case 0x0109:
                  {
                     page_basic_setting.CB_num_lock.IsChecked = (value1 == 1) ? true : false;
                     break;
                  }
               case 0x010a:

                  // The fan controls live on the system monitor page when it is supported and on
                  // the basic page otherwise, because Init_Main_UI empties the monitor page's
                  // container when it is not. On the monitor page, value1 0, 1, 5 and 6 select a
                  // mode, and 0 also reloads the auto offset from Global.RW_REG. On the basic
                  // page, 0 and 2 both mean auto and 1 means max. Other values change nothing.
                  if (Global.RW_REG.Support_Page_SystemMonitor() == 1)
                  {
                     switch (value1)
                     {
                        case 0:
                           {
                              page_system_monitor.RB_FAN_auto.IsChecked = true;
                              page_system_monitor.slider_FAN_AutoOffset.Value = (double)Global.RW_REG.FanOffset();
                              break;
                           }
                        case 1:
                           {
                              page_system_monitor.RB_FAN_max.IsChecked = true;
                              break;
                           }
                        case 5:
                           {
                              page_system_monitor.RB_FAN_Maxq.IsChecked = true;
                              break;
                           }
                        case 6:
                           {
                              page_system_monitor.RB_FAN_custom.IsChecked = true;
                              break;
                           }
                     }
                  }
                  else
                  {
                     switch (value1)
                     {
                        case 0:
                        case 2:
                        {
                           page_basic_setting.RB_Fan_Auto.IsChecked = true;
                              page_basic_setting.slider_FAN_AutoOffset.Value = (double)Global.RW_REG.FanOffset();

                              break;
                        }
                        case 1:
                        {
                           page_basic_setting.RB_Fan_Max.IsChecked = true;
                           break;
                              
                        }
                     }
                  }
                  break;
               case 0x010b:
                  // Refreshes the basic settings user control and the LED keyboard sleep timer
                  // together.
                  page_basic_setting.userControl.UpdateUI();
                  page_led_device.LoadKBSleepTimer();
                  break;

               case 0x010c:
                  page_battery_refresh.Update_Battery_Full_Status();
                  break;
               case 0x010d:
                  page_basic_setting.CB_Docking.IsChecked = (value1 == 1) ? true : false;
                  break;
               case 0x010e://Battery AC Adapter 
                  page_battery_refresh.ACOutEvent();
                  break;
               case 0x010f:
                  page_basic_setting.UpdateUI_ModeV2();
                  break;
               // Codes 0x0203, 0x0204 and 0x0206 all refresh the LED brightness from value1, while
               // 0x0205 refreshes the keyboard status instead.
               case 0x0203://LED IC Device 
                  page_led_device.UpdateBrightnessStatus(value1);
                  break;

               case 0x0205:
                  page_led_device.UpdateKbStatus(value1);
                  break;
               case 0x0206:
                  page_led_device.UpdateBrightnessStatus(value1);
                  break;
               case 0x0204:
                  page_led_device.UpdateBrightnessStatus(value1);
                  break;

               case 0x0240:
                  // Codes 0x0240 and 0x0241 re-enable both FA radio buttons before refreshing;
                  // 0x0242 and 0x0243 only refresh.
                  page_extra_setting.RB_FA_ON.IsEnabled = true;
                  page_extra_setting.RB_FA_OFF.IsEnabled = true;
                  page_extra_setting.Update_FA_IP();
                  break;
               case 0x0241:
                  page_extra_setting.RB_FA_ON.IsEnabled = true;
                  page_extra_setting.RB_FA_OFF.IsEnabled = true;
                  page_extra_setting.Update_FA_IP();
                  break;
               case 0x0242:
                  page_extra_setting.Update_FA_IP();
                  break;
               case 0x0243:
                  page_extra_setting.Update_FA_IP();
                  break;
               case 0x0244://OEM extra define
                  page_system_monitor.UpdateUI_GPUPOC();
                  break;

               default:
                  break;
            }

         }));
        }

      #endregion
    }
}
