/*
 * Binds actions (recorded key macros, app launches, text macros, disabling) to on-screen keyboard
 * keys and mouse buttons, groups them into profiles kept in an XML file and pushed to a driver,
 * and colors keys by recorded press counts. Init builds myKeyInfo, one entry per key or button
 * checkbox, then loads _profileInfo and the profile list. Edits to the selected key go through
 * Update_Keyinfo to SaveCurrentProfile, which copies the non-none entries into profile iNowIndex,
 * writes the file and reprograms the driver. Macros are recorded from the hook's KeyPress events,
 * and handlers that check InitOK do nothing until Init has finished.
 */
using System;
using System.Timers;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.IO;
using CC.UControl;

using System.Drawing;
using System.Windows.Media.Imaging;
using System.Collections.Generic;
using Microsoft.Win32;
using wf = System.Windows.Forms;
using System.Linq;
using System.Windows.Threading;

namespace CC
{
    /// <summary>
    /// Page_FlexiKey.xaml 的互動邏輯
    /// </summary>
    public partial class Page_FlexiKey : UserControl
    {
        /// <summary>
        /// Only builds the control tree. Init must be called before the page is used, because it
        /// creates setkb, myKB_Hook and _profileInfo, which most handlers touch.
        /// </summary>
        public Page_FlexiKey()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Driver interface that clears filters, enables or disables keyboard and mouse filtering,
        /// and writes each key action. It is created in Init.
        /// </summary>
        CC.FlexiKey.Set2Driver setkb;
        /// <summary>
        /// Keyboard hook used while recording. Its KeyPress event feeds MyKB_Hook_KeyPress, and its
        /// Enable flag is set true when a recording starts and false when it stops.
        /// </summary>
        Test1.Class1 myKB_Hook;

        // 鍵盤設定
        private List<CC.FlexiKey.KeyInfo> myKeyInfo = new List<CC.FlexiKey.KeyInfo>();
        /// <summary>
        /// All profiles in list order. Element i belongs to row i of listBox_profile, and
        /// Update_Profile_List and AddProfile keep the two in step. IsSelected marks the profile
        /// whose data is loaded.
        /// </summary>
        private List<CC.FlexiKey.ProfileInfo> _profileInfo;
        /// <summary>
        /// Rows shown for the macro of the current key. Row i shows the MacroKey entries whose
        /// KeysGroup is i, so indexing this list by a group number works only while groups are
        /// numbered 0, 1, 2 in order.
        /// </summary>
        private List<UserControl_ExpressKey_groups> list_KeyGroups = new List<UserControl_ExpressKey_groups>();
        /// <summary>
        /// Index into myKeyInfo of the key whose action panel is open, or -1 when none is open.
        /// Load_Action_UI sets it and Cancel_KB_Mouse_UI resets it. Handlers that index myKeyInfo
        /// with it need it to be non-negative.
        /// </summary>
        private int KeyInfo_CurrentIndex = -1;
        /// <summary>
        /// KeysGroup of the last row added during live recording. The value -1 makes the first
        /// recorded key open a new row.
        /// </summary>
        private int BackUp_group = -1;

        // 操作狀態
        bool InitOK = false;
        /// <summary>
        /// Index of the profile whose data is currently in myKeyInfo. SaveCurrentProfile callers
        /// pass it as the slot to write, so it must be updated before any save that follows a
        /// profile switch.
        /// </summary>
        int iNowIndex;

        // xml
        string xmlFileName = "profile.xml";
        /// <summary>
        /// Prefix for generated profile names. AddProfile appends a number, for example Profile0.
        /// It is not translated, so names are compared against this exact text.
        /// </summary>
        private string _strProfile = "Profile";
        /// <summary>
        /// Shown when the profile limit is hit. LoadMultiLang replaces it with the translated text.
        /// </summary>
        string _strProfileLimitNotice = "The maximum number of profile is 12.";
        string _strComboKeys = "Flexikey®";
        /// <summary>
        /// Shown when deleting the only profile. LoadMultiLang replaces it with the translated
        /// text.
        /// </summary>
        string _strLastOneProfile = "Last one profile";

        // Profile Custom
        string profile_ImagePath = "";

        // Flexikey
        private const int MAX_KEY_NUM = 16;
        /// <summary>
        /// Number of hook events (presses and releases) accepted for the macro being recorded.
        /// CheckExpressLimit caps it at 32, and CB_ExpressKey_Start_Click resets it.
        /// </summary>
        private int key_sum = 0;
        /// <summary>
        /// Number of key presses accepted for the macro being recorded. CheckExpressLimit caps it
        /// at MAX_KEY_NUM.
        /// </summary>
        private int key_make_num = 0;

        // KB Statistics
        private DispatcherTimer statistics_timer = new DispatcherTimer() { Interval = TimeSpan.FromSeconds(1) };
        /// <summary>
        /// Elapsed time of a statistics run, advanced by Statistics_timer_Tick and zeroed when the
        /// run stops.
        /// </summary>
        private int sta_sec = 0, sta_time_m = 0, sta_time_h = 0;
        /// <summary>
        /// Statistics log read from the driver when a run stops. Save and restore in statistics
        /// mode repaint the keys from it.
        /// </summary>
        private List<CC.FlexiKey.KbStaClass> sta = new List<CC.FlexiKey.KbStaClass>();

        /// <summary>
        /// The numeric value of each mouse button. Init_KeyInfo looks members up by checkbox name,
        /// so every checkbox in grid_mouse_BTN needs a member with exactly its name. Each value is
        /// four times the previous one.
        /// </summary>
        [Flags]
        private enum GarneliaMouse
        {
            CB_MouseMouse_Left = 1,
            CB_MouseMouse_Right = 4,
            CB_MouseMouse_Mid = 16,
            CB_MouseMouse_Backward = 64,
            CB_MouseMouse_Foward = 256
        }

        /// <summary>
        /// Shows the page and reapplies tab state. Before Init, UpdateUI_KB_Mouse_Status returns at
        /// once, so only the visibility changes.
        /// </summary>
        public void Open_UI()
        {
            main.Visibility = Visibility.Visible;
            UpdateUI_KB_Mouse_Status();
        }

        /// <summary>
        /// Hides the page, ends any recording or statistics run, and clears pending statistics
        /// edits so the next opening starts clean.
        /// </summary>
        public void Close_UI()
        {
            main.Visibility = Visibility.Hidden;

            // Runs a full collection and blocks the calling thread until pending finalizers have
            // run, before the rest of the teardown.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            // Stop_HookFunction and Start_Statistics_Function need the hook, driver and profile
            // objects that Init creates, so they run only after Init.
            if (InitOK)
            {
                // 離開時停止監控
                Stop_HookFunction();
                Start_Statistics_Function(false);
            }
            // Statistics UI force update
            BTN_SAVE_Statistics.IsEnabled = false;
            // Setting IsChecked in code raises no Click, so unchecking the quick-disable boxes
            // here does not run their handlers or recolor keys.
            BTN_Restore_statistics.Visibility = Visibility.Hidden;
            CB_Quick_DIS0.IsChecked = false;
            CB_Quick_DIS4.IsChecked = false;
            CB_Quick_DIS8.IsChecked = false;
            CB_Quick_DIS12.IsChecked = false;
            CB_Quick_DIS16.IsChecked = false;
            CB_Quick_DIS20.IsChecked = false;
        }

        /// <summary>
        /// Order matters. Key entries and driver objects come first, the profile file is then
        /// loaded or created, InitOK is set, and only then are UI refresh and translations applied.
        /// Handlers that check InitOK ignore slider changes made before that point.
        /// </summary>
        public void Init()
        {
            // Create registry key
            string strReg = @"Software\ControlCenter2.0\FlexiKey";
            // CreateSubKey opens the key if it already exists and creates it otherwise.
            // Global.RW_REG later reads and writes the enable flags.
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey(strReg);

            // init myKeyInfo
            myKeyInfo = Init_KeyInfo(myKeyInfo, CC.FlexiKey.KeyGlobal.DeviceType.none);
            // new hook function
            setkb = new CC.FlexiKey.Set2Driver();
            // The hook object must exist before KeyPress is subscribed on the following lines.
            myKB_Hook = new Test1.Class1();

            // new key table
            CC.FlexiKey.KeyGlobal.hookKeysTable = new CC.FlexiKey.HookKeysTable();
            // add hook event function 
            myKB_Hook.KeyPress += MyKB_Hook_KeyPress;

            // add statistics time 
            statistics_timer.Tick += Statistics_timer_Tick;

            // init profile path
            string filePath = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\\ComboKey";
            // Profiles live in the user's Documents folder under ComboKey, and the folder is
            // created on first run.
            if (!Directory.Exists(filePath))
            {
                Directory.CreateDirectory(filePath);
            }
            // Turns xmlFileName from a bare name into the full path. Every later save and load
            // relies on this, and a second call to Init would prefix the folder again.
            xmlFileName = filePath + "\\" + xmlFileName;

            // The list must exist before LoadXml, which fills it in place rather than replacing
            // the reference.
            _profileInfo = new List<CC.FlexiKey.ProfileInfo>();
            // With no usable file, one default profile is created, both devices are cleared and
            // disabled in the driver, and the registry flags are set to 0 so the next start also
            // reads them as disabled.
            if (LoadXml(xmlFileName) == false)
            {
                // With an empty list, AddProfile creates Profile0, marks it selected and selects
                // row 0. The selection handler sees iNowIndex already at 0 and returns without
                // saving.
                AddProfile();
                // flexikey status
                // 這邊可以先清除兩個 Filter
                setkb.SetKbCleanFilter();
                // Each device's filter is cleared before it is disabled, in the same order
                // Set_Filiter_Driver uses.
                setkb.SetKbDisableFilter();
                setkb.SetMouseCleanFilter();
                setkb.SetMouseDisableFilter();
                // 0 means disabled. Init and Flexikey_Disable_Enable read this value back and
                // treat only 1 as enabled.
                Global.RW_REG.FlexiKey_KB_Enable = 0;
                Global.RW_REG.FlexiKey_Mouse_Enable = 0;
            }
            else
            {
                // 是否被選取
                int check_index = _profileInfo.FindIndex(_data => _data.IsSelected.Equals(true));
                // flexikey status
                if (check_index != -1)
                {
                    // The registry flags override the enable flags stored in the profile. InitOK
                    // is still false here, so setting the slider values does not make the
                    // ValueChanged handlers save.
                    if (Global.RW_REG.FlexiKey_KB_Enable == 1)
                    {
                        _profileInfo[check_index].IsKbEnable = true;
                        SL_FlexiKey_KB_status.Value = 1;
                        RBTN_KBStatus_Enable.IsChecked = true;
                    }
                    else
                    {
                        _profileInfo[check_index].IsKbEnable = false;
                        SL_FlexiKey_KB_status.Value = 0;
                        RBTN_KBStatus_disable.IsChecked = true;
                    }
                    if (Global.RW_REG.FlexiKey_Mouse_Enable == 1)
                    {
                        _profileInfo[check_index].IsMouseEnable = true;
                        SL_FlexiKey_Mouse_status.Value = 1;
                        RBTN_MouseStatus_Enable.IsChecked = true;
                    }
                    else
                    {
                        _profileInfo[check_index].IsMouseEnable = false;
                        SL_FlexiKey_Mouse_status.Value = 0;
                        RBTN_MouseStatus_disable.IsChecked = true;
                    }
                }
                // Rebuilds the profile rows from _profileInfo, selects the marked profile and
                // loads its keys into myKeyInfo.
                Update_Profile_List();
            }
            // UpdateUI_KB_Mouse_Status returns early until this flag is true, so the flag must be
            // set before that call.
            InitOK = true;
            UpdateUI_KB_Mouse_Status();
            Hidden_Action_UI();
            // Both translation methods only set texts, tags and visibility. They change no key
            // data and can run last.
            LoadMultiLang();
            LoadKeyboardMultiLang();
        }

        /// <summary>
        /// Sets control texts from Global.MultiLang. Controls that share a label copy Content or
        /// Text from an already translated control, so those source lines must come first.
        /// </summary>
        void LoadMultiLang()
        {
            T_FnBackspace.Text = Global.MultiLang.Translation("_FnBackspace");
            RBTN_MacroKB.Content = Global.MultiLang.Translation("_MacroKeyboard");
            RBTN_statistics.Content = Global.MultiLang.Translation("_Statistics");
            RBTN_MacroMouse.Content = Global.MultiLang.Translation("_MacroMouse");

            T_Name.Text = Global.MultiLang.Translation("_Name");
            T_Tooltip.Text = Global.MultiLang.Translation("_ToolTips");
            CB_Express.Content = Global.MultiLang.Translation("_ExpressKey");
            CB_Launch.Content = Global.MultiLang.Translation("_LaunchAPP");
            CB_ExpressText.Content = Global.MultiLang.Translation("_ExpressText");
            CB_DisableKey.Content = Global.MultiLang.Translation("_DISABLE");
            // The second set of action checkboxes and the status radio buttons reuse the labels
            // translated just above.
            CB_Express1.Content = CB_Express.Content;
            CB_Launch1.Content = CB_Launch.Content;
            CB_ExpressText1.Content = CB_ExpressText.Content;
            CB_Statistics_DisableKey.Content = CB_DisableKey.Content;

            RBTN_MouseStatus_disable.Content = CB_DisableKey.Content;
            RBTN_MouseStatus_Enable.Content = Global.MultiLang.Translation("_Enable");
            RBTN_KBStatus_disable.Content = RBTN_MouseStatus_disable.Content;
            RBTN_KBStatus_Enable.Content = RBTN_MouseStatus_Enable.Content;


            CB_ExpressKey_Start.Content = Global.MultiLang.Translation("_Record");
            T_KeyName1.Text = Global.MultiLang.Translation("_Name");
            T_KeyAction.Text= Global.MultiLang.Translation("_Action");
            T_KeyDelayTime.Text = Global.MultiLang.Translation("_DelayTime") + " (mS)";
            CB_ExpressKey_EnableTime.Content = Global.MultiLang.Translation("_EnableDelayTime");
            BTN_Restore_expresss.Content = Global.MultiLang.Translation("_Restore");

            BTN_launch_browse.Content = Global.MultiLang.Translation("_Browse");
            BTN_Restore_launch.Content = BTN_Restore_expresss.Content;

            CB_ExpressText_Start.Content = CB_ExpressKey_Start.Content;
            T_startKey.Text = Global.MultiLang.Translation("_StartKey");
            T_TextContent.Text = Global.MultiLang.Translation("_TextContent");
            BTN_SAVE_ExpressText.Content = Global.MultiLang.Translation("_Save");
            T_SendKey.Text = Global.MultiLang.Translation("_SendKey"); ;
            CB_ExpressText_Send.Content = CB_ExpressKey_Start.Content;
            BTN_Restore_express_text.Content = BTN_Restore_expresss.Content;
            BTN_Restore_Disable.Content = BTN_Restore_expresss.Content;

            T_QuickDisable.Text = Global.MultiLang.Translation("_QuickDisable");
            T_PressesTimes.Text = Global.MultiLang.Translation("_PressesTimes"); 
            BTN_SAVE_Statistics.Content = BTN_SAVE_ExpressText.Content;
            BTN_Restore_statistics.Content = BTN_Restore_expresss.Content;

            T_EditProfileInfo.Text = Global.MultiLang.Translation("_EditProfileInformation");
            BTN_ProfileCustom_OK.Content = Global.MultiLang.Translation("_OK");
            BTN_ProfileCustom_Cancel.Content = Global.MultiLang.Translation("_Cancel");
            // Replaces the defaults used by AddProfile and DeleteProfile warnings.
            _strLastOneProfile = Global.MultiLang.Translation("_LastOneProfile");
            _strProfileLimitNotice = Global.MultiLang.Translation("_MsgMaxProfiles");

            BTN_profile_delete.ToolTip = Global.MultiLang.Translation("_Delete");
            BTN_profile_add.ToolTip = Global.MultiLang.Translation("_Add");
            BTN_profile_import.ToolTip = Global.MultiLang.Translation("_Import");
            BTN_profile_export.ToolTip = Global.MultiLang.Translation("_Export");
        }

