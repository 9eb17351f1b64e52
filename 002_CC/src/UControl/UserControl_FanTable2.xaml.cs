using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Microsoft.Win32;

namespace CC.UControl
{
    /// <summary>
    /// One fan's custom curve: four points of temperature and duty (percent). The first and the
    /// last are fixed; the middle two are edited. The table lives in the registry where the tray
    /// reads it, HKCU\Software\ControlCenter2.0\EC\Fan1-3 (T1-T4, D1-D4, and Default_T2-D3).
    /// Tag is "1" once the table has unsaved edits.
    /// </summary>
    public partial class UserControl_FanTable2 : UserControl
    {
        public delegate void FocusFanTable();
        /// <summary>Raised when the user reaches into this table.</summary>
        public event FocusFanTable FocusFanTableEvent;

        private bool loading;

        public UserControl_FanTable2()
        {
            InitializeComponent();
        }

        private static string Key(int fan)
        {
            return "HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\EC\\Fan" + fan;
        }

        private static int Read(int fan, string name)
        {
            return Convert.ToInt32(Registry.GetValue(Key(fan), name, 0) ?? 0);
        }

        private void Show(int t2, int d2, int t3, int d3, int fan)
        {
            loading = true;
            T1.Text = Read(fan, "T1").ToString();
            D1.Value = Read(fan, "D1");
            T2.Text = t2.ToString();
            D2.Value = d2;
            T3.Text = t3.ToString();
            D3.Value = d3;
            T4.Text = "100";
            D4.Value = 100;
            loading = false;
        }

        /// <summary>Shows the stored curve of fan 1, 2 or 3.</summary>
        public void Init(int fan)
        {
            Show(Read(fan, "T2"), Read(fan, "D2"), Read(fan, "T3"), Read(fan, "D3"), fan);
            Tag = "0";
        }

        /// <summary>Returns the curve to the firmware's defaults, stored as the current curve.</summary>
        public void Set_defult_FanTable(int fan)
        {
            Show(Read(fan, "Default_T2"), Read(fan, "Default_D2"), Read(fan, "Default_T3"), Read(fan, "Default_D3"), fan);
            Save_FanTable(fan);
        }

        /// <summary>Stores the shown curve for the tray, which sends it on the custom fan mode.</summary>
        public void Save_FanTable(int fan)
        {
            Registry.SetValue(Key(fan), "T2", Convert.ToInt32(T2.Text), RegistryValueKind.DWord);
            Registry.SetValue(Key(fan), "D2", (int)D2.Value, RegistryValueKind.DWord);
            Registry.SetValue(Key(fan), "T3", Convert.ToInt32(T3.Text), RegistryValueKind.DWord);
            Registry.SetValue(Key(fan), "D3", (int)D3.Value, RegistryValueKind.DWord);
            Tag = "0";
        }

        /// <summary>Marks point index (1-4) as the one being edited; 0 marks none.</summary>
        public void change_select_T(int index)
        {
            TextBox[] temps = { T1, T2, T3, T4 };
            for (int i = 0; i < temps.Length; i++)
                temps[i].BorderBrush = i + 1 == index ? Brushes.Orange : Brushes.Gray;
        }

        private void Point_Changed(object sender, RoutedEventArgs e)
        {
            if (!loading)
                Tag = "1";
        }

        private void UserControl_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            FocusFanTableEvent?.Invoke();
        }
    }
}
