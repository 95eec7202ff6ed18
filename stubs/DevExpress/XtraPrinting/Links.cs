// Stands in for DevExpress.XtraPrinting links, bricks and brick graphics: a link raises its area
// events, each area's bricks become lines of text in the printing system's document.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.XtraPrinting
{
    public interface ICommandHandler { }

    public interface IBasePrintable
    {
        bool CreatesIntersectedBricks { get; }
        void Initialize(PrintingSystemBase printingSystem, LinkBase link);
        void Finalize(PrintingSystemBase printingSystem, LinkBase link);
        void CreateArea(string areaName, BrickGraphics graph);
    }

    public class BrickStringFormat
    {
        public BrickStringFormat(StringFormat format) { Value = (StringFormat)format.Clone(); }
        public BrickStringFormat(StringAlignment alignment) { Value = new StringFormat { Alignment = alignment }; }
        public BrickStringFormat(StringAlignment alignment, StringAlignment lineAlignment) { Value = new StringFormat { Alignment = alignment, LineAlignment = lineAlignment }; }
        public BrickStringFormat(StringFormatFlags flags, StringAlignment alignment, StringAlignment lineAlignment) { Value = new StringFormat(flags) { Alignment = alignment, LineAlignment = lineAlignment }; }
        public StringFormat Value { get; }
        public StringAlignment Alignment => Value.Alignment;
    }

    public class Brick
    {
        public RectangleF Rect { get; set; }
        public object Value { get; set; }
        public bool SeparableHorz { get; set; } = true;
        public bool SeparableVert { get; set; } = true;
        internal virtual string PlainText => null;
    }

    public class VisualBrick : Brick
    {
        public BorderSide Sides { get; set; }
        public Color BackColor { get; set; }
        public Color BorderColor { get; set; }
        public float BorderWidth { get; set; }
        public PaddingInfo Padding { get; set; } = new PaddingInfo();
        public string Text { get; set; }
        public object Tag { get; set; }
        internal override string PlainText => Text;
    }

    /// <summary>A brick holding other bricks placed inside its own rectangle.</summary>
    public class PanelBrick : VisualBrick
    {
        public List<Brick> Bricks { get; } = new List<Brick>();
        public bool RightToLeftLayout { get; set; }
    }

    /// <summary>A group of bricks (a printed grid keeps its cells in one).</summary>
    public class CompositeBrick : Brick
    {
        public List<Brick> InnerBricks { get; } = new List<Brick>();
    }

    public class TextBrick : VisualBrick
    {
        public Font Font { get; set; }
        public Color ForeColor { get; set; }
        public BrickStringFormat StringFormat { get; set; }
    }

    public class ImageBrick : VisualBrick
    {
        public Image Image { get; set; }
        public ImageSizeMode SizeMode { get; set; }
        public ImageAlignment ImageAlignment { get; set; }
        public bool DisposeImage { get; set; }
    }

    public enum BrickAlignment { None, Near, Center, Far }

    public class PageInfoBrick : TextBrick
    {
        public BrickAlignment Alignment { get; set; }
        public PageInfo PageInfo { get; set; }
        /// <summary>The text's format: {0} the value (page number or date), {1} the page count.</summary>
        public string Format { get; set; }
        /// <summary>A date prints in its format; page numbers are not known while areas are built, so they print nothing.</summary>
        internal override string PlainText =>
            !string.IsNullOrEmpty(Text) ? Text
            : PageInfo == PageInfo.DateTime ? string.Format(string.IsNullOrEmpty(Format) ? "{0:g}" : Format, DateTime.Now) : null;
    }

    /// <summary>Collects the bricks drawn in one area.</summary>
    public class BrickGraphics
    {
        internal readonly List<Brick> Bricks = new List<Brick>();
        internal BrickGraphics(SizeF clientPageSize) { ClientPageSize = clientPageSize; }
        public SizeF ClientPageSize { get; }
        public Font Font { get; set; } = new Font(FontFamily.GenericSansSerif, 9f);
        public Color BackColor { get; set; } = Color.Transparent;
        public Color ForeColor { get; set; } = Color.Black;
        public Color BorderColor { get; set; } = Color.Black;
        public float BorderWidth { get; set; } = 1f;
        public BrickStringFormat StringFormat { get; set; }
        public string DefaultFont { get; set; }

        public TextBrick DrawString(string text, RectangleF rect) => DrawString(text, ForeColor, rect, BorderSide.None);
        public TextBrick DrawString(string text, Color foreColor, RectangleF rect, BorderSide sides)
        {
            var b = new TextBrick { Text = text, ForeColor = foreColor, Rect = rect, Sides = sides, Font = Font, BackColor = BackColor, BorderColor = BorderColor, BorderWidth = BorderWidth, StringFormat = StringFormat };
            Bricks.Add(b);
            return b;
        }
        public ImageBrick DrawImage(DevExpress.Drawing.DXImage image, RectangleF rect) => DrawImage(image, rect, BorderSide.None, BackColor);
        public ImageBrick DrawImage(DevExpress.Drawing.DXImage image, RectangleF rect, BorderSide sides, Color backColor)
        {
            var b = new ImageBrick { Image = image, Rect = rect, Sides = sides, BackColor = backColor };
            Bricks.Add(b);
            return b;
        }
        public ImageBrick DrawImage(Image image, RectangleF rect, BorderSide sides, Color backColor) => DrawImage((DevExpress.Drawing.DXImage)image, rect, sides, backColor);
        public VisualBrick DrawRect(RectangleF rect, BorderSide sides, Color backColor, Color borderColor)
        {
            var b = new VisualBrick { Rect = rect, Sides = sides, BackColor = backColor, BorderColor = borderColor };
            Bricks.Add(b);
            return b;
        }
        public VisualBrick DrawEmptyBrick(RectangleF rect) => DrawRect(rect, BorderSide.None, Color.Transparent, Color.Transparent);
        public PageInfoBrick DrawPageInfo(PageInfo pageInfo, string format, Color foreColor, RectangleF rect, BorderSide sides)
        {
            var b = new PageInfoBrick { Text = pageInfo == PageInfo.DateTime ? string.Format("{0:" + (string.IsNullOrEmpty(format) ? "g" : format) + "}", DateTime.Now) : "", ForeColor = foreColor, Rect = rect, Sides = sides, Font = Font };
            Bricks.Add(b);
            return b;
        }
        public T DrawBrick<T>(T brick, RectangleF rect) where T : Brick { brick.Rect = rect; Bricks.Add(brick); return brick; }
        public Brick DrawBrick(Brick brick, RectangleF rect) => DrawBrick<Brick>(brick, rect);
        public Brick DrawBrick(Brick brick) { Bricks.Add(brick); return brick; }

        public SizeF MeasureString(string text, Font font, int width, StringFormat format)
        {
            using (var bmp = new Bitmap(1, 1)) using (var g = Graphics.FromImage(bmp))
                return g.MeasureString(text ?? "", font, width, format);
        }
        public SizeF MeasureString(string text) => MeasureString(text, Font, int.MaxValue, StringFormat?.Value);

        /// <summary>The bricks as lines: bricks that start at one height make one line.</summary>
        internal IEnumerable<string> Lines(bool rightToLeft)
        {
            foreach (var row in Flatten(Bricks, PointF.Empty).Where(b => !string.IsNullOrEmpty(b.Text)).GroupBy(b => (int)Math.Round(b.Rect.Top)).OrderBy(g => g.Key))
            {
                var ordered = rightToLeft ? row.OrderByDescending(b => b.Rect.Left) : row.OrderBy(b => b.Rect.Left);
                yield return string.Join(" | ", ordered.Select(b => b.Text));
            }
        }

        /// <summary>The text bricks with their place on the page: a panel's bricks lie inside the panel.</summary>
        static IEnumerable<(RectangleF Rect, string Text)> Flatten(IEnumerable<Brick> bricks, PointF origin)
        {
            foreach (var b in bricks)
            {
                var r = new RectangleF(b.Rect.X + origin.X, b.Rect.Y + origin.Y, b.Rect.Width, b.Rect.Height);
                IEnumerable<Brick> inner = b is PanelBrick p ? p.Bricks : b is CompositeBrick c ? c.InnerBricks : null;
                if (inner != null) { foreach (var x in Flatten(inner, r.Location)) yield return x; }
                else yield return (r, b.PlainText);
            }
        }
    }

    public delegate void CreateAreaEventHandler(object sender, CreateAreaEventArgs e);

    public class CreateAreaEventArgs : EventArgs
    {
        public CreateAreaEventArgs(BrickGraphics graph) { Graph = graph; }
        public BrickGraphics Graph { get; }
        /// <summary>The area's bounds on the page: the printable width and height.</summary>
        public RectangleF PageBounds => new RectangleF(PointF.Empty, Graph.ClientPageSize);
    }

    public class PageHeaderArea
    {
        public List<string> Content { get; } = new List<string>();
        public Font Font { get; set; }
    }

    public class PageHeaderFooter
    {
        public PageHeaderFooter() { }
        public PageHeaderFooter(PageHeaderArea header, PageHeaderArea footer) { Header = header ?? Header; Footer = footer ?? Footer; }
        public PageHeaderArea Header { get; } = new PageHeaderArea();
        public PageHeaderArea Footer { get; } = new PageHeaderArea();
    }

    public class LinkBase : Component
    {
        private PrintingSystemBase ps;
        public LinkBase() { }
        public LinkBase(PrintingSystemBase ps) { this.ps = ps; }
        public PrintingSystemBase PrintingSystemBase { get => ps ?? (ps = new PrintingSystem()); set => ps = value; }
        public PrintingSystemBase PrintingSystem { get => PrintingSystemBase; set => PrintingSystemBase = value; }
        public System.Drawing.Printing.Margins Margins { get; set; } = new System.Drawing.Printing.Margins(100, 100, 100, 100);
        public bool Landscape { get; set; }
        public DevExpress.Drawing.Printing.DXPaperKind PaperKind { get; set; } = DevExpress.Drawing.Printing.DXPaperKind.A4;
        public bool RightToLeftLayout { get; set; }
        public object PageHeaderFooter { get; set; } = new PageHeaderFooter();

        public event EventHandler BeforeCreateAreas;
        public event EventHandler AfterCreateAreas;
        public event CreateAreaEventHandler CreateMarginalHeaderArea;
        public event CreateAreaEventHandler CreateReportHeaderArea;
        public event CreateAreaEventHandler CreateInnerPageHeaderArea;
        public event CreateAreaEventHandler CreateDetailHeaderArea;
        public event CreateAreaEventHandler CreateDetailArea;
        public event CreateAreaEventHandler CreateDetailFooterArea;
        public event CreateAreaEventHandler CreateReportFooterArea;
        public event CreateAreaEventHandler CreateMarginalFooterArea;

        internal SizeF ClientPageSize
        {
            get
            {
                float w = 827, h = 1169;
                if (PaperKind == DevExpress.Drawing.Printing.DXPaperKind.A5) { w = 583; h = 827; }
                else if (PaperKind == DevExpress.Drawing.Printing.DXPaperKind.Letter) { w = 850; h = 1100; }
                if (Landscape) { var t = w; w = h; h = t; }
                return new SizeF(w - Margins.Left - Margins.Right, h - Margins.Top - Margins.Bottom);
            }
        }

        protected virtual void CreateArea(string name, BrickGraphics graph) { }

        /// <summary>Builds the document: each area in turn, its bricks become lines.</summary>
        public virtual void CreateDocument()
        {
            var lines = new List<string>();
            var header = PageHeaderFooter as PageHeaderFooter;
            if (header != null) lines.AddRange(header.Header.Content.Where(s => !string.IsNullOrEmpty(s)));
            BeforeCreateAreas?.Invoke(this, EventArgs.Empty);
            var areas = new (string, CreateAreaEventHandler)[]
            {
                ("MarginalHeader", CreateMarginalHeaderArea), ("ReportHeader", CreateReportHeaderArea), ("InnerPageHeader", CreateInnerPageHeaderArea),
                ("DetailHeader", CreateDetailHeaderArea), ("Detail", CreateDetailArea), ("DetailFooter", CreateDetailFooterArea),
                ("ReportFooter", CreateReportFooterArea), ("MarginalFooter", CreateMarginalFooterArea),
            };
            foreach (var (name, handler) in areas)
            {
                var graph = new BrickGraphics(ClientPageSize);
                CreateArea(name, graph);
                handler?.Invoke(this, new CreateAreaEventArgs(graph));
                lines.AddRange(graph.Lines(RightToLeftLayout));
            }
            AfterCreateAreas?.Invoke(this, EventArgs.Empty);
            if (header != null) lines.AddRange(header.Footer.Content.Where(s => !string.IsNullOrEmpty(s)));
            PrintingSystemBase.SetLines(lines);
        }

        public void ShowPreview() { EnsureDocument(); PrintingSystemBase.ShowPreview(); }
        /// <summary>Shows the preview; the look-and-feel is kept for nothing here (the preview is a plain window).</summary>
        public void ShowPreview(DevExpress.LookAndFeel.UserLookAndFeel lookAndFeel) => ShowPreview();
        public void ShowPreviewDialog() { EnsureDocument(); PrintingSystemBase.ShowPreviewDialog(); }
        public void ShowRibbonPreview(object lookAndFeel = null) => ShowPreview();
        public void ShowRibbonPreviewDialog(object lookAndFeel = null) => ShowPreviewDialog();
        public void Print(string printerName = null) { EnsureDocument(); PrintingSystemBase.Print(printerName); }
        public void ExportToPdf(string path) => ExportToPdf(path, null);
        public void ExportToPdf(string path, PdfExportOptions options) { EnsureDocument(); PrintingSystemBase.ExportToPdf(path, options); }
        public void ExportToXlsx(string path) { EnsureDocument(); PrintingSystemBase.ExportToXlsx(path); }
        private void EnsureDocument() { if (PrintingSystemBase.Pages.Count == 0) CreateDocument(); }
    }

    public class Link : LinkBase
    {
        public Link() { }
        public Link(PrintingSystemBase ps) : base(ps) { }
    }

    /// <summary>Prints a component: an IBasePrintable draws its own areas; a control's grids are printed row by row.</summary>
    public class PrintableComponentLink : LinkBase
    {
        public PrintableComponentLink() { }
        public PrintableComponentLink(PrintingSystemBase ps) : base(ps) { }
        public IComponent Component { get; set; }
        public object Printable => Component;

        protected override void CreateArea(string name, BrickGraphics graph)
        {
            if (Component is IBasePrintable printable)
            {
                if (name == "MarginalHeader") printable.Initialize(PrintingSystemBase, this);
                printable.CreateArea(name, graph);
                if (name == "MarginalFooter") printable.Finalize(PrintingSystemBase, this);
                return;
            }
            if (name != "Detail" || !(Component is Control control)) return;
            float top = 0;
            foreach (var grid in Descendants(control).OfType<DataGridView>())
            {
                var cols = grid.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).OrderBy(c => c.DisplayIndex).ToList();
                graph.DrawString(string.Join(" | ", cols.Select(c => c.HeaderText)), new RectangleF(0, top++, 1, 1));
                foreach (DataGridViewRow row in grid.Rows)
                    if (!row.IsNewRow) graph.DrawString(string.Join(" | ", cols.Select(c => Convert.ToString(row.Cells[c.Index].FormattedValue))), new RectangleF(0, top++, 1, 1));
            }
        }

        private static IEnumerable<Control> Descendants(Control c)
        {
            yield return c;
            foreach (Control child in c.Controls) foreach (var d in Descendants(child)) yield return d;
        }
    }
}
