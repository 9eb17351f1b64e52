using System.Windows.Controls;

namespace CC.UControl
{
    /// <summary>The volume slider of the basic-setting page.</summary>
    public partial class UserControl_volume : UserControl
    {
        public UserControl_volume()
        {
            InitializeComponent();
        }
    }
}