        /// <summary>
        /// The on-screen keyboard holds alternative checkboxes for the same position in several
        /// layouts, named plainly or with UK_, JP_ or BR_. This hides the ones that do not belong
        /// to the layout chosen in Global.Flexikey_LED_Language. A value other than 0 to 3 hides
        /// nothing. Hidden checkboxes stay in canvas_kb.Children, so key-entry building and
        /// statistics still include them.
        /// </summary>
        void LoadKeyboardMultiLang()
        {
            // Case 0 keeps the plain names, case 1 keeps plain and UK_, case 2 keeps JP_ and some
            // plain names, and case 3 keeps BR_ and some plain names. Each case hides the other
            // variants and a few plain keys.
            switch(Global.Flexikey_LED_Language) 
            {
                case 0: // US
                    {
                        checkBox_key_UK_42.Visibility = Visibility.Hidden; // ‘#~’
                        CB_keyCode_UK_43.Visibility = Visibility.Hidden; // 是 ‘\|’, UK 是 ‘~#’
                        CB_keyCode_UK_28.Visibility = Visibility.Hidden; // 是 ‘ |	Enter ’
                        CB_keyCode_UK_40.Visibility = Visibility.Hidden; // ‘是‘'"’,其餘是是‘“’
                        CB_keyCode_UK_41.Visibility = Visibility.Hidden; // ‘ ¬`’,其餘是是‘~’

                        CB_keyCode_BR_28.Visibility = Visibility.Hidden; // 是 ‘ }	Enter ’
                        CB_keyCode_BR_39.Visibility = Visibility.Hidden; // ‘'">New"’
                        CB_keyCode_BR_40.Visibility = Visibility.Hidden; // ‘ ’ç“
                        CB_keyCode_BR_43.Visibility = Visibility.Hidden; // ‘q}〜’

                        CB_keyCode_BR_27.Visibility = Visibility.Hidden; // ‘!\’
                        CB_keyCode_BR_26.Visibility = Visibility.Hidden; // ‘ [ ’
                        CB_keyCode_BR_51.Visibility = Visibility.Hidden; //’ m]'‘
                        CB_keyCode_BR_52.Visibility = Visibility.Hidden; //’ ç“/’

                        CB_keyCode_BR_53.Visibility = Visibility.Hidden; //’ :ç’
                        CB_keyCode_BR_115.Visibility = Visibility.Hidden; //’ ?/°’
                        checkBox_key_BR_42.Visibility = Visibility.Hidden; // ‘ ]}°’
                        CB_keyCode_BR_41.Visibility = Visibility.Hidden; // ‘ '	~‘

                        CB_keyCode_86.Visibility = Visibility.Hidden; // 101、102鍵盤 KEY ‘為<|`’,其餘是‘z^’

                        CB_keyCode_JP_41.Visibility = Visibility.Hidden; // ‘ ろ ’，其餘是‘~’
                        CB_keyCode_JP_14.Visibility = Visibility.Hidden; // ‘ ￥|	BackSpace ’，其餘是Backspace
                        CB_keyCode_JP_125.Visibility = Visibility.Hidden; // ‘ ¥ ’,其餘是‘|’
                        CB_keyCode_JP_12.Visibility = Visibility.Hidden; // ‘ _ ｜ - ’
                        CB_keyCode_JP_13.Visibility = Visibility.Hidden; // ‘ ^ [ ’,其餘是‘^=’

                        checkBox_key_JP_54.Visibility = Visibility.Hidden; // ‘ ,< ｜ M ”
                        CB_keyCode_JP_115.Visibility = Visibility.Hidden; // ‘ 、/ _ ’
                        CB_keyCode_JP_123.Visibility = Visibility.Hidden; // ‘ \_ ’
                        CB_keyCode_JP_121.Visibility = Visibility.Hidden; // ‘ 変換 ’

                        CB_keyCode_JP_112.Visibility = Visibility.Hidden; // ‘ カタカナ ひらがな ローマ字 ’
                        checkBox_key_JP_57373.Visibility = Visibility.Hidden; // ‘ ‘／															
                        checkBox_key_JP_57437.Visibility = Visibility.Hidden; // ‘ prt sc ’
                        CB_keyCode_JP_57.Visibility = Visibility.Hidden; // ‘ 無変換 ’，其餘是‘ Space ’
                        checkBox_key_JP_57400.Visibility = Visibility.Hidden; // ‘ Alt’，其餘是‘Alt Gr’

                        CB_keyCode_JP_43.Visibility = Visibility.Hidden; // ‘ 中黑點所在位置是‘\|’，其餘是‘]’
                        CB_keyCode_JP_26.Visibility = Visibility.Hidden; // ‘ @ ’
                        CB_keyCode_JP_27.Visibility = Visibility.Hidden; // ‘ [ {’
                        CB_keyCode_JP_39.Visibility = Visibility.Hidden; // ‘ ; + ’，其餘是‘' " ’
                        CB_keyCode_JP_40.Visibility = Visibility.Hidden; // ‘ : * ’的 Key，其餘是‘ ‘ "’

                        CB_keyCode_JP_28.Visibility = Visibility.Hidden; // ‘ [Enter] ’的 Key 占兩格
                        CB_keyCode_JP_51.Visibility = Visibility.Hidden; // ‘ , < ’的 Key，位置在 L 左邊，日文版沒有, <
                        CB_keyCode_JP_52.Visibility = Visibility.Hidden; // ‘ . > ’
                        CB_keyCode_JP_53.Visibility = Visibility.Hidden; // ‘ / ? ’
                        checkBox_key_JP_42.Visibility = Visibility.Hidden; // ‘ ] } ’
                    }
                    break;

                case 1: // UK
                    {
                        // For keyboard keys Show_Action_UI displays Tag as the key name, so this
                        // changes the label shown for this key in this layout only.
                        checkBox_key_57400.Tag = "Alt Gr";
                        CB_keyCode_41.Visibility = Visibility.Hidden; // key 於一般鍵盤是 ’ `	 ’ 改成 Windows Key 會錯亂
                        checkBox_key_42.Visibility = Visibility.Hidden; // key 於一般鍵盤是 ’ ‘#~’ 改成 Windows Key 會錯亂
                        CB_keyCode_28.Visibility = Visibility.Hidden; // key 於一般鍵盤為 Enter，改為 Windows Key 會錯亂
                        CB_keyCode_43.Visibility = Visibility.Hidden; // key 於一般鍵盤是 ’ \| ’ 改成 Windows Key 會錯亂
                        CB_keyCode_40.Visibility = Visibility.Hidden; // key 於一般鍵盤是 ‘“’ 改成 Windows Key 會錯亂

                        CB_keyCode_JP_41.Visibility = Visibility.Hidden; // ‘ ~ |  ’，其餘是‘ Ø ’
                        CB_keyCode_JP_14.Visibility = Visibility.Hidden; // ‘ |	BackSpace ’，其餘是Backspace
                        CB_keyCode_JP_125.Visibility = Visibility.Hidden; // ‘ | \  ’，其餘是‘ \ ’
                        CB_keyCode_JP_12.Visibility = Visibility.Hidden; // ‘ _ ｜ - ’
                        CB_keyCode_JP_13.Visibility = Visibility.Hidden; // ‘ + ^ [ ’的 Key，其餘是‘ @ ’
                        checkBox_key_JP_54.Visibility = Visibility.Hidden; // 於一般 KB 是‘ ,< ｜ M ”
                        CB_keyCode_JP_115.Visibility = Visibility.Hidden; // ‘スラッシュ打ち ｜ / _ ’
                        CB_keyCode_JP_123.Visibility = Visibility.Hidden; // ‘ _, \ ’
                        CB_keyCode_JP_121.Visibility = Visibility.Hidden; // ‘ 変換 ’
                        CB_keyCode_JP_112.Visibility = Visibility.Hidden; // ‘ カタカナ ひらがな ローマ字 ’
                        checkBox_key_JP_57373.Visibility = Visibility.Hidden; // ‘ ‘／'		
                        checkBox_key_JP_57437.Visibility = Visibility.Hidden; // ‘ prt sc ’
                        CB_keyCode_JP_57.Visibility = Visibility.Hidden; // ‘ 無変換 ’，其餘是‘ Space ’
                        checkBox_key_JP_57400.Visibility = Visibility.Hidden; // ‘ Alt’，其餘是‘Alt Graph’
                        CB_keyCode_JP_43.Visibility = Visibility.Hidden; // ‘ 中黑點所在位置是‘\|’，其餘是‘]’
                        CB_keyCode_JP_26.Visibility = Visibility.Hidden; // ‘ @ ’
                        CB_keyCode_JP_27.Visibility = Visibility.Hidden; // ‘ ( {’
                        CB_keyCode_JP_39.Visibility = Visibility.Hidden; // ‘ [ + ’，其餘是‘ ] }  ’
                        CB_keyCode_JP_40.Visibility = Visibility.Hidden; // ‘ * : ’的 Key，其餘是‘ … ’
                        CB_keyCode_JP_28.Visibility = Visibility.Hidden; // ‘ Enter }’ 的 Key 占兩格
                        CB_keyCode_JP_51.Visibility = Visibility.Hidden; // ‘ , < ’的 Key，位置在 L 左邊，英式版沒有 , <
                        CB_keyCode_JP_52.Visibility = Visibility.Hidden; // ‘ . > ’
                        CB_keyCode_JP_53.Visibility = Visibility.Hidden; // ‘ / ? ’
                        checkBox_key_JP_42.Visibility = Visibility.Hidden; // ‘ Enter } ’

                        CB_keyCode_BR_39.Visibility = Visibility.Hidden; // ‘'">New"’
                        CB_keyCode_BR_40.Visibility = Visibility.Hidden; // '’ç“
                        CB_keyCode_BR_43.Visibility = Visibility.Hidden; // ‘q}〜’
                        CB_keyCode_BR_27.Visibility = Visibility.Hidden; // ‘!\’
                        CB_keyCode_BR_26.Visibility = Visibility.Hidden; // ‘ [ ’
                        CB_keyCode_BR_51.Visibility = Visibility.Hidden; //’ m]'‘
                        CB_keyCode_BR_52.Visibility = Visibility.Hidden; //’ ç“/’
                        CB_keyCode_BR_53.Visibility = Visibility.Hidden; //’ :ç’
                        CB_keyCode_BR_115.Visibility = Visibility.Hidden; //’ ?/°’
                        checkBox_key_BR_42.Visibility = Visibility.Hidden; // ‘ ]}°’
                        CB_keyCode_BR_41.Visibility = Visibility.Hidden; // ‘ '	~‘
                    }
                    break;


                case 2: // JP
                    {
                        CB_keyCode_12.Visibility = Visibility.Hidden; // ‘ - =’
                        CB_keyCode_13.Visibility = Visibility.Hidden; // ‘ ^ ～’
                        CB_keyCode_26.Visibility = Visibility.Hidden; // ‘ @ ’
                        CB_keyCode_27.Visibility = Visibility.Hidden; // ‘ [ {’
                        CB_keyCode_39.Visibility = Visibility.Hidden; // ‘ ; + ’
                        CB_keyCode_40.Visibility = Visibility.Hidden; // ‘ : * ’
                        checkBox_key_57400.Visibility = Visibility.Hidden; // ‘ alt gr ’
                        checkBox_key_57437.Visibility = Visibility.Hidden; // ‘ prt sc ’
                        CB_keyCode_28.Visibility = Visibility.Hidden; // ‘ Enter ’
                        CB_keyCode_57.Visibility = Visibility.Hidden; // ‘ 無変換’
                        checkBox_key_57373.Visibility = Visibility.Hidden; // ‘ ／ ’
                        CB_keyCode_14.Visibility = Visibility.Hidden; // ‘ B.S. ’
                        checkBox_key_54.Visibility = Visibility.Hidden; // ‘ R-shift ’
                        CB_keyCode_43.Visibility = Visibility.Hidden; // ‘ ] } ’
                        CB_keyCode_41.Visibility = Visibility.Hidden; // ‘ ` ～ ’
                        checkBox_key_42.Visibility = Visibility.Hidden; // ‘ L-shift ’
                        CB_keyCode_51.Visibility = Visibility.Hidden; // ‘ , < ’
                        CB_keyCode_52.Visibility = Visibility.Hidden; // ‘ . > ’
                        CB_keyCode_53.Visibility = Visibility.Hidden; // ‘ / ? ’
                        CB_keyCode_86.Visibility = Visibility.Hidden; // ‘ [\|] ’ (no LWin in the OSKB)
                        CB_keyCode_UK_41.Visibility = Visibility.Hidden; // ‘ `～ ’
                        checkBox_key_UK_42.Visibility = Visibility.Hidden; // ‘ #~ ’

                        CB_keyCode_UK_43.Visibility = Visibility.Hidden; //‘\|, UK is ~#’
                        CB_keyCode_UK_40.Visibility = Visibility.Hidden; // ‘'"’,else is‘“’
                        CB_keyCode_UK_28.Visibility = Visibility.Hidden; // ' \|	Enter '

                        CB_keyCode_BR_28.Visibility = Visibility.Hidden; // ‘ } Enter ’
                        CB_keyCode_BR_39.Visibility = Visibility.Hidden;// ‘'">New"’
                        CB_keyCode_BR_40.Visibility = Visibility.Hidden; // '’ç“
                        CB_keyCode_BR_43.Visibility = Visibility.Hidden; // ‘q}〜’

                        CB_keyCode_BR_27.Visibility = Visibility.Hidden; // ‘!\’
                        CB_keyCode_BR_26.Visibility = Visibility.Hidden; // ‘ [ ’
                        CB_keyCode_BR_51.Visibility = Visibility.Hidden; //’ m]'‘

                        CB_keyCode_BR_52.Visibility = Visibility.Hidden; //’ ç“/’
                        CB_keyCode_BR_53.Visibility = Visibility.Hidden; //’ :ç’
                        CB_keyCode_BR_115.Visibility = Visibility.Hidden; //’ ?/°’
                        checkBox_key_BR_42.Visibility = Visibility.Hidden; // ‘ ]}°’
                        CB_keyCode_BR_41.Visibility = Visibility.Hidden; // ‘ '	~‘
                    }
                    break;
                case 3:  // Bra
                    {
                        // Changes the name shown in the action panel for these keys in this
                        // layout, the same way as in the UK case.
                        CB_keyCode_58.Tag = "Flxa";
                        
                        checkBox_key_57400.Tag = "Alt Gr";
                        CB_keyCode_26.Visibility = Visibility.Hidden; // ‘ @ ’
                        CB_keyCode_27.Visibility = Visibility.Hidden; // ‘ [ {’
                        CB_keyCode_39.Visibility = Visibility.Hidden; // ‘ ; + ’
                        CB_keyCode_40.Visibility = Visibility.Hidden; // ‘ : * ’
                        CB_keyCode_51.Visibility = Visibility.Hidden; // ‘ , < ’的 Key，位置在 L 左邊，巴西版沒有 , <
                        CB_keyCode_52.Visibility = Visibility.Hidden; // ‘ . > ’
                        CB_keyCode_53.Visibility = Visibility.Hidden; // ‘ / ? ’
                        checkBox_key_42.Visibility = Visibility.Hidden; // ‘ ] } ’	

                        CB_keyCode_28.Visibility = Visibility.Hidden; // key 於一般鍵盤為 ‘ Enter }’，改為 Windows Key 會錯亂
                        CB_keyCode_43.Visibility = Visibility.Hidden; // key 於一般鍵盤是 ‘ \| ’ 改成 Windows Key 會錯亂
                        CB_keyCode_41.Visibility = Visibility.Hidden; // key 於一般鍵盤是 ‘ ~	 ’ 改成 Windows Key 會錯亂
                        checkBox_key_UK_42.Visibility = Visibility.Hidden; // key 於一般鍵盤是 ‘ ´`’ 改成 Windows Key 會錯亂
                        CB_keyCode_UK_43.Visibility = Visibility.Hidden; // key 於一般鍵盤是 ‘ ~	 ’ 改成 Windows Key 會錯亂
                        CB_keyCode_UK_41.Visibility = Visibility.Hidden; // key 於一般鍵盤是 ‘ ´`’ 改成 Windows Key 會錯亂

                        CB_keyCode_UK_40.Visibility = Visibility.Hidden; // key 於一般鍵盤是 ‘“’ 改成 Windows Key 會錯亂
                        CB_keyCode_UK_28.Visibility = Visibility.Hidden; // ' \|	Enter ' 的 Key

                        CB_keyCode_JP_41.Visibility = Visibility.Hidden; // '~ |  ’，其餘是‘ Ø ’
                        CB_keyCode_JP_14.Visibility = Visibility.Hidden; // ‘ |	BackSpace ’，其餘是Backspace
                        CB_keyCode_JP_125.Visibility = Visibility.Hidden; // ‘ | \  ’，其餘是‘ \ ’
                        CB_keyCode_JP_12.Visibility = Visibility.Hidden; // ‘ _ ｜ - ’
                        CB_keyCode_JP_13.Visibility = Visibility.Hidden; // ‘ + ^ [ ’的 Key，其餘是‘ @ ’
                        checkBox_key_JP_54.Visibility = Visibility.Hidden; // 於一般 KB 是‘ ,< ｜ M ”
                        CB_keyCode_JP_115.Visibility = Visibility.Hidden; // ‘スラッシュ打ち ｜ / _ ’
                        CB_keyCode_JP_123.Visibility = Visibility.Hidden; // ‘ _, \ ’
                        CB_keyCode_JP_121.Visibility = Visibility.Hidden; // ‘ 変換 ’
                        CB_keyCode_JP_112.Visibility = Visibility.Hidden; // ‘ カタカナ ひらがな ローマ字 ’
                        checkBox_key_JP_57373.Visibility = Visibility.Hidden; // ‘ ‘／'		
                        checkBox_key_JP_57437.Visibility = Visibility.Hidden; // ‘ prt sc ’
                        CB_keyCode_JP_57.Visibility = Visibility.Hidden; // ‘ 無変換 ’，其餘是‘ Space ’
                        checkBox_key_JP_57400.Visibility = Visibility.Hidden; // ‘ Alt’，其餘是‘Alt Graph’
                        CB_keyCode_JP_43.Visibility = Visibility.Hidden; // ‘ 中黑點所在位置是‘\|’，其餘是‘]’
                        CB_keyCode_JP_26.Visibility = Visibility.Hidden; // ‘ @ ’
                        CB_keyCode_JP_27.Visibility = Visibility.Hidden; // ‘ ( {’
                        CB_keyCode_JP_39.Visibility = Visibility.Hidden; // ‘ ) + ’，其餘是‘ ] }  ’
                        CB_keyCode_JP_40.Visibility = Visibility.Hidden; // ‘ * : ’的 Key，其餘是‘ … ’
                        CB_keyCode_JP_28.Visibility = Visibility.Hidden; // ‘ Enter }’ 的 Key 占兩格
                        checkBox_key_JP_42.Visibility = Visibility.Hidden; // ‘ Enter } ’
                        CB_keyCode_JP_51.Visibility = Visibility.Hidden; // ‘ , < ’的 Key，位置在 L 左邊，英式版沒有 , <
                        CB_keyCode_JP_52.Visibility = Visibility.Hidden; // ‘ . > ’
                        CB_keyCode_JP_53.Visibility = Visibility.Hidden; // ‘ / ? ’
                    }
                    break;
            }
        }

