using System;
using System.IO;
using System.Management;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using HkeyTray;
using HkeyTray.Hook;
using Microsoft.Win32;
using Xunit;

/// <summary>
/// The tray on its stand-ins (firmware, Windows DLLs), with its registry under the tests' own
/// HOME (test.runsettings). Each test starts the tray as Program.Start does, then drives it
/// through the receiver's command numbers, as the control centre does.
/// </summary>
public class TrayTests
{
    /// <summary>
    /// Full hive path, the form Registry.GetValue and SetValue take; the Registry.CurrentUser calls
    /// use the same key without the hive prefix.
    /// </summary>
    const string Root = "HKEY_CURRENT_USER\\Software\\ControlCenter2.0";
    /// <summary>
    /// Replaced by a new HookForm on every Start; each Send goes to the latest one.
    /// </summary>
    HookForm receiver;

    /// <summary>
    /// Sequential layout makes Marshal.StructureToPtr write the fields in declared order, the
    /// layout of the Windows COPYDATASTRUCT that a WM_COPYDATA lParam points to.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    struct COPYDATASTRUCT
    {
        /// <summary>
        /// Carries the receiver's command number, such as 261 or 526.
        /// </summary>
        public IntPtr dwData;
        /// <summary>
        /// Byte count of the payload alone, not of the larger buffer Send allocates.
        /// </summary>
        public int cbData;
        public IntPtr lpData;
    }

    static ManagementObject Firmware()
    {
        return new ManagementObject("root\\WMI", "GARNELIA_GET.InstanceName='ACPI\\PNP0C14\\0_0'", null);
    }

    static uint Read(uint index, uint subIndex = 0)
    {
        ManagementObject firmware = Firmware();
        ManagementBaseObject args = firmware.GetMethodParameters("GetValue");
        args["Index"] = index;
        args["SubIndex"] = subIndex;
        // The Data out value is unboxed straight to uint, so this throws InvalidCastException
        // unless the firmware returns a boxed uint.
        return (uint)firmware.InvokeMethod("GetValue", args, null)["Data"];
    }

    /// <summary>Writes bytes into a firmware data package, from the given offset.</summary>
    static void Poke(uint index, int offset, params byte[] bytes)
    {
        // Read-modify-write: fetch the whole package, overwrite some bytes and store it back, so
        // the package's other bytes keep their values. Poke(12, 2, 0x0C, 0x80) changes only bytes
        // 2 and 3.
        ManagementObject firmware = Firmware();
        ManagementBaseObject args = firmware.GetMethodParameters("GetPackage");
        args["Index"] = index;
        byte[] package = (byte[])((ManagementBaseObject)firmware.InvokeMethod("GetPackage", args, null)["Data"])["bytes"];
        // Throws ArgumentException if offset plus the byte count runs past the package's end.
        bytes.CopyTo(package, offset);
        args = firmware.GetMethodParameters("SetPackage");
        args["Index"] = index;
        args["Data"] = package;
        firmware.InvokeMethod("SetPackage", args, null);
    }

    /// <summary>Starts the tray on a keyboard of the given type (package 13 byte 15).</summary>
    void Start(byte keyboardType, bool firstRun)
    {
        // Poked before Program.Start so the tray's startup reads this keyboard type.
        Poke(13, 15, keyboardType);
        // A first run deletes the whole settings key, without failing if it is absent, so the tray
        // starts with no saved settings; otherwise the settings of the previous start stay.
        if (firstRun)
            Registry.CurrentUser.DeleteSubKeyTree("Software\\ControlCenter2.0", false);
        Program.Start();
        receiver = new HookForm();
    }

    void Send(int command, params byte[] data)
    {
        // Most commands are sent with wParam 0.
        Send(0, command, data);
    }

