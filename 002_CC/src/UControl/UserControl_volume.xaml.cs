using System.Windows.Controls;
using NAudio.CoreAudioApi;

namespace CC.UControl
{
    /// <summary>
    /// The volume slider of the basic-setting page: the master volume of the default playback
    /// device, in percent.
    /// </summary>
    public partial class UserControl_volume : UserControl
    {
        readonly AudioEndpointVolume volume = new MMDeviceEnumerator().GetDefaultAudioEndpoint(DataFlow.Render, Role.Multimedia).AudioEndpointVolume;

        public UserControl_volume()
        {
            InitializeComponent();
            SL_volume.Value = volume.MasterVolumeLevelScalar * 100;
            SL_volume.ValueChanged += (sender, e) => volume.MasterVolumeLevelScalar = (float)(e.NewValue / 100);
        }
    }
}
