using System.Windows.Forms;

namespace HkeyTray.Hook
{
    /// <summary>
    /// The hidden window that receives the control centre's commands (WM_COPYDATA).
    /// </summary>
    public class HookForm : Form
    {
        /// <summary>
        /// Set when the form is only being replaced: closing it then tells the firmware nothing.
        /// </summary>
        public bool SkipSetWmi;

        public HookForm()
        {
            Text = "HkeyTray";
            ShowInTaskbar = false;
            WindowState = FormWindowState.Minimized;
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            // The tray is going away: the firmware's wake state becomes "shutdown in Hkey".
            if (!SkipSetWmi)
                Global.features.UpdateWolStatus(true);
            base.OnFormClosed(e);
        }
    }
}
