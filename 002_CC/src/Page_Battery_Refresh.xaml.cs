/*
 * Drives a battery refresh page: it reads a raw battery data block through WMI, grades the battery
 * against thresholds and criteria expressions from an ini file, and shows and logs the verdict. A
 * refresh runs through the stages of OngoingStatus, and each stage change is saved to the registry
 * and sent through SendToHKTray, so init and Open_UI can resume an interrupted run. The one-second
 * timer and system power events both lead to UpdatePowerStatus, which moves the run forward.
 * Update_Battery_Full_Status and ACOutEvent are public entry points that advance or interrupt the
 * stages. init must run before Open_UI, because it loads the thresholds, wires the timer and
 * dialog handlers, and restores the saved stage.
 */
using System;
using Microsoft.Win32;
using System.Drawing;
using System.IO;
using System.Management;
using System.Collections.Concurrent;
using System.Windows;
using System.Windows.Threading;
using System.Windows.Controls;
using System.Windows.Media;
using Forms = System.Windows.Forms;
using static CC.other_Class;
using PowerLineStatus = CC.other_Class.PowerLineStatus;

namespace CC
{
    public partial class Page_Battery_Refresh : System.Windows.Controls.UserControl
    {
        /// <summary>
        /// Source of AC line state, charge status and battery percent; UpdatePowerInfo must be
        /// called before reading them, as UpdatePowerStatus does. It also imports and deletes the
        /// power plan used during a run.
        /// </summary>
        other_Class.battery BAT_PowerStatus = new other_Class.battery();
        public Page_Battery_Refresh()
        {
            InitializeComponent();
        }
        #region [Var define]    
        /// <summary>
        /// Ticks every second once init sets it up; each tick advances the elapsed-time counters
        /// and re-runs UpdatePowerStatus.
        /// </summary>
        DispatcherTimer refrash_timer = new System.Windows.Threading.DispatcherTimer();
        /// <summary>
        /// Starts as Unexecuted (0); it changes only through UpdateUI_RefreshStatus, and
        /// UpdatePowerStatus uses it to decide whether a run is in progress.
        /// </summary>
        RefreshStatus Current_RefreshStatus;
        /// <summary>
        /// Restored from the registry in init; a nonzero value makes Open_UI resume a run instead
        /// of showing an instant diagnosis.
        /// </summary>
        OngoingStatus Current_OngoingStatus;
        /// <summary>
        /// Decoded from the little-endian byte block in Read_package_WMI7 at the offsets noted per
        /// field. Current_Capacity is computed rather than read: full charge as a whole percent of
        /// design capacity.
        /// </summary>
        public struct BatteryUtilityData
        {
            public UInt16 version; //0x0000
            public UInt16 ManufacturerDate; //0x0002
            public UInt16 CycleCount; //0x0004
            public UInt16 FullChargeCapacity; //0x0006
            public UInt16 DesignCapacity; //0x0008
            public UInt16 BatteryStatus; //0x000A
            public UInt32 PFStatus; //0x000C
            public UInt32 OperationStatus; //0x0010
            public UInt16 StopChargingThreshold; //0x0014
            public Int32 Current_Capacity;
            public Int32 Remaining;
        };

		/// <summary>
		/// Thresholds and two criteria expressions from the ini. The expressions use single letters
		/// that Replace_condition and Deteriorated_condition swap for 1 or 0 before evaluating.
		/// </summary>
		public struct Battery_ini
		{
			public string Warning_condition;
			public string Replace_condition;
            public Int32 RCycle;
			public Int32 R1Cycle;
			public Int32 WCycle;
			public Int32 W1Cycle;
			public Int32 RCapacity;
			public Int32 R1Capacity;
			public Int32 WCapacity;
			public Int32 W1Capacity;
			public Int32 RDate;
			public Int32 WDate;
		};
		public BatteryUtilityData myBatteryUtilityData;
        public Battery_ini myBattery_ini;

		/// <summary>
		/// Page-level state. Infeasible is set when a permanent failure is shown, and it blocks
		/// both the instant diagnosis and the resume path in Open_UI.
		/// </summary>
		public enum RefreshStatus
        {
            Unexecuted=0,
            Feasible=1,
            Infeasible=2,
            Ongoing=3,
            Finish=4,
        }

        /// <summary>
        /// Values are saved to the registry as ints, so renumbering them changes how a saved run
        /// resumes. A run goes Discharge1, Charge1, Discharge2, Charge2, AdjustingDischarge and
        /// ends at Stop.
        /// </summary>
        public enum OngoingStatus
        {
            Stop = 0,
            Discharge1 = 1,
            Charge1 = 2,
            Discharge2 = 3,
            Charge2 = 4,
            AdjustingDischarge = 5,
        }

