using System.Collections.Generic;
using System.Linq;
using System.Text;
using KbFilterDriver;

namespace CC.FlexiKey
{
    /// <summary>
    /// Hands FlexiKey's filters, key assignments and statistics runs to the keyboard and mouse
    /// filter driver.
    /// </summary>
    public class Set2Driver
    {
        const int Keyboard = 1, Mouse = 2;
        const int Off = 0, On = 1, Clean = 2;

        public void SetKbEnableFilter() { FilterDriver.SetFilter(Keyboard, On); }
        public void SetKbDisableFilter() { FilterDriver.SetFilter(Keyboard, Off); }
        public void SetKbCleanFilter() { FilterDriver.SetFilter(Keyboard, Clean); }
        public void SetMouseEnableFilter() { FilterDriver.SetFilter(Mouse, On); }
        public void SetMouseDisableFilter() { FilterDriver.SetFilter(Mouse, Off); }
        public void SetMouseCleanFilter() { FilterDriver.SetFilter(Mouse, Clean); }

        /// <summary>A macro: its key events, each as code (2 bytes), make/break and delay (2 bytes).</summary>
        public void SetMacroKey(KeyInfo key)
        {
            FilterDriver.SetKey((int)key.Device, key.KeyCode, Action(KeyGlobal.KeyActionType.keypress, Events(key.MacroKey)));
        }

        /// <summary>Launches the program: its event id (2 bytes), then its path.</summary>
        public void SetLaunchApp(KeyInfo key)
        {
            byte[] path = Encoding.Unicode.GetBytes(key.AppPath ?? "");
            FilterDriver.SetKey((int)key.Device, key.KeyCode, Action(KeyGlobal.KeyActionType.launch, new[] { (byte)(key.AppEventId >> 8), (byte)key.AppEventId }.Concat(path)));
        }

        /// <summary>Types the text: the start key's events, the send key's events, then the text.</summary>
        public void SetTextMacro(KeyInfo key)
        {
            byte[] text = Encoding.Unicode.GetBytes(key.TextContent ?? "");
            FilterDriver.SetKey((int)key.Device, key.KeyCode, Action(KeyGlobal.KeyActionType.text,
                Events(key.StartKey).Concat(new byte[] { 0xFF }).Concat(Events(key.SendKey)).Concat(new byte[] { 0xFF }).Concat(text)));
        }

        public void SetKeyDisable(KeyInfo key)
        {
            FilterDriver.SetKey((int)key.Device, key.KeyCode, Action(KeyGlobal.KeyActionType.disable, new byte[0]));
        }

        private static byte[] Action(KeyGlobal.KeyActionType type, IEnumerable<byte> data)
        {
            return new[] { (byte)type }.Concat(data).ToArray();
        }

        private static IEnumerable<byte> Events(List<MacrokeyContent> events)
        {
            return events.SelectMany(e => new[] { (byte)(e.KeyCode >> 8), (byte)e.KeyCode, (byte)e.KeyMakeBreak, (byte)(e.KeyDelay >> 8), (byte)e.KeyDelay });
        }

        public static void StartKbSta()
        {
            FilterDriver.StartStatistics();
        }

        public static bool StopKbSta()
        {
            return FilterDriver.StopStatistics();
        }

        /// <summary>Each counted key, its level 1 to 4 by quarters of the highest count.</summary>
        public static List<KbStaClass> GetKbStaLog()
        {
            Dictionary<int, int> counts = FilterDriver.ReadStatistics();
            int most = counts.Count == 0 ? 1 : counts.Values.Max();
            return counts.Select(c => new KbStaClass { KeyCode = c.Key, KeyCount = c.Value, StaLevel = (c.Value * 4 + most - 1) / most }).ToList();
        }
    }
}
