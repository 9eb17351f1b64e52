using System.Windows;

namespace CC
{
    /// <summary>
    /// The control centre's start: the command line's first word chooses the page MainWindow opens
    /// on ("3" the LED page, "5" the extra settings; none keeps the default).
    /// </summary>
    public partial class App : Application
    {
        private void Application_Startup(object sender, StartupEventArgs e)
        {
            Properties["StartUpPage"] = e.Args.Length > 0 ? e.Args[0] : "";
            new MainWindow().Show();
        }
    }
}
