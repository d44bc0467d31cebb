using System.Windows.Forms;
using System.Drawing;
using stdole;


namespace ValmeVex.Utility
{
    /// <summary>
    /// Derives from AxHost only to reach its protected static picture-conversion helpers; the
    /// constructor passes a null class id.
    /// </summary>
    public class ImageAxHost : AxHost
    {
        public ImageAxHost()
            : base(null)
        {
        }

        public static IPictureDisp ImageToPictureDisp(Image image)
        {
            object picture = GetIPictureDispFromPicture(image);

            return (IPictureDisp)picture;
        }

        public static IPictureDisp IconToPictureDisp(Icon icon)
        {
            // Converts through a bitmap, so the result is a plain picture rather than an icon.
            return ImageToPictureDisp(icon.ToBitmap());
        }

        public static Image PictureDispToImage(IPictureDisp picture)
        {
            return GetPictureFromIPicture((object)picture);
        }
    }
}
