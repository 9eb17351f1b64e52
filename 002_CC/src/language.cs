using System.Collections.Generic;
using System.IO;

namespace CC
{
    /// <summary>
    /// The screens' texts: key=text lines of Language\English.lng beside the program.
    /// </summary>
    public class language
    {
        private readonly Dictionary<string, string> texts = new Dictionary<string, string>();

        public language()
        {
            string file = System.Windows.Forms.Application.StartupPath + "\\Language\\English.lng";
            foreach (string line in File.ReadAllLines(file))
            {
                int cut = line.IndexOf('=');
                if (cut > 0) texts[line.Substring(0, cut)] = line.Substring(cut + 1).Replace("\\n", "\n");
            }
        }

        /// <summary>The text for key, or the key itself when the file has none.</summary>
        public string Translation(string key)
        {
            string text;
            return texts.TryGetValue(key, out text) ? text : key;
        }
    }
}
