using System.Drawing;

namespace Sage.CrmOtlPlugin
{
    public enum CrmImage { PointGreen, PointOrange, PointRed, PointWhite }

    /// <summary>The traffic-light points of the conflicts dialog: a filled circle of the colour.</summary>
    public static class CrmImages
    {
        public static Bitmap getImage(CrmImage aImage)
        {
            Color lColor = aImage == CrmImage.PointGreen ? Color.Green : aImage == CrmImage.PointOrange ? Color.Orange
                : aImage == CrmImage.PointRed ? Color.Red : Color.White;
            Bitmap lBitmap = new Bitmap(16, 16);
            using (Graphics lGraphics = Graphics.FromImage(lBitmap))
            using (Brush lBrush = new SolidBrush(lColor))
            {
                lGraphics.FillEllipse(lBrush, 3, 3, 10, 10);
                lGraphics.DrawEllipse(Pens.Gray, 3, 3, 10, 10);
            }
            return lBitmap;
        }
    }
}
