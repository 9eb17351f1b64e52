// Stand-in for Microsoft.Expression.Drawing, the Blend drawing assembly (not served): the Arc shape
// that the control centre's brightness control draws, under the Blend XAML namespace. It draws a
// ring segment from StartAngle to EndAngle (degrees, clockwise from 12 o'clock), ArcThickness
// thick, in pixels or as a share of the radius.
using System;
using System.Windows;
using System.Windows.Markup;
using System.Windows.Media;
using System.Windows.Shapes;

[assembly: XmlnsDefinition("http://schemas.microsoft.com/expression/2010/drawing", "Microsoft.Expression.Shapes")]

namespace Microsoft.Expression.Shapes
{
    public enum UnitType
    {
        Pixel,
        Percent
    }

    public class Arc : Shape
    {
        public static readonly DependencyProperty StartAngleProperty = Register("StartAngle", 0.0);
        public static readonly DependencyProperty EndAngleProperty = Register("EndAngle", 90.0);
        public static readonly DependencyProperty ArcThicknessProperty = Register("ArcThickness", 0.0);
        public static readonly DependencyProperty ArcThicknessUnitProperty = Register("ArcThicknessUnit", UnitType.Pixel);

        static DependencyProperty Register(string name, object defaultValue)
        {
            return DependencyProperty.Register(name, defaultValue.GetType(), typeof(Arc),
                new FrameworkPropertyMetadata(defaultValue, FrameworkPropertyMetadataOptions.AffectsRender));
        }

        public double StartAngle
        {
            get { return (double)GetValue(StartAngleProperty); }
            set { SetValue(StartAngleProperty, value); }
        }

        public double EndAngle
        {
            get { return (double)GetValue(EndAngleProperty); }
            set { SetValue(EndAngleProperty, value); }
        }

        public double ArcThickness
        {
            get { return (double)GetValue(ArcThicknessProperty); }
            set { SetValue(ArcThicknessProperty, value); }
        }

        public UnitType ArcThicknessUnit
        {
            get { return (UnitType)GetValue(ArcThicknessUnitProperty); }
            set { SetValue(ArcThicknessUnitProperty, value); }
        }

        protected override Geometry DefiningGeometry
        {
            get
            {
                // The ring is always a circle whose radius is half the smaller side, centred in
                // the box, so a box 200 wide and 100 high gives radius 50. Blend's own Arc instead
                // stretches to fill the whole box and draws an elliptical arc when width and
                // height differ.
                double radius = Math.Min(RenderSize.Width, RenderSize.Height) / 2;
                double thickness = ArcThicknessUnit == UnitType.Percent ? radius * ArcThickness : ArcThickness;
                double inner = Math.Max(0, radius - thickness);
                Point centre = new Point(RenderSize.Width / 2, RenderSize.Height / 2);
                // Clockwise from StartAngle to EndAngle, past 360 when EndAngle is the smaller.
                double sweep = Math.Min(359.99, EndAngle - StartAngle + (EndAngle < StartAngle ? 360 : 0));
                double from = StartAngle;
                var figure = new PathFigure { StartPoint = At(centre, radius, from), IsClosed = true };
                figure.Segments.Add(new ArcSegment(At(centre, radius, from + sweep), new Size(radius, radius), 0, sweep > 180, SweepDirection.Clockwise, true));
                figure.Segments.Add(new LineSegment(At(centre, inner, from + sweep), true));
                figure.Segments.Add(new ArcSegment(At(centre, inner, from), new Size(inner, inner), 0, sweep > 180, SweepDirection.Counterclockwise, true));
                var geometry = new PathGeometry();
                geometry.Figures.Add(figure);
                return geometry;
            }
        }

        static Point At(Point centre, double radius, double degrees)
        {
            double a = degrees * Math.PI / 180;
            return new Point(centre.X + radius * Math.Sin(a), centre.Y - radius * Math.Cos(a));
        }
    }
}