        /// <summary>
        /// set Driver
        /// </summary>
        private void Set_Filiter_Driver()
        {
            // Pushes one profile to the driver. Both filters are cleared first, then each device
            // gets its enable or disable filter, and then every key action of the profile is
            // written.
            int index = listBox_profile.SelectedIndex;

            // Clean first
            setkb.SetKbCleanFilter();
            setkb.SetMouseCleanFilter();

            // With no row selected, profile 0 is used and iNowIndex is moved to it, so the next
            // save writes into that slot.
            if (listBox_profile.SelectedIndex == -1)
            {
                iNowIndex = 0;
                index = 0;
            }
            bool bKB_Enable = _profileInfo[index].IsKbEnable;
            bool bMouse_Enable = _profileInfo[index].IsMouseEnable;
            // With both devices disabled no key actions are written. The method returns after
            // setting both disable filters.
            if (bKB_Enable == false && bMouse_Enable == false)
            {
                setkb.SetKbDisableFilter();
                setkb.SetMouseDisableFilter();
                return;
            }
            // Each device is set independently. For example, keyboard enabled with mouse disabled
            // gives SetKbEnableFilter followed by SetMouseDisableFilter.
            if (bKB_Enable)
            {
                setkb.SetKbEnableFilter();
            }
            else
            {
                setkb.SetKbDisableFilter();
            }
            if (bMouse_Enable)
            {
                setkb.SetMouseEnableFilter();
            }
            else
            {
                setkb.SetMouseDisableFilter();
            }
            // 記得sleep一下，否則DriverKB會來不及更新鍵值
            System.Threading.Thread.Sleep(50);
            // Each entry is sent with the setter for its ActionType. An entry with any other
            // ActionType, such as none, is passed to no setter.
            foreach (var myKey in _profileInfo[index].profileData)
            {
                switch (myKey.ActionType)
                {
                    case FlexiKey.KeyGlobal.KeyActionType.keypress:
                        setkb.SetMacroKey(myKey);
                        break;

                    case FlexiKey.KeyGlobal.KeyActionType.launch:
                        setkb.SetLaunchApp(myKey);
                        break;

                    case FlexiKey.KeyGlobal.KeyActionType.text:
                        setkb.SetTextMacro(myKey);
                        break;

                    case FlexiKey.KeyGlobal.KeyActionType.disable:
                        setkb.SetKeyDisable(myKey);
                        break;
                } // switch
            }
        }

        /// <summary>
        /// 讀取Xml
        /// </summary>
        /// <param name="fileName"></param>
        private bool LoadXml(string fileName)
        {
            // Returns true only when the file exists, XmlRW reads it, and it holds at least one
            // profile.
            if (!File.Exists(fileName))
            {
                return false;
            }

            List<CC.FlexiKey.ProfileInfo> loadedProfiles;
            // The list read from the file replaces the contents of _profileInfo only on success.
            if (CC.FlexiKey.XmlRW.LoadXml(fileName, out loadedProfiles) == false)
            {
                return false;
            }
            // An empty profile list counts as a failure, so Init creates a default profile and
            // ImportProfile reports a format error instead of leaving the page with no profiles.
            if (loadedProfiles.Count == 0)
            {
                return false;
            }
            _profileInfo.Clear();
            _profileInfo.AddRange(loadedProfiles);
            return true;
        }

        /// <summary>
        /// 讀取Profile
        /// </summary>
        private void LoadProfile(int index)
        {
            // Loads profile index into the editor. Any exception is caught and printed, which
            // leaves the editor as far as it got.
            try
            {
                // An index at or past the end is ignored. A negative index reaches the list lookup
                // below and ends in the catch.
                if (index >= _profileInfo.Count)
                {
                    return;
                }

                // Load_KB_Mouse_KeyInfo also saves into iNowIndex, so callers set iNowIndex to
                // index before calling this.
                Load_KB_Mouse_KeyInfo(_profileInfo[index].profileData);

                // After Init these assignments raise ValueChanged, which writes the enable flag
                // back into _profileInfo[iNowIndex], stores it in the registry and saves. Nothing
                // is raised when the value is unchanged.
                if (_profileInfo[index].IsKbEnable)
                {
                    SL_FlexiKey_KB_status.Value = 1;
                }
                else
                {
                    SL_FlexiKey_KB_status.Value = 0;
                }
                if (_profileInfo[index].IsMouseEnable)
                {
                    SL_FlexiKey_Mouse_status.Value = 1;
                }
                else
                {
                    SL_FlexiKey_Mouse_status.Value = 0;
                }
                Cancel_KB_Mouse_UI();
            }
            catch (System.Exception e)
            {
                Console.WriteLine(e.Message);
            }
        }

        /// <summary>
        /// 保存Profile
        /// </summary>
        /// <param name="Index"></param>
        /// <param name="filename"></param>
        private void SaveCurrentProfile(int Index, string filename)
        {
            // save data first
            if (listBox_profile.Items.Count != 0)
            {
                // When the selected row index equals the profile count, that row has no profile
                // entry yet. The edits are not copied, and iNowIndex is moved back to the last
                // existing profile.
                if (listBox_profile.SelectedIndex == _profileInfo.Count)
                {
                    iNowIndex = (listBox_profile.SelectedIndex) - 1;
                }
                else
                {
                    // Replaces the stored key list with the non-none entries of myKeyInfo. The
                    // KeyInfo objects are added as they are, so the profile and the editor share
                    // them.
                    _profileInfo[Index].profileData = Save_ProfileData();
                }
            }

            // Every launch entry in every profile is renumbered on each save, in profile and key
            // order starting at 256. For example, a profile 0 with two launch keys gets 256 and
            // 257, and the first launch key of profile 1 gets 258. Ids stay distinct after keys or
            // profiles are removed.
            int appEventId = 256;
            for (int i = 0; i < _profileInfo.Count; i++)
            {
                for (int j = 0; j < _profileInfo[i].profileData.Count; j++)
                {
                    if (_profileInfo[i].profileData[j].ActionType == FlexiKey.KeyGlobal.KeyActionType.launch)
                    {
                        _profileInfo[i].profileData[j].AppEventId = appEventId++;
                    }
                }
            }
            // The whole list is written and the driver is then reloaded from the selected profile
            // when that profile is stored.
            CC.FlexiKey.XmlRW.Save2Xml(_profileInfo, filename);
            // A row selection of -1 also passes this test, and Set_Filiter_Driver then falls back
            // to profile 0.
            if (_profileInfo.Count > 0 && listBox_profile.SelectedIndex < _profileInfo.Count) Set_Filiter_Driver();
        }

        /// <summary>
        /// 當按下SAVE 取得目前所有設定的資料
        /// </summary>
        /// <returns>RETURN 所有設定值</returns>
        public List<CC.FlexiKey.KeyInfo> Save_ProfileData()
        {
            // Keys left with ActionType none are dropped, so clearing a key's action removes it
            // from the saved profile on the next save.
            List<CC.FlexiKey.KeyInfo> myKeyList = new List<CC.FlexiKey.KeyInfo>();
            foreach (CC.FlexiKey.KeyInfo KeyInfo in myKeyInfo)
            {
                if (KeyInfo.ActionType != FlexiKey.KeyGlobal.KeyActionType.none)
                {
                    myKeyList.Add(KeyInfo);
                }
             }
            return myKeyList;
        }

        /// <summary>
        /// Load the profile 更新myKeyInfo 所有KB/Mouse的XML設定值
        /// </summary>
        /// <param name="infoList">設定List</param>
        void Load_KB_Mouse_KeyInfo(List<CC.FlexiKey.KeyInfo> infoList)
        {
            // Rebuilds a default entry for every key and button, which also resets key borders and
            // mouse tags. It then copies the saved fields onto the matching entries.
            myKeyInfo.Clear();
            myKeyInfo = Init_KeyInfo(myKeyInfo, FlexiKey.KeyGlobal.DeviceType.none);

            foreach (CC.FlexiKey.KeyInfo loadInfo in infoList)
            {
                if (loadInfo.Device == FlexiKey.KeyGlobal.DeviceType.keyboard)
                {
                    // Entries are matched by checkbox name, not KeyCode, so layout variants such
                    // as CB_keyCode_41 and CB_keyCode_JP_41 keep separate settings.
                    int index = myKeyInfo.FindIndex(key => key.CheckBoxName.Equals(loadInfo.CheckBoxName));
                    if (index != -1)
                    {
                        // MacroKey, StartKey and SendKey lists are assigned, not copied, so
                        // editing a key in myKeyInfo also edits the list held by the loaded
                        // profile.
                        myKeyInfo[index].KeyName = loadInfo.KeyName;
                        myKeyInfo[index].ActionType = loadInfo.ActionType;
                        myKeyInfo[index].AppPath = loadInfo.AppPath;
                        myKeyInfo[index].AppEventId = loadInfo.AppEventId;
                        myKeyInfo[index].MacroKey = loadInfo.MacroKey;
                        myKeyInfo[index].IsKeypressDelay = loadInfo.IsKeypressDelay;
                        myKeyInfo[index].MacroKeyGruopFlag = loadInfo.MacroKeyGruopFlag;
                        myKeyInfo[index].SendKey = loadInfo.SendKey;
                        myKeyInfo[index].StartKey = loadInfo.StartKey;
                        // A missing TextContent becomes empty text, which Update_Keyinfo and the
                        // text panel compare against.
                        if (loadInfo.TextContent == null)
                        { 
                            myKeyInfo[index].TextContent = "";
                        }
                        else
                        {
                            myKeyInfo[index].TextContent = loadInfo.TextContent;
                        }
                        myKeyInfo[index].Tip = loadInfo.Tip;
                        // The key's border color shows its action type, as chosen by
                        // ActionType_color.
                        foreach (CheckBox cb in canvas_kb.Children )
                        {
                            if (cb.Name == myKeyInfo[index].CheckBoxName)
                            {
                              cb.BorderBrush = ActionType_color(loadInfo.ActionType);
                            }
                        }
                    }
                    else
                    {
                        myKeyInfo = Init_KeyInfo(myKeyInfo, FlexiKey.KeyGlobal.DeviceType.keyboard);
                    }
                }
                else if (loadInfo.Device == FlexiKey.KeyGlobal.DeviceType.mouse)
                {
                    int index = myKeyInfo.FindIndex(key => key.CheckBoxName.Equals(loadInfo.CheckBoxName));
                    if (index != -1)
                    {
                        // For mouse entries the checkbox name is copied instead of KeyName. The
                        // name already matches through FindIndex.
                        myKeyInfo[index].CheckBoxName = loadInfo.CheckBoxName;
                        myKeyInfo[index].ActionType = loadInfo.ActionType;
                        myKeyInfo[index].AppPath = loadInfo.AppPath;
                        myKeyInfo[index].AppEventId = loadInfo.AppEventId;
                        myKeyInfo[index].MacroKey = loadInfo.MacroKey;
                        myKeyInfo[index].IsKeypressDelay = loadInfo.IsKeypressDelay;
                        myKeyInfo[index].MacroKeyGruopFlag = loadInfo.MacroKeyGruopFlag;
                        myKeyInfo[index].SendKey = loadInfo.SendKey;
                        myKeyInfo[index].StartKey = loadInfo.StartKey;
                        if (loadInfo.TextContent == null)
                        {
                            myKeyInfo[index].TextContent = "";
                        }
                        else
                        {
                            myKeyInfo[index].TextContent = loadInfo.TextContent;
                        }
                        myKeyInfo[index].Tip = loadInfo.Tip;
                        foreach (CheckBox cb in grid_mouse_BTN.Children)
                        {
                            if (cb.Name == myKeyInfo[index].CheckBoxName)
                            {
                                // The mouse button's Tag receives the numeric ActionType as text,
                                // the same form Init_KeyInfo and Update_Key_Action_icon write.
                                cb.Tag = ((int)myKeyInfo[index].ActionType).ToString();
                            }
                        }
                    }
                    else
                    {
                        myKeyInfo = Init_KeyInfo(myKeyInfo, FlexiKey.KeyGlobal.DeviceType.mouse);
                    }
                }
            }
            // Writes the loaded data straight back into profile iNowIndex. This also renumbers
            // launch ids, rewrites the file and reprograms the driver for the selected profile.
            SaveCurrentProfile(iNowIndex, xmlFileName);
        }

        private void Update_Keyinfo()
        {
            // Works out ActionType from the checked action box and whether its data is complete.
            // Incomplete data gives none, which the next save drops. The disable box is tested
            // first, so it wins over any other box left checked.
            if (CB_DisableKey.IsChecked == true)
            {
                myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.disable;
            }
            else if (CB_Express.IsChecked == true)
            {
                if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Count > 0)
                {
                    myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.keypress;
                }
                else
                {
                    myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.none;
                }
            }
            else if (CB_ExpressText.IsChecked == true)
            {
                // A text macro needs a recorded start key, a recorded send key and non-empty
                // content. If any is missing the type becomes none, while the partial data stays
                // in the entry.
                if (myKeyInfo[KeyInfo_CurrentIndex].StartKey.Count > 0 &&
                    myKeyInfo[KeyInfo_CurrentIndex].SendKey.Count > 0 &&
                    myKeyInfo[KeyInfo_CurrentIndex].TextContent != "")
                {
                    myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.text;
                }
                else
                {
                    myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.none;
                }
            }
            else if (CB_Launch.IsChecked == true)
            {
                // An empty path gives none and leaves the previous AppPath in the entry.
                if (T_AppPath.Text == "")
                {
                    myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.none;
                }
                else
                {
                    myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.launch;
                    myKeyInfo[KeyInfo_CurrentIndex].AppPath = T_AppPath.Text;
                }
            }
            else
            {
                myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.none;
            }

            // The tooltip is stored whatever the action type is, but it is saved only when the
            // type is not none.
            myKeyInfo[KeyInfo_CurrentIndex].Tip = TB_Tooltip.Text;
            Console.WriteLine("save Update_Keyinfo = " + iNowIndex);
            // Every change made through the action panel ends here. It saves the whole profile
            // file and reprograms the driver.
            SaveCurrentProfile(iNowIndex, xmlFileName);

            Update_Key_Action_icon();
        }

