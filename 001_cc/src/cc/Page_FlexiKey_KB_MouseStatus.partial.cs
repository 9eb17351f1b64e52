/*
 * Keeps the keyboard and mouse enable switches in step. Each switch is a slider with values 0 or
 * 1, mirrored by a pair of radio buttons; the radio handlers only set the slider, and the slider's
 * ValueChanged writes the state into the current profile, the registry and the profile file, and
 * reapplies the driver through SaveCurrentProfile. Until Init sets InitOK, ValueChanged returns at
 * once, so Init can set the sliders without saving. UpdateUI_KB_Mouse_Status is the common refresh
 * after a mode or state change.
 */
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Animation;
using Microsoft.Win32;
using System.Windows.Interop;

namespace CC {
    public partial class Page_FlexiKey : UserControl {

        #region Global KB/Mouse Status UI contorl
        private void SL_FlexiKey_Mouse_status_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e) {            
            if (false == InitOK) return;
            // Only exactly 1.0 counts as enabled. Checking the radio button runs its Checked
            // handler, which sets the slider to the value it already has, so ValueChanged is not
            // raised again.
            if (1.0 == SL_FlexiKey_Mouse_status.Value) {
                _profileInfo[iNowIndex].IsMouseEnable = true;
                RBTN_MouseStatus_Enable.IsChecked = true;
            }
            else {
                _profileInfo[iNowIndex].IsMouseEnable = false;
                RBTN_MouseStatus_disable.IsChecked = true;
            }
            Global.RW_REG.FlexiKey_Mouse_Enable = (int)SL_FlexiKey_Mouse_status.Value; //Reg Save
            SaveCurrentProfile(iNowIndex, xmlFileName);
            UpdateUI_KB_Mouse_Status();
            
        }
        private void SL_FlexiKey_KB_status_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e) {        
            if (false == InitOK) return;
            if (1.0 == SL_FlexiKey_KB_status.Value) {
                _profileInfo[iNowIndex].IsKbEnable = true;
                RBTN_KBStatus_Enable.IsChecked = true;
            }
            else {
                _profileInfo[iNowIndex].IsKbEnable = false;
                RBTN_KBStatus_disable.IsChecked = true;
            }
            //Save button status                    
            CC.Global.RW_REG.FlexiKey_KB_Enable = (int)SL_FlexiKey_KB_status.Value; //Reg Save                        
            // The refresh is skipped in statistics mode because UpdateUI_KB_Mouse_Status would
            // stop a running statistics session.
            SaveCurrentProfile(iNowIndex, xmlFileName);
            //if not in statistics mode
            if (false == RBTN_statistics.IsChecked) UpdateUI_KB_Mouse_Status();
        }
        #region Keyboard Disable event
        private void RBTN_KBStatus_disable_Checked(object sender, RoutedEventArgs e) {
            SL_FlexiKey_KB_status.Value = 0;
        }

        private void RBTN_KBStatus_Enable_Checked(object sender, RoutedEventArgs e) {
            SL_FlexiKey_KB_status.Value = 1;
        }
        #endregion
        #region Mouse Disable event
        private void RBTN_MouseStatus_disable_Checked(object sender, RoutedEventArgs e) {
            SL_FlexiKey_Mouse_status.Value = 0;
        }

        private void RBTN_MouseStatus_Enable_Checked(object sender, RoutedEventArgs e) {
            SL_FlexiKey_Mouse_status.Value = 1;
        }
        #endregion
        #region Update KB/Mouse button UI
        /// <summary>
        /// Stops recording and statistics first, then shows the slider of the current mode and the
        /// dimming overlay when that device is disabled; statistics mode hides both sliders and
        /// disables the on-screen keyboard. It ends by resetting statistics colors and the key
        /// selection, so every mode switch starts from a clean editor.
        /// </summary>
        private void UpdateUI_KB_Mouse_Status() {
            //Add for hook and stop statistics
            if (false == InitOK) return;
            Stop_HookFunction();
            Start_Statistics_Function(false);
            
            if (true == RBTN_MacroKB.IsChecked) {
                SL_FlexiKey_KB_status.Visibility = Visibility.Visible;
                SL_FlexiKey_Mouse_status.Visibility = Visibility.Collapsed;
                grid_Keyboard.IsEnabled = true;
                
                if (1.0 == SL_FlexiKey_KB_status.Value) grid_Disable_background.Visibility = Visibility.Collapsed;
                else grid_Disable_background.Visibility = Visibility.Visible;
                
            } else if (true == RBTN_MacroMouse.IsChecked) {
                SL_FlexiKey_KB_status.Visibility = Visibility.Collapsed;
                SL_FlexiKey_Mouse_status.Visibility = Visibility.Visible;
                if (1.0 == SL_FlexiKey_Mouse_status.Value) grid_Disable_background.Visibility = Visibility.Collapsed;
                else grid_Disable_background.Visibility = Visibility.Visible;
            } else {
                SL_FlexiKey_KB_status.Visibility = Visibility.Collapsed;
                SL_FlexiKey_Mouse_status.Visibility = Visibility.Collapsed;
                grid_Disable_background.Visibility = Visibility.Collapsed;
                grid_Keyboard.IsEnabled = false;
            }
            Reset_Statistics_Color_UI();
            Cancel_KB_Mouse_UI();
        }
        #endregion
        /// <summary>
        /// Reload KB/Mouse enable status from registry
        /// </summary>
        public void Flexikey_Disable_Enable() {
            // Blocks the calling thread for 300 ms, then copies the registry flags into the
            // sliders; a changed value raises ValueChanged, which updates the profile and saves
            // it.
            Thread.Sleep(300);
            if (Global.RW_REG.FlexiKey_KB_Enable == 1) SL_FlexiKey_KB_status.Value = 1.0;
            else SL_FlexiKey_KB_status.Value = 0;
            if (Global.RW_REG.FlexiKey_Mouse_Enable == 1) SL_FlexiKey_Mouse_status.Value = 1.0;
            else SL_FlexiKey_Mouse_status.Value = 0;
        }
        #endregion
    }
}
