// Stand-in for Test1, the keyboard-hook DLL that the tray (per-key LED effects) and the control
// centre (FlexiKey) use: outside code, not to be had here. It keeps Enable; with no system-wide
// hook installed here, KeyPress is never raised.
using System;

namespace Test1
{
    public class Class1
    {
        public bool Enable { get; set; }

        public event EventHandler KeyPress;
    }

    public class KeyboardEventArgs : EventArgs
    {
        /// <summary>The key's scan code, 0xE0 in the high byte for an extended key.</summary>
        public int KeyValue;
        /// <summary>0 when the key goes down, 1 when it comes up.</summary>
        public int Status;
        /// <summary>Milliseconds since the key before.</summary>
        public int DelayTime;
    }
}
