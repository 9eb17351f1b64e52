/*
 * Runs a key press statistics session and turns its results into key colors. Starting begins
 * counting in the driver and a one-second timer for the elapsed clock; stopping fetches the
 * driver's log, colors each key by its level with a tooltip "N time", and enables the
 * quick-disable boxes for the levels present. Keys can then be marked for disabling one at a time
 * or by level; a marked key carries the disable color, and Save turns every key with that color
 * into a disable action in myKeyInfo and saves the profile. The tooltip text holds the count that
 * later color restores parse back.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Animation;
using Microsoft.Win32;
using System.Windows.Interop;

namespace CC {
    public partial class Page_FlexiKey : UserControl {
        #region Statistics Function
        #region Statistics timer event
        private void Statistics_timer_Tick(object sender, EventArgs e) {
            // Seconds roll into minutes at 60 and minutes into hours at 60. Example: at 0:59:59 a
            // tick makes 60 seconds, so minutes become 60 and seconds 0, then hours 1 and minutes
            // 0, shown as 1:00:00. Hours are not padded.
            sta_sec++;
            if (60 <= sta_sec) {
                sta_time_m++;
                sta_sec = 0;
            }
            if (60 <= sta_time_m) {
                sta_time_h++;
                sta_time_m = 0;
            }
            T_statistics_time.Text = sta_time_h + ":" + sta_time_m.ToString().PadLeft(2, '0') + ":" + sta_sec.ToString().PadLeft(2, '0');
        }
        #endregion
        /// <summary>
        /// Start to statistics keyboard status 
        /// </summary>
        private void CB_Statistics_Start_Click(object sender, RoutedEventArgs e) {
            CB_Statistics_Start.Focusable = false;
            //Record Start machine
            if (true == CB_Statistics_Start.IsChecked) Start_Statistics_Function(true);
            else Start_Statistics_Function(false);
        }
        #region Statisitc Stop & Start function
        private void Start_Statistics_Function(bool bStart) {
            if(bStart) {
                // Starting resets the colors, starts driver counting and the timer, and locks the
                // on-screen keyboard until the run stops.
                grid_statistics_time.Visibility = Visibility.Visible;
                Reset_Statistics_Color_UI();
                FlexiKey.Set2Driver.StartKbSta();
                statistics_timer.Start();
                grid_Keyboard.IsEnabled = false;
            }
            else {
                // Set from code, this raises no Click. The stop path also runs from
                // UpdateUI_KB_Mouse_Status and Close_UI, so each mode switch or close asks the
                // driver to stop and repaints from its log.
                CB_Statistics_Start.IsChecked = false;
                grid_Keyboard.IsEnabled = true;

                statistics_timer.Stop();                
                T_statistics_time.Text = "0:00:00";
                sta_sec = 0;
                sta_time_m = 0;
                sta_time_h = 0;                
                grid_statistics_time.Visibility = Visibility.Collapsed;
                sta.Clear();
                // Only when the driver reports a successful stop is its log read; an empty log
                // locks the keyboard and clears the colors, otherwise keys are colored from it.
                // sta keeps the log for Save and Restore.
                if (true == FlexiKey.Set2Driver.StopKbSta()) {
                    sta = FlexiKey.Set2Driver.GetKbStaLog();
                    if (0 == sta.Count) {
                        grid_Keyboard.IsEnabled = false;
                        Reset_Statistics_Color_UI();
                    }
                    else Update_Statistics_Color_UI(sta);
                }
            }
        }
        #endregion
        #region Sttistics setting fucntion & UI event
        /// <summary>
        /// Update UI status
        /// </summary>
        private void Reset_Statistics_Color_UI() {

            // Unchecks every key, gives it the transparent brush Statistics_color returns for any
            // level outside 0 to 6, and removes its tooltip, which also drops the counts
            // Quick_Disable_Function reads.
            grid_statistics_time.Visibility = Visibility.Visible;
            T_statistics_time.Text = "0:00:00";
            grid_qick_disable.Visibility = Visibility.Collapsed;
            foreach (CheckBox child in canvas_kb.Children) {
                child.IsChecked = false;
                child.Background = Statistics_color(255);
                child.ToolTip = null;
            }
        }

        private void Update_Statistics_Color_UI(List<FlexiKey.KbStaClass> KBsta) {
            // First sets every CB_keyCode_ key to level 0 with "0 time", then applies each log
            // entry to the keys named plainly or with JP_, UK_ or BR_ plus its KeyCode. The level
            // comes from the driver, not from the count. Example: an entry with KeyCode 30, count
            // 6 and level 2 colors CB_keyCode_30 with the level-2 color, sets "6 time" and enables
            // CB_Quick_DIS8. Keys without CB_keyCode_ in their name get no tooltip and stay out of
            // this.
            grid_qick_disable.Visibility = Visibility.Visible;
            CB_Quick_DIS0.IsEnabled = false;
            CB_Quick_DIS4.IsEnabled = false;
            CB_Quick_DIS8.IsEnabled = false;
            CB_Quick_DIS12.IsEnabled = false;
            CB_Quick_DIS16.IsEnabled = false;
            CB_Quick_DIS20.IsEnabled = false;
            foreach (CheckBox child in canvas_kb.Children)
            {
                if (child.Name.Contains("CB_keyCode_"))
                {                    
                    child.Background = Statistics_color(0);
                    child.ToolTip = "0 time";
                }
            }

            for (int i = 0; i < KBsta.Count; i++) {                
                int cnt = KBsta[i].KeyCount;
                int level = KBsta[i].StaLevel;                
                string CheckboxName = "CB_keyCode_" + KBsta[i].KeyCode.ToString();
                string CheckboxNameJP = "CB_keyCode_JP_" + KBsta[i].KeyCode.ToString();
                string CheckboxNameUK = "CB_keyCode_UK_" + KBsta[i].KeyCode.ToString();
                string CheckboxNameBR = "CB_keyCode_BR_" + KBsta[i].KeyCode.ToString();
                foreach (CheckBox child in canvas_kb.Children) {
                    if (child.Name == CheckboxName || child.Name == CheckboxNameJP || child.Name == CheckboxNameUK 
                        || child.Name == CheckboxNameBR) {
                        child.Background = Statistics_color(level);
                        child.ToolTip = cnt + " time";
                        switch (level)
                        {
                            case 1:CB_Quick_DIS4.IsEnabled = true;break;
                            case 2:CB_Quick_DIS8.IsEnabled = true; break;
                            case 3:CB_Quick_DIS12.IsEnabled = true; break;
                            case 4:CB_Quick_DIS16.IsEnabled = true; break;
                            case 5:CB_Quick_DIS20.IsEnabled = true; break;
                        }
                    }
                }                
            }
            // The zero box is enabled only if some key still reads "0 time"; the return ends just
            // this last scan.
            foreach (CheckBox child in canvas_kb.Children)
            {
                if (null == child.ToolTip) continue;
                if (child.ToolTip.ToString().Equals("0 time"))
                {
                    CB_Quick_DIS0.IsEnabled = true;
                    return;
                }
            }        
        }
        #endregion
        #region Statistics color change
        /// <summary>
        /// Every statistics level has defferent color
        /// </summary>
        /// <param name="level">statistics level</param>
        /// <returns></returns>
        private System.Windows.Media.Brush Statistics_color(int level) {
            // Levels 0 to 5 give the count colors and 6 the disable color, which shares its RGB
            // with ActionType_color's disable color; BTN_SAVE_Statistics_Click finds marked keys
            // by that RGB. Any other level, such as 255, gives a fully transparent brush.
            byte R = 0;
            byte G = 0;
            byte B = 0;
            switch (level) {
                //0 time
                case 0:
                    {
                        R = 0x00;
                        G = 0x63;
                        B = 0x69;
                        break;
                    }

                //1-4 time
                case 1:
                    {
                        R = 0x00;
                        G = 197;
                        B = 216;
                        break;
                    }

                //5-8 time
                case 2:
                    {
                        R = 0x00;
                        G = 99;
                        B = 165;
                        break;
                    }

                //9-12 time
                case 3:
                    {
                        R = 0x02;
                        G = 31;
                        B = 133;
                        break;
                    }

                //13-16 time
                case 4:
                    {
                        R = 0x1c;
                        G = 0x09;
                        B = 0x5a;
                        break;
                    }

                //>16 time
                case 5:
                    {
                        R = 0x49;
                        G = 0x01;
                        B = 0x81;
                        break;
                    }

                //Disable
                case 6:
                    {
                        R = 0x49;
                        G = 0x47;
                        B = 0x5c;
                        break;
                    }

                default:
                    {
                        return new SolidColorBrush(Color.FromArgb(0, R, G, B));
                    }
            }
            return new SolidColorBrush(Color.FromArgb(255, R, G, B));
        }
        #endregion
        #region Statisitc event
        private void CB_Quick_DIS0_Click(object sender, RoutedEventArgs e) {
            // The boxes map to levels as DIS0 to 0, DIS4 to 1, DIS8 to 2, DIS12 to 3, DIS16 to 4
            // and DIS20 to 5.
            if (true == CB_Quick_DIS0.IsChecked) Quick_Disable_Function(true, 0);
            else Quick_Disable_Function(false, 0);

        }
        private void CB_Quick_DIS4_Click(object sender, RoutedEventArgs e) {
            if (true == CB_Quick_DIS4.IsChecked) Quick_Disable_Function(true, 1);
            else Quick_Disable_Function(false, 1);
        }
        private void CB_Quick_DIS8_Click(object sender, RoutedEventArgs e) {
            if (true == CB_Quick_DIS8.IsChecked) Quick_Disable_Function(true, 2);
            else Quick_Disable_Function(false, 2);
        }
        private void CB_Quick_DIS12_Click(object sender, RoutedEventArgs e) {
            if (true == CB_Quick_DIS12.IsChecked) Quick_Disable_Function(true, 3);
            else Quick_Disable_Function(false, 3);
        }

        private void CB_Quick_DIS16_Click(object sender, RoutedEventArgs e) {
            if (true == CB_Quick_DIS16.IsChecked) Quick_Disable_Function(true, 4);
            else Quick_Disable_Function(false, 4);
        }

        private void CB_Quick_DIS20_Click(object sender, RoutedEventArgs e) {
            if (true == CB_Quick_DIS20.IsChecked) Quick_Disable_Function(true, 5);
            else Quick_Disable_Function(false, 5);
        }
        #region Statistics disable detection & set status
        private void Quick_Disable_Function(bool bDisable, int Disable_level) {
            // Unchecks every key and derives each key's level from its tooltip count with the same
            // bands as CB_MacroKB_roup_Click; keys of the chosen level get the disable color or,
            // when unmarking, their level color again. Other levels keep their current colors, so
            // several levels can be marked before saving.
            BTN_SAVE_Statistics.IsEnabled = true;
            BTN_Restore_statistics.Visibility = Visibility.Visible;
            foreach (CheckBox child in canvas_kb.Children) {
                child.IsChecked = false;
                if (child.ToolTip != null) {
                    string aString = child.ToolTip.ToString();
                    aString = aString.Remove(aString.Count() - 4, 4); //remove ext " time"
                    int aint = System.Convert.ToInt16(aString);
                    if (0 == aint) aint = 0;
                    else if (0 < aint && 4 >= aint) aint = 1;
                    else if (4 < aint && 8 >= aint) aint = 2;
                    else if (8 < aint && 12 >= aint) aint = 3;
                    else if (12 < aint && 16 >= aint) aint = 4;
                    else if (16 < aint) aint = 5;

                    if (aint == Disable_level) {
                        if (bDisable) child.Background = Statistics_color(6);
                        else child.Background = Statistics_color(Disable_level);
                    }
                }
            }
        }

        #endregion
        #region Save Statistics new definition and write to driver & regedit & xml update the setting
        /// <summary>
        /// Save time periode and write to driver & save to xml & set kernel
        /// </summary>
        private void BTN_SAVE_Statistics_Click(object sender, RoutedEventArgs e) {
            // Every key whose background has the disable RGB becomes a disable action in myKeyInfo
            // and gets the disable border. Each child's background is cast to SolidColorBrush,
            // which holds after Reset_Statistics_Color_UI and Update_Statistics_Color_UI have set
            // them.
            BTN_SAVE_Statistics.IsEnabled = false;
            BTN_Restore_statistics.Visibility = Visibility.Collapsed;
            foreach (CheckBox child in canvas_kb.Children) {
                Color StackColor = ((SolidColorBrush)(child.Background)).Color;
                if (StackColor.R == 0x49 && StackColor.G == 0x47 && StackColor.B == 0x5c) {
                    Save_Statistics_KeyInfo(child.Name);
                    child.BorderBrush = ActionType_color(FlexiKey.KeyGlobal.KeyActionType.disable);
                }
            }
            // If the keyboard switch is off, turning it on raises ValueChanged, which sets the
            // profile's keyboard flag and saves; otherwise the profile is saved directly.
            // Repainting from the log then clears the marks from the backgrounds, and the disabled
            // keys show through their borders.
            if (SL_FlexiKey_KB_status.Value == 0) SL_FlexiKey_KB_status.Value = 1;
            else SaveCurrentProfile(iNowIndex, xmlFileName);
            Update_Statistics_Color_UI(sta);
        }
        private void Save_Statistics_KeyInfo(string CheckBoxName) {
            // Names without a myKeyInfo entry are ignored; only ActionType changes, so other
            // stored action data stays on the entry.
            int current_index = myKeyInfo.FindIndex(delegate (FlexiKey.KeyInfo key) {
                return key.CheckBoxName.Equals(CheckBoxName);
            });
            if (current_index == -1) return;
            myKeyInfo[current_index].ActionType = FlexiKey.KeyGlobal.KeyActionType.disable;
        }
        private void BTN_Restore_statistics_Click(object sender, RoutedEventArgs e) {
            // Drops unsaved marks: the quick-disable boxes are unchecked and the keys are
            // repainted from the last log.
            BTN_SAVE_Statistics.IsEnabled = false;
            BTN_Restore_statistics.Visibility = Visibility.Collapsed;

            CB_Quick_DIS0.IsChecked = false;
            CB_Quick_DIS4.IsChecked = false;
            CB_Quick_DIS8.IsChecked = false;
            CB_Quick_DIS12.IsChecked = false;
            CB_Quick_DIS16.IsChecked = false;
            CB_Quick_DIS20.IsChecked = false;

            Update_Statistics_Color_UI(sta);
        }
        #endregion

        #endregion
        #endregion
    }
}
