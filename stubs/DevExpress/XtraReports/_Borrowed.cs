// Stands in for DevExpress.Drawing (DXFont, DXImage, DXMargins, DXPaperKind) and DevExpress.Utils.PointFloat: borrowed here until the
// editors stand-in (DevExpress.XtraEditors/Utils) brings its own; drop these at merge if it does.
using System.Drawing;

namespace DevExpress.Drawing
{
    [System.Flags]
    public enum DXFontStyle { Regular = 0, Bold = 1, Italic = 2, Underline = 4, Strikeout = 8 }

    public enum DXDashStyle { Solid, Dash, Dot, DashDot, DashDotDot, Custom }

    /// <summary>A font description that converts to and from System.Drawing.Font.</summary>
    public class DXFont
    {
        public DXFont(string name, float size) : this(name, size, DXFontStyle.Regular) { }
        public DXFont(string name, float size, DXFontStyle style) { Name = name; Size = size; Style = style; }
        public string Name { get; }
        public float Size { get; }
        public float SizeInPoints => Size;
        public DXFontStyle Style { get; }
        public bool Bold => (Style & DXFontStyle.Bold) != 0;
        public bool Italic => (Style & DXFontStyle.Italic) != 0;
        public bool Underline => (Style & DXFontStyle.Underline) != 0;
        public int Height => (int)System.Math.Ceiling(Size * 96f / 72f * 1.2f);
        public Font ToFont() => new Font(Name, Size <= 0 ? 8f : Size, (FontStyle)(int)Style);
        public static implicit operator Font(DXFont f) => f?.ToFont();
        public static implicit operator DXFont(Font f) => f == null ? null : new DXFont(f.Name, f.SizeInPoints, (DXFontStyle)(int)f.Style);
    }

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

    public class DXMargins
    {
        public DXMargins() { }
        public DXMargins(float left, float right, float top, float bottom) { Left = left; Right = right; Top = top; Bottom = bottom; }
        public float Left { get; set; }
        public float Right { get; set; }
        public float Top { get; set; }
        public float Bottom { get; set; }
        public static implicit operator System.Drawing.Printing.Margins(DXMargins m) =>
            m == null ? null : new System.Drawing.Printing.Margins((int)m.Left, (int)m.Right, (int)m.Top, (int)m.Bottom);
        public static implicit operator DXMargins(System.Drawing.Printing.Margins m) =>
            m == null ? null : new DXMargins(m.Left, m.Right, m.Top, m.Bottom);
    }
}

namespace DevExpress.Drawing.Printing
{
    public enum DXPaperKind { Custom = 0, Letter = 1, A3 = 8, A4 = 9, A5 = 11, B5 = 13 }
}

namespace DevExpress.Utils
{
    public struct PointFloat
    {
        public PointFloat(float x, float y) { X = x; Y = y; }
        public float X { get; set; }
        public float Y { get; set; }
        public static implicit operator PointF(PointFloat p) => new PointF(p.X, p.Y);
        public static implicit operator PointFloat(PointF p) => new PointFloat(p.X, p.Y);
    }
}
