/*
 * Writes the profile list as XML and reads it back through one shared serializer. Loading returns
 * false on failure, while saving lets its exceptions reach the caller.
 */
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

namespace CC.FlexiKey
{
    /// <summary>The profiles file (profile.xml), written and read back whole.</summary>
    public static class XmlRW
    {
        static readonly XmlSerializer serializer = new XmlSerializer(typeof(List<ProfileInfo>));

        public static bool LoadXml(string fileName, out List<ProfileInfo> profiles)
        {
            // Set first so that a failed open or parse still returns an empty list.
            profiles = new List<ProfileInfo>();
            try
            {
                using (FileStream file = File.OpenRead(fileName))
                    profiles = (List<ProfileInfo>)serializer.Deserialize(file);
                return true;
            }
            catch (System.Exception)
            {
                return false;
            }
        }

        public static void Save2Xml(List<ProfileInfo> profiles, string fileName)
        {
            // File.Create replaces any existing file.
            using (FileStream file = File.Create(fileName))
                serializer.Serialize(file, profiles);
        }
    }
}
