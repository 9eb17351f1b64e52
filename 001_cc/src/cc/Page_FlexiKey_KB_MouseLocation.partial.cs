/*
 * Turns clicks on the on-screen keyboard and mouse-button checkboxes into one selected key and
 * shows its action editor. Each checkbox group acts as one-of-many: a click unchecks the others,
 * Hidden_Action_UI clears the editor, and Load_Action_UI finds the key's myKeyInfo entry by
 * checkbox name and sets KeyInfo_CurrentIndex, which the rest of the page indexes by. In
 * statistics mode the same keyboard click instead marks or unmarks a key for disabling. Choosing
 * an action checkbox goes through Update_Keyinfo, which saves the profile, and
 * Update_Key_Action_icon then shows the action on the key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using Microsoft.Win32;
using System.Windows.Interop;

namespace CC {
    public partial class Page_FlexiKey : UserControl {
        #region KB layout
        #region KB any button change UI show
        /// <summary>
        /// Mouse button key codes
        /// </summary>
        [FlagsAttribute]
        private enum GarneliaMouse
        {            
            /// <summary>
            /// Init_KeyInfo parses each mouse checkbox name into this enum, so the member names
            /// must match those names exactly; the value becomes the button's KeyCode. Each value
            /// is a distinct single bit.
            /// </summary>
            CB_MouseMouse_Left = 0x0001,            
            CB_MouseMouse_Right = 0x0004,            
            CB_MouseMouse_Mid = 0x0010,            
            CB_MouseMouse_Backward = 0x00000040,            
            CB_MouseMouse_Foward = 0x00000100
        }
        private void CB_MacroMouse_roup_Click(object sender, RoutedEventArgs e) {

            // Unchecks the other four mouse buttons by name, so at most one stays checked; a click
            // that unchecks the current one leaves the editor hidden.
            CheckBox btn = (CheckBox)sender;
            if (btn.Name != CB_MouseMouse_Left.Name) CB_MouseMouse_Left.IsChecked = false;
            if (btn.Name != CB_MouseMouse_Right.Name) CB_MouseMouse_Right.IsChecked = false;
            if (btn.Name != CB_MouseMouse_Mid.Name) CB_MouseMouse_Mid.IsChecked = false;
            if (btn.Name != CB_MouseMouse_Backward.Name) CB_MouseMouse_Backward.IsChecked = false;
            if (btn.Name != CB_MouseMouse_Foward.Name) CB_MouseMouse_Foward.IsChecked = false;

            Hidden_Action_UI();
            if(true == btn.IsChecked) {
                Load_Action_UI(btn.Name);
                // The mouse button's Content is the name shown in the editor.
                Show_Action_UI(btn.Content.ToString());                
            }
        }
        private void CB_MacroKB_roup_Click(object sender, RoutedEventArgs e) {            
            CheckBox checkbox = (CheckBox)sender;
            // Every child of canvas_kb is cast to CheckBox by the foreach, so the canvas must hold
            // only checkboxes.
            foreach (CheckBox child in canvas_kb.Children) {
                if (checkbox.Name != child.Name) {
                    if (true == child.IsChecked) child.IsChecked = false;
                }
            }
            
            //Statistics mode on
            if (true == RBTN_statistics.IsChecked) {
                //Save button Active
                BTN_SAVE_Statistics.IsEnabled = true;
                // Restore is shown after the first change, so the marks can be dropped before
                // Save.
                BTN_Restore_statistics.Visibility = Visibility.Visible;
                //Backup key original color
                if(true == checkbox.IsChecked) checkbox.Background = Statistics_color(6);
                else {
                    // A checked key gets the disable color that BTN_SAVE_Statistics_Click looks
                    // for; unchecking restores its statistics color from the tooltip "N time": the
                    // last four characters are removed and Convert.ToInt16 accepts the space left
                    // behind. Example: "7 time" gives "7 ", then 7 and level 2, since 4 < 7 ≤ 8.
                    // The bands are 0, 1–4, 5–8, 9–12, 13–16 and above 16 for levels 0 to 5. A key
                    // without tooltip keeps its current color.
                    if (checkbox.ToolTip != null) {
                        string aString = checkbox.ToolTip.ToString();
                        aString = aString.Remove(aString.Count() - 4, 4); //remove ext " time"
                        int aint = System.Convert.ToInt16(aString);
                        if (0 == aint) aint = 0;
                        else if (0 < aint && 4 >= aint) aint = 1;
                        else if (4 < aint && 8 >= aint) aint = 2;
                        else if (8 < aint && 12 >= aint) aint = 3;
                        else if (12 < aint && 16 >= aint) aint = 4;
                        else if (16 < aint) aint = 5;

                        checkbox.Background = Statistics_color(aint);
                    }
                }
            } else {
                
                // In macro mode the key's Tag is its display name, and a key without Tag shows an
                // empty name.
                Hidden_Action_UI();            
                if (true == checkbox.IsChecked) {
                    Load_Action_UI(checkbox.Name);// implement update each button info

                    if (null == checkbox.Tag) Show_Action_UI("");
                    else Show_Action_UI(checkbox.Tag.ToString());
                }  
            }                
        }
        
        /// <summary>
        /// Unchecks every key and mouse button, hides the editor and sets KeyInfo_CurrentIndex to
        /// -1, the value that Show_Action_UI, Update_ExpressKey_UI and Update_ExpressText_UI check
        /// before indexing myKeyInfo. Setting IsChecked from code raises no Click, so nothing is
        /// saved here.
        /// </summary>
        private void Cancel_KB_Mouse_UI() {
            CB_MouseMouse_Left.IsChecked = false;
            CB_MouseMouse_Right.IsChecked = false;
            CB_MouseMouse_Mid.IsChecked = false;
            CB_MouseMouse_Backward.IsChecked = false;
            CB_MouseMouse_Foward.IsChecked = false;
            foreach (CheckBox child in canvas_kb.Children) {
                if (true == child.IsChecked) child.IsChecked = false;
            }
            Hidden_Action_UI();
            KeyInfo_CurrentIndex = -1;
        }
        #endregion
        #region Action UI variable Update
        /// <summary>
        /// Update Express Key & Launch App & Express Text & Disable
        /// </summary>
        private void CB_Action_group_Click(object sender, RoutedEventArgs e) {
            // Keeps at most one action type checked; clicking the checked one again leaves none,
            // and Update_Keyinfo then sets the key's action to none and saves.
            CheckBox btn = (CheckBox)sender;
            if (btn.Name != CB_Express.Name) CB_Express.IsChecked = false;
            if (btn.Name != CB_ExpressText.Name) CB_ExpressText.IsChecked = false;            
            if (btn.Name != CB_Launch.Name) CB_Launch.IsChecked = false;
            if (btn.Name != CB_DisableKey.Name) CB_DisableKey.IsChecked = false;
            Update_Keyinfo();
        }
        /// <summary>
        /// Display CommonUI with key name
        /// </summary>
        /// <param name="KeyName">key name</param>
        private void Show_Action_UI(string KeyName) {
            // Load_Action_UI must run first; a key with no myKeyInfo entry leaves the index at -1
            // and the editor disabled.
            if (KeyInfo_CurrentIndex == -1) return;
            SP_ActionBTN.IsEnabled = true;            
            SP_name_tips.Visibility = Visibility.Visible;
            T_KeyName.Text = KeyName;
            TB_Tooltip.Text = myKeyInfo[KeyInfo_CurrentIndex].Tip;
        }
        // Hidden all information
        private void Hidden_Action_UI() {
            // Clears only the editor controls, not myKeyInfo. The checkboxes are set from code, so
            // their Click handlers, which would save, don't run. Update_LaunchAPP_Icon(null) also
            // unchecks CB_Launch and clears the path and icon.
            SP_ActionBTN.IsEnabled = false;
            SP_name_tips.Visibility = Visibility.Collapsed;
            CB_Express.IsChecked = false;
            CB_ExpressText.IsChecked = false;
            CB_Launch.IsChecked = false;
            CB_DisableKey.IsChecked = false;
            TB_Tooltip.Text = "";
            Update_LaunchAPP_Icon(null);
            list_KeyGroups.Clear();
            listBox_ExpressKey.Items.Clear();
            BTN_Restore_expresss.Visibility = Visibility.Collapsed;
            T_ExpressText_send.Text = "";
            T_ExpressText_start.Text = "";
            TB_ExpressText_content.Text = "";
        }
        /// <summary>
        /// Get the keyinfo & load it's Action function info to Ui
        /// </summary>
        /// <param name="CheckBoxName">key name</param>
        private void Load_Action_UI(string CheckBoxName) {            
            // Only CB_keyCode_ checkboxes and the mouse buttons have an entry in myKeyInfo. For
            // any other name this sets KeyInfo_CurrentIndex to -1 and returns.
            int current_index = myKeyInfo.FindIndex(delegate (FlexiKey.KeyInfo key) {
                return key.CheckBoxName.Equals(CheckBoxName);
            });
            KeyInfo_CurrentIndex = current_index;
            if (current_index == -1) return;            

            KeyInfo_CurrentIndex = current_index;
            T_Tooltip.Visibility = Visibility.Visible;
            grid_TB_tooltip.Visibility = Visibility.Visible;
            
            // Checks the box matching the stored ActionType and fills its panel from the entry;
            // with no action the tooltip field is hidden as well. The panels were emptied by
            // Hidden_Action_UI, which callers run first, and the boxes are set from code, so no
            // save follows.
            if (FlexiKey.KeyGlobal.KeyActionType.keypress == myKeyInfo[KeyInfo_CurrentIndex].ActionType) {
                CB_Express.IsChecked = true;                
                Update_ExpressKey_UI();
            } else if (FlexiKey.KeyGlobal.KeyActionType.launch == myKeyInfo[KeyInfo_CurrentIndex].ActionType) {
                CB_Launch.IsChecked = true;
                Update_LaunchAPP_Icon(myKeyInfo[KeyInfo_CurrentIndex].AppPath);

            } else if (FlexiKey.KeyGlobal.KeyActionType.text == myKeyInfo[KeyInfo_CurrentIndex].ActionType) {
                CB_ExpressText.IsChecked = true;                
                Update_ExpressText_UI();
            } else if (FlexiKey.KeyGlobal.KeyActionType.disable == myKeyInfo[KeyInfo_CurrentIndex].ActionType) {
                CB_DisableKey.IsChecked = true;            
            } else {
                CB_Launch.IsChecked = false;
                CB_Express.IsChecked = false;
                CB_ExpressText.IsChecked = false;
                CB_DisableKey.IsChecked = false;
                T_Tooltip.Visibility = Visibility.Collapsed;
                grid_TB_tooltip.Visibility = Visibility.Collapsed;
            }
        }
        /// <summary>
        /// Save key tip as key press
        /// </summary>
        private void TB_Tooltip_KeyUp(object sender, System.Windows.Input.KeyEventArgs e) {
            // Each key release in the tooltip box saves the whole profile file through
            // Update_Keyinfo; the box is only usable while a key is selected.
            Update_Keyinfo();
        }        
        #endregion
        #region KB/Mouse calculate function
        /// <summary>
        /// Light which button has define 
        /// </summary>
        private void Update_Key_Action_icon() {
            // Picks the target by the current mode button: in mouse mode the ActionType number is
            // written into the matching checkbox's Tag, in keyboard mode the key's border gets the
            // action color.
            if (true == RBTN_MacroMouse.IsChecked) {
                foreach (CheckBox child in grid_mouse_BTN.Children) {
                    if (child.Name == myKeyInfo[KeyInfo_CurrentIndex].CheckBoxName) {
                        child.Tag = ((int)myKeyInfo[KeyInfo_CurrentIndex].ActionType).ToString();
                    }
                }
            } else if (true == RBTN_MacroKB.IsChecked) {
                foreach (CheckBox child in canvas_kb.Children) {
                    if (child.Name == myKeyInfo[KeyInfo_CurrentIndex].CheckBoxName) {
                        child.BorderBrush = ActionType_color(myKeyInfo[KeyInfo_CurrentIndex].ActionType);
                    }
                }
            }

        }
        /// <summary>
        /// Every action has defferent color
        /// </summary>
        /// <param name="ActionType">key function</param>
        /// <returns></returns>
        private System.Windows.Media.Brush ActionType_color(FlexiKey.KeyGlobal.KeyActionType ActionType) {
            // Gives each of the four action types its own opaque color; any other type, such as
            // none, gets a fully transparent brush, so keys without an action show no colored
            // border. The disable color has the same RGB as Statistics_color(6), which lets
            // BTN_SAVE_Statistics_Click find marked keys by color.
            byte R = 0;
            byte G = 0;
            byte B = 0;
            if (FlexiKey.KeyGlobal.KeyActionType.keypress == ActionType) {
                R = 0x58;
                G = 0xc8;
                B = 0x02;
            } else if (FlexiKey.KeyGlobal.KeyActionType.launch == ActionType) {
                R = 0xff;
                G = 0x3b;
                B = 0x3c;
            } else if (FlexiKey.KeyGlobal.KeyActionType.text == ActionType) {
                R = 0x1e;
                G = 0x8c;
                B = 0xff;
            } else if (FlexiKey.KeyGlobal.KeyActionType.disable == ActionType) {
                R = 0x49;
                G = 0x47;
                B = 0x5c;
            } else {
                return new SolidColorBrush(Color.FromArgb(0, R, G, B));
            }
            return new SolidColorBrush(Color.FromArgb(255, R, G, B));
        }
        #endregion


        #endregion
    }
}
