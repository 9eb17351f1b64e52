/*
 * Copies the arguments, joined by spaces, to the clipboard, or shows usage text when none are
 * given.
 */
using System.Windows.Forms;

namespace cc
{
    class Program
    {
        /// <summary>
        /// Clipboard access requires a single-threaded apartment thread.
        /// </summary>
        [System.STAThreadAttribute()]
        static void Main(string[] args)
        {
            if (0 < args.Length)
            {
                Clipboard.SetText(string.Join(" ", args));
            }
            else
            {
                MessageBox.Show("cc - copies arguments to the clipboard");
            }
        }
    }
}