    void Send(int wParam, int command, byte[] data)
    {
        // One byte more than the data, so a command with no data, such as Send(542), still gets a
        // non-zero allocation; cbData still gives data.Length.
        IntPtr bytes = Marshal.AllocHGlobal(data.Length + 1);
        Marshal.Copy(data, 0, bytes, data.Length);
        IntPtr cds = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(COPYDATASTRUCT)));
        Marshal.StructureToPtr(new COPYDATASTRUCT { dwData = (IntPtr)command, cbData = data.Length, lpData = bytes }, cds, false);
        // 0x4A is WM_COPYDATA. The window handle is zero because the message goes straight to
        // WndProc and not through a window.
        object[] message = { Message.Create(IntPtr.Zero, 0x4A, (IntPtr)wParam, cds) };
        // WndProc is protected, so reflection is needed; the call runs the tray's handling
        // synchronously, which lets asserts follow at once.
        typeof(HookForm).GetMethod("WndProc", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(receiver, message);
        Marshal.FreeHGlobal(cds);
        Marshal.FreeHGlobal(bytes);
    }

    [Fact]
    public void StartUpReadsTheFirmwareDataIntoTheRegistry()
    {
        Start(2, true);
        Assert.Equal(3000, Registry.GetValue(Root + "\\EC\\Fan1", "rpm", null));
        Assert.Equal(3200, Registry.GetValue(Root + "\\EC\\Fan2", "rpm", null));
        Assert.Equal(2800, Registry.GetValue(Root + "\\EC\\Fan3", "rpm", null));
        Assert.Equal(40, Registry.GetValue(Root + "\\EC\\Fan1", "T1", null));
        Assert.Equal(30, Registry.GetValue(Root + "\\EC\\Fan1", "D1", null));
        Assert.Equal(12048, Registry.GetValue(Root + "\\EC\\Battery", "Voltage", null));
        Assert.Equal(100, Registry.GetValue(Root + "\\EC\\Battery", "Current", null));
        Assert.Equal(2, Registry.GetValue(Root + "\\LED", "KBType", null));
        Assert.Equal(1, Registry.GetValue(Root + "\\UI", "Support_Page_LEDDevice", null));
        Assert.Equal(0, Global.myDevice.myEC.FanMode);
        Assert.Equal("255_0_0", Registry.GetValue(Root + "\\LED", "KbLeft", null));
        Assert.NotNull(Registry.CurrentUser.OpenSubKey("Software\\ControlCenter2.0\\entertainment"));

        // With KbLogo removed, the second start must still load the keyboard LED data.
        Registry.CurrentUser.OpenSubKey("Software\\ControlCenter2.0\\LED", true).DeleteValue("KbLogo");
        Start(2, false);
        Assert.Equal(255, Global.myDevice.myLedKB.DataToArray()[1]);
    }

    [Fact]
    public void FanModeOffsetAndCustomCurveReachTheFirmware()
    {
        Start(2, true);
        // Command 261 with two data bytes; the asserts pin firmware values 121/14 and 121/1 and
        // the fan mode that result.
        Send(261, 0, 20);
        Assert.Equal(51u, Read(121, 14));
        Assert.Equal(0u, Read(121, 1));
        Assert.Equal(0, Global.myDevice.myEC.FanMode);

        // A custom curve whose first two points share a temperature is a vertical step.
        Registry.SetValue(Root + "\\EC\\Fan1", "T2", 40);
        // T2 now equals T1, 40, so mode 6 is applied with the vertical step.
        Send(261, 6, 0);
        Assert.Equal(6u, Read(121, 1));
        Assert.Equal(6, Global.myDevice.myEC.FanMode);
        // 816 is 0x0330; the package WMI_14 holds it high byte first, 0x03 at byte 14 and 0x30 at
        // byte 15.
        Assert.Equal(816, Registry.GetValue(Root + "\\EC\\Fan1", "R12", null));
        byte[] curve = (byte[])Registry.GetValue(Root + "\\wmi", "WMI_14", null);
        Assert.Equal(40, curve[2]);
        Assert.Equal(0x03, curve[14]);
        Assert.Equal(0x30, curve[15]);
    }

    [Fact]
    public void MaxQFanSupportStoresAModeThatReadsBack()
    {
        Start(2, true);
        // The edited package is written back to the registry value WMI_13, where CheckNV_MaxQ is
        // expected to find it.
        Registry.CurrentUser.OpenSubKey("Software\\ControlCenter2.0\\EC", true).DeleteValue("SupportMaxQ_FAN");
        byte[] package13 = (byte[])Registry.GetValue(Root + "\\wmi", "WMI_13", null);
        package13[14] = 0x05;
        Registry.SetValue(Root + "\\wmi", "WMI_13", package13);
        Global.features.CheckNV_MaxQ();
        Assert.Equal(5, Global.myDevice.myEC.FanMode);

        // A saved Max mode is started as MAXQ, which reaches the firmware as 5.
        Registry.SetValue(Root + "\\EC", "FanMode", 1);
        Start(2, false);
        Assert.Equal(5u, Read(121, 1));
    }

    [Fact]
    public void KeyboardZoneColourModeAndBrightness()
    {
        Start(2, true);
        // Bytes 1 to 3 are the colour that shows up as KbLeft "10_20_30"; the other set bytes are
        // passed as they stand.
        byte[] leds = new byte[33];
        leds[1] = 10; leds[2] = 20; leds[3] = 30;
        leds[19] = 1; leds[25] = 1; leds[26] = 3; leds[27] = 1;
        Send(3, 0, leds);
        Assert.Equal("10_20_30", Registry.GetValue(Root + "\\LED", "KbLeft", null));
        Assert.Equal(1, Registry.GetValue(Root + "\\LED", "KbMode", null));
        Assert.Equal(143u, Read(103, 0xF4));

        Send(526, 2);
        Assert.Equal(95u, Read(103, 0xF4));
        Assert.Equal(2, Registry.GetValue(Root + "\\LED", "KBbrightness", null));
        // Brightness 0 reaches the firmware but leaves the saved KBbrightness at 2.
        Send(526, 0);
        Assert.Equal(0u, Read(103, 0xF4));
        Assert.Equal(2, Registry.GetValue(Root + "\\LED", "KBbrightness", null));

        // A command with no data; afterwards LED data index 1 holds 10 again, the value sent
        // above.
        Send(542);
        Assert.Equal(10, Global.myDevice.myLedKB.DataToArray()[1]);

        LEDPerKey perKey = Global.myDevice.myLEDPerKey;
        perKey.Set_KB_RGB("Left", 1, 2, 3);
        Assert.Equal(new[] { 1, 2, 3 }, new[] { perKey.Get_KB_R("Left"), perKey.Get_KB_G("Left"), perKey.Get_KB_B("Left") });
    }

    [Fact]
    public void PerKeyEffectsAndStaticColours()
    {
        Start(3, true);
        Assert.True(Global.features.SupportPerkeydKB);
        // Both spellings are checked: RippleStatus is written as 0, RipponStatus is not written at
        // all.
        Assert.Equal(0, Registry.GetValue(Root + "\\LED\\PKB", "RippleStatus", null));
        Assert.Null(Registry.GetValue(Root + "\\LED\\PKB", "RipponStatus", null));

        Send(532, 1, 2, 3);
        Assert.Equal(1, Registry.GetValue(Root + "\\LED\\PKB", "EffectMode", null));
        Assert.Equal(1, Registry.GetValue(Root + "\\LED\\PKB", "BreathStatus", null));
        byte[] led = new byte[4];
        // Reads four bytes of the per-key LED data at 0x0a: 0xaa, then the three data bytes sent.
        LEDPerKey.GetLedData(0x0a, 0, led, 4);
        Assert.Equal(new byte[] { 0xaa, 1, 2, 3 }, led);

        Global.myDevice.myLEDPerKey.Set_Perkey_Static_RGB("1e", 7, 8, 9);
        Global.myDevice.myLEDPerKey.Set_Perkey_Static_RGB("1f", 4, 5, 6);
        // Command 531 pushes the static colours set for keys 1e and 1f; each is read back as three
        // bytes.
        Send(531);
        led = new byte[3];
        LEDPerKey.GetLedData(0x01, 0x1e, led, 3);
        Assert.Equal(new byte[] { 7, 8, 9 }, led);
        LEDPerKey.GetLedData(0x01, 0x1f, led, 3);
        Assert.Equal(new byte[] { 4, 5, 6 }, led);
    }

    [Fact]
    public void PowerModePresetIsApplied()
    {
        Start(2, true);
        Send(263, 3);
        Assert.Equal(Mode.ModeType.performance, Global.myDevice.CurrentMode);
        Assert.Equal(1u, Read(34));
        // 30 << 8 is 7680, and OR 0xff gives 7935: 30 in the high byte, 0xFF in the low byte.
        Assert.Equal((30u << 8) | 0xff, Read(121, 0x18));

        Send(263, 5);
        Assert.Equal(Mode.ModeType.entertainment, Global.myDevice.CurrentMode);
        Assert.Equal(1, Registry.GetValue(Root + "\\entertainment", "CCD", null));
    }

    [Fact]
    public void TogglesReachTheFirmware()
    {
        Start(2, true);
        Send(258, 0);
        Assert.Equal(0, Global.features.GetTouchPad());
        Send(258, 1);
        Assert.Equal(1, Global.features.GetTouchPad());
        Send(257, 0);
        Assert.Equal(0, Global.features.GetCCD());
        Send(262, 1);
        Assert.Equal(1u, Read(121, 5));
        Assert.Equal(1, Global.features.LeftWinKeys);
        Send(259, 1);
        Assert.Equal(1, Global.features.GetGPUSwitch());

        // The radio switch flips the radio state only when it differs from the one asked for.
        Send(264, 1);
        Assert.Equal(1, Global.features.GetAirplaneMode());
        // Asking for the same state twice must leave it at 1.
        Send(264, 1);
        Assert.Equal(1, Global.features.GetAirplaneMode());
        Send(264, 0);
        Assert.Equal(0, Global.features.GetAirplaneMode());
    }

    [Fact]
    public void TheSystemMonitorPageGetsLiveReadingsWhileItIsOpen()
    {
        Start(2, true);
        Send(268);
        // Bytes 0x0C 0x80 are 3200; Pump then lets the page's updates run while it is open.
        Poke(12, 2, 0x0C, 0x80);
        Pump(1300);
        Assert.Equal(3200, Registry.GetValue(Root + "\\EC\\Fan1", "rpm", null));
        Send(269);
        // Bytes 0x0B 0xB8 are 3000; with the page closed by 269, rpm must stay 3200.
        Poke(12, 2, 0x0B, 0xB8);
        Pump(1300);
        Assert.Equal(3200, Registry.GetValue(Root + "\\EC\\Fan1", "rpm", null));
    }

    static void Pump(int milliseconds)
    {
        var until = DateTime.Now.AddMilliseconds(milliseconds);
        while (DateTime.Now < until)
        {
            // DoEvents handles window messages on this thread, so Windows Forms timers can tick;
            // the 20 ms sleeps keep the loop from spinning.
            Application.DoEvents();
            System.Threading.Thread.Sleep(20);
        }
    }

    [Fact]
    public void ClosingTheReceiverTellsTheFirmwareTheTrayShutsDown()
    {
        Start(2, true);
        receiver.Show();
        // The receiver must stay hidden even after Show.
        Assert.False(receiver.Visible);
        receiver.Close();
        // Closing the receiver leaves 8 in firmware value 121/22.
        Assert.Equal(8u, Read(121, 22));
    }

    [Fact]
    public void BatteryAgeCheckWarnsPastTheOemLimit()
    {
        Start(2, true);
        string oem = Path.Combine(Application.StartupPath, "oem.ini");
        // Without oem.ini there is no expiration limit, so no warning.
        Assert.False(new BatteryControl().Check_Battery_replacement());
        File.WriteAllText(oem, "[Other]\nBATExpirationNumber=3\n");
        try
        {
            Assert.True(new BatteryControl().Check_Battery_replacement());
            // 0x79 is 121, the same value group Read uses elsewhere.
            Assert.True(Read(0x79, 38) >= 3);
            Assert.NotNull(Registry.GetValue(Root + "\\wmi", "WMI_7", null));
        }
        finally
        {
            // Deleted in finally so no later test sees the file, even if an assert fails.
            File.Delete(oem);
        }
    }

    [Fact]
    public void StartReadsTheGpuAndTheStoredOffsetMakesAutoFanOverclock()
    {
        Start(2, true);
        // Offsets stored before the second start, which must read them at startup.
        Registry.SetValue(Root + "\\GPU", "GPUOC_Freq", 150);
        Registry.SetValue(Root + "\\GPU", "GPUMOC_Freq", 300);
        Start(2, false);
        Assert.Equal("Stand-in GPU", Registry.GetValue(Root + "\\GPU", "Name", null));
        Assert.Equal(0x2520, Registry.GetValue(Root + "\\GPU", "ID", null));
        Assert.Equal(200, Registry.GetValue(Root + "\\GPU", "GPUOCMax", null));
        Assert.Equal(-100, Registry.GetValue(Root + "\\GPU", "GPUOCMin", null));
        Assert.Equal(500, Registry.GetValue(Root + "\\GPU", "MEMOCMax", null));
        Assert.Equal(-200, Registry.GetValue(Root + "\\GPU", "MEMOCMin", null));
        Assert.Equal(1283, Global.myDevice.myGPU.NVBaseClock);
        Send(261, 0, 0);
        // After start with the stored offsets, fan mode 0 reaches the firmware as 2.
        Assert.Equal(2u, Read(121, 1));
    }

    [Fact]
    public void MessageBackToTheControlCentreFindsNoWindow()
    {
        Start(2, true);
        // No control-centre window exists here; this test has no asserts and passes only if
        // neither this call nor the following Send throws.
        Global.features.SendMessageToCC(2, 1, new byte[] { 0x0A, 3, 0, 0 });
        Send(270, 2);
    }
}
