// Stands in for DevExpress.Images.ImageResourceCache: the suite's built-in image library is not here, so each name gives an empty SVG image.
using DevExpress.Utils.Svg;

namespace DevExpress.Images
{
    public class ImageResourceCache
    {
        public static ImageResourceCache Default { get; } = new ImageResourceCache();
        public SvgImage GetSvgImage(string path) => new SvgImage();
        public System.Drawing.Image GetImage(string path) => new System.Drawing.Bitmap(16, 16);
    }
}
