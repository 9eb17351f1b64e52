// Stand-in for Native.DisplaySettings, the library through which the tray reads and turns the
// screen's orientation (outside code driving the display, not to be had here). The display is
// plain: it keeps the orientation it is turned to.
using System.Collections.Generic;

namespace Native.DisplaySettings
{
    public enum Orientation
    {
        Default = 0,
        Clockwise90 = 1,
        Clockwise180 = 2,
        Clockwise270 = 3
    }

    public class DisplaySettings
    {
        public Orientation Orientation { get; set; }
    }

    public static class DisplayManager
    {
        private static readonly DisplaySettings current = new DisplaySettings();

        public static DisplaySettings GetCurrentSettings()
        {
            return new DisplaySettings { Orientation = current.Orientation };
        }

        public static IEnumerable<DisplaySettings> GetModesEnumerator()
        {
            return new[] { GetCurrentSettings() };
        }

        public static void RotateScreen(Orientation orientation)
        {
            current.Orientation = orientation;
        }
    }
}
