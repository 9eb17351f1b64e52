/*
 * Drives a circular brightness dial: clicks, drags and wheel turns become a value from 0 to 100.
 * The value is shown in T_value, drawn by rotating R_handle and setting Arc_layer3's end angle,
 * and written through Brightness.Write_Brightness. A WMI brightness-event watcher, started when
 * the control loads, reads the level back and redraws the dial through set_value_UI on the UI
 * thread. Update_UI and set_value_UI map between angle and value in opposite directions, both
 * using handle_spac.
 */
using CC.SystemMonitor;
using Microsoft.Expression.Shapes;
using System;
using System.Management;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace CC.UControl
{
    /// <summary>
    /// UserControl_Brightness.xaml 的互動邏輯
    /// </summary>
    public partial class UserControl_Brightness : UserControl
    {
        /// <summary>
        /// Degrees of dial travel per brightness step: 0 sits at 225, 50 near the top at 359 and
        /// 100 at 134, leaving 135 to 225 at the bottom as a dead zone.
        /// </summary>
        private double handle_spac=Math.Round(2.68, 2);
        #region DLL Funtion
        [DllImport("brightnessGPU.dll", EntryPoint = "SetBrightnessGPU")]
        public static extern bool SetBrightnessGPU(int Brightness);
        #endregion

        /// <summary>
        /// Last value shown on the dial, parsed back from T_value; incoming WMI readings are
        /// compared with it.
        /// </summary>
        private int _T_value;

        public UserControl_Brightness()
        {
            InitializeComponent();
        }

        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            CreateBrightnessEvent();
        }

        //亮度WMI事件
        private void CreateBrightnessEvent()
        {
            string scope = @"root\wmi";
            string _Query = "SELECT * FROM WmiMonitorBrightnessEvent";

            EventWatcherOptions options = new EventWatcherOptions(null, new TimeSpan(0, 0, 1), 1);
            ManagementEventWatcher _Watcher = new ManagementEventWatcher(scope, _Query, options);
            _Watcher.EventArrived += new EventArrivedEventHandler(Watcher_EventArrived);
            _Watcher.Start();
        }
        private void Watcher_EventArrived(object sender, EventArrivedEventArgs e)
        {

            Brightness brightness = new Brightness();
            int value = brightness.Read_Brightness();
            int offset = Math.Abs(value - _T_value);
            // Readings within 8 of the dial are dropped unless they are exactly 0 or 100, so with
            // the dial at 40 a reading of 45 is skipped but a reading of 0 is applied.
            if (offset < 8 && value != 0 && value != 100)
            {
                return;
            }
            // WMI events arrive off the UI thread, so the redraw is queued to the Dispatcher.
            Dispatcher.BeginInvoke(new Action(() =>
            {
                set_value_UI(value);
            }));
        }

        private void Arc_layer_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            Update_UI(e.GetPosition(Arc_layer).X, e.GetPosition(Arc_layer).Y);
        }

        private void Arc_layer_MouseMove(object sender, MouseEventArgs e)
        {
            if (e.LeftButton == MouseButtonState.Pressed)
            {
                Update_UI(e.GetPosition(Arc_layer).X, e.GetPosition(Arc_layer).Y);
            }
        }

        private void Update_UI(double Px, double Py)
        {
            double dx, dy, Angle;
            double r = Arc_layer.Width / 2;
            dx = Px - r; //68 = Arc width /2 
            if (Py < r)
                dy = r - Py; //68 = Arc width /2 
            else
                dy = -Py + r;

            //Convert Angle to [0,360]
            Angle = Math.Floor(GetAngleDegree(new Point(0, 0), new Point(dx, dy))); ;
            // Points in the bottom dead zone snap to 225, which maps to zero.
            if (Angle < 225 && Angle > 135)
                Angle = 225;
            double v = 0;
            // Angles 225 to 359 give 0 to 50, and angles 0 to 135 give 50 to 100; for example 270
            // gives floor(45 / 2.68) = 16, and 90 gives 50 + floor(33.58) = 83.
            if (Angle >= 225)
            {
                v = Math.Floor((Angle - 225) / handle_spac);
            }
            else
            {
                v = 50 + Math.Floor(Angle / handle_spac);
            }

            // If the pointer is still on the step already shown, the handle is not redrawn and
            // brightness is not written again.
            if (v == Convert.ToInt32(this.T_value.Text))
                return;

            this.T_value.Text = v.ToString();
            _T_value = Convert.ToInt32(this.T_value.Text);

            RotateTransform rotateTransform1 = new RotateTransform(Angle);
            R_handle.RenderTransform = rotateTransform1;

            Arc_layer3.EndAngle = Angle;

            Brightness brightness = new Brightness();
            brightness.Write_Brightness(Convert.ToInt32(v));
        }


        /// <summary>
        /// Returns clockwise degrees from straight up. A target right of centre gives 270 - 180 =
        /// 90, and one above gives 270 + 90 = 360, which the modulo turns into 0.
        /// </summary>
        private double GetAngleDegree(Point origin, Point target)
        {
            double degree = 270 - Math.Atan2(origin.Y - target.Y, origin.X - target.X) * 180 / Math.PI;
            return degree % 360;
        }

        /// <summary>
        /// Redraws the dial without writing brightness; 75 maps to (75 - 50) * 2.68 = 67 and 20
        /// maps to 225 + 53.6 = 278.6.
        /// </summary>
        public void set_value_UI(double value)
        {
            this.T_value.Text = value.ToString();
            _T_value = Convert.ToInt32(this.T_value.Text);
            double angle;
            if (value > 50)
                angle = (value - 50) * handle_spac;
            else
                angle = 225 + value * handle_spac;

            RotateTransform rotateTransform1 = new RotateTransform(angle);
            R_handle.RenderTransform = rotateTransform1;

            Arc_layer3.EndAngle = angle;
        }

        private void Arc_layer_MouseWheel(object sender, MouseWheelEventArgs e)
        {
            // Moves one step per notch whatever Delta's size, clamped to 0 to 100.
            int value = Convert.ToInt16(this.T_value.Text);
            if (e.Delta > 0)
            {
                value++;
                if (value > 100) value = 100;
            }
            else
            {
                value--;
                if (value < 0) value = 0;
            }
            set_value_UI(value);

            Brightness brightness = new Brightness();
            brightness.Write_Brightness(value);
        }

        public void SetBackLightOFF()
        {

        }
    }
}
