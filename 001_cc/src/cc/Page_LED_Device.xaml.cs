/*
 * Drives a WPF page that sets keyboard, logo and light-bar lighting. Init_UI reads the keyboard
 * type from Global.RW_REG once, removes or hides controls to match it, and fills the colour and
 * sleep-timer combo boxes. Open_UI then refreshes brightness, sleep timer, colours and mode radios
 * each time the page is shown. User actions flow through Set_color and the effect, brightness and
 * sleep-timer handlers. These either write Global.kb_color and Global.kled_kb_array and call
 * SendArrayToHkeyTray, send a command through SendToHKTray, or, for per-key static colours, call
 * the native SetLEDStatus directly. Per-key layouts also let the user select key check boxes by
 * dragging a rectangle, using key bounds captured during init.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Management;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Media.Imaging;
using System.Windows.Shapes;
using System.Diagnostics;

namespace CC
{
    /// <summary>
    /// Page_LED_Device.xaml 的互動邏輯
    /// </summary>
    public partial class Page_LED_Device : UserControl
    {
        #region DLL
        /// <summary>
        /// Native per-key entry point. Init_UI calls it once for keyboard type 3, before any static
        /// key colour is written through SetLEDStatus, and ignores the returned pointer.
        /// </summary>
        [DllImport("perkey_api.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern IntPtr InitPerkeyIo();

        /// <summary>
        /// Takes a command byte and four data bytes. Perkey_SetStaticKeyRGB is the only caller on
        /// this page; it passes command 1, the key code, red, green and a scaled blue.
        /// </summary>
        [DllImport("perkey_api.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void SetLEDStatus(byte cmd, byte data0, byte data1,
                                        byte data2, byte data3);
        #endregion DLL
        #region variable
        /// <summary>
        /// Shortest sleep timeout, in seconds, allowed when hours and minutes are both zero. The
        /// combo handlers raise anything shorter to this value, and UpdateSleepSecCbo trims the
        /// seconds list so it starts here.
        /// </summary>
        private const int MIN_KB_SLEEP_TIME = 5;
        /// <summary>
        /// Seconds shown in the combos when the stored timeout is 7200 or more, because the hour
        /// combo only offers 0 and 1 and cannot express such a value.
        /// </summary>
        private const int DEFAULT_SLEEP_TIME = 30;

        /// <summary>
        /// Per-key brightness as sent to the tray, encoded as 0, 2, 4, 6 or 8 for UI levels 0 to 4.
        /// led_brightness_clicked first stores the raw level here, then overwrites it with the
        /// encoded value when the keyboard is per-key.
        /// </summary>
        private byte _Perkey_brightness = 0;
        /// <summary>
        /// Per-key speed index, normally 0 to 2, taken from the led_speed radios. Open_UI also
        /// assigns it from a remapped PerkeySpeed.
        /// </summary>
        private byte _Perkey_speed = 0;

        #region Keyboard Location
        /// <summary>
        /// Bounds of one visible key check box, in the coordinate space that the mouse handlers get
        /// from e.GetPosition(this). Because this is a struct, List.Contains and Remove in
        /// main_MouseMove match entries by comparing every field value, not by reference.
        /// </summary>
        private struct KeyBoardLocation
        {
            public string Name { get; set; }
            public double LeftPoint { get; set; }
            public double TopPoint { get; set; }
            public double RightPoint { get; set; }
            public double BottomPoint { get; set; }
        }
        #endregion Keyboard Location

        #region Keyboard Sleep Timer
        /// <summary>
        /// Caches the sleep timeout in seconds (Timer) and its on/off flag (TimerON, where 0 means
        /// off) read from Global.RW_REG. The page edits these copies as the user changes settings
        /// and sends the changes to the tray; only UpdateCurrentValue reloads them from the
        /// registry wrapper.
        /// </summary>
        private class KBSleepTimer
        {
            private int _kb_sleep_timer;
            private int _kb_sleep_timer_on;
            public int Timer
            {
                get
                {
                    return _kb_sleep_timer;
                }
                set
                {
                    _kb_sleep_timer = value;
                }
            }
            public int TimerON
            {
                get
                {
                    return _kb_sleep_timer_on;
                }
                set
                {
                    _kb_sleep_timer_on = value;
                }
            }

            public void UpdateCurrentValue()
            {
                Timer = Global.RW_REG.KBSleepTimer;
                TimerON = Global.RW_REG.KBSleepTimerOn;
            }
        }
        private KBSleepTimer kbsleeptimer = new KBSleepTimer();
        #endregion Keyboard Sleep Timer

        /// <summary>
        /// Keyboard type, read once in Init_UI; almost every branch on the page keys off it. Types
        /// 0, 1, 2, 3, 6 and 22 get their own setup, while types 4 and 5 reach Init_UI cases that
        /// do nothing.
        /// </summary>
        private int KBType = 0;
        /// <summary>
        /// Per-key layout variant, read from PerKey_Type only for type 3. A value of 1 makes
        /// Set_color also light keys a6 and a8 whenever the a5a9 box is selected.
        /// </summary>
        private int PerKeyType = 0;
        /// <summary>
        /// Set when one of the RGB combos gets keyboard focus, and cleared by every mouse-driven
        /// colour preview. txt_color_selectionChanged applies a colour only while this is set, so
        /// hovering over the picker or a swatch changes the combo text without lighting anything.
        /// </summary>
        private bool txt_color_isKeyboardFocus = false;
        /// <summary>
        /// Dashed selection rectangle. It is added to main on a per-key mouse down, resized on each
        /// move, and removed on button-up; the same instance is reused for every drag.
        /// </summary>
        private Rectangle myRect = new Rectangle();
        /// <summary>
        /// Bounds of every key visible after the layout was chosen. Init_UI builds this once, only
        /// for per-key keyboards, so for other types it stays empty and every hit test finds
        /// nothing.
        /// </summary>
        private List<KeyBoardLocation> kbl = new List<KeyBoardLocation>();
        /// <summary>
        /// Keys that lay inside the drag rectangle at the previous mouse move. Comparing against it
        /// lets main_MouseMove uncheck keys that have left the rectangle.
        /// </summary>
        private List<KeyBoardLocation> kbl_last_time = new List<KeyBoardLocation>();
        /// <summary>
        /// Keys that were already checked when a Ctrl-drag began. main_MouseMove never unchecks
        /// these, and button-up clears the list.
        /// </summary>
        private List<KeyBoardLocation> kbl_keep = new List<KeyBoardLocation>();
        /// <summary>
        /// Drag anchor and current corner, both relative to this control, which is the same space
        /// that kbl bounds use.
        /// </summary>
        private Point start_point, end_point;
        /// <summary>
        /// True from a per-key mouse down until the next button-up; main_MouseMove ignores any
        /// movement outside that window.
        /// </summary>
        private bool is_mouse_trigger = false;
        /// <summary>
        /// Gate for SleepTimerCustom_SelectionChanged: while it is false, programmatic changes to
        /// the hour, minute and second combos send nothing to the tray. SetUISleepTimer and
        /// UpdateSleepSecCbo clear it around their own changes and set it again afterwards.
        /// </summary>
        private bool sleep_timer_init = false;
        /// <summary>
        /// Set in Init_UI from RW_REG. When false, the boot-effect check box stays hidden, and
        /// Open_UI and the mode handlers leave it untouched.
        /// </summary>
        private bool _IsSupportSelectBootEffect = false;
        #endregion variable

        public Page_LED_Device()
        {
            InitializeComponent();
        }

        #region Basic Function
        /// <summary>
        /// Refreshes controls from stored state each time the page is shown. It relies on Init_UI
        /// having already set KBType, the combo item sources and _IsSupportSelectBootEffect, so
        /// Init_UI must run first.
        /// </summary>
        public void Open_UI()
        {
            main.Visibility = Visibility.Visible;

            #region Keyboard
            if (KBType != 0) // Keyboard or Perkey or KBWader or Bigball
            {
                // UpdateBrightnessStatus checks the matching brightness radio and decides whether
                // the colour grid starts enabled. UpdateSleepTimerUI then reselects the timer
                // combos, and sleep_timer_init is set afterwards so that later user edits are sent
                // to the tray.
                UpdateBrightnessStatus(Global.RW_REG.KBbrightness);
                UpdateSleepTimerUI();
                sleep_timer_init = true;

                if (KBType == 2 /*Keyboard*/)
                {
                    InitRgbStackPanel();
                }
                if (KBType == 3) // Perkey
                {
                    // Remaps the stored PerkeySpeed: x = 0 gives (0 + 2) % 3 + 1 = 3, 1 gives 1, 2
                    // gives 2 and 3 gives 3. The result replaces the _Perkey_speed value that
                    // UpdateBrightnessStatus assigned from PerkeySpeed a few lines earlier,
                    // without touching the speed radios.
                    Func<int, int> JudgePerKeySpeed = x => (x + 2) % 3 + 1;
                    _Perkey_brightness = (byte)Global.RW_REG.KBbrightness;
                    _Perkey_speed = (byte)JudgePerKeySpeed(Global.RW_REG.PerkeySpeed);
                    UpdateRGBText();
                }

                // Type 6 fills the combos with the left-zone colour and repaints the
                // whole-keyboard background from kb_color.all.
                if (KBType == 6)
                {
                    string r = Global.kb_color.left.R.ToString();
                    string g = Global.kb_color.left.G.ToString();
                    string b = Global.kb_color.left.B.ToString();
                    SetRGBText(r, g, b);
                    UpdateAllKBUI();
                }
            }
            #endregion Keyboard

            #region LOGO
            // The logo and light-bar swatches are repainted only when the hardware reports those
            // zones; otherwise Init_UI has already removed their radios.
            if (Global.support_bit.LOGO)
            {
                ShowLogoColor.Fill = new SolidColorBrush(Color.FromRgb(Global.kb_color.LOGO.R, Global.kb_color.LOGO.G, Global.kb_color.LOGO.B));
            }
            #endregion LOGO

            #region LightBar
            if (Global.support_bit.LightBar)
            {
                ShowLightBar.Fill = new SolidColorBrush(Color.FromRgb(Global.kb_color.LightBar.R, Global.kb_color.LightBar.G, Global.kb_color.LightBar.B));
            }
            #endregion LightBar

            #region Checkbox of Keyboard Effect When Boot OS
            if (_IsSupportSelectBootEffect)
            {
                // Any stored boot effect other than Disable ticks the box.
                if (Global.RW_REG.SelectBootEffect() != (int)KBSelectEffect.Disable)
                    ChkKBSelectBootEffect.IsChecked = true; 
                else
                    ChkKBSelectBootEffect.IsChecked = false;
            }

            #endregion Checkbox of Keyboard Effect When Boot OS
        }

        /// <summary>
        /// Hides the page, then forces a full garbage collection and blocks until pending
        /// finalizers have run.
        /// </summary>
        public void Close_UI()
        {
            main.Visibility = Visibility.Hidden;
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Shows, hides and retags key check boxes for layout index 0 to 3; any other value changes
        /// nothing. Each case touches only the boxes it lists and leaves the rest as they were. A
        /// box's Content is the key code Set_color sends and the name its colour is saved under, so
        /// changing Content changes both. GetAllKeyLocation must run after this, because it keeps
        /// only visible boxes.
        /// </summary>
        private void UpdateKBLayout(int value)
        {
            switch (value)
            {
                case 0:// default: US kb
                    {
                        checkBox_key_6d6f.Visibility = Visibility.Visible;
                        checkBox_key_6f.Visibility = Visibility.Hidden;
                        checkBox_key_6e.Visibility = Visibility.Hidden;
                        checkBox_key_ab.Visibility = Visibility.Visible;
                        checkBox_key_ab1.Visibility = Visibility.Hidden;
                        checkBox_key_aa.Tag = "Alt";
                        checkBox_key_4e4f.Visibility = Visibility.Visible;
                        checkBox_key_82.Visibility = Visibility.Hidden;
                        checkBox_key_a5.Visibility = Visibility.Hidden;
                        checkBox_key_80.Visibility = Visibility.Hidden;
                        checkBox_key_8082.Visibility = Visibility.Visible;
                        checkBox_key_8d8e.Tag = "US";
                        checkBox_key_6c.Tag = "US";
                        checkBox_key_8a_BR.Visibility = Visibility.Hidden;
                        break;
                    }
                // Layouts 1 and 3 replace the combined 6d6f box with 6f, the combined 4e4f box
                // with 82, and the combined 8082 box with a separate 80.
                case 1: // UK kb
                    {
                        checkBox_key_6d6f.Visibility = Visibility.Hidden;
                        checkBox_key_6f.Visibility = Visibility.Visible;
                        checkBox_key_4e4f.Visibility = Visibility.Hidden;
                        checkBox_key_82.Visibility = Visibility.Visible;
                        checkBox_key_a5.Visibility = Visibility.Hidden;
                        checkBox_key_80.Visibility = Visibility.Visible;
                        checkBox_key_8082.Visibility = Visibility.Hidden;
                        checkBox_key_8d8e.Tag = "UK";
                        checkBox_key_6c.Tag = "UK";
                        checkBox_key_6e.Tag = "UK";
                        checkBox_key_aa.Tag = "Alt Gr";
                        checkBox_key_8a_BR.Visibility = Visibility.Hidden;
                        break;
                    }
                // Layout 2 hides several combined boxes and renames 6e's Content to "6e". That
                // makes Set_color send key 0x6e and save the colour under "6e".
                case 2: // JB kb
                    {
                        checkBox_key_6d6f.Visibility = Visibility.Hidden;
                        checkBox_key_6f.Visibility = Visibility.Visible;
                        checkBox_key_a5a9.Visibility = Visibility.Hidden;
                        checkBox_key_a5.Visibility = Visibility.Visible;
                        checkBox_key_4e4f.Visibility = Visibility.Hidden;
                        checkBox_key_82.Visibility = Visibility.Hidden;
                        checkBox_key_2e2f.Visibility = Visibility.Hidden;
                        checkBox_key_8d8e.Visibility = Visibility.Hidden;
                        checkBox_key_80.Visibility = Visibility.Hidden;
                        checkBox_key_8082.Visibility = Visibility.Visible;
                        checkBox_key_8d8e.Tag = "US";
                        checkBox_key_20.Tag = "JB";
                        checkBox_key_2b.Tag = "JB";
                        checkBox_key_2d.Tag = "JB";
                        checkBox_key_2e.Tag = "JB";
                        checkBox_key_aa.Tag = "JB";
                        checkBox_key_ab.Tag = "Alt";
                        checkBox_key_4c.Tag = "JB";
                        checkBox_key_4d.Tag = "JB";
                        checkBox_key_6b.Tag = "JB";
                        checkBox_key_6c.Tag = "JB";
                        checkBox_key_6e.Tag = "JB";
                        checkBox_key_6e.Content = "6e";
                        checkBox_key_8d_JP.Tag = "JB";
                        checkBox_key_ac.Tag = "JB";
                        checkBox_key_8a_BR.Visibility = Visibility.Hidden;
                        break;
                    }
                // Layout 3 shows the 8a_BR box and separate 53 and 73 boxes in place of the
                // combined 5373.
                case 3: // BR kb
                    {
                        checkBox_key_6d6f.Visibility = Visibility.Hidden;
                        checkBox_key_6f.Visibility = Visibility.Visible;
                        checkBox_key_4e4f.Visibility = Visibility.Hidden;
                        checkBox_key_82.Visibility = Visibility.Visible;
                        checkBox_key_80.Visibility = Visibility.Visible;
                        checkBox_key_8082.Visibility = Visibility.Hidden;
                        checkBox_key_8d8e.Tag = "UK";
                        checkBox_key_aa.Tag = "Alt Gr";
                        checkBox_key_4c.Tag = "BR";
                        checkBox_key_4d.Tag = "BR";
                        checkBox_key_6b.Tag = "BR";
                        checkBox_key_6c.Tag = "BR";
                        checkBox_key_6e.Tag = "BR";
                        checkBox_key_8c.Tag = "BR";
                        checkBox_key_8a.Visibility = Visibility.Hidden;
                        checkBox_key_8d_BR.Tag = "BR";
                        checkBox_key_8e.Tag = "BR";
                        checkBox_key_6061.Tag = "BR";

                        checkBox_key_8a_BR.Visibility = Visibility.Visible;
                        checkBox_key_8a.Visibility = Visibility.Hidden;
                        checkBox_key_8b.Visibility = Visibility.Hidden;
                        checkBox_key_8c.Visibility = Visibility.Hidden;
                        checkBox_key_8d8e.Visibility = Visibility.Hidden;
                        checkBox_key_a5.Visibility = Visibility.Hidden;
                        checkBox_key_5373.Visibility = Visibility.Hidden;
                        checkBox_key_53.Visibility = Visibility.Visible;
                        checkBox_key_73.Visibility = Visibility.Visible;
                        break;
                    }
            }
        }
        /// <summary>
        /// One-time setup that depends on the keyboard type, and it must run before Open_UI.
        /// Removing a panel from SP_LED_Mode or KbBrightness_sp takes it out of the visual tree for
        /// the page's lifetime. Visibility and IsEnabled changes, by contrast, can be undone by
        /// later handlers.
        /// </summary>
        public void Init_UI()
        {
            KBType = Global.RW_REG.KBType();
            int language = Global.Flexikey_LED_Language;

            switch (KBType)
            {
                // Type 0 has no keyboard lighting: all three keyboard mode panels are removed,
                // leaving only the logo or light-bar radios if those zones exist.
                case 0:
                    {
                        SP_LED_Mode.Children.Remove(SP_RB_Keyboard_PerKey);
                        SP_LED_Mode.Children.Remove(SP_RB_Keyboard_RGB);
                        SP_LED_Mode.Children.Remove(SP_RB_Keyboard_White);
                        break;
                    }
                // Type 1 keeps only the white radio and hides the speed, effect and colour panels;
                // it keeps all six brightness levels.
                case 1:
                    {
                        Show_UI_KB_ALL(true);
                        Show_UI_Perkey(0);
                        SP_LED_Mode.Children.Remove(SP_RB_Keyboard_PerKey);
                        SP_LED_Mode.Children.Remove(SP_RB_Keyboard_RGB);
                        grid_LED_Speed.Visibility = Visibility.Hidden;
                        Canvas_Perkey_Effect.Visibility = Visibility.Hidden;
                        grid_color.Visibility = Visibility.Hidden;
                        RB_LEDMode_White.IsChecked = true;
                        UpdateKBLayout(language);
                        break;
                    }
                // Type 2 offers all, partial and effect modes and drops the fifth brightness level
                // with its background image. It then asks the tray to load the current keyboard
                // state and reads palette colours from the OEM ini.
                case 2:
                    {
                        Show_UI_Perkey(0);
                        Show_UI_KB_ALL(true);
                        RB_LEDMode_KB_ALL.IsChecked = true;
                        SP_LED_Mode.Children.Remove(SP_RB_Keyboard_PerKey);
                        SP_LED_Mode.Children.Remove(SP_RB_Keyboard_White);
                        KbBrightness_sp.Children.Remove(KbBrightnessLv5_sp);
                        Image_Page_LEDdevice_KB_Brightness_bg_brightness_png_4to5.Visibility = Visibility.Hidden;
                        UpdateKBLayout(language);
                        Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_KB4_LOAD);
                        Load_custom_Pallet_color();
                        break;
                    }
                // Type 3 (per-key) calls InitPerkeyIo before any SetLEDStatus use and takes its
                // layout from KB_language rather than Flexikey_LED_Language. Show_UI_Perkey runs
                // before the sleep-timer combos get their items further down. Any effect command
                // it sends therefore reaches SetSleepTimer while SelectedIndex is still -1, so no
                // timeout goes out yet.
                case 3:
                    {
                        PerKeyType = Global.RW_REG.PerKey_Type();
                        Show_UI_KB_ALL(false);
                        Show_UI_KB_Partial(false);
                        Show_UI_KB_Effect(false);
                        SP_LED_Mode.Children.Remove(SP_RB_Keyboard_RGB);
                        SP_LED_Mode.Children.Remove(SP_RB_Keyboard_White);
                        KbBrightness_sp.Children.Remove(KbBrightnessLv5_sp);
                        Image_Page_LEDdevice_KB_Brightness_bg_brightness_png_4to5.Visibility = Visibility.Hidden;
                        InitPerkeyIo();
                        int selection = Global.RW_REG.KB_language();
                        UpdateKBLayout(selection);

                        if (Global.RW_REG.Perkey_StaticStatus == 1)
                            Show_UI_Perkey(1);
                        else
                            Show_UI_Perkey(2);

                        Load_custom_Pallet_color();
                        break;
                    }
                // Type 6 uses a single whole-keyboard picker image and hides the mode rectangles.
                // The white radio becomes the colour mode, which Set_color treats like all-keys
                // mode.
                case 6:
                    {
                        Show_UI_KB_ALL(true);
                        Show_UI_Perkey(0);
                        SP_LED_Mode.Children.Remove(SP_RB_Keyboard_PerKey);
                        SP_LED_Mode.Children.Remove(SP_RB_Keyboard_RGB);
                        grid_LED_Speed.Visibility = Visibility.Hidden;
                        Canvas_Perkey_Effect.Visibility = Visibility.Hidden;
                        BTN_color_picker.IsEnabled = false;
                        RB_LEDMode_White.IsChecked = true;
                        KbBrightness_sp.Children.Remove(KbBrightnessLv5_sp);
                        Image_Page_LEDdevice_KB_Brightness_bg_brightness_png_4to5.Visibility = Visibility.Hidden;
                        grid_color_picker.Visibility = Visibility.Hidden;
                        grud_10_color_picker.Visibility = Visibility.Hidden;
                        grid_color_picker_Whole.Visibility = Visibility.Visible;
                        canvas_color__picker_text.Visibility = Visibility.Hidden;
                        ModeRectTop.Visibility = Visibility.Hidden;
                        ModeRect.Visibility = Visibility.Hidden;
                        ModeRectBottom.Visibility = Visibility.Hidden;
                        UpdateKBLayout(language);
                        RB_LEDMode_Perkey_Effect.IsChecked = false;
                        RB_LEDMode_White.IsChecked = true;
                        Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_KB4_LOAD);
                        break;
                    }
                // Type 22 sets up like type 1, but drops brightness level 5 and asks the tray to
                // load the keyboard state.
                case 22:
                    {
                        Show_UI_KB_ALL(true);
                        Show_UI_Perkey(0);
                        SP_LED_Mode.Children.Remove(SP_RB_Keyboard_PerKey);
                        SP_LED_Mode.Children.Remove(SP_RB_Keyboard_RGB);
                        grid_LED_Speed.Visibility = Visibility.Hidden;
                        Canvas_Perkey_Effect.Visibility = Visibility.Hidden;
                        grid_color.Visibility = Visibility.Hidden;
                        RB_LEDMode_White.IsChecked = true;
                        KbBrightness_sp.Children.Remove(KbBrightnessLv5_sp);
                        Image_Page_LEDdevice_KB_Brightness_bg_brightness_png_4to5.Visibility = Visibility.Hidden;
                        UpdateKBLayout(language);
                        Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_KB4_LOAD);
                        break;
                    }
                case 4:
                    {
                        break;
                    }
                case 5:
                    {
                        break;
                    }
            }

            // The logo and light-bar radios share SP_RB_Around_Device. Each missing zone removes
            // only its own radio, and the whole panel leaves the mode list only when neither zone
            // exists.
            if (Global.support_bit.LOGO)
                SP_RB_Around_Device.Visibility = Visibility.Visible;
            else
                SP_RB_Around_Device.Children.Remove(RB_LEDMode_LOGO);

            if (Global.support_bit.LightBar)
                SP_RB_Around_Device.Visibility = Visibility.Visible;
            else
                SP_RB_Around_Device.Children.Remove(RB_LEDMode_LightBar);

            if (!Global.support_bit.LOGO && !Global.support_bit.LightBar)
                SP_LED_Mode.Children.Remove(SP_RB_Around_Device);


            #region Checkbox of Keyboard Effect When Boot OS
            // For per-key static mode, Show_UI_Perkey(1) above has already checked
            // RB_LEDMode_Perkey_static, so the boot-effect box starts disabled in that mode. The
            // static and effect click handlers toggle it afterwards.
            _IsSupportSelectBootEffect = Global.RW_REG.SupportSelectBootEffect();
            if (_IsSupportSelectBootEffect)
            {
                ChkKBSelectBootEffect.Visibility = Visibility.Visible;
                if (RB_LEDMode_Perkey_static.IsChecked.HasValue && RB_LEDMode_Perkey_static.IsChecked.Value)
                {
                    ChkKBSelectBootEffect.IsEnabled = false;
                }
            }
            else
            {
                ChkKBSelectBootEffect.Visibility = Visibility.Hidden;
            }

            #endregion Checkbox of Keyboard Effect When Boot OS

            #region Keyboard Speed ComboBox Setting
            // The three RGB combos share one list of 0 to 255, so any selected value converts to a
            // byte in Set_color without overflow.
            List<int> RGB_Color_Value = new List<int>();
            for (int i = 0; i < 256; i++)   // for the text box of R G B color
                RGB_Color_Value.Add(i);
            txt_color_red.ItemsSource = RGB_Color_Value;
            txt_color_green.ItemsSource = RGB_Color_Value;
            txt_color_blue.ItemsSource = RGB_Color_Value;
            #endregion Keyboard Color Plane

            #region Keyboard Around Deivce
            // Key bounds are captured after UpdateKBLayout has run, so keys hidden for the chosen
            // layout never take part in mouse selection.
            if (KBType == 3) // Perkey
            {
                kbl = GetAllKeyLocation();
            }
            #endregion Keyboard Around Device

            #region Sleep Timer
            // Minutes and seconds offer 0 to 59 and hours 0 to 1, so the combos can express at
            // most 7199 seconds; this is why UpdateSleepStatus treats 7200 and above separately.
            // LoadKBSleepTimer runs only after these sources exist, because it selects items in
            // them.
            List<int> RGB_SSS_Value = new List<int>();
            for (int i = 0; i < 60; i++)
                RGB_SSS_Value.Add(i);
            SleepTimerSecCustom.ItemsSource = RGB_SSS_Value;
            SleepTimerMinCustom.ItemsSource = RGB_SSS_Value;
            RGB_SSS_Value = new List<int>();
            for (int i = 0; i < 2; i++)
                RGB_SSS_Value.Add(i);
            SleepTimerHourCustom.ItemsSource = RGB_SSS_Value;
            if (KBType != 0) // Keyboard or Perkey or KBWader or Bigball
            {
                LoadKBSleepTimer();
            }
            #endregion Sleep Timer

            LoadMultiLang();
        }
        /// <summary>
        /// Casts every child of canvas_kb to CheckBox, so any other element type there would throw.
        /// Each key's Canvas.Left and Top are shifted by canvas_KB_layout's margin; for example
        /// Left 40, Top 10, margin (100, 200) and size 30 by 30 give 140 to 170 by 210 to 240. An
        /// unset Canvas.Left reads as NaN, and NaN fails every comparison in the hit tests, so such
        /// a key can never be selected by mouse.
        /// </summary>
        private List<KeyBoardLocation> GetAllKeyLocation()
        {
            List<KeyBoardLocation> tmp = new List<KeyBoardLocation>();
            foreach (CheckBox checkbox_key in canvas_kb.Children)
            {
                if (checkbox_key.Visibility == Visibility.Visible)
                {
                    double grid_x = canvas_KB_layout.Margin.Left;
                    double grid_y = canvas_KB_layout.Margin.Top;
                    object leftObj = checkbox_key.GetValue(Canvas.LeftProperty);
                    object topObj = checkbox_key.GetValue(Canvas.TopProperty);

                    KeyBoardLocation key_temp = new KeyBoardLocation();
                    key_temp.Name = checkbox_key.Name;
                    key_temp.LeftPoint = ((double)leftObj) + grid_x;
                    key_temp.TopPoint = ((double)topObj) + grid_y;
                    key_temp.RightPoint = ((double)leftObj) + grid_x + checkbox_key.Width;
                    key_temp.BottomPoint = ((double)topObj) + grid_y + checkbox_key.Height;
                    tmp.Add(key_temp);
                }
            }
            return tmp;
        }
        /// <summary>
        /// Fills captions from Global.MultiLang. Several controls reuse another control's
        /// translated text, and the captions under the per-key effect radios are copied from their
        /// tooltips, so the tooltips must be set first. InitKeyboardEffect and the keyboard effect
        /// handlers also show tooltips as the mode label.
        /// </summary>
        private void LoadMultiLang()
        {
            T_LedMode.Text = Global.MultiLang.Translation("_LEDMode");
            RB_LEDMode_Perkey_static.Content = Global.MultiLang.Translation("_Keyboard");
            RB_LEDMode_Perkey_Effect.Content = Global.MultiLang.Translation("_KeyboardEffect");
            RB_LEDMode_KB_ALL.Content = Global.MultiLang.Translation("_KeyboardAll");
            RB_LEDMode_KB_Partial.Content = Global.MultiLang.Translation("_KeyboardPartial");
            RB_LEDMode_KB_Effect.Content = RB_LEDMode_Perkey_Effect.Content;
            RB_LEDMode_White.Content = RB_LEDMode_Perkey_static.Content;
            RB_LEDMode_LOGO.Content = Global.MultiLang.Translation("_LOGOLed");
            RB_LEDMode_LightBar.Content = Global.MultiLang.Translation("_LightBar");

            label_kb_LedSpeed.Content = Global.MultiLang.Translation("_LEDSpeed");
            label_kb_brightness.Content = Global.MultiLang.Translation("_Brightness");
            label_kb_br_OFF.Content = Global.MultiLang.Translation("_OFF");

            SleepTimerHourCustom.Tag = Global.MultiLang.Translation("_H");
            SleepTimerMinCustom.Tag = Global.MultiLang.Translation("_M");
            SleepTimerSecCustom.Tag = Global.MultiLang.Translation("_S");
            label_kb_sleep_timer.Content = Global.MultiLang.Translation("_KeyboardSleepTimer");
            RB_KBSleepTimer_OFF.Content = Global.MultiLang.Translation("_DISABLE");
            RB_KBSleepTimer_ON.Content = Global.MultiLang.Translation("_Enable");

            T_Blue.Text = Global.MultiLang.Translation("_Blue") + ":";
            T_Green.Text = Global.MultiLang.Translation("_Green") + ":";
            T_Read.Text = Global.MultiLang.Translation("_Red") + ":";
            BTN_Restore_PerKey_static.Content = Global.MultiLang.Translation("_Restore");

            #region Perkey Effect
            RB_PerKey_Effect_wave.ToolTip = Global.MultiLang.Translation("_WaveMode");
            RB_PerKey_Effect_Breath.ToolTip = Global.MultiLang.Translation("_BreatheMode");
            RB_PerKey_Effect_Scan.ToolTip = Global.MultiLang.Translation("_ScanMode");
            RB_PerKey_Effect_Blink.ToolTip = Global.MultiLang.Translation("_BlinkMode");
            RB_PerKey_Effect_Random.ToolTip = Global.MultiLang.Translation("_RandomMode");
            RB_PerKey_Effect_ripple.ToolTip = Global.MultiLang.Translation("_RippleMode");
            RB_PerKey_Effect_Snake.ToolTip = Global.MultiLang.Translation("_SnakeMode");
            textBlock_WSS.Text = RB_PerKey_Effect_wave.ToolTip.ToString();
            textBlock_WSS1.Text = RB_PerKey_Effect_Scan.ToolTip.ToString();
            textBlock_WSS3.Text = RB_PerKey_Effect_Random.ToolTip.ToString();
            textBlock_WSS2.Text = RB_PerKey_Effect_Snake.ToolTip.ToString();
            RB_Perkey_Breath_random.Content = Global.MultiLang.Translation("_Random");
            RB_Perkey_Breath_custom.Content = Global.MultiLang.Translation("_Custom");
            RB_Perkey_Blink_random.Content = RB_Perkey_Breath_random.Content;
            RB_Perkey_Blink_custom.Content = RB_Perkey_Breath_custom.Content;
            RB_Perkey_Ripple_random.Content = RB_Perkey_Breath_random.Content;
            RB_Perkey_Ripple_custom.Content = RB_Perkey_Breath_custom.Content;
            RB_Perkey_Ripple_Ripple.Content = Global.MultiLang.Translation("_Ripple");
            RB_Perkey_Ripple_Reactive.Content = Global.MultiLang.Translation("_Reactive");
            #endregion Perkey Effect

            #region Keyboard Effect
            RB_KB_Effect_wave.ToolTip = Global.MultiLang.Translation("_WaveMode");
            RB_KB_Effect_Breath.ToolTip = Global.MultiLang.Translation("_BreatheMode");
            RB_KB_Effect_cycle.ToolTip = Global.MultiLang.Translation("_CycleMode");
            RB_KB_Effect_random.ToolTip = Global.MultiLang.Translation("_RandomMode");
            RB_KB_Effect_Flash.ToolTip = Global.MultiLang.Translation("_FlashMode");
            RB_KB_Effect_Dance.ToolTip = Global.MultiLang.Translation("_DanceMode");
            RB_KB_Effect_Tempo.ToolTip = Global.MultiLang.Translation("_TempoMode");
            RB_KB_Partial_left.Content = Global.MultiLang.Translation("_Left");
            RB_KB_Partial_Mid.Content = Global.MultiLang.Translation("_Mid");
            RB_KB_Partial_right.Content = Global.MultiLang.Translation("_Right");
            #endregion Keyboard Effect

            #region Set Keyboard mode while starting the system.
            ChkKBSelectBootEffect.Content = Global.MultiLang.Translation("_SelectBootEffect");
            #endregion Set Keyboard mode while starting the system.
        }
        #endregion Basic Function

        #region RadioButton Function
        /// <summary>
        /// Shows the key layout with stored key colours, tells the tray to enter static mode,
        /// re-enables the light-bar radio and disables the boot-effect box.
        /// </summary>
        private void RB_LEDMode_Perkey_static_Click(object sender, RoutedEventArgs e)
        {
            Show_UI_Perkey(1);
            Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_STATIC);
            EnableLightBar();
            if (_IsSupportSelectBootEffect)
            {
                ChkKBSelectBootEffect.IsEnabled = false;
            }
        }
        /// <summary>
        /// Unchecking every key box first means that returning to static mode later starts with no
        /// keys selected. Effect mode then disables the light-bar radio and enables the boot-effect
        /// box.
        /// </summary>
        private void RB_LEDMode_Perkey_Effect_Click(object sender, RoutedEventArgs e)
        {
            foreach (CheckBox checkbox_key in canvas_kb.Children)
                checkbox_key.IsChecked = false;
            Show_UI_Perkey(2);
            DisableLightBar();
            if (_IsSupportSelectBootEffect)
            {
                ChkKBSelectBootEffect.IsEnabled = true;
            }
        }
        /// <summary>
        /// UpdateRGBText first loads the stored colour of the new target into the combos. Set_color
        /// then sends whatever the combos select, and the light-bar radio is re-enabled.
        /// </summary>
        private void RB_LEDMode_KB_ALL_Click(object sender, RoutedEventArgs e)
        {
            Show_UI_KB_ALL(true);
            UpdateRGBText();
            Set_color();
            EnableLightBar();
        }

        private void RB_LEDMode_KB_Partial_Click(object sender, RoutedEventArgs e)
        {
            Show_UI_KB_Partial(true);
            UpdateRGBText();
            Set_color();
            EnableLightBar();
        }

        /// <summary>
        /// Shows the effect panel, restores the radio for the stored effect (or falls back to
        /// wave), and disables the light-bar radio while an effect runs.
        /// </summary>
        private void RB_LEDMode_KB_Effect_Click(object sender, RoutedEventArgs e)
        {
            Show_UI_KB_Effect(true);
            InitKeyboardEffect();
            DisableLightBar();
        }

        private void UpdatePartialKBUI()
        {
            RB_KB_Partial_left.Background = new SolidColorBrush(Global.kb_color.left);
            RB_KB_Partial_Mid.Background = new SolidColorBrush(Global.kb_color.mid);
            RB_KB_Partial_right.Background = new SolidColorBrush(Global.kb_color.right);
        }
        private void UpdateAllKBUI()
        {
            grid_KB_ALL.Background = new SolidColorBrush(Global.kb_color.all);
        }

        #region Keyboard
        /// <summary>
        /// Rebuilds the type 2 mode radios and panels from Global.kb_color._iKbMode. ALL and
        /// PARTIAL each get their own panel and colour display; any other value is treated as an
        /// effect.
        /// </summary>
        private void InitRgbStackPanel()
        {
            if (Global.kb_color._iKbMode == (int)KB_Mode.ALL)
            {
                Show_UI_KB_Partial(false);
                Show_UI_KB_ALL(true);
                RB_LEDMode_KB_Partial.IsChecked = false;
                RB_LEDMode_KB_Effect.IsChecked = false;
                RB_LEDMode_KB_ALL.IsChecked = true;
                UpdateRGBText();
                UpdateAllKBUI();
            }
            else if (Global.kb_color._iKbMode == (int)KB_Mode.PARTIAL) // left/middle/right
            {
                Show_UI_KB_Partial(true);
                RB_LEDMode_KB_ALL.IsChecked = false;
                RB_LEDMode_KB_Effect.IsChecked = false;
                RB_LEDMode_KB_Partial.IsChecked = true;
                UpdateRGBText();
                UpdatePartialKBUI();
            }
            else // Keyboard Effect
            {
                Show_UI_KB_Effect(true);
                RB_LEDMode_KB_ALL.IsChecked = false;
                RB_LEDMode_KB_Partial.IsChecked = false;
                RB_LEDMode_KB_Effect.IsChecked = true;
                InitKeyboardEffect();
                DisableLightBar();
            }
        }
        #endregion Keyboard

        #region Show UI
        /// <summary>
        /// The three Show_UI_KB_* helpers are mutually exclusive: showing one calls the other two
        /// with false. The false branches only hide and never call back, so there is no recursion
        /// loop. The colour grid is enabled only while KBStatus is nonzero.
        /// </summary>
        private void Show_UI_KB_ALL(bool show)
        {
            if (show)
            {
                grid_KB_ALL.Visibility = Visibility.Visible;
                if (Global.RW_REG.KBStatus == 0)
                    grid_color.IsEnabled = false;
                else
                    grid_color.IsEnabled = true;
                Show_UI_KB_Partial(false);
                Show_UI_KB_Effect(false);
            }
            else
            {
                grid_KB_ALL.Visibility = Visibility.Hidden;
            }
        }
        /// <summary>
        /// The partial and effect views disable the key layout canvas and its hit testing. Showing
        /// all-keys mode does not turn them back on.
        /// </summary>
        private void Show_UI_KB_Partial(bool show)
        {
            if (show)
            {
                grid_KB_Partial.Visibility = Visibility.Visible;
                canvas_KB_layout.IsEnabled = false;
                canvas_KB_layout.IsHitTestVisible = false;
                if (Global.RW_REG.KBStatus == 0)
                    grid_color.IsEnabled = false;
                else
                    grid_color.IsEnabled = true;
                Show_UI_KB_ALL(false);
                Show_UI_KB_Effect(false);
            }
            else
            {
                grid_KB_Partial.Visibility = Visibility.Hidden;
            }
        }
        /// <summary>
        /// The effect view always disables the colour grid, because keyboard effects take no colour
        /// here.
        /// </summary>
        private void Show_UI_KB_Effect(bool show)
        {
            if (show)
            {
                canvas_KB_layout.IsEnabled = false;
                canvas_KB_layout.IsHitTestVisible = false;
                grid_color.IsEnabled = false;
                Canvas_KB_Effect.Visibility = Visibility.Visible;
                Show_UI_KB_ALL(false);
                Show_UI_KB_Partial(false);
            }
            else
            {
                Canvas_KB_Effect.Visibility = Visibility.Hidden;
            }
        }
        #endregion Show UI
        #region KB RGB
        private void DisableAllKBEffectChecked()
        {
            RB_KB_Effect_random.IsChecked = false;
            RB_KB_Effect_Breath.IsChecked = false;
            RB_KB_Effect_cycle.IsChecked = false;
            RB_KB_Effect_wave.IsChecked = false;
            RB_KB_Effect_Dance.IsChecked = false;
            RB_KB_Effect_Tempo.IsChecked = false;
            RB_KB_Effect_Flash.IsChecked = false;
        }
        /// <summary>
        /// Checks the radio for the stored effect and shows its tooltip as the mode label. Any
        /// other mode, including ALL and PARTIAL, is rewritten to WAVE with all three zones enabled
        /// and pushed to the tray. Entering effect mode from a colour mode therefore switches the
        /// hardware to wave.
        /// </summary>
        private void InitKeyboardEffect()
        {
            DisableAllKBEffectChecked();

            switch (Global.kb_color._iKbMode)
            {
                case (int)KB_Mode.ALTERNATE:
                    RB_KB_Effect_random.IsChecked = true;
                    T_KB_Effect_mode.Text = RB_KB_Effect_random.ToolTip.ToString();
                    break;
                case (int)KB_Mode.BREATH:
                    RB_KB_Effect_Breath.IsChecked = true;
                    T_KB_Effect_mode.Text = RB_KB_Effect_Breath.ToolTip.ToString();
                    break;
                case (int)KB_Mode.CYCLE:
                    RB_KB_Effect_cycle.IsChecked = true;
                    T_KB_Effect_mode.Text = RB_KB_Effect_cycle.ToolTip.ToString();
                    break;
                case (int)KB_Mode.WAVE:
                    RB_KB_Effect_wave.IsChecked = true;
                    T_KB_Effect_mode.Text = RB_KB_Effect_wave.ToolTip.ToString();
                    break;
                case (int)KB_Mode.DANCE:
                    RB_KB_Effect_Dance.IsChecked = true;
                    T_KB_Effect_mode.Text = RB_KB_Effect_Dance.ToolTip.ToString();
                    break;
                case (int)KB_Mode.TEMPO:
                    RB_KB_Effect_Tempo.IsChecked = true;
                    T_KB_Effect_mode.Text = RB_KB_Effect_Tempo.ToolTip.ToString();
                    break;
                case (int)KB_Mode.FLASH:
                    RB_KB_Effect_Flash.IsChecked = true;
                    T_KB_Effect_mode.Text = RB_KB_Effect_Flash.ToolTip.ToString();
                    break;
                default:
                    Global.kb_color._iKbMode = (int)KB_Mode.WAVE;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.MODE] =
                        (byte)Global.kb_color._iKbMode;
                    Global.kb_color._iKbLeft = 0x1;
                    Global.kb_color._iKbMid = 0x1;
                    Global.kb_color._iKbRight = 0x1;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.LEFT_ENABLE] = 0x1;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.MIDDLE_ENABLE] = 0x1;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.RIGHT_ENABLE] = 0x1;
                    Global.garnelia_msg.SendArrayToHkeyTray();

                    RB_KB_Effect_wave.IsChecked = true;
                    T_KB_Effect_mode.Text = RB_KB_Effect_wave.ToolTip.ToString();
                    break;
            }
        }
        /// <summary>
        /// Copies the stored colour of the selected target into the three combos. It tests mode
        /// radios in this order: all keys, a partial zone, a per-key effect with a custom colour,
        /// logo, light bar. Per-key static mode and random effects leave the combos as they are.
        /// </summary>
        private void UpdateRGBText()
        {
            if (RB_LEDMode_KB_ALL.IsChecked.HasValue && RB_LEDMode_KB_ALL.IsChecked.Value)
            {
                string r = Global.kb_color.all.R.ToString();
                string g = Global.kb_color.all.G.ToString();
                string b = Global.kb_color.all.B.ToString();
                SetRGBText(r, g, b);
            }
            else if (RB_LEDMode_KB_Partial.IsChecked.HasValue && RB_LEDMode_KB_Partial.IsChecked.Value)
            {
                if (RB_KB_Partial_left.IsChecked.HasValue && RB_KB_Partial_left.IsChecked.Value)
                {
                    string r = Global.kb_color.left.R.ToString();
                    string g = Global.kb_color.left.G.ToString();
                    string b = Global.kb_color.left.B.ToString();
                    SetRGBText(r, g, b);
                }
                else if (RB_KB_Partial_Mid.IsChecked.HasValue && RB_KB_Partial_Mid.IsChecked.Value)
                {
                    string r = Global.kb_color.mid.R.ToString();
                    string g = Global.kb_color.mid.G.ToString();
                    string b = Global.kb_color.mid.B.ToString();
                    SetRGBText(r, g, b);
                }
                else if (RB_KB_Partial_right.IsChecked.HasValue && RB_KB_Partial_right.IsChecked.Value)
                {
                    string r = Global.kb_color.right.R.ToString();
                    string g = Global.kb_color.right.G.ToString();
                    string b = Global.kb_color.right.B.ToString();
                    SetRGBText(r, g, b);
                }
                else
                {
                    // Reached when partial mode is on but no zone radio is checked; the only
                    // action is writing this method's name to the debug output.
                    Debug.WriteLine(new StackTrace().GetFrame(0).GetMethod());
                }
            }
            else if (RB_LEDMode_Perkey_Effect.IsChecked.HasValue && RB_LEDMode_Perkey_Effect.IsChecked.Value)
            {
                if (RB_PerKey_Effect_Breath.IsChecked.HasValue && RB_PerKey_Effect_Breath.IsChecked.Value && RB_Perkey_Breath_custom.IsChecked.HasValue && RB_Perkey_Breath_custom.IsChecked.Value)
                {
                    string r = Global.RW_REG.Breath_R.ToString();
                    string g = Global.RW_REG.Breath_G.ToString();
                    string b = Global.RW_REG.Breath_B.ToString();
                    SetRGBText(r, g, b);
                }
                else if (RB_PerKey_Effect_Blink.IsChecked.HasValue && RB_PerKey_Effect_Blink.IsChecked.Value && RB_Perkey_Blink_custom.IsChecked.HasValue && RB_Perkey_Blink_custom.IsChecked.Value)
                {
                    string r = Global.RW_REG.Blink_R.ToString();
                    string g = Global.RW_REG.Blink_G.ToString();
                    string b = Global.RW_REG.Blink_B.ToString();
                    SetRGBText(r, g, b);
                }
                else if (RB_PerKey_Effect_ripple.IsChecked.HasValue && RB_PerKey_Effect_ripple.IsChecked.Value && RB_Perkey_Ripple_custom.IsChecked.HasValue && RB_Perkey_Ripple_custom.IsChecked.Value)
                {
                    string r = Global.RW_REG.Ripple_R.ToString();
                    string g = Global.RW_REG.Ripple_G.ToString();
                    string b = Global.RW_REG.Ripple_B.ToString();
                    SetRGBText(r, g, b);
                }
                else
                {
                }
            }
            else if (RB_LEDMode_LOGO.IsChecked.HasValue && RB_LEDMode_LOGO.IsChecked.Value)
            {
                string r = Global.kb_color.LOGO.R.ToString();
                string g = Global.kb_color.LOGO.G.ToString();
                string b = Global.kb_color.LOGO.B.ToString();
                SetRGBText(r, g, b);
            }
            else if (RB_LEDMode_LightBar.IsChecked.HasValue && RB_LEDMode_LightBar.IsChecked.Value)
            {
                string r = Global.kb_color.LightBar.R.ToString();
                string g = Global.kb_color.LightBar.G.ToString();
                string b = Global.kb_color.LightBar.B.ToString();
                SetRGBText(r, g, b);
            }
            else
            {
            }
        }
        private void SetRGBText(string R, string G, string B)
        {
            txt_color_red.Text = R;
            txt_color_green.Text = G;
            txt_color_blue.Text = B;
        }   
        #endregion KB RGB
        #endregion RadioButton Function

        #region Color_Picker
        /// <summary>
        /// The first flag enables the colour grid, still subject to KBStatus being nonzero. The
        /// second flag enables the key layout canvas for selection.
        /// </summary>
        private void Show_Color_KBLayout_UI(bool ColorUI, bool KBUI)
        {
            if (ColorUI)
            {
                if (Global.RW_REG.KBStatus == 0)
                    grid_color.IsEnabled = false;
                else
                    grid_color.IsEnabled = true;
            }
            else
            {
                grid_color.IsEnabled = false;
            }

            if (KBUI) canvas_KB_layout.IsEnabled = true;
            else canvas_KB_layout.IsEnabled = false;

        }
        /// <summary>
        /// Previews the colour under the mouse without applying it. The position is scaled from
        /// display size to bitmap pixels: x 50 on an image 100 wide whose bitmap has 400 pixels
        /// gives column 200. CopyPixels with stride 4 reads that single pixel into four bytes, and
        /// bytes 2, 1 and 0 are taken as red, green and blue, which assumes a 32-bit blue-first
        /// pixel format.
        /// </summary>
        private void BTN_color_picker_MouseMove(object sender, MouseEventArgs e)
        {
            txt_color_isKeyboardFocus = false;
            var bmpsrc = image_color_picker.Source as BitmapSource;

            Point mousePosition = e.GetPosition(image_color_picker);

            int pixelX = (int)((mousePosition.X / image_color_picker.ActualWidth) * bmpsrc.PixelWidth);
            int pixelY = (int)((mousePosition.Y / image_color_picker.ActualHeight) * bmpsrc.PixelHeight);

            var croppedBmp = new CroppedBitmap(bmpsrc, new Int32Rect(pixelX, pixelY, 1, 1));
            byte[] pixels = new byte[4];

            croppedBmp.CopyPixels(pixels, 4, 0);

            txt_color_red.Text = Convert.ToString(pixels[2]);
            txt_color_green.Text = Convert.ToString(pixels[1]);
            txt_color_blue.Text = Convert.ToString(pixels[0]);
        }
        /// <summary>
        /// Same preview as BTN_color_picker_MouseMove, for the whole-keyboard picker image that
        /// type 6 shows instead.
        /// </summary>
        private void BTN_color_picker_whole_MouseMove(object sender, MouseEventArgs e)
        {
            txt_color_isKeyboardFocus = false;
            var bmpsrc = image_color_picker_whole.Source as BitmapSource;
            Point mousePosition = e.GetPosition(image_color_picker_whole);
            int pixelX = (int)((mousePosition.X / image_color_picker_whole.ActualWidth) * bmpsrc.PixelWidth);
            int pixelY = (int)((mousePosition.Y / image_color_picker_whole.ActualHeight) * bmpsrc.PixelHeight);
            var croppedBmp = new CroppedBitmap(bmpsrc, new Int32Rect(pixelX, pixelY, 1, 1));
            byte[] pixels = new byte[4];
            croppedBmp.CopyPixels(pixels, 4, 0);
            txt_color_red.Text = Convert.ToString(pixels[2]);
            txt_color_green.Text = Convert.ToString(pixels[1]);
            txt_color_blue.Text = Convert.ToString(pixels[0]);
        }
        /// <summary>
        /// Clicking the picker or a palette swatch applies the values the hover preview put in the
        /// combos.
        /// </summary>
        private void BTN_color_picker_Click(object sender, RoutedEventArgs e)
        {
            Set_color();
        }

        private void BTN_color_plate_red_Click(object sender, RoutedEventArgs e)
        {
            Set_color();
        }
        /// <summary>
        /// Each palette swatch keeps its colour in BorderBrush, which Load_custom_Pallet_color may
        /// overwrite from the OEM ini. Each hover handler reads that brush back into the combos as
        /// a preview only. BTN_color_plate_MouseMove does the same for any sender by casting it to
        /// Button.
        /// </summary>
        private void BTN_color_plate_red_MouseMove(object sender, MouseEventArgs e)
        {
            txt_color_isKeyboardFocus = false;
            txt_color_red.Text = ((Color)BTN_color_plate_red.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            txt_color_green.Text = ((Color)BTN_color_plate_red.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            txt_color_blue.Text = ((Color)BTN_color_plate_red.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_pink_MouseMove(object sender, MouseEventArgs e)
        {
            txt_color_isKeyboardFocus = false;
            txt_color_red.Text = ((Color)BTN_color_plate_pink.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            txt_color_green.Text = ((Color)BTN_color_plate_pink.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            txt_color_blue.Text = ((Color)BTN_color_plate_pink.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_purple_MouseMove(object sender, MouseEventArgs e)
        {
            txt_color_isKeyboardFocus = false;
            txt_color_red.Text = ((Color)BTN_color_plate_purple.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            txt_color_green.Text = ((Color)BTN_color_plate_purple.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            txt_color_blue.Text = ((Color)BTN_color_plate_purple.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_bule_MouseMove(object sender, MouseEventArgs e)
        {
            txt_color_isKeyboardFocus = false;
            txt_color_red.Text = ((Color)BTN_color_plate_bule.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            txt_color_green.Text = ((Color)BTN_color_plate_bule.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            txt_color_blue.Text = ((Color)BTN_color_plate_bule.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_sky_blue_MouseMove(object sender, MouseEventArgs e)
        {
            txt_color_isKeyboardFocus = false;
            txt_color_red.Text = ((Color)BTN_color_plate_sky_blue.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            txt_color_green.Text = ((Color)BTN_color_plate_sky_blue.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            txt_color_blue.Text = ((Color)BTN_color_plate_sky_blue.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_green_MouseMove(object sender, MouseEventArgs e)
        {
            txt_color_isKeyboardFocus = false;
            txt_color_red.Text = ((Color)BTN_color_plate_green.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            txt_color_green.Text = ((Color)BTN_color_plate_green.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            txt_color_blue.Text = ((Color)BTN_color_plate_green.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_yellow_MouseMove(object sender, MouseEventArgs e)
        {
            txt_color_isKeyboardFocus = false;
            txt_color_red.Text = ((Color)BTN_color_plate_yellow.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            txt_color_green.Text = ((Color)BTN_color_plate_yellow.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            txt_color_blue.Text = ((Color)BTN_color_plate_yellow.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_orange_MouseMove(object sender, MouseEventArgs e)
        {
            txt_color_isKeyboardFocus = false;
            txt_color_red.Text = ((Color)BTN_color_plate_orange.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            txt_color_green.Text = ((Color)BTN_color_plate_orange.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            txt_color_blue.Text = ((Color)BTN_color_plate_orange.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_white_MouseMove(object sender, MouseEventArgs e)
        {
            txt_color_isKeyboardFocus = false;
            txt_color_red.Text = ((Color)BTN_color_plate_white.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            txt_color_green.Text = ((Color)BTN_color_plate_white.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            txt_color_blue.Text = ((Color)BTN_color_plate_white.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_black_MouseMove(object sender, MouseEventArgs e)
        {
            txt_color_isKeyboardFocus = false;
            txt_color_red.Text = ((Color)BTN_color_plate_black.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            txt_color_green.Text = ((Color)BTN_color_plate_black.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            txt_color_blue.Text = ((Color)BTN_color_plate_black.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_MouseMove(object sender, MouseEventArgs e)
        {
            txt_color_isKeyboardFocus = false;
            Button btn = (Button)sender;

            txt_color_red.Text = ((Color)btn.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            txt_color_green.Text = ((Color)btn.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            txt_color_blue.Text = ((Color)btn.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        /// <summary>
        /// Applies a colour only when the combo change follows keyboard focus. The flag is cleared
        /// first, so the next programmatic Text change is ignored.
        /// </summary>
        private void txt_color_selectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (txt_color_isKeyboardFocus)
            {
                txt_color_isKeyboardFocus = false;
                Set_color();
            }
        }
        /// <summary>
        /// Applies the current combo values at once, without checking the focus flag.
        /// </summary>
        private void txt_color_EnterKeyDown(object sender, KeyEventArgs e)
        {
            Set_color();
        }
        /// <summary>
        /// Marks that the next selection change comes from the user editing the combo.
        /// </summary>
        private void txt_color_GotKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            txt_color_isKeyboardFocus = true;
        }

        /// <summary>
        /// Loads nine custom colours from section CustomPalletColor, keys ColorPalletCustomR1 to
        /// ColorPalletCustomB9, into fixed swatches: 1 pink, 2 purple, 3 bule, 4 sky blue, 5 green,
        /// 6 yellow, 7 orange, 8 red and 9 white. The black swatch is not among them. The try wraps
        /// the whole loop, so the first value that fails to convert stops it; earlier swatches keep
        /// their new colour and later ones keep their XAML colour.
        /// </summary>
        private void Load_custom_Pallet_color()
        {
            try
            {
                for (int ID = 1; ID < 10; ID++)
                {
                    byte R = Convert.ToByte(Global.RW_ini.Read_OEM("CustomPalletColor", "ColorPalletCustomR" + ID.ToString()));
                    byte G = Convert.ToByte(Global.RW_ini.Read_OEM("CustomPalletColor", "ColorPalletCustomG" + ID.ToString()));
                    byte B = Convert.ToByte(Global.RW_ini.Read_OEM("CustomPalletColor", "ColorPalletCustomB" + ID.ToString()));

                    Color newColor = Color.FromArgb(255, R, G, B);
                    Brush color_Brush = new SolidColorBrush(newColor);

                    if (ID == 1)
                        BTN_color_plate_pink.BorderBrush = color_Brush;
                    else if (ID == 2)
                        BTN_color_plate_purple.BorderBrush = color_Brush;
                    else if (ID == 3)
                        BTN_color_plate_bule.BorderBrush = color_Brush;
                    else if (ID == 4)
                        BTN_color_plate_sky_blue.BorderBrush = color_Brush;
                    else if (ID == 5)
                        BTN_color_plate_green.BorderBrush = color_Brush;
                    else if (ID == 6)
                        BTN_color_plate_yellow.BorderBrush = color_Brush;
                    else if (ID == 7)
                        BTN_color_plate_orange.BorderBrush = color_Brush;
                    else if (ID == 8)
                        BTN_color_plate_red.BorderBrush = color_Brush;
                    else if (ID == 9)
                        BTN_color_plate_white.BorderBrush = color_Brush;
                }
            }
            catch
            {
            }
        }
        /// <summary>
        /// Applies the combo colour to the first selected target, testing per-key static, per-key
        /// effect, all keys, partial, logo, light bar, and type 6 white in that order.
        /// Convert.ToByte of a null SelectedValue gives 0, so a combo with no selection counts as
        /// 0.
        /// </summary>
        private void Set_color()
        {
            byte R = Convert.ToByte(txt_color_red.SelectedValue);
            byte G = Convert.ToByte(txt_color_green.SelectedValue);
            byte B = Convert.ToByte(txt_color_blue.SelectedValue);

            if (RB_LEDMode_Perkey_static.IsChecked == true)
            {
                // Each checked, visible key box's Content is its key code in hex, and two-byte
                // codes light both keys: "6d6f" parses to 0x6d6f, giving 0x6f and then 0x6d.
                // Convert.ToInt16 returns codes above 7fff, such as "a5a9", as negative numbers,
                // but the arithmetic shift and the mask still yield a5 and a9 after the byte
                // casts. A high byte of 0 is skipped, so "6f" lights a single key.
                foreach (CheckBox checkbox_key in canvas_kb.Children)
                {
                    if (checkbox_key.IsChecked == true && checkbox_key.Visibility == Visibility.Visible)
                    {
                        int keyValue = Convert.ToInt16(checkbox_key.Content.ToString(), 16);
                        byte keyValue_int = (byte)(keyValue >> 8);
                        byte keyValue_dec = (byte)(keyValue & 0xff);
                        Perkey_SetStaticKeyRGB(keyValue_dec, R, G, B);
                        if (keyValue_int > 0)
                            Perkey_SetStaticKeyRGB(keyValue_int, R, G, B);
                        if (PerKeyType == 1)
                        {
                            if (checkbox_key.Content.Equals("a5a9"))
                            {
                                Perkey_SetStaticKeyRGB(0xa6, R, G, B);
                                Perkey_SetStaticKeyRGB(0xa8, R, G, B);
                            }
                        }
                        // The 6f box also drives keys 4e and 4f. Layouts 1 to 3 show 6f in place
                        // of the combined 4e4f box.
                        if (checkbox_key.Content.Equals("6f"))
                        {
                            Perkey_SetStaticKeyRGB(0x4e, R, G, B);
                            Perkey_SetStaticKeyRGB(0x4f, R, G, B);
                        }

                        // Black is shown as a fully transparent border and other colours at alpha
                        // 200, the same rule Load_PerKey_Static uses. The colour is then saved
                        // under the box's Content, and the sleep timeout is resent once after the
                        // loop.
                        if (R == 0 && G == 0 && B == 0)
                            checkbox_key.BorderBrush = new SolidColorBrush(Color.FromArgb(0, R, G, B));
                        else
                            checkbox_key.BorderBrush = new SolidColorBrush(Color.FromArgb(200, R, G, B));

                        Global.RW_REG.Set_Perkey_Static_RGB(checkbox_key.Content.ToString(), R, G, B);
                    }
                }
                SetSleepTimer();
            }
            else if (RB_LEDMode_Perkey_Effect.IsChecked == true)
            {
                // Each effect that takes a colour is tested in turn, and for ripple the Ripple or
                // Reactive sub-radio selects the command. Wave, scan, random and snake get nothing
                // here.
                if (RB_PerKey_Effect_Breath.IsChecked == true)
                    Perkey_SetBreathWithColor(R, G, B);
                if (RB_PerKey_Effect_Blink.IsChecked == true)
                    Perkey_SetBlinkWithColor(R, G, B);
                if (RB_PerKey_Effect_ripple.IsChecked == true && RB_Perkey_Ripple_Ripple.IsChecked == true)
                    Perkey_SetRipponColor(R, G, B);
                if (RB_PerKey_Effect_ripple.IsChecked == true && RB_Perkey_Ripple_Reactive.IsChecked == true)
                    Perkey_SetReactiveColor(R, G, B);
            }
            else if (RB_LEDMode_KB_ALL.IsChecked == true)
            {
                // Updates the kb_color model and the matching kled_kb_array slots together, then
                // forces all three zone enables to 1. SendArrayToHkeyTray is called only after
                // every array slot is written, and the on-screen swatch is repainted last.
                Global.kb_color._iKbMode = (int)KB_Mode.ALL;
                Global.kb_color.all = Color.FromRgb(R, G, B);

                Global.kled_kb_array[(int)KB_LED_ARRAY.MODE] =
                    (byte)Global.kb_color._iKbMode;
                Global.kled_kb_array[(int)KB_LED_ARRAY.ALL_R] = Global.kb_color.all.R;
                Global.kled_kb_array[(int)KB_LED_ARRAY.ALL_G] = Global.kb_color.all.G;
                Global.kled_kb_array[(int)KB_LED_ARRAY.ALL_B] = Global.kb_color.all.B;
                Global.kb_color._iKbLeft = 0x1;
                Global.kb_color._iKbMid = 0x1;
                Global.kb_color._iKbRight = 0x1;
                Global.kled_kb_array[(int)KB_LED_ARRAY.LEFT_ENABLE] = 0x1;
                Global.kled_kb_array[(int)KB_LED_ARRAY.MIDDLE_ENABLE] = 0x1;
                Global.kled_kb_array[(int)KB_LED_ARRAY.RIGHT_ENABLE] = 0x1;
                Global.garnelia_msg.SendArrayToHkeyTray();
                UpdateAllKBUI();
            }
            else if (RB_LEDMode_KB_Partial.IsChecked == true)
            {
                // Only the selected zone's colour changes. Mid is used only when left is
                // unchecked, and right is the fallback when neither left nor mid is checked.
                if (RB_KB_Partial_left.IsChecked == true)
                {
                    Global.kb_color._iKbMode = (int)KB_Mode.PARTIAL;
                    Global.kb_color.left = Color.FromRgb(R, G, B);

                    Global.kled_kb_array[(int)KB_LED_ARRAY.MODE] =
                        (byte)Global.kb_color._iKbMode;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.LEFT_R] = Global.kb_color.left.R;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.LEFT_G] = Global.kb_color.left.G;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.LEFT_B] = Global.kb_color.left.B;
                }
                else if (RB_KB_Partial_Mid.IsChecked == true)
                {
                    Global.kb_color._iKbMode = (int)KB_Mode.PARTIAL;
                    Global.kb_color.mid = Color.FromRgb(R, G, B);

                    Global.kled_kb_array[(int)KB_LED_ARRAY.MODE] =
                        (byte)Global.kb_color._iKbMode;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.MIDDLE_R] = Global.kb_color.mid.R;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.MIDDLE_G] = Global.kb_color.mid.G;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.MIDDLE_B] = Global.kb_color.mid.B;
                }
                else
                {
                    Global.kb_color._iKbMode = (int)KB_Mode.PARTIAL;
                    Global.kb_color.right = Color.FromRgb(R, G, B);

                    Global.kled_kb_array[(int)KB_LED_ARRAY.MODE] =
                        (byte)Global.kb_color._iKbMode;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.RIGHT_R] = Global.kb_color.right.R;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.RIGHT_G] = Global.kb_color.right.G;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.RIGHT_B] = Global.kb_color.right.B;
                }
                Global.kb_color._iKbLeft = 0x1;
                Global.kb_color._iKbMid = 0x1;
                Global.kb_color._iKbRight = 0x1;
                Global.kled_kb_array[(int)KB_LED_ARRAY.LEFT_ENABLE] = 0x1;
                Global.kled_kb_array[(int)KB_LED_ARRAY.MIDDLE_ENABLE] = 0x1;
                Global.kled_kb_array[(int)KB_LED_ARRAY.RIGHT_ENABLE] = 0x1;
                Global.garnelia_msg.SendArrayToHkeyTray();
                UpdatePartialKBUI();
            }
            else if (RB_LEDMode_LOGO.IsChecked == true)
            {
                // Logo and light bar each set their enable flag and colour in both the model and
                // the array, push the array, and repaint their swatch from the combo values.
                Global.kb_color._iKbLogo = 0x1;
                Global.kled_kb_array[(int)KB_LED_ARRAY.LOGO_ENABLE] = 0x1;

                Global.kb_color.LOGO = Color.FromRgb(R, G, B);
                Global.kled_kb_array[(int)KB_LED_ARRAY.LOGO_R] = Global.kb_color.LOGO.R;
                Global.kled_kb_array[(int)KB_LED_ARRAY.LOGO_G] = Global.kb_color.LOGO.G;
                Global.kled_kb_array[(int)KB_LED_ARRAY.LOGO_B] = Global.kb_color.LOGO.B;
                Global.garnelia_msg.SendArrayToHkeyTray();

                ShowLogoColor.Fill = new SolidColorBrush(Color.FromRgb(R, G, B));
            }
            else if (RB_LEDMode_LightBar.IsChecked == true)
            {
                Global.kb_color._iKbAutoLightBar = 0x1;
                Global.kled_kb_array[(int)KB_LED_ARRAY.LIGHTBAR_ENABLE] = 0x1;

                Global.kb_color.LightBar = Color.FromRgb(R, G, B);
                Global.kled_kb_array[(int)KB_LED_ARRAY.LIGHTBAR_R] = Global.kb_color.LightBar.R;
                Global.kled_kb_array[(int)KB_LED_ARRAY.LIGHTBAR_G] = Global.kb_color.LightBar.G;
                Global.kled_kb_array[(int)KB_LED_ARRAY.LIGHTBAR_B] = Global.kb_color.LightBar.B;
                Global.garnelia_msg.SendArrayToHkeyTray();

                ShowLightBar.Fill = new SolidColorBrush(Color.FromRgb(R, G, B));
            }
            else if (RB_LEDMode_White.IsChecked == true && KBType.Equals(6))
            {
                Global.kb_color._iKbMode = (int)KB_Mode.ALL;
                Global.kb_color.all = Color.FromRgb(R, G, B);

                Global.kled_kb_array[(int)KB_LED_ARRAY.MODE] =
                    (byte)Global.kb_color._iKbMode;
                Global.kled_kb_array[(int)KB_LED_ARRAY.ALL_R] = Global.kb_color.all.R;
                Global.kled_kb_array[(int)KB_LED_ARRAY.ALL_G] = Global.kb_color.all.G;
                Global.kled_kb_array[(int)KB_LED_ARRAY.ALL_B] = Global.kb_color.all.B;
                Global.kb_color._iKbLeft = 0x1;
                Global.kb_color._iKbMid = 0x1;
                Global.kb_color._iKbRight = 0x1;
                Global.kled_kb_array[(int)KB_LED_ARRAY.LEFT_ENABLE] = 0x1;
                Global.kled_kb_array[(int)KB_LED_ARRAY.MIDDLE_ENABLE] = 0x1;
                Global.kled_kb_array[(int)KB_LED_ARRAY.RIGHT_ENABLE] = 0x1;
                Global.garnelia_msg.SendArrayToHkeyTray();
                UpdateAllKBUI();
            }
        }
        #endregion Color_Picker

        #region PerKey
        /// <summary>
        /// Page 1 is static, 2 is effect, and any other value hides both per-key panels and
        /// disables colour and layout. Page 1 reloads the stored key colours. Page 2 reapplies the
        /// stored effect through Load_PerKey_Effet, which sends its command to the tray. It then
        /// disables the colour grid, replacing any enable that Load_PerKey_Effet set for a custom
        /// colour.
        /// </summary>
        private void Show_UI_Perkey(int page)
        {
            if (page == 1) // Static
            {
                Show_Color_KBLayout_UI(true, true);
                grid_LED_Speed.Visibility = Visibility.Hidden;
                Canvas_Perkey_Effect.Visibility = Visibility.Hidden;
                RB_LEDMode_Perkey_static.IsChecked = true;
                grid_perkey_static.Visibility = Visibility.Visible;
                Load_PerKey_Static();
            }
            else if (page == 2) // Effect
            {
                grid_LED_Speed.Visibility = Visibility.Visible;
                Canvas_Perkey_Effect.Visibility = Visibility.Visible;
                grid_perkey_static.Visibility = Visibility.Hidden;
                RB_LEDMode_Perkey_Effect.IsChecked = true;
                Load_PerKey_Effet(Global.RW_REG.Perkey_EffectMode);
                grid_color.IsEnabled = false;
            }
            else
            {
                Show_Color_KBLayout_UI(false, false);
                grid_LED_Speed.Visibility = Visibility.Hidden;
                Canvas_Perkey_Effect.Visibility = Visibility.Hidden;
                grid_perkey_static.Visibility = Visibility.Hidden;
            }
        }
        /// <summary>
        /// Each key's stored colour is a packed int 0xRRGGBB; for example 0x12ab34 gives red 0x12,
        /// green 0xab and blue 0x34. An exception for one key is swallowed so the rest still load.
        /// This only repaints borders and sends nothing to the hardware.
        /// </summary>
        private void Load_PerKey_Static()
        {
            byte R = 0, G = 0, B = 0;
            int RGB = 0;

            foreach (CheckBox checkbox_key in canvas_kb.Children)
            {
                try
                {
                    RGB = Global.RW_REG.Get_Perkey_Static_RGB(checkbox_key.Content.ToString());
                    R = (byte)(RGB >> 16);
                    G = (byte)((RGB >> 8) & 0xff);
                    B = (byte)(RGB & 0xff);
                    if (R == 0 && G == 0 && B == 0)
                        checkbox_key.BorderBrush = new SolidColorBrush(Color.FromArgb(0, R, G, B));
                    else
                        checkbox_key.BorderBrush = new SolidColorBrush(Color.FromArgb(200, R, G, B));
                }
                catch { }
            }
        }
        /// <summary>
        /// Clears the selection, the combo texts and every border, then asks the tray for
        /// HK_LED_PERKEY_LOAD. It calls no registry method, so colours saved by Set_color are not
        /// removed here.
        /// </summary>
        private void BTN_Restore_PerKey_static_Click(object sender, RoutedEventArgs e)
        {
            foreach (CheckBox checkbox_key in canvas_kb.Children)
            {
                checkbox_key.IsChecked = false;
                txt_color_red.Text = "";
                txt_color_green.Text = "";
                txt_color_blue.Text = "";
                checkbox_key.BorderBrush = new SolidColorBrush(Color.FromArgb(0, 0, 0, 0));
            }
            Perkey_SetClearAll();
        }
        /// <summary>
        /// Checks the radio for the mode and sends that effect's command. Random or custom is
        /// chosen from the matching RW_REG status, and a custom choice sends the stored colour and
        /// enables only the colour grid. Ripple status packs two choices: 0 is ripple random, 1 is
        /// ripple custom, 2 is reactive random, and any other value is reactive custom. An unknown
        /// mode only disables colour and layout.
        /// </summary>
        private void Load_PerKey_Effet(int mode)
        {
            int status = 0;
            Show_Color_KBLayout_UI(false, false);
            switch (mode) // Wave, Breath, Blink, Random, Scan, Ripple, Snake
            {
                case (int)PerkeyMode.Wave:// Wave
                    {
                        Perkey_SetWave();
                        RB_PerKey_Effect_wave.IsChecked = true;
                        break;
                    }
                case (int)PerkeyMode.Breath:// breath
                    {
                        RB_PerKey_Effect_Breath.IsChecked = true;
                        status = Global.RW_REG.Perkey_BreathStatus;
                        if (status == 0)
                        {
                            RB_Perkey_Breath_random.IsChecked = true;
                            Perkey_SetBreathRandomColor();
                        }
                        else
                        {
                            RB_Perkey_Breath_custom.IsChecked = true;
                            Show_Color_KBLayout_UI(true, false);
                            byte R = Global.RW_REG.Breath_R;
                            byte G = Global.RW_REG.Breath_G;
                            byte B = Global.RW_REG.Breath_B;
                            Perkey_SetBreathWithColor(R, G, B);
                        }
                        break;
                    }
                case (int)PerkeyMode.Blink:// Blink
                    {
                        RB_PerKey_Effect_Blink.IsChecked = true;
                        status = Global.RW_REG.Perkey_BlinkStatus;
                        if (status == 0)
                        {
                            RB_Perkey_Blink_random.IsChecked = true;
                            Perkey_SetBlinkRandomColor();
                        }
                        else
                        {
                            RB_Perkey_Blink_custom.IsChecked = true;
                            Show_Color_KBLayout_UI(true, false);
                            byte R = Global.RW_REG.Blink_R;
                            byte G = Global.RW_REG.Blink_G;
                            byte B = Global.RW_REG.Blink_B;
                            Perkey_SetBlinkWithColor(R, G, B);
                        }
                        break;
                    }
                case (int)PerkeyMode.Random:// Random
                    {
                        RB_PerKey_Effect_Random.IsChecked = true;
                        Perkey_SetRandom();
                        break;
                    }
                case (int)PerkeyMode.Scan:// Scan
                    {
                        RB_PerKey_Effect_Scan.IsChecked = true;
                        Perkey_SetScan();
                        break;
                    }
                case (int)PerkeyMode.Ripple:// Ripple
                    {
                        RB_PerKey_Effect_ripple.IsChecked = true;
                        status = Global.RW_REG.Perkey_RippleStatus;
                        if (status == 0)
                        {
                            RB_Perkey_Ripple_Ripple.IsChecked = true;
                            RB_Perkey_Ripple_random.IsChecked = true;
                            Perkey_SetRippon();
                        }
                        else if (status == 1)
                        {
                            RB_Perkey_Ripple_Ripple.IsChecked = true;
                            RB_Perkey_Ripple_custom.IsChecked = true;
                            Show_Color_KBLayout_UI(true, false);
                            byte R = Global.RW_REG.Ripple_R;
                            byte G = Global.RW_REG.Ripple_G;
                            byte B = Global.RW_REG.Ripple_B;
                            Perkey_SetRipponColor(R, G, B);
                        }
                        else if (status == 2)
                        {
                            RB_Perkey_Ripple_Reactive.IsChecked = true;
                            RB_Perkey_Ripple_random.IsChecked = true;
                            Perkey_SetReactive();
                        }
                        else
                        {
                            RB_Perkey_Ripple_Reactive.IsChecked = true;
                            RB_Perkey_Ripple_custom.IsChecked = true;
                            Show_Color_KBLayout_UI(true, false);
                            byte R = Global.RW_REG.Ripple_R;
                            byte G = Global.RW_REG.Ripple_G;
                            byte B = Global.RW_REG.Ripple_B;
                            Perkey_SetReactiveColor(R, G, B);
                        }
                        break;
                    }
                case (int)PerkeyMode.Snake:// Snake
                    {
                        RB_PerKey_Effect_Snake.IsChecked = true;
                        Perkey_SetSnake();
                        break;
                    }
            }
        }
        /// <summary>
        /// Each per-key effect radio reapplies its effect through Load_PerKey_Effet. Those that can
        /// take a colour (breath, blink, ripple) then refresh the combos.
        /// </summary>
        private void RB_PerKey_Effect_wave_Click(object sender, RoutedEventArgs e)
        {
            Load_PerKey_Effet((int)PerkeyMode.Wave);
        }
        private void RB_PerKey_Effect_breath_Click(object sender, RoutedEventArgs e)
        {
            Load_PerKey_Effet((int)PerkeyMode.Breath);
            UpdateRGBText();
        }
        private void RB_PerKey_Effect_Blink_Click(object sender, RoutedEventArgs e)
        {
            Load_PerKey_Effet((int)PerkeyMode.Blink);
            UpdateRGBText();
        }
        private void RB_PerKey_Effect_Random_Click(object sender, RoutedEventArgs e)
        {
            Load_PerKey_Effet((int)PerkeyMode.Random);
        }
        private void RB_PerKey_Effect_Scan_Click(object sender, RoutedEventArgs e)
        {
            Load_PerKey_Effet((int)PerkeyMode.Scan);
        }
        private void RB_PerKey_Effect_ripple_Click(object sender, RoutedEventArgs e)
        {
            Load_PerKey_Effet((int)PerkeyMode.Ripple);
            UpdateRGBText();
        }
        private void RB_PerKey_Effect_Snake_Click(object sender, RoutedEventArgs e)
        {
            Load_PerKey_Effet((int)PerkeyMode.Snake);
        }
        /// <summary>
        /// A random sub-radio disables the colour grid and sends the random command. The matching
        /// custom radio enables the grid, resends the stored colour and loads it into the combos.
        /// </summary>
        private void RB_Perkey_Breath_random_Click(object sender, RoutedEventArgs e)
        {
            Show_Color_KBLayout_UI(false, false);
            Perkey_SetBreathRandomColor();
        }
        private void RB_Perkey_Breath_custom_Click(object sender, RoutedEventArgs e)
        {
            Show_Color_KBLayout_UI(true, false);
            byte R = Global.RW_REG.Breath_R;
            byte G = Global.RW_REG.Breath_G;
            byte B = Global.RW_REG.Breath_B;
            Perkey_SetBreathWithColor(R, G, B);
            UpdateRGBText();
        }
        private void RB_Perkey_Blink_random_Click(object sender, RoutedEventArgs e)
        {
            Show_Color_KBLayout_UI(false, false);
            Perkey_SetBlinkRandomColor();
        }
        private void RB_Perkey_Blink_custom_Click(object sender, RoutedEventArgs e)
        {
            Show_Color_KBLayout_UI(true, false);
            byte R = Global.RW_REG.Blink_R;
            byte G = Global.RW_REG.Blink_G;
            byte B = Global.RW_REG.Blink_B;
            Perkey_SetBlinkWithColor(R, G, B);
            UpdateRGBText();
        }
        /// <summary>
        /// When the Ripple radio is not checked, the Reactive variant is sent.
        /// </summary>
        private void RB_Perkey_Ripple_random_Click(object sender, RoutedEventArgs e)
        {
            Show_Color_KBLayout_UI(false, false);
            if (RB_Perkey_Ripple_Ripple.IsChecked == true)
            {
                Perkey_SetRippon();
            }
            else
            {
                Perkey_SetReactive();
            }
        }
        private void RB_Perkey_Ripple_custom_Click(object sender, RoutedEventArgs e)
        {
            Show_Color_KBLayout_UI(true, false);
            byte R = Global.RW_REG.Ripple_R;
            byte G = Global.RW_REG.Ripple_G;
            byte B = Global.RW_REG.Ripple_B;
            if (RB_Perkey_Ripple_Ripple.IsChecked == true)
            {
                Perkey_SetRipponColor(R, G, B);
            }
            else
            {
                Perkey_SetReactiveColor(R, G, B);
            }
            UpdateRGBText();
        }
        /// <summary>
        /// Switching between Ripple and Reactive keeps the current random or custom choice.
        /// </summary>
        private void RB_Perkey_Ripple_Ripple_Click(object sender, RoutedEventArgs e)
        {
            if (RB_Perkey_Ripple_custom.IsChecked == true)
            {
                Show_Color_KBLayout_UI(true, false);
                byte R = Global.RW_REG.Ripple_R;
                byte G = Global.RW_REG.Ripple_G;
                byte B = Global.RW_REG.Ripple_B;
                Perkey_SetRipponColor(R, G, B);
                UpdateRGBText();
            }
            else
            {
                Show_Color_KBLayout_UI(false, false);
                Perkey_SetRippon();
            }
        }
        private void RB_Perkey_Ripple_Reactive_Click(object sender, RoutedEventArgs e)
        {
            if (RB_Perkey_Ripple_custom.IsChecked == true)
            {
                Show_Color_KBLayout_UI(true, false);
                byte R = Global.RW_REG.Ripple_R;
                byte G = Global.RW_REG.Ripple_G;
                byte B = Global.RW_REG.Ripple_B;
                Perkey_SetReactiveColor(R, G, B);
                UpdateRGBText();
            }
            else
            {
                Show_Color_KBLayout_UI(false, false);
                Perkey_SetReactive();
            }
        }
        /// <summary>
        /// Recomputes both speed and brightness from the radios and sends them together, because
        /// this command carries both. Level n maps to 2n, so level 3 sends 0x06; with no speed
        /// radio checked, the previous speed is kept.
        /// </summary>
        private void led_speed_click(object sender, RoutedEventArgs e)
        {
            if (led_speed_0.IsChecked == true)
                _Perkey_speed = 0;
            else if (led_speed_1.IsChecked == true)
                _Perkey_speed = 1;
            else if (led_speed_2.IsChecked == true)
                _Perkey_speed = 2;

            int br = 0;

            if (led_brightness_0.IsChecked == true)
                br = 0;
            else if (led_brightness_1.IsChecked == true)
                br = 1;
            else if (led_brightness_2.IsChecked == true)
                br = 2;
            else if (led_brightness_3.IsChecked == true)
                br = 3;
            else if (led_brightness_4.IsChecked == true)
                br = 4;

            switch (br)
            {
                case 0:
                    _Perkey_brightness = 0x00;
                    break;
                case 1:
                    _Perkey_brightness = 0x02;
                    break;
                case 2:
                    _Perkey_brightness = 0x04;
                    break;
                case 3:
                    _Perkey_brightness = 0x06;
                    break;
                case 4:
                    _Perkey_brightness = 0x08;
                    break;
            }

            Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_SET_BRIGHTNESS_SPEED,
                                                                _Perkey_brightness, _Perkey_speed);
        }
        #endregion PerKey

        #region Perkey
        /// <summary>
        /// Despite the clear-all role, this sends HK_LED_PERKEY_LOAD to the tray.
        /// </summary>
        private void Perkey_SetClearAll()
        {
            Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_LOAD);
        }

        private void Perkey_SetBreathRandomColor()
        {
            Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_BREATH_RANDOM);
            SetSleepTimer();
        }
        /// <summary>
        /// A pure black custom colour is sent as red 0xff; the blink, ripple and reactive colour
        /// senders do the same, so an effect never receives an all-zero colour. Every per-key
        /// effect sender then resends the sleep timeout through SetSleepTimer.
        /// </summary>
        private void Perkey_SetBreathWithColor(byte red, byte green, byte blue)
        {
            if (red == 0 && green == 0 && blue == 0)
                red = 0xff;
            Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_BREATH_COLOR_DEFINE,
                                                         red, green, blue);
            SetSleepTimer();
        }
        private void Perkey_SetStatic()
        {
        }
        private void Perkey_SetWave()
        {
            Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_WAVE);
            SetSleepTimer();
        }
        private void Perkey_SetBlinkRandomColor()
        {
            Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_BLINK_RANDOM);
            SetSleepTimer();
        }
        private void Perkey_SetBlinkWithColor(byte red, byte green, byte blue)
        {
            if (red == 0 && green == 0 && blue == 0)
                red = 0xff;
            Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_BLINK_COLOR_DEFINE,
                                                         red, green, blue);
            SetSleepTimer();
        }

        /// <summary>
        /// Scales blue from 0-255 to 0-200 before writing the key directly through SetLEDStatus:
        /// 255 becomes 200 and 128 becomes round(100.39) = 100. Red and green pass unchanged.
        /// Unlike the effect senders, this path does not go through the tray.
        /// </summary>
        private void Perkey_SetStaticKeyRGB(byte key, byte red, byte green, byte blue)
        {
            byte blue_tmp = (byte)Math.Round((double)(blue * 0.7843137254901961), 0);
            SetLEDStatus(1, key, red, green, blue_tmp);
        }
        private void Perkey_SetRippon()
        {
            Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_RIPPLE);
            SetSleepTimer();
        }
        private void Perkey_SetRipponColor(byte red, byte green, byte blue)
        {
            if (red == 0 && green == 0 && blue == 0)
                red = 0xff;
            Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_RIPPLE_COLOR_DEFINE,
                                                         red, green, blue);
            SetSleepTimer();
        }
        private void Perkey_SetReactive()
        {
            Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_REACTIVE_DEFAULT);
            SetSleepTimer();
        }
        private void Perkey_SetReactiveColor(byte red, byte green, byte blue)
        {
            if (red == 0 && green == 0 && blue == 0)
                red = 0xff;
            Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_REACTIVE_DEFINE,
                                                         red, green, blue);
            SetSleepTimer();
        }
        private void Perkey_SetScan()
        {
            Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_SCAN);
            SetSleepTimer();
        }
        private void Perkey_SetSnake()
        {
            Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_SNAKE);
            SetSleepTimer();
        }
        private void Perkey_SetRandom()
        {
            Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_RANDOM);
            SetSleepTimer();
        }
        private void Perkey_SetLedBrightnessAndSpeed(byte brightness, byte speed)
        {
            Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_RANDOM);
        }
        #endregion Perkey

        #region Keyboard
        /// <summary>
        /// Every keyboard effect handler follows the same sequence: store the mode in kb_color and
        /// in the MODE slot, force all three zone enables to 1, push the array, and show the
        /// radio's tooltip as the mode label.
        /// </summary>
        private void RB_KB_Effect_wave_Click(object sender, RoutedEventArgs e)
        {
            Global.kb_color._iKbMode = (int)KB_Mode.WAVE;
            Global.kled_kb_array[(int)KB_LED_ARRAY.MODE] =
                (byte)Global.kb_color._iKbMode;
            Global.kb_color._iKbLeft = 0x1;
            Global.kb_color._iKbMid = 0x1;
            Global.kb_color._iKbRight = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.LEFT_ENABLE] = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.MIDDLE_ENABLE] = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.RIGHT_ENABLE] = 0x1;
            Global.garnelia_msg.SendArrayToHkeyTray();
            T_KB_Effect_mode.Text = RB_KB_Effect_wave.ToolTip.ToString();
        }
        private void RB_KB_Effect_Breath_Click(object sender, RoutedEventArgs e)
        {
            Global.kb_color._iKbMode = (int)KB_Mode.BREATH;
            Global.kled_kb_array[(int)KB_LED_ARRAY.MODE] =
                (byte)Global.kb_color._iKbMode;
            Global.kb_color._iKbLeft = 0x1;
            Global.kb_color._iKbMid = 0x1;
            Global.kb_color._iKbRight = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.LEFT_ENABLE] = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.MIDDLE_ENABLE] = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.RIGHT_ENABLE] = 0x1;
            Global.garnelia_msg.SendArrayToHkeyTray();
            T_KB_Effect_mode.Text = RB_KB_Effect_Breath.ToolTip.ToString();
        }
        private void RB_KB_Effect_cycle_Click(object sender, RoutedEventArgs e)
        {
            Global.kb_color._iKbMode = (int)KB_Mode.CYCLE;
            Global.kled_kb_array[(int)KB_LED_ARRAY.MODE] =
                (byte)Global.kb_color._iKbMode;
            Global.kb_color._iKbLeft = 0x1;
            Global.kb_color._iKbMid = 0x1;
            Global.kb_color._iKbRight = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.LEFT_ENABLE] = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.MIDDLE_ENABLE] = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.RIGHT_ENABLE] = 0x1;
            Global.garnelia_msg.SendArrayToHkeyTray();
            T_KB_Effect_mode.Text = RB_KB_Effect_cycle.ToolTip.ToString();
        }
        private void RB_KB_Effect_random_Click(object sender, RoutedEventArgs e)
        {
            Global.kb_color._iKbMode = (int)KB_Mode.ALTERNATE;
            Global.kled_kb_array[(int)KB_LED_ARRAY.MODE] =
                (byte)Global.kb_color._iKbMode;
            Global.kb_color._iKbLeft = 0x1;
            Global.kb_color._iKbMid = 0x1;
            Global.kb_color._iKbRight = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.LEFT_ENABLE] = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.MIDDLE_ENABLE] = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.RIGHT_ENABLE] = 0x1;
            Global.garnelia_msg.SendArrayToHkeyTray();
            T_KB_Effect_mode.Text = RB_KB_Effect_random.ToolTip.ToString();
        }
        private void RB_KB_Effect_Flash_Click(object sender, RoutedEventArgs e)
        {
            Global.kb_color._iKbMode = (int)KB_Mode.FLASH;
            Global.kled_kb_array[(int)KB_LED_ARRAY.MODE] =
                (byte)Global.kb_color._iKbMode;
            Global.kb_color._iKbLeft = 0x1;
            Global.kb_color._iKbMid = 0x1;
            Global.kb_color._iKbRight = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.LEFT_ENABLE] = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.MIDDLE_ENABLE] = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.RIGHT_ENABLE] = 0x1;
            Global.garnelia_msg.SendArrayToHkeyTray();
            T_KB_Effect_mode.Text = RB_KB_Effect_Flash.ToolTip.ToString();
        }
        private void RB_KB_Effect_Dance_Click(object sender, RoutedEventArgs e)
        {
            Global.kb_color._iKbMode = (int)KB_Mode.DANCE;
            Global.kled_kb_array[(int)KB_LED_ARRAY.MODE] =
                (byte)Global.kb_color._iKbMode;
            Global.kb_color._iKbLeft = 0x1;
            Global.kb_color._iKbMid = 0x1;
            Global.kb_color._iKbRight = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.LEFT_ENABLE] = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.MIDDLE_ENABLE] = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.RIGHT_ENABLE] = 0x1;
            Global.garnelia_msg.SendArrayToHkeyTray();
            T_KB_Effect_mode.Text = RB_KB_Effect_Dance.ToolTip.ToString();
        }
        private void RB_KB_Effect_Tempo_Click(object sender, RoutedEventArgs e)
        {
            Global.kb_color._iKbMode = (int)KB_Mode.TEMPO;
            Global.kled_kb_array[(int)KB_LED_ARRAY.MODE] =
                (byte)Global.kb_color._iKbMode;
            Global.kb_color._iKbLeft = 0x1;
            Global.kb_color._iKbMid = 0x1;
            Global.kb_color._iKbRight = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.LEFT_ENABLE] = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.MIDDLE_ENABLE] = 0x1;
            Global.kled_kb_array[(int)KB_LED_ARRAY.RIGHT_ENABLE] = 0x1;
            Global.garnelia_msg.SendArrayToHkeyTray();
            T_KB_Effect_mode.Text = RB_KB_Effect_Tempo.ToolTip.ToString();
        }

        /// <summary>
        /// Reads level 0 to 5 from the radios (0 if none is checked) and routes by keyboard type.
        /// Type 1 sends the raw level; types 2, 6 and 22 update kb_color and the array; type 3
        /// sends the encoded brightness with the current speed. Level 5 matches no per-key case, so
        /// _Perkey_brightness would keep the raw 5, but Init_UI removes that radio for types 2, 3,
        /// 6 and 22.
        /// </summary>
        private void led_brightness_clicked(object sender, RoutedEventArgs e)
        {
            int br = 0;
            if (led_brightness_0.IsChecked == true)
                br = 0;
            else if (led_brightness_1.IsChecked == true)
                br = 1;
            else if (led_brightness_2.IsChecked == true)
                br = 2;
            else if (led_brightness_3.IsChecked == true)
                br = 3;
            else if (led_brightness_4.IsChecked == true)
                br = 4;
            else if (led_brightness_5.IsChecked == true)
                br = 5;
            _Perkey_brightness = (byte)br;

            if (KBType == 1 /*KBWader & bigball*/)
            {
                Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_KBRGB1_STATUS, (byte)br);
            }
            else if ((KBType == 2) || // Keyboard
                     (KBType == 6) ||
                     (KBType == 22))
            {
                // Level 0 turns the keyboard off via ON_OFF and leaves the BRIGHTNESS slot as it
                // was. Other levels set ON_OFF and write the level into BRIGHTNESS; both paths
                // keep all zones enabled and push the array.
                if (br == 0)
                {
                    Global.kb_color._iKbBrightness = br;
                    Global.kb_color._iKbStatus = 0x0;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.ON_OFF] = 0x0;
                    Global.kb_color._iKbLeft = 0x1;
                    Global.kb_color._iKbMid = 0x1;
                    Global.kb_color._iKbRight = 0x1;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.LEFT_ENABLE] = 0x1;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.MIDDLE_ENABLE] = 0x1;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.RIGHT_ENABLE] = 0x1;
                    Global.garnelia_msg.SendArrayToHkeyTray();
                }
                else
                {
                    Global.kb_color._iKbBrightness = br;
                    Global.kb_color._iKbStatus = 0x1;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.ON_OFF] = 0x1;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.BRIGHTNESS] =
                                                (byte)Global.kb_color._iKbBrightness;
                    Global.kb_color._iKbLeft = 0x1;
                    Global.kb_color._iKbMid = 0x1;
                    Global.kb_color._iKbRight = 0x1;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.LEFT_ENABLE] = 0x1;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.MIDDLE_ENABLE] = 0x1;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.RIGHT_ENABLE] = 0x1;
                    Global.garnelia_msg.SendArrayToHkeyTray();
                }
            }
            else if (KBType == 3 /*Perkey*/)
            {
                if (led_speed_0.IsChecked == true)
                    _Perkey_speed = 0;
                else if (led_speed_1.IsChecked == true)
                    _Perkey_speed = 1;
                else if (led_speed_2.IsChecked == true)
                    _Perkey_speed = 2;
                switch (br)
                {
                    case 0:
                        _Perkey_brightness = 0x00;
                        break;
                    case 1:
                        _Perkey_brightness = 0x02;
                        break;
                    case 2:
                        _Perkey_brightness = 0x04;
                        break;
                    case 3:
                        _Perkey_brightness = 0x06;
                        break;
                    case 4:
                        _Perkey_brightness = 0x08;
                        break;
                }
                Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_PERKEY_SET_BRIGHTNESS_SPEED,
                                                                   _Perkey_brightness, _Perkey_speed);
            }

            UpdateGridColor(br);
        }
        /// <summary>
        /// Enables the colour grid only when brightness is nonzero and the current mode takes a
        /// colour. For types 2 and 6 that is any non-effect mode; for type 3 it is static mode or
        /// an effect with a custom colour. Type 1, type 22 and every other case leave the grid as
        /// it was.
        /// </summary>
        private void UpdateGridColor(int br)
        {
            if (KBType == 1 /*KBWader & bigball*/)
            {
            }
            else if (KBType == 2 || KBType == 6) // Keyboard
            {
                if (RB_LEDMode_KB_Effect.IsChecked == true)
                {
                }
                else
                {
                    grid_color.IsEnabled = (br == 0) ? false : true;
                }
            }
            else if (KBType == 3) // Perkey
            {
                if (RB_LEDMode_Perkey_static.IsChecked == true)
                {
                    grid_color.IsEnabled = (br == 0) ? false : true;
                }
                else // Effect Mode
                {
                    if (RB_PerKey_Effect_Breath.IsChecked == true &&
                        RB_Perkey_Breath_custom.IsChecked == true)
                    {
                        grid_color.IsEnabled = (br == 0) ? false : true;
                    }
                    if (RB_PerKey_Effect_Blink.IsChecked == true &&
                        RB_Perkey_Blink_custom.IsChecked == true)
                    {
                        grid_color.IsEnabled = (br == 0) ? false : true;
                    }
                    if (RB_PerKey_Effect_ripple.IsChecked == true &&
                        RB_Perkey_Ripple_custom.IsChecked == true)
                    {
                        grid_color.IsEnabled = (br == 0) ? false : true;
                    }
                }
            }
        }
        /// <summary>
        /// Public entry for an external on/off change. Status 0 marks types 2, 6 and 22 off and
        /// checks the level 0 radio for every type. Any other status is replaced by the stored
        /// KBbrightness and mapped the way UpdateBrightnessStatus does, but without the KBStatus
        /// override and without a level 5 case. Nothing is sent to the tray here.
        /// </summary>
        public void UpdateKbStatus(int status)
        {
            if (status == 0)
            {
                if ((KBType == 2) || // Keyboard
                    (KBType == 6) ||
                    (KBType == 22))
                {
                    Global.kb_color._iKbStatus = 0x0;
                    Global.kled_kb_array[(int)KB_LED_ARRAY.ON_OFF] = 0x0;
                    Global.kb_color._iKbBrightness = 0x0;
                }
                led_brightness_0.IsChecked = true;
                grid_color.IsEnabled = false;
            }
            else
            {
                status = Global.RW_REG.KBbrightness;
                if (KBType == 3) // Perkey
                {
                    switch (status)
                    {
                        case 0x00:
                            _Perkey_brightness = 0x00;
                            led_brightness_0.IsChecked = true;
                            break;
                        case 0x02:
                            _Perkey_brightness = 0x02;
                            led_brightness_1.IsChecked = true;
                            break;
                        case 0x04:
                            _Perkey_brightness = 0x04;
                            led_brightness_2.IsChecked = true;
                            break;
                        case 0x06:
                            _Perkey_brightness = 0x06;
                            led_brightness_3.IsChecked = true;
                            break;
                        case 0x08:
                            _Perkey_brightness = 0x08;
                            led_brightness_4.IsChecked = true;
                            break;
                    }

                    switch (Global.RW_REG.PerkeySpeed)
                    {
                        case 0x00:
                            _Perkey_speed = 0x00;
                            led_speed_0.IsChecked = true;
                            break;
                        case 0x01:
                            _Perkey_speed = 0x01;
                            led_speed_1.IsChecked = true;
                            break;
                        case 0x02:
                            _Perkey_speed = 0x02;
                            led_speed_2.IsChecked = true;
                            break;
                    }
                }
                else if ((KBType == 2) || // Keyboard
                         (KBType == 6) ||
                         (KBType == 22))
                {
                    switch (status) // level: 0,1,2,3
                    {
                        case 0x00:
                            Global.kb_color._iKbStatus = 0x0;
                            Global.kled_kb_array[(int)KB_LED_ARRAY.ON_OFF] = 0x0;
                            led_brightness_0.IsChecked = true;
                            break;
                        case 0x01:
                            Global.kb_color._iKbStatus = 0x1;
                            Global.kled_kb_array[(int)KB_LED_ARRAY.ON_OFF] = 0x1;
                            Global.kled_kb_array[(int)KB_LED_ARRAY.BRIGHTNESS] = 0x01;
                            led_brightness_1.IsChecked = true;
                            break;
                        case 0x02:
                            Global.kb_color._iKbStatus = 0x1;
                            Global.kled_kb_array[(int)KB_LED_ARRAY.ON_OFF] = 0x1;
                            Global.kled_kb_array[(int)KB_LED_ARRAY.BRIGHTNESS] = 0x02;
                            led_brightness_2.IsChecked = true;
                            break;
                        case 0x03:
                            Global.kb_color._iKbStatus = 0x1;
                            Global.kled_kb_array[(int)KB_LED_ARRAY.ON_OFF] = 0x1;
                            Global.kled_kb_array[(int)KB_LED_ARRAY.BRIGHTNESS] = 0x03;
                            led_brightness_3.IsChecked = true;
                            break;
                        case 0x04:
                            Global.kb_color._iKbStatus = 0x1;
                            Global.kled_kb_array[(int)KB_LED_ARRAY.ON_OFF] = 0x1;
                            Global.kled_kb_array[(int)KB_LED_ARRAY.BRIGHTNESS] = 0x04;
                            led_brightness_4.IsChecked = true;
                            break;
                    }
                    Global.kb_color._iKbBrightness = status;
                }

                // Colour editing is allowed only with nonzero brightness and with neither effect
                // mode checked.
                if (status != 0 &&
                    (!(RB_LEDMode_Perkey_Effect.IsChecked == true) &&
                     !(RB_LEDMode_KB_Effect.IsChecked == true)))
                    grid_color.IsEnabled = true;
                else
                    grid_color.IsEnabled = false;
            }
        }
        /// <summary>
        /// Sets the brightness and speed radios from a stored level. A zero KBStatus forces level 0
        /// for types 2, 3, 6 and 22. Per-key values are the encoded 0, 2, 4, 6 and 8, so an odd
        /// value such as 3 checks no radio and leaves _Perkey_brightness unchanged. Types 2, 6 and
        /// 22 use 0 to 4, and the final branch also accepts 5. Only the model and array change;
        /// nothing is sent to the tray.
        /// </summary>
        public void UpdateBrightnessStatus(int status)
        {
            if (KBType == 3) // Perkey
            {
                if (Global.RW_REG.KBStatus == 0)//bios off
                    status = 0;
                switch (status)
                {
                    case 0x00:
                        _Perkey_brightness = 0x00;
                        led_brightness_0.IsChecked = true;
                        break;
                    case 0x02:
                        _Perkey_brightness = 0x02;
                        led_brightness_1.IsChecked = true;
                        break;
                    case 0x04:
                        _Perkey_brightness = 0x04;
                        led_brightness_2.IsChecked = true;
                        break;
                    case 0x06:
                        _Perkey_brightness = 0x06;
                        led_brightness_3.IsChecked = true;
                        break;
                    case 0x08:
                        _Perkey_brightness = 0x08;
                        led_brightness_4.IsChecked = true;
                        break;
                }

                switch (Global.RW_REG.PerkeySpeed)
                {
                    case 0x00:
                        _Perkey_speed = 0x00;
                        led_speed_0.IsChecked = true;
                        break;
                    case 0x01:
                        _Perkey_speed = 0x01;
                        led_speed_1.IsChecked = true;
                        break;
                    case 0x02:
                        _Perkey_speed = 0x02;
                        led_speed_2.IsChecked = true;
                        break;
                }
            }
            else if ((KBType == 2) || // Keyboard
                     (KBType == 6) ||
                     (KBType == 22))
            {
                // A keyboard reported off overrides the requested level, so the level 0 radio is
                // checked and ON_OFF is cleared.
                if (Global.RW_REG.KBStatus == 0)//bios off
                    status = 0;
                switch (status) // level: 0,1,2,3
                {
                    case 0x00:
                        Global.kb_color._iKbStatus = 0x0;
                        Global.kled_kb_array[(int)KB_LED_ARRAY.ON_OFF] = 0x0;
                        led_brightness_0.IsChecked = true;
                        break;
                    case 0x01:
                        Global.kb_color._iKbStatus = 0x1;
                        Global.kled_kb_array[(int)KB_LED_ARRAY.ON_OFF] = 0x1;
                        Global.kled_kb_array[(int)KB_LED_ARRAY.BRIGHTNESS] = 0x01;
                        led_brightness_1.IsChecked = true;
                        break;
                    case 0x02:
                        Global.kb_color._iKbStatus = 0x1;
                        Global.kled_kb_array[(int)KB_LED_ARRAY.ON_OFF] = 0x1;
                        Global.kled_kb_array[(int)KB_LED_ARRAY.BRIGHTNESS] = 0x02;
                        led_brightness_2.IsChecked = true;
                        break;
                    case 0x03:
                        Global.kb_color._iKbStatus = 0x1;
                        Global.kled_kb_array[(int)KB_LED_ARRAY.ON_OFF] = 0x1;
                        Global.kled_kb_array[(int)KB_LED_ARRAY.BRIGHTNESS] = 0x03;
                        led_brightness_3.IsChecked = true;
                        break;
                    case 0x04:
                        Global.kb_color._iKbStatus = 0x1;
                        Global.kled_kb_array[(int)KB_LED_ARRAY.ON_OFF] = 0x1;
                        Global.kled_kb_array[(int)KB_LED_ARRAY.BRIGHTNESS] = 0x04;
                        led_brightness_4.IsChecked = true;
                        break;
                }
                Global.kb_color._iKbBrightness = status;
            }
            else/*KBWader & bigball*/
            {
                switch (status)
                {
                    case 0x00:
                        led_brightness_0.IsChecked = true;
                        break;
                    case 0x01:
                        led_brightness_1.IsChecked = true;
                        break;
                    case 0x02:
                        led_brightness_2.IsChecked = true;
                        break;
                    case 0x03:
                        led_brightness_3.IsChecked = true;
                        break;
                    case 0x04:
                        led_brightness_4.IsChecked = true;
                        break;
                    case 0x05:
                        led_brightness_5.IsChecked = true;
                        break;
                }
            }

            if (status != 0 &&
                (!(RB_LEDMode_Perkey_Effect.IsChecked == true) &&
                 !(RB_LEDMode_KB_Effect.IsChecked == true)))
            {
                grid_color.IsEnabled = true;
            }
            else
            {
                grid_color.IsEnabled = false;
            }
        }
        #endregion Keyboard

        #region Sleep Timer
        /// <summary>
        /// Reloads the cached timeout from RW_REG, then reselects the combos. It must run after the
        /// combos have item sources.
        /// </summary>
        public void LoadKBSleepTimer()
        {
            UpdateCurrentSleepTimer();
            UpdateSleepTimerUI();
        }
        public void UpdateCurrentSleepTimer()
        {
            kbsleeptimer.UpdateCurrentValue();
        }
        /// <summary>
        /// A disabled timer is shown as 0 even though the cached seconds are kept.
        /// </summary>
        public void UpdateSleepTimerUI()
        {
            if (kbsleeptimer.TimerON == 0)
            {
                UpdateSleepStatus(0);
            }
            else
            {
                UpdateSleepStatus(kbsleeptimer.Timer);
            }
        }
        /// <summary>
        /// 0 selects OFF and hides the combos. A value below 7200 is split into combo items: 3725
        /// gives 3725 / 60 / 60 = 1 hour, 3725 / 60 % 60 = 62 % 60 = 2 minutes and 3725 % 60 = 5
        /// seconds. Larger values show DEFAULT_SLEEP_TIME instead. In both enabled cases
        /// UpdateSleepSecCbo then fixes up the seconds list.
        /// </summary>
        private void UpdateSleepStatus(int kb_sleep_timer)
        {
            if (kb_sleep_timer.Equals(0))
            {
                RB_KBSleepTimer_OFF.IsChecked = true;
                Canvas_sleep_timer_btn.Visibility = Visibility.Hidden;
            }
            else if (kb_sleep_timer < 7200) // less than 2 hours
            {
                RB_KBSleepTimer_ON.IsChecked = true;
                Canvas_sleep_timer_btn.Visibility = Visibility.Visible;
                SetUISleepTimer(kb_sleep_timer / 60 / 60, kb_sleep_timer / 60 % 60, kb_sleep_timer % 60);
                UpdateSleepSecCbo();
            }
            else
            {
                RB_KBSleepTimer_ON.IsChecked = true;
                Canvas_sleep_timer_btn.Visibility = Visibility.Visible;
                SetUISleepTimer(0, 0, DEFAULT_SLEEP_TIME);
                UpdateSleepSecCbo();
            }
        }
        /// <summary>
        /// Selects the combo items while sleep_timer_init is held false, so
        /// SleepTimerCustom_SelectionChanged sends nothing. A time under 5 seconds with zero hours
        /// and minutes is raised to 0:00:05 through one recursive call. The flag is set to true on
        /// exit whatever it was on entry.
        /// </summary>
        private void SetUISleepTimer(int hh, int mm, int ss)
        {
            sleep_timer_init = false;
            if (hh.Equals(0) && mm.Equals(0) && ss < MIN_KB_SLEEP_TIME)
            {
                SetUISleepTimer(0, 0, 5);
            }
            else
            {
                SleepTimerHourCustom.SelectedItem = hh;
                SleepTimerMinCustom.SelectedItem = mm;
                SleepTimerSecCustom.SelectedItem = ss;
            }
            sleep_timer_init = true;
        }

        /// <summary>
        /// Only TimerON changes in the cache; Timer keeps its seconds, so turning the timer back on
        /// restores the last value. The tray receives a single 0 byte.
        /// </summary>
        private void RB_KBSleepTimer_OFF_Click(object sender, RoutedEventArgs e)
        {
            kbsleeptimer.TimerON = (int)EcOffOn.OFF;
            Canvas_sleep_timer_btn.Visibility = Visibility.Hidden;
            Global.garnelia_msg.SendToHKTray((int)Command.HK_KB_SLEEP_TIME_SET, 0x00);
        }
        /// <summary>
        /// TimerON and the combo canvas change before the seconds are checked; a cached value under
        /// 5 seconds is raised to 5 before the combos are set.
        /// </summary>
        private void RB_KBSleepTimer_ON_Click(object sender, RoutedEventArgs e)
        {
            kbsleeptimer.TimerON = (int)EcOffOn.ON;
            Canvas_sleep_timer_btn.Visibility = Visibility.Visible;
            if (kbsleeptimer.Timer < MIN_KB_SLEEP_TIME)
                kbsleeptimer.Timer = MIN_KB_SLEEP_TIME;
            SetUISleepTimer(kbsleeptimer.Timer / 60 / 60,
                            kbsleeptimer.Timer / 60 % 60,
                            kbsleeptimer.Timer % 60);
            // Re-sends the stored seconds, raised to the minimum, as low and high byte after 0xff.
            // The combos are set first while sleep_timer_init is held false, so setting them sends
            // nothing.
            Global.garnelia_msg.SendToHKTray((int)Command.HK_KB_SLEEP_TIME_SET, 0xff,
                                    (byte)(kbsleeptimer.Timer % 256),
                                    (byte)(kbsleeptimer.Timer / 256));
        }
        /// <summary>
        /// Shared by the three combos and ignored while sleep_timer_init is false or any combo has
        /// no selection. Total seconds are ss + 60 mm + 3600 hh, sent after 0xff as low byte then
        /// high byte: 1:02:05 is 3725 = 14 * 256 + 141, sent as 141 and 14. A total under 5 seconds
        /// with zero hours and minutes instead selects 5 seconds, and that change re-enters this
        /// handler, which sends 5.
        /// </summary>
        private void SleepTimerCustom_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (sleep_timer_init == false)
                return;
            Func<int, byte> HighByte = x => (byte)(x / 256);
            Func<int, byte> LowByte = x => (byte)(x % 256);

            if (SleepTimerSecCustom.SelectedIndex.Equals(-1) ||
                SleepTimerMinCustom.SelectedIndex.Equals(-1) ||
                SleepTimerHourCustom.SelectedIndex.Equals(-1))
            {
                return;
            }
            int hh = (int)SleepTimerHourCustom.SelectedItem;
            int mm = (int)SleepTimerMinCustom.SelectedItem;
            int ss = (int)SleepTimerSecCustom.SelectedItem;
            if (hh.Equals(0) && mm.Equals(0) && ss < MIN_KB_SLEEP_TIME)
            {
                SleepTimerSecCustom.SelectedItem = 5;
            }
            else
            {
                int all = System.Convert.ToInt32(ss + mm * 60 + hh * 60 * 60);
                kbsleeptimer.Timer = all;
                Global.garnelia_msg.SendToHKTray((int)Command.HK_KB_SLEEP_TIME_SET, 0xff,
                                            LowByte(all), HighByte(all));
            }
            UpdateSleepSecCbo();
        }
        /// <summary>
        /// Resends the combo timeout after each per-key mode or colour change. It does nothing when
        /// the OFF radio is checked or any combo lacks a selection. The byte split matches the
        /// selection handler. A short value is corrected by selecting 5 seconds, which is sent
        /// through that handler only if sleep_timer_init is true.
        /// </summary>
        private void SetSleepTimer()
        {
            Func<int, byte> HighByte = x => (byte)(x / 256);
            Func<int, byte> LowByte = x => (byte)(x % 256);
            if (SleepTimerSecCustom.SelectedIndex.Equals(-1) ||
               SleepTimerMinCustom.SelectedIndex.Equals(-1) ||
               SleepTimerHourCustom.SelectedIndex.Equals(-1))
            {
                return;
            }
            if (RB_KBSleepTimer_OFF.IsChecked == true)
            {
                return;
            }

            int hh = (int)SleepTimerHourCustom.SelectedItem;
            int mm = (int)SleepTimerMinCustom.SelectedItem;
            int ss = (int)SleepTimerSecCustom.SelectedItem;
            if (hh.Equals(0) && mm.Equals(0) && ss < MIN_KB_SLEEP_TIME)
            {
                SleepTimerSecCustom.SelectedItem = 5;
            }
            else
            {
                int all = System.Convert.ToInt32(ss + mm * 60 + hh * 60 * 60);
                kbsleeptimer.Timer = all;
                Global.garnelia_msg.SendToHKTray((int)Command.HK_KB_SLEEP_TIME_SET, 0xff,
                                            LowByte(all), HighByte(all));
            }
        }
        /// <summary>
        /// Keeps the seconds list consistent with the 5-second minimum. With zero hours and minutes
        /// and more than 55 items, the list becomes 5 to 59; once hours or minutes are nonzero and
        /// fewer than 60 items remain, it returns to 0 to 59. The selected item is saved and
        /// restored around each swap, with sleep_timer_init held false so the swap sends nothing.
        /// Hour and minute SelectedValue are unboxed as int, so both need a selection.
        /// </summary>
        private void UpdateSleepSecCbo()
        {
            if (KBType == 0) return;

            sleep_timer_init = false;
            if ((int)SleepTimerHourCustom.SelectedValue == 0 &&
                (int)SleepTimerMinCustom.SelectedValue == 0 &&
                SleepTimerSecCustom.Items.Count > (60 - MIN_KB_SLEEP_TIME))
            {
                object obj = SleepTimerSecCustom.SelectedItem;
                SleepTimerSecCustom.ItemsSource = null;
                List<int> RGB_Color_Value = new List<int>();
                for (int i = MIN_KB_SLEEP_TIME; i < 60; i++)
                    RGB_Color_Value.Add(i);
                SleepTimerSecCustom.ItemsSource = RGB_Color_Value;
                SleepTimerSecCustom.SelectedItem = obj;
            }
            else if (((int)SleepTimerHourCustom.SelectedValue != 0 ||
                      (int)SleepTimerMinCustom.SelectedValue != 0) &&
                     SleepTimerSecCustom.Items.Count < 60)
            {
                object obj = SleepTimerSecCustom.SelectedItem;
                SleepTimerSecCustom.ItemsSource = null;
                List<int> RGB_Color_Value = new List<int>();
                for (int i = 0; i < 60; i++)
                    RGB_Color_Value.Add(i);
                SleepTimerSecCustom.ItemsSource = RGB_Color_Value;
                SleepTimerSecCustom.SelectedItem = obj;
            }
            sleep_timer_init = true;
        }
        #endregion Sleep Timer


        /// <summary>
        /// Only type 2 asks the tray to restore the keyboard; for every other type the button does
        /// nothing.
        /// </summary>
        private void BTN_Reset_KB_Click(object sender, RoutedEventArgs e)
        {
            int type = KBType;
            switch (type)
            {
                case 2: //KB
                    Global.garnelia_msg.SendToHKTray((int)Command.HK_LED_KB4_RESTORE);
                    break;
            }
        }

        #region Event Handle
        /// <summary>
        /// Choosing a zone only loads that zone's stored colour into the combos; the colour is sent
        /// when the user applies one.
        /// </summary>
        private void RB_KB_Partial_left_Click(object sender, RoutedEventArgs e)
        {
            UpdateRGBText();
        }
        private void RB_KB_Partial_Mid_Click(object sender, RoutedEventArgs e)
        {
            UpdateRGBText();
        }
        private void RB_KB_Partial_right_Click(object sender, RoutedEventArgs e)
        {
            UpdateRGBText();
        }
        /// <summary>
        /// Leaving the picker puts the stored colour back into the combos, undoing the hover
        /// preview.
        /// </summary>
        private void BTN_color_picker_MouseLeave(object sender, MouseEventArgs e)
        {
            UpdateRGBText();
        }
        /// <summary>
        /// Entering or leaving a zone radio only forces grid_KB_ALL to redraw.
        /// </summary>
        private void RB_KB_Partial_MouseLeave(object sender, MouseEventArgs e)
        {
            grid_KB_ALL.InvalidateVisual();
        }

        private void RB_KB_Partial_MouseEnter(object sender, MouseEventArgs e)
        {
            grid_KB_ALL.InvalidateVisual();
        }

        /// <summary>
        /// Starts a rectangle selection, only for per-key keyboards in static mode. Without Ctrl, a
        /// click inside a key's bounds unchecks every other key and leaves that key as it was,
        /// while a click elsewhere unchecks all keys. With Ctrl, keys already checked and found in
        /// kbl go into kbl_keep so the drag cannot uncheck them. Mouse capture keeps move and
        /// release events coming to main even after the pointer leaves it.
        /// </summary>
        private void main_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            Debug.WriteLine("Down");
            if (KBType != 3 || RB_LEDMode_Perkey_static.IsChecked == false)
            {
                return;
            }
            // The rectangle is positioned by its top-left Margin inside main and starts at zero
            // size.
            start_point = e.GetPosition(this); ;
            myRect.Stroke = Brushes.White;
            myRect.StrokeDashArray = new DoubleCollection() { 2 };
            myRect.Fill = Brushes.Transparent;
            myRect.HorizontalAlignment = HorizontalAlignment.Left;
            myRect.VerticalAlignment = VerticalAlignment.Top;
            myRect.Margin = new Thickness(start_point.X, start_point.Y, 0, 0);
            myRect.Height = 0;
            myRect.Width = 0;

            if (!main.Children.Contains(myRect))
            {
                main.Children.Add(myRect);
            }

            if ((Keyboard.IsKeyDown(Key.LeftCtrl) ||
                 Keyboard.IsKeyDown(Key.RightCtrl)) == false)
            {
                // The comparisons are strict, so a click exactly on a key's edge counts as
                // outside. If bounds overlap, First takes the earliest matching key in kbl order.
                var currtKeyLocation = kbl.Where(tmp =>
                                {
                                    if ((tmp.LeftPoint < start_point.X) &&
                                        (tmp.RightPoint > start_point.X) &&
                                        (tmp.TopPoint < start_point.Y) &&
                                        (tmp.BottomPoint > start_point.Y))
                                        return true;
                                    else
                                        return false;
                                });

                if (currtKeyLocation.Count() != 0)
                {
                    foreach (CheckBox checkbox_key in canvas_kb.Children)
                    {
                        if (!currtKeyLocation.First().Name.Equals(checkbox_key.Name))
                        {
                            checkbox_key.IsChecked = false;
                        }
                    }
                }
                else
                {
                    foreach (CheckBox checkbox_key in canvas_kb.Children)
                    {
                        checkbox_key.IsChecked = false;
                    }
                }
            }
            else
            {
                foreach (CheckBox checkbox_key in canvas_kb.Children)
                {
                    if (checkbox_key.IsChecked == true)
                    {
                        int searchmatch =
                            kbl.FindIndex(x => x.Name.Equals(checkbox_key.Name));
                        if (searchmatch == -1)
                            continue;
                        kbl_keep.Add(kbl[searchmatch]);
                    }
                }
            }
            is_mouse_trigger = true;
            main.CaptureMouse();
        }

        /// <summary>
        /// Runs only while a per-key static drag is active and the left button is held. It turns
        /// the anchor and the current point into a top-left and bottom-right pair, used both for
        /// drawing and for hit testing. For example, start (100, 80) and end (60, 120) give Margin
        /// (60, 80), width 40 and height 40.
        /// </summary>
        private void main_MouseMove(object sender, MouseEventArgs e)
        {
            if (KBType != 3 || RB_LEDMode_Perkey_static.IsChecked == false)
            {
                return;
            }
            if (e.LeftButton == MouseButtonState.Released)
            {
                return;
            }
            if (is_mouse_trigger == false)
            {
                return;
            }

            end_point = e.GetPosition(this); ;
            double span_x = (end_point.X - start_point.X);
            double span_y = (end_point.Y - start_point.Y);
            if ((span_x >= 0) && (span_y >= 0))
            {
                myRect.Margin = new Thickness(start_point.X, start_point.Y, 0, 0);
                myRect.Width = span_x;
                myRect.Height = span_y;
            }
            else if ((span_x >= 0) && (span_y < 0))
            {
                myRect.Margin = new Thickness(start_point.X, end_point.Y, 0, 0);
                myRect.Width = span_x;
                myRect.Height = -span_y;
            }
            else if ((span_x < 0) && (span_y >= 0))
            {
                myRect.Margin = new Thickness(end_point.X, start_point.Y, 0, 0);
                myRect.Width = -span_x;
                myRect.Height = span_y;
            }
            else if ((span_x < 0) && (span_y < 0))
            {
                myRect.Margin = new Thickness(end_point.X, end_point.Y, 0, 0);
                myRect.Width = -span_x;
                myRect.Height = -span_y;
            }

            Point tmp_left_top;
            Point tmp_right_bottom;
            if ((span_x >= 0) && (span_y >= 0))
            {
                tmp_left_top = start_point;
                tmp_right_bottom = end_point;
            }
            else if ((span_x >= 0) && (span_y < 0))
            {
                tmp_left_top = new Point(start_point.X, end_point.Y);
                tmp_right_bottom = new Point(end_point.X, start_point.Y);
            }
            else if ((span_x < 0) && (span_y >= 0))
            {
                tmp_left_top = new Point(end_point.X, start_point.Y);
                tmp_right_bottom = new Point(start_point.X, end_point.Y);
            }
            else
            {
                tmp_left_top = end_point;
                tmp_right_bottom = start_point;
            }

            // A key counts as hit unless it lies wholly left of, right of, above or below the
            // rectangle, so partial overlap selects it. logic is a deferred query that is
            // re-evaluated by each foreach below; kbl does not change within the handler, so every
            // pass sees the same keys.
            var logic = kbl.Where(
                            tmp =>
                            {
                                return !((tmp.LeftPoint < tmp_left_top.X) && (tmp.RightPoint < tmp_left_top.X) ||
                                        (tmp.LeftPoint > tmp_right_bottom.X) && (tmp.RightPoint > tmp_right_bottom.X) ||
                                        (tmp.TopPoint < tmp_left_top.Y) && (tmp.BottomPoint < tmp_left_top.Y) ||
                                        (tmp.TopPoint > tmp_right_bottom.Y) && (tmp.BottomPoint > tmp_right_bottom.Y))
                                        ? true : false;
                            });

            // On the first move of a drag every hit key is checked. On later moves, keys still hit
            // are removed from kbl_last_time and new hits are checked. Whatever remains in
            // kbl_last_time has left the rectangle and is unchecked unless kbl_keep holds it. Key
            // boxes are matched by Name.
            if (kbl_last_time.Count.Equals(0))
            {
                foreach (var l_tmp in logic)
                {
                    foreach (CheckBox checkbox_key in canvas_kb.Children)
                    {
                        if (l_tmp.Name.Equals(checkbox_key.Name))
                        {
                            Debug.WriteLine("key=" + checkbox_key.Name);
                            checkbox_key.IsChecked = true;
                            break;
                        }
                    }
                }
            }
            else
            {
                foreach (var l_tmp in logic)
                {
                    if (kbl_last_time.Contains(l_tmp))
                    {
                        kbl_last_time.Remove(l_tmp);
                    }
                    else
                    {
                        foreach (CheckBox checkbox_key in canvas_kb.Children)
                        {
                            if (l_tmp.Name.Equals(checkbox_key.Name))
                            {
                                checkbox_key.IsChecked = true;
                                break;
                            }
                        }
                    }
                }

                if (kbl_last_time.Count != 0)
                {
                    foreach (var saveRemainTmp in kbl_last_time)
                    {
                        bool match = false;
                        foreach (var selectedKey in kbl_keep)
                        {
                            if (selectedKey.Name.Equals(saveRemainTmp.Name))
                            {
                                match = true;
                            }
                        }
                        if (match)
                        {
                            continue;
                        }

                        foreach (CheckBox checkbox_key in canvas_kb.Children)
                        {
                            if (saveRemainTmp.Name.Equals(checkbox_key.Name))
                            {
                                checkbox_key.IsChecked = false;
                                break;
                            }
                        }
                    }
                }
            }
            // Records this move's hits for the next comparison.
            kbl_last_time.Clear();
            foreach (var tmp in logic)
            {
                kbl_last_time.Add(tmp);
            }
        }

        /// <summary>
        /// Ends the drag: removes the rectangle, clears both key lists and releases capture. Since
        /// kbl_keep is refilled only on a Ctrl mouse down, a drag without Ctrl protects no keys.
        /// </summary>
        private void main_PreviewMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            if (KBType != 3 || RB_LEDMode_Perkey_static.IsChecked == false)
            {
                return;
            }
            Debug.WriteLine("Up");
            if (main.Children.Contains(myRect))
            {
                main.Children.Remove(myRect);
            }
            grid_KB_ALL.InvalidateVisual();
            is_mouse_trigger = false;
            kbl_last_time.Clear();
            kbl_keep.Clear();
            main.ReleaseMouseCapture();
        }
        /// <summary>
        /// Forwards presses from the key template to the main handler, which applies its own type
        /// and mode check, so a drag can start on a key.
        /// </summary>
        private void templateRoot_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            main_MouseLeftButtonDown(sender, e);
        }

        /// <summary>
        /// Switches the page to logo colour editing. It hides the type-specific panels, brightness,
        /// sleep timer, key layout and static panel, and shows the logo grid. The colour grid is
        /// enabled regardless of brightness, BTN_color_picker is disabled, and the boot-effect box
        /// is hidden. UpdateRGBText then loads the logo colour into the combos.
        /// </summary>
        private void RB_LEDMode_LOGO_Click(object sender, RoutedEventArgs e)
        {
            #region Show part of UI Interface
            switch (KBType)
            {
                case 0: break;
                case 1: break;
                case 2:
                    grid_KB_ALL.Visibility = Visibility.Hidden;
                    grid_KB_Partial.Visibility = Visibility.Hidden;
                    Canvas_KB_Effect.Visibility = Visibility.Hidden;
                    break;
                case 3:
                    Show_Color_KBLayout_UI(true, false);
                    grid_LED_Speed.Visibility = Visibility.Hidden;
                    Canvas_Perkey_Effect.Visibility = Visibility.Hidden;
                    break;
            }
            grid_KB_Brightness.Visibility = Visibility.Hidden;
            grid_KB_Sleep_Timer.Visibility = Visibility.Hidden;
            grid_color.IsEnabled = true;
            BTN_color_picker.IsEnabled = false;
            canvas_KB_layout.Visibility = Visibility.Hidden;
            grid_perkey_static.Visibility = Visibility.Hidden;
            GridLogo.Visibility = Visibility.Visible;
            if (_IsSupportSelectBootEffect)
            {
                ChkKBSelectBootEffect.Visibility = Visibility.Hidden;
            }
            #endregion Show part of UI Interface

            UpdateRGBText();
        }
        /// <summary>
        /// Restores brightness, sleep timer, the picker button, the boot-effect box and the layout
        /// canvas. Keyboard mode panels hidden by the click handler are not reshown here.
        /// </summary>
        private void RB_LEDMode_LOGO_Unchecked(object sender, RoutedEventArgs e)
        {
            #region Show part of UI Interface
            grid_KB_Brightness.Visibility = Visibility.Visible;
            grid_KB_Sleep_Timer.Visibility = Visibility.Visible;
            BTN_color_picker.IsEnabled = true;
            if (_IsSupportSelectBootEffect)
            {
                ChkKBSelectBootEffect.Visibility = Visibility.Visible;
            }
            #endregion Show part of UI Interface

            GridLogo.Visibility = Visibility.Hidden;
            canvas_KB_layout.Visibility = Visibility.Visible;
        }
        /// <summary>
        /// Light-bar counterpart of RB_LEDMode_LOGO_Click. Unlike the logo handler, it leaves
        /// BTN_color_picker enabled.
        /// </summary>
        private void RB_LEDMode_LightBar_Click(object sender, RoutedEventArgs e)
        {
            #region Show part of UI Interface
            switch (KBType)
            {
                case 0: break;
                case 1: break;
                case 2:
                    grid_KB_ALL.Visibility = Visibility.Hidden;
                    grid_KB_Partial.Visibility = Visibility.Hidden;
                    Canvas_KB_Effect.Visibility = Visibility.Hidden;
                    break;
                case 3:
                    Show_Color_KBLayout_UI(true, false);
                    grid_LED_Speed.Visibility = Visibility.Hidden;
                    Canvas_Perkey_Effect.Visibility = Visibility.Hidden;
                    break;
            }
            grid_KB_Brightness.Visibility = Visibility.Hidden;
            grid_KB_Sleep_Timer.Visibility = Visibility.Hidden;
            grid_color.IsEnabled = true;
            canvas_KB_layout.Visibility = Visibility.Hidden;
            grid_perkey_static.Visibility = Visibility.Hidden;
            GridLightBar.Visibility = Visibility.Visible;
            if (_IsSupportSelectBootEffect)
            {
                ChkKBSelectBootEffect.Visibility = Visibility.Hidden;
            }
            #endregion Show part of UI Interface

            UpdateRGBText();
        }
        /// <summary>
        /// Light-bar counterpart of RB_LEDMode_LOGO_Unchecked; it does not touch BTN_color_picker.
        /// </summary>
        private void RB_LEDMode_LightBar_Unchecked(object sender, RoutedEventArgs e)
        {
            #region Show part of UI Interface
            grid_KB_Brightness.Visibility = Visibility.Visible;
            grid_KB_Sleep_Timer.Visibility = Visibility.Visible;
            if (_IsSupportSelectBootEffect)
            {
                ChkKBSelectBootEffect.Visibility = Visibility.Visible;
            }
            #endregion Show part of UI Interface

            GridLightBar.Visibility = Visibility.Hidden;
            canvas_KB_layout.Visibility = Visibility.Visible;
        }
        /// <summary>
        /// Dims the light-bar radio to 30 percent and disables it while an effect mode is active.
        /// It acts only when the light bar exists, since otherwise Init_UI removed the radio.
        /// </summary>
        private void DisableLightBar()
        {
            if (Global.support_bit.LightBar)
            {
                RB_LEDMode_LightBar.Opacity = 0.3;
                RB_LEDMode_LightBar.IsEnabled = false;
            }
            
        }
        private void EnableLightBar()
        {
            if (Global.support_bit.LightBar)
            {
                RB_LEDMode_LightBar.Opacity = 1;
                RB_LEDMode_LightBar.IsEnabled = true;
            }
        }

        #region Keyboard Effect When Boot OS
        /// <summary>
        /// Sends 1 when the box is ticked and 0 when it is cleared. When boot effects are
        /// unsupported, the box stays hidden and this is never raised by the user.
        /// </summary>
        private void ChkKBSelectBootEffect_Click(object sender, RoutedEventArgs e)
        {
            if (ChkKBSelectBootEffect.IsChecked == true)
            {
                Global.garnelia_msg.SendToHKTray((int)Command.HK_SET_KB_EFFECT_ON_BIOS_BOOT, 0x01);
            }
            else
            {
                Global.garnelia_msg.SendToHKTray((int)Command.HK_SET_KB_EFFECT_ON_BIOS_BOOT, 0x00);
            }
        }
        #endregion Keyboard Effect When Boot OS
        #endregion Event Handle
    }
}
