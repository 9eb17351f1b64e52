using System;
using System.Management;
using Microsoft.Win32;

namespace HkeyTray
{
    /// <summary>
    /// The firmware's ACPI WMI methods (root\WMI, the GARNELIA_GET instance), as Global.wmi. Values
    /// go by index, with a sub-index for the multi-function methods (121, 103, 0x79 …); data
    /// packages are byte arrays kept under HKCU\Software\ControlCenter2.0\wmi, where EC reads them.
    /// </summary>
    public class WMI
    {
        const string Scope = "root\\WMI";
        const string Instance = "GARNELIA_GET.InstanceName='ACPI\\PNP0C14\\0_0'";
        const string PackageKey = "HKEY_CURRENT_USER\\Software\\ControlCenter2.0\\wmi";

        private ManagementBaseObject Invoke(string method, uint index, uint subIndex, object data)
        {
            ManagementObject firmware = new ManagementObject(Scope, Instance, null);
            ManagementBaseObject inParams = firmware.GetMethodParameters(method);
            inParams["Index"] = index;
            inParams["SubIndex"] = subIndex;
            inParams["Data"] = data;
            return firmware.InvokeMethod(method, inParams, null);
        }

        public int GetWMI(int index)
        {
            return Convert.ToInt32(Invoke("GetValue", (uint)index, 0, 0u)["Data"]);
        }

        public void SetWMI(int index, uint data)
        {
            Invoke("SetValue", (uint)index, 0, data);
        }

        public void SetWMI(int index, int subIndex, uint data)
        {
            Invoke("SetValue", (uint)index, (uint)subIndex, data);
        }

        /// <summary>
        /// Reads data package index and stores it as the binary value regName.
        /// </summary>
        public void GetWMIPackage(int index, string regName)
        {
            ManagementBaseObject package = (ManagementBaseObject)Invoke("GetPackage", (uint)index, 0, null)["Data"];
            Registry.SetValue(PackageKey, regName, (byte[])package.GetPropertyValue("bytes"), RegistryValueKind.Binary);
        }

        /// <summary>
        /// Sends package 14, the custom fan curve that EC.SetCustomFan stored.
        /// </summary>
        public void WMI_14()
        {
            Invoke("SetPackage", 14, 0, (byte[])Registry.GetValue(PackageKey, "WMI_14", null));
        }
    }
}
