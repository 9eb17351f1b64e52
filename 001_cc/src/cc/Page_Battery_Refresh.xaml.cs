/*
 * Drives a user control that diagnoses a laptop battery and runs a multi-stage refresh cycle of
 * discharging and charging. Raw battery data is read as a byte block from a WMI method, and
 * thresholds and rule strings come from an ini file. The rules are turned into 0/1 expressions,
 * which a VBScript engine evaluates to pick a result. A one-second timer and system power-mode
 * events both call UpdatePowerStatus. That method, together with the Update_Battery_* entry
 * points, moves the run through its stages and sends each stage's mode triple to the tray process.
 * The current stage and elapsed time are saved in the registry, so Open_UI can resume a run that
 * was interrupted.
 */
using System;
using System.Linq;
using System.Windows;
using System.Drawing;
using System.IO.Pipes;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;
using System.Windows.Controls;
using System.Runtime.InteropServices;

using Microsoft.Win32;
using Microsoft.Expression.Shapes;

using System.Management;
using ControlCenter_RW_Ini;
using SSDKWin;
using MSScriptControl;
using gamefeetlib.utils;
using Audiodll;

using CC.other_Class;


namespace CC
{
    /// <summary>
    /// Interaction logic for Page_Battery_Refresh.xaml
    /// </summary>

    public partial class Page_Battery_Refresh : System.Windows.Controls.UserControl
    {
        /// <summary>
        /// Overall state of the refresh feature; Infeasible is set when a permanent failure is
        /// found, and it blocks the start path in Open_UI and Update_InstantResult.
        /// </summary>
        public enum RefreshStatus
        {
            Unexecuted,
            Feasible,
            Infeasible,
            Ongoing,
            Finish
        }
        /// <summary>
        /// Refresh stages in the order the run walks them. Each stage after Stop widens the
        /// progress bar R_ by 180 units, up to 900 at AdjustingDischarge. The numeric value is what
        /// gets stored in the registry.
        /// </summary>
        public enum OngoingStatus
        {            
            Stop,
            Discharge1,
            Charge1,
            Discharge2,
            Charge2,
            AdjustingDischarge
        }
        /// <summary>
        /// Diagnostic outcomes. CheckBattery_Result tests them from most to least severe:
        /// PermanentFailure, then NeedReplacement, then Deteriorated, with Healthy as the fallback.
        /// </summary>
        public enum RefreshResult
        {
            Healthy,
            Deteriorated,
            NeedReplacement,
            PermanentFailure,
        }
        
        /// <summary>
        /// Mirrors the last value passed to UpdateUI_RefreshStatus; the power and button handlers
        /// read it to decide which branch to take.
        /// </summary>
        RefreshStatus Current_RefreshStatus;
        /// <summary>
        /// Current refresh stage; UpdateUI_OngoingStatus keeps it in step with
        /// Global.RW_REG.OngoingStatus, and init reloads it from there.
        /// </summary>
        OngoingStatus Current_OngoingStatus;

        /// <summary>
        /// Wraps the system power state (line status, charge percent, charge status) and adds or
        /// removes the power plan used while a refresh runs.
        /// </summary>
        battery BAT_PowerStatus = new battery();
        /// <summary>
        /// Ticks once per second (set in init) to advance the elapsed-time counters and poll the
        /// power state.
        /// </summary>
        DispatcherTimer refrash_timer = new DispatcherTimer();

        /// <summary>
        /// Set when AC is seen online during a charge stage. If AC is later seen offline while
        /// still charging, the refresh pauses and dialog 8 is shown. It is cleared whenever a stage
        /// with eco_status 1 is entered.
        /// </summary>
        private bool SetAC_ON_Finish = false;


        /// <summary>
        /// Decoded fields of the byte block returned by Read_package_WMI7. Each multi-byte field is
        /// assembled little-endian from consecutive bytes.
        /// </summary>
        public struct BatteryUtilityData
        {
         
            public UInt16 version;
            public UInt16 ManufacturerDate;
            public UInt16 CycleCount;
            public UInt16 FullChargeCapacity;
            public UInt16 DesignCapacity;
            public UInt16 BatteryStatus;
            public UInt32 PFStatus;
            public UInt32 OperationStatus;
            public UInt16 StopChargingThreshold;
            /// <summary>
            /// Full charge capacity as a whole percentage of design capacity, computed in
            /// Read_package_WMI7; the capacity rules compare against this value.
            /// </summary>
            public int Current_Capacity;
            public int Remaining;
        };
        // for refresh diagnostics
        public BatteryUtilityData myBatteryUtilityData;
        // for Instant Diagnostics
        public Battery_ini myBattery_ini;
 
        // for Diagnostics
        int ss = 0, mm = 0, hh = 0;

        /// <summary>
        /// Identifies which dialog is open, so the shared OK handler can tell the AC-loss dialog
        /// (8) apart from the stop/exit dialogs (7 and 9). Dialog 6 is the "plug in AC" prompt.
        /// </summary>
        int DialogBoxNumber = 0;
        

        public Page_Battery_Refresh()
        {
            InitializeComponent();
        }

