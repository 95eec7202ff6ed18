// Stands in for DevExpress.Drawing (DXFont, DXFontStyle, DXDashStyle, DXMargins) and DevExpress.Drawing.Printing (DXPaperKind):
// plain values, convertible to and from their System.Drawing counterparts.
using System;
using System.Drawing;

namespace DevExpress.Drawing
{
    [Flags]
    public enum DXFontStyle { Regular = 0, Bold = 1, Italic = 2, Underline = 4, Strikeout = 8 }
    public enum DXDashStyle { Solid, Dash, Dot, DashDot, DashDotDot, Custom }
    public enum DXGraphicsUnit { World, Display, Pixel, Point, Inch, Document, Millimeter }

    public sealed class DXFont
    {
        public DXFont(string name, float size) : this(name, size, DXFontStyle.Regular) { }
        public DXFont(string name, float size, DXFontStyle style) : this(name, size, style, DXGraphicsUnit.Point) { }
        public DXFont(string name, float size, DXFontStyle style, DXGraphicsUnit unit) { Name = name; Size = size; Style = style; Unit = unit; }
        public DXFont(DXFont prototype, DXFontStyle style) : this(prototype.Name, prototype.Size, style, prototype.Unit) { }
        public DXFont(DXFont prototype, float size) : this(prototype.Name, size, prototype.Style, prototype.Unit) { }
        public string Name { get; }
        public float Size { get; }
        public DXFontStyle Style { get; }
        public DXGraphicsUnit Unit { get; }
        public bool Bold => (Style & DXFontStyle.Bold) != 0;
        public bool Italic => (Style & DXFontStyle.Italic) != 0;
        public bool Underline => (Style & DXFontStyle.Underline) != 0;
        public bool Strikeout => (Style & DXFontStyle.Strikeout) != 0;
        /// <summary>
        /// Only a pixel size is converted, at 96 pixels to the inch (12 px gives 9 pt); sizes in
        /// the other units come back unchanged, unlike DevExpress, which converts them to points.
        /// </summary>
        public float SizeInPoints => Unit == DXGraphicsUnit.Pixel ? Size * 72f / 96f : Size;
        public DXFont Clone() => new DXFont(Name, Size, Style, Unit);
        public Font ToFont() => new Font(Name, Size, (FontStyle)(int)Style, Unit == DXGraphicsUnit.Pixel ? GraphicsUnit.Pixel : GraphicsUnit.Point);
        public static DXFont FromFont(Font font) => font == null ? null : new DXFont(font.Name, font.SizeInPoints, (DXFontStyle)(int)font.Style);
        public static implicit operator Font(DXFont font) => font?.ToFont();
        public static implicit operator DXFont(Font font) => FromFont(font);
        public override bool Equals(object obj) => obj is DXFont f && f.Name == Name && f.Size == Size && f.Style == Style && f.Unit == Unit;
        public override int GetHashCode() => (Name ?? "").GetHashCode() ^ Size.GetHashCode() ^ (int)Style;
        public override string ToString() => $"{Name}, {Size}pt, {Style}";
    }

    /// <summary>Page margins: a class, so a report's margins can be changed one side at a time.</summary>
    public class DXMargins
    {
        public DXMargins(float left, float right, float top, float bottom) { Left = left; Right = right; Top = top; Bottom = bottom; }
        public float Left { get; set; }
        public float Right { get; set; }
        public float Top { get; set; }
        public float Bottom { get; set; }
        public static DXMargins Empty => new DXMargins(0, 0, 0, 0);
        public static implicit operator System.Drawing.Printing.Margins(DXMargins m) => m == null ? null : new System.Drawing.Printing.Margins((int)m.Left, (int)m.Right, (int)m.Top, (int)m.Bottom);
        public static implicit operator DXMargins(System.Drawing.Printing.Margins m) => m == null ? Empty : new DXMargins(m.Left, m.Right, m.Top, m.Bottom);
    }
}

namespace DevExpress.Drawing.Printing
{
    /// <summary>Paper kinds, numbered as System.Drawing.Printing.PaperKind.</summary>
    public enum DXPaperKind { Custom = 0, Letter = 1, LetterSmall = 2, Tabloid = 3, Ledger = 4, Legal = 5, Statement = 6, Executive = 7, A3 = 8, A4 = 9, A4Small = 10, A5 = 11, B4 = 12, B5 = 13 }
}