        /// <summary>
        /// 初始化所有 KB/Mouse 的設定為 none
        /// </summary>
        /// <param name="mylist"></param>
        /// <param name="Type"></param>
        /// <returns></returns>
        public List<CC.FlexiKey.KeyInfo> Init_KeyInfo(List<CC.FlexiKey.KeyInfo> mylist, FlexiKey.KeyGlobal.DeviceType Type)
        {
            // Appends entries to mylist and never removes any. A null list is replaced with a new
            // one. Type none adds both keyboard and mouse entries.
            if (mylist == null)
            {
                mylist = new List<CC.FlexiKey.KeyInfo>();
            }

            // Every child of canvas_kb is cast to CheckBox by the foreach, so the canvas must hold
            // only checkboxes.
            if (Type == FlexiKey.KeyGlobal.DeviceType.keyboard || Type == FlexiKey.KeyGlobal.DeviceType.none)
            {
                foreach (CheckBox cb in canvas_kb.Children)
                {
                    string KeyName = cb.Name;
                    // Only names containing CB_keyCode_ get entries. Keys named checkBox_key_ get
                    // their border reset but no entry, so Load_Action_UI finds nothing for them.
                    if (KeyName.Contains("CB_keyCode_"))
                    {
                        CC.FlexiKey.KeyInfo keyInfo = new CC.FlexiKey.KeyInfo();
                        keyInfo.CheckBoxName = KeyName;
                        // KeyCode is the number after the prefix. A 14-character prefix is skipped
                        // for UK_, JP_ and BR_ names and an 11-character prefix for plain names.
                        // For example, CB_keyCode_JP_125 gives 125 and CB_keyCode_41 gives 41, and
                        // any non-digit rest makes Convert.ToInt32 throw.
                        if (KeyName.Contains("CB_keyCode_UK_"))
                        {
                            keyInfo.KeyCode = Convert.ToInt32(KeyName.Substring(14));
                        }
                        else if (KeyName.Contains("CB_keyCode_JP_"))
                        {
                            keyInfo.KeyCode = Convert.ToInt32(KeyName.Substring(14));
                        }
                        else if (KeyName.Contains("CB_keyCode_BR_"))
                        {
                            keyInfo.KeyCode = Convert.ToInt32(KeyName.Substring(14));
                        }
                        else
                        { 
                            keyInfo.KeyCode = Convert.ToInt32(KeyName.Substring(11));
                        }
                        keyInfo.ActionType = FlexiKey.KeyGlobal.KeyActionType.none;
                        keyInfo.Device = FlexiKey.KeyGlobal.DeviceType.keyboard;
                        keyInfo.IsSelected = false;
                        keyInfo.AppPath = "";
                        keyInfo.TextContent = "";
                        mylist.Add(keyInfo);
                    }
                    // Runs for every keyboard checkbox. A none type gives a fully transparent
                    // border.
                    cb.BorderBrush = ActionType_color(FlexiKey.KeyGlobal.KeyActionType.none);
                }
            }

            if (Type == FlexiKey.KeyGlobal.DeviceType.mouse || Type == FlexiKey.KeyGlobal.DeviceType.none)
            {
                // Every child of grid_mouse_BTN is cast to CheckBox and gets an entry, so the grid
                // must hold only the mouse-button checkboxes.
                foreach (CheckBox cb in grid_mouse_BTN.Children)
                {
                    CC.FlexiKey.KeyInfo keyInfo = new CC.FlexiKey.KeyInfo();
                    keyInfo.CheckBoxName = cb.Name;
                    // KeyCode comes from the GarneliaMouse member with the same name as the
                    // checkbox. A checkbox in grid_mouse_BTN without a matching member makes
                    // Enum.Parse throw. Example: CB_MouseMouse_Mid gets 16.
                    keyInfo.KeyCode = (int)Enum.Parse(typeof(GarneliaMouse), cb.Name);
                    keyInfo.ActionType = FlexiKey.KeyGlobal.KeyActionType.none;
                    keyInfo.Device = FlexiKey.KeyGlobal.DeviceType.mouse;
                    keyInfo.IsSelected = false;
                    keyInfo.AppPath = "";
                    keyInfo.TextContent = "";
                    mylist.Add(keyInfo);
                    // The Tag holds the numeric value of none as text, which marks the button as
                    // having no action.
                    cb.Tag = ((int)FlexiKey.KeyGlobal.KeyActionType.none).ToString();
                }
            }
            return mylist;
        }

        /// <summary>
        /// UI
        /// </summary>
        #region//profile UI item