        public void init()
        {
            // CreateSubKey opens the key, or creates it if missing, so that later registry reads
            // and writes under this path have a parent key.
            string path = @"HKEY_CURRENT_USER\Software\ControlCenter2.0\BatteryUtility";                        
            RegistryKey key = Registry.CurrentUser.CreateSubKey(path);
                                    
            // Both dialog buttons route through these handlers, whose effect depends on
            // DialogBoxNumber.
            this.UC_DialogBox.CancelEvent += new CC.UControl.UserControl_DialogBox.CancelHandler(this.UC_DialogBox_CancelEvent);
            this.UC_DialogBox.OKEvent += new CC.UControl.UserControl_DialogBox.OKHandler(this.UC_DialogBox_OKEvent);

            LoadMultiLang();

            // Thresholds must be loaded before any diagnosis runs, because the rule methods read
            // myBattery_ini.
            Read_battery_ini();

            refrash_timer.Interval = TimeSpan.FromMilliseconds(1000);
            refrash_timer.Tick += Refrash_timer_Tick;
            // Power-source changes reach UpdatePowerStatus through this event as well as through
            // the timer, so a plug or unplug is handled without waiting for a tick.
            SystemEvents.PowerModeChanged += new PowerModeChangedEventHandler(this.powerModeChanged);

            // Restores the stage of a run that was in progress when the app last closed; Open_UI
            // uses this to decide whether to resume.
            Current_OngoingStatus = (OngoingStatus)Global.RW_REG.OngoingStatus;

        }

        public void Open_UI()
        {
            main.Visibility = Visibility.Visible;
                            
            // Runs first so a missing battery can mark the feature Infeasible before the branch
            // below is chosen.
            UpdatePowerStatus();
            if (Current_RefreshStatus != RefreshStatus.Infeasible)
            {
                // Stop means no run is pending, so only an instant diagnosis is shown; any other
                // stored stage resumes that run.
                if (Current_OngoingStatus == OngoingStatus.Stop)
                    Update_InstantResult();
                else
                {                    
                    UpdateUI_RefreshStatus(RefreshStatus.Ongoing);
                    UpdateUI_OngoingStatus((OngoingStatus)Global.RW_REG.OngoingStatus);
                    // The power plan is imported again when resuming, as on a fresh start.
                    BAT_PowerStatus.Import_BatteryUtility_PowerPlan();                    
                   
                    BTN_stop.IsEnabled = true;                                        

                    // Elapsed time continues from the values last saved by UpdatePowerStatus;
                    // ticks after the last save and before shutdown are not counted.
                    ss = Global.RW_REG.Refresh_ElapsedTime_ss;
                    mm = Global.RW_REG.Refresh_ElapsedTime_mm;
                    hh = Global.RW_REG.Refresh_ElapsedTime_hh;
                    T_Time_v.Text = hh.ToString("00") + ":" + mm.ToString("00") + ":" + ss.ToString("00");
                    refrash_timer.Start();
                }
            }

        }

        private void Page_Battery_Refresh_KeyDown(object sender, KeyEventArgs e)
        {

        }

        public void Close_UI()
        {            
            main.Visibility = Visibility.Hidden;
            
            // Forces a collection and waits for finalizers when the page is hidden, releasing
            // objects such as the COM script controls created during diagnosis.
            GC.Collect();
            GC.WaitForPendingFinalizers();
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
            BTN_stop.Content = Global.MultiLang.Translation("_Exit");

            T_Time.Text = Global.MultiLang.Translation("_ElapsedTime");

            T_FailNote.Text = Global.MultiLang.Translation("_MsgFailNote1");
            T_FailNote1.Text = Global.MultiLang.Translation("_MsgFailNote2");
            T_FailNote2.Text = Global.MultiLang.Translation("_MsgFailNote3");
            T_FailNote3.Text = Global.MultiLang.Translation("_MsgFailNote4");

        }

        private void UpdateUI_RefreshStatus(RefreshStatus status)
        {
            // Stored before the switch so the rest of the page sees the new status even for
            // branches that change nothing else.
            Current_RefreshStatus = status;
            switch (status)
            {
                case RefreshStatus.Unexecuted:
                    T_BatteryRefreshStatus.Text = Global.MultiLang.Translation("_Unexecuted");
                    SP_ElapsedTime.Visibility = Visibility.Hidden;
                    break;
                case RefreshStatus.Feasible:
                    // Feasible shows no status text; Update_InstantResult shows the last refresh
                    // date instead.
                    T_BatteryRefreshStatus.Text = "";
                    SP_ElapsedTime.Visibility = Visibility.Hidden;
                    break;
                case RefreshStatus.Infeasible:
                    T_BatteryRefreshStatus.Text = Global.MultiLang.Translation("_Infeasible");
                    SP_ElapsedTime.Visibility = Visibility.Hidden;
                    break;
                case RefreshStatus.Ongoing:
                    T_BatteryRefreshStatus.Text = Global.MultiLang.Translation("_Ongoing");
                    grid_result.Visibility = Visibility.Hidden;
                    grid_RunRefresh.Visibility = Visibility.Visible;
                    SP_LastTime.Visibility = Visibility.Hidden;
                    SP_ElapsedTime.Visibility = Visibility.Visible;
                    SP_Fail_note.Visibility = Visibility.Hidden;
                    SP_Fail_nothingBAT.Visibility = Visibility.Hidden;

                    // control center tray
                    R_Hidden_CloseIcon.Visibility = Visibility.Visible;
                    BTN_start.IsEnabled = false;
                    break;
                case RefreshStatus.Finish:
                    // set control center status
                    Current_OngoingStatus = OngoingStatus.Stop;
                    T_BatteryRefreshStatus.Text = Global.MultiLang.Translation("_Finish");
                    SP_LastTime.Visibility = Visibility.Hidden;
                    // Stamps the completion time as the short date followed by " HH:mm", shows it,
                    // and saves it to the registry as the last refresh date.
                    T_lastTime_v.Text = DateTime.Now.ToShortDateString() + DateTime.Now.ToString(" HH:mm");
                    Global.RW_REG.last_RefreshDate = T_lastTime_v.Text;
                    R_.Width = 900;
                    // Runs the full diagnosis again after the cycle, under the refresh-result
                    // heading.
                    Update_RefreshResult();
                    break;
            }

        }

