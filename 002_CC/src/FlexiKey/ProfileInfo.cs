using System.Collections.Generic;

namespace CC.FlexiKey
{
    /// <summary>One FlexiKey profile, as profile.xml keeps it.</summary>
    public class ProfileInfo
    {
        public int ProfileIndex;
        public string ProfileName;
        public string ProfileIconPath;
        public bool IsSelected;
        public bool IsKbEnable;
        public bool IsMouseEnable;
        public List<KeyInfo> profileData = new List<KeyInfo>();
    }

    /// <summary>One key or mouse button of a profile and the action assigned to it.</summary>
    public class KeyInfo
    {
        public KeyGlobal.DeviceType Device;
        public int KeyCode;
        public string KeyName;
        public string CheckBoxName;
        public bool IsSelected;
        public KeyGlobal.KeyActionType ActionType;
        public List<MacrokeyContent> MacroKey = new List<MacrokeyContent>();
        public int MacroKeyGruopFlag;
        public bool IsKeypressDelay;
        public string AppPath;
        public int AppEventId;
        public string TextContent;
        public List<MacrokeyContent> StartKey = new List<MacrokeyContent>();
        public List<MacrokeyContent> SendKey = new List<MacrokeyContent>();
        public string Tip;
    }

    /// <summary>One key event of a macro.</summary>
    public class MacrokeyContent
    {
        public int KeyCode;
        public KeyGlobal.MakeBreak KeyMakeBreak;
        public int KeyDelay;
        public string KeyDisplay;
        public int KeysGroup;
    }

    /// <summary>A key's count in a statistics run, and its level 0 to 4 among the others.</summary>
    public class KbStaClass
    {
        public int KeyCode;
        public int KeyCount;
        public int StaLevel;
    }
}
