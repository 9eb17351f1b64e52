/*
 * Manages the profile list and the three mode buttons of the key page: switching, adding,
 * deleting, renaming, importing and exporting profiles. _profileInfo holds one ProfileInfo per
 * list entry at the same position, and iNowIndex names the profile whose keys are loaded into
 * myKeyInfo. A change of selection saves the outgoing profile through SaveCurrentProfile before
 * iNowIndex moves, and LoadProfile then fills myKeyInfo from the new one. List entries are rebuilt
 * from _profileInfo, so names and icons live in ProfileInfo and the list only shows them. The mode
 * buttons end with UpdateUI_KB_Mouse_Status, which stops any recording or statistics run.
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
using Microsoft.Win32;
using System.Windows.Interop;

namespace CC {
    public partial class Page_FlexiKey : UserControl {
        #region  Flexikey global event
        /// <summary>
        /// Handles every selection change in the profile list, including those raised when code
        /// clears the list or sets SelectedIndex. An empty list, as during Items.Clear, still calls
        /// SaveCurrentProfile, which then writes the file without copying myKeyInfo. The save must
        /// come before iNowIndex is reassigned, because SaveCurrentProfile copies myKeyInfo into
        /// _profileInfo at the index it is given; saving afterwards would put the old keys into the
        /// new profile. Any exception is swallowed by the empty catch.
        /// </summary>
        private void listBox_profile_SelectionChanged(object sender, SelectionChangedEventArgs e) {                        
            try {
                
                if (0 == listBox_profile.Items.Count)
                {
                    SaveCurrentProfile(iNowIndex, xmlFileName);
                    return;
                }
                
                Console.WriteLine("iNowIndex=" + iNowIndex +
                                  "  listBox_profile.SelectedIndex=" + listBox_profile.SelectedIndex);
                
                // Returning when the index is unchanged absorbs the events raised when callers set
                // iNowIndex before moving the selection, or when code reselects the profile that
                // is already loaded.
                if (iNowIndex == listBox_profile.SelectedIndex) return; //同個List select event 不處理

                //更新之前的Profile
                SaveCurrentProfile(iNowIndex, xmlFileName);                             
                Console.WriteLine("更新目前選擇的Profile");

                //repaint profile list
                for (int i = 0; i < listBox_profile.Items.Count; i++) {
                    UControl.UserControl_profile item;
                    item = (UControl.UserControl_profile)listBox_profile.Items[i];

                    if (i == listBox_profile.SelectedIndex) _profileInfo[i].IsSelected = true;
                    else _profileInfo[i].IsSelected = false;                    
                }
                //save new selectIndex
                iNowIndex = listBox_profile.SelectedIndex;                                        
                //load new Profile 
                LoadProfile(iNowIndex);
                // By this point LoadProfile has replaced myKeyInfo and reset the sliders and the
                // key selection for the new profile.
                Console.WriteLine("Load new Profile = " + iNowIndex);
                              
            } catch { }
        }
        private void BTN_profile_add_Click(object sender, RoutedEventArgs e) {
            listBox_profile.Focus();            
            AddProfile();
        }
        
        private void BTN_profile_delete_Click(object sender, RoutedEventArgs e) {
            DeleteProfile();
        }
        private void BTN_profile_export_Click(object sender, RoutedEventArgs e) {
            ExportProfile();
        }
        
        private void BTN_profile_import_Click(object sender, RoutedEventArgs e) {

            ImportProfile();
        }
        
        #region Profile button event
        /// <summary>
        /// Adds one empty profile, up to twelve in all, and makes it the selected one. The outgoing
        /// profile is saved first, then the new entry goes into the list and into _profileInfo, and
        /// the final SelectedIndex change runs listBox_profile_SelectionChanged, which loads the
        /// new, empty profile into myKeyInfo.
        /// </summary>
        private void AddProfile() {
            //Max to 12 implement
            if (12 <= listBox_profile.Items.Count) {
                // At twelve entries nothing is added; the warning fades from opacity 0 to 1 over
                // three seconds and, with AutoReverse, back to 0 over three more.
                NumProfileWarning.Text = _strProfileLimitNotice;
                DoubleAnimation da1 = new DoubleAnimation();
                da1.From = 0;
                da1.To = 1;
                da1.Duration = new Duration(new TimeSpan(0, 0, 3));
                da1.AutoReverse = true;
                da1.RepeatBehavior = new RepeatBehavior(1);
                NumProfileWarning.BeginAnimation(TextBlock.OpacityProperty, da1);
                return;
            }

            //---UI動作
            if (0 != listBox_profile.Items.Count) {
                // Clearing the flag here leaves the new profile as the only one marked selected
                // once it is added.
                _profileInfo[iNowIndex].IsSelected = false;
                Console.WriteLine("save add profile = " + iNowIndex);
                SaveCurrentProfile(iNowIndex, xmlFileName);
            }
            //Select all Profiles' name
            List<string> profileName = new List<string>();
            int emptyNameIndex = -1;
            foreach (UControl.UserControl_profile item in listBox_profile.Items)
            {
                profileName.Add(item.T_porfileName.Text.ToString());
            }
            //find the first default name that is not used yet
            for (int i=0;i<12;i++)
            {
                // Picks the lowest default number not taken by an existing name. Example: with
                // names Profile0, Profile2 and Home, the loop finds Profile0 used, Profile1 free,
                // and stops at 1. Names are compared exactly, so a renamed profile frees its
                // number.
                bool usedInList = false;
                foreach (string name in profileName)
                {
                    if(name.Equals(_strProfile+i.ToString()))
                    {
                        usedInList = true;
                    }
                }

                if (!usedInList)
                {
                    emptyNameIndex = i;
                    break;
                }
            }

            //uiProfile
            UControl.UserControl_profile item2 = new UControl.UserControl_profile();
            item2.T_porfileName.Text = _strProfile + listBox_profile.Items.Count.ToString();
            if (emptyNameIndex != -1)
            {
                item2.T_porfileName.Text = _strProfile + emptyNameIndex;
            }
            listBox_profile.Items.Add(item2);

            if (2 <= listBox_profile.Items.Count)
            {
                // With no selection the list is pointed at its first entry before the new one is
                // selected below.
                if (-1 == listBox_profile.SelectedIndex)
                {
                    listBox_profile.SelectedIndex = 0;
                }
                UControl.UserControl_profile item1 = (UControl.UserControl_profile)listBox_profile.Items[listBox_profile.SelectedIndex];
            }
            //---內部Profile info
            FlexiKey.ProfileInfo info = new FlexiKey.ProfileInfo();
            info.ProfileName = item2.T_porfileName.Text;
            info.ProfileIconPath = "";
            info.IsSelected = true;
            info.ProfileIndex = listBox_profile.Items.Count - 1;
            // The info must be in _profileInfo before SelectedIndex moves, because the selection
            // handler indexes _profileInfo by the new position. ProfileIndex records that position
            // at creation only.
            _profileInfo.Add(info);
            // Raises listBox_profile_SelectionChanged, which saves the old profile again, marks
            // this one selected and loads its empty key set. For the very first profile iNowIndex
            // is already 0, so the handler returns without loading.
            listBox_profile.SelectedIndex = listBox_profile.Items.Count - 1;
            listBox_profile.ScrollIntoView(listBox_profile.SelectedItem);
        }

        /// <summary>
        /// Removes the selected profile and falls back to the first remaining one. The last profile
        /// can't be removed; the same fading warning as in AddProfile shows instead.
        /// </summary>
        private void DeleteProfile() {
            listBox_profile.Focus();
            if (1 == listBox_profile.Items.Count) {
                NumProfileWarning.Text = _strLastOneProfile;
                DoubleAnimation da1 = new DoubleAnimation();
                da1.From = 0;
                da1.To = 1;
                da1.Duration = new Duration(new TimeSpan(0, 0, 3));
                da1.AutoReverse = true;
                da1.RepeatBehavior = new RepeatBehavior(1);
                NumProfileWarning.BeginAnimation(TextBlock.OpacityProperty, da1);
                return;
            }

            // Only the removed entry carried IsSelected, so once entry 0 is flagged the rebuild
            // selects the first profile. iNowIndex is set to 0 first, so the selection the rebuild
            // raises saves nothing over another profile.
            _profileInfo.RemoveAt(listBox_profile.SelectedIndex);
            _profileInfo[0].IsSelected = true;
            iNowIndex = 0;

            // Rebuilding the list selects entry 0 because it is the flagged one, and since
            // iNowIndex already matches, the handler raised by that selection returns early.
            // LoadProfile then fills myKeyInfo from the new first profile.
            Update_Profile_List();
            LoadProfile(iNowIndex);
        }

        /// <summary>
        /// A valid file replaces every profile and is then written over the main profile file.
        /// </summary>
        private void ImportProfile() {

            OpenFileDialog openFileDialog = new OpenFileDialog();
            openFileDialog.Title = "Import profile";
            openFileDialog.Filter = "XML Files (*.xml)|*.xml";
            if (true == openFileDialog.ShowDialog()) {
                // LoadXml replaces _profileInfo only when the file exists, parses and holds at
                // least one profile; otherwise the current profiles stay and the message box is
                // shown.
                if (true == LoadXml(openFileDialog.FileName)) {
                    // Set before the list is rebuilt so the selection handler raised inside
                    // Update_Profile_List sees the flagged index as current and returns; with no
                    // flagged profile FindIndex gives -1.
                    iNowIndex = _profileInfo.FindIndex(info => info.IsSelected);
                    Update_Profile_List();
                    // Writes the imported profiles over the main profile file, so the next Init
                    // loads them.
                    FlexiKey.XmlRW.Save2Xml(_profileInfo, xmlFileName);
                } else {
                    System.Windows.MessageBox.Show("The format is not correct in this profile!", "Load fail", MessageBoxButton.OK, MessageBoxImage.Asterisk);
                }
            }
        }
        /// <summary>
        /// Exports by calling SaveCurrentProfile with the chosen path: the current keys are first
        /// copied into their profile, then every profile, not only the current one, is written to
        /// that file, and the driver is reapplied.
        /// </summary>
        private void ExportProfile() {
            SaveFileDialog saveFileDialog = new SaveFileDialog();
            saveFileDialog.Title = "Export profile";
            saveFileDialog.Filter = "XML Files (*.xml)|*.xml";
            if (true == saveFileDialog.ShowDialog()) {
                if (saveFileDialog.FileName != "") 
                    SaveCurrentProfile(iNowIndex, saveFileDialog.FileName);
            }
        }
        /// <summary>
        /// Refills the list from _profileInfo and selects the last entry flagged IsSelected,
        /// setting iNowIndex to it. Clearing raises the selection handler with an empty list, which
        /// saves without copying keys.
        /// </summary>
        private void Update_Profile_List() {
            listBox_profile.Items.Clear();
            foreach (FlexiKey.ProfileInfo item in _profileInfo) {
                UControl.UserControl_profile item1 = new UControl.UserControl_profile();
                item1.T_porfileName.Text = item.ProfileName;
                item1.ImageFileName = item.ProfileIconPath;
                listBox_profile.Items.Add(item1);
                if (item.IsSelected) {
                    // Setting SelectedItem raises listBox_profile_SelectionChanged before
                    // iNowIndex is updated on the next line, so callers set iNowIndex to the
                    // flagged index beforehand; otherwise that handler would save myKeyInfo into
                    // whatever profile iNowIndex still named.
                    listBox_profile.SelectedItem = item1;
                    iNowIndex = listBox_profile.Items.Count - 1;

                }

            }
            listBox_profile.ScrollIntoView(listBox_profile.SelectedItem);
            // With no flagged profile SelectedIndex is -1; the lookup inside LoadProfile then
            // throws and its catch writes the message to the console, so no keys load.
            LoadProfile(listBox_profile.SelectedIndex);
        }
        /// <summary>
        /// Double click on a profile icon opens the edit dialog
        /// </summary>
        private void listBox_profile_MouseDoubleClick(object sender, MouseButtonEventArgs e) {
            // Opens the edit panel only for a double click that lands on an Image element with the
            // right button up. The type test is exact, so a subclass of Image does not count. The
            // main grid and page buttons stay disabled until Cancel or OK.
            DependencyObject source = (DependencyObject)e.OriginalSource;
            if (source.GetType() != typeof(Image)) return;
            if (e.RightButton == MouseButtonState.Pressed) return;
            grid_page_key_mouse.IsEnabled = false;
            FlexiKey_PageBTN.IsEnabled = false;
            int index = listBox_profile.SelectedIndex;
            TB_new_profile_name.Text = _profileInfo[index].ProfileName;
            // LoadImage sets profile_ImagePath, which only OK copies into the profile, so Cancel
            // leaves the stored icon untouched even after a new image was picked.
            LoadImage(_profileInfo[index].ProfileIconPath);
            grid_profile_custom.Visibility = Visibility.Visible;
        }
        private void BTN_ProfileCustom_Cancel_Click(object sender, RoutedEventArgs e) {
            grid_page_key_mouse.IsEnabled = true;
            FlexiKey_PageBTN.IsEnabled = true;
            grid_profile_custom.Visibility = Visibility.Collapsed;
        }
        /// <summary>
        /// Stores the new name and icon in the profile at iNowIndex, saves, and rebuilds the list
        /// directly instead of through Update_Profile_List, so no profile is reloaded. Clearing
        /// raises the selection handler with an empty list; restoring the old SelectedIndex raises
        /// it again, and since iNowIndex already matches it returns.
        /// </summary>
        private void BTN_ProfileCustom_OK_Click(object sender, RoutedEventArgs e) {
            _profileInfo[iNowIndex].ProfileName = TB_new_profile_name.Text;
            _profileInfo[iNowIndex].ProfileIconPath = profile_ImagePath;
            SaveCurrentProfile(iNowIndex, xmlFileName);
            int selectedIndex = listBox_profile.SelectedIndex;
            listBox_profile.Items.Clear();
            for (int i = 0; i < _profileInfo.Count; i++) {
                UControl.UserControl_profile item = new UControl.UserControl_profile();
                item.T_porfileName.Text = _profileInfo[i].ProfileName;
                item.ImageFileName = _profileInfo[i].ProfileIconPath;
                listBox_profile.Items.Add(item);
            }
            listBox_profile.Focus();
            listBox_profile.SelectedIndex = selectedIndex;
            grid_page_key_mouse.IsEnabled = true;
            FlexiKey_PageBTN.IsEnabled = true;
            grid_profile_custom.Visibility = Visibility.Collapsed;
        }
        private void Image_new_profile_image_MouseDown(object sender, MouseButtonEventArgs e) {
            OpenFileDialog openFileDialog = new OpenFileDialog();
            openFileDialog.Title = "Import image";
            openFileDialog.Filter = "PNG Files (*.png)|*.png";
            // Only PNG files can be chosen here; LoadImage also takes JPG and other paths that
            // come from stored profiles.
            if (true == openFileDialog.ShowDialog()) LoadImage(openFileDialog.FileName);
        }
        /// <summary>
        /// Show profile image, default image if the file is missing
        /// </summary>
        private void LoadImage(string filename) {
            profile_ImagePath = filename;
            // A missing file or an empty name shows the packaged default image, so a profile whose
            // icon file was moved still displays.
            if (!File.Exists(profile_ImagePath) || filename == "") {
                Image_new_profile_image.Source = new System.Windows.Media.Imaging.BitmapImage(new Uri("/CC;component/Image/Page_FlexiKey/profile/btn_profile_normal.png", UriKind.RelativeOrAbsolute));
            } else if (filename.Contains(".png") || filename.Contains(".jpg")) {
                FileStream stream = new FileStream(filename, FileMode.OpenOrCreate, FileAccess.Read);
                System.Windows.Media.Imaging.BitmapDecoder decoder = System.Windows.Media.Imaging.BitmapDecoder.Create(stream, System.Windows.Media.Imaging.BitmapCreateOptions.None, System.Windows.Media.Imaging.BitmapCacheOption.None);
                Image_new_profile_image.Source = decoder.Frames[0];
            } else {
                System.Drawing.Icon icon = System.Drawing.Icon.ExtractAssociatedIcon(filename);
                ImageSource iconSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(
                        icon.Handle,
                        Int32Rect.Empty,
                        System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions());
                Image_new_profile_image.Source = iconSource;
            }
        }
        #endregion
        #region Mouse/KB main button control
        /// <summary>
        /// Each mode button sets which grids show and where grid_description sits (right margin 507
        /// in both macro modes, 0 in statistics), then calls UpdateUI_KB_Mouse_Status, which ends
        /// recording and statistics runs and clears the key selection. The keyboard mode shows both
        /// the key grid and the on-screen keyboard.
        /// </summary>
        private void RBTN_MacroKB_Checked(object sender, RoutedEventArgs e) {
            grid_page_key_mouse.Visibility = Visibility.Visible;
            grid_Keyboard.Visibility = Visibility.Visible;
            grid_statistics.Visibility = Visibility.Collapsed;
            grid_profile_BTN.Visibility = Visibility.Visible;
            Thickness grid_Movemargin = new Thickness();
            grid_Movemargin.Right = 507;
            grid_Movemargin.Top = 73;
            grid_description.Margin = grid_Movemargin;
            UpdateUI_KB_Mouse_Status();
        }
        
        /// <summary>
        /// The mouse mode hides the on-screen keyboard and keeps the key grid and profile buttons.
        /// </summary>
        private void RBTN_MacroMouse_Checked(object sender, RoutedEventArgs e) {
            grid_page_key_mouse.Visibility = Visibility.Visible;
            grid_Keyboard.Visibility = Visibility.Collapsed;
            grid_statistics.Visibility = Visibility.Collapsed;
            grid_profile_BTN.Visibility = Visibility.Visible;
            Thickness grid_Movemargin = new Thickness();
            grid_Movemargin.Right = 507;
            grid_Movemargin.Top = 73;
            grid_description.Margin = grid_Movemargin;
            UpdateUI_KB_Mouse_Status();
        }
        
        /// <summary>
        /// Statistics mode keeps the on-screen keyboard, since the counts are painted onto its
        /// keys, and hides the key grid and profile buttons, so profiles can't be switched in this
        /// mode.
        /// </summary>
        private void RBTN_statistics_Checked(object sender, RoutedEventArgs e) {
            grid_page_key_mouse.Visibility = Visibility.Collapsed;
            grid_Keyboard.Visibility = Visibility.Visible;
            grid_statistics.Visibility = Visibility.Visible;
            grid_profile_BTN.Visibility = Visibility.Collapsed;
            Thickness grid_Movemargin = new Thickness();
            grid_Movemargin.Right = 0;
            grid_Movemargin.Top = 73;
            grid_description.Margin = grid_Movemargin;
            UpdateUI_KB_Mouse_Status();
        }
        
        
        private void BTN_Reset_Click(object sender, RoutedEventArgs e) {
            
        }
        
        private void BTN_SAVE_Click(object sender, RoutedEventArgs e) {
            
        }

        #endregion

        #endregion
    }
}