        private void Update_InstantResult()
        {
            T_Result.Text = Global.MultiLang.Translation("_InstantDiagnosticsResult");
            // May set RefreshStatus.Infeasible through UpdateUI_Result when a permanent failure is
            // found; the check below then keeps that status.
            CheckBattery_Result();
            if (Current_RefreshStatus != RefreshStatus.Infeasible)
            {
                // The stored date counts as absent when it is the literal text "null" or empty;
                // otherwise it is shown and the refresh is offered as Feasible.
                if (Global.RW_REG.last_RefreshDate == "null" || Global.RW_REG.last_RefreshDate=="")
                {
                    SP_LastTime.Visibility = Visibility.Hidden;
                    UpdateUI_RefreshStatus(RefreshStatus.Unexecuted);
                }
                else
                {
                    SP_LastTime.Visibility = Visibility.Visible;
                    T_lastTime_v.Text = Global.RW_REG.last_RefreshDate;
                    UpdateUI_RefreshStatus(RefreshStatus.Feasible);
                }
            }
            // Each instant diagnosis also writes a log snapshot of the decoded data and the
            // displayed result.
            Save_BatteryLog();
        }
        private void Update_RefreshResult()
        {
             
            T_Result.Text = Global.MultiLang.Translation("_BatteryRefreshDiagnosticsResult");
            CheckBattery_Result();
            Save_BatteryLog();
        }

