/*
 * Shows screen brightness as a 0–100 dial and keeps it in step with the system both ways. Clicks,
 * drags and wheel turns set the handle, arc and hardware level through Brightness. A WMI
 * brightness-event watcher reads the level back and redraws the dial on the UI thread without
 * writing. _T_value holds the last shown value, which both paths compare against.
 */
namespace CC.UControl {
    using CC.SystemMonitor;
    using Microsoft.Expression.Shapes;
    using System;
    using System.Management;
    using System.Runtime.InteropServices;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Controls.Primitives;
    using System.Windows.Input;
    using System.Windows.Media;
    
    
    /// <summary>
    /// UserControl_Brightness
    /// </summary>
    public partial class UserControl_Brightness : System.Windows.Controls.UserControl {

        [System.Runtime.InteropServices.DllImport("brightnessGPU.dll")]
        public static extern bool SetBrightnessGPU(int Brightness);

        /// <summary>
        /// Degrees of dial travel per brightness step. 135 degrees on each side of the top divided
        /// by 2.68 gives about 50 steps per half.
        /// </summary>
        private double handle_spac = Math.Round(2.68, 2);
        private int _T_value = 0;

        public UserControl_Brightness() {
            InitializeComponent();
        }

        private void UserControl_Loaded(object sender, RoutedEventArgs e) {
            CreateBrightnessEvent();
        }

        private void CreateBrightnessEvent() {
            string _scope = @"root\wmi";
            string _query = "SELECT * FROM WmiMonitorBrightnessEvent";
            // A null context, a one-second timeout and a block size of one, so events arrive one
            // at a time.
            EventWatcherOptions _options = new EventWatcherOptions(null, new TimeSpan(0, 0, 1), 1);
            // The watcher is held only by this local and its handler, so each Loaded event starts
            // another one.
            ManagementEventWatcher watcher = new ManagementEventWatcher(_scope, _query, _options);
            watcher.EventArrived += new EventArrivedEventHandler(Watcher_EventArrived);
            watcher.Start();
        }

        /// <summary>
        /// Runs on a WMI thread, so the dial is only touched through Dispatcher.BeginInvoke.
        /// </summary>
        private void Watcher_EventArrived(object sender, EventArrivedEventArgs e) {
            Brightness brightness = new Brightness();
            int tmpBri = brightness.Read_Brightness();
            // Readings within 8 of the dial value are dropped unless they are 0 or 100. With
            // _T_value 40, a reading of 45 is ignored, while 48 redraws the dial.
            if (Math.Abs(tmpBri - _T_value) < 8 && tmpBri != 0 && tmpBri != 100) {
                return;
            }
            Dispatcher.BeginInvoke(new Action(() => {
                set_value_UI(tmpBri);
            }));
        }

        private void Arc_layer_MouseLeftButtonDown(object sender, MouseButtonEventArgs e) {
            Point P = e.GetPosition(Arc_layer);
            Update_UI(P.X, P.Y);
        }

        private void Arc_layer_MouseMove(object sender, MouseEventArgs e) {
            
            if (e.LeftButton == MouseButtonState.Pressed) {
                Point P = e.GetPosition(Arc_layer);
                Update_UI(P.X, P.Y);
            }
        }

        private void Update_UI(double Px, double Py) {
            double x, y;
            double radius = Arc_layer.Width / 2;

            // Both branches give y = radius - Py, which puts the origin at the centre with y
            // growing upward.
            x = Px - radius;
            if (Py < radius) {
                y = radius - Py;
            } else {
                y = (-1) * Py + radius;
            }

            // 获取角度值
            double angle_value = Math.Floor(GetAngleDegree(new Point(0, 0), new Point(x, y)));
            // Angles from 135 to 225 fall in the gap at the bottom of the dial and snap to 225,
            // the zero end.
            if (angle_value < 225 && angle_value > 135)
                angle_value = 225;
            double t_value = 0;
            // 270 degrees gives floor(45 / 2.68) = 16, and 90 degrees gives 50 + floor(33.58) =
            // 83.
            if (angle_value >= 225) {
                t_value = Math.Floor((angle_value - 225) / handle_spac);
            } else {
                t_value = 50 + Math.Floor(angle_value / handle_spac);
            }
            // Skipping an unchanged value stops small drags from rewriting the brightness.
            if (t_value == Convert.ToInt32(T_value.Text))
                return;
            T_value.Text = t_value.ToString();
            _T_value = Convert.ToInt32(T_value.Text);

            //旋轉 Handle
            RotateTransform rotateTransform = new RotateTransform(angle_value);
            R_handle.RenderTransform = rotateTransform;
            // 設定亮度
            Arc_layer3.EndAngle = angle_value;

            Brightness brightness = new Brightness();
            brightness.Write_Brightness((int)t_value);
        }

        /// <summary>
        /// Measures clockwise from straight up: above is 0, right is 90, below 180 and left 270.
        /// The sum stays between 90 and 450, so the remainder is never negative.
        /// </summary>
        private double GetAngleDegree(Point origin, Point target) {
            return (270 - Math.Atan2(origin.Y - target.Y, origin.X - target.X) * 180 / Math.PI) % 360;
        }

        /// <summary>
        /// Reverses the Update_UI mapping and only redraws. Value 80 gives (80 - 50) × 2.68 = 80.4
        /// degrees, and 20 gives 225 + 53.6 = 278.6.
        /// </summary>
        public void set_value_UI(double value) {
            T_value.Text = value.ToString();
            _T_value = Convert.ToInt32(T_value.Text);

            double angle_value = 0;
            if (value > 50)
                angle_value = ((value - 50) * handle_spac);
            else
                angle_value = (225 + value * handle_spac);
            // 旋轉 Handle
            RotateTransform rotateTransform = new RotateTransform(angle_value);
            R_handle.RenderTransform = rotateTransform;
            Arc_layer3.EndAngle = angle_value;
        }

        private void Arc_layer_MouseWheel(object sender, MouseWheelEventArgs e) {
            // Each wheel event moves one step, clamped to 0–100, and the dial is redrawn before
            // the level is written.
            int value = Convert.ToInt16(T_value.Text);
            if (e.Delta > 0) {
                value = value + 1;
                if (value > 100) {
                    value = 100;
                }
            } else {
                value = value - 1;
                if (value < 0) {
                    value = 0;
                }
            }

            set_value_UI(value);

            Brightness brightness = new Brightness();
            brightness.Write_Brightness(value);
        }

        public void SetBackLightOFF() {
        }
    }
}
