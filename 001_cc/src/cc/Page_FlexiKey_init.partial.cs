/*
 * Builds the page and opens and closes it. Init must run once before use: it creates myKeyInfo
 * from the on-screen key checkboxes, the driver and keyboard hook objects, and loads the profile
 * file from a folder under the user's documents folder, creating a default profile and resetting
 * the driver filters when no profile loads. InitOK is set only after loading, so slider handlers
 * raised while loading don't save; then the UI is refreshed, the action editor hidden and
 * translated texts and layout-specific key visibility applied. Open_UI and Close_UI show or hide
 * the page, and closing ends any recording or statistics run.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using Microsoft.Win32;
using System.Windows.Interop;


namespace CC {
    public partial class Page_FlexiKey : UserControl {
        public Page_FlexiKey() {
            InitializeComponent();
        }

        #region Public called function
        public void Open_UI() {
            // Showing the page refreshes the mode UI, which also stops any run and clears the key
            // selection; before Init this refresh does nothing.
            main.Visibility = Visibility.Visible;
            UpdateUI_KB_Mouse_Status();
        }

        /// <summary>
        /// Hides the page, then stops recording and statistics and returns the statistics buttons
        /// and quick-disable boxes to their idle state.
        /// </summary>
        public void Close_UI() {
            main.Visibility = Visibility.Collapsed;
            // Forces a full garbage collection and waits for finalizers on every close, before the
            // hook and statistics run are stopped.
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
            // The stop calls need the objects Init creates, so they are skipped when Init hasn't
            // run.
            if(InitOK) {
                Stop_HookFunction();
                Start_Statistics_Function(false);
            }            
            BTN_SAVE_Statistics.IsEnabled = false;
            BTN_Restore_statistics.Visibility = Visibility.Collapsed;
            // The quick-disable boxes are unchecked from code, which raises no Click, so key
            // colors are left as they are.
            CB_Quick_DIS0.IsChecked = false;
            CB_Quick_DIS4.IsChecked = false;
            CB_Quick_DIS8.IsChecked = false;
            CB_Quick_DIS12.IsChecked = false;
            CB_Quick_DIS16.IsChecked = false;
            CB_Quick_DIS20.IsChecked = false;
        }
        #endregion

        #region Page Init Function
        public void Init() {
            //Driver control instance

            #region kb init


            //flexikey kb status
            string subkey = @"Software\ControlCenter2.0\FlexiKey";
            Microsoft.Win32.RegistryKey regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(subkey);
            // Starts with one entry per CB_keyCode_ key checkbox and one per mouse checkbox, all
            // without action; LoadProfile later resets it and fills it from the selected profile.
            myKeyInfo = Init_KeyInfo(myKeyInfo, FlexiKey.KeyGlobal.DeviceType.none);
            setkb = new FlexiKey.Set2Driver();
            //keyboard Hook instance
            myKB_Hook = new Test1.Class1();
            // The table is stored on KeyGlobal for Add_KeyList_To_KeyInfo, which turns scan codes
            // into display names with it.
            FlexiKey.KeyGlobal.hookKeysTable = new FlexiKey.HookKeysTable();
            // The handlers are attached here, so a second Init call would attach them again and
            // each key event or timer tick would then be handled twice.
            myKB_Hook.KeyPress += MyKB_Hook_KeyPress;
            //define statistics_timer
            statistics_timer.Tick += Statistics_timer_Tick;

            #endregion

            #region Profile init
            //init xml define
            string FileConfigPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal) + @"\ComboKey";
            // The folder under the documents folder is created when missing, and xmlFileName
            // becomes the full path that every later save uses.
            if (!Directory.Exists(FileConfigPath)) Directory.CreateDirectory(FileConfigPath);
            xmlFileName = FileConfigPath + @"\" + xmlFileName;
            _profileInfo = new List<FlexiKey.ProfileInfo>();
            // With no usable profile file, AddProfile creates one empty profile; the list is
            // empty, so nothing is saved first, and iNowIndex is already 0, so its selection
            // change loads nothing. The driver then gets clean and disable filters for keyboard
            // and mouse, and the registry flags are set to 0 to match.
            if (false == LoadXml(xmlFileName)) {
                AddProfile(); //add 預設選項
                //init device single 
                setkb.SetKbCleanFilter();
                setkb.SetKbDisableFilter();
                setkb.SetMouseCleanFilter();
                setkb.SetMouseDisableFilter();
                Global.RW_REG.FlexiKey_KB_Enable = 0;
                Global.RW_REG.FlexiKey_Mouse_Enable = 0;
            } else {
                // Finds the profile stored as selected; its enable flags are overridden by the
                // registry values. Without a flagged profile the registry is not applied.
                int index = _profileInfo.FindIndex(delegate (FlexiKey.ProfileInfo _data) {
                    return _data.IsSelected.Equals(true);
                });


                if (-1 != index) {
                    //load flexikey kb status
                    if (Global.RW_REG.FlexiKey_KB_Enable == 1) {
                        _profileInfo[index].IsKbEnable = true;
                        // The slider handlers return early here because InitOK is still false;
                        // checking the radio button runs its Checked handler, which writes the
                        // same slider value.
                        SL_FlexiKey_KB_status.Value = 1.0;
                        RBTN_KBStatus_Enable.IsChecked = true;
                    } else {
                        _profileInfo[index].IsKbEnable = false;
                        SL_FlexiKey_KB_status.Value = 0;
                        RBTN_KBStatus_disable.IsChecked = true;
                    }
                    if (Global.RW_REG.FlexiKey_Mouse_Enable == 1) {
                        _profileInfo[index].IsMouseEnable = true;
                        SL_FlexiKey_Mouse_status.Value = 1.0;
                        RBTN_MouseStatus_Enable.IsChecked = true;
                    } else {
                        _profileInfo[index].IsMouseEnable = false;
                        SL_FlexiKey_Mouse_status.Value = 0;
                        RBTN_MouseStatus_disable.IsChecked = true;
                    }
                }
                // Shows the profiles and loads the flagged one into myKeyInfo; that load saves the
                // file and reapplies the driver through SaveCurrentProfile.
                Update_Profile_List();
            }

            #endregion           
            // Set before the refresh, which does nothing while InitOK is false.
            InitOK = true;
            UpdateUI_KB_Mouse_Status();
            Hidden_Action_UI();
            LoadMultiLang();
            LoadKeyboardMultiLang();
        }

        /// <summary>
        /// Fills control texts from Global.MultiLang by key. Several controls copy another
        /// control's translated content instead of looking it up, so a source line must run before
        /// its copies; for example CB_Express1 copies CB_Express. The two warning strings used by
        /// AddProfile and DeleteProfile replace their defaults here, while the default profile name
        /// prefix is not translated.
        /// </summary>
        private void LoadMultiLang() {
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
            // These copies read the contents set just above, so they must stay after them.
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
            T_KeyAction.Text = Global.MultiLang.Translation("_Action");
            // The delay label gets a fixed " (mS)" unit suffix after its translation.
            T_KeyDelayTime.Text = Global.MultiLang.Translation("_DelayTime") + " (mS)";
            CB_ExpressKey_EnableTime.Content = Global.MultiLang.Translation("_EnableDelayTime");
            BTN_Restore_expresss.Content = Global.MultiLang.Translation("_Restore");
            BTN_launch_browse.Content = Global.MultiLang.Translation("_Browse");
            BTN_Restore_launch.Content = BTN_Restore_expresss.Content;
            // The text record buttons share the express key record button's text, and the restore
            // buttons below share BTN_Restore_expresss's content.
            CB_ExpressText_Start.Content = CB_ExpressKey_Start.Content;

            T_startKey.Text = Global.MultiLang.Translation("_StartKey");
            T_TextContent.Text = Global.MultiLang.Translation("_TextContent");
            BTN_SAVE_ExpressText.Content = Global.MultiLang.Translation("_Save");
            T_SendKey.Text = Global.MultiLang.Translation("_SendKey");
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
            // From here on AddProfile and DeleteProfile show the translated warnings; before this
            // call they use the defaults.
            _strLastOneProfile = Global.MultiLang.Translation("_LastOneProfile");
            _strProfileLimitNotice = Global.MultiLang.Translation("_MsgMaxProfiles");
            BTN_profile_delete.ToolTip = Global.MultiLang.Translation("_Delete");
            BTN_profile_add.ToolTip = Global.MultiLang.Translation("_Add");
            BTN_profile_import.ToolTip = Global.MultiLang.Translation("_Import");
            BTN_profile_export.ToolTip = Global.MultiLang.Translation("_Export");            
        }
        private void LoadKeyboardMultiLang() {
            // The on-screen keyboard holds key checkboxes for several layouts, named plainly or
            // with UK_, JP_ or BR_ in the name. For the layout in Global.Flexikey_LED_Language the
            // listed checkboxes are collapsed; a value that matches no case leaves every key
            // visible. Collapsed keys keep their myKeyInfo entries, since Init_KeyInfo goes
            // through every child of canvas_kb regardless of visibility.
            switch (Global.Flexikey_LED_Language) {
                // The uk case collapses the listed UK_ keys, every listed BR_ and JP_ key, and
                // plain key 86.
                case (int)Function.LEDLanguage.uk:
                    checkBox_key_UK_42.Visibility = Visibility.Collapsed;
                    CB_keyCode_UK_43.Visibility = Visibility.Collapsed;
                    CB_keyCode_UK_28.Visibility = Visibility.Collapsed;
                    CB_keyCode_UK_40.Visibility = Visibility.Collapsed;
                    CB_keyCode_UK_41.Visibility = Visibility.Collapsed;

                    CB_keyCode_BR_28.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_39.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_40.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_43.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_27.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_26.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_51.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_52.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_53.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_115.Visibility = Visibility.Collapsed;
                    checkBox_key_BR_42.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_41.Visibility = Visibility.Collapsed;

                    CB_keyCode_86.Visibility = Visibility.Collapsed;

                    CB_keyCode_JP_41.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_14.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_125.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_12.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_13.Visibility = Visibility.Collapsed;
                    checkBox_key_JP_54.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_115.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_123.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_121.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_112.Visibility = Visibility.Collapsed;
                    checkBox_key_JP_57373.Visibility = Visibility.Collapsed;
                    checkBox_key_JP_57437.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_57.Visibility = Visibility.Collapsed;
                    checkBox_key_JP_57400.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_43.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_26.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_27.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_39.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_40.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_28.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_51.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_52.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_53.Visibility = Visibility.Collapsed;
                    checkBox_key_JP_42.Visibility = Visibility.Collapsed;
                    break;
                case (int)Function.LEDLanguage.France:
                    // France also changes the display name of checkBox_key_57400, which
                    // Show_Action_UI reads from the Tag, and collapses five plain keys along with
                    // the JP_ and BR_ sets.
                    checkBox_key_57400.Tag = "Alt Gr";
                    CB_keyCode_41.Visibility = Visibility.Collapsed;
                    checkBox_key_42.Visibility = Visibility.Collapsed;
                    CB_keyCode_28.Visibility = Visibility.Collapsed;
                    CB_keyCode_43.Visibility = Visibility.Collapsed;
                    CB_keyCode_40.Visibility = Visibility.Collapsed;

                    CB_keyCode_JP_41.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_14.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_125.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_12.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_13.Visibility = Visibility.Collapsed;
                    checkBox_key_JP_54.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_115.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_123.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_121.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_112.Visibility = Visibility.Collapsed;
                    checkBox_key_JP_57373.Visibility = Visibility.Collapsed;
                    checkBox_key_JP_57437.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_57.Visibility = Visibility.Collapsed;
                    checkBox_key_JP_57400.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_43.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_26.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_27.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_39.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_40.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_28.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_51.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_52.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_53.Visibility = Visibility.Collapsed;
                    checkBox_key_JP_42.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_39.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_40.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_43.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_27.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_26.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_51.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_52.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_53.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_115.Visibility = Visibility.Collapsed;
                    checkBox_key_BR_42.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_41.Visibility = Visibility.Collapsed;
                    break;
                case (int)Function.LEDLanguage.German:
                    // German collapses a larger set of plain keys together with the listed UK_ and
                    // BR_ keys.
                    CB_keyCode_12.Visibility = Visibility.Collapsed;
                    CB_keyCode_13.Visibility = Visibility.Collapsed;
                    CB_keyCode_26.Visibility = Visibility.Collapsed;
                    CB_keyCode_27.Visibility = Visibility.Collapsed;
                    CB_keyCode_39.Visibility = Visibility.Collapsed;
                    CB_keyCode_40.Visibility = Visibility.Collapsed;
                    checkBox_key_57400.Visibility = Visibility.Collapsed;
                    checkBox_key_57437.Visibility = Visibility.Collapsed;
                    CB_keyCode_28.Visibility = Visibility.Collapsed;
                    CB_keyCode_57.Visibility = Visibility.Collapsed;
                    checkBox_key_57373.Visibility = Visibility.Collapsed;
                    CB_keyCode_14.Visibility = Visibility.Collapsed;
                    checkBox_key_54.Visibility = Visibility.Collapsed;
                    CB_keyCode_43.Visibility = Visibility.Collapsed;
                    CB_keyCode_41.Visibility = Visibility.Collapsed;
                    checkBox_key_42.Visibility = Visibility.Collapsed;
                    CB_keyCode_51.Visibility = Visibility.Collapsed;
                    CB_keyCode_52.Visibility = Visibility.Collapsed;
                    CB_keyCode_53.Visibility = Visibility.Collapsed;
                    CB_keyCode_86.Visibility = Visibility.Collapsed;
                    CB_keyCode_UK_41.Visibility = Visibility.Collapsed;
                    checkBox_key_UK_42.Visibility = Visibility.Collapsed;
                    CB_keyCode_UK_43.Visibility = Visibility.Collapsed;
                    CB_keyCode_UK_40.Visibility = Visibility.Collapsed;
                    CB_keyCode_UK_28.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_28.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_39.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_40.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_43.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_27.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_26.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_51.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_52.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_53.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_115.Visibility = Visibility.Collapsed;
                    checkBox_key_BR_42.Visibility = Visibility.Collapsed;
                    CB_keyCode_BR_41.Visibility = Visibility.Collapsed;
                    break;
                case (int)Function.LEDLanguage.Italian:
                    // Italian changes two keys' display names through their Tags and collapses the
                    // listed plain, UK_ and JP_ keys.
                    CB_keyCode_58.Tag = "Flxa";
                    checkBox_key_57400.Tag = "Alt Gr";

                    CB_keyCode_26.Visibility = Visibility.Collapsed;
                    CB_keyCode_27.Visibility = Visibility.Collapsed;
                    CB_keyCode_39.Visibility = Visibility.Collapsed;
                    CB_keyCode_40.Visibility = Visibility.Collapsed;
                    CB_keyCode_51.Visibility = Visibility.Collapsed;
                    CB_keyCode_52.Visibility = Visibility.Collapsed;
                    CB_keyCode_53.Visibility = Visibility.Collapsed;
                    checkBox_key_42.Visibility = Visibility.Collapsed;
                    CB_keyCode_28.Visibility = Visibility.Collapsed;
                    CB_keyCode_43.Visibility = Visibility.Collapsed;
                    CB_keyCode_41.Visibility = Visibility.Collapsed;
                    checkBox_key_UK_42.Visibility = Visibility.Collapsed;
                    CB_keyCode_UK_43.Visibility = Visibility.Collapsed;
                    CB_keyCode_UK_41.Visibility = Visibility.Collapsed;
                    CB_keyCode_UK_40.Visibility = Visibility.Collapsed;
                    CB_keyCode_UK_28.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_41.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_14.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_125.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_12.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_13.Visibility = Visibility.Collapsed;
                    checkBox_key_JP_54.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_115.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_123.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_121.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_112.Visibility = Visibility.Collapsed;
                    checkBox_key_JP_57373.Visibility = Visibility.Collapsed;
                    checkBox_key_JP_57437.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_57.Visibility = Visibility.Collapsed;
                    checkBox_key_JP_57400.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_43.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_26.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_27.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_39.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_40.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_28.Visibility = Visibility.Collapsed;
                    checkBox_key_JP_42.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_51.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_52.Visibility = Visibility.Collapsed;
                    CB_keyCode_JP_53.Visibility = Visibility.Collapsed;
                    break;
            }
        }



        #endregion
    }
}
