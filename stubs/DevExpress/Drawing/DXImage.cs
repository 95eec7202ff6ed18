// Stands in for DevExpress.Drawing.DXImage: wraps a System.Drawing image.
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
