/*
 * Holds the state the other Page_FlexiKey parts share: driver and hook objects, the key and
 * profile lists indexed by KeyInfo_CurrentIndex and iNowIndex, recording limits and counters,
 * default texts and the statistics clock.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Animation;
using System.Windows.Threading;
using Microsoft.Win32;
using System.Windows.Interop;

namespace CC {
    public partial class Page_FlexiKey : UserControl {
        #region Variable Define
        //Driver test instance
        private CC.FlexiKey.Set2Driver setkb;
        //KB hook instance
        private Test1.Class1 myKB_Hook;

        /// <summary>
        /// System Key slot variable
        /// </summary>
        private List<FlexiKey.KeyInfo> myKeyInfo = new List<FlexiKey.KeyInfo>();
        /// <summary>
        /// Xml save profilen info variable
        /// </summary>
        private List<FlexiKey.ProfileInfo> _profileInfo;
        
        /// <summary>
        /// Expresss key groups variable
        /// </summary>
        private List<UControl.UserControl_ExpressKey_groups> list_KeyGroups = new List<UControl.UserControl_ExpressKey_groups>();
        /// <summary>
        /// CheckExpressLimit caps one recording at 16 makes and 32 events in all; MAKE is the hook
        /// status value for a make.
        /// </summary>
        private const int MAX_KEY_NUM = 16;
        private const int Max_Macro_Keys = 32;
        private const int MAKE = 0;


        /// <summary>
        /// Stays false until Init finishes; the slider handlers and the UI refresh do nothing
        /// before that.
        /// </summary>
        private bool InitOK = false;
        /// <summary>
        /// Current profile index
        /// </summary>
        private int iNowIndex = 0;
        /// <summary>
        /// -1 means no key selected; BackUp_group -1 means no row has been drawn yet in the current
        /// recording.
        /// </summary>
        private int KeyInfo_CurrentIndex = -1;
        private int BackUp_group = -1;

        /// <summary>
        /// Init turns this into a full path under the documents folder.
        /// </summary>
        private string xmlFileName = "profile.xml";
        string _strProfile = "Profile";
        string _strProfileLimitNotice = "The maximum number of profile is 12.";
        string _strComboKeys = "Flexikey®";
        string _strLastOneProfile = "Last one profile";
        private string profile_ImagePath = "";

        //flexikey key sum
        private int key_sum = 0;
        //flexikey key make
        private int key_make_num = 0;

        #region Statistics button define
        /// <summary>
        /// A DispatcherTimer, so each one-second tick runs on the UI thread.
        /// </summary>
        private DispatcherTimer statistics_timer = new DispatcherTimer() { Interval = TimeSpan.FromSeconds(1) };

        List<FlexiKey.KbStaClass> sta = new List<FlexiKey.KbStaClass>();
        private int sta_sec = 0;
        private int sta_time_m = 0;
        private int sta_time_h = 0;

        #endregion
        #endregion
    }
}
