// Stands in for DevExpress.Utils.Svg.SvgBitmap: renders an SVG image as a blank bitmap of the size asked for.
using System.Drawing;

namespace DevExpress.Utils.Svg
{
    public class SvgBitmap
    {
        public SvgBitmap(SvgImage image) { SvgImage = image; }
        public SvgImage SvgImage { get; }
        public static SvgBitmap Create(SvgImage image) => new SvgBitmap(image);
        public Image Render(Size size, object palette, DefaultBoolean useCache = DefaultBoolean.Default, DefaultBoolean allowScale = DefaultBoolean.Default)
            => new Bitmap(System.Math.Max(1, size.Width), System.Math.Max(1, size.Height));
        public Image Render(object palette, double scale = 1) => new Bitmap(System.Math.Max(1, (int)((SvgImage?.Width ?? 16) * scale)), System.Math.Max(1, (int)((SvgImage?.Height ?? 16) * scale)));
    }
}
