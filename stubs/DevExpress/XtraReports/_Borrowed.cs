// Stands in for DevExpress.Drawing.DXImage: borrowed here (the editors stand-in owns DevExpress.Drawing
// but has no DXImage yet); move it there or drop it at merge if that stand-in brings its own.
using System.Drawing;

namespace DevExpress.Drawing
{
    public class DXImage
    {
        public DXImage(Image image) { Image = image; }
        public Image Image { get; }
        public int Width => Image.Width;
        public int Height => Image.Height;
        public static DXImage FromStream(System.IO.Stream stream) => new DXImage(Image.FromStream(stream));
        public static implicit operator Image(DXImage i) => i?.Image;
        public static implicit operator DXImage(Image i) => i == null ? null : new DXImage(i);
    }
}