        /// <summary>
        /// Listed in severity order; CheckBattery_Result tests from PermanentFailure downward and
        /// stops at the first match.
        /// </summary>
        public enum RefreshResult
        {
            Healthy = 0,
            Deteriorated = 1,
            NeedReplacement = 2,
            PermanentFailure = 3,
        }
        #endregion
        #region [function]
        /// <summary>
        /// Call once before Open_UI. If an ini threshold fails to convert in Read_battery_ini, the
        /// exception leaves init before the timer, power event and saved stage are set up.
        /// </summary>
        public void init()
        {
            string subRef = "HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\BatteryUtility";
            Registry.CurrentUser.CreateSubKey(subRef);
            UC_DialogBox.CancelEvent += UC_DialogBox_CancelEvent;
            UC_DialogBox.OKEvent += UC_DialogBox_OKEvent;
            LoadMultiLang();
            Read_battery_ini();
            refrash_timer.Interval = TimeSpan.FromMilliseconds(1000);
            refrash_timer.Tick += Refrash_timer_Tick;
            // Power changes can arrive while the page is collapsed; the handler passes them to the
            // UI thread.
            SystemEvents.PowerModeChanged += new PowerModeChangedEventHandler(powerModeChanged);

            // Restores the stage saved by UpdateUI_OngoingStatus, so a run interrupted by a
            // restart resumes on the next Open_UI.
            Current_OngoingStatus=(OngoingStatus)Global.RW_REG.OngoingStatus;
        }

        public void Open_UI()
        {
            main.Visibility = System.Windows.Visibility.Visible;
            // Runs first because a missing battery sets Infeasible here, and that skips both
            // branches below.
            UpdatePowerStatus();
            if ( Current_RefreshStatus != RefreshStatus.Infeasible)
            {

                if ((int)Current_OngoingStatus == 0)
                {                  
                    Update_InstantResult();
                }
                else
                {
                    UpdateUI_RefreshStatus(RefreshStatus.Ongoing);
                    UpdateUI_OngoingStatus((OngoingStatus)Global.RW_REG.OngoingStatus);
                    // Restores the elapsed time last saved by UpdatePowerStatus, so the clock
                    // resumes from the last percent change rather than from the exact moment of
                    // interruption.
                    ss = Global.RW_REG.Refresh_ElapsedTime_ss;
                    mm = Global.RW_REG.Refresh_ElapsedTime_mm;
                    hh = Global.RW_REG.Refresh_ElapsedTime_hh;
                    T_Time_v.Text = hh.ToString("00") + ":" + mm.ToString("00") + ":" + ss.ToString("00");
                    refrash_timer.Start();
                }
            }
        }

        public void Close_UI()
        {
            main.Visibility = System.Windows.Visibility.Collapsed;
            // Forces a full collection and waits for finalizers each time the page is hidden.
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
        }
        private void LoadMultiLang()
        {
            T_BatteryRefresh.Text = Global.MultiLang.Translation("_BatteryRefresh");
            T_details.Text = Global.MultiLang.Translation("_MsgBATRefreshDetails");
            T_note.Text = Global.MultiLang.Translation("_note");
            T_note1.Text = Global.MultiLang.Translation("_MsgNote1");
            T_note2.Text = Global.MultiLang.Translation("_MsgNote2");
            T_note3.Text = Global.MultiLang.Translation("_MsgNote3");
            T_note4.Text = Global.MultiLang.Translation("_MsgNote4");
            T_note5.Text = Global.MultiLang.Translation("_MsgNote5");
            T_note6.Text = Global.MultiLang.Translation("_MsgNote6");
            BTN_start.Content = Global.MultiLang.Translation("_RefreshStart");
            BTN_stop.Content =Global.MultiLang.Translation("_Exit");
            T_Time.Text = Global.MultiLang.Translation("_ElapsedTime");
            T_FailNote.Text = Global.MultiLang.Translation("_MsgFailNote1");
            T_FailNote1.Text = Global.MultiLang.Translation("_MsgFailNote2");
            T_FailNote2.Text = Global.MultiLang.Translation("_MsgFailNote3");
            T_FailNote3.Text = Global.MultiLang.Translation("_MsgFailNote4");
         }

        /// <summary>
        /// Records the status and reshapes the page for it. Finish also resets the stage to Stop,
        /// stamps the last-refresh time and grades the battery again.
        /// </summary>
        private void UpdateUI_RefreshStatus(RefreshStatus status)
        {
            Current_RefreshStatus = status;
            switch (status)
            {
                case RefreshStatus.Unexecuted:
                    T_BatteryRefreshStatus.Text = Global.MultiLang.Translation("_Unexecuted");
                    SP_ElapsedTime.Visibility = Visibility.Collapsed;
                    break;
                case RefreshStatus.Feasible:
                    T_BatteryRefreshStatus.Text = "";
                    SP_ElapsedTime.Visibility = Visibility.Collapsed;
                    break;
                case RefreshStatus.Infeasible:
                    T_BatteryRefreshStatus.Text = Global.MultiLang.Translation("_Infeasible");
                    SP_ElapsedTime.Visibility = Visibility.Collapsed;
                   break;
                case RefreshStatus.Ongoing:
                    T_BatteryRefreshStatus.Text = Global.MultiLang.Translation("_Ongoing");
                    grid_result.Visibility = Visibility.Collapsed;
                    grid_RunRefresh.Visibility = Visibility.Visible;
                    SP_LastTime.Visibility = Visibility.Collapsed;
                    SP_ElapsedTime.Visibility = Visibility.Visible;
                    SP_Fail_note.Visibility = Visibility.Collapsed;
                    SP_Fail_nothingBAT.Visibility = Visibility.Collapsed;
                    R_Hidden_CloseIcon.Visibility = Visibility.Visible;
                    BTN_start.IsEnabled = false;
                    BTN_stop.IsEnabled = true;
                    break;
                case RefreshStatus.Finish:
                    Current_OngoingStatus = OngoingStatus.Stop;
                    T_BatteryRefreshStatus.Text = Global.MultiLang.Translation("_Finish");
                    SP_LastTime.Visibility = Visibility.Collapsed;
                    // Culture-dependent short date followed by a space and 24-hour time; this text
                    // is saved to the registry as last_RefreshDate and written to the log.
                    T_lastTime_v.Text= System.DateTime.Now.ToShortDateString() + System.DateTime.Now.ToString(" HH:mm");
                    Global.RW_REG.last_RefreshDate = T_lastTime_v.Text;
                    // R_ widths step by 180 per stage, from 0 at Stop to 900 at
                    // AdjustingDischarge; Finish leaves it at the full 900.
                    R_.Width = 900;
                    Update_RefreshResult();
                    break;              
            }
         }

