/*
 * A borderless 320 by 120 black window that shows a centred white two-line loading message, opens
 * in the centre of the screen and has no taskbar button.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace CC
{
    /// <summary>
    /// The splash window MainWindow shows while it loads.
    /// </summary>
    public class loading : Window
    {
        public loading()
        {
            Width = 320;
            Height = 120;
            WindowStyle = WindowStyle.None;
            ResizeMode = ResizeMode.NoResize;
            WindowStartupLocation = WindowStartupLocation.CenterScreen;
            ShowInTaskbar = false;
            // Topmost keeps the window above others, since it has no taskbar button to bring it
            // back.
            Topmost = true;
            Background = Brushes.Black;
            Content = new TextBlock
            {
                Text = "Control Center 2.0\nLoading...",
                Foreground = Brushes.White,
                FontSize = 18,
                TextAlignment = TextAlignment.Center,
                HorizontalAlignment = HorizontalAlignment.Center,
                VerticalAlignment = VerticalAlignment.Center
            };
        }
    }
}
