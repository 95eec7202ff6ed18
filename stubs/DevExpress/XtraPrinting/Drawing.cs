// Stands in for DevExpress.XtraPrinting.Drawing: watermarks and image sources.
using System.Drawing;
using System.IO;

namespace DevExpress.XtraPrinting.Drawing
{
    public enum DirectionMode { Horizontal, ForwardDiagonal, Vertical, BackwardDiagonal }

    public class Watermark
    {
        public string Id { get; set; }
        public string Text { get; set; }
        public Color ForeColor { get; set; } = Color.Gray;
        public int TextTransparency { get; set; }
        public Font Font { get; set; }
        public DirectionMode TextDirection { get; set; }
        public bool ShowBehind { get; set; }
        public Image Image { get; set; }
    }

    public class PageWatermark : Watermark { }

    public class ImageSource
    {
        public ImageSource(Image image) { Image = image; }
        public ImageSource(byte[] data) { if (data != null && data.Length > 0) Image = Image.FromStream(new MemoryStream(data)); }
        public Image Image { get; }
        public static ImageSource FromFile(string path) => new ImageSource(File.ReadAllBytes(path));
    }
}