        #endregion

        #region [Battery function]
        /// <summary>
        /// Grades the battery without a refresh, sets Unexecuted or Feasible depending on whether a
        /// past refresh date is stored, then writes a log entry.
        /// </summary>
        private void Update_InstantResult()
        {
            T_Result.Text = Global.MultiLang.Translation("_InstantDiagnosticsResult");
            CheckBattery_Result();

            if (Current_RefreshStatus != RefreshStatus.Infeasible)
            {
                // Both the literal text "null" and an empty string count as no refresh ever done.
                if (Global.RW_REG.last_RefreshDate == "null" || Global.RW_REG.last_RefreshDate == "")
                {
                    SP_LastTime.Visibility = Visibility.Collapsed;
                    UpdateUI_RefreshStatus(RefreshStatus.Unexecuted);
                }
                else
                {
                    SP_LastTime.Visibility = Visibility.Visible;
                    T_lastTime_v.Text = Global.RW_REG.last_RefreshDate;
                    UpdateUI_RefreshStatus(RefreshStatus.Feasible);
                }
            }
            // Runs even when the status is Infeasible, so every instant diagnosis is logged.
            Save_BatteryLog();
        }

        private void Update_RefreshResult()
        {
            T_Result.Text = Global.MultiLang.Translation("_BatteryRefreshDiagnosticsResult");
            CheckBattery_Result();
            Save_BatteryLog();
        }

        /// <summary>
        /// Reads fresh battery data first, then applies the checks in severity order. For example,
        /// a set failure bit yields PermanentFailure even if the replace criteria also match.
        /// </summary>
        private void CheckBattery_Result()
        {
            Read_package_WMI7();
            if (CheckPF())
            {
                UpdateUI_Result(RefreshResult.PermanentFailure);
            }else if (Replace_condition())
            {
                UpdateUI_Result(RefreshResult.NeedReplacement);
            }else if (Deteriorated_condition())
            {
                UpdateUI_Result(RefreshResult.Deteriorated);
            }
            else
            {
                UpdateUI_Result(RefreshResult.Healthy);
            }

           
        }

