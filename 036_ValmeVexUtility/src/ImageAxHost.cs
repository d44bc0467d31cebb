/*
 * Converts between .NET images and OLE IPictureDisp pictures. The class derives from AxHost to
 * reach its protected static conversion helpers; when those aren't implemented, a managed
 * IPictureDisp carries the image instead, and the reverse conversion unwraps it directly.
 */
using System.Windows.Forms;
using System.Drawing;
using stdole;


namespace ValmeVex.Utility
{
    public class ImageAxHost : AxHost
    {
        public ImageAxHost()
            : base(null)
        {
        }

        public static IPictureDisp ImageToPictureDisp(Image image)
        {
            object picture;
            try
            {
                picture = GetIPictureDispFromPicture(image);
            }
            catch (System.NotImplementedException)
            {
                // A runtime without COM (Mono) has no OLE pictures: the image travels in a managed one.
                picture = new ManagedPicture(image);
            }

            return (IPictureDisp)picture;
        }

        public static IPictureDisp IconToPictureDisp(Icon icon)
        {
            return ImageToPictureDisp(icon.ToBitmap());
        }

        public static Image PictureDispToImage(IPictureDisp picture)
        {
            if (picture is ManagedPicture)
                return ((ManagedPicture)picture).Image;
            return GetPictureFromIPicture((object)picture);
        }

        /// <summary>
        /// A bitmap picture without an OLE handle; its size is in HIMETRIC units, as OLE gives it.
        /// </summary>
        private class ManagedPicture : IPictureDisp
        {
            internal readonly Image Image;

            internal ManagedPicture(Image image)
            {
                Image = image;
            }

            public int Handle { get { return 0; } }
            public int hPal { get { return 0; } set { } }
            /// <summary>
            /// 1 is the OLE bitmap picture type.
            /// </summary>
            public short Type { get { return 1; } }
            /// <summary>
            /// HIMETRIC is hundredths of a millimetre, 2540 per inch, and 96 pixels per inch is
            /// assumed: a 96-pixel-wide image reports 2540 and a 48-pixel one 1270.
            /// </summary>
            public int Width { get { return Image.Width * 2540 / 96; } }
            public int Height { get { return Image.Height * 2540 / 96; } }

            public void Render(int hdc, int x, int y, int cx, int cy, int xSrc, int ySrc, int cxSrc, int cySrc, System.IntPtr prcWBounds)
            {
                // Draws the whole image scaled into the destination rectangle; the source offset
                // and size arguments are not used.
                using (Graphics g = Graphics.FromHdc((System.IntPtr)hdc))
                    g.DrawImage(Image, new Rectangle(x, y, cx, cy));
            }
        }
    }
}