        private void CheckBattery_Result()
        {                        
            // Refreshes myBatteryUtilityData first; if the read fails, the rules below use
            // whatever values the previous read left behind.
            Read_package_WMI7();

            // The first rule that matches wins, so a battery meeting both the replace and
            // deteriorated rules is reported as NeedReplacement.
            if (CheckPF())
                UpdateUI_Result(RefreshResult.PermanentFailure);
            else if (Replace_condition())
                UpdateUI_Result(RefreshResult.NeedReplacement);
            else if (Deteriorated_condition())
                UpdateUI_Result(RefreshResult.Deteriorated);
            else
                UpdateUI_Result(RefreshResult.Healthy);

        }
        public bool CheckPF()
        {
            // Permanent failure is bit 12 of OperationStatus; for example, an OperationStatus of
            // 0x1000 yields 1 and reports PermanentFailure.
            UInt32 PFStatus = (myBatteryUtilityData.OperationStatus >> 12) & 0x1;
            if (PFStatus ==1)
                return true;           
            else            
                return false;
        }
        /// <summary>
        /// Evaluates the warning rule from the ini. Each placeholder letter present in the rule (d,
        /// i, e, j, f) is replaced by 1 or 0 according to its range test, and the resulting
        /// expression is evaluated as VBScript. For example, "d+e" with only the capacity test true
        /// becomes "1+0", which evaluates to 1 and returns true.
        /// </summary>
        public bool Deteriorated_condition()
        {
            string condition = myBattery_ini.Warning_condition;
            // Lowercased so upper- or lowercase placeholder letters in the ini are treated alike.
            condition = condition.ToLower();

            if (condition.Contains("d"))
            {                
                try
                {
                    // Capacity strictly between the Replace1 and Warning capacity thresholds; the
                    // bounds are exclusive, so a value equal to either bound yields 0.
                    if (myBattery_ini.R1Capacity < myBatteryUtilityData.Current_Capacity && myBatteryUtilityData.Current_Capacity < myBattery_ini.WCapacity)
                        condition = condition.Replace("d", "1");
                    else
                        condition = condition.Replace("d", "0");
                }
                catch { condition = condition.Replace("d", "0"); }

            }
            if (condition.Contains("i"))
            {
                try
                {
                    // Capacity strictly between the Warning and Warning1 capacity thresholds.
                    if (myBattery_ini.WCapacity < myBatteryUtilityData.Current_Capacity && myBatteryUtilityData.Current_Capacity < myBattery_ini.W1Capacity)
                        condition = condition.Replace("i", "1");
                    else
                        condition = condition.Replace("i", "0");
                }
                catch { condition = condition.Replace("i", "0"); }
            }
            if (condition.Contains("e"))
            {
                try
                {
                    // Cycle count strictly between the Warning and Replace1 cycle thresholds.
                    if (myBattery_ini.WCycle < myBatteryUtilityData.CycleCount && myBatteryUtilityData.CycleCount < myBattery_ini.R1Cycle)
                        condition = condition.Replace("e", "1");
                    else
                        condition = condition.Replace("e", "0");
                }
                catch { condition = condition.Replace("e", "0"); }
            }
            if (condition.Contains("j"))
            {
                try
                {
                    // Cycle count strictly between the Warning1 and Warning cycle thresholds.
                    if (myBattery_ini.W1Cycle < myBatteryUtilityData.CycleCount && myBatteryUtilityData.CycleCount < myBattery_ini.WCycle)
                        condition = condition.Replace("j", "1");
                    else
                        condition = condition.Replace("j", "0");
                }
                catch { condition = condition.Replace("j", "0"); }
            }              
            if (condition.Contains("f"))
            {
                try
                {

                    // Packs today's date in the same layout as ManufacturerDate: years since 1980
                    // times 512, plus month times 32, plus day.
                    int my_checkdate = (DateTime.Now.Year - 1980) * 512 + DateTime.Now.Month * 32 + DateTime.Now.Day;
                    // Dividing the packed difference by 512 gives whole years of age, rounded
                    // down; for example, a difference of 1600 gives 3.
                    my_checkdate = (my_checkdate - myBatteryUtilityData.ManufacturerDate) / 512;
                    // Age strictly between the Warning and Replace age thresholds.
                    if (myBattery_ini.WDate < my_checkdate && my_checkdate < myBattery_ini.RDate)
                        condition = condition.Replace("f", "1");
                    else
                        condition = condition.Replace("f", "0");
                }
                catch { condition = condition.Replace("f", "0"); }
            }
            try
            {
                // Creates the VBScript-capable script control through its COM class id; a fresh
                // instance is created on every call.
                MSScriptControl.ScriptControl sc = (MSScriptControl.ScriptControl)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("0E59F1D5-1FBE-11D0-8FF2-00A0D10038BC")));
                sc.Language = "VBScript";
                // Only a result that parses as an integer greater than zero counts as a match. Any
                // exception in creating the engine, evaluating, or parsing returns false.
                if (Int32.Parse(sc.Eval(condition).ToString()) > 0)
                    return true;
                else
                    return false;
            }
            catch
            {
                return false;
            }
        }
                
        /// <summary>
        /// Evaluates the replace rule in the same way as Deteriorated_condition, using placeholders
        /// a, g, b, h and c. The a, b and c tests are open-ended (below or above a single
        /// threshold), while g and h test the band just above the replace limit.
        /// </summary>
        public bool Replace_condition()
        {
            string condition=myBattery_ini.Replace_condition;
            condition = condition.ToLower();            
            if (condition.Contains("a"))
            {                
                try
                {
                    // Capacity below the replace threshold; for example, 4200 full over 5000
                    // design gives 84, which matches when RCapacity is 85.
                    if (myBatteryUtilityData.Current_Capacity < myBattery_ini.RCapacity)
                        condition = condition.Replace("a", "1");
                    else
                        condition = condition.Replace("a", "0");
                }
                catch { condition = condition.Replace("a", "0"); }
            }
            if (condition.Contains("g"))
            {
                try
                {
                    if (myBattery_ini.RCapacity < myBatteryUtilityData.Current_Capacity && myBatteryUtilityData.Current_Capacity < myBattery_ini.R1Capacity)
                        condition = condition.Replace("g", "1");
                    else
                        condition = condition.Replace("g", "0");
                }
                catch { condition = condition.Replace("g", "0"); }
            }                       
            if (condition.Contains("b"))
            {
                try
                {
                    // Cycle count strictly above the replace cycle threshold.
                    if (myBattery_ini.RCycle < myBatteryUtilityData.CycleCount)
                        condition = condition.Replace("b", "1");
                    else
                        condition = condition.Replace("b", "0");
                }
                catch { condition = condition.Replace("b", "0"); }
            }
            if (condition.Contains("h"))
            {
                try
                {
                    // Cycle count strictly between the Replace1 and Replace cycle thresholds.
                    if (myBattery_ini.R1Cycle < myBatteryUtilityData.CycleCount && myBatteryUtilityData.CycleCount < myBattery_ini.RCycle)
                        condition = condition.Replace("h", "1");
                    else
                        condition = condition.Replace("h", "0");
                }
                catch { condition = condition.Replace("h", "0"); }
            }
            if (condition.Contains("c"))
            {
                try
                {

                    // Same packed-date age computation as in Deteriorated_condition.
                    int my_checkdate = (DateTime.Now.Year - 1980) * 512 + DateTime.Now.Month * 32 + DateTime.Now.Day;
                    my_checkdate = (my_checkdate - myBatteryUtilityData.ManufacturerDate) / 512;
                    // Age in whole years strictly greater than the replace age threshold.
                    if (my_checkdate > myBattery_ini.RDate)
                        condition = condition.Replace("c", "1");
                    else
                        condition = condition.Replace("c", "0");
                }
                catch { condition = condition.Replace("c", "0"); }
            }
            // The same evaluation contract as above applies: a positive integer result means the
            // rule matches, and any failure means it does not.
            try
            {
                MSScriptControl.ScriptControl sc = (MSScriptControl.ScriptControl)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid("0E59F1D5-1FBE-11D0-8FF2-00A0D10038BC")));
                sc.Language = "VBScript";
                if (Int32.Parse(sc.Eval(condition).ToString()) > 0)
                    return true;
                else
                    return false;
            }
            catch
            {
                return false;
            }            
        }
        
        private void Read_battery_ini()
        {
            // Each threshold is parsed with Convert.ToInt16; text that is not a valid 16-bit
            // integer throws, and because there is no catch here the exception leaves init.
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

            // The rule strings are kept as written; lowercasing and placeholder substitution
            // happen each time a rule is evaluated.
            myBattery_ini.Replace_condition = Global.RW_ini.Read_Batery("Criteria", "Replace");
            myBattery_ini.Warning_condition = Global.RW_ini.Read_Batery("Criteria", "Warning");

        }
        
        /// <summary>
        /// Thresholds and rule strings loaded from the Threshold and Criteria sections of the
        /// battery ini. The R/R1 values bound the replace rule and the W/W1 values bound the
        /// warning rule.
        /// </summary>
        public struct Battery_ini
        {
            public string Warning_condition;
            public string Replace_condition;

            public int RCycle;
            public int R1Cycle;
            public int WCycle;
            public int W1Cycle;
            public int RCapacity;
            public int R1Capacity;
            public int WCapacity;
            public int W1Capacity;
            public int RDate;
            public int WDate;
        }

        private void Read_package_WMI7()
        {            
            try
            {
                // Binds to a WMI instance by its instance name under root\WMI; the invoked method
                // returns an object whose Data property holds the raw bytes.
                ManagementObject mbmth = new ManagementObject(@"root\WMI", "GARNELIA_GET.InstanceName='ACPI\\PNP0C14\\0_0'", null);

                ManagementBaseObject mboutClass = mbmth.InvokeMethod("GetPowerStateForBluetooth", null, null);
                object d = mboutClass["Data"];
                Byte[] dd = new Byte[256];

                ManagementBaseObject UidClass = (ManagementBaseObject)mboutClass["Data"];
                object d1 = UidClass.GetPropertyValue("bytes");
                dd = (Byte[])d1;                                

                // Fields are little-endian, low byte first; for example, bytes 4 and 5 of 0x2C and
                // 0x01 give a cycle count of 0x012C, which is 300.
                myBatteryUtilityData.version = (ushort)((dd[1] << 8) + dd[0]);
                myBatteryUtilityData.ManufacturerDate = (ushort)((dd[3] << 8) + dd[2]);                
                myBatteryUtilityData.CycleCount= (ushort)((dd[5] << 8) + dd[4]);
                myBatteryUtilityData.FullChargeCapacity= (ushort)((dd[7] << 8) + dd[6]);
                myBatteryUtilityData.DesignCapacity= (ushort)((dd[9] << 8) + dd[8]);
                // Integer percentage of design capacity. A zero design capacity throws here, and
                // the empty catch then leaves the later fields with their previous values.
                myBatteryUtilityData.Current_Capacity = myBatteryUtilityData.FullChargeCapacity * 100 / myBatteryUtilityData.DesignCapacity;
                myBatteryUtilityData.BatteryStatus = (ushort)((dd[11] << 8) + dd[10]);
                DebugLog.WriteDbgLog2Outlog("BAT Status=" + myBatteryUtilityData.BatteryStatus.ToString());
                myBatteryUtilityData.PFStatus= (ushort)((dd[15] << 24) + (dd[14] << 16) + (dd[13] << 8) + dd[12]);
                myBatteryUtilityData.OperationStatus= (ushort)((dd[19] << 24) + (dd[18] << 16) + (dd[17] << 8) + dd[16]);
                // Only byte 20 is used for the stop-charging threshold, which the
                // AdjustingDischarge stage compares with the battery percentage.
                myBatteryUtilityData.StopChargingThreshold = dd[20];

                
                // Stores the raw byte block in the registry under a wmi subkey as the value WMI_7.
                Registry.SetValue(@"HKEY_CURRENT_USER\Software\" + "ControlCenter2.0" + @"\wmi", "WMI_7", dd);

            }
            catch
            {                

            }
        }

        private void Save_BatteryLog()
        {
            // Stored counter that supplies the numeric suffix when a file with the 99 suffix for
            // today already exists; it is incremented and saved each time it is used.
            int count = Global.RW_REG.BAT_log_count;
            string my_log_filename = System.Windows.Forms.Application.StartupPath + @"\LOG\";
            if (!System.IO.File.Exists(my_log_filename))
                System.IO.Directory.CreateDirectory(System.Windows.Forms.Application.StartupPath + @"\LOG\");


            // Date-stamped file name ending in 99; whether it exists decides between the
            // counter-based suffix and probing for a free suffix.
            my_log_filename = System.Windows.Forms.Application.StartupPath + @"\LOG\" + DateTime.Now.ToString("LOGyyyMMdd99") + ".log";
            if (System.IO.File.Exists(my_log_filename))
            {
                my_log_filename = System.Windows.Forms.Application.StartupPath + @"\LOG\" + DateTime.Now.ToString("LOGyyyMMdd" + count.ToString("00")) + ".log";
                count++;
                Global.RW_REG.BAT_log_count = count;
            }
            else
            {
                my_log_filename = System.Windows.Forms.Application.StartupPath + @"\LOG\" + DateTime.Now.ToString("LOGyyyMMdd" + "00") + ".log";
                int id = 0;
                // Probes numbered names until one does not exist, so an earlier log from the same
                // day is not overwritten.
                while (System.IO.File.Exists(my_log_filename))
                {
                    my_log_filename = System.Windows.Forms.Application.StartupPath + @"\LOG\" + DateTime.Now.ToString("LOGyyyMMdd" + id.ToString("00")) + ".log";
                    id++;
                }
            }
            // The append flag is false, so the chosen file is created or truncated, and the
            // snapshot below is its whole content.
            using (System.IO.StreamWriter sw = new System.IO.StreamWriter(my_log_filename, false))
            {
                sw.WriteLine(DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss"));
                // Status, date and result are taken from the on-screen text, so the log records
                // whatever the UI shows at the time of the call.
                sw.WriteLine("\tRefresh Status          =" + this.T_BatteryRefreshStatus.Text);
                sw.WriteLine("\tLast Refresh date       =" + this.T_lastTime_v.Text);
                sw.WriteLine("\tManufacturer Date       =" + myBatteryUtilityData.ManufacturerDate);
                sw.WriteLine("\tCycle Count             =" + myBatteryUtilityData.CycleCount);
                sw.WriteLine("\tFull Charge Capacity    =" + myBatteryUtilityData.FullChargeCapacity);
                sw.WriteLine("\tDesign Capacity         =" + myBatteryUtilityData.DesignCapacity);
                sw.WriteLine("\tBattery Status          =" + myBatteryUtilityData.BatteryStatus);
                sw.WriteLine("\tPF Status               =" + myBatteryUtilityData.PFStatus);
                sw.WriteLine("\tOperation Status        =" + myBatteryUtilityData.OperationStatus);
                sw.WriteLine("\tStop Charging Threshold =" + myBatteryUtilityData.StopChargingThreshold);
                sw.WriteLine("\tJudgement Result        =" + this.T_Result_Velue.Text);
            }
        }


        /// <summary>
        /// Shows the result text and colours the battery gauge green, yellow or red by severity.
        /// PermanentFailure also marks the refresh Infeasible and swaps the notes panel for the
        /// failure note.
        /// </summary>
        private void UpdateUI_Result(RefreshResult result)
        {
            // Green is the default, so Healthy keeps it.
            System.Windows.Media.Color color = System.Windows.Media.Color.FromArgb(255, 0, 255, 0);
            grid_note.Visibility = Visibility.Visible;
            SP_Fail_note.Visibility = Visibility.Hidden;
            SP_Fail_nothingBAT.Visibility = Visibility.Hidden;
            switch (result)
            {
                case RefreshResult.Healthy:                    
                    T_Result_Velue.Text = Global.MultiLang.Translation("_Healthy");
                    break;
                case RefreshResult.Deteriorated:
                    T_Result_Velue.Text = Global.MultiLang.Translation("_Deteriorated");
                    color = System.Windows.Media.Color.FromArgb(255, 255, 255, 0);
                    break;
                case RefreshResult.NeedReplacement:
                    T_Result_Velue.Text = Global.MultiLang.Translation("_NeedReplacement");
                    color = System.Windows.Media.Color.FromArgb(255, 255, 0, 0);
                    break;
                case RefreshResult.PermanentFailure:
                    T_Result_Velue.Text = Global.MultiLang.Translation("_PermanentFailure");
                    color = System.Windows.Media.Color.FromArgb(255, 255, 0, 0);
                    // Blocks starting a refresh; Open_UI and Update_InstantResult skip their start
                    // paths while this status holds.
                    UpdateUI_RefreshStatus(RefreshStatus.Infeasible); // disable refresh;
                    SP_Fail_note.Visibility = Visibility.Visible;
                    grid_note.Visibility = Visibility.Hidden;
                    SP_Fail_nothingBAT.Visibility = Visibility.Hidden;
                    break;
            }
            System.Windows.Media.Brush bsr = new System.Windows.Media.SolidColorBrush(color);
            R_BATCapacity.Fill = bsr;
            grid_result.Visibility = Visibility.Visible;
        }
        private void BTN_start_Click(object sender, RoutedEventArgs e)
        {
            // A refresh can start only on AC power; otherwise dialog 6 is shown and nothing else
            // changes.
            if (BAT_PowerStatus.PowerLineStatus == PowerLineStatus.Online)
            {
                UpdateUI_RefreshStatus(RefreshStatus.Ongoing);
                // Entering Discharge1 also starts the elapsed-time timer and sends the discharge
                // mode triple to the tray process.
                UpdateUI_OngoingStatus(OngoingStatus.Discharge1);
                BAT_PowerStatus.Import_BatteryUtility_PowerPlan();
                BTN_stop.IsEnabled = true;
            }
            else
            {
                DialogBoxNumber = 6;
                UC_DialogBox.Show(0, DialogBoxNumber);
            }
        }
        private void Refrash_timer_Tick(object sender, EventArgs e)
        {
            ss++;
            // Carries seconds into minutes and minutes into hours; for example, 00:59:59 ticks to
            // 01:00:00, because both carries happen in the same tick.
            if (ss > 59)
            {
                ss = 0;
                mm++;
            }
            if (mm > 59)
            {
                mm = 0;
                hh++;
            }
            // Queues the display update and power poll on the control's dispatcher instead of
            // running them inside the tick.
            this.Dispatcher.BeginInvoke((Action)(() =>
            {
                T_Time_v.Text = hh.ToString("00") + ":" + mm.ToString("00") + ":" + ss.ToString("00");
                UpdatePowerStatus();

            }));
        }
        
        /// <summary>
        /// Advances the stage from the battery status bits. Bit 0x10 moves a discharge stage to its
        /// charge stage, but only when AC is not online. Bit 0x20 moves a charge stage to the next
        /// discharge stage, or to AdjustingDischarge after Charge2.
        /// </summary>
        public void Update_Battery_Full_Status()
        {
            Read_package_WMI7();
            if ((myBatteryUtilityData.BatteryStatus & 0x10) == 0x10)
            {
                if (BAT_PowerStatus.PowerLineStatus == PowerLineStatus.Online)
                    return;

                if (Current_OngoingStatus == OngoingStatus.Discharge1)
                    UpdateUI_OngoingStatus(OngoingStatus.Charge1);
                else if (Current_OngoingStatus == OngoingStatus.Discharge2)
                    UpdateUI_OngoingStatus(OngoingStatus.Charge2);
            }
            if ((myBatteryUtilityData.BatteryStatus & 0x20) == 0x20)
            {
                if (Current_OngoingStatus == OngoingStatus.Charge1)
                    UpdateUI_OngoingStatus(OngoingStatus.Discharge2);
                else if (Current_OngoingStatus == OngoingStatus.Charge2)
                    UpdateUI_OngoingStatus(OngoingStatus.AdjustingDischarge);
            }
        }
        public void Update_Battery_FullCharge_Status()
        {
            
        }

        /// <summary>
        /// Moves a discharge stage straight to its following charge stage, without checking status
        /// bits or the power line.
        /// </summary>
        public void Update_Battery_FullDischarge_Status()
        {
            Read_package_WMI7();
            if (Current_OngoingStatus == OngoingStatus.Discharge1)
                UpdateUI_OngoingStatus(OngoingStatus.Charge1);
            else if (Current_OngoingStatus == OngoingStatus.Discharge2)
                UpdateUI_OngoingStatus(OngoingStatus.Charge2);
        }
        /// <summary>
        /// On AC loss, pauses the elapsed-time timer and shows dialog 8. If a discharge stage was
        /// running, it sends the tray the triple 1, 1, 0, the same one the charge stages use.
        /// </summary>
        public void ACOutEvent()
        {
            refrash_timer.Stop();
            DialogBoxNumber = 8;
            UC_DialogBox.Show(0, DialogBoxNumber);
            if(Current_OngoingStatus == OngoingStatus.Discharge1 || Current_OngoingStatus == OngoingStatus.Discharge2)
            {                
                Global.garnelia_msg.SendToHKTray(285, 1, 1, 0);
                
            }
        }

        /// <summary>
        /// Single point for changing stages: saves the stage and the displayed last-refresh text to
        /// the registry, sets the progress width, starts or stops the timer, and sends the stage's
        /// mode triple to the tray process.
        /// </summary>
        private void UpdateUI_OngoingStatus(OngoingStatus stattus)
        {
            Global.RW_REG.OngoingStatus = (int)stattus;
            Current_OngoingStatus = stattus;
            // Saves the current on-screen date text. At Finish, this runs before
            // UpdateUI_RefreshStatus writes the new completion stamp, which then replaces it.
            Global.RW_REG.last_RefreshDate = T_lastTime_v.Text;

            byte eco_status = 1;
            byte gps_status = 0;
            // Defaults match the Stop triple and apply if no case below matches.
            byte system_control_mode = 1;

            switch (stattus)
            {
                case OngoingStatus.Stop:                    
                    eco_status = 1;
                    gps_status = 0;
                    system_control_mode = 1;
                    R_.Width = 0;
                    refrash_timer.Stop();
                    // Leaving the refresh removes the power plan that was imported when the run
                    // started or resumed.
                    BAT_PowerStatus.Delete_BatteryUtility_PowerPlan();                    
                    break;
                case OngoingStatus.Discharge1:                    
                    eco_status = 0;
                    gps_status = 1;
                    system_control_mode = 0;
                    R_.Width = 180;
                    // Only Discharge1 starts the timer; later stages rely on it still running, or
                    // on UpdatePowerStatus restarting it when AC comes back.
                    refrash_timer.Start();
                    break;
                case OngoingStatus.Charge1:
                    eco_status = 1;
                    gps_status = 1;
                    system_control_mode = 0;
                    R_.Width = 360;
                    break;
                case OngoingStatus.Discharge2:
                    eco_status = 0;
                    gps_status = 1;
                    system_control_mode = 0;
                    R_.Width = 540;
                    break;
                case OngoingStatus.Charge2:
                    eco_status = 1;
                    gps_status = 1;
                    system_control_mode = 0;
                    R_.Width =720;
                    break;
                case OngoingStatus.AdjustingDischarge:
                    eco_status = 1;
                    gps_status = 1;
                    system_control_mode = 0;
                    R_.Width = 900;
                    break;
            }
            // Sends the same message id 285 on every stage change; only the three mode bytes
            // differ between stages.
            Global.garnelia_msg.SendToHKTray(285, eco_status, gps_status, system_control_mode);
            // Stages that send eco_status 1 reset the AC-seen flag, so a charge stage must see AC
            // online again before an unplug counts as a pause.
            if (eco_status == 1)
                SetAC_ON_Finish = false;
        }

        private void BTN_stop_Click(object sender, RoutedEventArgs e)
        {
            // Disabled until the dialog closes; the Cancel handler re-enables it.
            BTN_stop.IsEnabled = false;
            if(Current_RefreshStatus == RefreshStatus.Finish)
            {
                // Dialog 9 is shown after a finished run and dialog 7 during a run; the OK handler
                // treats both the same way.
                DialogBoxNumber = 9;
                UC_DialogBox.Show(0, DialogBoxNumber);
            }
            else
            {                
                DialogBoxNumber = 7;
                UC_DialogBox.Show(0, DialogBoxNumber);
            }
        }

        void UC_DialogBox_CancelEvent()
        {
            // Cancel returns to the running state, with start disabled and stop available.
            BTN_start.IsEnabled = false;
            BTN_stop.IsEnabled = true;         
            UC_DialogBox.Visibility = Visibility.Hidden;
        }
        void UC_DialogBox_OKEvent()
        {
            // For the AC-loss dialog, OK leaves the run paused; the timer resumes when
            // UpdatePowerStatus sees AC online again.
            if (DialogBoxNumber == 8)
            {
                // do nothing
            }
            else
            {
                // Clears the elapsed-time counters, then on the dispatcher reruns the instant
                // diagnosis and returns the stage to Stop, which also removes the power plan and
                // stops the timer.
                ss = 0; mm = 0; hh = 0;
                this.Dispatcher.BeginInvoke((Action)(() =>
                {
                    Update_InstantResult();
                    R_Hidden_CloseIcon.Visibility = Visibility.Hidden;                    
                    UpdateUI_OngoingStatus(OngoingStatus.Stop);
                    BTN_start.IsEnabled = true;
                }));
            }
        } 
           
        private void UpdatePowerStatus()
        {
            BAT_PowerStatus.UpdatePowerInfo();
            float blp = BAT_PowerStatus.BatteryLifePercent;
            // Clamps the percentage so the gauge height, 2.75 per percent, never exceeds 275.
            if (blp > 100)
            {
                blp = 100;
            }

            // With no battery present, the page shows PermanentFailure, which also marks the
            // refresh Infeasible, and the no-battery note replaces the general failure note.
            if(BAT_PowerStatus.BatteryChargeStatus == BatteryChargeStatus.NoSystemBattery)
            {
                //system has no battery
                UpdateUI_Result(RefreshResult.PermanentFailure);
                SP_Fail_nothingBAT.Visibility = Visibility.Visible;
                SP_Fail_note.Visibility = Visibility.Hidden;
            } 


            if (BAT_PowerStatus.PowerLineStatus == PowerLineStatus.Online)
            {
        
                //plugin ac     
                I_AC.Visibility = Visibility.Visible;
                
                if (Current_RefreshStatus == RefreshStatus.Ongoing)
                {
                    // Resumes the timer after a pause. If the run is in a discharge stage, the
                    // discharge triple is sent again so discharging continues.
                    if (refrash_timer.IsEnabled == false)
                    {
                        refrash_timer.Start();
                        if (Current_OngoingStatus == OngoingStatus.Discharge1 || Current_OngoingStatus == OngoingStatus.Discharge2)
                        {
                            Global.garnelia_msg.SendToHKTray(285, 0, 1, 0);
                           
                        }
                    }
                                       

                    // Records that AC was seen during a charge stage; the unplug branch below
                    // needs this before it pauses the run.
                    if (Current_OngoingStatus == OngoingStatus.Charge1 || Current_OngoingStatus == OngoingStatus.Charge2)
                        SetAC_ON_Finish = true;
                }

                
            }
            else
            {
                //unplugin ac                                              
                I_AC.Visibility = Visibility.Hidden;
                // Pauses only when AC drops during a charge stage after AC had been seen in that
                // stage.
                if (Current_OngoingStatus == OngoingStatus.Charge1 || Current_OngoingStatus == OngoingStatus.Charge2)
                {
                    if (SetAC_ON_Finish)
                    {
                        refrash_timer.Stop();
                        DialogBoxNumber = 8;
                        UC_DialogBox.Show(0, DialogBoxNumber);
                    }

                }
            }
            if (Current_RefreshStatus == RefreshStatus.Ongoing)
            {
                // Compares against the previous display before it is updated at the end of this
                // method, so elapsed time is saved to the registry only when the battery
                // percentage changes.
                if (T_BatteryValue.Text != (blp.ToString()+"%"))
                {
                    Global.RW_REG.Refresh_ElapsedTime_ss = ss;
                    Global.RW_REG.Refresh_ElapsedTime_mm = mm;
                    Global.RW_REG.Refresh_ElapsedTime_hh = hh;
                }
                if (Current_OngoingStatus == OngoingStatus.AdjustingDischarge)
                {
                    // Keeps discharging while the charge is above the stop-charging threshold from
                    // the battery data. Once it reaches the threshold, the run stops, and marking
                    // it Finish stamps the date and runs the final diagnosis.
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
            T_BatteryValue.Text = blp.ToString()+"%";

            R_BATCapacity.Height = 2.75 * blp;
                             
                                                           
        }

        /// <summary>
        /// Only StatusChange is acted on, by polling the power state on the dispatcher; Suspend and
        /// Resume do nothing here.
        /// </summary>
        private void powerModeChanged(object sender, PowerModeChangedEventArgs e)
        {
            switch (e.Mode)
            {
                case Microsoft.Win32.PowerModes.StatusChange:      
                    this.Dispatcher.BeginInvoke((Action)(() =>
                    {
                        UpdatePowerStatus();
                    }));
                    break;
                case Microsoft.Win32.PowerModes.Suspend:  
                    break;
                case Microsoft.Win32.PowerModes.Resume:
     
                    break;
            }
        }
    }
}
