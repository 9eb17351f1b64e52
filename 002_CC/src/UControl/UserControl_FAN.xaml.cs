/*
 * Spins a two-layer fan image at a rate set by Value. On load both layers get one shared rotation,
 * and a storyboard turns its angle from 360 to 0 every two seconds, repeating forever and starting
 * paused. Setting Value to a different number calls UpdateSpeedRatio, which pauses the spin at
 * zero and otherwise scales the storyboard's speed.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Animation;

namespace CC.UControl
{
    public partial class UserControl_FAN : UserControl
    {
        private int _value = 0;

        public int Value
        {
            get { return this._value; }
            set
            {
                if (this._value != value)
                {
                    this._value = value;
                    this.UpdateSpeedRatio();
                }
            }
        }

        Storyboard storyboard = new Storyboard();
        DoubleAnimation doubleAnimation = new DoubleAnimation();
        RotateTransform rotate = new RotateTransform();

        public UserControl_FAN()
        {
            InitializeComponent();
        }
        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            // Sharing one RotateTransform means that animating its Angle turns both layers
            // together.
            this.R_FanLayer2.RenderTransform = rotate;
            this.R_FanLayer3.RenderTransform = rotate;
            this.storyboard.RepeatBehavior = RepeatBehavior.Forever;
            //--速度倍数
            this.storyboard.SpeedRatio = 1;

            this.doubleAnimation.From = 360;
            this.doubleAnimation.To = 0;
            this.doubleAnimation.Duration = new Duration(new TimeSpan(0, 0, (int)(2)));
            //--绑定于rotate的Angle值
            Storyboard.SetTarget(this.doubleAnimation, R_FanLayer2);
            // This second SetTarget replaces the first, so the animation runs on R_FanLayer3, and
            // the shared transform still rotates R_FanLayer2 with it.
            Storyboard.SetTarget(this.doubleAnimation, R_FanLayer3);
            Storyboard.SetTargetProperty(this.doubleAnimation, new PropertyPath("RenderTransform.Angle"));
            this.storyboard.Children.Add(this.doubleAnimation);
            //--将时钟层放入底层开启动画关闭再启动   可解决打开ui时第一次转动不平顺问题
            this.storyboard.Begin();
            this.storyboard.Pause();
        }


        private void UpdateSpeedRatio()
        {
            if (this._value.Equals(0))
            {
                this.storyboard.Pause();
            }
            else
            {
                // At Value 20 the ratio is 1.0, one turn every two seconds. At Value 40 it is 2.0,
                // one turn per second.
                this.storyboard.SetSpeedRatio(_value * 0.05);//---调整转速速度和整体转动速度
                this.storyboard.Resume();
            }
        }
    }
}
