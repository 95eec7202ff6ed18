// Stands in for DevExpress.Utils.Drawing.GraphicsCache: drawing helpers over a System.Drawing Graphics.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils.Drawing
{
    public class GraphicsCache : IDisposable
    {
        private readonly Dictionary<Color, SolidBrush> brushes = new Dictionary<Color, SolidBrush>();
        private readonly Dictionary<Color, Pen> pens = new Dictionary<Color, Pen>();
        public GraphicsCache(Graphics graphics) { Graphics = graphics; }
        public GraphicsCache(PaintEventArgs e) : this(e.Graphics) { }
        public Graphics Graphics { get; }
        public Brush GetSolidBrush(Color color) { if (!brushes.TryGetValue(color, out var b)) brushes[color] = b = new SolidBrush(color); return b; }
        public Font GetFont(Font font, FontStyle style) => new Font(font, style);
        public void FillRectangle(Brush brush, Rectangle r) => Graphics.FillRectangle(brush, r);
        public void FillRectangle(Color color, Rectangle r) => Graphics.FillRectangle(GetSolidBrush(color), r);
        public void FillRectangle(Brush brush, RectangleF r) => Graphics.FillRectangle(brush, r);
        public void DrawRectangle(Pen pen, Rectangle r) => Graphics.DrawRectangle(pen, r);
        public void DrawRectangle(Rectangle r, Color color, int thickness) { using (var p = new Pen(color, thickness)) Graphics.DrawRectangle(p, r); }
        public void DrawLine(Pen pen, Point a, Point b) => Graphics.DrawLine(pen, a, b);
        public void DrawLine(Point a, Point b, Color color, int thickness) { using (var p = new Pen(color, thickness)) Graphics.DrawLine(p, a, b); }
        public void FillEllipse(Brush brush, Rectangle r) => Graphics.FillEllipse(brush, r);
        public void FillEllipse(int x, int y, int w, int h, Color color) => Graphics.FillEllipse(GetSolidBrush(color), x, y, w, h);
        public void DrawEllipse(Pen pen, Rectangle r) => Graphics.DrawEllipse(pen, r);
        public void DrawImage(Image image, Rectangle r) => Graphics.DrawImage(image, r);
        public void DrawImage(Image image, Point p) => Graphics.DrawImage(image, p);
        /// <summary>Draws the SVG image rendered at the rectangle's size.</summary>
        public void DrawSvgImage(Svg.SvgImage image, Rectangle r, object palette)
        {
            if (image == null || r.Width <= 0 || r.Height <= 0) return;
            // This stub draws a blank bitmap the size of the rectangle, because SvgBitmap here
            // renders no SVG content; DevExpress paints the SVG image itself.
            using (var bmp = Svg.SvgBitmap.Create(image).Render(r.Size, palette)) Graphics.DrawImage(bmp, r);
        }
        public void DrawString(string text, Font font, Brush brush, Rectangle r) => Graphics.DrawString(text, font, brush, r);
        public void DrawString(string text, Font font, Brush brush, Rectangle r, StringFormat format) => Graphics.DrawString(text, font, brush, r, format);
        public void DrawString(string text, Font font, Brush brush, PointF point, StringFormat format) => Graphics.DrawString(text, font, brush, point, format);
        public void DrawString(string text, Font font, Color color, Rectangle r) => Graphics.DrawString(text, font, GetSolidBrush(color), r);
        public void DrawString(string text, Font font, Color color, Rectangle r, StringFormat format) => Graphics.DrawString(text, font, GetSolidBrush(color), r, format);
        public SizeF CalcTextSize(string text, Font font, StringFormat format, int maxWidth) => Graphics.MeasureString(text, font, maxWidth, format);
        public SizeF CalcTextSize(string text, Font font) => Graphics.MeasureString(text, font);
        public void Dispose()
        {
            foreach (var b in brushes.Values) b.Dispose();
            foreach (var p in pens.Values) p.Dispose();
            brushes.Clear(); pens.Clear();
        }
    }
}
