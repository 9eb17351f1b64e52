using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace CC
{
    /// <summary>
    /// The OEM and battery settings, oem.ini and battery.ini beside the program.
    /// </summary>
    public class RWIni
    {
        [DllImport("kernel32", CharSet = CharSet.Unicode)]
        private static extern int GetPrivateProfileString(string section, string key, string def, char[] retBuffer, int bufferSize, string filePath);

        private static string Path(string name)
        {
            return System.Windows.Forms.Application.StartupPath + "\\" + name;
        }

        private static string Read(string file, string section, string key)
        {
            char[] value = new char[2048];
            int length = GetPrivateProfileString(section, key, "", value, value.Length, Path(file));
            return new string(value, 0, length);
        }

        /// <summary>The value, or "" when the key is missing.</summary>
        public string Read_OEM(string section, string key)
        {
            return Read("oem.ini", section, key);
        }

        /// <summary>The key names of an oem.ini section, or null when it has none.</summary>
        public List<string> Read_OEM_list(string section)
        {
            string names = Read("oem.ini", section, null);
            return names == "" ? null : new List<string>(names.TrimEnd('\0').Split('\0'));
        }

        public string Read_Batery(string section, string key)
        {
            return Read("battery.ini", section, key);
        }
    }
}