        private void listBox_profile_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Saves the profile being left under its old iNowIndex, marks IsSelected on the new
            // one, then loads it. Any exception is caught and ignored.
            try
            {
            // Clearing the rows in Update_Profile_List or BTN_ProfileCustom_OK_Click can raise
            // this with no rows left. The profiles are then written without copying editor data.
            if (listBox_profile.Items.Count == 0)
                {
                    SaveCurrentProfile(iNowIndex, xmlFileName);
                    return;
                }

                Console.WriteLine("iNowIndex=" + iNowIndex + "  listBox_profile.SelectedIndex=" + listBox_profile.SelectedIndex);
              
                // Reselecting the current row, as happens when the rows are rebuilt, does nothing.
                // This keeps the editor data from being saved again or reloaded.
                if (iNowIndex == listBox_profile.SelectedIndex)
                {
                    return;
                }
                // The save must happen before iNowIndex changes, or the current edits would be
                // written into the newly chosen profile.
                SaveCurrentProfile(iNowIndex, xmlFileName);
                System.Console.WriteLine("更新目前選擇的Profile");
                // Row i and profile i are assumed to be the same profile, so exactly the chosen
                // one ends up marked.
                for (int i = 0; i < listBox_profile.Items.Count; i++)
                {
                    CC.UControl.UserControl_profile uc_profile = (CC.UControl.UserControl_profile)listBox_profile.Items[i];
                    if (i == listBox_profile.SelectedIndex)
                    {
                        _profileInfo[i].IsSelected = true;
                    }
                    else
                    {
                        _profileInfo[i].IsSelected = false;
                    }
                }
                // iNowIndex is updated before LoadProfile, whose saves write into iNowIndex.
                iNowIndex = listBox_profile.SelectedIndex;
                LoadProfile(iNowIndex);
                Console.WriteLine("Load new Profile = " + iNowIndex);
            }
            catch	
            {
            }            
        }

        private void BTN_profile_add_Click(object sender, RoutedEventArgs e)
        {
            listBox_profile.Focus();
            AddProfile();
        }
        private void BTN_profile_delete_Click(object sender, RoutedEventArgs e)
        {
            DeleteProfile();
        }
        private void BTN_profile_export_Click(object sender, RoutedEventArgs e)
        {
            ExportProfile();
        }
        private void BTN_profile_import_Click(object sender, RoutedEventArgs e)
        {
            ImportProfile();
        }

        /// <summary>
        /// Profile Function
        /// </summary>
        private void AddProfile()
        {
            // When the row count is above 12, the warning text fades in over three seconds, fades
            // out again once, and no profile is added.
            if (listBox_profile.Items.Count > 12)
            {
                NumProfileWarning.Text = _strProfileLimitNotice;
                DoubleAnimation da = new DoubleAnimation()
                {
                    From = 0,
                    To = 1,
                    Duration = new Duration(new TimeSpan(0, 0, 3)),
                    AutoReverse = true,
                    RepeatBehavior = new RepeatBehavior(1)
                };
                NumProfileWarning.BeginAnimation(OpacityProperty, da);
                return;
            }
            // Unmarks the current profile and saves its edits before the new profile takes over
            // the editor.
            if (listBox_profile.Items.Count != 0)
            {
                _profileInfo[iNowIndex].IsSelected = false;
                Console.WriteLine("save add profile = " + iNowIndex);
                SaveCurrentProfile(iNowIndex, xmlFileName);
            }

            // 如果名字已經有用過了，會找出一個沒有使用過的名字
            List<string> check_name_duplicate = new List<string>();
            // Holds the first unused number from 0 to 11, or -1 when all twelve default names are
            // taken.
            int generate_tag = -1;
            foreach (UserControl_profile item in listBox_profile.Items)
            {
                check_name_duplicate.Add(item.T_porfileName.Text.ToString());
            }
            // Picks the lowest unused default name. For example, with rows Profile0 and Profile2
            // the new profile is named Profile1.
            for (int i = 0; i < 12; i++)
            {
                bool bSameFlag = false;
                foreach (string itemname in check_name_duplicate)
                {
                    if (itemname.Equals(_strProfile + i.ToString()))
                    {
                        bSameFlag = true;
                    }
                }
                if (bSameFlag == false)
                {
                    generate_tag = i;
                    break;
                }
            }

            CC.UControl.UserControl_profile uc_profile = new CC.UControl.UserControl_profile();
            // Fallback name uses the row count, for example Profile12 when Profile0 to Profile11
            // all exist.
            uc_profile.T_porfileName.Text = _strProfile + (listBox_profile.Items.Count).ToString();
            if (generate_tag != -1)
            {
                uc_profile.T_porfileName.Text = _strProfile + generate_tag;
            }
            listBox_profile.Items.Add(uc_profile);

            // Makes sure some row is selected before the new row is chosen below.
            if (listBox_profile.Items.Count >= 2)
            {
                if (listBox_profile.SelectedIndex == -1)
                {
                    listBox_profile.SelectedIndex = 0;
                }
                CC.UControl.UserControl_profile ss = (CC.UControl.UserControl_profile)listBox_profile.Items[listBox_profile.SelectedIndex];
            }

            // The profile entry is added after its row, but before the row is selected. The
            // selection handler reads _profileInfo for every row, so the entry must already exist.
            CC.FlexiKey.ProfileInfo newprofile = new CC.FlexiKey.ProfileInfo();
            newprofile.ProfileName = uc_profile.T_porfileName.Text;
            newprofile.ProfileIconPath = "";
            newprofile.IsSelected = true;
            // The row position when the profile was created.
            newprofile.ProfileIndex = listBox_profile.Items.Count - 1;
            _profileInfo.Add(newprofile);

            // Raises SelectionChanged, which saves the previous profile under the old iNowIndex
            // and loads this empty profile into the editor.
            listBox_profile.SelectedIndex = listBox_profile.Items.Count - 1;
            listBox_profile.ScrollIntoView(listBox_profile.SelectedItem);
        }
        /// <summary>
        /// DeleteProfile
        /// </summary>
        private void DeleteProfile()
        {
            // Refuses to delete the only profile. Otherwise it removes the selected profile,
            // selects profile 0 and reloads the rows.
            listBox_profile.Focus();

            // Shows the same fading warning as AddProfile, using the last-profile text.
            if (listBox_profile.Items.Count == 1)
            {
                NumProfileWarning.Text = _strLastOneProfile;
                DoubleAnimation da = new DoubleAnimation()
                {
                    From = 0,
                    To = 1,
                    Duration = new Duration(new TimeSpan(0, 0, 3)),
                    AutoReverse = true,
                    RepeatBehavior = new RepeatBehavior(1)
                };
                NumProfileWarning.BeginAnimation(OpacityProperty, da);
                return;
            }

            // The profile entry is removed before the rows are rebuilt, so the rebuild shows the
            // remaining profiles in their new positions.
            _profileInfo.RemoveAt(listBox_profile.SelectedIndex);
            // After removal, profile 0 becomes the selected one. iNowIndex is set to it first, so
            // the selection the rebuild raises saves nothing over another profile.
            _profileInfo[0].IsSelected = true;
            iNowIndex = 0;

            // Clearing the rows makes the selection handler write the file without the deleted
            // profile. Selecting row 0 then matches iNowIndex, so the handler does nothing more.
            Update_Profile_List();
            // Loads profile 0 into the editor, which saves it again and reprograms the driver from
            // it.
            LoadProfile(iNowIndex);
        }

        // 匯出 & 匯入 KB設定
        private void ImportProfile()
        {
            // Replaces all profiles with the file's profiles when LoadXml succeeds. On failure the
            // current profiles stay as they are and a message is shown.
            OpenFileDialog dlg = new OpenFileDialog();

            dlg.Title = "Import profile";
            dlg.Filter = "XML Files (*.xml)|*.xml";
            if (dlg.ShowDialog() == true)
            {
                if (LoadXml(dlg.FileName) == false)
                {
                    System.Windows.MessageBox.Show("The format is not correct in this profile!", "Load fail", MessageBoxButton.OK, MessageBoxImage.Information);
                }
                else
                {
                    // Points iNowIndex at the imported profile marked selected, or -1 if none is
                    // marked. Update_Profile_List then overwrites it with the row of the last
                    // marked profile.
                    iNowIndex = _profileInfo.FindIndex(info => info.IsSelected);
                    Update_Profile_List();
                    // The imported set becomes the stored profile file straight away.
                    CC.FlexiKey.XmlRW.Save2Xml(_profileInfo, xmlFileName);
                }
            }
        }
        /// <summary>
        /// EXPORT Profile
        /// </summary>
        private void ExportProfile()
        {
            // Writes every profile to the chosen file. SaveCurrentProfile first copies the current
            // edits and afterwards reprograms the driver, but it does not write the usual profile
            // file.
            SaveFileDialog dlg = new SaveFileDialog();

            dlg.Title = "Export profile";
            dlg.Filter = "XML Files (*.xml)|*.xml";
            if (dlg.ShowDialog() == true)
            {
                if (dlg.FileName != "")
                {
                    // A dialog accepted with an empty name writes nothing.
                    SaveCurrentProfile(iNowIndex, dlg.FileName);
                }
            }
        }

        /// <summary>
        /// Update the Profile list and load the profile
        /// </summary>
        private void Update_Profile_List()
        {
            // Rebuilds the rows from _profileInfo in order and selects the marked profile. If
            // several are marked, the last one wins. It then loads the selected profile into the
            // editor.
            listBox_profile.Items.Clear();
            foreach (CC.FlexiKey.ProfileInfo myProfile in _profileInfo)
            {
                CC.UControl.UserControl_profile newProfile = new CC.UControl.UserControl_profile();
                newProfile.T_porfileName.Text = myProfile.ProfileName;
                newProfile.ImageFileName = myProfile.ProfileIconPath;
                listBox_profile.Items.Add(newProfile);
                // Selecting the row raises SelectionChanged before iNowIndex is updated on the
                // next statement.
                if (myProfile.IsSelected == true)
                {
                    listBox_profile.SelectedItem = newProfile;
                    iNowIndex = listBox_profile.Items.Count - 1;
                }
            }

            listBox_profile.ScrollIntoView(listBox_profile.SelectedItem);

            // Loads the profile of the selected row, not necessarily iNowIndex.
            LoadProfile(listBox_profile.SelectedIndex);
        }

        private void listBox_profile_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            // Only a double-click on an Image element, such as the profile icon, opens the editor.
            // Clicks elsewhere in the row do nothing.
            if (e.OriginalSource.GetType() != typeof(System.Windows.Controls.Image))
            {
                return;
            }
            // Ignored while the right button is held.
            if (e.RightButton == MouseButtonState.Pressed)
            {
                return;
            }
            // 編輯模式
            grid_page_key_mouse.IsEnabled = false;
            FlexiKey_PageBTN.IsEnabled = false;

            // 個人化編輯設定
            int index = listBox_profile.SelectedIndex;

            // The editor reads the selected row, while BTN_ProfileCustom_OK_Click writes to
            // iNowIndex. After a completed selection change these two are the same.
            TB_new_profile_name.Text = _profileInfo[index].ProfileName;
            LoadImage(_profileInfo[index].ProfileIconPath);

            // 開啟個人化編輯頁面
            grid_profile_custom.Visibility = Visibility.Visible;
        }

        /// <summary>
        /// Closes the editor without storing anything. profile_ImagePath keeps the last image
        /// chosen.
        /// </summary>
        private void BTN_ProfileCustom_Cancel_Click(object sender, RoutedEventArgs e)
        {
            grid_page_key_mouse.IsEnabled = true;
            FlexiKey_PageBTN.IsEnabled = true;
            grid_profile_custom.Visibility = Visibility.Hidden;
        }

        private void BTN_ProfileCustom_OK_Click(object sender, RoutedEventArgs e)
        {
            // The icon stored is whatever LoadImage last received, either the profile's current
            // icon or the newly picked PNG.
            _profileInfo[iNowIndex].ProfileName = TB_new_profile_name.Text;
            _profileInfo[iNowIndex].ProfileIconPath = profile_ImagePath;
            
            // Saves before the rows are rebuilt, so the new name and icon are in the file.
            SaveCurrentProfile(iNowIndex, xmlFileName);

            int index = listBox_profile.SelectedIndex;
            // Rebuilds the rows directly rather than through Update_Profile_List, so no profile is
            // reloaded into the editor.
            listBox_profile.Items.Clear();
            for (int i = 0; i < _profileInfo.Count; i++)
            {
                CC.UControl.UserControl_profile newProfile = new CC.UControl.UserControl_profile();
                newProfile.T_porfileName.Text = _profileInfo[i].ProfileName;
                newProfile.ImageFileName = _profileInfo[i].ProfileIconPath;
                listBox_profile.Items.Add(newProfile);
            }
            listBox_profile.Focus();
            // Restores the previous row. It equals iNowIndex, so the selection handler returns
            // without saving or loading.
            listBox_profile.SelectedIndex = index;
            // 關閉個人化編輯頁面
            grid_page_key_mouse.IsEnabled = true;
            FlexiKey_PageBTN.IsEnabled = true;
            grid_profile_custom.Visibility = Visibility.Hidden;
        }

        private void Image_new_profile_image_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Picks a PNG for the profile icon. It is only shown here and stored when OK is
            // clicked.
            OpenFileDialog dlg = new OpenFileDialog();

            dlg.Title = "Import image";
            dlg.Filter = "PNG Files (*.png)|*.png";
            if (dlg.ShowDialog() == true)
            {
                LoadImage(dlg.FileName);
            }
        }

        /// <summary>
        /// Records the path even when it is empty or missing. In that case the built-in default
        /// image is shown, so OK stores the missing path unchanged.
        /// </summary>
        private void LoadImage(string filename)
        {
            profile_ImagePath = filename;
            // A missing file or empty name gives the default picture.
            if (File.Exists(profile_ImagePath) == false || filename == "")
            {
                Image_new_profile_image.Source = new BitmapImage(new Uri(@"/CC;component/Image/Page_FlexiKey/profile/btn_profile_normal.png", UriKind.RelativeOrAbsolute));
            }
            else
            {
                // The test is a substring match. A path containing .png or .jpg anywhere is
                // decoded as an image, and any other file shows its associated shell icon.
                if (filename.Contains(".png") || filename.Contains(".jpg"))
                {
                    FileStream fs = new FileStream(filename, FileMode.OpenOrCreate, FileAccess.Read);
                    var imagedecoder = BitmapDecoder.Create(fs, BitmapCreateOptions.None, BitmapCacheOption.None);
                    Image_new_profile_image.Source = imagedecoder.Frames[0];
                }
                else
                {
                    // Icon.ExtractAssociatedIcon returns the icon Windows associates with the
                    // file. The handle is turned into a WPF image source at its own size.
                    System.Windows.Media.ImageSource Ic = System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(System.Drawing.Icon.ExtractAssociatedIcon(filename).Handle, System.Windows.Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
                    Image_new_profile_image.Source = Ic;
                }
            }
        }
        #endregion

        #region UI item
        /// <summary>
        /// 切換頁面 - 鍵盤/滑鼠/統計
        /// </summary>
        private void RBTN_MacroKB_Checked(object sender, RoutedEventArgs e)
        {
            // Keyboard tab. It shows the key and profile panels and keeps the description panel at
            // the same margin as the mouse tab.
            grid_page_key_mouse.Visibility = Visibility.Visible;
            grid_Keyboard.Visibility = Visibility.Visible;
            grid_statistics.Visibility= Visibility.Hidden;
            grid_profile_BTN.Visibility = Visibility.Visible;
            Thickness value = new Thickness();
            // The description panel sits 507 units from the right edge on the keyboard and mouse
            // tabs and at 0 on the statistics tab.
            value.Right = 507;
            value.Top = 73;
            grid_description.Margin = value;
            UpdateUI_KB_Mouse_Status();
        }
        private void RBTN_MacroMouse_Checked(object sender, RoutedEventArgs e)
        {
            grid_page_key_mouse.Visibility = Visibility.Visible;
            grid_Keyboard.Visibility = Visibility.Hidden;
            grid_statistics.Visibility = Visibility.Hidden;
            grid_profile_BTN.Visibility = Visibility.Visible;
            Thickness value = new Thickness();
            value.Right = 507;
            value.Top = 73;
            grid_description.Margin = value;
            UpdateUI_KB_Mouse_Status();
        }

        // statistics tab
        private void RBTN_statistics_Checked(object sender, RoutedEventArgs e)
        {
            // Statistics tab. It keeps the keyboard visible for coloring, but hides the action
            // panel and profile buttons.
            grid_page_key_mouse.Visibility = Visibility.Hidden;
            grid_Keyboard.Visibility = Visibility.Visible;
            grid_statistics.Visibility = Visibility.Visible;
            grid_profile_BTN.Visibility = Visibility.Hidden;
            Thickness value = new Thickness();
            value.Right = 0;
            value.Top = 73;
            grid_description.Margin = value;
            UpdateUI_KB_Mouse_Status();
        }

        private void BTN_Reset_Click(object sender, RoutedEventArgs e)
        {
        }

        private void BTN_SAVE_Click(object sender, RoutedEventArgs e)
        {
        }

        /// <summary>
        /// FlexiKey_Unit_Status - value
        /// </summary>
        private void SL_FlexiKey_Mouse_status_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            // Ignored before Init. Only the value 1 counts as enabled, and the matching radio
            // button is checked to mirror the slider.
            if (InitOK == false)
            {
                return;
            }

            // Checking a radio button sets the slider back to the value it already has. RangeBase
            // raises ValueChanged only on a real change, so this does not recurse.
            if (SL_FlexiKey_Mouse_status.Value == 1)
            {
                _profileInfo[iNowIndex].IsMouseEnable = true;
                RBTN_MouseStatus_Enable.IsChecked = true;
            }
            else
            {
                _profileInfo[iNowIndex].IsMouseEnable = false;
                RBTN_MouseStatus_disable.IsChecked = true;
            }
            // The registry keeps the last choice, and Init applies it to the selected profile on
            // the next start.
            Global.RW_REG.FlexiKey_Mouse_Enable = (int)SL_FlexiKey_Mouse_status.Value;
            SaveCurrentProfile(iNowIndex, xmlFileName);
            UpdateUI_KB_Mouse_Status();
        }

        /// <summary>
        /// FlexiKey_KB_Status - value
        /// </summary>
        private void SL_FlexiKey_KB_status_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            // Same flow as the mouse slider, for the keyboard.
            if (InitOK == false)
            {
                return;
            }

            if (SL_FlexiKey_KB_status.Value == 1)
            {
                _profileInfo[iNowIndex].IsKbEnable = true;
                RBTN_KBStatus_Enable.IsChecked = true;
            }
            else
            {
                _profileInfo[iNowIndex].IsKbEnable = false;
                RBTN_KBStatus_disable.IsChecked = true;
            }
            Global.RW_REG.FlexiKey_KB_Enable = (int)SL_FlexiKey_KB_status.Value;
            SaveCurrentProfile(iNowIndex, xmlFileName);
            // On the statistics tab the refresh is skipped. Running it would stop statistics and
            // clear the key colors that BTN_SAVE_Statistics_Click repaints after setting this
            // slider.
            if (RBTN_statistics.IsChecked == false)
            {
                UpdateUI_KB_Mouse_Status();
            }
        }

        /// <summary>
        /// KB_Checked_Status_UI
        /// </summary>
        private void RBTN_KBStatus_disable_Checked(object sender, RoutedEventArgs e)
        {
            // The radio buttons only move the slider, and the slider's ValueChanged handler does
            // the saving.
            SL_FlexiKey_KB_status.Value = 0;
        }
        private void RBTN_KBStatus_Enable_Checked(object sender, RoutedEventArgs e)
        {
            SL_FlexiKey_KB_status.Value = 1;
        }

        /// <summary>
        /// Mouse_Checked_Status_UI
        /// </summary>
        private void RBTN_MouseStatus_disable_Checked(object sender, RoutedEventArgs e)
        {
            SL_FlexiKey_Mouse_status.Value = 0;
        }
        private void RBTN_MouseStatus_Enable_Checked(object sender, RoutedEventArgs e)
        {
            SL_FlexiKey_Mouse_status.Value = 1;
        }

        /// <summary>
        /// UI_KB_Mouse_ItemStatus
        /// </summary>
        private void UpdateUI_KB_Mouse_Status()
        {
            // Refreshes the page for the current tab. It first cancels any recording or statistics
            // run, then shows the matching device slider and the disabled overlay, and finally
            // clears key selection.
            if (InitOK == false)
            {
                return;
            }
           
            // Stopping the hook before anything else ensures no recording keeps writing into a key
            // that is about to be deselected.
            Stop_HookFunction();
            Start_Statistics_Function(false);
            // The overlay covers the panel while the device shown is disabled, for example when
            // the keyboard slider is 0 on the keyboard tab.
            if (RBTN_MacroKB.IsChecked == true)
            {
                SL_FlexiKey_KB_status.Visibility = Visibility.Visible;
                SL_FlexiKey_Mouse_status.Visibility = Visibility.Hidden;
                grid_Keyboard.IsEnabled = true;
                if (SL_FlexiKey_KB_status.Value == 1)
                {
                    grid_Disable_background.Visibility = Visibility.Hidden;
                }
                else
                {
                    grid_Disable_background.Visibility = Visibility.Visible;
                }
            }
            else if (RBTN_MacroMouse.IsChecked == true)
            {
                SL_FlexiKey_KB_status.Visibility = Visibility.Hidden;
                SL_FlexiKey_Mouse_status.Visibility = Visibility.Visible;
                if (SL_FlexiKey_Mouse_status.Value == 1)
                {
                    grid_Disable_background.Visibility = Visibility.Hidden;
                }
                else
                {
                    grid_Disable_background.Visibility = Visibility.Visible;
                }
            }
            else
            {
                // Statistics tab: neither slider nor overlay is shown, and the keyboard is not
                // clickable until a run produces a log.
                SL_FlexiKey_KB_status.Visibility = Visibility.Hidden;
                SL_FlexiKey_Mouse_status.Visibility = Visibility.Hidden;
                grid_Disable_background.Visibility = Visibility.Hidden;
                grid_Keyboard.IsEnabled = false;
            }
            // Clears statistics colors and tooltips on every tab. After a statistics run the keys
            // return to plain look, and their action borders are kept.
            Reset_Statistics_Color_UI();

            Cancel_KB_Mouse_UI();
        }

        /// <summary>
        /// Reapplies the registry enable flags to the sliders. After Init each changed value goes
        /// through ValueChanged, which updates the current profile, saves and reprograms the
        /// driver. Any value other than 1 counts as disabled.
        /// </summary>
        public void Flexikey_Disable_Enable() 
        {

            // Blocks the calling thread for 300 ms before reading the registry.
            System.Threading.Thread.Sleep(300); // 給時間讓UI更新再讀取
            if (Global.RW_REG.FlexiKey_KB_Enable == 1)
            {
                SL_FlexiKey_KB_status.Value = 1;
             
            }
            else
            {
                SL_FlexiKey_KB_status.Value = 0;
            }
            if (Global.RW_REG.FlexiKey_Mouse_Enable == 1)
            {
                SL_FlexiKey_Mouse_status.Value = 1;
            }
            else
            {
                SL_FlexiKey_Mouse_status.Value = 0;
            }
        }
     
    #endregion

    #region checkbox action
    /// <summary>
    /// Mouse - 選取時將所有功能Uncheck
    /// </summary>
    private void CB_MacroMouse_roup_Click(object sender, RoutedEventArgs e)
    {
        //清除已知所有功能行為
        CheckBox Sender = (CheckBox)sender;
        // The mouse buttons act as a single-choice group. Unchecking the others in code raises no
        // Click, so their handlers do not run.
        if (Sender.Name != CB_MouseMouse_Left.Name)
        {
            CB_MouseMouse_Left.IsChecked = false;
        }
        if (Sender.Name != CB_MouseMouse_Right.Name)
        {
            CB_MouseMouse_Right.IsChecked = false;
        }
        if (Sender.Name != CB_MouseMouse_Mid.Name)
        {
            CB_MouseMouse_Mid.IsChecked = false;
        }
        if (Sender.Name != CB_MouseMouse_Backward.Name)
        {
            CB_MouseMouse_Backward.IsChecked = false;
        }
        if (Sender.Name != CB_MouseMouse_Foward.Name)
        {
            CB_MouseMouse_Foward.IsChecked = false;
        }

        //清除功能面板
        Hidden_Action_UI();

        //顯示功能面板
        if (Sender.IsChecked == true)
        {
            // Load_Action_UI must come first. It sets KeyInfo_CurrentIndex, and Show_Action_UI
            // returns early while that is -1. The name shown is the button's Content.
            Load_Action_UI(Sender.Name);
            Show_Action_UI(Sender.Content.ToString());
        }
    }
    /// <summary>
    /// Kb - 選取時將所有功能Uncheck
    /// </summary>
    private void CB_MacroKB_roup_Click(object sender, RoutedEventArgs e)
    {
        // Keyboard keys act as a single-choice group. On the statistics tab a click marks a key
        // for disabling; on the other tabs it opens the key's action panel.
        CheckBox Sender = (CheckBox)sender;
        //清除已知所有功能行為

        foreach (CheckBox cb in canvas_kb.Children)
        {
            if (Sender.Name != cb.Name)
            {
                if (cb.IsChecked == true)
                {
                    cb.IsChecked = false;
                }
            }
        }

        // Any click here enables saving and restoring, because marking or unmarking a key is an
        // unsaved statistics edit.
        if (RBTN_statistics.IsChecked == true)
        {
            // Statistics: pressed key changes color
            BTN_SAVE_Statistics.IsEnabled = true;
            BTN_Restore_statistics.Visibility = Visibility.Visible;

            // A checked key gets color level 6, the same color as a disable border.
            // BTN_SAVE_Statistics_Click later picks keys by this exact color.
            if (Sender.IsChecked == true)
            {
                Sender.Background = Statistics_color(6);
            }
            else
            {
                if (Sender.ToolTip!= null)
                {
                    string statistics_times = Sender.ToolTip.ToString();
                    // The tooltip reads like "7 time". Dropping the last four characters leaves "7
                    // ", and Convert.ToInt16 accepts the trailing space. The count then maps to a
                    // level: 0 gives 0, 1 to 4 give 1, 5 to 8 give 2, 9 to 12 give 3, 13 to 16
                    // give 4 and above 16 gives 5, so 7 gives level 2. Counts beyond the Int16
                    // range throw.
                    int access_statistics_time = System.Convert.ToInt16(statistics_times.Remove(statistics_times.Count() - 4, 4)); // remove word "time"
                    if (access_statistics_time == 0)
                    {
                        access_statistics_time = 0;
                    }
                    else if (access_statistics_time > 0 && access_statistics_time <= 4)
                    {
                        access_statistics_time = 1;
                    }
                    else if (access_statistics_time > 4 && access_statistics_time <= 8)
                    {
                        access_statistics_time = 2;
                    }
                    else if (access_statistics_time > 8 && access_statistics_time <= 12)
                    {
                        access_statistics_time = 3;
                    }
                    else if (access_statistics_time > 12 && access_statistics_time <= MAX_KEY_NUM)
                    {
                        access_statistics_time = 4;
                    }
                    else if (access_statistics_time > MAX_KEY_NUM)
                    {
                        access_statistics_time = 5;
                    }
                    Sender.Background = Statistics_color(access_statistics_time);
                }
            }
        }
        else
        {
            //清除功能面板
            Hidden_Action_UI();
            //顯示功能面板
            if (Sender.IsChecked == true)
            {
                Load_Action_UI(Sender.Name);
                // For keyboard keys the name shown is the checkbox Tag, or empty text when the key
                // has no Tag.
                if (Sender.Tag == null)
                { 
                    Show_Action_UI(""); 
                }
                else
                { 
                    Show_Action_UI(Sender.Tag.ToString());
                }
            }
        }
    }
    /// <summary>
    /// Cancel KB, Mouse虛線紅框
    /// </summary>
    private void Cancel_KB_Mouse_UI()
    {
        //清除已知所有功能行為
        CB_MouseMouse_Left.IsChecked = false;
        // Clearing IsChecked in code raises no Click, so the selection handlers and Update_Keyinfo
        // do not run, and no data changes.
        CB_MouseMouse_Right.IsChecked = false;
        CB_MouseMouse_Mid.IsChecked = false;
        CB_MouseMouse_Backward.IsChecked = false;
        CB_MouseMouse_Foward.IsChecked = false;
        foreach (CheckBox cb in canvas_kb.Children)
        {
            if (cb.IsChecked == true)
            {
                cb.IsChecked = false;
            }
        }
        //清除功能面板
        Hidden_Action_UI();

        // Reset last, so later handlers that need a selected key do not act on the key just
        // cleared.
        KeyInfo_CurrentIndex = -1;
    }

    /// <summary>
    /// Action 選取時清除功能面板
    /// </summary>
    private void CB_Action_group_Click(object sender, RoutedEventArgs e)
    {
        // Makes the four action boxes a single choice. Unchecking the clicked box leaves none
        // checked, and Update_Keyinfo then sets the key to none.
        CheckBox Sender = (CheckBox)sender;
        if (Sender.Name != CB_Express.Name)
        {
            CB_Express.IsChecked = false;
        }
        if (Sender.Name != CB_ExpressText.Name)
        {
            CB_ExpressText.IsChecked = false;
        }
        if (Sender.Name != CB_Launch.Name)
        {
            CB_Launch.IsChecked = false;
        }
        if (Sender.Name != CB_DisableKey.Name)
        {
            CB_DisableKey.IsChecked = false;
        }
        // Saves straight away. A box whose data is not yet complete, such as an empty macro or
        // missing app path, gives none until the data arrives.
        Update_Keyinfo();
    }

    #endregion

    #region Action Function

    private void Show_Action_UI(string KeyName)
    {
        // Does nothing unless Load_Action_UI found an entry for the clicked key.
        if (KeyInfo_CurrentIndex == -1)
        {
            return;
        }

        SP_ActionBTN.IsEnabled = true;
        SP_name_tips.Visibility = Visibility.Visible;
        T_KeyName.Text = KeyName;
        TB_Tooltip.Text = myKeyInfo[KeyInfo_CurrentIndex].Tip;
    }

    /// <summary>
    /// 隱藏功能UI
    /// </summary>
    private void Hidden_Action_UI()
    {
        // Clears the panel UI only and leaves myKeyInfo untouched. Action boxes are unchecked in
        // code, so no Click handler saves anything.
        SP_ActionBTN.IsEnabled = false;
        SP_name_tips.Visibility = Visibility.Hidden;
        CB_Express.IsChecked = false;
        CB_ExpressText.IsChecked = false;
        CB_Launch.IsChecked = false;
        CB_DisableKey.IsChecked = false;
        TB_Tooltip.Text = "";

        // Passing null clears the app icon, the path text and the launch box.
        Update_LaunchAPP_Icon(null);

        list_KeyGroups.Clear();
        listBox_ExpressKey.Items.Clear();
        BTN_Restore_expresss.Visibility = Visibility.Hidden;

        T_ExpressText_send.Text = "";
        T_ExpressText_start.Text = "";
        TB_ExpressText_content.Text = "";
    }

    /// <summary>
    /// 顯示功能面板
    /// </summary>
    private void Load_Action_UI(string CheckBoxName)
    {
        // Keys without a KeyInfo entry set KeyInfo_CurrentIndex to -1 and return here with no
        // panel loaded.
        int index = myKeyInfo.FindIndex(key => key.CheckBoxName.Equals(CheckBoxName));
        KeyInfo_CurrentIndex = index;
        if (index == -1)
        {
            return;
        }
        
        T_Tooltip.Visibility = Visibility.Visible;
        grid_TB_tooltip.Visibility = Visibility.Visible;

        // Checks the box that matches the stored action and fills its panel. Because IsChecked is
        // set in code no Click runs, so loading a key never saves.
        if (myKeyInfo[KeyInfo_CurrentIndex].ActionType == FlexiKey.KeyGlobal.KeyActionType.keypress)
        {
            CB_Express.IsChecked = true;
            Update_ExpressKey_UI();
        }
        else if (myKeyInfo[KeyInfo_CurrentIndex].ActionType == FlexiKey.KeyGlobal.KeyActionType.launch)
        {
            CB_Launch.IsChecked = true;
            Update_LaunchAPP_Icon(myKeyInfo[KeyInfo_CurrentIndex].AppPath);
        }
        else if (myKeyInfo[KeyInfo_CurrentIndex].ActionType == FlexiKey.KeyGlobal.KeyActionType.text)
        {
            CB_ExpressText.IsChecked = true;
            Update_ExpressText_UI();
        }
        else if (myKeyInfo[KeyInfo_CurrentIndex].ActionType == FlexiKey.KeyGlobal.KeyActionType.disable)
        {
            CB_DisableKey.IsChecked = true;
        }
        else
        {
            // A key with no action hides the tooltip field, and it reappears once Load_Action_UI
            // sees a real action for a key.
            CB_Launch.IsChecked = false;
            CB_Express.IsChecked = false;
            CB_ExpressText.IsChecked = false;
            CB_DisableKey.IsChecked = false;
            T_Tooltip.Visibility = Visibility.Hidden;
            grid_TB_tooltip.Visibility = Visibility.Hidden;
        }
    }

    private void TB_Tooltip_KeyUp(object sender, KeyEventArgs e)
    {
        // Each key release in the tooltip box saves the whole profile file and reprograms the
        // driver.
        Update_Keyinfo();
    }

    private void Update_Key_Action_icon()
    {
        // Refreshes only the current key, on whichever of the keyboard or mouse tabs is shown.
        // Mouse buttons get the type in Tag, and keys get a border color.
        if (RBTN_MacroMouse.IsChecked == true)
        {
            foreach (CheckBox cb in grid_mouse_BTN.Children)
            {
                if (cb.Name == myKeyInfo[KeyInfo_CurrentIndex].CheckBoxName)
                {
                    cb.Tag = ((int)myKeyInfo[KeyInfo_CurrentIndex].ActionType).ToString();
                }
            }
        }
        else if (RBTN_MacroKB.IsChecked == true)
        {
            foreach (CheckBox cb in canvas_kb.Children)
            {
                if (cb.Name == myKeyInfo[KeyInfo_CurrentIndex].CheckBoxName)
                {
                    cb.BorderBrush = ActionType_color(myKeyInfo[KeyInfo_CurrentIndex].ActionType);
                }
            }
        }
    }

    /// <summary>
    /// BRUSH
    /// </summary>
    /// <param name="ActionType">參數</param>
    /// <returns>return button邊框</returns>
    private System.Windows.Media.Brush ActionType_color(FlexiKey.KeyGlobal.KeyActionType ActionType)
        {
            // Border colors per action type. Disable uses RGB 73, 71, 92, the same as
            // Statistics_color level 6.
            byte R = 0, G = 0, B = 0;         
            if (ActionType == FlexiKey.KeyGlobal.KeyActionType.keypress)
            {
                R = 88;
                G = 200;
                B = 2;
            }
            else if (ActionType == FlexiKey.KeyGlobal.KeyActionType.launch)
            {
                R = 255;
                G = 59;
                B = 60;
            }
            else if (ActionType == FlexiKey.KeyGlobal.KeyActionType.text)
            {
                R = 30;
                G = 140;
                B = 255;
            }
            else if (ActionType == FlexiKey.KeyGlobal.KeyActionType.disable)
            {
                R = 73;
                G = 71;
                B = 92;
            }
            else
            {
                // None and any other type give a fully transparent brush, so the key shows no
                // action border.
                return new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(0, R, G, B));
            }
            return new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, R, G, B));
        }

    //------ CB_Launch--------
    #region //Launch

    private void BTN_launch_browse_Click(object sender, RoutedEventArgs e)
    {
        // Picks an EXE, shows its icon and path, and saves. The key becomes a launch action only
        // if the launch box is checked.
        OpenFileDialog dlg = new OpenFileDialog();
        dlg.Title = "app";
        dlg.Filter = "EXE Files (*.exe)|*.exe";
        if (dlg.ShowDialog() == true)
        {
            Update_LaunchAPP_Icon(dlg.FileName);
            // Update_Keyinfo reads the path from T_AppPath, which Update_LaunchAPP_Icon has just
            // filled.
            Update_Keyinfo();
        }
    }

    private bool Update_LaunchAPP_Icon(string filename)
    {
        // Passing null resets the launch UI, including unchecking the launch box, and returns
        // true. A missing file returns false and keeps the previous icon and path.
        if (filename == null)
        {
            CB_Launch.IsChecked = false;
            image_AppIcon.Source = null;
            T_AppPath.Text = "";
            return true;
        }

        // Update_Keyinfo reads the path text that stays shown here, not the file name passed in.
        if (File.Exists(filename) == false)
        {
            return false;
        }

        Icon newicon = System.Drawing.Icon.ExtractAssociatedIcon(filename);
        // Copies the whole icon, using its own width and height as the source rectangle.
        System.Windows.Media.ImageSource newIcon = System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(newicon.Handle, new Int32Rect(0, 0, newicon.Width, newicon.Height), BitmapSizeOptions.FromEmptyOptions());
        image_AppIcon.Source = newIcon;
        T_AppPath.Text = filename;
        return true;
    }

    private void BTN_Restore_launch_Click(object sender, RoutedEventArgs e)
    {
        // Clears the path and unchecks the launch box. With no action box checked, Update_Keyinfo
        // sets the key to none.
        Update_LaunchAPP_Icon(null);
        Update_Keyinfo();
    }

    private void BTN_Restore_Disable_Click(object sender, RoutedEventArgs e)
    {
        // Unchecking disable leaves no action box checked, so the save records none.
        CB_DisableKey.IsChecked = false;
        Update_Keyinfo();
    }

    #endregion

    //------ CB_Express--------
    #region Express
    /// <summary>
    /// ExpressKey
    /// </summary>
    private void CB_ExpressKey_Start_Click(object sender, RoutedEventArgs e)
    {
        // Both counters restart when a recording starts or stops, so each recording gets the full
        // 32 events and 16 presses.
        key_sum = 0;
        key_make_num = 0;

        // The checkbox state after the click decides: checked starts recording, unchecked ends it.
        if (CB_ExpressKey_Start.IsChecked == true)
        {
            Update_UI_ExpressKey_RecordStart();
        }
        else
        {
            // On stop, Update_Keyinfo sets keypress when at least one event was recorded and none
            // otherwise. The rows are then rebuilt from the stored macro.
            Update_Keyinfo();
            Update_UI_ExpressKey_RecordStop();

            Update_ExpressKey_UI();
        }
    }

    /// <summary>
    /// START RECORD
    /// </summary>
    private void Update_UI_ExpressKey_RecordStart()
    {
        // Starts with an empty macro. The old MacroKey entries are deleted from the entry at once,
        // before any new key is recorded.
        BackUp_group = -1;
        listBox_ExpressKey.IsEnabled = false;
        list_KeyGroups.Clear();
        listBox_ExpressKey.Items.Clear();
        // Clearing in place empties the same list the loaded profile holds, since the lists are
        // shared.
        myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Clear();

        SP_ActionBTN.IsEnabled = false;
        grid_TB_tooltip.IsEnabled = false;
        grid_mouse.IsEnabled = false;
        SL_FlexiKey_Mouse_status.IsEnabled = false;
        grid_Keyboard.IsEnabled = false;
        SL_FlexiKey_KB_status.IsEnabled = false;
        // Everything else that could change the current key, profile or device is locked, because
        // every hook event writes into myKeyInfo[KeyInfo_CurrentIndex].
        grid_profile_BTN.IsHitTestVisible = false;
        BTN_Restore_expresss.Visibility = Visibility.Hidden;

        // Only the checkbox is set. The entry's IsKeypressDelay is left as stored until the delay
        // box is clicked.
        CB_ExpressKey_EnableTime.IsChecked = true;

        // From here on, hook events reach MyKB_Hook_KeyPress.
        myKB_Hook.Enable = true;
    }
    
    /// <summary>
    /// STOP RECORD
    /// </summary>
    private void Update_UI_ExpressKey_RecordStop()
    {
        // Undoes every lock set by Update_UI_ExpressKey_RecordStart and turns the hook off.
        listBox_ExpressKey.IsEnabled = true;
        SP_ActionBTN.IsEnabled = true;
        grid_TB_tooltip.IsEnabled = true;
        grid_mouse.IsEnabled = true;
        SL_FlexiKey_Mouse_status.IsEnabled = true;
        grid_Keyboard.IsEnabled = true;
        SL_FlexiKey_KB_status.IsEnabled = true;
        grid_profile_BTN.IsHitTestVisible = true;
        myKB_Hook.Enable = false;
    }

    /// <summary>
    /// Restore
    /// </summary>
    private void BTN_Restore_expresss_Click(object sender, RoutedEventArgs e)
    {
        // Unchecking the box first makes Update_Keyinfo find no action box checked and set none,
        // while the macro itself is cleared.
        CB_Express.IsChecked = false;

        BackUp_group = -1;
        listBox_ExpressKey.IsEnabled = false;
        list_KeyGroups.Clear();
        listBox_ExpressKey.Items.Clear();
        myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Clear();
        Update_Keyinfo();
        BTN_Restore_expresss.Visibility = Visibility.Hidden;
    }


    /// <summary>
    /// Update ExpressKey Info
    /// </summary>
    private void Update_ExpressKey_UI()
    {
        // Rebuilds the macro rows from the stored entries. A new row starts whenever KeysGroup
        // changes. For example, groups 0, 0, 1, 1 give two rows of two events each.
        list_KeyGroups.Clear();
        listBox_ExpressKey.Items.Clear();
        if (KeyInfo_CurrentIndex == -1)
        {
            return;
        }

        int MacroKey_Count = myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Count;
        int keyGroup = -1;
        bool IsKeypressDelay = myKeyInfo[KeyInfo_CurrentIndex].IsKeypressDelay;

        CB_ExpressKey_EnableTime.IsChecked = IsKeypressDelay;
        if (MacroKey_Count > 0)
        {
            BTN_Restore_expresss.Visibility = Visibility.Visible;
        }
        else
        {
            BTN_Restore_expresss.Visibility = Visibility.Hidden;
        }
        // Each event is shown as a press when it is a make and as a release when it is a break,
        // with its stored delay.
        for (int i = 0; i < MacroKey_Count; i++)
        {
            bool Action = true;
            if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyBreak)
            {
                Action = false;
            }

            // list_KeyGroups[keyGroup] is the row just added only because groups are numbered 0,
            // 1, 2 in order of appearance.
            if (keyGroup != myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeysGroup)
            {
                UserControl_ExpressKey_groups group = new UserControl_ExpressKey_groups();
                group.AddKey(myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyDisplay, Action, myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyDelay);
                group.BorderBrush = path_sw.Stroke;
                // The delay editors are enabled only when the key's IsKeypressDelay is set.
                group.Enable_DelayTime(IsKeypressDelay);

                keyGroup = myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeysGroup;
                list_KeyGroups.Add(group);
                listBox_ExpressKey.Items.Add(list_KeyGroups[keyGroup]);

                group.BTN_Delete_KeyGroup.Click += BTN_Delete_KeyGroup_Click;
                group.KeyDelayTimeChangeEvent += Key_groups_KeyDelayTimeChangeEvent;
            }
            else
            {
                list_KeyGroups[keyGroup].AddKey(myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyDisplay, Action, myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyDelay);
            }
        }
    }

    /// <summary>
    /// control key on UI，write KeyDelay
    /// </summary>
    private void Key_groups_KeyDelayTimeChangeEvent(string KeyName, bool action, int delay_time)
    {
        // The group comes from the selected row, the only row left enabled by
        // listBox_ExpressKey_SelectionChanged. That is the row whose editor fired.
        int index = listBox_ExpressKey.SelectedIndex;
        int MacroKey_Count = myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Count;

        for (int i = 0; i < MacroKey_Count; i++)
        {
            // Updates every event in that group with the same display name and the same direction,
            // make or break, and then saves.
            if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeysGroup == index && myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyDisplay == KeyName)
            {
                if (action == true)
                {
                    if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyMake)
                    {
                        myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyDelay = delay_time;
                    }
                }
                else
                {
                    if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyBreak)
                    {
                        myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyDelay = delay_time;
                    }
                }
            }
        }

        Update_Keyinfo();
    }

    private void CB_ExpressKey_EnableTime_Click(object sender, RoutedEventArgs e)
    {
        // Stores the delay flag, saves, and rebuilds the rows so the delay editors follow the
        // flag.
        if (CB_ExpressKey_EnableTime.IsChecked == true)
        {
            myKeyInfo[KeyInfo_CurrentIndex].IsKeypressDelay = true;
        }
        else
        {
            myKeyInfo[KeyInfo_CurrentIndex].IsKeypressDelay = false;
        }

        Update_Keyinfo();
        Update_ExpressKey_UI();
    }

    /// <summary>
    /// Delete Key group
    /// </summary>
    private void BTN_Delete_KeyGroup_Click(object sender, RoutedEventArgs e)
    {
        // The row index is the group number. Every event of that group is removed, and the groups
        // after it are renumbered to close the gap.
        int Key_num = list_KeyGroups.FindIndex(group => group.BTN_Delete_KeyGroup == sender);
        System.Console.WriteLine("Delete ");
        // Removes every entry of the clicked row's group. i steps back after each removal so the
        // entry that moves into its place is not skipped.
        for (int i = 0; i < myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Count; i++)
        {
            
            if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeysGroup == Key_num)
            {
                myKeyInfo[KeyInfo_CurrentIndex].MacroKey.RemoveAt(i);
                i--;
            }
        }

        // Renumbering example: groups 0, 0, 1, 1, 2, 2, 3 with group 1 deleted leave 0, 0, 2, 2,
        // 3. Entries one above Key_num take Key_num, and a jump bumps Key_num by one, which gives
        // 0, 0, 1, 1, 2.
        for (int i = 0, loopTo = myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Count; i < loopTo; i++)
        {

            int ii = myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeysGroup - Key_num;
            switch (ii)
            {
                case 1:
                    {
                        myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeysGroup = Key_num;
                        break;
                    }

                case var @case when @case > 1:
                    {
                        Key_num = Key_num + 1;
                        myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeysGroup = Key_num;
                        break;
                    }
            }
        }
        Update_Keyinfo();
        Update_ExpressKey_UI();
    }

    /// <summary>
    /// Change key group
    /// </summary>
    private void listBox_ExpressKey_SelectionChanged(object sender, SelectionChangedEventArgs e)
    {
        // Only the selected row stays enabled, so only its delay editors can raise changes.
        if (listBox_ExpressKey.SelectedIndex != -1)
        {
            for (int i = 0, loopTo = list_KeyGroups.Count; i < loopTo; i++)
            {
                list_KeyGroups[i].IsEnabled = false;
            }
            list_KeyGroups[listBox_ExpressKey.SelectedIndex].IsEnabled = true;
        }
    }

    #endregion

    //------ CB_ExpressText--------
    #region ExpressText

    private void CB_ExpressText_Start_Click(object sender, RoutedEventArgs e)
    {
        // Starts recording the start-key combination: locks the content and send areas, clears the
        // stored start keys and turns the hook on. CheckTextMacroKey unchecks the box when the
        // combination is complete.
        if (CB_ExpressText_Start.IsChecked == true)
        {
            grid_ExpressText_content.IsEnabled = false;
            grid_ExpressText_Send.IsEnabled = false;

            Update_UI_ExpressText_RecordStart();
            T_ExpressText_start.Text = "";
            myKeyInfo[KeyInfo_CurrentIndex].StartKey.Clear();
            myKB_Hook.Enable = true;
        }
    }

    private void TB_ExpressText_content_KeyUp(object sender, KeyEventArgs e)
    {
        // Typing in the content locks the start and send areas and the other controls until the
        // content is saved.
        grid_ExpressText_Start.IsEnabled = false;
        grid_ExpressText_Send.IsEnabled = false;
        Update_UI_ExpressText_RecordStart();

        // Save is enabled only for non-empty content.
        if (TB_ExpressText_content.Text != "")
        {
            BTN_SAVE_ExpressText.IsEnabled = true;
        }
        else
        {
            BTN_SAVE_ExpressText.IsEnabled = false;
        }
    }

    private void BTN_SAVE_ExpressText_Click(object sender, RoutedEventArgs e)
    {
        // Content reaches the key entry only here, not while typing.
        myKeyInfo[KeyInfo_CurrentIndex].TextContent = TB_ExpressText_content.Text;
        BTN_SAVE_ExpressText.IsEnabled = false;

        grid_ExpressText_Start.IsEnabled = true;
        grid_ExpressText_Send.IsEnabled = true;

        Check_ExpressText_status();
    }

    private void CB_ExpressText_Send_Click(object sender, RoutedEventArgs e)
    {
        // Same flow as the start key, for the send-key combination.
        if (CB_ExpressText_Send.IsChecked == true)
        {
            grid_ExpressText_Start.IsEnabled = false;
            grid_ExpressText_content.IsEnabled = false;

            Update_UI_ExpressText_RecordStart();
            T_ExpressText_send.Text = "";
            myKeyInfo[KeyInfo_CurrentIndex].SendKey.Clear();
            myKB_Hook.Enable = true;
        }
    }

    /// <summary>
    /// START RECORD
    /// </summary>
    private void Update_UI_ExpressText_RecordStart()
    {
        // Locks every control outside the text panel. Each recording start and content edit in the
        // panel calls this.
        SP_ActionBTN.IsEnabled = false;
        grid_TB_tooltip.IsEnabled = false;
        grid_mouse.IsEnabled = false;
        SL_FlexiKey_Mouse_status.IsEnabled = false;
        grid_Keyboard.IsEnabled = false;
        SL_FlexiKey_KB_status.IsEnabled = false;
        grid_profile_BTN.IsHitTestVisible = false;
    }

    /// <summary>
    /// STOP RECORD
    /// </summary>
    private void Update_UI_ExpressText_RecordStop()
    {
        // Unlocks the whole text panel and the other controls and turns the hook off. Save stays
        // disabled until the content changes again.
        grid_ExpressText_Start.IsEnabled = true;
        grid_ExpressText_Send.IsEnabled = true;
        grid_ExpressText_content.IsEnabled = true;
        BTN_SAVE_ExpressText.IsEnabled = false;
        SP_ActionBTN.IsEnabled = true;
        grid_TB_tooltip.IsEnabled = true;
        grid_mouse.IsEnabled = true;
        SL_FlexiKey_Mouse_status.IsEnabled = true;
        grid_Keyboard.IsEnabled = true;
        SL_FlexiKey_KB_status.IsEnabled = true;
        grid_profile_BTN.IsHitTestVisible = true;
        myKB_Hook.Enable = false;
    }

    private void Check_ExpressText_status()
    {
        // Decided from the shown texts. When start key, send key and content are all filled, the
        // controls are unlocked and Update_Keyinfo saves a text action. Otherwise the text panel
        // is unlocked, but the rest of the page stays locked.
        if (T_ExpressText_start.Text != "" && T_ExpressText_send.Text != "" && TB_ExpressText_content.Text != "")
        {
            Update_UI_ExpressText_RecordStop();
            Update_Keyinfo();
        }
        else
        {
            // Stop then Start leaves the start, send and content areas usable while everything
            // outside the panel stays locked, until all three are filled.
            Update_UI_ExpressText_RecordStop();
            Update_UI_ExpressText_RecordStart();
        }
    }

    private void BTN_Restore_express_text_Click(object sender, RoutedEventArgs e)
    {
        // Clears the stored keys and content. The text box stays checked, so Update_Keyinfo finds
        // the data empty and sets none.
        T_ExpressText_send.Text = "";
        T_ExpressText_start.Text = "";
        TB_ExpressText_content.Text = "";
        myKeyInfo[KeyInfo_CurrentIndex].StartKey.Clear();
        myKeyInfo[KeyInfo_CurrentIndex].SendKey.Clear();
        myKeyInfo[KeyInfo_CurrentIndex].TextContent = "";

        Update_UI_ExpressText_RecordStop();
        Update_Keyinfo();
    }

    /// <summary>
    /// Update ExpressText Info
    /// </summary>
    private void Update_ExpressText_UI()
    {
        // Shows the stored keys and content of the current key, or empty fields when no key is
        // selected.
        T_ExpressText_send.Text = "";
        T_ExpressText_start.Text = "";
        TB_ExpressText_content.Text = "";
        if (KeyInfo_CurrentIndex == -1)
        {
            return;
        }

        T_ExpressText_send.Text = CombineMacroKey(myKeyInfo[KeyInfo_CurrentIndex].SendKey);
        T_ExpressText_start.Text = CombineMacroKey(myKeyInfo[KeyInfo_CurrentIndex].StartKey);
        TB_ExpressText_content.Text = myKeyInfo[KeyInfo_CurrentIndex].TextContent;
    }

    /// <summary>
    /// 將 MacroKey 資料合併成字串
    /// </summary>
    /// <returns></returns>
    private string CombineMacroKey(List<FlexiKey.MacrokeyContent> mc)
    {
        // Joins the display names of make events only, with no separator. For example, makes "X"
        // then "Y" with their breaks give "XY", unlike the spaced text CheckTextMacroKey shows
        // during recording.
        if (mc.Count == 0 || mc == null)
        {
            return "";
        }

        string OutputStr = "";
        foreach (var item in mc)
        {
            if (item.KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyMake)
            {
                if (OutputStr == "")
                {
                    OutputStr = item.KeyDisplay;
                }
                else
                {
                    OutputStr = OutputStr + item.KeyDisplay;
                }
            }
        }
        return OutputStr;
    }

    #endregion

    /// <summary>
    /// 將 hook kb 輸入
    /// </summary>
    #region Hook KB

    private void MyKB_Hook_KeyPress(object sender, EventArgs e)
    {
        // In key-macro mode each accepted event is added to the rows as it arrives. In text mode
        // CheckTextMacroKey updates the texts instead.
        Test1.KeyboardEventArgs MyKb = (Test1.KeyboardEventArgs)e as Test1.KeyboardEventArgs;
        // Returns false only when CheckExpressLimit rejects the event, and nothing is added then.
        if (Add_KeyList_To_KeyInfo(MyKb.KeyValue, MyKb.Status, MyKb.DelayTime))
        {
            if (CB_Express.IsChecked == true)
            {
                
                int index = myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Count - 1;
                bool Action = true;
           
                if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey[index].KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyBreak)
                {
                    Action = false;
                }
                
                // A new row opens when the newest event starts a new group. Because groups go up
                // by one, list_KeyGroups[BackUp_group] is the row just added.
                if (BackUp_group != myKeyInfo[KeyInfo_CurrentIndex].MacroKey[index].KeysGroup)
                {
                    UserControl_ExpressKey_groups newGP = new UserControl_ExpressKey_groups();
                    newGP.AddKey(myKeyInfo[KeyInfo_CurrentIndex].MacroKey[index].KeyDisplay, Action, myKeyInfo[KeyInfo_CurrentIndex].MacroKey[index].KeyDelay);
                    newGP.BorderBrush = path_sw.Stroke;
                    BackUp_group = myKeyInfo[KeyInfo_CurrentIndex].MacroKey[index].KeysGroup;
                    list_KeyGroups.Add(newGP);
                    listBox_ExpressKey.Items.Add(list_KeyGroups[BackUp_group]);

                    newGP.BTN_Delete_KeyGroup.Click += BTN_Delete_KeyGroup_Click;
                    newGP.KeyDelayTimeChangeEvent += Key_groups_KeyDelayTimeChangeEvent;
                }
                else
                {
                    list_KeyGroups[BackUp_group].AddKey(myKeyInfo[KeyInfo_CurrentIndex].MacroKey[index].KeyDisplay, Action, myKeyInfo[KeyInfo_CurrentIndex].MacroKey[index].KeyDelay);
                }
            }
        }
    }

    /// <summary>
    /// 將Hook 的鍵值寫入Key_info
    /// </summary>
    /// <param name="KeyCode"></param>
    /// <param name="KeyStatus"></param>
    /// <param name="KeyDelay"></param>
    /// <returns></returns>
    private bool Add_KeyList_To_KeyInfo(int KeyCode, int KeyStatus, int KeyDelay)
    {
        // Turns one hook event into stored data. In text mode it extends the start or send
        // combination being recorded. In key-macro mode it appends a MacrokeyContent and assigns
        // its group.
        int findGroup = 0;
        string MacroKeyDisplay = "";

        // 取得hook到key的display
        MacroKeyDisplay = CC.FlexiKey.KeyGlobal.hookKeysTable.GetScanCodeKeysDisplay(KeyCode.ToString());
        // 是否有啟用Text格式
        if (CB_ExpressText.IsChecked == true)
        {
            // 啟用起始按鍵
            if (CB_ExpressText_Start.IsChecked == true)
            {
                // 檢查是否為合法的組合鍵
                myKeyInfo[KeyInfo_CurrentIndex].StartKey = CheckTextMacroKey(myKeyInfo[KeyInfo_CurrentIndex].StartKey, KeyCode, KeyStatus, KeyDelay, MacroKeyDisplay);
            }
            if (CB_ExpressText_Send.IsChecked == true)
            {
                // 檢查是否為合法的組合鍵
                myKeyInfo[KeyInfo_CurrentIndex].SendKey = CheckTextMacroKey(myKeyInfo[KeyInfo_CurrentIndex].SendKey, KeyCode, KeyStatus, KeyDelay, MacroKeyDisplay);
            }
        }
        // Key-macro mode: the event is counted against the limits before anything is stored.
        if (CB_Express.IsChecked == true)
        {


            FlexiKey.MacrokeyContent keyInfo = new FlexiKey.MacrokeyContent();
            // A rejected event leaves the macro unchanged and adds no row.
            if (CheckExpressLimit(KeyStatus) == false)
            {
                return false;
            }
            keyInfo.KeyCode = KeyCode;
            keyInfo.KeyDisplay = MacroKeyDisplay;
            // Status 0 is a press (make) and 1 a release (break). Any other status leaves the
            // content's default MakeBreak.
            if (KeyStatus == 0)
            {
                keyInfo.KeyMakeBreak = FlexiKey.KeyGlobal.MakeBreak.KeyMake;
            }
            else if (KeyStatus == 1)
            {
                keyInfo.KeyMakeBreak = FlexiKey.KeyGlobal.MakeBreak.KeyBreak;
            }
            keyInfo.KeyDelay = KeyDelay;

            // The first event always opens group 0.
            if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Count == 0)
            {
                myKeyInfo[KeyInfo_CurrentIndex].MacroKeyGruopFlag = 0;
                keyInfo.KeysGroup = 0;
                myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Add(keyInfo);
                return true;
            }

            // Events join the current group while any key pressed in it has no release at or after
            // the group's first event. Example: press Ctrl, press C, release C and release Ctrl
            // all land in group 0, because Ctrl is still held at each check. A later press of V
            // finds Ctrl and C released and opens group 1.
            int currtGroup = myKeyInfo[KeyInfo_CurrentIndex].MacroKeyGruopFlag;
            findGroup = myKeyInfo[KeyInfo_CurrentIndex].MacroKey.FindIndex(_i => _i.KeysGroup.Equals(currtGroup));
            for (int i = findGroup; i < myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Count; i++)
            {
                if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyMake)
                {
                    int findLastIndex = myKeyInfo[KeyInfo_CurrentIndex].MacroKey.FindLastIndex(_i => _i.KeyCode.Equals(myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyCode) && _i.KeyMakeBreak.Equals(FlexiKey.KeyGlobal.MakeBreak.KeyBreak));
                    // The last release of this key is found in the whole macro. A position at or
                    // before the group's first event counts as not yet released inside this group.
                    if (findLastIndex == -1 || findLastIndex <= findGroup)
                    {
                        keyInfo.KeysGroup = currtGroup;
                        myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Add(keyInfo);
                        myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.keypress;
                        return true;
                    }
                }
            }
            // Every key pressed in the current group has been released, so this event opens the
            // next group. ActionType is set above only on the joining path, and Update_Keyinfo
            // settles it when recording stops.
            myKeyInfo[KeyInfo_CurrentIndex].MacroKeyGruopFlag = myKeyInfo[KeyInfo_CurrentIndex].MacroKeyGruopFlag + 1;
            keyInfo.KeysGroup = myKeyInfo[KeyInfo_CurrentIndex].MacroKeyGruopFlag;

            myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Add(keyInfo);
        }
        return true;
    }

    /// <summary>
    /// Express Key的數目限制
    /// </summary>
    /// <param name="KeyStatus"></param>
    /// <returns></returns>
    private bool CheckExpressLimit(int KeyStatus)
    {

        // At most 32 events in all. After the cap every further event is rejected, and the
        // counters stay where they are.
        if (key_sum >= 32)
        {
            return false;
        }

        // At most MAX_KEY_NUM (16) presses. A 17th press is rejected, while releases are still
        // accepted until the 32-event cap.
        if (key_make_num >= MAX_KEY_NUM && KeyStatus.Equals(0))
        {
            return false;
        }

        if (KeyStatus.Equals(0))
        {
            key_make_num++;
        }

        key_sum++;

        return true;
    }

    /// <summary>
    /// 確認是否符合合法字串 
    /// </summary>
    /// <param name="textMacro"></param>
    /// <param name="KeyCode"></param>
    /// <param name="KeyStatus"></param>
    /// <param name="KeyDelay"></param>
    /// <param name="KeyDisplay"></param>
    /// <returns></returns>
    private List<FlexiKey.MacrokeyContent> CheckTextMacroKey(List<FlexiKey.MacrokeyContent> textMacro, int KeyCode, int KeyStatus, int KeyDelay, string KeyDisplay)
    {
        // 新增一個keyinfo	
        CC.FlexiKey.MacrokeyContent keyInfo = new FlexiKey.MacrokeyContent();
        // Builds a start or send combination from hook events. The first event is always kept, as
        // is any event for the same key as the first. A second key is kept only when the first key
        // is one of the six listed codes. A third event needs the second key's code, and a fourth
        // needs it too while the second and third codes differ. Other events are dropped, but the
        // completion check still runs.
        keyInfo.KeyCode = KeyCode;
        keyInfo.KeyDelay = KeyDelay;
        keyInfo.KeyDisplay = KeyDisplay;

        if (KeyStatus == 0)
        {
            keyInfo.KeyMakeBreak = FlexiKey.KeyGlobal.MakeBreak.KeyMake;
        }
        else
        {
            keyInfo.KeyMakeBreak = FlexiKey.KeyGlobal.MakeBreak.KeyBreak;
        }

        // 加入總list
        if (textMacro.Count == 0)
        {
            textMacro.Add(keyInfo);
        }
        else if (textMacro[0].KeyCode == keyInfo.KeyCode)
        {
            textMacro.Add(keyInfo);
        }
        else if ((textMacro[0].KeyCode == 42 || textMacro[0].KeyCode == 54 || textMacro[0].KeyCode == 56 || textMacro[0].KeyCode == 57400 || textMacro[0].KeyCode == 29 || textMacro[0].KeyCode == 57373) && textMacro.Count == 1) // 57373: Windows key
        {
            // Example: the first key is 42 and another key's press arrives with one entry stored,
            // so it becomes the second entry. Its release is then accepted by the count-2 rule,
            // and the release of 42 by the same-as-first rule.
            textMacro.Add(keyInfo);
        }
        else if (textMacro.Count == 2 && textMacro[1].KeyCode == keyInfo.KeyCode)
        {
            // With two entries stored, only an event for the second key is added, normally its
            // release.
            textMacro.Add(keyInfo);
        }
        else if (textMacro.Count == 3 && textMacro[1].KeyCode == keyInfo.KeyCode)
        {
            // With three entries, an event for the second key is added only when the second and
            // third differ in code.
            if (textMacro[1].KeyCode != textMacro[2].KeyCode)
            {
                textMacro.Add(keyInfo);
            }
        }

        // 檢查是否有key make break相等,代表已完成hook key
        bool auto_check_OK = false;
        // A press never completes the combination. A release completes it only when every pressed
        // key in the list also has a release in it.
        if (keyInfo.KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyBreak)
        {
            for (int i = 0; i < textMacro.Count; i++)
            {
                if (textMacro[i].KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyMake &
                    textMacro.FindLastIndex(_i => _i.KeyCode.Equals(textMacro[i].KeyCode) &&
                        _i.KeyMakeBreak.Equals(FlexiKey.KeyGlobal.MakeBreak.KeyBreak)) == -1)
                {
                    // Some key is still held, so recording goes on.
                    auto_check_OK = true;
                    break;
                }
            }
        }
        else
        {
            auto_check_OK = true;
        }

        // 顯示使用者輸入keycode
        if (auto_check_OK == false)
        {
            // Completion: the display names of the presses are joined with spaces for the start or
            // send text, for example "X Y".
            string str = "";
            foreach (FlexiKey.MacrokeyContent item in textMacro)
            {
                if (item.KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyMake)
                {
                    if (str == "")
                    {
                        str = item.KeyDisplay;
                    }
                    else
                    {
                        str = str + " " + item.KeyDisplay;
                    }
                }
            }
            System.Console.WriteLine("str=" + str);
            if (CB_ExpressText.IsChecked == true)
            {
                if (CB_ExpressText_Send.IsChecked == true)
                {
                    T_ExpressText_send.Text = str;
                }
                if (CB_ExpressText_Start.IsChecked == true)
                {
                    T_ExpressText_start.Text = str;
                }
                // Unchecking in code raises no Click, so recording ends here without starting a
                // new one. The hook is turned off next.
                CB_ExpressText_Start.IsChecked = false;
                CB_ExpressText_Send.IsChecked = false;

                // Check_ExpressText_status saves the text action once start key, send key and
                // content are all filled.
                myKB_Hook.Enable = false;
                Check_ExpressText_status();
            }
        }
        return textMacro;
    }
    #endregion

    /// <summary>
    /// UI control
    /// </summary>
    #region UI control

    /// <summary>
    /// Stop hook function - UI initialized
    /// </summary>
    private void Stop_HookFunction()
    {
        // ExpressKey init
        if (CB_ExpressKey_Start.IsChecked == true)
        {
            // A key-macro recording still running is discarded. The partial macro is cleared, the
            // express box unchecked, and the key saved, which with no action box checked gives
            // none.
            CB_ExpressKey_Start.IsChecked = false;
            CB_Express.IsChecked = false;
            BackUp_group = -1;
            listBox_ExpressKey.IsHitTestVisible = false;
            list_KeyGroups.Clear();
            listBox_ExpressKey.Items.Clear();
            // Data is touched only when a key is selected, while the UI is reset either way.
            if (KeyInfo_CurrentIndex != -1)
            {
                myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Clear();
                Update_Keyinfo();
            }
            Update_UI_ExpressKey_RecordStop();
        }
        // ExpressText init
        if (CB_ExpressText.IsChecked == true)
        {
            // Clean UI
            if (CB_ExpressText_Start.IsChecked == true || CB_ExpressText_Send.IsChecked == true)
            {
                // A text-key recording in progress wipes the start keys, send keys and content of
                // the current key, not just the part being recorded.
                CB_ExpressText_Start.IsChecked = false;
                CB_ExpressText_Send.IsChecked = false;
                T_ExpressText_send.Text = "";
                T_ExpressText_start.Text = "";
                TB_ExpressText_content.Text = "";

                // The text box stays checked, so the save finds empty data and sets none.
                if (KeyInfo_CurrentIndex != -1)
                {
                    myKeyInfo[KeyInfo_CurrentIndex].StartKey.Clear();
                    myKeyInfo[KeyInfo_CurrentIndex].SendKey.Clear();
                    myKeyInfo[KeyInfo_CurrentIndex].TextContent = "";
                    Update_Keyinfo();
                }
            }
            // Runs whenever the text box is checked, even with no recording in progress, so the
            // hook ends up off and the panel unlocked.
            Update_UI_ExpressText_RecordStop();
        }
    }
