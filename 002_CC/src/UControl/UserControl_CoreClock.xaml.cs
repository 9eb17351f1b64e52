using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Shapes;

namespace CC.UControl
{
    /// <summary>
    /// The clock gauge: a row of bars, lit up to the clock's position.
    /// </summary>
    public partial class UserControl_CoreClock : UserControl
    {
        const int Bars = 40;
        static readonly Brush Lit = new SolidColorBrush(Color.FromRgb(0xFF, 0x78, 0x00));
        static readonly Brush Unlit = new SolidColorBrush(Color.FromRgb(0x3C, 0x3C, 0x3C));

        public UserControl_CoreClock()
        {
            InitializeComponent();
            for (int i = 0; i < Bars; i++)
                SP_bars.Children.Add(new Rectangle { Width = 4, Margin = new System.Windows.Thickness(1, 0, 1, 0), Fill = Unlit });
        }

        /// <summary>Lights the first position bars.</summary>
        public void core_clock(int position)
        {
            for (int i = 0; i < Bars; i++)
                ((Rectangle)SP_bars.Children[i]).Fill = i < position ? Lit : Unlit;
        }
    }
}
