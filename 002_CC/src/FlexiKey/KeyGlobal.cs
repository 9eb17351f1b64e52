/*
 * Holds the shared enums for key remapping and a lookup that turns the keyboard hook's scan codes
 * into display names. The name table is static and built once by the static constructor, so every
 * HookKeysTable instance reads the same data.
 */
using System.Collections.Generic;

namespace CC.FlexiKey
{
    public static class KeyGlobal
    {
        public enum DeviceType { none, keyboard, mouse }

        public enum KeyActionType { none, keypress, launch, text, disable }

        public enum MakeBreak { KeyMake, KeyBreak }

        public static HookKeysTable hookKeysTable;
    }

    /// <summary>
    /// The display names of the keyboard hook's scan codes (set 1; 0xE0 in the high byte for the
    /// extended keys).
    /// </summary>
    public class HookKeysTable
    {
        /// <summary>
        /// Keys are plain codes 1 to 0x58 and extended codes 0xE0xx.
        /// </summary>
        static readonly Dictionary<int, string> names = new Dictionary<int, string>();

        static HookKeysTable()
        {
            string[] main = { "", "Esc", "1", "2", "3", "4", "5", "6", "7", "8", "9", "0", "-", "=", "Backspace", "Tab",
                "Q", "W", "E", "R", "T", "Y", "U", "I", "O", "P", "[", "]", "Enter", "L-Ctrl", "A", "S",
                "D", "F", "G", "H", "J", "K", "L", ";", "'", "`", "L-Shift", "\\", "Z", "X", "C", "V",
                "B", "N", "M", ",", ".", "/", "R-Shift", "Num *", "L-Alt", "Space", "Caps Lock", "F1", "F2", "F3", "F4", "F5",
                "F6", "F7", "F8", "F9", "F10", "Num Lock", "Scroll Lock", "Num 7", "Num 8", "Num 9", "Num -", "Num 4", "Num 5", "Num 6", "Num +", "Num 1",
                "Num 2", "Num 3", "Num 0", "Num .", "", "", "", "F11", "F12" };
            // The array index is the scan code, so "A" sits at 30 (0x1E); empty slots, index 0 and
            // 0x54 to 0x56, get no entry.
            for (int code = 1; code < main.Length; code++)
                if (main[code] != "") names[code] = main[code];
            names[0xE01C] = "Num Enter"; names[0xE01D] = "R-Ctrl"; names[0xE035] = "Num /"; names[0xE037] = "Print Screen";
            names[0xE038] = "R-Alt"; names[0xE047] = "Home"; names[0xE048] = "Up"; names[0xE049] = "Page Up";
            names[0xE04B] = "Left"; names[0xE04D] = "Right"; names[0xE04F] = "End"; names[0xE050] = "Down";
            names[0xE051] = "Page Down"; names[0xE052] = "Insert"; names[0xE053] = "Delete"; names[0xE05B] = "L-Win";
            names[0xE05C] = "R-Win"; names[0xE05D] = "Menu";
        }

        /// <summary>The name of a scan code given in decimal; the code itself when unknown.</summary>
        public string GetScanCodeKeysDisplay(string scanCode)
        {
            string name;
            // int.Parse throws on text that is not a decimal number; "57416" is 0xE048 and gives
            // "Up".
            return names.TryGetValue(int.Parse(scanCode), out name) ? name : scanCode;
        }
    }
}
