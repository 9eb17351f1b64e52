/*
 * Shows and changes keyboard, logo and light-bar lighting for four keyboard kinds read from the
 * registry helper: 0 (no keyboard lighting), 1 (white), 2 (left, middle and right zones) and 3
 * (per key). Init_UI must run once first: it stores the kind, removes the panels that kind lacks,
 * fills the color and timer combo boxes and loads the sleep timer. Open_UI then refreshes
 * brightness, swatches and boot-effect state each time the page is shown. Most changes write the
 * shared Global.kb_color and Global.kled_kb_array state and post a message or the whole array to
 * the tray helper through Global.garnelia_msg; only per-key static colors go straight to the
 * native library. Set_color sends colors from the three combo boxes, which the image sampler, the
 * swatches or typing fill, to whichever mode button is checked, and on per-key keyboards a dragged
 * rectangle checks key boxes by hit-testing cached key bounds.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Input;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Linq;
using System.Timers;
using System.Windows.Media.Imaging;

namespace CC
{
    /// <summary>
    /// Page_LED_Device.xaml 的互動邏輯
    /// </summary>
    public partial class Page_LED_Device : UserControl
    {
        /// <summary>
        /// Only these two calls reach the native lighting library directly, using the Cdecl
        /// convention. Every other lighting change on this page goes to the tray helper through
        /// Global.garnelia_msg.
        /// </summary>
        [DllImport("perkey_api.dll", CallingConvention = CallingConvention.Cdecl)]
        public extern static IntPtr InitPerkeyIo();

        /// <summary>
        /// Takes a command byte and four data bytes; Perkey_SetStaticKeyRGB passes command 0x01,
        /// then the key code, then red, green and blue.
        /// </summary>
        [DllImport("perkey_api.dll", CallingConvention = CallingConvention.Cdecl)]
        public extern static void SetLEDStatus(Byte cmd, Byte data0, Byte data1, Byte data2, Byte data3);


        /// <summary>
        /// Per-key brightness and speed as posted in message 530. For keyboard kind 3, brightness
        /// holds the device codes 0, 2, 4, 6 or 10 rather than the button level, and speed holds 0
        /// to 2.
        /// </summary>
        byte _Perkey_brightness, _Perkey_speed;
        /// <summary>
        /// Keyboard kind set by Init_UI. Nearly every handler branches on it, and it stays 0 until
        /// Init_UI runs, so Open_UI before Init_UI skips all keyboard refreshes.
        /// </summary>
        int KBType = 0;
        /// <summary>
        /// Set when a color combo box gets keyboard focus and cleared by every mouse-driven
        /// sampler. txt_color_selectionChanged applies a color only while it is set, so text
        /// written during hover previews is not sent.
        /// </summary>
        bool txt_color_isKeyboardFocus = false;
        /// <summary>
        /// Local copy of the sleep-timer length in seconds and its on flag. It is loaded from the
        /// registry helper and then changed by the timer controls.
        /// </summary>
        KBSleepTimer kbsleeptimer = new KBSleepTimer();
        /// <summary>
        /// Gate for SleepTimerCustom_SelectionChanged. Code clears it while it sets the timer combo
        /// boxes or swaps their item lists, so those changes post no timer message, and sets it
        /// again afterwards.
        /// </summary>
        bool sleep_timer_init = false;
        /// <summary>
        /// Cached result of SupportSelectBootEffect, read in Init_UI. While false, the boot-effect
        /// check box stays hidden and no handler touches it.
        /// </summary>
        bool _IsSupportSelectBootEffect = false;
        /// <summary>
        /// Shortest sleep time in seconds. When hours and minutes are both 0, the seconds list
        /// starts at this value and any smaller choice is raised to it.
        /// </summary>
        const int MIN_KB_SLEEP_TIME = 5;
        /// <summary>
        /// Seconds shown when the stored length is two hours or more, since the hour list (0 and 1)
        /// cannot show such a value.
        /// </summary>
        const int DEFAULT_SLEEP_TIME = 30;
        /// <summary>
        /// Drag corners in page coordinates: start_point comes from the mouse press, and end_point
        /// from the latest move during the drag.
        /// </summary>
        System.Windows.Point start_point = default(System.Windows.Point);
        System.Windows.Point end_point = default(System.Windows.Point);
        /// <summary>
        /// True from a per-key mouse press until release. main_MouseMove ignores moves when it is
        /// false, so a button pressed outside the page starts no selection.
        /// </summary>
        bool is_mouse_trigger = false;
        /// <summary>
        /// Dashed selection rectangle. It is added to main on press and removed on release, and the
        /// same instance is reused for every drag.
        /// </summary>
        System.Windows.Shapes.Rectangle myRect = new System.Windows.Shapes.Rectangle();
        /// <summary>
        /// Page-space bounds of each visible key box. They are captured once in Init_UI for per-key
        /// keyboards and used for all hit tests.
        /// </summary>
        private List<KeyBoardLocation> kbl = new List<KeyBoardLocation>();
        /// <summary>
        /// Keys the previous mouse move hit. The next move compares against it to check newly
        /// covered keys and to uncheck keys the rectangle has left.
        /// </summary>
        private List<KeyBoardLocation> kbl_last_time = new List<KeyBoardLocation>();
        /// <summary>
        /// Keys already checked when a Ctrl-drag began. main_MouseMove never unchecks these as the
        /// rectangle shrinks.
        /// </summary>
        private List<KeyBoardLocation> kbl_keep = new List<KeyBoardLocation>();

        public Page_LED_Device()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Refreshes controls from stored settings each time the page is shown. It depends on
        /// Init_UI having set KBType, the combo lists and _IsSupportSelectBootEffect.
        /// </summary>
        public void Open_UI()
        {
            userControl.main.Visibility = Visibility.Visible;
            if (KBType != 0)
            {
                // Checks the brightness button that matches the stored value and enables or
                // disables the color grid to match.
                UpdateBrightnessStatus(Global.RW_REG.KBbrightness);
                UpdateSleepTimerUI();
                // Turns the timer selection handler back on for user edits once the timer controls
                // have been refreshed.
                sleep_timer_init = true;

                if (KBType == 2)
                {
                    // Restores the all, partial or effect sub-panel that matches the stored zone
                    // mode.
                    InitRgbStackPanel();
                }
                if (KBType == 3)
                {
                    // Turns a stored speed into 1 to 3 by rotation: 0 gives ((0+2)%3)+1 = 3, 1
                    // gives 1 and 2 gives 2.
                    Func<int, int> update_speed = (x) => (((x + 2) % 3) + 1);
                    _Perkey_brightness = (byte)(Global.RW_REG.KBbrightness);
                    _Perkey_speed = (byte)(update_speed(Global.RW_REG.PerkeySpeed));
                    // Fills the color boxes only when a mode with a stored color is checked;
                    // per-key static mode has no branch there.
                    UpdateRGBText();
                }
            }
            // The swatches show the stored logo and light-bar colors even when those modes are not
            // selected.
            if (Global.support_bit.LOGO)
            {
                ShowLogoColor.Fill = new SolidColorBrush(System.Windows.Media.Color.FromRgb(Global.kb_color.LOGO.R, Global.kb_color.LOGO.G, Global.kb_color.LOGO.B));
            }
            if (Global.support_bit.LightBar)
            {
                ShowLightBar.Fill = new SolidColorBrush(System.Windows.Media.Color.FromRgb(Global.kb_color.LightBar.R, Global.kb_color.LightBar.G, Global.kb_color.LightBar.B));
            }
            // A stored boot-effect value of 0 leaves the box unchecked; any other value checks it.
            if (_IsSupportSelectBootEffect)
            {
                if (Global.RW_REG.SelectBootEffect() == 0)
                {
                    ChkKBSelectBootEffect.IsChecked = false;
                }
                else
                {
                    ChkKBSelectBootEffect.IsChecked = true;
                }
            }
        }
        /// <summary>
        /// Hides the page, then runs a blocking garbage collection and waits for pending finalizers
        /// before returning.
        /// </summary>
        public void Close_UI()
        {
            userControl.main.Visibility = Visibility.Hidden;
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }
        /// <summary>
        /// Adjusts key boxes for layout code 0, 1, 2 or 3; any other value changes nothing. It
        /// shows only the boxes that layout uses and sets Tags to a layout name. GetAllKeyLocation
        /// records only visible boxes, which is why Init_UI calls this first.
        /// </summary>
        private void UpdateKBLayout(int value)
        {
            // Layout 0 shows combined boxes such as 6d6f, 4e4f and 8082 and hides their split
            // parts.
            if (value == 0)
            {
                checkBox_key_6d6f.Visibility = Visibility.Visible;
                checkBox_key_6f.Visibility = Visibility.Hidden;
                checkBox_key_6d.Visibility = Visibility.Hidden;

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
            }
            else if (value == 1) // UK
            {
                // UK shows the split boxes 6f, 82 and 80 in place of the combined ones and labels
                // the right Alt box Alt Gr.
                checkBox_key_6d6f.Visibility = Visibility.Hidden;
                checkBox_key_6f.Visibility = Visibility.Visible;

                checkBox_key_4e4f.Visibility = Visibility.Hidden;
                checkBox_key_82.Visibility = Visibility.Visible;
                checkBox_key_a5.Visibility = Visibility.Hidden;
                checkBox_key_80.Visibility = Visibility.Visible;
                checkBox_key_8082.Visibility = Visibility.Hidden;

                checkBox_key_8d8e.Tag = "UK";
                checkBox_key_6c.Tag = "UK";
                checkBox_key_6d.Tag = "UK";
                checkBox_key_aa.Tag = "Alt Gr";

                checkBox_key_8a_BR.Visibility = Visibility.Hidden;
            }
            else if (value == 2) // JP
            {
                // JP hides more boxes, including 2e2f and 8d8e, and tags the boxes whose shape or
                // label changes with JB.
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
                checkBox_key_6d.Tag = "JB";
                // Set_color and the registry helper parse Content as the key code in hex, so on
                // this layout the box sends key 0x6e.
                checkBox_key_6d.Content = "6e";
                checkBox_key_8d_JP.Tag = "JB";
                checkBox_key_ac.Tag = "JB";

                checkBox_key_8a_BR.Visibility = Visibility.Hidden;
            }
            else if (value == 3) // BR
            {
                // BR follows the UK split boxes, tags its changed keys BR and uses its own 8a box.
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
                checkBox_key_6d.Tag = "BR";
                checkBox_key_8c.Tag = "BR";

                checkBox_key_8a.Visibility = Visibility.Hidden;
                checkBox_key_8d_JP.Tag = "BR";
                checkBox_key_8e.Tag = "BR";
                
                checkBox_key_6061.Tag = "BR";

                // The BR 8a box replaces 8a, 8b and 8c, and 8d8e and a5 are hidden as well.
                checkBox_key_8a_BR.Visibility = Visibility.Visible;
                checkBox_key_8a.Visibility = Visibility.Hidden;
                checkBox_key_8b.Visibility = Visibility.Hidden;
                checkBox_key_8c.Visibility = Visibility.Hidden;

                checkBox_key_8d8e.Visibility = Visibility.Hidden;
                checkBox_key_a5.Visibility = Visibility.Hidden;
            }
        }
        /// <summary>
        /// One-time setup that must come before Open_UI. It stores KBType, removes the mode panels
        /// and controls that the keyboard lacks, selects the starting mode, and fills the color and
        /// timer lists. It also loads the sleep timer and the translated captions.
        /// </summary>
        public void Init_UI()
        {
            // The layout code comes from Global for kinds 1 and 2 and from the registry helper for
            // kind 3.
            KBType = Global.RW_REG.KBType();
            int kb_language = Global.Flexikey_LED_Language;
            switch (KBType)
            {
                // With no keyboard lighting, all three keyboard mode panels are removed, leaving
                // only logo and light bar when the hardware supports them.
                case 0:
                    {
                        this.SP_LED_Mode.Children.Remove(this.SP_RB_Keyboard_PerKey);
                        this.SP_LED_Mode.Children.Remove(this.SP_RB_Keyboard_RGB);
                        this.SP_LED_Mode.Children.Remove(this.SP_RB_Keyboard_White);
                    }
                    break;
                // White keyboards keep only the white mode button. Speed, effect and color
                // controls are hidden, but brightness still works through message 526.
                case 1: //White KB
                    {
                        // Show_UI_Perkey(0) runs after Show_UI_KB_ALL, so the color grid and key
                        // layout end up disabled even if the first call enabled the grid.
                        Show_UI_KB_ALL(true);
                        Show_UI_Perkey(0);
                        this.SP_LED_Mode.Children.Remove(this.SP_RB_Keyboard_PerKey);
                        this.SP_LED_Mode.Children.Remove(this.SP_RB_Keyboard_RGB);
                        this.grid_LED_Speed.Visibility = Visibility.Hidden;
                        this.Canvas_Perkey_Effect.Visibility = Visibility.Hidden;
                        this.grid_color.Visibility = Visibility.Hidden;

                        this.RB_LEDMode_White.IsChecked = true;
                        UpdateKBLayout(kb_language);
                    }
                    break;
                case 2: //Led KB
                    {
                        // Here Show_UI_Perkey(0) runs first, so Show_UI_KB_ALL then sets the color
                        // grid from KBStatus; the key layout stays disabled.
                        Show_UI_Perkey(0);
                        Show_UI_KB_ALL(true);
                        this.RB_LEDMode_KB_ALL.IsChecked = true;

                        this.SP_LED_Mode.Children.Remove(this.SP_RB_Keyboard_PerKey);
                        this.SP_LED_Mode.Children.Remove(this.SP_RB_Keyboard_White);
                        // Zone and per-key keyboards drop the fifth brightness panel and its
                        // background image, which leaves levels 0 to 4.
                        this.KbBrightness_sp.Children.Remove(this.KbBrightnessLv5_sp);
                        this.Image_Page_LEDdevice_KB_Brightness_bg_brightness_png_4to5.Visibility = Visibility.Hidden;

                        UpdateKBLayout(kb_language);
                        Global.garnelia_msg.SendToHKTray(542);

                        Load_custom_Pallet_color();
                    }
                    break;
                // Per-key keyboards hide the zone panels, open the native library, and start on
                // the static page when Perkey_StaticStatus is 1, otherwise on the effect page.
                case 3: //per key KB
                    {
                        Show_UI_KB_ALL(false);
                        Show_UI_KB_Partial(false);
                        Show_UI_KB_Effect(false);
                        this.SP_LED_Mode.Children.Remove(this.SP_RB_Keyboard_RGB);
                        this.SP_LED_Mode.Children.Remove(this.SP_RB_Keyboard_White);
                        this.KbBrightness_sp.Children.Remove(this.KbBrightnessLv5_sp);
                        this.Image_Page_LEDdevice_KB_Brightness_bg_brightness_png_4to5.Visibility = Visibility.Hidden;
                        
                        // Must come before any SetLEDStatus call from Set_color; the returned
                        // handle is not kept.
                        InitPerkeyIo();
                        int keyboard_language = Global.RW_REG.KB_language();
                        UpdateKBLayout(keyboard_language);
                        if (Global.RW_REG.Perkey_StaticStatus == 1)
                        {
                            Show_UI_Perkey(1);
                        }
                        else
                        {
                            Show_UI_Perkey(2);
                        }
                        Load_custom_Pallet_color();
                    }
                    break;
            }

            // Each of logo and light bar keeps its mode button only when supported, and the panel
            // that holds both is removed when neither is.
            if (Global.support_bit.LOGO)
            {
                SP_RB_Around_Device.Visibility = Visibility.Visible;
            }
            else
            {
                SP_RB_Around_Device.Children.Remove(RB_LEDMode_LOGO);
            }

            if (Global.support_bit.LightBar)
            {
                SP_RB_Around_Device.Visibility = Visibility.Visible;
            }
            else
            {
                SP_RB_Around_Device.Children.Remove(RB_LEDMode_LightBar);
            }

            if (!Global.support_bit.LOGO && !Global.support_bit.LightBar)
            {
                SP_LED_Mode.Children.Remove(SP_RB_Around_Device);
            }

            // When the per-key static page is already selected, the boot-effect box starts
            // disabled, as RB_LEDMode_Perkey_static_Click leaves it.
            _IsSupportSelectBootEffect = Global.RW_REG.SupportSelectBootEffect();
            if (_IsSupportSelectBootEffect) 
            {
                ChkKBSelectBootEffect.Visibility = Visibility.Visible;
                if (RB_LEDMode_Perkey_static.IsChecked.HasValue)
                {
                    if (RB_LEDMode_Perkey_static.IsChecked.Value)
                    {
                        ChkKBSelectBootEffect.IsEnabled = false;
                    }
                }
            }
            else
            {
                ChkKBSelectBootEffect.Visibility = Visibility.Hidden;
            }
            /*Color*/
            List<int> RGB_source = new List<int>();

            // Each channel offers 0 to 255, and all three combo boxes share the same list
            // instance.
            for (int i = 0; i < 256; i++)
            {
                RGB_source.Add(i);
            }
            txt_color_red.ItemsSource = RGB_source;
            txt_color_green.ItemsSource = RGB_source;
            txt_color_blue.ItemsSource = RGB_source;

            // Key bounds are captured after UpdateKBLayout has set visibility, so hidden boxes are
            // left out.
            if (KBType == 3)
            {
                kbl = GetAllKeyLocation();
            }

            // Minutes and seconds offer 0 to 59 and hours 0 to 1, so the largest value the boxes
            // can show is 1:59:59 = 7199 s, just under the two-hour limit in UpdateSleepStatus.
            List<int> SC_source = new List<int>();
            for (int i = 0; i < 60; i++)
            {
                SC_source.Add(i);
            }
            SleepTimerSecCustom.ItemsSource = SC_source;
            SleepTimerMinCustom.ItemsSource = SC_source;

            List<int> HC_source = new List<int>();
            for (int i = 0; i < 2; i++)
            {
                HC_source.Add(i);
            }
            SleepTimerHourCustom.ItemsSource = HC_source;

            if (KBType != 0)
            {
                LoadKBSleepTimer();
            }
            // Captions come last, after every control they label has been kept or removed.
            LoadMultiLang();
        }
        /// <summary>
        /// Builds page-space bounds for each visible key box by adding its Canvas.Left and Top to
        /// canvas_KB_layout's margin. Example: a box at Left 40, Top 10, 30 wide and 20 high, with
        /// a margin of (100, 50), spans x 140 to 170 and y 60 to 80. It assumes every child of
        /// canvas_kb is a CheckBox.
        /// </summary>
        private List<KeyBoardLocation> GetAllKeyLocation()
        {
            List<KeyBoardLocation> return_value = new List<KeyBoardLocation>();
            foreach (System.Windows.Controls.CheckBox cb in canvas_kb.Children)
            {
                if (cb.Visibility == Visibility.Visible)
                {
                    var origin_left = this.canvas_KB_layout.Margin.Left;
                    var origin_top = this.canvas_KB_layout.Margin.Top;
                    // Canvas.Left and Top come back as object and are unboxed to double. An unset
                    // value is NaN, and every comparison with NaN is false, so such a key can
                    // never be hit.
                    var cb_left = cb.GetValue(System.Windows.Controls.Canvas.LeftProperty);
                    var cb_top = cb.GetValue(System.Windows.Controls.Canvas.TopProperty);

                    var tmp_kbl = new KeyBoardLocation()
                    {
                        Name = cb.Name,
                        LeftPoint = (double)cb_left + origin_left,
                        TopPoint = (double)cb_top + origin_top,
                        RightPoint = (double)cb_left + origin_left + cb.Width,
                        BottomPoint = (double)cb_top + origin_top + cb.Height
                    };
                    return_value.Add(tmp_kbl);
                }
            }

            return return_value;
        }
        /// <summary>
        /// Sets every caption from the translation table. Some controls copy another control's
        /// translated text rather than looking it up again, so a copying line must stay after the
        /// line it copies.
        /// </summary>
        private void LoadMultiLang()
        {
            this.T_LedMode.Text = Global.MultiLang.Translation("_LEDMode");

            this.RB_LEDMode_Perkey_static.Content = Global.MultiLang.Translation("_Keyboard");
            this.RB_LEDMode_Perkey_Effect.Content = Global.MultiLang.Translation("_KeyboardEffect");

            this.RB_LEDMode_KB_ALL.Content = Global.MultiLang.Translation("_KeyboardAll");
            this.RB_LEDMode_KB_Partial.Content = Global.MultiLang.Translation("_KeyboardPartial");
            // The zone effect button and the white mode button reuse captions set a few lines
            // above.
            this.RB_LEDMode_KB_Effect.Content = this.RB_LEDMode_Perkey_Effect.Content;

            this.RB_LEDMode_White.Content = this.RB_LEDMode_Perkey_static.Content;

            this.RB_LEDMode_LOGO.Content = Global.MultiLang.Translation("_LOGOLed");
            this.RB_LEDMode_LightBar.Content = Global.MultiLang.Translation("_LightBar");

            this.label_kb_LedSpeed.Content = Global.MultiLang.Translation("_LEDSpeed");
            this.label_kb_brightness.Content = Global.MultiLang.Translation("_Brightness");
            this.label_kb_br_OFF.Content = Global.MultiLang.Translation("_OFF");
            this.SleepTimerHourCustom.Tag = Global.MultiLang.Translation("_H");
            this.SleepTimerMinCustom.Tag = Global.MultiLang.Translation("_M");
            this.SleepTimerSecCustom.Tag = Global.MultiLang.Translation("_S");

            this.label_kb_sleep_timer.Content = Global.MultiLang.Translation("_KeyboardSleepTimer");
            this.RB_KBSleepTimer_OFF.Content = Global.MultiLang.Translation("_DISABLE");
            this.RB_KBSleepTimer_ON.Content = Global.MultiLang.Translation("_Enable");

            this.T_Blue.Text = Global.MultiLang.Translation("_Blue") + ":";
            this.T_Green.Text = Global.MultiLang.Translation("_Green") + ":";
            this.T_Read.Text = Global.MultiLang.Translation("_Red") + ":";

            this.BTN_Restore_PerKey_static.Content = Global.MultiLang.Translation("_Restore");

            this.RB_PerKey_Effect_wave.ToolTip = Global.MultiLang.Translation("_WaveMode");
            this.RB_PerKey_Effect_Breath.ToolTip = Global.MultiLang.Translation("_BreatheMode");
            this.RB_PerKey_Effect_Scan.ToolTip = Global.MultiLang.Translation("_ScanMode");
            this.RB_PerKey_Effect_Blink.ToolTip = Global.MultiLang.Translation("_BlinkMode");
            this.RB_PerKey_Effect_Random.ToolTip = Global.MultiLang.Translation("_RandomMode");
            this.RB_PerKey_Effect_ripple.ToolTip = Global.MultiLang.Translation("_RippleMode");
            this.RB_PerKey_Effect_Snake.ToolTip = Global.MultiLang.Translation("_SnakeMode");

            // The effect labels copy the per-key effect tooltips set just above.
            this.textBlock_WSS.Text = this.RB_PerKey_Effect_wave.ToolTip.ToString();
            this.textBlock_WSS1.Text = this.RB_PerKey_Effect_Scan.ToolTip.ToString();
            this.textBlock_WSS3.Text = this.RB_PerKey_Effect_Random.ToolTip.ToString();
            this.textBlock_WSS2.Text = this.RB_PerKey_Effect_Snake.ToolTip.ToString();

            this.RB_Perkey_Breath_random.Content = Global.MultiLang.Translation("_Random");
            this.RB_Perkey_Breath_custom.Content = Global.MultiLang.Translation("_Custom");
            this.RB_Perkey_Blink_random.Content = RB_Perkey_Breath_random.Content;
            this.RB_Perkey_Blink_custom.Content = RB_Perkey_Breath_custom.Content;
            this.RB_Perkey_Ripple_random.Content = RB_Perkey_Breath_random.Content;
            this.RB_Perkey_Ripple_custom.Content = RB_Perkey_Breath_custom.Content;
            this.RB_Perkey_Ripple_Ripple.Content = Global.MultiLang.Translation("_Ripple");

            this.RB_KB_Effect_wave.ToolTip = Global.MultiLang.Translation("_WaveMode");
            this.RB_KB_Effect_Breath.ToolTip = Global.MultiLang.Translation("_BreatheMode");
            this.RB_KB_Effect_cycle.ToolTip = Global.MultiLang.Translation("_CycleMode");
            this.RB_KB_Effect_random.ToolTip = Global.MultiLang.Translation("_RandomMode");
            this.RB_KB_Effect_Flash.ToolTip = Global.MultiLang.Translation("_FlashMode");
            this.RB_KB_Effect_Dance.ToolTip = Global.MultiLang.Translation("_DanceMode");
            this.RB_KB_Effect_Tempo.ToolTip = Global.MultiLang.Translation("_TempoMode");

            this.RB_KB_Partial_left.Content = Global.MultiLang.Translation("_Left");
            this.RB_KB_Partial_Mid.Content = Global.MultiLang.Translation("_Mid");
            this.RB_KB_Partial_right.Content = Global.MultiLang.Translation("_Right");
        }
        //--PageChange
        private void RB_LEDMode_Perkey_static_Click(object sender, RoutedEventArgs e)
        {
            // Opens per-key static editing: the key layout and color grid are shown and stored key
            // colors reloaded, then message 531 is posted. The light bar becomes selectable and
            // the boot-effect box is disabled.
            Show_UI_Perkey(1);
            Global.garnelia_msg.SendToHKTray(531);
            EnableLightBar();
            if (_IsSupportSelectBootEffect)
            {
                ChkKBSelectBootEffect.IsEnabled = false;
            }
        }
        private void RB_LEDMode_Perkey_Effect_Click(object sender, RoutedEventArgs e)
        {
            // Leaving static mode unchecks every key; Show_UI_Perkey(2) then reapplies the stored
            // effect.
            foreach (var cb in canvas_kb.Children)
            {
                ((System.Windows.Controls.CheckBox)cb).IsChecked = false;
            }
            Show_UI_Perkey(2);
            // The light bar cannot be chosen while an effect is running; EnableLightBar restores
            // it in static, all and partial modes.
            DisableLightBar();
            if (_IsSupportSelectBootEffect)
            {
                ChkKBSelectBootEffect.IsEnabled = true;
            }
        }
        /// <summary>
        /// Entering all or partial mode loads the stored color into the combo boxes and sends it
        /// again at once through Set_color, which sets the zone mode to 8 for all or 1 for partial.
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
        private void RB_LEDMode_KB_Effect_Click(object sender, RoutedEventArgs e)
        {
            // InitKeyboardEffect checks the button for the stored effect and may reset an unknown
            // mode to wave.
            Show_UI_KB_Effect(true);
            InitKeyboardEffect();
            DisableLightBar();
        }
        private void UpdatePartialKBUI()
        {
            // Fills the three zone buttons with the stored zone colors so they preview the
            // keyboard.
            RB_KB_Partial_left.Background = new SolidColorBrush(Global.kb_color.left);
            RB_KB_Partial_Mid.Background = new SolidColorBrush(Global.kb_color.mid);
            RB_KB_Partial_right.Background = new SolidColorBrush(Global.kb_color.right);
        }
        private void UpdateAllKBUI()
        {
            grid_KB_ALL.Background = new SolidColorBrush(Global.kb_color.all);
        }
        /// <summary>
        /// Picks the zone sub-panel from the stored mode. Set_color writes 8 for one color on the
        /// whole keyboard and 1 for per-zone colors; any other value means an effect.
        /// </summary>
        private void InitRgbStackPanel()
        {
            if (Global.kb_color._iKbMode == 8)
            {
                Show_UI_KB_Partial(false);
                Show_UI_KB_ALL(true);
                RB_LEDMode_KB_Partial.IsChecked = false;
                RB_LEDMode_KB_Effect.IsChecked = false;
                RB_LEDMode_KB_ALL.IsChecked = true;
                UpdateRGBText();
                UpdateAllKBUI();
            }
            else if (Global.kb_color._iKbMode == 1)
            {
                Show_UI_KB_Partial(true);
                RB_LEDMode_KB_ALL.IsChecked = false;
                RB_LEDMode_KB_Effect.IsChecked = false;
                RB_LEDMode_KB_Partial.IsChecked = true;
                UpdateRGBText();
                UpdatePartialKBUI();
            }
            else
            {
                Show_UI_KB_Effect(true);
                RB_LEDMode_KB_ALL.IsChecked = false;
                RB_LEDMode_KB_Partial.IsChecked = false;
                RB_LEDMode_KB_Effect.IsChecked = true;
                InitKeyboardEffect();
                DisableLightBar();
            }
        }
        /// <summary>
        /// The three Show_UI_KB_* helpers exclude each other: showing one hides the other two by
        /// calling them with false. The false branch only hides its own panel, so the calls do not
        /// recurse.
        /// </summary>
        private void Show_UI_KB_ALL(bool show)
        {
            if (show)
            {
                grid_KB_ALL.Visibility = Visibility.Visible;
                // While KBStatus is 0 the color grid stays disabled; UpdateBrightnessStatus also
                // treats that state as brightness 0.
                if (Global.RW_REG.KBStatus == 0)
                {
                    grid_color.IsEnabled = false;
                }
                else
                {
                    grid_color.IsEnabled = true;
                }
                Show_UI_KB_Partial(false);
                Show_UI_KB_Effect(false);
            }
            else
            {
                grid_KB_ALL.Visibility = Visibility.Hidden;
            }
        }
        private void Show_UI_KB_Partial(bool show)
        {
            if (show)
            {
                grid_KB_Partial.Visibility = Visibility.Visible;
                // Partial and effect modes turn off hit-testing on the key layout, so drag
                // selection cannot check keys there.
                canvas_KB_layout.IsEnabled = false;
                canvas_KB_layout.IsHitTestVisible = false;
                if (Global.RW_REG.KBStatus == 0)
                {
                    grid_color.IsEnabled = false;
                }
                else
                {
                    grid_color.IsEnabled = true;
                }
                Show_UI_KB_ALL(false);
                Show_UI_KB_Effect(false);
            }
            else
            {
                grid_KB_Partial.Visibility = Visibility.Hidden;
            }
        }
        private void Show_UI_KB_Effect(bool show)
        {
            if (show)
            {
                canvas_KB_layout.IsEnabled = false;
                canvas_KB_layout.IsHitTestVisible = false;
                // Zone effects take no color, so the color grid is disabled.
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
        /// Checks the button for the stored zone effect and shows its name. Modes 1 and 8, which
        /// are color modes, and any unknown value fall to default. Default resets to wave (4) for
        /// all three zones and sends the array at once.
        /// </summary>
        private void InitKeyboardEffect()
        {
            DisableAllKBEffectChecked();
            switch (Global.kb_color._iKbMode)
            {
                case 0:
                    RB_KB_Effect_random.IsChecked = true;
                    T_KB_Effect_mode.Text = RB_KB_Effect_random.ToolTip.ToString();
                    break;
                case 2:
                    RB_KB_Effect_Breath.IsChecked = true;
                    T_KB_Effect_mode.Text = RB_KB_Effect_Breath.ToolTip.ToString();
                    break;
                case 3:
                    RB_KB_Effect_cycle.IsChecked = true;
                    T_KB_Effect_mode.Text = RB_KB_Effect_cycle.ToolTip.ToString();
                    break;
                case 4:
                    RB_KB_Effect_wave.IsChecked = true;
                    T_KB_Effect_mode.Text = RB_KB_Effect_wave.ToolTip.ToString();
                    break;
                case 5:
                    RB_KB_Effect_Dance.IsChecked = true;
                    T_KB_Effect_mode.Text = RB_KB_Effect_Dance.ToolTip.ToString();
                    break;
                case 6:
                    RB_KB_Effect_Tempo.IsChecked = true;
                    T_KB_Effect_mode.Text = RB_KB_Effect_Tempo.ToolTip.ToString();
                    break;
                case 7:
                    RB_KB_Effect_Flash.IsChecked = true;
                    T_KB_Effect_mode.Text = RB_KB_Effect_Flash.ToolTip.ToString();
                    break;
                default:
                    Global.kb_color._iKbMode = 4;
                    // Slot 27 of the shared array holds the mode. Every mode change also sets
                    // slots 19 to 21 to 1, along with the three zone flags.
                    Global.kled_kb_array[27] = (byte)Global.kb_color._iKbMode;
                    Global.kb_color._iKbLeft = 1;
                    Global.kb_color._iKbMid = 1;
                    Global.kb_color._iKbRight = 1;
                    Global.kled_kb_array[19] = 1;
                    Global.kled_kb_array[20] = 1;
                    Global.kled_kb_array[21] = 1;
                    Global.garnelia_msg.SendArrayToHkeyTray();
                    RB_KB_Effect_wave.IsChecked = true;
                    T_KB_Effect_mode.Text = RB_KB_Effect_wave.ToolTip.ToString();
                    break;
            }
        }
        /// <summary>
        /// Loads the combo boxes with the stored color of the selected target. Targets are checked
        /// in order: all, partial zone, per-key effect with custom color, logo, light bar. If none
        /// matches, as in per-key static mode, the boxes keep their current text.
        /// </summary>
        private void UpdateRGBText()
        {
            if (RB_LEDMode_KB_ALL.IsChecked.HasValue && RB_LEDMode_KB_ALL.IsChecked.Value)
            {
                SetRGBText(Global.kb_color.all.R.ToString(), Global.kb_color.all.G.ToString(), Global.kb_color.all.B.ToString());
            }
            else if (RB_LEDMode_KB_Partial.IsChecked.HasValue && RB_LEDMode_KB_Partial.IsChecked.Value)
            {
                if (RB_KB_Partial_left.IsChecked.HasValue && RB_KB_Partial_left.IsChecked.Value)
                {
                    SetRGBText(Global.kb_color.left.R.ToString(), Global.kb_color.left.G.ToString(), Global.kb_color.left.B.ToString());
                }
                else if (RB_KB_Partial_Mid.IsChecked.HasValue && RB_KB_Partial_Mid.IsChecked.Value)
                {
                    SetRGBText(Global.kb_color.mid.R.ToString(), Global.kb_color.mid.G.ToString(), Global.kb_color.mid.B.ToString());
                }
                else if (RB_KB_Partial_right.IsChecked.HasValue && RB_KB_Partial_right.IsChecked.Value)
                {
                    SetRGBText(Global.kb_color.right.R.ToString(), Global.kb_color.right.G.ToString(), Global.kb_color.right.B.ToString());
                }
            }
            else if (RB_LEDMode_Perkey_Effect.IsChecked.HasValue && RB_LEDMode_Perkey_Effect.IsChecked.Value)
            {
                if (RB_PerKey_Effect_Breath.IsChecked.HasValue && RB_PerKey_Effect_Breath.IsChecked.Value &&
                    RB_Perkey_Breath_custom.IsChecked.HasValue && RB_Perkey_Breath_custom.IsChecked.Value)
                {
                    SetRGBText(Global.RW_REG.Breath_R.ToString(), Global.RW_REG.Breath_G.ToString(), Global.RW_REG.Breath_B.ToString());
                }
                else if (RB_PerKey_Effect_Blink.IsChecked.HasValue && RB_PerKey_Effect_Blink.IsChecked.Value &&
                    RB_Perkey_Blink_custom.IsChecked.HasValue && RB_Perkey_Blink_custom.IsChecked.Value)
                {
                    SetRGBText(Global.RW_REG.Blink_R.ToString(), Global.RW_REG.Blink_G.ToString(), Global.RW_REG.Blink_B.ToString());
                }
                else if (RB_PerKey_Effect_ripple.IsChecked.HasValue && RB_PerKey_Effect_ripple.IsChecked.Value &&
                    RB_Perkey_Ripple_custom.IsChecked.HasValue && RB_Perkey_Ripple_custom.IsChecked.Value)
                {
                    SetRGBText(Global.RW_REG.Ripple_R.ToString(), Global.RW_REG.Ripple_G.ToString(), Global.RW_REG.Ripple_B.ToString());
                }
            }
            else if (RB_LEDMode_LOGO.IsChecked.HasValue && RB_LEDMode_LOGO.IsChecked.Value)
            {
                SetRGBText(Global.kb_color.LOGO.R.ToString(), Global.kb_color.LOGO.G.ToString(), Global.kb_color.LOGO.B.ToString());
            }
            else if (RB_LEDMode_LightBar.IsChecked.HasValue && RB_LEDMode_LightBar.IsChecked.Value)
            {
                SetRGBText(Global.kb_color.LightBar.R.ToString(), Global.kb_color.LightBar.G.ToString(), Global.kb_color.LightBar.B.ToString());
            }
        }
        private void SetRGBText(string R, string G, string B)
        {
            this.txt_color_red.Text = R;
            this.txt_color_green.Text = G;
            this.txt_color_blue.Text = B;
        }
        #region Color_picker
        /// <summary>
        /// With ColorUI, the color grid is enabled only while KBStatus is non-zero; KBUI alone
        /// decides whether the key layout canvas is enabled.
        /// </summary>
        private void Show_Color_KBLayout_UI(bool ColorUI, bool KBUI)
        {
            if (ColorUI)
            {
                if (Global.RW_REG.KBStatus == 0)
                {
                    grid_color.IsEnabled = false;
                }
                else
                {
                    grid_color.IsEnabled = true;
                }
            }
            else
            {
                grid_color.IsEnabled = false;
            }
            if (KBUI)
            {
                canvas_KB_layout.IsEnabled = true;
            }
            else
            {
                canvas_KB_layout.IsEnabled = false;
            }
        }
        /// <summary>
        /// Previews the color under the pointer in the picture. The pointer position is scaled from
        /// display size to pixel size, one pixel is cropped and copied as four bytes, and bytes 2,
        /// 1 and 0 are read as red, green and blue, which fits a BGRA byte order. The color is
        /// applied only on click.
        /// </summary>
        private void BTN_color_picker_MouseMove(object sender, MouseEventArgs e)
        {
            this.txt_color_isKeyboardFocus = false;
            System.Windows.Media.Imaging.BitmapSource image_source = (image_color_picker.Source) as System.Windows.Media.Imaging.BitmapSource;

            Point position = e.GetPosition(this.image_color_picker);

            // Example: x 50 on a control 200 wide over an image 400 pixels wide gives column (50 /
            // 200) × 400 = 100.
            int xInImg = (int)((position.X / image_color_picker.ActualWidth) * image_source.PixelWidth);
            int yInImg = (int)((position.Y / image_color_picker.ActualHeight) * image_source.PixelHeight);

            var rec = new Int32Rect(xInImg, yInImg, 1, 1);
            var croppedBitmap = new CroppedBitmap(image_source, rec);

            byte[] pixels = new byte[4];
            // A stride of 4 bytes covers the single cropped pixel.
            croppedBitmap.CopyPixels(pixels, 4, 0);

            // Blue is byte 0 and alpha byte 3, which is not read.
            this.txt_color_red.Text = System.Convert.ToString(pixels[2]);
            this.txt_color_green.Text = System.Convert.ToString(pixels[1]);
            this.txt_color_blue.Text = System.Convert.ToString(pixels[0]);
        }
        /// <summary>
        /// Clicking the picture or a swatch applies whatever the hover preview left in the combo
        /// boxes.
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
        /// Hovering a swatch previews its BorderBrush color. Load_custom_Pallet_color sets that
        /// brush on every swatch except black.
        /// </summary>
        private void BTN_color_plate_red_MouseMove(object sender, MouseEventArgs e)
        {
            this.txt_color_isKeyboardFocus = false;
            this.txt_color_red.Text = ((Color)BTN_color_plate_red.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            this.txt_color_green.Text = ((Color)BTN_color_plate_red.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            this.txt_color_blue.Text = ((Color)BTN_color_plate_red.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_pink_MouseMove(object sender, MouseEventArgs e)
        {
            this.txt_color_isKeyboardFocus = false;
            this.txt_color_red.Text = ((Color)BTN_color_plate_pink.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            this.txt_color_green.Text = ((Color)BTN_color_plate_pink.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            this.txt_color_blue.Text = ((Color)BTN_color_plate_pink.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_purple_MouseMove(object sender, MouseEventArgs e)
        {
            this.txt_color_isKeyboardFocus = false;
            this.txt_color_red.Text = ((Color)BTN_color_plate_purple.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            this.txt_color_green.Text = ((Color)BTN_color_plate_purple.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            this.txt_color_blue.Text = ((Color)BTN_color_plate_purple.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_bule_MouseMove(object sender, MouseEventArgs e)
        {
            this.txt_color_isKeyboardFocus = false;
            this.txt_color_red.Text = ((Color)BTN_color_plate_bule.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            this.txt_color_green.Text = ((Color)BTN_color_plate_bule.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            this.txt_color_blue.Text = ((Color)BTN_color_plate_bule.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_sky_blue_MouseMove(object sender, MouseEventArgs e)
        {
            this.txt_color_isKeyboardFocus = false;
            this.txt_color_red.Text = ((Color)BTN_color_plate_sky_blue.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            this.txt_color_green.Text = ((Color)BTN_color_plate_sky_blue.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            this.txt_color_blue.Text = ((Color)BTN_color_plate_sky_blue.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_green_MouseMove(object sender, MouseEventArgs e)
        {
            this.txt_color_isKeyboardFocus = false;
            this.txt_color_red.Text = ((Color)BTN_color_plate_green.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            this.txt_color_green.Text = ((Color)BTN_color_plate_green.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            this.txt_color_blue.Text = ((Color)BTN_color_plate_green.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_yellow_MouseMove(object sender, MouseEventArgs e)
        {
            this.txt_color_isKeyboardFocus = false;
            this.txt_color_red.Text = ((Color)BTN_color_plate_yellow.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            this.txt_color_green.Text = ((Color)BTN_color_plate_yellow.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            this.txt_color_blue.Text = ((Color)BTN_color_plate_yellow.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_orange_MouseMove(object sender, MouseEventArgs e)
        {
            this.txt_color_isKeyboardFocus = false;
            this.txt_color_red.Text = ((Color)BTN_color_plate_orange.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            this.txt_color_green.Text = ((Color)BTN_color_plate_orange.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            this.txt_color_blue.Text = ((Color)BTN_color_plate_orange.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        private void BTN_color_plate_white_MouseMove(object sender, MouseEventArgs e)
        {
            this.txt_color_isKeyboardFocus = false;
            this.txt_color_red.Text = ((Color)BTN_color_plate_white.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            this.txt_color_green.Text = ((Color)BTN_color_plate_white.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            this.txt_color_blue.Text = ((Color)BTN_color_plate_white.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }

        /// <summary>
        /// The black swatch is not read from the ini file, so it keeps the BorderBrush it starts
        /// with.
        /// </summary>
        private void BTN_color_plate_black_MouseMove(object sender, MouseEventArgs e)
        {
            this.txt_color_isKeyboardFocus = false;
            this.txt_color_red.Text = ((Color)BTN_color_plate_black.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).R.ToString();
            this.txt_color_green.Text = ((Color)BTN_color_plate_black.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).G.ToString();
            this.txt_color_blue.Text = ((Color)BTN_color_plate_black.BorderBrush.GetValue(SolidColorBrush.ColorProperty)).B.ToString();
        }
        /// <summary>
        /// Applies a color only when the change follows keyboard focus. The flag is cleared first,
        /// so one focus gives at most one apply.
        /// </summary>
        private void txt_color_selectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (this.txt_color_isKeyboardFocus)
            {
                this.txt_color_isKeyboardFocus = false;
                Set_color();
            }
        }
        /// <summary>
        /// Pressing Enter applies the current values whether or not the focus flag is set.
        /// </summary>
        private void txt_color_EnterKeyDown(object sender, KeyEventArgs e)
        {
            Set_color();
        }
        private void txt_color_GotKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            this.txt_color_isKeyboardFocus = true;
        }
        /// <summary>
        /// Reads nine colors from section CustomPalletColor under keys ColorPalletCustomR1 to B9: 1
        /// pink, 2 purple, 3 blue, 4 sky blue, 5 green, 6 yellow, 7 orange, 8 red, 9 white. A read
        /// or conversion failure, such as a value over 255, ends the loop silently and leaves that
        /// swatch and all later ones unchanged.
        /// </summary>
        private void Load_custom_Pallet_color()
        {
            //系統初始化 設定存的顏色
            try
            {
                string new_Char_R = "ColorPalletCustomR";
                string new_Char_G = "ColorPalletCustomG";
                string new_Char_B = "ColorPalletCustomB";

                for (int i = 1; i < 10; i++)
                {
                    byte R = System.Convert.ToByte(Global.RW_ini.Read_OEM("CustomPalletColor", new_Char_R + i.ToString()));
                    byte G = System.Convert.ToByte(Global.RW_ini.Read_OEM("CustomPalletColor", new_Char_G + i.ToString()));
                    byte B = System.Convert.ToByte(Global.RW_ini.Read_OEM("CustomPalletColor", new_Char_B + i.ToString()));
                    // Swatches are fully opaque; only the channels come from the file.
                    SolidColorBrush B_Color = new SolidColorBrush(System.Windows.Media.Color.FromArgb(255, R, G, B));
                    if (i == 1)
                    {
                        BTN_color_plate_pink.BorderBrush = B_Color;
                    }
                    else if (i == 2)
                    {
                        BTN_color_plate_purple.BorderBrush = B_Color;
                    }
                    else if (i == 3)
                    {
                        BTN_color_plate_bule.BorderBrush = B_Color;
                    }
                    else if (i == 4)
                    {
                        BTN_color_plate_sky_blue.BorderBrush = B_Color;
                    }
                    else if (i == 5)
                    {
                        BTN_color_plate_green.BorderBrush = B_Color;
                    }
                    else if (i == 6)
                    {
                        BTN_color_plate_yellow.BorderBrush = B_Color;
                    }
                    else if (i == 7)
                    {
                        BTN_color_plate_orange.BorderBrush = B_Color;
                    }
                    else if (i == 8)
                    {
                        BTN_color_plate_red.BorderBrush = B_Color;
                    }
                    else if (i == 9)
                    {
                        BTN_color_plate_white.BorderBrush = B_Color;
                    }
                }
            }
            catch
            {

            }
        }
        /// <summary>
        /// Applies the three combo selections to the checked target. Per-key static writes each
        /// checked key to the hardware and to the registry. Per-key effects post the color with the
        /// active effect. All, partial, logo and light bar update Global.kb_color and their array
        /// slots, then send the whole array.
        /// </summary>
        private void Set_color()
        {
            // Convert.ToByte returns 0 for a null selection, so an empty box counts as 0.
            byte red = System.Convert.ToByte(this.txt_color_red.SelectedValue);
            byte green = System.Convert.ToByte(this.txt_color_green.SelectedValue);
            byte blue = System.Convert.ToByte(this.txt_color_blue.SelectedValue);

            if (RB_LEDMode_Perkey_static.IsChecked == true)
            {
                foreach (var cb in canvas_kb.Children)
                {
                    if (((CheckBox)cb).IsChecked == true && ((CheckBox)cb).Visibility == Visibility.Visible)
                    {
                        // Content is the key code in hex. 6d6f gives 0x6d6f, so key 0x6f (low
                        // byte) and then 0x6d (high byte) are set. 8082 exceeds Int16 and parses
                        // as negative, yet the byte casts still give 0x80 and 0x82.
                        Int16 keycode = System.Convert.ToInt16(((CheckBox)cb).Content.ToString(), 16);

                        byte HighByte = (byte)(keycode >> 8);
                        byte LowByte = (byte)(keycode & 0xFF);

                        Perkey_SetStaticKeyRGB(LowByte, red, green, blue);

                        if (HighByte > 0)
                        {
                            Perkey_SetStaticKeyRGB(HighByte, red, green, blue);
                        }
                        // The single 6f box also colors keys 0x4e and 0x4f.
                        if (((CheckBox)cb).Content.Equals("6f"))
                        {
                            Perkey_SetStaticKeyRGB(0x4e, red, green, blue);
                            Perkey_SetStaticKeyRGB(0x4f, red, green, blue);
                        }

                        // A black key gets a transparent border so it shows as unmarked; any other
                        // color uses alpha 200.
                        if (red == 0 && green == 0 && blue == 0)
                        {
                            ((CheckBox)cb).BorderBrush = new SolidColorBrush(System.Windows.Media.Color.FromArgb(0, red, green, blue));
                        }
                        else
                        {
                            ((CheckBox)cb).BorderBrush = new SolidColorBrush(System.Windows.Media.Color.FromArgb(200, red, green, blue));
                        }
                        // Stores the color under the key's hex name, where Load_PerKey_Static
                        // reads it back.
                        Global.RW_REG.Set_Perkey_Static_RGB(((CheckBox)cb).Content.ToString(), red, green, blue);
                    }
                }
                // A static edit sends the sleep timer again, as every effect setter does.
                SetSleepTimer();
            }
            else if (RB_LEDMode_Perkey_Effect.IsChecked == true)
            {
                // Breath and blink take the color directly, and ripple applies it to whichever of
                // ripple or reactive is checked. The remaining effects ignore the color.
                if (RB_PerKey_Effect_Breath.IsChecked == true)
                {
                    Perkey_SetBreathWithColor(red, green, blue);
                }
                if (RB_PerKey_Effect_Blink.IsChecked == true)
                {
                    Perkey_SetBlinkWithColor(red, green, blue);
                }
                if (RB_PerKey_Effect_ripple.IsChecked == true)
                {
                    if (RB_Perkey_Ripple_Ripple.IsChecked == true)
                    {
                        Perkey_SetRipponColor(red, green, blue);
                    }
                }
                if (RB_PerKey_Effect_ripple.IsChecked == true)
                {
                    if (RB_Perkey_Ripple_Reactive.IsChecked == true)
                    {
                        Perkey_SetReactiveColor(red, green, blue);
                    }
                }
            }
            else if (RB_LEDMode_KB_ALL.IsChecked == true)
            {
                // Mode 8 is one color for the whole keyboard, carried in slots 30 to 32.
                Global.kb_color._iKbMode = 8;
                Global.kb_color.all = (System.Windows.Media.Color.FromRgb(red, green, blue));
                Global.kled_kb_array[27] = (byte)Global.kb_color._iKbMode;
                Global.kled_kb_array[30] = Global.kb_color.all.R;
                Global.kled_kb_array[31] = Global.kb_color.all.G;
                Global.kled_kb_array[32] = Global.kb_color.all.B;
                // The zone flags and slots 19 to 21 are set to 1 with every zone color change.
                Global.kb_color._iKbLeft = 1;
                Global.kb_color._iKbMid = 1;
                Global.kb_color._iKbRight = 1;
                Global.kled_kb_array[19] = 1;
                Global.kled_kb_array[20] = 1;
                Global.kled_kb_array[21] = 1;
                Global.garnelia_msg.SendArrayToHkeyTray();
                UpdateAllKBUI();
            }
            else if (RB_LEDMode_KB_Partial.IsChecked == true)
            {
                // Only the selected zone is written: left to slots 1 to 3, mid to 4 to 6, and
                // right to 7 to 9. Right is also used when no zone button is checked.
                if (RB_KB_Partial_left.IsChecked == true)
                {
                    Global.kb_color._iKbMode = 1;
                    Global.kb_color.left = (System.Windows.Media.Color.FromRgb(red, green, blue));
                    Global.kled_kb_array[27] = (byte)Global.kb_color._iKbMode;
                    Global.kled_kb_array[1] = Global.kb_color.left.R;
                    Global.kled_kb_array[2] = Global.kb_color.left.G;
                    Global.kled_kb_array[3] = Global.kb_color.left.B;
                }
                else if (RB_KB_Partial_Mid.IsChecked == true)
                {
                    Global.kb_color._iKbMode = 1;
                    Global.kb_color.mid = (System.Windows.Media.Color.FromRgb(red, green, blue));
                    Global.kled_kb_array[27] = (byte)Global.kb_color._iKbMode;
                    Global.kled_kb_array[4] = Global.kb_color.mid.R;
                    Global.kled_kb_array[5] = Global.kb_color.mid.G;
                    Global.kled_kb_array[6] = Global.kb_color.mid.B;
                }
                else
                {
                    Global.kb_color._iKbMode = 1;
                    Global.kb_color.right = (System.Windows.Media.Color.FromRgb(red, green, blue));
                    Global.kled_kb_array[27] = (byte)Global.kb_color._iKbMode;
                    Global.kled_kb_array[7] = Global.kb_color.right.R;
                    Global.kled_kb_array[8] = Global.kb_color.right.G;
                    Global.kled_kb_array[9] = Global.kb_color.right.B;
                }
                // All three zone flags are set whichever zone changed.
                Global.kb_color._iKbLeft = 1;
                Global.kb_color._iKbMid = 1;
                Global.kb_color._iKbRight = 1;
                Global.kled_kb_array[19] = 1;
                Global.kled_kb_array[20] = 1;
                Global.kled_kb_array[21] = 1;
                Global.garnelia_msg.SendArrayToHkeyTray();
                UpdatePartialKBUI();
            }
            else if (RB_LEDMode_LOGO.IsChecked == true)
            {
                // The logo uses slot 23 as its on flag and 13 to 15 for its color; the light bar
                // below uses 24 and 16 to 18.
                Global.kb_color._iKbLogo = 1;
                Global.kled_kb_array[23] = 1;
                Global.kb_color.LOGO = (System.Windows.Media.Color.FromRgb(red, green, blue));
                Global.kled_kb_array[13] = Global.kb_color.LOGO.R;
                Global.kled_kb_array[14] = Global.kb_color.LOGO.G;
                Global.kled_kb_array[15] = Global.kb_color.LOGO.B;
                Global.garnelia_msg.SendArrayToHkeyTray();
                ShowLogoColor.Fill = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(red, green, blue));
            }
            else if (RB_LEDMode_LightBar.IsChecked == true)
            {
                Global.kb_color._iKbAutoLightBar = 1;
                Global.kled_kb_array[24] = 1;
                Global.kb_color.LightBar = (System.Windows.Media.Color.FromRgb(red, green, blue));
                Global.kled_kb_array[16] = Global.kb_color.LightBar.R;
                Global.kled_kb_array[17] = Global.kb_color.LightBar.G;
                Global.kled_kb_array[18] = Global.kb_color.LightBar.B;
                Global.garnelia_msg.SendArrayToHkeyTray();
                ShowLightBar.Fill = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(red, green, blue));
            }
        }
        #endregion
        //--}
        //--Perkey{
        private void Show_UI_Perkey(int page)
        {
            // Page 1 is static editing and page 2 is effects. Any other value hides both per-key
            // pages and disables the color grid and key layout.
            if (page == 1)
            {
                Show_Color_KBLayout_UI(true, true);
                this.grid_LED_Speed.Visibility = Visibility.Hidden;
                this.Canvas_Perkey_Effect.Visibility = Visibility.Hidden;
                this.RB_LEDMode_Perkey_static.IsChecked = true;
                this.grid_perkey_static.Visibility = Visibility.Visible;
                // Shows each key's stored color as its border.
                Load_PerKey_Static();
            }
            else if (page == 2)
            {
                this.grid_LED_Speed.Visibility = Visibility.Visible;
                this.Canvas_Perkey_Effect.Visibility = Visibility.Visible;
                this.grid_perkey_static.Visibility = Visibility.Hidden;

                this.RB_LEDMode_Perkey_Effect.IsChecked = true;

                // Reapplies the stored effect, which posts it to the tray again.
                Load_PerKey_Effet(Global.RW_REG.Perkey_EffectMode);
                // Load_PerKey_Effet may enable the color grid for a custom-color effect; this line
                // disables it afterwards when the page is entered this way.
                grid_color.IsEnabled = false;

            }
            else
            {
                Show_Color_KBLayout_UI(false, false);
                this.grid_LED_Speed.Visibility = Visibility.Hidden;
                this.Canvas_Perkey_Effect.Visibility = Visibility.Hidden;
                this.grid_perkey_static.Visibility = Visibility.Hidden;
            }
        }

        /// <summary>
        /// Reads each key's stored color as 0xRRGGBB and shows it as a border; for example 0xFF8000
        /// gives red 255, green 128, blue 0. A key whose read or cast throws is skipped and keeps
        /// its border.
        /// </summary>
        private void Load_PerKey_Static()
        {
            byte red = 0, green = 0, blue = 0;
            foreach (var cb in canvas_kb.Children)
            {
                try
                {
                    int rgb = (int)Global.RW_REG.Get_Perkey_Static_RGB(((CheckBox)cb).Content.ToString());
                    red = (byte)((rgb >> 16) & 0xFF);
                    green = (byte)((rgb >> 8) & 0xFF);
                    blue = (byte)((rgb) & 0xFF);
                    if (red == 0 && green == 0 && blue == 0)
                    {
                        ((CheckBox)cb).BorderBrush = new SolidColorBrush(System.Windows.Media.Color.FromArgb(0, red, green, blue));
                    }
                    else
                    {
                        ((CheckBox)cb).BorderBrush = new SolidColorBrush(System.Windows.Media.Color.FromArgb(200, red, green, blue));
                    }
                }
                catch
                {
                }
            }
        }
        /// <summary>
        /// Unchecks every key and removes its border, empties the color boxes, then posts message
        /// 529. The colors stored per key are not touched here.
        /// </summary>
        private void BTN_Restore_PerKey_static_Click(object sender, RoutedEventArgs e)
        {
            foreach (var cb in canvas_kb.Children)
            {
                ((System.Windows.Controls.CheckBox)cb).IsChecked = false;
                this.txt_color_red.Text = "";
                this.txt_color_green.Text = "";
                this.txt_color_blue.Text = "";
                ((CheckBox)cb).BorderBrush = new SolidColorBrush(System.Windows.Media.Color.FromArgb(0, 0, 0, 0));
            }
            Perkey_SetClearAll();
        }
        /// <summary>
        /// Checks and applies an effect code: 0 wave, 1 breath, 2 blink, 3 random, 4 scan, 5
        /// ripple, 6 snake. Breath and blink read a stored status: 0 uses random colors, anything
        /// else the stored custom color with the color grid enabled. Codes outside 0 to 6 only
        /// disable the color grid and key layout.
        /// </summary>
        private void Load_PerKey_Effet(int mode)
        {
            int tmp;
            // Color entry starts disabled and only the custom-color branches enable it again.
            Show_Color_KBLayout_UI(false, false);
            switch (mode)
            {
                case 0:
                    Perkey_SetWave();
                    this.RB_PerKey_Effect_wave.IsChecked = true;
                    break;
                case 1:
                    this.RB_PerKey_Effect_Breath.IsChecked = true;
                    tmp = Global.RW_REG.Perkey_BreathStatus;
                    if (tmp == 0)
                    {
                        this.RB_Perkey_Breath_random.IsChecked = true;
                        Perkey_SetBreathRandomColor();
                    }
                    else
                    {
                        this.RB_Perkey_Breath_custom.IsChecked = true;
                        Show_Color_KBLayout_UI(true, false);
                        byte red = Global.RW_REG.Breath_R;
                        byte green = Global.RW_REG.Breath_G;
                        byte blue = Global.RW_REG.Breath_B;
                        Perkey_SetBreathWithColor(red, green, blue);
                    }
                    break;
                case 2:
                    this.RB_PerKey_Effect_Blink.IsChecked = true;
                    tmp = Global.RW_REG.Perkey_BlinkStatus;
                    if (tmp == 0)
                    {
                        this.RB_Perkey_Blink_random.IsChecked = true;
                        Perkey_SetBlinkRandomColor();
                    }
                    else
                    {
                        this.RB_Perkey_Blink_custom.IsChecked = true;
                        Show_Color_KBLayout_UI(true, false);
                        byte red = Global.RW_REG.Blink_R;
                        byte green = Global.RW_REG.Blink_G;
                        byte blue = Global.RW_REG.Blink_B;
                        Perkey_SetBlinkWithColor(red, green, blue);
                    }
                    break;
                case 3:
                    this.RB_PerKey_Effect_Random.IsChecked = true;
                    Perkey_SetRandom();
                    break;
                case 4:
                    this.RB_PerKey_Effect_Scan.IsChecked = true;
                    Perkey_SetScan();
                    break;
                case 5:
                    this.RB_PerKey_Effect_ripple.IsChecked = true;
                    // Ripple status selects four cases: 0 ripple with random colors, 1 ripple with
                    // custom color, 2 reactive with random colors, any other value reactive with
                    // custom color.
                    tmp = Global.RW_REG.Perkey_RippleStatus;
                    if (tmp == 0)
                    {
                        this.RB_Perkey_Ripple_Ripple.IsChecked = true;
                        this.RB_Perkey_Ripple_random.IsChecked = true;
                        Perkey_SetRippon();
                    }
                    else if (tmp == 1)
                    {
                        this.RB_Perkey_Ripple_Ripple.IsChecked = true;
                        this.RB_Perkey_Ripple_custom.IsChecked = true;
                        Show_Color_KBLayout_UI(true, false);
                        byte red = Global.RW_REG.Ripple_R;
                        byte green = Global.RW_REG.Ripple_G;
                        byte blue = Global.RW_REG.Ripple_B;
                        Perkey_SetRipponColor(red, green, blue);
                    }
                    else if (tmp == 2)
                    {
                        this.RB_Perkey_Ripple_Reactive.IsChecked = true;
                        this.RB_Perkey_Ripple_random.IsChecked = true;
                        Perkey_SetReactive();
                    }
                    else
                    {
                        this.RB_Perkey_Ripple_Reactive.IsChecked = true;
                        this.RB_Perkey_Ripple_custom.IsChecked = true;
                        Show_Color_KBLayout_UI(true, false);
                        byte red = Global.RW_REG.Ripple_R;
                        byte green = Global.RW_REG.Ripple_G;
                        byte blue = Global.RW_REG.Ripple_B;
                        Perkey_SetReactiveColor(red, green, blue);
                    }
                    break;
                case 6:
                    this.RB_PerKey_Effect_Snake.IsChecked = true;
                    Perkey_SetSnake();
                    break;
            }
        }
        private void RB_PerKey_Effect_wave_Click(object sender, RoutedEventArgs e)
        {
            Load_PerKey_Effet(0);
        }
        private void RB_PerKey_Effect_breath_Click(object sender, RoutedEventArgs e)
        {
            // Effects that can take a color also load the combo boxes with their stored custom
            // color.
            Load_PerKey_Effet(1);
            UpdateRGBText();
        }
        private void RB_PerKey_Effect_Blink_Click(object sender, RoutedEventArgs e)
        {
            Load_PerKey_Effet(2);
            UpdateRGBText();
        }
        private void RB_PerKey_Effect_Random_Click(object sender, RoutedEventArgs e)
        {
            Load_PerKey_Effet(3);
        }
        private void RB_PerKey_Effect_Scan_Click(object sender, RoutedEventArgs e)
        {
            Load_PerKey_Effet(4);
        }
        private void RB_PerKey_Effect_ripple_Click(object sender, RoutedEventArgs e)
        {
            Load_PerKey_Effet(5);
            UpdateRGBText();
        }
        private void RB_PerKey_Effect_Snake_Click(object sender, RoutedEventArgs e)
        {
            Load_PerKey_Effet(6);
        }

        //--State machine
        private void RB_Perkey_Breath_random_Click(object sender, RoutedEventArgs e)
        {
            // Random and custom pairs: random disables color entry and posts the random variant;
            // custom enables color entry and sends the stored custom color.
            Show_Color_KBLayout_UI(false, false);
            Perkey_SetBreathRandomColor();
        }
        private void RB_Perkey_Breath_custom_Click(object sender, RoutedEventArgs e)
        {
            Show_Color_KBLayout_UI(true, false);
            byte red = Global.RW_REG.Breath_R;
            byte green = Global.RW_REG.Breath_G;
            byte blue = Global.RW_REG.Breath_B;
            Perkey_SetBreathWithColor(red, green, blue);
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
            byte red = Global.RW_REG.Blink_R;
            byte green = Global.RW_REG.Blink_G;
            byte blue = Global.RW_REG.Blink_B;
            Perkey_SetBlinkWithColor(red, green, blue);
            UpdateRGBText();
        }
        private void RB_Perkey_Ripple_random_Click(object sender, RoutedEventArgs e)
        {
            Show_Color_KBLayout_UI(false, false);
            // The ripple random and custom buttons act on whichever of ripple or reactive is
            // checked.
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
            byte red = Global.RW_REG.Ripple_R;
            byte green = Global.RW_REG.Ripple_G;
            byte blue = Global.RW_REG.Ripple_B;
            if (RB_Perkey_Ripple_Ripple.IsChecked == true)
            {
                Perkey_SetRipponColor(red, green, blue);
            }
            else
            {
                Perkey_SetReactiveColor(red, green, blue);
            }
            UpdateRGBText();
        }
        private void RB_Perkey_Ripple_Ripple_Click(object sender, RoutedEventArgs e)
        {
            if (RB_Perkey_Ripple_custom.IsChecked == true)
            {
                Show_Color_KBLayout_UI(true, false);
                byte red = Global.RW_REG.Ripple_R;
                byte green = Global.RW_REG.Ripple_G;
                byte blue = Global.RW_REG.Ripple_B;
                Perkey_SetRipponColor(red, green, blue);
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
                byte red = Global.RW_REG.Ripple_R;
                byte green = Global.RW_REG.Ripple_G;
                byte blue = Global.RW_REG.Ripple_B;
                Perkey_SetReactiveColor(red, green, blue);
                UpdateRGBText();
            }
            else
            {
                Show_Color_KBLayout_UI(false, false);
                Perkey_SetReactive();
            }
        }
        /// <summary>
        /// Posts the per-key speed and brightness together in message 530.
        /// </summary>
        private void led_speed_click(object sender, RoutedEventArgs e)
        {

            // If no speed button is checked, the previous speed is kept.
            if (led_speed_0.IsChecked == true)
            {
                _Perkey_speed = 0;
            }
            else if (led_speed_1.IsChecked == true)
            {
                _Perkey_speed = 1;
            }
            else if (led_speed_2.IsChecked == true)
            {
                _Perkey_speed = 2;
            }

            // If no brightness button is checked, level 0 is used.
            int brightness = 0;

            if (led_brightness_0.IsChecked == true)
            {
                brightness = 0;
            }
            else if (led_brightness_1.IsChecked == true)
            {
                brightness = 1;
            }
            else if (led_brightness_2.IsChecked == true)
            {
                brightness = 2;
            }
            else if (led_brightness_3.IsChecked == true)
            {
                brightness = 3;
            }
            else if (led_brightness_4.IsChecked == true)
            {
                brightness = 4;
            }

            // Level 0 to 4 maps to device code 0, 2, 4, 6, 10; level 3 gives 6 and level 4 gives
            // 10 (0x0A).
            switch (brightness)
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
                    _Perkey_brightness = 0x0A;
                    break;
            }

            Global.garnelia_msg.SendToHKTray(530, _Perkey_brightness, _Perkey_speed);
        }
        private void Perkey_SetClearAll()
        {
            Global.garnelia_msg.SendToHKTray(529);
        }
        /// <summary>
        /// Each effect setter posts its message, then sends the sleep timer again through
        /// SetSleepTimer.
        /// </summary>
        private void Perkey_SetBreathRandomColor()
        {
            Global.garnelia_msg.SendToHKTray(533);
            SetSleepTimer();
        }
        private void Perkey_SetBreathWithColor(byte red, byte green, byte blue)
        {
            // An all-zero custom color goes out as (255, 0, 0), so a custom effect is never sent
            // as black; the same holds for blink, ripple and reactive.
            if (red == 0 && green == 0 && blue == 0)
                red = 0xff;
            Global.garnelia_msg.SendToHKTray(532, red, green, blue);
            SetSleepTimer();
        }
        private void Perkey_SetStatic()
        {
        }
        private void Perkey_SetWave()
        {
            Global.garnelia_msg.SendToHKTray(536);
            SetSleepTimer();
        }
        private void Perkey_SetBlinkRandomColor()
        {
            Global.garnelia_msg.SendToHKTray(535);
            SetSleepTimer();
        }
        private void Perkey_SetBlinkWithColor(byte red, byte green, byte blue)
        {
            if (red == 0 && green == 0 && blue == 0)
                red = 0xff;
            Global.garnelia_msg.SendToHKTray(534, red, green, blue);
            SetSleepTimer();
        }
        /// <summary>
        /// Writes one key's color through the native library with command 0x01, without going
        /// through the tray helper.
        /// </summary>
        private void Perkey_SetStaticKeyRGB(byte key, byte red, byte green, byte blue)
        {
            SetLEDStatus(0x01, key, red, green, blue);
        }
        private void Perkey_SetRippon()
        {
            Global.garnelia_msg.SendToHKTray(541);
            SetSleepTimer();
        }
        private void Perkey_SetRipponColor(byte red, byte green, byte blue)
        {
            if (red == 0 && green == 0 && blue == 0)
                red = 0xff;
            Global.garnelia_msg.SendToHKTray(540, red, green, blue);
            SetSleepTimer();
        }
        private void Perkey_SetReactive()
        {
            Global.garnelia_msg.SendToHKTray(546);
            SetSleepTimer();
        }
        private void Perkey_SetReactiveColor(byte red, byte green, byte blue)
        {
            if (red == 0 && green == 0 && blue == 0)
                red = 0xff;
            Global.garnelia_msg.SendToHKTray(545, red, green, blue);
            SetSleepTimer();
        }
        private void Perkey_SetScan()
        {
            Global.garnelia_msg.SendToHKTray(538);
            SetSleepTimer();
        }
        private void Perkey_SetSnake()
        {
            Global.garnelia_msg.SendToHKTray(539);
            SetSleepTimer();
        }
        private void Perkey_SetRandom()
        {
            Global.garnelia_msg.SendToHKTray(537);
            SetSleepTimer();
        }
        private void Perkey_SetLedBrightnessAndSpeed(byte brightness, byte speed)
        {
            Global.garnelia_msg.SendToHKTray(537);
        }
        //--}
        //--KB_EFFECT{
        private void RB_KB_Effect_wave_Click(object sender, RoutedEventArgs e)
        {
            // Every zone effect button stores its mode code in kb_color and slot 27 (random 0,
            // breath 2, cycle 3, wave 4, dance 5, tempo 6, flash 7). It then sets the zone flags
            // and slots 19 to 21 to 1, sends the array and shows the effect name.
            Global.kb_color._iKbMode = 4;
            Global.kled_kb_array[27] = (byte)Global.kb_color._iKbMode;
            Global.kb_color._iKbLeft = 1;
            Global.kb_color._iKbMid = 1;
            Global.kb_color._iKbRight = 1;
            Global.kled_kb_array[19] = 1;
            Global.kled_kb_array[20] = 1;
            Global.kled_kb_array[21] = 1;
            Global.garnelia_msg.SendArrayToHkeyTray();
            T_KB_Effect_mode.Text = RB_KB_Effect_wave.ToolTip.ToString();
        }
        private void RB_KB_Effect_Breath_Click(object sender, RoutedEventArgs e)
        {
            Global.kb_color._iKbMode = 2;
            Global.kled_kb_array[27] = (byte)Global.kb_color._iKbMode;
            Global.kb_color._iKbLeft = 1;
            Global.kb_color._iKbMid = 1;
            Global.kb_color._iKbRight = 1;
            Global.kled_kb_array[19] = 1;
            Global.kled_kb_array[20] = 1;
            Global.kled_kb_array[21] = 1;
            Global.garnelia_msg.SendArrayToHkeyTray();
            T_KB_Effect_mode.Text = RB_KB_Effect_Breath.ToolTip.ToString();
        }
        private void RB_KB_Effect_cycle_Click(object sender, RoutedEventArgs e)
        {
            Global.kb_color._iKbMode = 3;
            Global.kled_kb_array[27] = (byte)Global.kb_color._iKbMode;
            Global.kb_color._iKbLeft = 1;
            Global.kb_color._iKbMid = 1;
            Global.kb_color._iKbRight = 1;
            Global.kled_kb_array[19] = 1;
            Global.kled_kb_array[20] = 1;
            Global.kled_kb_array[21] = 1;
            Global.garnelia_msg.SendArrayToHkeyTray();
            T_KB_Effect_mode.Text = RB_KB_Effect_cycle.ToolTip.ToString();
        }
        private void RB_KB_Effect_random_Click(object sender, RoutedEventArgs e)
        {
            Global.kb_color._iKbMode = 0;
            Global.kled_kb_array[27] = (byte)Global.kb_color._iKbMode;
            Global.kb_color._iKbLeft = 1;
            Global.kb_color._iKbMid = 1;
            Global.kb_color._iKbRight = 1;
            Global.kled_kb_array[19] = 1;
            Global.kled_kb_array[20] = 1;
            Global.kled_kb_array[21] = 1;
            Global.garnelia_msg.SendArrayToHkeyTray();
            T_KB_Effect_mode.Text = RB_KB_Effect_random.ToolTip.ToString();
        }
        private void RB_KB_Effect_Flash_Click(object sender, RoutedEventArgs e)
        {
            Global.kb_color._iKbMode = 7;
            Global.kled_kb_array[27] = (byte)Global.kb_color._iKbMode;
            Global.kb_color._iKbLeft = 1;
            Global.kb_color._iKbMid = 1;
            Global.kb_color._iKbRight = 1;
            Global.kled_kb_array[19] = 1;
            Global.kled_kb_array[20] = 1;
            Global.kled_kb_array[21] = 1;
            Global.garnelia_msg.SendArrayToHkeyTray();
            T_KB_Effect_mode.Text = RB_KB_Effect_Flash.ToolTip.ToString();
        }
        private void RB_KB_Effect_Dance_Click(object sender, RoutedEventArgs e)
        {
            Global.kb_color._iKbMode = 5;
            Global.kled_kb_array[27] = (byte)Global.kb_color._iKbMode;
            Global.kb_color._iKbLeft = 1;
            Global.kb_color._iKbMid = 1;
            Global.kb_color._iKbRight = 1;
            Global.kled_kb_array[19] = 1;
            Global.kled_kb_array[20] = 1;
            Global.kled_kb_array[21] = 1;
            Global.garnelia_msg.SendArrayToHkeyTray();
            T_KB_Effect_mode.Text = RB_KB_Effect_Dance.ToolTip.ToString();
        }
        private void RB_KB_Effect_Tempo_Click(object sender, RoutedEventArgs e)
        {
            Global.kb_color._iKbMode = 6;
            Global.kled_kb_array[27] = (byte)Global.kb_color._iKbMode;
            Global.kb_color._iKbLeft = 1;
            Global.kb_color._iKbMid = 1;
            Global.kb_color._iKbRight = 1;
            Global.kled_kb_array[19] = 1;
            Global.kled_kb_array[20] = 1;
            Global.kled_kb_array[21] = 1;
            Global.garnelia_msg.SendArrayToHkeyTray();
            T_KB_Effect_mode.Text = RB_KB_Effect_Tempo.ToolTip.ToString();
        }
        //--}
        private void led_brightness_clicked(object sender, RoutedEventArgs e)
        {

            // Reads the checked level 0 to 5 and applies it by keyboard kind, then UpdateGridColor
            // enables or disables color entry for the new level.
            int brightness = 0;
            if (led_brightness_0.IsChecked == true)
            {
                brightness = 0;
            }
            else if (led_brightness_1.IsChecked == true)
            {
                brightness = 1;
            }
            else if (led_brightness_2.IsChecked == true)
            {
                brightness = 2;
            }
            else if (led_brightness_3.IsChecked == true)
            {
                brightness = 3;
            }
            else if (led_brightness_4.IsChecked == true)
            {
                brightness = 4;
            }
            else if (led_brightness_5.IsChecked == true)
            {
                brightness = 5;
            }
            _Perkey_brightness = (byte)(brightness);
            // White keyboards get the raw level in message 526.
            if (KBType == 1)
            {
                Global.garnelia_msg.SendToHKTray(526, (byte)(brightness));
            }
            else if (KBType == 2)
            {
                // Level 0 turns the zone keyboard off through slot 25 = 0 and leaves slot 26 as it
                // was. Other levels set slot 25 to 1 and slot 26 to the level.
                if (brightness == 0)
                {
                    Global.kb_color._iKbBrightness = brightness;
                    Global.kb_color._iKbStatus = 0;
                    Global.kled_kb_array[25] = 0;
                    Global.kb_color._iKbLeft = 1;
                    Global.kb_color._iKbMid = 1;
                    Global.kb_color._iKbRight = 1;
                    Global.kled_kb_array[19] = 1;
                    Global.kled_kb_array[20] = 1;
                    Global.kled_kb_array[21] = 1;
                    Global.garnelia_msg.SendArrayToHkeyTray();
                }
                else
                {
                    Global.kb_color._iKbBrightness = brightness;
                    Global.kb_color._iKbStatus = 1;
                    Global.kled_kb_array[25] = 1;
                    Global.kled_kb_array[26] = (byte)(Global.kb_color._iKbBrightness);
                    Global.kb_color._iKbLeft = 1;
                    Global.kb_color._iKbMid = 1;
                    Global.kb_color._iKbRight = 1;
                    Global.kled_kb_array[19] = 1;
                    Global.kled_kb_array[20] = 1;
                    Global.kled_kb_array[21] = 1;
                    Global.garnelia_msg.SendArrayToHkeyTray();
                }
            }
            else if (KBType == 3)
            {
                // Per-key keyboards post the speed again with the new brightness code, as
                // led_speed_click does.
                if (led_speed_0.IsChecked == true)
                {
                    _Perkey_speed = 0;
                }
                else if (led_speed_1.IsChecked == true)
                {
                    _Perkey_speed = 1;
                }
                else if (led_speed_2.IsChecked == true)
                {
                    _Perkey_speed = 2;
                }
                switch (brightness)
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
                        _Perkey_brightness = 0x0A;
                        break;
                }
                Global.garnelia_msg.SendToHKTray(530, _Perkey_brightness, _Perkey_speed);
            }
            // UpdateGridColor needs the level, not the device code.
            UpdateGridColor(brightness);
        }
        //--}
        private void UpdateGridColor(int br)
        {
            // Level 0 disables color entry and any other level enables it, but only in modes that
            // take a color: zones outside effect mode, per-key static, or a per-key breath, blink
            // or ripple with custom color. White keyboards and other modes are left unchanged.
            if (KBType != 1)
            {
                if (KBType == 2)
                {
                    if (!(RB_LEDMode_KB_Effect.IsChecked.HasValue && RB_LEDMode_KB_Effect.IsChecked.Value))
                    {
                        this.grid_color.IsEnabled = (br != 0);
                    }
                }
                else if (KBType == 3)
                {
                    if (RB_LEDMode_Perkey_static.IsChecked.HasValue && RB_LEDMode_Perkey_static.IsChecked.Value)
                    {
                        this.grid_color.IsEnabled = (br != 0);
                    }
                    else if (RB_PerKey_Effect_Breath.IsChecked.HasValue && RB_PerKey_Effect_Breath.IsChecked.Value)
                    {
                        if (RB_Perkey_Breath_custom.IsChecked.HasValue && RB_Perkey_Breath_custom.IsChecked.Value)
                        {
                            this.grid_color.IsEnabled = (br != 0);
                        }
                    }
                    else if (RB_PerKey_Effect_Blink.IsChecked.HasValue && RB_PerKey_Effect_Blink.IsChecked.Value)
                    {
                        if (RB_Perkey_Blink_custom.IsChecked.HasValue && RB_Perkey_Blink_custom.IsChecked.Value)
                        {
                            this.grid_color.IsEnabled = (br != 0);
                        }
                    }
                    else if (RB_PerKey_Effect_ripple.IsChecked.HasValue && RB_PerKey_Effect_ripple.IsChecked.Value)
                    {
                        if (RB_Perkey_Ripple_custom.IsChecked.HasValue && RB_Perkey_Ripple_custom.IsChecked.Value)
                        {
                            this.grid_color.IsEnabled = (br != 0);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Mirrors a status change into the brightness buttons. Status 0 checks level 0, disables
        /// color entry and, for zone keyboards, marks the keyboard off. Any other status is
        /// replaced by the stored brightness before it is used.
        /// </summary>
        public void UpdateKbStatus(int status)
        {
            if (status == 0)
            {
                if (KBType == 2)
                {
                    Global.kb_color._iKbStatus = 0;
                    Global.kled_kb_array[25] = 0;
                    Global.kb_color._iKbBrightness = 0;
                }
                led_brightness_0.IsChecked = true;
                grid_color.IsEnabled = false;
            }
            else
            {
                // From here on, status holds the stored brightness, not the value passed in.
                status = Global.RW_REG.KBbrightness;
                if (KBType == 3)
                {
                    // Per-key stored brightness is a device code mapped back to a button, for
                    // example 6 checks level 3. Stored values outside 0, 2, 4, 6 and 10 check no
                    // button.
                    switch (status)
                    {
                        case 0:
                            _Perkey_brightness = 0x00;
                            led_brightness_0.IsChecked = true;
                            break;
                        case 2:
                            _Perkey_brightness = 0x02;
                            led_brightness_1.IsChecked = true;
                            break;
                        case 4:
                            _Perkey_brightness = 0x04;
                            led_brightness_2.IsChecked = true;
                            break;
                        case 6:
                            _Perkey_brightness = 0x06;
                            led_brightness_3.IsChecked = true;
                            break;
                        case 10:
                            _Perkey_brightness = 0x0A;
                            led_brightness_4.IsChecked = true;
                            break;
                    }
                    switch (Global.RW_REG.PerkeySpeed)
                    {
                        case 0:
                            _Perkey_speed = 0x0;
                            led_speed_0.IsChecked = true;
                            break;
                        case 1:
                            _Perkey_speed = 0x1;
                            led_speed_1.IsChecked = true;
                            break;
                        case 2:
                            _Perkey_speed = 0x2;
                            led_speed_2.IsChecked = true;
                            break;
                    }
                }
                else if (KBType == 2)
                {
                    // Zone keyboards store the level itself, 0 to 4, and slot 26 receives the same
                    // number.
                    switch (status)
                    {
                        case 0:
                            Global.kb_color._iKbStatus = 0;
                            Global.kled_kb_array[25] = 0;
                            led_brightness_0.IsChecked = true;
                            break;
                        case 1:
                            Global.kb_color._iKbStatus = 1;
                            Global.kled_kb_array[25] = 1;
                            Global.kled_kb_array[26] = 0x01;
                            led_brightness_1.IsChecked = true;
                            break;
                        case 2:
                            Global.kb_color._iKbStatus = 1;
                            Global.kled_kb_array[25] = 1;
                            Global.kled_kb_array[26] = 0x02;
                            led_brightness_2.IsChecked = true;
                            break;
                        case 3:
                            Global.kb_color._iKbStatus = 1;
                            Global.kled_kb_array[25] = 1;
                            Global.kled_kb_array[26] = 0x03;
                            led_brightness_3.IsChecked = true;
                            break;
                        case 4:
                            Global.kb_color._iKbStatus = 1;
                            Global.kled_kb_array[25] = 1;
                            Global.kled_kb_array[26] = 0x04;
                            led_brightness_4.IsChecked = true;
                            break;
                    }
                    Global.kb_color._iKbBrightness = status;
                }
                // Color entry is enabled only for non-zero brightness with neither effect mode
                // checked.
                if (status != 0 && !(RB_LEDMode_Perkey_Effect.IsChecked.HasValue && RB_LEDMode_Perkey_Effect.IsChecked.Value) && !(RB_LEDMode_KB_Effect.IsChecked.HasValue && RB_LEDMode_KB_Effect.IsChecked.Value))
                {
                    grid_color.IsEnabled = true;
                }
                else
                {
                    grid_color.IsEnabled = false;
                }
            }
        }
        /// <summary>
        /// Sets the brightness buttons from a stored value. For per-key and zone keyboards,
        /// KBStatus 0 forces the value to 0. Per-key values are device codes (0, 2, 4, 6, 10), zone
        /// values are levels 0 to 4, and other kinds map 0 to 5 straight to the buttons.
        /// </summary>
        public void UpdateBrightnessStatus(int status)
        {
            if (KBType == 3)
            {
                // KBStatus 0 overrides the stored brightness, so the page shows off even when a
                // level is saved.
                if (Global.RW_REG.KBStatus == 0)
                    status = 0;
                switch (status)
                {
                    case 0:
                        _Perkey_brightness = 0x00;
                        led_brightness_0.IsChecked = true;
                        break;
                    case 2:
                        _Perkey_brightness = 0x02;
                        led_brightness_1.IsChecked = true;
                        break;
                    case 4:
                        _Perkey_brightness = 0x04;
                        led_brightness_2.IsChecked = true;
                        break;
                    case 6:
                        _Perkey_brightness = 0x06;
                        led_brightness_3.IsChecked = true;
                        break;
                    case 10:
                        _Perkey_brightness = 0x0A;
                        led_brightness_4.IsChecked = true;
                        break;
                }
                switch (Global.RW_REG.PerkeySpeed)
                {
                    case 0:
                        _Perkey_speed = 0x0;
                        led_speed_0.IsChecked = true;
                        break;
                    case 1:
                        _Perkey_speed = 0x1;
                        led_speed_1.IsChecked = true;
                        break;
                    case 2:
                        _Perkey_speed = 0x2;
                        led_speed_2.IsChecked = true;
                        break;
                }
            }
            else if (KBType == 2)
            {
                if (Global.RW_REG.KBStatus == 0)
                    status = 0;
                switch (status)
                {
                    case 0:
                        Global.kb_color._iKbStatus = 0;
                        Global.kled_kb_array[25] = 0;
                        led_brightness_0.IsChecked = true;
                        break;
                    case 1:
                        Global.kb_color._iKbStatus = 1;
                        Global.kled_kb_array[25] = 1;
                        Global.kled_kb_array[26] = 0x01;
                        led_brightness_1.IsChecked = true;
                        break;
                    case 2:
                        Global.kb_color._iKbStatus = 1;
                        Global.kled_kb_array[25] = 1;
                        Global.kled_kb_array[26] = 0x02;
                        led_brightness_2.IsChecked = true;
                        break;
                    case 3:
                        Global.kb_color._iKbStatus = 1;
                        Global.kled_kb_array[25] = 1;
                        Global.kled_kb_array[26] = 0x03;
                        led_brightness_3.IsChecked = true;
                        break;
                    case 4:
                        Global.kb_color._iKbStatus = 1;
                        Global.kled_kb_array[25] = 1;
                        Global.kled_kb_array[26] = 0x04;
                        led_brightness_4.IsChecked = true;
                        break;
                }
                Global.kb_color._iKbBrightness = status;
            }
            else
            {
                // For white keyboards and kind 0, the value is the level itself, 0 to 5.
                switch (status)
                {
                    case 0:
                        led_brightness_0.IsChecked = true;
                        break;
                    case 1:
                        led_brightness_1.IsChecked = true;
                        break;
                    case 2:
                        led_brightness_2.IsChecked = true;
                        break;
                    case 3:
                        led_brightness_3.IsChecked = true;
                        break;
                    case 4:
                        led_brightness_4.IsChecked = true;
                        break;
                    case 5:
                        led_brightness_5.IsChecked = true;
                        break;
                }
            }
            // Color entry is enabled only for non-zero brightness with neither effect mode
            // checked.
            if (status != 0 && !(RB_LEDMode_Perkey_Effect.IsChecked == true) && !(RB_LEDMode_KB_Effect.IsChecked == true))
            {
                grid_color.IsEnabled = true;
            }
            else
            {
                grid_color.IsEnabled = false;
            }
        }
        //--KBsleep{
        public void LoadKBSleepTimer()
        {
            // The stored values must be loaded first, because UpdateSleepTimerUI reads
            // kbsleeptimer.
            this.UpdateCurrentSleepTimer();
            this.UpdateSleepTimerUI();
        }
        /// <summary>
        /// Value type holding a key box's name and page-space edges. List.Contains and Remove in
        /// main_MouseMove compare entries by value, so entries with the same name and edges count
        /// as equal.
        /// </summary>
        private struct KeyBoardLocation
        {
            public string Name { get; set; }
            public double LeftPoint { get; set; }
            public double TopPoint { get; set; }
            public double RightPoint { get; set; }
            public double BottomPoint { get; set; }
        }
        /// <summary>
        /// Holds the sleep length in seconds and an on flag, where 0 means off; UpdateCurrentValue
        /// copies both from the registry helper.
        /// </summary>
        private class KBSleepTimer
        {
            private int _kb_sleep_timer;
            private int _kb_sleep_timer_on;
            public int Timer
            {
                get { return this._kb_sleep_timer; }
                set { this._kb_sleep_timer = value; }
            }
            public int TimerON
            {
                get { return this._kb_sleep_timer_on; }
                set { this._kb_sleep_timer_on = value; }
            }
            public void UpdateCurrentValue()
            {
                this.Timer = Global.RW_REG.KBSleepTimer;
                this.TimerON = Global.RW_REG.KBSleepTimerOn;
            }
        }
        public void UpdateCurrentSleepTimer()
        {
            this.kbsleeptimer.UpdateCurrentValue();
        }
        /// <summary>
        /// While the on flag is 0 the timer shows as off, whatever length is stored.
        /// </summary>
        public void UpdateSleepTimerUI()
        {
            if (kbsleeptimer.TimerON == 0)
                this.UpdateSleepStatus(0);
            else
                this.UpdateSleepStatus(kbsleeptimer.Timer);
        }
        /// <summary>
        /// 0 means off. Lengths of two hours or more do not fit the hour list, so the controls show
        /// DEFAULT_SLEEP_TIME seconds instead; nothing is sent here.
        /// </summary>
        private void UpdateSleepStatus(int kb_sleep_timer)
        {
            if (kb_sleep_timer == 0)
            {
                this.RB_KBSleepTimer_OFF.IsChecked = true;
                this.Canvas_sleep_timer_btn.Visibility = Visibility.Hidden;
            }
            else if (kb_sleep_timer < 60 * 60 * 2)
            {
                this.RB_KBSleepTimer_ON.IsChecked = true;
                this.Canvas_sleep_timer_btn.Visibility = Visibility.Visible;
                // Splits the length into hours, minutes and seconds; for example 3725 s gives 1 h,
                // 2 min, 5 s.
                this.SetUISleepTimer(kb_sleep_timer / 60 / 60, kb_sleep_timer / 60 % 60, kb_sleep_timer % 60);
                this.UpdateSleepSecCbo();
            }
            else
            {
                this.RB_KBSleepTimer_ON.IsChecked = true;
                this.Canvas_sleep_timer_btn.Visibility = Visibility.Visible;
                this.SetUISleepTimer(0, 0, DEFAULT_SLEEP_TIME);
                this.UpdateSleepSecCbo();
            }
        }

        /// <summary>
        /// Selects the three timer boxes with the selection handler off. A total under
        /// MIN_KB_SLEEP_TIME with hours and minutes at 0 calls itself once with 0, 0, 5 instead.
        /// </summary>
        private void SetUISleepTimer(int hh, int mm, int ss)
        {
            this.sleep_timer_init = false;
            if (hh == 0 && mm == 0 && ss < MIN_KB_SLEEP_TIME)
            {
                this.SetUISleepTimer(0, 0, MIN_KB_SLEEP_TIME);
            }
            else
            {
                this.SleepTimerHourCustom.SelectedItem = hh;
                this.SleepTimerMinCustom.SelectedItem = mm;
                this.SleepTimerSecCustom.SelectedItem = ss;
            }
            // The handler is turned back on here in both branches, including after the nested
            // call, which has already turned it on.
            this.sleep_timer_init = true;
        }
        /// <summary>
        /// Turning the timer off posts message 528 with a single 0. The stored length is kept for
        /// the next time the timer is turned on.
        /// </summary>
        private void RB_KBSleepTimer_OFF_Click(object sender, RoutedEventArgs e)
        {
            kbsleeptimer.TimerON = 0;
            this.Canvas_sleep_timer_btn.Visibility = Visibility.Hidden;
            Global.garnelia_msg.SendToHKTray(528, (byte)(0));
        }
        private void RB_KBSleepTimer_ON_Click(object sender, RoutedEventArgs e)
        {
            kbsleeptimer.TimerON = 1;
            this.Canvas_sleep_timer_btn.Visibility = Visibility.Visible;
            // A stored length under the minimum, such as 0 on first use, is raised to 5 s before
            // it is shown and sent.
            if (kbsleeptimer.Timer < MIN_KB_SLEEP_TIME)
                kbsleeptimer.Timer = MIN_KB_SLEEP_TIME;
            this.SetUISleepTimer(kbsleeptimer.Timer / 60 / 60, kbsleeptimer.Timer / 60 % 60, kbsleeptimer.Timer % 60);
            // The length, raised to the minimum, goes as two bytes, low byte first, after the value
            // 255. For example, 300
            // s is sent as 44, 1, since 1 × 256 + 44 = 300.
            Global.garnelia_msg.SendToHKTray(528, (byte)(255), (byte)(kbsleeptimer.Timer % 256), (byte)(kbsleeptimer.Timer / 256));
        }
        /// <summary>
        /// Sends a timer the user picked in the boxes. A total under the minimum snaps the seconds
        /// to MIN_KB_SLEEP_TIME; that change raises this handler again with a valid value, which is
        /// then sent. Otherwise the total is stored and posted in 528 in the same form as
        /// RB_KBSleepTimer_ON_Click.
        /// </summary>
        private void SleepTimerCustom_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Changes made by code, while the handler is turned off, are ignored.
            if (!sleep_timer_init) { return; }

            Func<int, byte> high_byte = x => (byte)(x / 256);
            Func<int, byte> low_byte = x => (byte)(x % 256);

            // Any empty box, as happens while a list is being swapped, skips the send.
            if (this.SleepTimerSecCustom.SelectedIndex.Equals(-1) ||
                this.SleepTimerMinCustom.SelectedIndex.Equals(-1) ||
                this.SleepTimerHourCustom.SelectedIndex.Equals(-1))
            {
                return;
            }

            int h = (int)this.SleepTimerHourCustom.SelectedItem;
            int m = (int)this.SleepTimerMinCustom.SelectedItem;
            int s = (int)this.SleepTimerSecCustom.SelectedItem;
            if (h == 0 && m == 0 && s < MIN_KB_SLEEP_TIME)
            {
                this.SleepTimerSecCustom.SelectedItem = MIN_KB_SLEEP_TIME;
            }
            else
            {
                // Example: 1 h 0 min 30 s gives 30 + 0 + 3600 = 3630 s.
                int timer = System.Convert.ToInt32(s + (m * 60) + (h * 60 * 60));
                this.kbsleeptimer.Timer = timer;
                Global.garnelia_msg.SendToHKTray(528, (byte)(255), low_byte(timer), high_byte(timer));
            }
            this.UpdateSleepSecCbo();
        }
        /// <summary>
        /// Sends the timer shown in the boxes again after a lighting change. It does nothing while
        /// any box is empty or the timer is off.
        /// </summary>
        private void SetSleepTimer()
        {
            Func<int, byte> high_byte = x => (byte)(x / 256);
            Func<int, byte> low_byte = x => (byte)(x % 256);

            if (this.SleepTimerSecCustom.SelectedIndex.Equals(-1) ||
                this.SleepTimerMinCustom.SelectedIndex.Equals(-1) ||
                this.SleepTimerHourCustom.SelectedIndex.Equals(-1))
            {
                return;
            }
            // With the timer off, nothing is sent, so effect changes do not turn the timer back
            // on.
            if (this.RB_KBSleepTimer_OFF.IsChecked == true)
            {
                return;
            }
            int h = (int)this.SleepTimerHourCustom.SelectedItem;
            int m = (int)this.SleepTimerMinCustom.SelectedItem;
            int s = (int)this.SleepTimerSecCustom.SelectedItem;
            // A total under the minimum only snaps the seconds and returns; the send is left to
            // the selection handler, which acts only while it is turned on.
            if (h == 0 && m == 0 && s < MIN_KB_SLEEP_TIME)
            {
                this.SleepTimerSecCustom.SelectedItem = MIN_KB_SLEEP_TIME;
                return;
            }
            int timer = System.Convert.ToInt32(s + (m * 60) + (h * 60 * 60));
            this.kbsleeptimer.Timer = timer;
            Global.garnelia_msg.SendToHKTray(528, (byte)(255), low_byte(timer), high_byte(timer));
        }

        /// <summary>
        /// Swaps the seconds list. When hours and minutes are both 0 it offers 5 to 59 (55 items);
        /// otherwise 0 to 59 (60 items). The item count shows which list is loaded, so each list is
        /// rebuilt only when it must change.
        /// </summary>
        private void UpdateSleepSecCbo()
        {
            if (KBType == 0)
            {
                return;
            }
            // The handler stays off while the list and its selection are replaced.
            this.sleep_timer_init = false;

            // These casts need a selection in both the hour and minute boxes.
            if ((int)this.SleepTimerHourCustom.SelectedValue == 0 &&
                (int)this.SleepTimerMinCustom.SelectedValue == 0)
            {
                // More than 55 items means the full list is loaded and must be trimmed.
                if (this.SleepTimerSecCustom.Items.Count > 55)
                {
                    object selitem = this.SleepTimerSecCustom.SelectedItem;
                    this.SleepTimerSecCustom.ItemsSource = null;

                    var SC_source = new List<int>();
                    for (int i = MIN_KB_SLEEP_TIME; i < 60; i++)
                    {
                        SC_source.Add(i);
                    }

                    this.SleepTimerSecCustom.ItemsSource = SC_source;
                    // The old selection is restored by value; a value under 5 has no match in the
                    // trimmed list.
                    this.SleepTimerSecCustom.SelectedItem = selitem;
                }
            }
            else if ((int)this.SleepTimerHourCustom.SelectedValue != 0 ||
                       (int)this.SleepTimerMinCustom.SelectedValue != 0)
            {
                if (this.SleepTimerSecCustom.Items.Count < 60)
                {
                    object selitem = this.SleepTimerSecCustom.SelectedItem;
                    this.SleepTimerSecCustom.ItemsSource = null;

                    var SC_source = new List<int>();
                    for (int i = 0; i < 60; i++)
                    {
                        SC_source.Add(i);
                    }

                    this.SleepTimerSecCustom.ItemsSource = SC_source;
                    this.SleepTimerSecCustom.SelectedItem = selitem;
                }
            }

            sleep_timer_init = true;
        }
        //--}
        private void BTN_Reset_KB_Click(object sender, RoutedEventArgs e)
        {
            // Only zone keyboards respond, by posting message 544; every other kind does nothing.
            int KBType = this.KBType;

            switch (KBType)
            {
                case 2:
                {
                    Global.garnelia_msg.SendToHKTray(544);
                    break;
                }
                default:
                break;
            }
        }

        #region KB UI Input
        /// <summary>
        /// Picking a zone shows that zone's stored color in the combo boxes.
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
        /// Leaving the picture puts the selected target's stored color back in place of the hover
        /// preview.
        /// </summary>
        private void BTN_color_picker_MouseLeave(object sender, MouseEventArgs e)
        {
            UpdateRGBText();
        }
        /// <summary>
        /// Entering or leaving a zone button redraws the all-keys grid.
        /// </summary>
        private void RB_KB_Partial_MouseLeave(object sender, MouseEventArgs e)
        {
            grid_KB_ALL.InvalidateVisual();
        }
        private void RB_KB_Partial_MouseEnter(object sender, MouseEventArgs e)
        {
            grid_KB_ALL.InvalidateVisual();
        }
        #endregion
        #region Keyboard highlight
        /// <summary>
        /// Starts a drag selection, only on per-key keyboards in static mode. Without Ctrl, a press
        /// on a key unchecks every other key, and a press off the keys unchecks all. With Ctrl, the
        /// keys already checked are saved in kbl_keep so the drag adds to them. The mouse is
        /// captured so moves and the release still reach main outside its bounds.
        /// </summary>
        private void main_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (KBType != 3 || this.RB_LEDMode_Perkey_static.IsChecked == false)
            {
                return;
            }
            start_point = e.GetPosition(this);
            myRect.Stroke = System.Windows.Media.Brushes.White;
            myRect.StrokeDashArray = new DoubleCollection() { 2 };
            myRect.Fill = System.Windows.Media.Brushes.Transparent;
            myRect.HorizontalAlignment = System.Windows.HorizontalAlignment.Left;
            myRect.VerticalAlignment = System.Windows.VerticalAlignment.Top;
            myRect.Margin = new Thickness(start_point.X, start_point.Y, 0, 0);
            myRect.Height = 0;
            myRect.Width = 0;
            if (!this.main.Children.Contains(myRect))
            {
                this.main.Children.Add(myRect);
            }
            if (!Keyboard.IsKeyDown(Key.LeftCtrl) && !Keyboard.IsKeyDown(Key.RightCtrl))
            {
                // A key is hit only when the point lies strictly inside its bounds; a point on an
                // edge misses.
                var hit_keyboard = kbl.Where(tmp =>
                    tmp.LeftPoint < start_point.X &&
                    tmp.RightPoint > start_point.X &&
                    tmp.TopPoint < start_point.Y &&
                    tmp.BottomPoint > start_point.Y);
                if (hit_keyboard.Count() != 0)
                {

                    foreach (System.Windows.Controls.CheckBox cb in canvas_kb.Children)
                    {
                        // When bounds overlap, only the first hit key stays checked.
                        KeyBoardLocation h = hit_keyboard.First();
                        if (!h.Name.Equals(cb.Name))
                        {
                            cb.IsChecked = false;
                        }
                    }
                }
                else
                {
                    foreach (System.Windows.Controls.CheckBox cb in canvas_kb.Children)
                    {
                        cb.IsChecked = false;
                    }
                }
            }
            else
            {
                // Ctrl leaves the current checks as they are and records them so main_MouseMove
                // will not clear them.
                foreach (System.Windows.Controls.CheckBox cb in canvas_kb.Children)
                {
                    if (cb.IsChecked == true)
                    {
                        int ind = this.kbl.FindIndex(x => x.Name.Equals(cb.Name));
                        if (ind != -1)
                        {
                            this.kbl_keep.Add(this.kbl[ind]);
                        }
                    }
                }
            }
            this.is_mouse_trigger = true;
            // The drag is marked active before capture, so the first move is already handled.
            this.main.CaptureMouse();
        }
        /// <summary>
        /// Resizes the rectangle between the press point and the pointer, then checks keys it
        /// covers and unchecks keys it has left. Example: a drag from (100, 80) to (60, 120) gives
        /// a rectangle at (60, 80), 40 wide and 40 high.
        /// </summary>
        private void main_MouseMove(object sender, MouseEventArgs e)
        {
            if (KBType != 3 || this.RB_LEDMode_Perkey_static.IsChecked == false)
            {
                return;
            }
            // Moves with the left button up are ignored even while a drag is marked active.
            if (e.LeftButton != MouseButtonState.Pressed)
                return;
            if (!is_mouse_trigger)
                return;
            end_point = e.GetPosition(this);
            double distance_x = end_point.X - start_point.X;
            double distance_y = end_point.Y - start_point.Y;
            // Width and height must not be negative, so the top-left corner is taken from
            // whichever point is smaller on each axis.
            if (distance_x >= 0 && distance_y >= 0)
            {
                this.myRect.Margin = new Thickness(start_point.X, start_point.Y, 0, 0);
                this.myRect.Width = distance_x;
                this.myRect.Height = distance_y;
            }
            else if (distance_x >= 0 && distance_y < 0)
            {
                this.myRect.Margin = new Thickness(start_point.X, end_point.Y, 0, 0);
                this.myRect.Width = distance_x;
                this.myRect.Height = -distance_y;
            }
            else if (distance_x < 0 && distance_y >= 0)
            {
                this.myRect.Margin = new Thickness(end_point.X, start_point.Y, 0, 0);
                this.myRect.Width = -distance_x;
                this.myRect.Height = distance_y;
            }
            else if (distance_x < 0 && distance_y < 0)
            {
                this.myRect.Margin = new Thickness(end_point.X, end_point.Y, 0, 0);
                this.myRect.Width = -distance_x;
                this.myRect.Height = -distance_y;
            }
            System.Windows.Point tmp_left_top, tmp_right_bottom;
            if (distance_x >= 0 && distance_y >= 0)
            {
                tmp_left_top = start_point;
                tmp_right_bottom = end_point;
            }
            else if (distance_x >= 0 && distance_y < 0)
            {
                tmp_left_top = new System.Windows.Point(start_point.X, end_point.Y);
                tmp_right_bottom = new System.Windows.Point(end_point.X, start_point.Y);
            }
            else if (distance_x < 0 && distance_y >= 0)
            {
                tmp_left_top = new System.Windows.Point(end_point.X, start_point.Y);
                tmp_right_bottom = new System.Windows.Point(start_point.X, end_point.Y);
            }
            else
            {
                tmp_left_top = end_point;
                tmp_right_bottom = start_point;
            }
            // Overlap test: a key is left out only when both its edges lie left of, right of,
            // above or below the rectangle, so partial cover or touching still counts as a hit.
            var keyboard_hit = kbl.Where(tmp =>
                !(tmp.LeftPoint < tmp_left_top.X && tmp.RightPoint < tmp_left_top.X) &&
                !(tmp.LeftPoint > tmp_right_bottom.X && tmp.RightPoint > tmp_right_bottom.X) &&
                !(tmp.TopPoint < tmp_left_top.Y && tmp.BottomPoint < tmp_left_top.Y) &&
                !(tmp.TopPoint > tmp_right_bottom.Y && tmp.BottomPoint > tmp_right_bottom.Y));

            // On the first move after a press nothing was hit before, so every covered key is
            // simply checked.
            int n = this.kbl_last_time.Count;
            if (n.Equals(0))
            {
                foreach (KeyBoardLocation h in keyboard_hit)
                {
                    foreach (System.Windows.Controls.CheckBox v in this.canvas_kb.Children)
                    {
                        if (h.Name.Equals(v.Name))
                        {
                            v.IsChecked = true;
                            break;
                        }
                    }
                }
            }
            else
            {
                // Keys still covered are removed from kbl_last_time, so afterwards the list holds
                // only the keys the rectangle has just left.
                foreach (KeyBoardLocation h in keyboard_hit)
                {
                    if (this.kbl_last_time.Contains(h))
                    {
                        this.kbl_last_time.Remove(h);
                    }
                    else
                    {
                        foreach (System.Windows.Controls.CheckBox v in this.canvas_kb.Children)
                        {
                            if (h.Name.Equals(v.Name))
                            {
                                v.IsChecked = true;
                                break;
                            }
                        }
                    }
                }

                // Keys the rectangle has left are unchecked unless the Ctrl-press saved them.
                if (this.kbl_last_time.Count != 0)
                {
                    foreach (KeyBoardLocation h in this.kbl_last_time)
                    {
                        bool is_keep = false;
                        foreach (KeyBoardLocation k in this.kbl_keep)
                        {
                            if (k.Name.Equals(h.Name))
                            {
                                is_keep = true;
                            }
                        }
                        if (!is_keep)
                        {
                            foreach (System.Windows.Controls.CheckBox v in this.canvas_kb.Children)
                            {
                                if (h.Name.Equals(v.Name))
                                {
                                    v.IsChecked = false;
                                    break;
                                }
                            }
                        }
                    }
                }
            }

            // Remembers this move's hits for the next comparison.
            this.kbl_last_time.Clear();
            foreach (KeyBoardLocation h in keyboard_hit)
            {
                this.kbl_last_time.Add(h);
            }
        }
        /// <summary>
        /// Ends the drag: removes the rectangle, clears both tracking lists and releases capture.
        /// Checked keys stay checked for the next Set_color.
        /// </summary>
        private void main_PreviewMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            if (KBType != 3 || this.RB_LEDMode_Perkey_static.IsChecked == false)
            {
                return;
            }
            // The rectangle is removed only when present, since a press outside static mode never
            // added it.
            if (this.main.Children.Contains(myRect))
            {
                this.main.Children.Remove(myRect);
            }
            grid_KB_ALL.InvalidateVisual();
            this.is_mouse_trigger = false;
            this.kbl_last_time.Clear();
            this.kbl_keep.Clear();
            this.main.ReleaseMouseCapture();
        }
        /// <summary>
        /// Presses that reach a key's template start the same drag.
        /// </summary>
        private void templateRoot_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            main_MouseLeftButtonDown(sender, e);
        }
        #endregion
        //--Logo Led{
        private void RB_LEDMode_LOGO_Click(object sender, RoutedEventArgs e)
        {
            // Switches to logo color editing. The keyboard mode panels, brightness, sleep timer
            // and key layout are hidden; the color grid is enabled but the picture sampler is not,
            // and the logo panel is shown. RB_LEDMode_LOGO_Unchecked restores the shared controls
            // when another mode is picked.
            switch (KBType)
            {
                case 2:
                    this.grid_KB_ALL.Visibility = Visibility.Hidden;
                    this.grid_KB_Partial.Visibility = Visibility.Hidden;
                    this.Canvas_KB_Effect.Visibility = Visibility.Hidden;
                    break;
                case 3:
                    this.Show_Color_KBLayout_UI(true, false);
                    this.grid_LED_Speed.Visibility = Visibility.Hidden;
                    this.Canvas_Perkey_Effect.Visibility = Visibility.Hidden;
                    break;
            }

            this.grid_KB_Brightness.Visibility = Visibility.Hidden;
            this.grid_KB_Sleep_Timer.Visibility = Visibility.Hidden;
            this.grid_color.IsEnabled = true;
            // Only the swatches and typed values can set the logo color, because the picture
            // sampler is disabled.
            this.BTN_color_picker.IsEnabled = false;
            this.canvas_KB_layout.Visibility = Visibility.Hidden;
            this.grid_perkey_static.Visibility = Visibility.Hidden;
            this.GridLogo.Visibility = Visibility.Visible;
            if (_IsSupportSelectBootEffect)
            {
                ChkKBSelectBootEffect.Visibility = Visibility.Hidden;
            }
            UpdateRGBText();
        }
        /// <summary>
        /// Brings back brightness, timer, sampler and key layout; the mode panels are set by the
        /// handler of the newly chosen mode.
        /// </summary>
        private void RB_LEDMode_LOGO_Unchecked(object sender, RoutedEventArgs e)
        {
            this.grid_KB_Brightness.Visibility = Visibility.Visible;
            this.grid_KB_Sleep_Timer.Visibility = Visibility.Visible;

            this.BTN_color_picker.IsEnabled = true;

            if (_IsSupportSelectBootEffect)
            {
                ChkKBSelectBootEffect.Visibility = Visibility.Visible;
            }
            this.GridLogo.Visibility = Visibility.Hidden;
            this.canvas_KB_layout.Visibility = Visibility.Visible;
        }
        //--}
        //--AutoLight Led{
        private void RB_LEDMode_LightBar_Click(object sender, RoutedEventArgs e)
        {
            // Works like the logo handler, but the picture sampler stays enabled.
            switch (KBType)
            {
                case 2:
                    this.grid_KB_ALL.Visibility = Visibility.Hidden;
                    this.grid_KB_Partial.Visibility = Visibility.Hidden;
                    this.Canvas_KB_Effect.Visibility = Visibility.Hidden;
                    break;
                case 3:
                    this.Show_Color_KBLayout_UI(true, false);
                    this.grid_LED_Speed.Visibility = Visibility.Hidden;
                    this.Canvas_Perkey_Effect.Visibility = Visibility.Hidden;
                    break;
            }

            this.grid_KB_Brightness.Visibility = Visibility.Hidden;
            this.grid_KB_Sleep_Timer.Visibility = Visibility.Hidden;
            this.grid_color.IsEnabled = true;
            this.canvas_KB_layout.Visibility = Visibility.Hidden;
            this.grid_perkey_static.Visibility = Visibility.Hidden;
            this.GridLightBar.Visibility = Visibility.Visible;
            if (_IsSupportSelectBootEffect)
            {
                ChkKBSelectBootEffect.Visibility = Visibility.Hidden;
            }
            UpdateRGBText();
        }
        /// <summary>
        /// Brings back the controls the light-bar mode hid.
        /// </summary>
        private void RB_LEDMode_LightBar_Unchecked(object sender, RoutedEventArgs e)
        {
            this.grid_KB_Brightness.Visibility = Visibility.Visible;
            this.grid_KB_Sleep_Timer.Visibility = Visibility.Visible;
            if (_IsSupportSelectBootEffect)
            {
                ChkKBSelectBootEffect.Visibility = Visibility.Visible;
            }
            this.GridLightBar.Visibility = Visibility.Hidden;
            this.canvas_KB_layout.Visibility = Visibility.Visible;
        }
        //--}
        private void DisableLightBar()
        {
            // Touches the light-bar button only when the hardware has one; the button is dimmed to
            // 30% opacity and disabled.
            if (Global.support_bit.LightBar)
            {
                this.RB_LEDMode_LightBar.Opacity = 0.3;
                this.RB_LEDMode_LightBar.IsEnabled = false;
            }
        }
        private void EnableLightBar()
        {
            if (Global.support_bit.LightBar)
            {
                this.RB_LEDMode_LightBar.Opacity = 1;
                this.RB_LEDMode_LightBar.IsEnabled = true;
            }
        }
        private void ChkKBSelectBootEffect_Click(object sender, RoutedEventArgs e)
        {
            // Posts message 547 with 1 when checked and 0 when cleared; the cast expects IsChecked
            // to be non-null.
            if ((bool)ChkKBSelectBootEffect.IsChecked)
            {
                Global.garnelia_msg.SendToHKTray(547, (byte)(1));
            }
            else
            {
                Global.garnelia_msg.SendToHKTray(547, (byte)(0));
            }
        }
    }
}
