/*
 * Decides whether the battery should be replaced by combining its age, a limit read from an ini
 * file and a status bit from the WMI helper. Check_Battery_replacement drives the flow: Read_Years
 * first calls Read_package_WMI7, which fills the shared myBatteryUtilityData struct from a WMI
 * call, and then turns the packed manufacture date into an age step. The rest of the check reads
 * that struct, so Read_Years must run before it. The expiration limit comes from oem.ini through
 * the Win32 GetPrivateProfileString import.
 */
using Microsoft.Win32;
using System;
using System.Text;
using System.Runtime.InteropServices;
using System.Management;
using System.Windows.Forms;

namespace HkeyTray
{
    public class BatteryControl
    {
        /// <summary>
        /// Holds the last decoded battery data; it is only refreshed inside Read_Years, and fields
        /// keep their old values if decoding fails.
        /// </summary>
        public BatteryUtilityData myBatteryUtilityData;
        [DllImport("kernel32", EntryPoint = "GetPrivateProfileString", CharSet = CharSet.Unicode)]
        public static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retStr, int bufferSize, string filePath);
        public BatteryControl() { }
        public bool Check_Battery_replacement()
        {
            int Years = Read_Years();

            // The age step computed above is handed to the WMI helper before the detection value
            // is read back.
            Global.wmi.SetWMI(0x79, 38, (uint)Years);
            Global.wmi.SetWMI(107, 0xEA);
            int Bat_DET = Global.wmi.GetWMI(115);

            // Unpacks the date: bits 9 and up are years after 1980, bits 5 to 8 the month, bits 0
            // to 4 the day, so 18122 shows as (2015/6/10).
            string strManufacturerDate = "(" + (((myBatteryUtilityData.ManufacturerDate >> 9) + 1980).ToString() + "/" + ((myBatteryUtilityData.ManufacturerDate >> 5) & 15).ToString() + "/" + ((myBatteryUtilityData.ManufacturerDate & 31).ToString() + ")")); 
            int BATExpirationNumber = Read_BATExpirationNumber();

            DebugLog.WriteDbgLog2Outlog("Battery ManufacturerDate = " + myBatteryUtilityData.ManufacturerDate.ToString() + strManufacturerDate +"  Bat_DET=" + Bat_DET.ToString() + " Read_BATExpirationNumber=" + BATExpirationNumber.ToString());
            //1.2.0.17  check dev_state for battery replacement
            if (Read_BATExpirationNumber() == 0) return false;
            // Replacement is due when the age step reaches the limit, or when bit 0x20 of the
            // detection value is set, whatever the age.
            if ((Years >= Read_BATExpirationNumber()) || ((Bat_DET & 0x20) == 0x20)) return true;
            return false;
        }
        //1.2.0.19
        private int Read_Years()
        {
            Read_package_WMI7();
            try
            {
                // Packs today's date in the same layout as ManufacturerDate, so the difference is
                // in those units: 512 per year, 32 per month.
                int Years = (((DateTime.Now.Year - 1980) * 512) + (DateTime.Now.Month * 32) + DateTime.Now.Day);
                Years = Years - myBatteryUtilityData.ManufacturerDate;
                // From 512 units on, the bands alternate widths of 192 and 320, so the result
                // rises about every half year. Example: made 2015/6/10 (18122), today 2017/1/10
                // (18986), difference 864 falls in 704 to 1023 and returns 2. A zero date means no
                // data and gives 0.
                if (Years < 512 || myBatteryUtilityData.ManufacturerDate == 0)
                {
                    return 0; //< 1 year
                }
                else if ((Years >= 512) && (Years < 704))
                {
                    return 1; //1 year
                }
                else if ((Years >= 704) && (Years < 1024))
                {
                    return 2; //2 year
                }
                else if ((Years >= 1024) && (Years < 1216))
                {
                    return 3; //3 year
                }
                else if ((Years >= 1216) && (Years < 1536))
                {
                    return 4; //4 year
                }
                else if ((Years >= 1536) && (Years < 1728))
                {
                    return 5; //5 year
                }
                else if ((Years >= 1728) && (Years < 2048))
                {
                    return 6;//6 year
                }
                else if ((Years >= 2048) && (Years < 2240))
                {
                    return 7;  //7 year
                }
                else if ((Years >= 2240) && (Years < 2560))
                {
                    return 8;	//8 year
                }
                else
                {
                    return 9;  //9 year
                }
            }
            catch
            {
                return 0;
            }
        }
        /// <summary>
        /// Decoded fields of the WMI battery buffer; Current_Capacity is full charge as a
        /// percentage of design capacity.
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
            public int Current_Capacity;
            public int Remaining;
        }

        //WMI7=Battery_Manufacture_Time
        private void Read_package_WMI7()
        {
            try
            {
                System.Management.ManagementObject mClass = new ManagementObject("root\\WMI", "GARNELIA_GET.InstanceName='ACPI\\PNP0C14\\0_0'", null);
                ManagementBaseObject Batt = mClass.InvokeMethod("GetPowerStateForBluetooth", null, null);
                var test = Batt["Data"];
                Byte[] inData = new Byte[256];
                inData = (Byte[])((ManagementBaseObject)Batt["Data"]).GetPropertyValue("bytes");
                // Fields are little-endian: the low byte comes first in the buffer.
                myBatteryUtilityData.version = (UInt16)((inData[1] << 8) + inData[0]);
                myBatteryUtilityData.ManufacturerDate = (UInt16)((inData[3] << 8) + inData[2]);
                myBatteryUtilityData.CycleCount = (UInt16)((inData[5] << 8) + inData[4]);
                myBatteryUtilityData.FullChargeCapacity = (UInt16)((inData[7] << 8) + inData[6]);
                myBatteryUtilityData.DesignCapacity = (UInt16)((inData[9] << 8) + inData[8]);
                // A design capacity of 0 throws here, and the catch leaves every later field
                // unchanged.
                myBatteryUtilityData.Current_Capacity = (myBatteryUtilityData.FullChargeCapacity * 100) / myBatteryUtilityData.DesignCapacity;
                myBatteryUtilityData.BatteryStatus = (UInt16)((inData[11] << 8) + inData[10]);
                DebugLog.WriteDbgLog2Outlog("BAT Status=" + myBatteryUtilityData.BatteryStatus.ToString());
                myBatteryUtilityData.PFStatus = (UInt32)((inData[15] << 24) + (inData[14] << 16) + (inData[13] << 8) + inData[12]);
                myBatteryUtilityData.OperationStatus = (UInt32)((inData[19] << 24) + (inData[18] << 16) + (inData[17] << 8) + inData[16]);
                myBatteryUtilityData.StopChargingThreshold = (byte)((inData[20]));
                // The raw buffer is also kept in the current user's registry as a binary value.
                Registry.SetValue("HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\wmi", "WMI_7", inData);
            }
            catch { }
        }
        private int Read_BATExpirationNumber()
        {
            StringBuilder temp = new StringBuilder(255);
            string section = "Other";
            // "null" is a sentinel for a missing key, so it is not parsed as a number.
            string defVal = "null";
            int bufSize = 255;
            string filePath = System.Windows.Forms.Application.StartupPath + @"\oem.ini";  //defined filename
            int Bat_Exp = 0;
            try
            {
                GetPrivateProfileString(section, "BATExpirationNumber", defVal, temp, bufSize, filePath);
                if (temp.ToString() != "null")
                {
                    // Text that is not a number or does not fit in Int16 throws, and the catch
                    // returns 0 since Bat_Exp was never set.
                    Bat_Exp = Convert.ToInt16(temp.ToString());
                }
                return (Bat_Exp);
            }
            catch
            {
                return (Bat_Exp);
            }
        } 
    }

}
