/*
 * Edits the action of the selected key, myKeyInfo[KeyInfo_CurrentIndex], for four kinds: launch an
 * app, replay a recorded key sequence (express key), type a text between a recorded start key and
 * send key (express text), or disable the key. Recording turns on the keyboard hook; each event
 * reaches MyKB_Hook_KeyPress and Add_KeyList_To_KeyInfo, which append make and break entries to
 * MacroKey, StartKey or SendKey depending on which record checkbox is on. During recording the
 * rest of the page is locked, and Stop_HookFunction cancels an unfinished recording and discards
 * its data. Finished edits go through Update_Keyinfo, which sets the ActionType and saves.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Diagnostics;
using Microsoft.Win32;
using System.Windows.Interop;

namespace CC {
    public partial class Page_FlexiKey : UserControl {
        #region KB Function - Disable
        /// <summary>
        /// Launch app event
        /// </summary>
        private void BTN_launch_browse_Click(object sender, RoutedEventArgs e) {
            // Only .exe files can be picked; the chosen path is shown and then stored by
            // Update_Keyinfo from T_AppPath.
            OpenFileDialog openFileDialog = new OpenFileDialog();
            openFileDialog.Title = "app";
            openFileDialog.Filter = "EXE Files (*.exe)|*.exe";
            if (true == openFileDialog.ShowDialog()) {
                Update_LaunchAPP_Icon(openFileDialog.FileName);
                Update_Keyinfo();
            }
        }
        /// <summary>
        /// With null, clears the icon and path and unchecks CB_Launch, returning true. A path that
        /// doesn't exist returns false and leaves the earlier display as it was. Otherwise the
        /// file's associated icon is shown at its own size together with the path. T_AppPath is
        /// what Update_Keyinfo saves as AppPath, so the shown path is the one stored.
        /// </summary>
        private bool Update_LaunchAPP_Icon(string filename) {
            if (null == filename) {
                CB_Launch.IsChecked = false;
                image_AppIcon.Source = null;
                T_AppPath.Text = "";
                return true;
            }

            if (false == System.IO.File.Exists(filename)) return false;

            System.Drawing.Icon myicon = System.Drawing.Icon.ExtractAssociatedIcon(filename);
            ImageSource appImageSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(
                    myicon.Handle,
                    new Int32Rect(0, 0, myicon.Width, myicon.Height),
                    System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions());

            image_AppIcon.Source = appImageSource;
            T_AppPath.Text = filename;
            return true;
        }
        /// <summary>
        /// Restore all launch app define 
        /// </summary>
        private void BTN_Restore_launch_Click(object sender, RoutedEventArgs e) {
            // Clearing unchecks CB_Launch, so Update_Keyinfo finds no action checked and sets the
            // key to none.
            Update_LaunchAPP_Icon(null);
            Update_Keyinfo();
        }
        /// <summary>
        /// Restore Disable user define
        /// </summary>
        private void BTN_Restore_Disable_Click(object sender, RoutedEventArgs e) {
            // Same pattern for disable: with no action checked, the key's action becomes none and
            // the profile is saved.
            CB_DisableKey.IsChecked = false;
            Update_Keyinfo();
        }

        #endregion
        #region KB Function - Express key


        /// <summary>
        /// Start to recird express key macro
        /// </summary>
        private void CB_ExpressKey_Start_Click(object sender, RoutedEventArgs e) {
            // The counters CheckExpressLimit uses restart on every click. Checking starts a new
            // recording; unchecking stores it through Update_Keyinfo, unlocks the page and redraws
            // the rows from MacroKey.
            key_sum = 0;
            key_make_num = 0;
            if (true == CB_ExpressKey_Start.IsChecked) {
                Update_UI_ExpressKey_RecordStart();
            } else {
                Update_Keyinfo();
                Update_UI_ExpressKey_RecordStop();
                Update_ExpressKey_UI();
            }
        }
        private void Update_UI_ExpressKey_RecordStart() {
            // BackUp_group is -1 so the first recorded key opens a new row. MacroKey is cleared
            // first, so a recording replaces the old sequence rather than extending it.
            BackUp_group = -1;
            listBox_ExpressKey.IsEnabled = false;
            list_KeyGroups.Clear();
            listBox_ExpressKey.Items.Clear();
            myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Clear();
            SP_ActionBTN.IsEnabled = false;
            grid_TB_tooltip.IsEnabled = false;
            grid_mouse.IsEnabled = false;
            SL_FlexiKey_Mouse_status.IsEnabled = false;
            grid_Keyboard.IsEnabled = false;
            SL_FlexiKey_KB_status.IsEnabled = false;
            grid_profile_BTN.IsHitTestVisible = false;
            BTN_Restore_expresss.Visibility = Visibility.Collapsed;
            // Set from code, this raises no Click, so IsKeypressDelay keeps its stored value and
            // Update_ExpressKey_UI sets the box back from it after recording.
            CB_ExpressKey_EnableTime.IsChecked = true; //dfault
            // From here each key event is passed to MyKB_Hook_KeyPress until the stop handler
            // turns the hook off.
            myKB_Hook.Enable = true;
        }
        /// <summary>
        /// Unlocks the page and turns the hook off; CB_ExpressKey_Start itself is left as the user
        /// set it.
        /// </summary>
        private void Update_UI_ExpressKey_RecordStop() {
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
        /// Restore express key define 
        /// </summary>
        private void BTN_Restore_expresss_Click(object sender, RoutedEventArgs e) {
            // Drops the sequence: CB_Express is unchecked and MacroKey emptied, so Update_Keyinfo
            // sets the key's action to none and saves.
            CB_Express.IsChecked = false;            
            //--- other group
            BackUp_group = -1;
            listBox_ExpressKey.IsEnabled = false;
            list_KeyGroups.Clear();
            listBox_ExpressKey.Items.Clear();
            myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Clear();
            Update_Keyinfo();
            BTN_Restore_expresss.Visibility = Visibility.Collapsed;
        }
        /// <summary>
        /// Update express key for new change item
        /// </summary>
        private void Update_ExpressKey_UI() {            
            // Rebuilds the rows from MacroKey; a new row starts whenever an entry's KeysGroup
            // differs from the previous one. The row is fetched back by group number, so groups
            // must be numbered 0, 1, 2 in order. Example: groups 0,0,0,0,1,1 give two rows, the
            // first with four key events and the second with two.
            list_KeyGroups.Clear();
            listBox_ExpressKey.Items.Clear();
            // Rows are emptied even with no key selected, so a stale sequence is never shown.
            if (KeyInfo_CurrentIndex == -1) return;
            int i = myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Count;
            int index = -1;
            bool EnableTime = myKeyInfo[KeyInfo_CurrentIndex].IsKeypressDelay; 
            CB_ExpressKey_EnableTime.IsChecked = EnableTime;
            // Restore only appears when there is something to restore.
            if (i > 0) BTN_Restore_expresss.Visibility = Visibility.Visible;
            else BTN_Restore_expresss.Visibility = Visibility.Collapsed;
            
            for (int k = 0; k < i; k++) {
                bool action = true;
                if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey[k].KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyBreak) action = false;
                if (index != myKeyInfo[KeyInfo_CurrentIndex].MacroKey[k].KeysGroup) {
                    UControl.UserControl_ExpressKey_groups groups = new UControl.UserControl_ExpressKey_groups();
                    groups.AddKey(myKeyInfo[KeyInfo_CurrentIndex].MacroKey[k].KeyDisplay, action, myKeyInfo[KeyInfo_CurrentIndex].MacroKey[k].KeyDelay);
                    groups.BorderBrush = path_sw.Stroke;
                    groups.Enable_DelayTime(EnableTime);
                    index = myKeyInfo[KeyInfo_CurrentIndex].MacroKey[k].KeysGroup;
                    list_KeyGroups.Add(groups);
                    listBox_ExpressKey.Items.Add(list_KeyGroups[index]);

                    groups.BTN_Delete_KeyGroup.Click += BTN_Delete_KeyGroup_Click;
                    groups.KeyDelayTimeChangeEvent += Key_groups_KeyDelayTimeChangeEvent;

                } else {                    
                    list_KeyGroups[index].AddKey(myKeyInfo[KeyInfo_CurrentIndex].MacroKey[k].KeyDisplay, action, myKeyInfo[KeyInfo_CurrentIndex].MacroKey[k].KeyDelay);
                }
            }
        }

        private void Key_groups_KeyDelayTimeChangeEvent(string KeyName, bool action, int delay_time) {
            // Applies a delay edit to the selected row: listBox_ExpressKey_SelectionChanged
            // enables only that row, so its index is the group that changed. Within the group,
            // entries with the same display name and the matching kind get the new delay, where
            // action true means a make and false a break. The change is saved.
            int Index = listBox_ExpressKey.SelectedIndex;                        
            int count = myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Count;
            for (int i = 0; i < count; i++) {
                if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeysGroup == Index) {                    
                    if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyDisplay == KeyName) {
                        if (action) {
                            if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyMake)
                                myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyDelay = delay_time;
                        } else {
                            if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyBreak)
                                myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyDelay = delay_time;
                        }
                    }
                }
            }            
            Update_Keyinfo();
        }
        /// <summary>
        /// Express key delay time option
        /// </summary>
        private void CB_ExpressKey_EnableTime_Click(object sender, RoutedEventArgs e) {            
            // Turns per-key delays on or off for the selected key, saves, and redraws the rows so
            // each shows or hides its delay field.
            if (true == CB_ExpressKey_EnableTime.IsChecked) {
                myKeyInfo[KeyInfo_CurrentIndex].IsKeypressDelay = true;                
            }
            else {                
                myKeyInfo[KeyInfo_CurrentIndex].IsKeypressDelay = false;                
            }
            Update_Keyinfo();
            Update_ExpressKey_UI();
        }
        /// <summary>
        /// Remove key group value and redefine all group index
        /// </summary>
        private void BTN_Delete_KeyGroup_Click(object sender, RoutedEventArgs e) {
            // Removes every entry of the clicked row's group, then renumbers the later groups so
            // the numbers stay contiguous. With groups 0,1,2,3, deleting 1 gives 0,2,3, and then
            // 0,1,2.
            Console.WriteLine("Delete ");
            // Starts from the selected row, then the loop replaces it with the row whose delete
            // button raised the click; -1 remains only when neither is found.
            int index = listBox_ExpressKey.SelectedIndex;
            for (int g = 0; g < list_KeyGroups.Count; g++) {
                if (list_KeyGroups[g].BTN_Delete_KeyGroup == sender) index = g;
            }
            if (-1 == index) return;
            // Stepping i back after RemoveAt makes the loop check the entry that shifted into the
            // freed slot.
            for (int i=0;i< myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Count;i++) {
                if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeysGroup == index) {
                    myKeyInfo[KeyInfo_CurrentIndex].MacroKey.RemoveAt(i);
                    i--;
                } 
            }
            int count = myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Count;
            // Walks entries in order: an entry one above the current number takes that number, and
            // an entry further above advances the number by one and takes it. Since a group's
            // entries sit together, the first entry of each later group advances the number and
            // the rest of that group then fall in the one-above case. Lower groups are left alone.
            for (int i = 0; i < count; i++) {
                int gap = (myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeysGroup - index);
                if (1 == gap) {
                    myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeysGroup = index;
                } else if (1 < gap) {
                    index++;
                    myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeysGroup = index;
                }
            }
            Update_Keyinfo();
            Update_ExpressKey_UI();
        }
        /// <summary>
        /// ListBax selected event
        /// </summary>
        private void listBox_ExpressKey_SelectionChanged(object sender, SelectionChangedEventArgs e) {
            // Only the selected row is enabled for editing; a cleared selection leaves the rows as
            // they are.
            if (-1 == listBox_ExpressKey.SelectedIndex) return;
            int childcount = list_KeyGroups.Count;
            for (int i = 0; i < childcount; i++) {
                list_KeyGroups[i].IsEnabled = false;
            }
            list_KeyGroups[listBox_ExpressKey.SelectedIndex].IsEnabled = true;
        }
        #endregion
        #region KB Function - Express Text
        

        /// <summary>
        /// Start to record text start macro key
        /// </summary>
        private void CB_ExpressText_Start_Click(object sender, RoutedEventArgs e) {
            // Checking clears the start key and turns the hook on; the other text parts and the
            // page stay locked until CheckTextMacroKey completes a key combination and unchecks
            // this box. Unchecking does nothing here.
            if (true == CB_ExpressText_Start.IsChecked) {
                grid_ExpressText_content.IsEnabled = false;
                grid_ExpressText_Send.IsEnabled = false;
                Update_UI_ExpressText_RecordStart();
                T_ExpressText_start.Text = "";
                myKeyInfo[KeyInfo_CurrentIndex].StartKey.Clear();
                myKB_Hook.Enable = true;
            }
        }

        /// <summary>
        /// Save text content and activity saven buttion 
        /// </summary>
        private void TB_ExpressText_content_KeyUp(object sender, System.Windows.Input.KeyEventArgs e) {
            // Any key release in the text box locks the start and send parts and the page until
            // the text is saved; Save is enabled only while the text is not empty.
            grid_ExpressText_Start.IsEnabled = false;
            grid_ExpressText_Send.IsEnabled = false;
            Update_UI_ExpressText_RecordStart();
            if (TB_ExpressText_content.Text != "") BTN_SAVE_ExpressText.IsEnabled = true;
            else BTN_SAVE_ExpressText.IsEnabled = false;
        }
        /// <summary>
        /// Save text content from button
        /// </summary>
        private void BTN_SAVE_ExpressText_Click(object sender, RoutedEventArgs e) {
            // Stores the text, then Check_ExpressText_status decides whether the key's text action
            // is complete.
            myKeyInfo[KeyInfo_CurrentIndex].TextContent = TB_ExpressText_content.Text;
            BTN_SAVE_ExpressText.IsEnabled = false;
            grid_ExpressText_Start.IsEnabled = true;
            grid_ExpressText_Send.IsEnabled = true;
            Check_ExpressText_status();
        }
        /// <summary>
        /// Start to record text end macro key
        /// </summary>
        private void CB_ExpressText_Send_Click(object sender, RoutedEventArgs e) {
            // Same as the start key, for the send key list.
            if (true == CB_ExpressText_Send.IsChecked) {
                grid_ExpressText_Start.IsEnabled = false;                
                grid_ExpressText_content.IsEnabled = false;
                Update_UI_ExpressText_RecordStart();
                T_ExpressText_send.Text = "";
                myKeyInfo[KeyInfo_CurrentIndex].SendKey.Clear();
                myKB_Hook.Enable = true;
            }
        }

        private void Update_UI_ExpressText_RecordStart() {
            // Locks everything outside the text panel; callers turn the hook on themselves.
            SP_ActionBTN.IsEnabled = false;
            grid_TB_tooltip.IsEnabled = false;
            grid_mouse.IsEnabled = false;
            SL_FlexiKey_Mouse_status.IsEnabled = false;
            grid_Keyboard.IsEnabled = false;
            SL_FlexiKey_KB_status.IsEnabled = false;
            grid_profile_BTN.IsHitTestVisible = false;
        }
        private void Update_UI_ExpressText_RecordStop() {
            // Unlocks the page and the text panel, disables Save and turns the hook off.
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
        /// <summary>
        /// Check text content validity 
        /// 1. text content could not be null
        /// 2. start keys & send key could not be null 
        /// </summary>
        private void Check_ExpressText_status() {
            // With start key, send key and text all present the page unlocks and Update_Keyinfo
            // stores the text action. Otherwise RecordStop then RecordStart re-enables the text
            // panel parts but keeps the rest of the page locked until the text action is complete
            // or restored.
            if (T_ExpressText_start.Text != "" && T_ExpressText_send.Text != "" && TB_ExpressText_content.Text != "") {
                Update_UI_ExpressText_RecordStop();                
                Update_Keyinfo();
            } else {
                Update_UI_ExpressText_RecordStop();
                Update_UI_ExpressText_RecordStart();
            }
        }

        /// <summary>
        /// Restore the Text option
        /// </summary>
        private void BTN_Restore_express_text_Click(object sender, RoutedEventArgs e) {
            // Clears all three parts; CB_ExpressText stays checked, but with empty lists
            // Update_Keyinfo sets the action to none.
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
        /// Update Text UI
        /// </summary>
        private void Update_ExpressText_UI() {
            // Fields are cleared before the index check, so with no key selected they stay empty.
            T_ExpressText_send.Text = "";
            T_ExpressText_start.Text = "";
            TB_ExpressText_content.Text = "";
            if (KeyInfo_CurrentIndex == -1) return;
            T_ExpressText_send.Text = CombineMacroKey(myKeyInfo[KeyInfo_CurrentIndex].SendKey);
            T_ExpressText_start.Text = CombineMacroKey(myKeyInfo[KeyInfo_CurrentIndex].StartKey);
            TB_ExpressText_content.Text = myKeyInfo[KeyInfo_CurrentIndex].TextContent;

        }
        /// <summary>
        /// Join the display names of all make keys
        /// </summary>
        private string CombineMacroKey(List<FlexiKey.MacrokeyContent> mc) {
            // Joins the display names of make entries with no separator; break entries are
            // skipped. Example: make X, make Y, break Y, break X gives "XY". CheckTextMacroKey
            // joins with spaces instead, so the text shown right after recording can differ from
            // the one shown on reload.
            if (mc == null || mc.Count == 0) return "";
            string str = "";
            foreach (FlexiKey.MacrokeyContent item in mc) {
                if (item.KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyMake) {
                    if (str == "") str = item.KeyDisplay;
                    else str += item.KeyDisplay;
                }
            }
            return str;
        }
        #endregion
        #region KB function keyboard detection status
        private void MyKB_Hook_KeyPress(object sender, EventArgs e) {
            // Records the event and, in express key mode, draws the newest MacroKey entry: a
            // KeysGroup different from BackUp_group opens a new row, otherwise the key joins the
            // row at BackUp_group. Rows are looked up by group number, as in Update_ExpressKey_UI.
            // A false result from the limit check skips the drawing, and text recording draws
            // nothing here.
            Test1.KeyboardEventArgs args = e as Test1.KeyboardEventArgs;            
            if (Add_KeyList_To_KeyInfo(args.KeyValue, args.Status, args.DelayTime)) {
                if (true == CB_Express.IsChecked) {
                    int index = myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Count - 1;
                    bool action = true;
                    if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey[index].KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyBreak) action = false;




                    if (BackUp_group != myKeyInfo[KeyInfo_CurrentIndex].MacroKey[index].KeysGroup) {
                        UControl.UserControl_ExpressKey_groups groups = new UControl.UserControl_ExpressKey_groups();
                        groups.AddKey(myKeyInfo[KeyInfo_CurrentIndex].MacroKey[index].KeyDisplay, action, myKeyInfo[KeyInfo_CurrentIndex].MacroKey[index].KeyDelay);
                        groups.BorderBrush = path_sw.Stroke;
                        BackUp_group = myKeyInfo[KeyInfo_CurrentIndex].MacroKey[index].KeysGroup;
                        list_KeyGroups.Add(groups);
                        listBox_ExpressKey.Items.Add(list_KeyGroups[BackUp_group]);

                        groups.BTN_Delete_KeyGroup.Click += BTN_Delete_KeyGroup_Click; 
                        groups.KeyDelayTimeChangeEvent += Key_groups_KeyDelayTimeChangeEvent;
                    } else {
                        list_KeyGroups[BackUp_group].AddKey(myKeyInfo[KeyInfo_CurrentIndex].MacroKey[index].KeyDisplay, action, myKeyInfo[KeyInfo_CurrentIndex].MacroKey[index].KeyDelay);
                    }
                }
            }
        }

        /// <summary>
        /// Detection the keyboard status 
        /// </summary>
        /// <param name="KeyCode"></param>
        /// <param name="KeyStatus">0:MAKE, 1:BREAK</param>
        /// <param name="KeyDelay"></param>
        private bool Add_KeyList_To_KeyInfo(int KeyCode, int KeyStatus, int KeyDelay) {
            // KeyStatus 0 is a make and 1 a break. The display name comes from the shared
            // scan-code table set up in Init.
            int index = 0;
            string KeyDisplay = "";
            KeyDisplay = FlexiKey.KeyGlobal.hookKeysTable.GetScanCodeKeysDisplay(KeyCode.ToString());
            

            //Text process for record express text
            if (true == CB_ExpressText.IsChecked) {
                //start key
                if (true == CB_ExpressText_Start.IsChecked) {
                    // Start and send keys are recorded by CheckTextMacroKey, which returns the
                    // list it extended.
                    myKeyInfo[KeyInfo_CurrentIndex].StartKey = CheckTextMacroKey(myKeyInfo[KeyInfo_CurrentIndex].StartKey, KeyCode, KeyStatus, KeyDelay, KeyDisplay);
                }
                //send key
                if (true == CB_ExpressText_Send.IsChecked) {
                    myKeyInfo[KeyInfo_CurrentIndex].SendKey = CheckTextMacroKey(myKeyInfo[KeyInfo_CurrentIndex].SendKey, KeyCode, KeyStatus, KeyDelay, KeyDisplay);
                }
            }

            //Macro process for record express key
            if (true == CB_Express.IsChecked) {
                // The limit is checked before anything is stored, so a refused event returns false
                // and is neither stored nor drawn.
                if (!CheckExpressLimit(KeyStatus))
                {                    
                    return false;
                }
                FlexiKey.MacrokeyContent MK = new FlexiKey.MacrokeyContent();
                MK.KeyCode = KeyCode;
                MK.KeyDisplay = KeyDisplay;
                if (KeyStatus == 0) MK.KeyMakeBreak = FlexiKey.KeyGlobal.MakeBreak.KeyMake;
                else if (KeyStatus == 1) MK.KeyMakeBreak = FlexiKey.KeyGlobal.MakeBreak.KeyBreak;
                MK.KeyDelay = KeyDelay;
                // The first event opens group 0 and resets the group counter.
                if (0 == myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Count) {
                    myKeyInfo[KeyInfo_CurrentIndex].MacroKeyGruopFlag = 0;
                    MK.KeysGroup = 0;
                    myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Add(MK);
                    return true;
                }
                // Decides whether the new event joins the current group: from the group's first
                // entry, each make is checked for a break of the same key stored after the group
                // start. If some make has none, a key is still held and the event joins the group;
                // if all are released, a new group opens. Example: make A, make B, break B and
                // break A all join group 0, since A counts as held until its break is stored; a
                // following make C finds A and B released and opens group 1.
                int currtGroup = myKeyInfo[KeyInfo_CurrentIndex].MacroKeyGruopFlag;
                index = myKeyInfo[KeyInfo_CurrentIndex].MacroKey.FindIndex(delegate (FlexiKey.MacrokeyContent _i) {
                    return _i.KeysGroup.Equals(currtGroup);
                });
                for (int i = index; i < myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Count; i++) {
                    if (FlexiKey.KeyGlobal.MakeBreak.KeyMake == myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyMakeBreak) {
                        int findLastIndex = myKeyInfo[KeyInfo_CurrentIndex].MacroKey.FindLastIndex(delegate (FlexiKey.MacrokeyContent _i) {
                            return _i.KeyCode.Equals(myKeyInfo[KeyInfo_CurrentIndex].MacroKey[i].KeyCode) && _i.KeyMakeBreak.Equals(FlexiKey.KeyGlobal.MakeBreak.KeyBreak);
                        });
                        if (findLastIndex == -1 || findLastIndex <= index) {
                            MK.KeysGroup = currtGroup;
                            myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Add(MK);
                            myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.keypress;
                            return true;
                        }
                    }
                }
                // No held key was found, so the counter moves up and the event starts the next
                // group.
                myKeyInfo[KeyInfo_CurrentIndex].MacroKeyGruopFlag = myKeyInfo[KeyInfo_CurrentIndex].MacroKeyGruopFlag + 1;
                MK.KeysGroup = myKeyInfo[KeyInfo_CurrentIndex].MacroKeyGruopFlag;
                myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Add(MK);
            }
            return true;
        }

        
        #endregion
        #region Hook UI
        /// <summary>
        /// Limits one recording to Max_Macro_Keys events and MAX_KEY_NUM makes; both counters
        /// restart when the record box is clicked. Example: after 16 makes a further make is
        /// refused, while breaks are still accepted up to 32 events in all, so keys already held
        /// can be released in the recording.
        /// </summary>
        private bool CheckExpressLimit(int KeyStatus)
        {
            if (key_sum >= Max_Macro_Keys)
            {                
                return false;
            }
            else if(key_make_num >= MAX_KEY_NUM&& KeyStatus.Equals(MAKE))
            {                
                return false;
            }
            else 
            {
                if(KeyStatus.Equals(MAKE))
                {
                    key_make_num++;
                }
                key_sum++;
                return true;
            }    
        }

        /// <summary>
        /// Builds a start or send key combination. The first event is always taken; later events
        /// are taken only when they repeat the first key's code, when the list holds one entry
        /// whose code is among the six listed, when they repeat the second key with two entries
        /// stored, or when they repeat the second key with three stored and the third differs from
        /// it. Other events are dropped. The same list is returned, and the caller stores it back.
        /// </summary>
        private List<FlexiKey.MacrokeyContent> CheckTextMacroKey(List<FlexiKey.MacrokeyContent> textMacro, int KeyCode, int KeyStatus, int KeyDelay, string KeyDisplay) {
            FlexiKey.MacrokeyContent MK = new FlexiKey.MacrokeyContent();
            MK.KeyCode = KeyCode;
            MK.KeyDelay = KeyDelay;
            MK.KeyDisplay = KeyDisplay;
            if (KeyStatus == 0) MK.KeyMakeBreak = FlexiKey.KeyGlobal.MakeBreak.KeyMake;
            else MK.KeyMakeBreak = FlexiKey.KeyGlobal.MakeBreak.KeyBreak;

            if (textMacro.Count == 0) {
                textMacro.Add(MK);
            } else {
                System.Diagnostics.Debug.WriteLine("KeyCode : " + MK.KeyCode);

                if (textMacro[0].KeyCode == MK.KeyCode) {
                    textMacro.Add(MK);
                } else if ((textMacro[0].KeyCode == 42 || textMacro[0].KeyCode == 54 || textMacro[0].KeyCode == 56 ||
                            textMacro[0].KeyCode == 57400 || textMacro[0].KeyCode == 29||textMacro[0].KeyCode == 57373) && textMacro.Count == 1) {
                    textMacro.Add(MK);
                } else if (textMacro.Count == 2 && textMacro[1].KeyCode == MK.KeyCode) {
                    textMacro.Add(MK);
                } else if (textMacro.Count == 3 && textMacro[1].KeyCode == MK.KeyCode && textMacro[1].KeyCode != textMacro[2].KeyCode) {
                    textMacro.Add(MK);
                }
            }
            bool checkedMacro = false;
            int findLastIndex;
            // A combination is complete at a break when every make in the list has a break of the
            // same key. Example: make 42, make K, break K, break 42: at break K the make of 42
            // still lacks a break, so recording goes on; at break 42 both makes have breaks and
            // the combination completes.
            if (MK.KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyBreak) {
                for (int i = 0; i < textMacro.Count; i++) {
                    if (textMacro[i].KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyMake) {
                        findLastIndex = 0;
                        findLastIndex = textMacro.FindLastIndex(delegate (FlexiKey.MacrokeyContent _i) {
                            return _i.KeyCode.Equals(textMacro[i].KeyCode) && _i.KeyMakeBreak.Equals(FlexiKey.KeyGlobal.MakeBreak.KeyBreak);
                        });
                        if (findLastIndex == -1) {
                            checkedMacro = true;
                            break;
                        }
                    }
                }
            } else {
                checkedMacro = true;
            }
            // On completion the make names, joined with spaces, go into the field being recorded,
            // both record boxes are unchecked, the hook is turned off and Check_ExpressText_status
            // decides whether the text action is complete.
            if (!checkedMacro) {
                string str = "";
                foreach (FlexiKey.MacrokeyContent item in textMacro) {
                    if (item.KeyMakeBreak == FlexiKey.KeyGlobal.MakeBreak.KeyMake) {
                        if (str == "") str = item.KeyDisplay;
                        else str = str + @" " + item.KeyDisplay;
                    }
                }
                Console.WriteLine("str=" + str);
                if (true == CB_ExpressText.IsChecked) {
                    if (true == CB_ExpressText_Send.IsChecked) T_ExpressText_send.Text = str;
                    if (true == CB_ExpressText_Start.IsChecked) T_ExpressText_start.Text = str;
                    CB_ExpressText_Start.IsChecked = false;
                    CB_ExpressText_Send.IsChecked = false;
                    myKB_Hook.Enable = false;
                    Check_ExpressText_status();
                }
            }
            return textMacro;
        }

        #endregion
        #region Stop hook function
        /// <summary>
        /// Stop all hook state and statistics staus
        /// </summary>
        private void Stop_HookFunction() {
            //Express key hook stop part
            if (true == CB_ExpressKey_Start.IsChecked) {
                // An unfinished express recording is discarded: CB_Express is unchecked and
                // MacroKey emptied, so the saved action becomes none. The callers are
                // UpdateUI_KB_Mouse_Status and Close_UI, so switching mode or closing the page
                // cancels a recording.
                CB_ExpressKey_Start.IsChecked = false;
                CB_Express.IsChecked = false;
                BackUp_group = -1;
                listBox_ExpressKey.IsHitTestVisible = false;
                list_KeyGroups.Clear();
                listBox_ExpressKey.Items.Clear();
                // The index check is needed because the key selection may already have been
                // cleared.
                if (KeyInfo_CurrentIndex != -1) {
                    myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Clear();
                    Update_Keyinfo();
                }
                Update_UI_ExpressKey_RecordStop();                
            }

            //Text content hook stop part
            if (true == CB_ExpressText.IsChecked) {
                // An unfinished start or send recording discards all three text parts of the key
                // and saves. The text panel is unlocked whenever the text option is checked,
                // recording or not.
                if (true == CB_ExpressText_Start.IsChecked || true == CB_ExpressText_Send.IsChecked) {
                    CB_ExpressText_Start.IsChecked = false;
                    CB_ExpressText_Send.IsChecked = false;
                    T_ExpressText_send.Text = "";
                    T_ExpressText_start.Text = "";
                    TB_ExpressText_content.Text = "";
                    if (KeyInfo_CurrentIndex != -1) {
                        myKeyInfo[KeyInfo_CurrentIndex].StartKey.Clear();
                        myKeyInfo[KeyInfo_CurrentIndex].SendKey.Clear();
                        myKeyInfo[KeyInfo_CurrentIndex].TextContent = "";
                        Update_Keyinfo();
                    }
                }
                Update_UI_ExpressText_RecordStop();
            }
        } 
        #endregion

    }
}
