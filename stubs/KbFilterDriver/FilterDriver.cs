// Stand-in for the keyboard and mouse filter driver that FlexiKey's Set2Driver programs (a device,
// not to be had here). It is plain: it keeps the filter states and key assignments it is given;
// with no keyboard behind it, a statistics run counts no keys.
using System.Collections.Generic;
using System.Linq;

namespace KbFilterDriver
{
    public static class FilterDriver
    {
        static readonly Dictionary<int, int> filters = new Dictionary<int, int>();
        static readonly Dictionary<(int device, int keyCode), byte[]> keys = new Dictionary<(int device, int keyCode), byte[]>();
        static readonly Dictionary<int, int> counts = new Dictionary<int, int>();
        static bool counting;

        /// <summary>device 1 keyboard, 2 mouse; state 0 off, 1 on, 2 cleared.</summary>
        public static void SetFilter(int device, int state)
        {
            filters[device] = state;
            if (state == 2)
                foreach (var key in keys.Keys.Where(k => k.device == device).ToList())
                    keys.Remove(key);
        }

        /// <summary>Assigns an action to a key of a device (1 keyboard, 2 mouse): the action's bytes.</summary>
        public static void SetKey(int device, int keyCode, byte[] action)
        {
            keys[(device, keyCode)] = action;
        }


        public static void StartStatistics()
        {
            counts.Clear();
            counting = true;
        }

        public static bool StopStatistics()
        {
            bool wasCounting = counting;
            counting = false;
            return wasCounting;
        }

        public static Dictionary<int, int> ReadStatistics()
        {
            return new Dictionary<int, int>(counts);
        }
    }
}