        public bool CheckPF()
        {
            // Tests bit 12 only; for example, OperationStatus 0x1000 returns true and 0x0FFF
            // returns false.
            if (((myBatteryUtilityData.OperationStatus >> 12) & 0x01) == 1)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Substitutes each letter with 1 or 0 for a strict range test, in the order d, i, e, j, f,
        /// and has VBScript evaluate the result. Every occurrence of a letter in the string is
        /// replaced, so any other text in the expression must avoid these letters.
        /// </summary>
        public bool Deteriorated_condition()
        {
            string cmd = myBattery_ini.Warning_condition;
            cmd=cmd.ToLower();
            if (cmd.Contains("d"))
            {
                try
                {
                    // d is 1 when R1Capacity < capacity < WCapacity. Equal values give 0; for
                    // example, with R1Capacity 60 and WCapacity 70, a capacity of 60 gives 0 and
                    // 65 gives 1.
                    if (myBattery_ini.R1Capacity < myBatteryUtilityData.Current_Capacity && myBatteryUtilityData.Current_Capacity < myBattery_ini.WCapacity) { cmd = cmd.Replace("d", "1"); } else { cmd = cmd.Replace("d", "0"); }
                }
                catch
                {
                    cmd = cmd.Replace("d", "0");
                }
            }
            if (cmd.Contains("i"))
            {
                try
                {
                    // i covers WCapacity < capacity < W1Capacity, the band above d.
                    if (myBattery_ini.WCapacity < myBatteryUtilityData.Current_Capacity && myBatteryUtilityData.Current_Capacity < myBattery_ini.W1Capacity) { cmd = cmd.Replace("i", "1"); } else { cmd = cmd.Replace("i", "0"); }
                }
                catch
                {
                    cmd = cmd.Replace("i", "0");
                }
            }
            if (cmd.Contains("e"))
            {
                try
                {
                    // e covers WCycle < cycles < R1Cycle.
                    if (myBattery_ini.WCycle < myBatteryUtilityData.CycleCount && myBatteryUtilityData.CycleCount < myBattery_ini.R1Cycle) { cmd = cmd.Replace("e", "1"); } else { cmd = cmd.Replace("e", "0"); }
                }
                catch
                {
                    cmd = cmd.Replace("e", "0");
                }
            }
            if (cmd.Contains("j"))
            {
                try
                {
                    // j covers W1Cycle < cycles < WCycle, the band below e.
                    if (myBattery_ini.W1Cycle < myBatteryUtilityData.CycleCount && myBatteryUtilityData.CycleCount < myBattery_ini.WCycle) { cmd = cmd.Replace("j", "1"); } else { cmd = cmd.Replace("j", "0"); }
                }
                catch
                {
                    cmd = cmd.Replace("j", "0");
                }
            }
            if (cmd.Contains("f"))
            {
                try
				{
                    // Packs today's date as (year-1980)*512 + month*32 + day. Subtracting
                    // ManufacturerDate and dividing by 512 gives whole elapsed years, truncated;
                    // for example, a difference of 1100 gives 2.
                    int intdate = ((System.DateTime.Now.Year - 1980) * 512) + (System.DateTime.Now.Month * 32) + System.DateTime.Now.Day;
                    intdate= (intdate - myBatteryUtilityData.ManufacturerDate) / 512;
                    // f is 1 only when WDate < years < RDate, both bounds exclusive.
                    if (myBattery_ini.WDate < intdate && intdate < myBattery_ini.RDate) { cmd = cmd.Replace("f", "1"); } else { cmd = cmd.Replace("f", "0"); }
                }
                catch
                {
                    cmd = cmd.Replace("f", "0");
                }
            }
            try
			{
                // The substituted text, such as "1 or 0", is evaluated as VBScript. The result
                // must print as an integer above 0 to count as true; any other result, or any
                // exception, returns false.
                MSScriptControl.ScriptControl sc = new MSScriptControl.ScriptControl();
                sc.Language = "VBScript";
                if (Int32.Parse(sc.Eval(cmd).ToString())>0){return true;}else{return false;}
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Works the same way as Deteriorated_condition, with letters a, g, b, h and c checked
        /// against the replace thresholds.
        /// </summary>
        public bool Replace_condition()
        {
            string cmd = myBattery_ini.Replace_condition;
            cmd = cmd.ToLower();
            if (cmd.Contains("a"))
            {
                try
				{
                    // a is 1 when capacity is strictly below RCapacity; for example, RCapacity 50
                    // with capacity 50 gives 0.
                    if (myBatteryUtilityData.Current_Capacity < myBattery_ini.RCapacity) { cmd = cmd.Replace("a", "1"); } else { cmd = cmd.Replace("a", "0"); }
                }
                catch
                {
                    cmd = cmd.Replace("a", "0");
                }
            }
            if (cmd.Contains("g"))
            {
                try
				{
                    // g covers the band RCapacity < capacity < R1Capacity, just above a.
                    if (myBattery_ini.RCapacity < myBatteryUtilityData.Current_Capacity && myBatteryUtilityData.Current_Capacity < myBattery_ini.R1Capacity) { cmd = cmd.Replace("g", "1"); } else { cmd = cmd.Replace("g", "0"); }
                }
                catch
                {
                    cmd = cmd.Replace("g", "0");
                }
            }
            if (cmd.Contains("b"))
            {
                try
				{
                    // b is 1 when cycles strictly exceed RCycle.
                    if (myBattery_ini.RCycle < myBatteryUtilityData.CycleCount) { cmd = cmd.Replace("b", "1"); } else { cmd = cmd.Replace("b", "0"); }
                }
                catch
                {
                    cmd = cmd.Replace("b", "0");
                }
            }
            if (cmd.Contains("h"))
            {
                try
				{
                    // h covers R1Cycle < cycles < RCycle, just below b.
                    if (myBattery_ini.R1Cycle < myBatteryUtilityData.CycleCount && myBatteryUtilityData.CycleCount < myBattery_ini.RCycle) { cmd = cmd.Replace("h", "1"); } else { cmd = cmd.Replace("h", "0"); }
                }
                catch
                {
                    cmd = cmd.Replace("h", "0");
                }
            }
            if (cmd.Contains("c"))
            {
                try
                {
                    int intdate = ((System.DateTime.Now.Year - 1980) * 512) + (System.DateTime.Now.Month * 32) + System.DateTime.Now.Day;
                    intdate = (intdate - myBatteryUtilityData.ManufacturerDate) / 512;
                    // c is 1 once the battery's age in whole years, computed as in
                    // Deteriorated_condition, exceeds RDate.
                    if (intdate> myBattery_ini.RDate ) { cmd = cmd.Replace("c", "1"); } else { cmd = cmd.Replace("c", "0"); }
                }
                catch
                {
                    cmd = cmd.Replace("c", "0");
                }
            }
            try
            {
                MSScriptControl.ScriptControl sc = new MSScriptControl.ScriptControl();
                sc.Language = "VBScript";
                if (Int32.Parse(sc.Eval(cmd).ToString())>0) { return true;}else { return false; }
            }
            catch
            {
                return false;
            }
        }
        #endregion
        
        /// <summary>
        /// Each threshold must be an integer string within Int16 range, or Convert throws. The two
        /// criteria strings are stored as read.
        /// </summary>
        private void Read_battery_ini()
        {
            myBattery_ini.RCapacity = Convert.ToInt16(Global.RW_ini.Read_Batery("Threshold", "ReplaceThresholdCapacity"));
            myBattery_ini.R1Capacity = Convert.ToInt16(Global.RW_ini.Read_Batery("Threshold", "Replace1ThresholdCapacity"));
            myBattery_ini.RCycle = Convert.ToInt16(Global.RW_ini.Read_Batery("Threshold", "ReplaceThresholdCyclecount"));
            myBattery_ini.R1Cycle = Convert.ToInt16(Global.RW_ini.Read_Batery("Threshold", "Replace1ThresholdCyclecount"));
            myBattery_ini.RDate = Convert.ToInt16(Global.RW_ini.Read_Batery("Threshold", "ReplaceThresholdManufacturerdate"));
            myBattery_ini.WCapacity = Convert.ToInt16(Global.RW_ini.Read_Batery("Threshold", "WarningThresholdCapacity"));
            myBattery_ini.W1Capacity = Convert.ToInt16(Global.RW_ini.Read_Batery("Threshold", "Warning1ThresholdCapacity"));
            myBattery_ini.WCycle = Convert.ToInt16(Global.RW_ini.Read_Batery("Threshold", "WarningThresholdCyclecount"));
            myBattery_ini.W1Cycle = Convert.ToInt16(Global.RW_ini.Read_Batery("Threshold", "Warning1ThresholdCyclecount"));
            myBattery_ini.WDate = Convert.ToInt16(Global.RW_ini.Read_Batery("Threshold", "WarningThresholdManufacturerdate"));
            myBattery_ini.Replace_condition = Global.RW_ini.Read_Batery("Criteria", "Replace");
            myBattery_ini.Warning_condition = Global.RW_ini.Read_Batery("Criteria", "Warning");

        }
        private void Read_package_WMI7()
        {
           
            try
            {

                // Any failure in this block, including a block shorter than 21 bytes, is
                // swallowed. The fields already decoded keep their new values and the rest keep
                // their previous ones.
                ManagementObject regpath = new ManagementObject(@"root\WMI", "GARNELIA_GET.InstanceName='ACPI\\PNP0C14\\0_0'", null);
                ManagementBaseObject inParams = regpath.InvokeMethod("GetPowerStateForBluetooth", null, null);

                ManagementBaseObject outpara = (ManagementBaseObject)inParams["Data"];

                byte[] barray = new byte[256];
                barray = (byte[])outpara.GetPropertyValue("bytes");
                 
                // Each field is read low byte first; for example, bytes 0x2C at [4] and 0x01 at
                // [5] give a cycle count of 300.
                myBatteryUtilityData.version = (UInt16)((barray[1] << 8) + barray[0]);
                myBatteryUtilityData.ManufacturerDate = (UInt16)((barray[3] << 8) + barray[2]);
                myBatteryUtilityData.CycleCount = (UInt16)((barray[5] << 8) + barray[4]);
                myBatteryUtilityData.FullChargeCapacity = (UInt16)((barray[7] << 8) + barray[6]);
                myBatteryUtilityData.DesignCapacity = (UInt16)((barray[9] << 8) + barray[8]);
                // Integer percent, truncated; for example, full charge 4200 and design 5000 give
                // 84. A design capacity of 0 throws here, so the fields after it are not updated.
                myBatteryUtilityData.Current_Capacity = (myBatteryUtilityData.FullChargeCapacity * 100) / myBatteryUtilityData.DesignCapacity;
                myBatteryUtilityData.BatteryStatus = (UInt16)((barray[11] << 8) + barray[10]);
                myBatteryUtilityData.PFStatus = (UInt32)((barray[15] << 24) + (barray[14] << 16) + (barray[13] << 8) + barray[12]);
                myBatteryUtilityData.OperationStatus = (UInt32)((barray[19] << 24) + (barray[18] << 16) + (barray[17] << 8) + barray[16]);
                // Only the low byte at offset 20 is read for this field.
                myBatteryUtilityData.StopChargingThreshold = barray[20];
                
                // Stores the raw block as a binary registry value.
                Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\wmi", "WMI_7", barray);
            }
         catch{}
        }

        /// <summary>
        /// Writes one log file per call. Up to 100 slots per day, numbered 00 to 99, are filled in
        /// order; once the 99 file exists, the registry counter picks the slot, which overwrites
        /// any file with that name and grows past two digits after 99.
        /// </summary>
        private void Save_BatteryLog() {
            int LogCount = Global.RW_REG.BAT_log_count;
            string FilePath = Forms.Application.StartupPath + "\\LOG\\";
            // File.Exists is false for a folder path, so CreateDirectory runs every time; it does
            // nothing when the folder already exists.
            if (!File.Exists(FilePath))
            {
                Directory.CreateDirectory(Forms.Application.StartupPath + "\\LOG\\");
            }
            // In this custom format, "yyy" is the year with at least three digits and the trailing
            // digits are copied literally.
            FilePath = Forms.Application.StartupPath + "\\LOG\\" + System.DateTime.Now.ToString("LOGyyyMMdd99") + ".log";
            if (File.Exists(FilePath))
            {
                FilePath = Forms.Application.StartupPath + "\\LOG\\" + System.DateTime.Now.ToString("LOGyyyMMdd" + LogCount.ToString("00")) + ".log";
                LogCount++;
                Global.RW_REG.BAT_log_count = LogCount;
            }
            else
            {
                FilePath = Forms.Application.StartupPath + "\\LOG\\" + System.DateTime.Now.ToString("LOGyyyMMdd00") + ".log";              
                int i = 0;
                // Finds the first free slot. If 00 and 01 exist, the loop checks 00 twice, then
                // 01, and settles on 02.
                while (File.Exists(FilePath))
                {
                    FilePath = Forms.Application.StartupPath + "\\LOG\\" + System.DateTime.Now.ToString("LOGyyyMMdd" + i.ToString("00")) + ".log";
                    i++;
                }
            }
            // Overwrites the chosen file. The values logged are the current page texts and the
            // last decoded battery fields.
            using (StreamWriter sw = new StreamWriter(FilePath, false))
            {
                sw.WriteLine(System.DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss"));
                sw.WriteLine("\tRefresh Status          =" + T_BatteryRefreshStatus.Text);
                sw.WriteLine("\tLast Refresh date       =" + T_lastTime_v.Text);
                sw.WriteLine("\tManufacturer Date       =" + myBatteryUtilityData.ManufacturerDate);
                sw.WriteLine("\tCycle Count             =" + myBatteryUtilityData.CycleCount);
                sw.WriteLine("\tFull Charge Capacity    =" + myBatteryUtilityData.FullChargeCapacity);
                sw.WriteLine("\tDesign Capacity         =" + myBatteryUtilityData.DesignCapacity);
                sw.WriteLine("\tBattery Status          =" + myBatteryUtilityData.BatteryStatus);
                sw.WriteLine("\tPF Status               =" + myBatteryUtilityData.PFStatus);
                sw.WriteLine("\tOperation Status        =" + myBatteryUtilityData.OperationStatus);
                sw.WriteLine("\tStop Charging Threshold =" + myBatteryUtilityData.StopChargingThreshold);
                sw.WriteLine("\tJudgement Result        =" + T_Result_Velue.Text);
            }
        }

        
        /// <summary>
        /// Sets the verdict text and fill colour: green for Healthy, yellow for Deteriorated, red
        /// for the other two. PermanentFailure also marks the refresh Infeasible and swaps the
        /// notes for the failure note.
        /// </summary>
        private void UpdateUI_Result(RefreshResult result)
        {
            System.Windows.Media.Color HR_Color = System.Windows.Media.Color.FromArgb(255, 0, 255, 0);
            
            grid_note.Visibility = Visibility.Visible;

            SP_Fail_note.Visibility = Visibility.Collapsed;
            SP_Fail_nothingBAT.Visibility = Visibility.Collapsed;
            switch (result)
            {
                case RefreshResult.Healthy:
                    T_Result_Velue.Text = Global.MultiLang.Translation("_Healthy");
                    break;
                case RefreshResult.Deteriorated:
                    T_Result_Velue.Text = Global.MultiLang.Translation("_Deteriorated");
                    HR_Color = System.Windows.Media.Color.FromArgb(255, 255, 255, 0);
                    break;
                case RefreshResult.NeedReplacement:
                    T_Result_Velue.Text = Global.MultiLang.Translation("_NeedReplacement");
                    HR_Color = System.Windows.Media.Color.FromArgb(255, 255, 0, 0);
                    break;
                case RefreshResult.PermanentFailure:
                    T_Result_Velue.Text = Global.MultiLang.Translation("_PermanentFailure");
                    HR_Color = System.Windows.Media.Color.FromArgb(255, 255, 0, 0);
                    UpdateUI_RefreshStatus(RefreshStatus.Infeasible);
                    SP_Fail_note.Visibility = Visibility.Visible;
                    grid_note.Visibility = Visibility.Collapsed;
                    SP_Fail_nothingBAT.Visibility = Visibility.Collapsed;
                    break;
            }
            System.Windows.Media.Brush HR_Brush = new SolidColorBrush(HR_Color);
            R_BATCapacity.Fill = HR_Brush;
            grid_result.Visibility = Visibility.Visible;
        }

        #region [Refresh PowerState UI update]       
        /// <summary>
        /// A run starts only on AC power. Otherwise dialog 6 is shown, and its OK resets the page
        /// to a stopped state.
        /// </summary>
        private void BTN_start_Click(object sender, RoutedEventArgs e)
        {
            if (BAT_PowerStatus.PowerLineStatus == PowerLineStatus.Online)
            {
                UpdateUI_RefreshStatus(RefreshStatus.Ongoing);
                UpdateUI_OngoingStatus(OngoingStatus.Discharge1);
            }
            else
            {
                DialogBoxNumber = 6;
                UC_DialogBox.Show(0, 6);
            }
        }
        /// <summary>
        /// Elapsed time of the current run, shared by the tick handler, Open_UI's restore, the OK
        /// reset and the save in UpdatePowerStatus.
        /// </summary>
        int ss = 0;
        int mm = 0;
        int hh = 0;
        /// <summary>
        /// Records which dialog is open, so the OK handler can ignore dialog 8. Dialog 6 comes from
        /// Start without AC, 7 from Stop, and 8 from AC loss.
        /// </summary>
        int DialogBoxNumber = 0;
        /// <summary>
        /// Counts in seconds and carries at 60; for example, 00:59:59 becomes 01:00:00 as both ss
        /// and mm roll over in one tick.
        /// </summary>
        private void Refrash_timer_Tick(object sender, EventArgs e)
        {
            ss++;
            if (ss > 59)
            { ss = 0; mm++; }
            if (mm > 59)
            { mm = 0; hh++; }
            // Queues the display update and power check on the dispatcher after the current work.
            this.Dispatcher.BeginInvoke
            (
                new Action(() =>
                {
                    T_Time_v.Text = hh.ToString("00") + ":" + mm.ToString("00") + ":" + ss.ToString("00");
                    UpdatePowerStatus();
                }),
                new object[] { }
            );

        }
        /// <summary>
        /// Rereads the block and advances the stages on two status bits. On AC power, a set 0x0010
        /// bit returns at once and also skips the 0x0020 check. Both checks can fire in one call,
        /// so Discharge1 can pass through Charge1 to Discharge2.
        /// </summary>
        public void Update_Battery_Full_Status()
        {
            Read_package_WMI7();
            if ((myBatteryUtilityData.BatteryStatus & 0x0010)==0x0010)
            {
                if (BAT_PowerStatus.PowerLineStatus == PowerLineStatus.Online)
                {
                    return;
                }
                if(Current_OngoingStatus == OngoingStatus.Discharge1)
                {
                    UpdateUI_OngoingStatus(OngoingStatus.Charge1);
                }else if(Current_OngoingStatus == OngoingStatus.Discharge2)
                {
                    UpdateUI_OngoingStatus(OngoingStatus.Charge2);
                }
            }
            if ((myBatteryUtilityData.BatteryStatus & 0x0020) == 0x0020)
            {
                if (Current_OngoingStatus == OngoingStatus.Charge1)
                {
                    UpdateUI_OngoingStatus(OngoingStatus.Discharge2);
                }
                else if (Current_OngoingStatus == OngoingStatus.Charge2)
                {
                    UpdateUI_OngoingStatus(OngoingStatus.AdjustingDischarge);
                }
            }
        }
        /// <summary>
        /// Halts the clock and shows dialog 8, whose OK does nothing; the saved stage remains, so
        /// the run can continue once the timer restarts.
        /// </summary>
        public void ACOutEvent()
        {
            refrash_timer.Stop();
            DialogBoxNumber = 8;
            UC_DialogBox.Show(0, 8);
            if (Current_OngoingStatus == OngoingStatus.Discharge1 || Current_OngoingStatus == OngoingStatus.Discharge2)
            {
                Global.garnelia_msg.SendToHKTray(285, 1, 1, 0);
            }
        }
        /// <summary>
        /// Saves the stage to the registry before anything else, so a restart resumes here. Each
        /// stage sets three flag bytes for SendToHKTray: (1,0,1) for Stop, (0,1,0) for the
        /// discharge stages and (1,1,0) for the charge and adjusting stages.
        /// </summary>
        private void UpdateUI_OngoingStatus(OngoingStatus stattus)
        {
            Global.RW_REG.OngoingStatus = (int)stattus;
            Current_OngoingStatus = stattus;
            Global.RW_REG.last_RefreshDate = T_lastTime_v.Text;
            Byte pcSTATUS = 0x01;
            Byte acSTATUS = 0x00;
            Byte uiSTATUS = 0x01;
            switch (stattus)
            {
                case OngoingStatus.Stop:

                    pcSTATUS = 0x01;
                    acSTATUS = 0x00;
                    uiSTATUS = 0x01;
  
                    R_.Width = 0;
                    refrash_timer.Stop();
                    // Stop removes the power plan that Discharge1 imports, and it stops the clock.
                    BAT_PowerStatus.Delete_BatteryUtility_PowerPlan();
                    break;
                case OngoingStatus.Discharge1:
                    pcSTATUS = 0x00;
                    acSTATUS = 0x01;
                    uiSTATUS = 0x00;
                    R_.Width = 180;
                    BAT_PowerStatus.Import_BatteryUtility_PowerPlan();
                    refrash_timer.Start();
                    break;
                case OngoingStatus.Charge1:
                    pcSTATUS = 0x01;
                    acSTATUS = 0x01;
                    uiSTATUS = 0x00;
                    R_.Width = 360;
                    break;
                case OngoingStatus.Discharge2:
                    pcSTATUS = 0x00;
                    acSTATUS = 0x01;
                    uiSTATUS = 0x00;
                    R_.Width = 540;
                    break;
                case OngoingStatus.Charge2:
                    pcSTATUS = 0x01;
                    acSTATUS = 0x01;
                    uiSTATUS = 0x00;
                    R_.Width = 720;
                    break;
                case OngoingStatus.AdjustingDischarge:
                    pcSTATUS = 0x01;
                    acSTATUS = 0x01;
                    //discharge
                    uiSTATUS = 0x00;      
                    R_.Width = 900;
                    break;
            }
            Global.garnelia_msg.SendToHKTray(285, pcSTATUS, acSTATUS, uiSTATUS);

        }

        /// <summary>
        /// Swaps the buttons before asking; Cancel swaps them back, and OK stops the run.
        /// </summary>
        private void BTN_stop_Click(object sender, RoutedEventArgs e)
        {
            BTN_start.IsEnabled = true;
            BTN_stop.IsEnabled = false;
            DialogBoxNumber = 7;
            UC_DialogBox.Show(0, 7);
        }
        /// <summary>
        /// Restores the running-state buttons whatever dialog was shown, including 6 and 8.
        /// </summary>
        private void UC_DialogBox_CancelEvent()
        {
            BTN_start.IsEnabled = false;
            BTN_stop.IsEnabled = true;
            UC_DialogBox.Visibility = Visibility.Collapsed;
        }

        private void UC_DialogBox_OKEvent()
        {
            // Dialog 8's OK does nothing, so AC loss pauses the run without ending it.
            if(DialogBoxNumber!=8)
            {
                ss = 0;
                mm = 0;
                hh = 0;
                this.Dispatcher.BeginInvoke
                (
                    new Action(() =>
                    {
                        // Re-grades and logs the battery before the stage resets to Stop, which
                        // also removes the power plan and notifies the tray.
                        Update_InstantResult();
                        R_Hidden_CloseIcon.Visibility = Visibility.Collapsed;
                        UpdateUI_OngoingStatus(OngoingStatus.Stop);

                    }),
                    new object[] { }
                );
            }
          
        }
      
         #endregion
        /// <summary>
        /// Shared by the timer, power events and Open_UI. It updates the AC icon and battery gauge,
        /// restarts or pauses the run on AC changes, saves elapsed time and ends the adjusting
        /// stage.
        /// </summary>
        private  void UpdatePowerStatus()
        {
            BAT_PowerStatus.UpdatePowerInfo();
            float mvar = BAT_PowerStatus.BatteryLifePercent;
            // Caps the shown percent at 100; the raw value is still used for the adjusting check
            // below.
            if (mvar > 100) { mvar = 100; }
            // Without a battery, the page shows PermanentFailure, which also sets Infeasible, and
            // uses the missing-battery note instead of the failure note.
            if (BAT_PowerStatus.BatteryChargeStatus==BatteryChargeStatus.NoSystemBattery)
            {  //nothing battery
                UpdateUI_Result(RefreshResult.PermanentFailure);
                SP_Fail_nothingBAT.Visibility = Visibility.Visible;
                SP_Fail_note.Visibility = Visibility.Collapsed;
            }
            if (BAT_PowerStatus.PowerLineStatus == PowerLineStatus.Online)
            {
                I_AC.Visibility = Visibility.Visible;
                if (Current_RefreshStatus== RefreshStatus.Ongoing)
                {
                    // Restarts a clock that was stopped by AC loss once AC returns, and renews the
                    // discharge flags while in a discharge stage.
                    if (refrash_timer.IsEnabled == false)
                    {
                        refrash_timer.Start();
                        if (Current_OngoingStatus == OngoingStatus.Discharge1 || Current_OngoingStatus == OngoingStatus.Discharge2)
                        {
                            Global.garnelia_msg.SendToHKTray(285, 0, 1, 0);
                        }
                        
                    }                 
                }
            }
            else
            {
                I_AC.Visibility = Visibility.Collapsed;
                // Off AC, only the charge stages pause the run; the discharge stages carry on.
                if (Current_OngoingStatus != OngoingStatus.Discharge1 && Current_OngoingStatus != OngoingStatus.Discharge2)
                {
                    if (Current_OngoingStatus == OngoingStatus.Charge1 || Current_OngoingStatus == OngoingStatus.Charge2)
                    {
                        refrash_timer.Stop();
                        DialogBoxNumber = 8;
                        UC_DialogBox.Show(0, 8);
                    }
                }
            }

            if (Current_RefreshStatus == RefreshStatus.Ongoing)
            {
                // Compares against the text shown before this call, since it is updated at the
                // end, so elapsed time is saved only when the percent changes; for example, "80%"
                // to 79 saves.
                if (T_BatteryValue.Text != mvar.ToString() + "%")
                {
                    Global.RW_REG.Refresh_ElapsedTime_ss = ss;
                    Global.RW_REG.Refresh_ElapsedTime_mm = mm;
                    Global.RW_REG.Refresh_ElapsedTime_hh = hh;
                }
                if (Current_OngoingStatus == OngoingStatus.AdjustingDischarge)
                {
                    // Continues discharging while the percent is above the threshold; for example,
                    // at threshold 80, a percent of 81 continues and 80 finishes the run.
                    if (myBatteryUtilityData.StopChargingThreshold < BAT_PowerStatus.BatteryLifePercent)
                    {
                        Global.garnelia_msg.SendToHKTray(285, 0, 1, 0);
                    }
                    else
                    {
                        UpdateUI_OngoingStatus(OngoingStatus.Stop);
                        UpdateUI_RefreshStatus(RefreshStatus.Finish);
                    }
                }
                  
            }
             
            T_BatteryValue.Text = mvar.ToString() + "%";
            // Scales the gauge so that 100% gives a height of 275.
            R_BATCapacity.Height = 2.75 * mvar;
        }
        private void powerModeChanged(object sender, PowerModeChangedEventArgs e)
        {
            switch (e.Mode)
            {
                case PowerModes.StatusChange:
                    // SystemEvents may raise this off the UI thread, so the update is sent to the
                    // dispatcher. Suspend and resume are ignored.
                    this.Dispatcher.BeginInvoke
                    (
                        new Action(() =>
                        {
                                UpdatePowerStatus();
                        }),
                        new object[] { }
                    );
                    break;
                default:
                    break;
            }
        }
    }
}