#endregion
    #endregion


    #region Statistics

    /// <summary>
    /// 統計計時
    /// </summary>
    private void Statistics_timer_Tick(object sender, EventArgs e)
    {
        // Advances once per tick. Seconds roll into minutes at 60 and minutes into hours at 60.
        sta_sec++;
        if (sta_sec >= 60)
        {
            sta_time_m += 1;
            sta_sec = 0;
        }
        if (sta_time_m >= 60)
        {
            sta_time_h += 1;
            sta_time_m = 0;
        }
        // Shows h:mm:ss with hours unpadded. For example, 3725 ticks show 1:02:05. DispatcherTimer
        // ticks on the UI thread, so the TextBlock can be set directly.
        T_statistics_time.Text = sta_time_h.ToString() + ":" + sta_time_m.ToString().PadLeft(2, '0') + ":" + sta_sec.ToString().PadLeft(2, '0');
    }

    /// <summary>
    /// 開始/停止統計計時 UI設定
    /// </summary>
    private void CB_Statistics_Start_Click(object sender, RoutedEventArgs e)
    {
        // Starting or stopping a statistics run follows the checkbox state after the click.
        CB_Statistics_Start.Focusable = false;
        // ｔｉｍｅｒ之啟動與否控管
        if (CB_Statistics_Start.IsChecked == true)
        {
            // Checked starts a run and unchecked stops it and reads the log.
            Start_Statistics_Function(true);
        }
        else
        {
            Start_Statistics_Function(false);
        }
    }

    private void Start_Statistics_Function(bool bStart)
    {
        // Start resets colors and tooltips, tells the driver to begin counting, starts the clock
        // and locks the keyboard so keys cannot be marked during the run.
        if (bStart)
        {
            grid_statistics_time.Visibility = Visibility.Visible;
            Reset_Statistics_Color_UI();
            FlexiKey.Set2Driver.StartKbSta();
            statistics_timer.Start();
            grid_Keyboard.IsEnabled = false;
            return;
        }

        // 重設UI狀態
        CB_Statistics_Start.IsChecked = false;
        // Stopping also runs from UpdateUI_KB_Mouse_Status and Close_UI when no run is active. It
        // then only resets the clock and controls and asks the driver to stop. Setting IsChecked
        // in code raises no Click, so this does not recurse.
        grid_Keyboard.IsEnabled = true;

        statistics_timer.Stop();
        T_statistics_time.Text = "0:00:00";
        sta_sec = 0;
        sta_time_m = 0;
        sta_time_h = 0;
        grid_statistics_time.Visibility = Visibility.Hidden;
        // The previous log is dropped before the driver is asked to stop, so a failed stop leaves
        // an empty log.
        sta.Clear();

        // Only a successful stop reads the log. Otherwise the keys keep their current look.
        if (FlexiKey.Set2Driver.StopKbSta())
        {
            sta = FlexiKey.Set2Driver.GetKbStaLog();
            // An empty log leaves the keyboard locked and uncolored, so there is nothing to mark.
            if (sta.Count == 0)
            {
                grid_Keyboard.IsEnabled = false;
                Reset_Statistics_Color_UI();
                return;
            }
            Update_Statistics_Color_UI(sta);
        }
    }

    /// <summary>
    /// Reset Keyboard UI on Statistics
    /// </summary>
    private void Reset_Statistics_Color_UI()
    {
        // Resets every child of canvas_kb. Each key is unchecked, gets a transparent background
        // and loses its tooltip. The click handler and Quick_Disable_Function skip keys with no
        // tooltip.
        grid_statistics_time.Visibility = Visibility.Visible;
        T_statistics_time.Text = "0:00:00";
        grid_qick_disable.Visibility = Visibility.Hidden;
        foreach (CheckBox cb in canvas_kb.Children)
        {
            cb.IsChecked = false;
            // 255 is not a defined level, so Statistics_color returns a transparent brush.
            cb.Background = Statistics_color(255);
            cb.ToolTip = null;
        }
    }

    /// <summary>
    /// Update Keyboard UI on Statistics
    /// </summary>
    private void Update_Statistics_Color_UI(List<FlexiKey.KbStaClass> KBsta)
    {
        // Paints every CB_keyCode_ key first with level 0 and "0 time". Keys in the log then get
        // their driver level color and count, and each level present enables its quick-disable
        // box. DIS0 is enabled if any key stayed at zero.
        grid_qick_disable.Visibility = Visibility.Visible;
        CB_Quick_DIS0.IsEnabled = false;
        CB_Quick_DIS4.IsEnabled = false;
        CB_Quick_DIS8.IsEnabled = false;
        CB_Quick_DIS12.IsEnabled = false;
        CB_Quick_DIS16.IsEnabled = false;
        CB_Quick_DIS20.IsEnabled = false;

        foreach (CheckBox cb in canvas_kb.Children)
        {
            if (!cb.Name.Contains("CB_keyCode_"))
            {
                continue;
            }

            // Keys named checkBox_key_ are skipped, so they keep no tooltip and stay out of
            // counting and quick disable.
            cb.Background = Statistics_color(0);
            cb.ToolTip = "0" + " time";
        }

        // Each log entry colors every checkbox whose name matches its KeyCode in any of the four
        // name forms. For example, code 41 matches CB_keyCode_41, CB_keyCode_JP_41,
        // CB_keyCode_UK_41 and CB_keyCode_BR_41.
        for (int i = 0; i < KBsta.Count; i++)
        {
            int keycount = (int)(KBsta[i].KeyCount);
            int value = (int)(KBsta[i].StaLevel);
            string find_name = "CB_keyCode_" + KBsta[i].KeyCode.ToString();
            string find_JP_name = "CB_keyCode_JP_" + KBsta[i].KeyCode.ToString();
            string find_UK_name = "CB_keyCode_UK_" + KBsta[i].KeyCode.ToString();
            string find_BR_name = "CB_keyCode_BR_" + KBsta[i].KeyCode.ToString();
            foreach (CheckBox cb in canvas_kb.Children)
            {
                if (!cb.Name.Contains("CB_keyCode_"))
                {
                    continue;
                }
                // The color comes from the driver's StaLevel, while the tooltip holds the raw
                // KeyCount.
                if (cb.Name == find_name || cb.Name == find_JP_name || cb.Name == find_UK_name || cb.Name == find_BR_name)
                {
                    cb.Background = Statistics_color(value);
                    cb.ToolTip = keycount.ToString() + " time";
                    // Quick Disable
                    switch (value)
                    {
                        case 1:
                            CB_Quick_DIS4.IsEnabled = true;
                            break;
                        case 2:
                            CB_Quick_DIS8.IsEnabled = true;
                            break;
                        case 3:
                            CB_Quick_DIS12.IsEnabled = true;
                            break;
                        case 4:
                            CB_Quick_DIS16.IsEnabled = true;
                            break;
                        case 5:
                            CB_Quick_DIS20.IsEnabled = true;
                            break;
                    }
                }
            }
        }

        // Only one unpressed key is needed to enable DIS0, so the loop returns at the first one
        // found.
        foreach (CheckBox cb in canvas_kb.Children)
        {
            if (cb.ToolTip == null)
            {
                continue;
            }
            // Keys still showing the initial "0 time" were absent from the log.
            if (string.Compare(cb.ToolTip.ToString(), "0" + " time") == 0)
            {
                CB_Quick_DIS0.IsEnabled = true;
                return;
            }
        }
    }

    /// <summary>
    /// BRUSH-Statistics status
    /// </summary>
    /// <param name="level"></param>
    /// <returns></returns>
    private System.Windows.Media.Brush Statistics_color(int level)
    {
        // Levels 0 to 5 are the press-count colors. Level 6 marks a key for disabling and matches
        // the disable border from ActionType_color.
        byte R = 0, G = 0, B = 0;
        if (level == 0)
        {
            R = 0;
            G = 99;
            B = 105;
        }
        else if (level == 1)
        {
            R = 0;
            G = 197;
            B = 216;
        }
        else if (level == 2)
        {
            R = 0;
            G = 99;
            B = 165;
        }
        else if (level == 3)
        {
            R = 2;
            G = 31;
            B = 133;
        }
        else if (level == 4)
        {
            R = 28;
            G = 9;
            B = 90;
        }
        else if (level == 5)
        {
            R = 73;
            G = 1;
            B = 129;
        }
        else if (level == 6)
        {
            // BTN_SAVE_Statistics_Click finds marked keys by exactly these RGB values.
            R = 73;
            G = 71;
            B = 92;
        }
        else
        {
            // Any other level, such as 255 used by the reset, gives a transparent brush.
            return new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(0, R, G, B));
        }
        return new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, R, G, B));
    }

    /// <summary>
    /// Quick Disable
    /// </summary>
    private void CB_Quick_DIS0_Click(object sender, RoutedEventArgs e)
    {
        // Each quick box covers one count level: DIS0 level 0, DIS4 level 1, DIS8 level 2, DIS12
        // level 3, DIS16 level 4 and DIS20 level 5. Checking marks all keys of that level, and
        // unchecking restores their level color.
        if (CB_Quick_DIS0.IsChecked == true)
        {
            Quick_Disable_Function(true, 0);
        }
        else
        {
            Quick_Disable_Function(false, 0);
        }
    }

    private void CB_Quick_DIS4_Click(object sender, RoutedEventArgs e)
    {
        if (CB_Quick_DIS4.IsChecked == true)
        {
            Quick_Disable_Function(true, 1);
        }
        else
        {
            Quick_Disable_Function(false, 1);
        }
    }

    private void CB_Quick_DIS8_Click(object sender, RoutedEventArgs e)
    {
        if (CB_Quick_DIS8.IsChecked == true)
        {
            Quick_Disable_Function(true, 2);
        }
        else
        {
            Quick_Disable_Function(false, 2);
        }
    }

    private void CB_Quick_DIS12_Click(object sender, RoutedEventArgs e)
    {
        if (CB_Quick_DIS12.IsChecked == true)
        {
            Quick_Disable_Function(true, 3);
        }
        else
        {
            Quick_Disable_Function(false, 3);
        }
    }

    private void CB_Quick_DIS16_Click(object sender, RoutedEventArgs e)
    {
        if (CB_Quick_DIS16.IsChecked == true)
        {
            Quick_Disable_Function(true, 4);
        }
        else
        {
            Quick_Disable_Function(false, 4);
        }
    }
    private void CB_Quick_DIS20_Click(object sender, RoutedEventArgs e)
    {
        if (CB_Quick_DIS20.IsChecked == true)
        {
            Quick_Disable_Function(true, 5);
        }
        else
        {
            Quick_Disable_Function(false, 5);
        }
    }

    private void Quick_Disable_Function(bool bDisable, int Disable_level)
    {
        // Only colors change here. Keys become disable actions when BTN_SAVE_Statistics_Click
        // runs.
        BTN_SAVE_Statistics.IsEnabled = true;
        BTN_Restore_statistics.Visibility = Visibility.Visible;
        foreach (CheckBox cb in canvas_kb.Children)
        {
            // Unchecks every key, including single keys marked by clicking. Their color stays, so
            // they remain marked for saving.
            cb.IsChecked = false;
            if (cb.Name.Contains("CB_keyCode_"))
            {
                if (cb.ToolTip != null)
                {
                    string statistics_times = cb.ToolTip.ToString();
                    // Level is recomputed from the tooltip count with the same thresholds as
                    // CB_MacroKB_roup_Click, not taken from the driver's StaLevel. For example,
                    // "13 time" is level 4.
                    int access_statistics_time = System.Convert.ToInt16(statistics_times.Remove(statistics_times.Count() - 4, 4)); // remove word "time"
                    if (access_statistics_time == 0)
                    {
                        access_statistics_time = 0;
                    }
                    else if (access_statistics_time > 0 && access_statistics_time <= 4)
                    {
                        access_statistics_time = 1;
                    }
                    else if (access_statistics_time > 4 && access_statistics_time <= 8)
                    {
                        access_statistics_time = 2;
                    }
                    else if (access_statistics_time > 8 && access_statistics_time <= 12)
                    {
                        access_statistics_time = 3;
                    }
                    else if (access_statistics_time > 12 && access_statistics_time <= MAX_KEY_NUM)
                    {
                        access_statistics_time = 4;
                    }
                    else if (access_statistics_time > MAX_KEY_NUM)
                    {
                        access_statistics_time = 5;
                    }

                    // Only keys whose count falls in the chosen level change color: mark color
                    // when checking, level color when unchecking.
                    if (access_statistics_time == Disable_level)
                    {
                        if (bDisable)
                        {
                            cb.Background = Statistics_color(6); //change color;
                        }
                        else
                        {
                            cb.Background = Statistics_color(Disable_level);
                        }
                    }
                }
            }
        }
    }

    private void BTN_SAVE_Statistics_Click(object sender, RoutedEventArgs e)
    {
        // Every key whose background is the level-6 color becomes a disable action in the editor,
        // gets the disable border, and the profile is saved once.
        BTN_SAVE_Statistics.IsEnabled = false;
        BTN_Restore_statistics.Visibility = Visibility.Hidden;
        foreach (CheckBox cb in canvas_kb.Children)
        {
            // Assumes every key background is a SolidColorBrush, as set by Statistics_color.
            SolidColorBrush brush = (SolidColorBrush)cb.Background;
            System.Windows.Media.Color color = brush.Color;
            // RGB 73, 71, 92 is the level-6 mark color.
            if (color.R == 73 && color.G == 71 && color.B == 92)
            {
                Save_Statistics_KeyInfo(cb.Name);
                cb.BorderBrush = ActionType_color(FlexiKey.KeyGlobal.KeyActionType.disable);
            }
        }

       // With the keyboard disabled, moving the slider to 1 enables it, and the slider handler
       // does the save. Otherwise the save happens directly. In both cases the driver is
       // reprogrammed with the new disable entries.
       if (SL_FlexiKey_KB_status.Value == 0)
        {
            SL_FlexiKey_KB_status.Value = 1;
        }
        else
        {
            SaveCurrentProfile(iNowIndex, xmlFileName);
        }
        // Repainting from the last log removes the mark colors, while the disable borders set
        // above remain.
        Update_Statistics_Color_UI(sta);
    }

    private void Save_Statistics_KeyInfo(string CheckBoxName)
    {
        // Only CB_keyCode_ keys have entries, so marked checkBox_key_ keys are skipped.
        int index = myKeyInfo.FindIndex(key => key.CheckBoxName.Equals(CheckBoxName));
        if (index == -1)
        {
            return;
        }
        // Only the type changes. Any macro, text or app data stored for the key stays in the
        // entry.
        myKeyInfo[index].ActionType = FlexiKey.KeyGlobal.KeyActionType.disable;
    }

    private void BTN_Restore_statistics_Click(object sender, RoutedEventArgs e)
    {
        // Discards unsaved marks. The quick boxes are unchecked in code, which runs no Click
        // handler, and the keys are repainted from the last log. myKeyInfo is left as it is.
        BTN_SAVE_Statistics.IsEnabled = false;
        BTN_Restore_statistics.Visibility = Visibility.Hidden;
        CB_Quick_DIS0.IsChecked = false;
        CB_Quick_DIS4.IsChecked = false;
        CB_Quick_DIS8.IsChecked = false;
        CB_Quick_DIS12.IsChecked = false;
        CB_Quick_DIS16.IsChecked = false;
        CB_Quick_DIS20.IsChecked = false;

        // Repaints every key from sta, which also removes marks made by clicking single keys.
        Update_Statistics_Color_UI(sta);
    }

       #endregion

    }
}
