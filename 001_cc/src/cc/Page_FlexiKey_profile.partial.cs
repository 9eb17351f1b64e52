/*
 * Moves key definitions between the editor list myKeyInfo, the profile list _profileInfo, the XML
 * profile file and the filter driver. SaveCurrentProfile is the common write path: it copies keys
 * with an action from myKeyInfo into the current profile, renumbers launch ids across all
 * profiles, writes every profile to the file and pushes the selected profile to the driver through
 * Set_Filiter_Driver. LoadProfile goes the other way: myKeyInfo is rebuilt from the checkboxes and
 * overlaid with the profile's stored keys by checkbox name, and that load ends in a save.
 * Update_Keyinfo turns the action checkboxes into an ActionType for the selected key and saves.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.IO;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Animation;
using Microsoft.Win32;
using System.Windows.Interop;

namespace CC {
    public partial class Page_FlexiKey : UserControl {
        #region Profile Function
        #region Operating on Filter Driver
        /// <summary>
        /// Check Kb Mouse status and Update driver status & mapping table
        /// </summary>
        private void Set_Filiter_Driver() {
            int iIndex = listBox_profile.SelectedIndex;
            // Clearing both filters first makes each call replace the driver's mapping as a whole.
            // With no selection the first profile is used and iNowIndex is reset to 0.
            setkb.SetKbCleanFilter();
            setkb.SetMouseCleanFilter();
            if (listBox_profile.SelectedIndex == -1) {
                iNowIndex = 0;
                iIndex = 0;
            }
            bool kbEnable = _profileInfo[iIndex].IsKbEnable;
            bool mouseEnable = _profileInfo[iIndex].IsMouseEnable;
            // With both devices off only the disable filters are set and no keys are sent.
            // Otherwise each device gets its own enable or disable filter and every stored key is
            // sent by its action type; keys of a disabled device are sent too.
            if (kbEnable == false && mouseEnable == false) {
                setkb.SetKbDisableFilter();
                setkb.SetMouseDisableFilter();
            } else {
                if (kbEnable) setkb.SetKbEnableFilter();
                else setkb.SetKbDisableFilter();
                if (mouseEnable) setkb.SetMouseEnableFilter();
                else setkb.SetMouseDisableFilter();
                // Pauses 50 ms on the calling thread between setting the filters and sending the
                // keys.
                Thread.Sleep(50);
                foreach (FlexiKey.KeyInfo item in _profileInfo[iIndex].profileData) {
                    switch (item.ActionType) {
                        case FlexiKey.KeyGlobal.KeyActionType.keypress:
                            setkb.SetMacroKey(item);
                            break;
                        case FlexiKey.KeyGlobal.KeyActionType.launch:
                            setkb.SetLaunchApp(item);
                            break;
                        case FlexiKey.KeyGlobal.KeyActionType.text:
                            setkb.SetTextMacro(item);
                            break;
                        case FlexiKey.KeyGlobal.KeyActionType.disable:
                            setkb.SetKeyDisable(item);
                            break;
                    }
                }
            }
        }
        #endregion
        #region Profile Load from xml
        /// <summary>
        /// Returns false for a missing file, a read failure or a file with no profiles;
        /// _profileInfo is replaced only on success, so a failed import leaves the current profiles
        /// as they are.
        /// </summary>
        private bool LoadXml(string fileName) {
            if (false == System.IO.File.Exists(fileName)) return false;
            List<FlexiKey.ProfileInfo> loadedProfiles;
            if (false == FlexiKey.XmlRW.LoadXml(fileName, out loadedProfiles)) return false;
            if (0 == loadedProfiles.Count) return false;
            _profileInfo = loadedProfiles;
            return true;
        }
        private void LoadProfile(int index) {
            // An index past the end returns quietly; other failures, such as -1, are caught and
            // written to the console. Keys load first, which saves and reapplies the driver; then
            // the sliders take the profile's flags, and once InitOK is set a changed slider also
            // writes its flag to the registry and saves again. The key selection is cleared last.
            try {
                if (index >= _profileInfo.Count) return;
                Load_KB_Mouse_KeyInfo(_profileInfo[index].profileData);
                if (_profileInfo[index].IsKbEnable) SL_FlexiKey_KB_status.Value = 1.0;
                else SL_FlexiKey_KB_status.Value = 0;
                if (_profileInfo[index].IsMouseEnable) SL_FlexiKey_Mouse_status.Value = 1.0;
                else SL_FlexiKey_Mouse_status.Value = 0;
                Cancel_KB_Mouse_UI();
            } catch (Exception e1) {
                Console.WriteLine(e1.Message);
            }
        }
        #endregion
        #region Save Keyifo to xml
        private void SaveCurrentProfile(int Index, string filename) {
            // Copies myKeyInfo into the profile at Index unless the list is empty or its selection
            // points one past the last profile; in that case iNowIndex moves back to the last
            // profile and nothing is copied. The file is written in every case.
            if (listBox_profile.Items.Count == 0) {
                //no profile to save
            } else if (listBox_profile.SelectedIndex == _profileInfo.Count) {
                iNowIndex = listBox_profile.SelectedIndex - 1;
            } else {
                _profileInfo[Index].profileData = Save_ProfileData();
            }
            //reset applance
            int emptyId = 256;
            for (int i = 0; i < _profileInfo.Count; i++) {
                for (int j = 0; j < _profileInfo[i].profileData.Count; j++) {
                    if (_profileInfo[i].profileData[j].ActionType == FlexiKey.KeyGlobal.KeyActionType.launch) {
                        _profileInfo[i].profileData[j].AppEventId = emptyId;
                        emptyId++;
                    }
                }
            }
            FlexiKey.XmlRW.Save2Xml(_profileInfo, filename);


            // A save also reapplies the selected profile to the driver when that profile is stored.
            if (_profileInfo.Count > 0 && listBox_profile.SelectedIndex < _profileInfo.Count) Set_Filiter_Driver();
        }
        public List<FlexiKey.KeyInfo> Save_ProfileData() {
            // Keeps only entries with an action, so a profile stores just its assigned keys and
            // every unassigned key is rebuilt as none on load.
            List<FlexiKey.KeyInfo> result = new List<FlexiKey.KeyInfo>();
            foreach (FlexiKey.KeyInfo item in myKeyInfo) {
                if (FlexiKey.KeyGlobal.KeyActionType.none != (FlexiKey.KeyGlobal.KeyActionType)item.ActionType) result.Add(item);
            }
            return result;
        }

        private void Load_KB_Mouse_KeyInfo(List<FlexiKey.KeyInfo> infoList) {
            // Rebuilds myKeyInfo with one empty entry per key and mouse checkbox, which also
            // resets every key border and mouse Tag, then overlays each stored entry matched by
            // checkbox name and Device; entries with another Device are ignored. A null
            // TextContent is stored as an empty string, which Update_Keyinfo's text test relies
            // on.
            myKeyInfo.Clear();
            myKeyInfo = Init_KeyInfo(myKeyInfo, FlexiKey.KeyGlobal.DeviceType.none);
            foreach (FlexiKey.KeyInfo loadInfo in infoList) {
                int current_index;
                if (loadInfo.Device == FlexiKey.KeyGlobal.DeviceType.keyboard) {
                    current_index = myKeyInfo.FindIndex(delegate (FlexiKey.KeyInfo key) {
                        return key.CheckBoxName.Equals(loadInfo.CheckBoxName);
                    });
                    if (-1 != current_index) {
                        myKeyInfo[current_index].KeyName = loadInfo.KeyName;
                        myKeyInfo[current_index].ActionType = loadInfo.ActionType;
                        myKeyInfo[current_index].AppPath = loadInfo.AppPath;
                        myKeyInfo[current_index].AppEventId = loadInfo.AppEventId;
                        myKeyInfo[current_index].MacroKey = loadInfo.MacroKey;
                        myKeyInfo[current_index].IsKeypressDelay = loadInfo.IsKeypressDelay;
                        myKeyInfo[current_index].MacroKeyGruopFlag = loadInfo.MacroKeyGruopFlag; //Reload key group index
                        myKeyInfo[current_index].SendKey = loadInfo.SendKey;
                        myKeyInfo[current_index].StartKey = loadInfo.StartKey;
                        if (null == loadInfo.TextContent) myKeyInfo[current_index].TextContent = "";
                        else myKeyInfo[current_index].TextContent = loadInfo.TextContent;
                        myKeyInfo[current_index].Tip = loadInfo.Tip;
                        foreach (CheckBox child in canvas_kb.Children) {
                            if (child.Name == myKeyInfo[current_index].CheckBoxName) {
                                child.BorderBrush = ActionType_color(myKeyInfo[current_index].ActionType);
                            }
                        }

                    } else myKeyInfo = Init_KeyInfo(myKeyInfo, FlexiKey.KeyGlobal.DeviceType.keyboard);
                } else if (loadInfo.Device == FlexiKey.KeyGlobal.DeviceType.mouse) {
                    current_index = myKeyInfo.FindIndex(delegate (FlexiKey.KeyInfo key) {
                        return key.CheckBoxName.Equals(loadInfo.CheckBoxName);
                    });
                    if (-1 != current_index) {
                        myKeyInfo[current_index].CheckBoxName = loadInfo.CheckBoxName;
                        myKeyInfo[current_index].ActionType = loadInfo.ActionType;
                        myKeyInfo[current_index].AppPath = loadInfo.AppPath;
                        myKeyInfo[current_index].AppEventId = loadInfo.AppEventId;
                        myKeyInfo[current_index].MacroKey = loadInfo.MacroKey;
                        myKeyInfo[current_index].IsKeypressDelay = loadInfo.IsKeypressDelay;
                        myKeyInfo[current_index].MacroKeyGruopFlag = loadInfo.MacroKeyGruopFlag; //Reload key group index
                        myKeyInfo[current_index].SendKey = loadInfo.SendKey;
                        myKeyInfo[current_index].StartKey = loadInfo.StartKey;
                        if (null == loadInfo.TextContent) myKeyInfo[current_index].TextContent = "";
                        else myKeyInfo[current_index].TextContent = loadInfo.TextContent;
                        myKeyInfo[current_index].Tip = loadInfo.Tip;
                        foreach (CheckBox child in grid_mouse_BTN.Children) {
                            if (child.Name == myKeyInfo[current_index].CheckBoxName) {
                                child.Tag = ((int)myKeyInfo[current_index].ActionType).ToString();
                            }
                        }
                    } else myKeyInfo = Init_KeyInfo(myKeyInfo, FlexiKey.KeyGlobal.DeviceType.mouse);
                }
                
            }
            // Saves straight back under iNowIndex, so callers must point iNowIndex at the loaded
            // profile first, as the selection handler does; otherwise the loaded keys would be
            // saved into another profile.
            SaveCurrentProfile(iNowIndex, xmlFileName);

        }
        private void Update_Keyinfo() {
            // Checks the action boxes in a fixed order, disable first, then express key, text and
            // launch, and the first checked one decides. Express needs at least one recorded
            // event, text needs start keys, send keys and a non-empty text, and launch needs a
            // shown path, which it stores; otherwise the action is none. The tooltip is always
            // stored. A key must be selected, since KeyInfo_CurrentIndex indexes myKeyInfo
            // directly.
            if (true == CB_DisableKey.IsChecked) {
                myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.disable;                
            } else if (true == CB_Express.IsChecked) {
                if (myKeyInfo[KeyInfo_CurrentIndex].MacroKey.Count > 0) myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.keypress;
                else myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.none;
            } else if (true == CB_ExpressText.IsChecked) {
                if (myKeyInfo[KeyInfo_CurrentIndex].StartKey.Count > 0 && myKeyInfo[KeyInfo_CurrentIndex].SendKey.Count > 0 && myKeyInfo[KeyInfo_CurrentIndex].TextContent != "")
                    myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.text;
                else myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.none;
            } else if (true == CB_Launch.IsChecked) {
                if (T_AppPath.Text == "") myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.none;
                else {
                    myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.launch;
                    myKeyInfo[KeyInfo_CurrentIndex].AppPath = T_AppPath.Text;
                }
            } else {
                myKeyInfo[KeyInfo_CurrentIndex].ActionType = FlexiKey.KeyGlobal.KeyActionType.none;
            }
            myKeyInfo[KeyInfo_CurrentIndex].Tip = TB_Tooltip.Text;
            Console.WriteLine(@"save Update_Keyinfo = " + iNowIndex);
            // Every change is written to the file and the driver at once, then the key's border or
            // Tag is updated.
            SaveCurrentProfile(iNowIndex, xmlFileName);
            Update_Key_Action_icon();
        }

        #endregion
        #region Profile UI
        /// <summary>
        /// Init key items
        /// </summary>
        /// <param name="Type">active key board or mouse item</param>
        /// <returns></returns>
        public List<FlexiKey.KeyInfo> Init_KeyInfo(List<FlexiKey.KeyInfo> mylist, FlexiKey.KeyGlobal.DeviceType Type) {
            // Appends to the list it is given, creating one when null; callers clear it first when
            // they want a fresh set. Type none adds both keyboard and mouse entries.
            if (null == mylist) mylist = new List<FlexiKey.KeyInfo>();
            if (FlexiKey.KeyGlobal.DeviceType.keyboard == Type || FlexiKey.KeyGlobal.DeviceType.none == Type) {
                
                foreach (CheckBox child in canvas_kb.Children) {
                    //Find a checkboc            
                    string aString = child.Name;
                    // Only names containing CB_keyCode_ get an entry; the KeyCode is the number
                    // after the prefix, 11 characters for CB_keyCode_ and 14 with UK_, JP_ or BR_.
                    // Example: CB_keyCode_JP_125 gives 125 and CB_keyCode_57 gives 57. Every
                    // child's border is reset, entry or not.
                    if (aString.Contains("CB_keyCode_")) {
                        FlexiKey.KeyInfo kbInfo = new FlexiKey.KeyInfo();
                        kbInfo.CheckBoxName = aString;
                        if (aString.Contains("CB_keyCode_UK_")) kbInfo.KeyCode = System.Convert.ToInt32(aString.Substring(14));
                        else if (aString.Contains("CB_keyCode_JP_")) kbInfo.KeyCode = System.Convert.ToInt32(aString.Substring(14));
                        else if (aString.Contains("CB_keyCode_BR_")) kbInfo.KeyCode = System.Convert.ToInt32(aString.Substring(14));
                        else kbInfo.KeyCode = System.Convert.ToInt32(aString.Substring(11));
                        kbInfo.ActionType = FlexiKey.KeyGlobal.KeyActionType.none;
                        kbInfo.Device = FlexiKey.KeyGlobal.DeviceType.keyboard;
                        kbInfo.IsSelected = false;
                        kbInfo.AppPath = "";
                        kbInfo.TextContent = "";
                        mylist.Add(kbInfo);
                    }
                    child.BorderBrush = ActionType_color(FlexiKey.KeyGlobal.KeyActionType.none);
                }
            }
            
            if (FlexiKey.KeyGlobal.DeviceType.mouse == Type || FlexiKey.KeyGlobal.DeviceType.none == Type) {
                foreach (CheckBox child in grid_mouse_BTN.Children) {
                    // Every mouse checkbox gets an entry; CB_MouseMouse_Mid, for example, gets
                    // KeyCode 0x10, that is 16.
                    FlexiKey.KeyInfo mouseInfo = new FlexiKey.KeyInfo();
                    mouseInfo.CheckBoxName = child.Name;
                    // Fails if a mouse checkbox name is not a GarneliaMouse member.
                    mouseInfo.KeyCode = (int)(GarneliaMouse)Enum.Parse(typeof(GarneliaMouse), child.Name);
                    mouseInfo.ActionType = FlexiKey.KeyGlobal.KeyActionType.none;
                    mouseInfo.Device = FlexiKey.KeyGlobal.DeviceType.mouse;
                    mouseInfo.IsSelected = false;
                    mouseInfo.AppPath = "";
                    mouseInfo.TextContent = "";
                    mylist.Add(mouseInfo);
                    child.Tag = ((int)FlexiKey.KeyGlobal.KeyActionType.none).ToString();
                }
            }

            return mylist;
        }

        #endregion
        #endregion
    }
}
