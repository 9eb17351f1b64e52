/*
 * Shows a profile picture in a WPF image control, chosen by file path: setting ImageFileName loads
 * it, and getting it reads back the UriSource of the current BitmapImage. Missing paths fall back
 * to a packaged default image, image extensions are decoded from the file, and other files show
 * their associated icon.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace CC.UControl
{
    public partial class UserControl_profile : UserControl
    {
        public UserControl_profile()
        {
            InitializeComponent();
        }

        public string ImageFileName
        {
            get
            {
                BitmapImage bitmapImage = image_profile.Source as BitmapImage;

                return bitmapImage.UriSource.ToString();
            }
            set
            {
                LoadImage(value);
            }
        }

        private void LoadImage(string filename)
        {
            // File.Exists is false for an empty string, so such paths also get the default.
            if (!System.IO.File.Exists(filename) || filename == "")
            {
                image_profile.Source = new BitmapImage
                 (new Uri(@"/CC;component/Image/Page_FlexiKey/profile/btn_profile_normal.png", UriKind.Relative));
                return;
            }
            else if (filename.Contains(".png") || filename.Contains(".jpg") || filename.Contains(".bmp") || filename.Contains(".gif"))
            {
                BitmapDecoder bitmapdecode = BitmapDecoder.Create(new System.IO.FileStream(filename, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.Read), BitmapCreateOptions.None, BitmapCacheOption.None);

                // Only the first frame is shown, so an animated GIF appears still.
                image_profile.Source = bitmapdecode.Frames[0];
                return;
            }
            else
            {
                // Any non-image file, such as an executable, shows the icon Windows associates
                // with it.
                IntPtr nativeIcon = System.Drawing.Icon.ExtractAssociatedIcon(filename).Handle;

                // Int32Rect.Empty takes the whole icon, and FromEmptyOptions keeps its native
                // size.
                ImageSource imgSource1 = Imaging.CreateBitmapSourceFromHIcon(
                    nativeIcon,
                    Int32Rect.Empty,
                    BitmapSizeOptions.FromEmptyOptions());

                image_profile.Source = imgSource1;

                return;
            }
        }


    }
}
