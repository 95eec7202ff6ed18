// Stands in for DevExpress.Spreadsheet (workbook, sheets, cells, ranges, formatting) and
// DevExpress.Office.DocumentUnit: a workbook hands on to ClosedXML to keep, load and save .xlsx;
// .csv is read and written as text.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using ClosedXML.Excel;

namespace DevExpress.Office
{
    public enum DocumentUnit { Document, Inch, Millimeter, Centimeter, Point }
}

namespace DevExpress.Spreadsheet
{
    public enum DocumentFormat { Undefined, Xlsx, Xls, Xlsm, Csv, Text }
    public enum SpreadsheetHorizontalAlignment { General, Left, Center, Right, Fill, Justify, CenterContinuous, Distributed }
    public enum SpreadsheetVerticalAlignment { Top, Center, Bottom, Justify, Distributed }
    public enum BorderLineStyle { None, Thin, Medium, Dashed, Dotted, Thick, Double, Hair }
    public enum PageOrientation { Default, Portrait, Landscape }
    public enum WorksheetVisibilityType { Visible, Hidden, VeryHidden }

    public interface ISpreadsheetComponent
    {
        DevExpress.Office.DocumentUnit Unit { get; set; }
        void SaveDocument(string path, DocumentFormat format);
        void LoadDocument(string path);
    }

    public interface IWorkbook : ISpreadsheetComponent, IDisposable
    {
        WorksheetCollection Worksheets { get; }
        StyleCollection Styles { get; }
        void SaveDocument(Stream stream, DocumentFormat format);
        void LoadDocument(Stream stream, DocumentFormat format);
        void ExportToPdf(string path);
        void ExportToPdf(Stream stream);
    }

    public interface Formatting
    {
        SpreadsheetFont Font { get; }
        Alignment Alignment { get; }
        Borders Borders { get; }
        string NumberFormat { get; set; }
    }

    public class SpreadsheetFont
    {
        private readonly IXLFont font;
        internal SpreadsheetFont(IXLFont font) { this.font = font; }
        public string Name { get => font.FontName; set => font.FontName = value; }
        public double Size { get => font.FontSize; set => font.FontSize = value; }
        public bool Bold { get => font.Bold; set => font.Bold = value; }
        public bool Italic { get => font.Italic; set => font.Italic = value; }
        public Color Color { get => font.FontColor.Color; set => font.FontColor = XLColor.FromColor(value); }
    }

    public class Alignment
    {
        private readonly IXLAlignment a;
        internal Alignment(IXLAlignment a) { this.a = a; }
        public bool WrapText { get => a.WrapText; set => a.WrapText = value; }
        public SpreadsheetHorizontalAlignment Horizontal
        {
            get => (SpreadsheetHorizontalAlignment)Enum.Parse(typeof(SpreadsheetHorizontalAlignment), a.Horizontal.ToString());
            set => a.Horizontal = (XLAlignmentHorizontalValues)Enum.Parse(typeof(XLAlignmentHorizontalValues), value.ToString());
        }
        public SpreadsheetVerticalAlignment Vertical
        {
            get => (SpreadsheetVerticalAlignment)Enum.Parse(typeof(SpreadsheetVerticalAlignment), a.Vertical.ToString());
            set => a.Vertical = (XLAlignmentVerticalValues)Enum.Parse(typeof(XLAlignmentVerticalValues), value.ToString());
        }
    }

    public class Border
    {
        private readonly IXLBorder b;
        private readonly string side;
        internal Border(IXLBorder b, string side) { this.b = b; this.side = side; }
        public BorderLineStyle LineStyle
        {
            get => (BorderLineStyle)Enum.Parse(typeof(BorderLineStyle), typeof(IXLBorder).GetProperty(side + "Border").GetValue(b).ToString());
            set => typeof(IXLBorder).GetProperty(side + "Border").SetValue(b, (XLBorderStyleValues)Enum.Parse(typeof(XLBorderStyleValues), value.ToString()));
        }
        public Color Color
        {
            get => ((XLColor)typeof(IXLBorder).GetProperty(side + "BorderColor").GetValue(b)).Color;
            set => typeof(IXLBorder).GetProperty(side + "BorderColor").SetValue(b, XLColor.FromColor(value));
        }
    }

    public class Borders
    {
        private readonly IXLBorder b;
        internal Borders(IXLBorder b) { this.b = b; }
        public Border TopBorder => new Border(b, "Top");
        public Border BottomBorder => new Border(b, "Bottom");
        public void SetAllBorders(Color color, BorderLineStyle style)
        {
            var s = (XLBorderStyleValues)Enum.Parse(typeof(XLBorderStyleValues), style.ToString());
            b.OutsideBorder = s; b.InsideBorder = s;
            b.OutsideBorderColor = XLColor.FromColor(color); b.InsideBorderColor = XLColor.FromColor(color);
        }
    }

    public class Style : Formatting
    {
        private readonly IXLStyle style;
        internal Style(IXLStyle style) { this.style = style; }
        public SpreadsheetFont Font => new SpreadsheetFont(style.Font);
        public Alignment Alignment => new Alignment(style.Alignment);
        public Borders Borders => new Borders(style.Border);
        public string NumberFormat { get => style.NumberFormat.Format; set => style.NumberFormat.Format = value; }
    }

    public class StyleCollection
    {
        private readonly Workbook wb;
        internal StyleCollection(Workbook wb) { this.wb = wb; }
        public Style DefaultStyle => new Style(wb.Book.Style);
    }

    /// <summary>A block of cells (zero-based rows and columns as the callers give them).</summary>
    public class CellRange : Formatting
    {
        internal readonly IXLRange Range;
        internal CellRange(IXLRange range) { Range = range; }
        internal IXLCell First => Range.FirstCell();
        public object Value
        {
            get { var v = First.Value; return v is string s && s.Length == 0 ? null : v; }
            set { foreach (var c in Range.Cells()) c.Value = value is DBNull ? null : value; }
        }
        public string DisplayText => First.GetFormattedString();
        public string Formula { get => First.FormulaA1; set { foreach (var c in Range.Cells()) c.FormulaA1 = value; } }
        public SpreadsheetFont Font => new SpreadsheetFont(Range.Style.Font);
        public Alignment Alignment => new Alignment(Range.Style.Alignment);
        public Borders Borders => new Borders(Range.Style.Border);
        public string NumberFormat { get => Range.Style.NumberFormat.Format; set => Range.Style.NumberFormat.Format = value; }
        public Color FillColor { get => Range.Style.Fill.BackgroundColor.Color; set => Range.Style.Fill.BackgroundColor = XLColor.FromColor(value); }
        public int TopRowIndex => Range.RangeAddress.FirstAddress.RowNumber - 1;
        public int LeftColumnIndex => Range.RangeAddress.FirstAddress.ColumnNumber - 1;
        public int BottomRowIndex => Range.RangeAddress.LastAddress.RowNumber - 1;
        public int RightColumnIndex => Range.RangeAddress.LastAddress.ColumnNumber - 1;
        public int RowCount => Range.RowCount();
        public int ColumnCount => Range.ColumnCount();
        public void Merge() => Range.Merge();
        public void AutoFitColumns() => Range.Worksheet.Columns(LeftColumnIndex + 1, RightColumnIndex + 1).AdjustToContents();
        public void AutoFitRows() => Range.Worksheet.Rows(TopRowIndex + 1, BottomRowIndex + 1).AdjustToContents();
        public override string ToString() => Convert.ToString(Value);
    }

    public class Cell : CellRange
    {
        internal Cell(IXLCell cell) : base(cell.AsRange()) { }
        public int RowIndex => TopRowIndex;
        public int ColumnIndex => LeftColumnIndex;
    }

    public class RangeProvider
    {
        private readonly IXLWorksheet ws;
        internal RangeProvider(IXLWorksheet ws) { this.ws = ws; }
        public CellRange FromLTRB(int left, int top, int right, int bottom) => new CellRange(ws.Range(top + 1, left + 1, bottom + 1, right + 1));
        public CellRange this[string reference] => new CellRange(ws.Range(reference));
    }

    public class Row
    {
        private readonly IXLRow row;
        internal Row(IXLRow row) { this.row = row; }
        /// <summary>
        /// Height is ClosedXML's row height whatever Unit is set to, while DevExpress measures it
        /// in the workbook's Unit.
        /// </summary>
        public double Height { get => row.Height; set => row.Height = value; }
        public bool Visible { get => !row.IsHidden; set { if (value) row.Unhide(); else row.Hide(); } }
    }

    public class Column
    {
        private readonly IXLColumn col;
        internal Column(IXLColumn col) { this.col = col; }
        public double WidthInCharacters { get => col.Width; set => col.Width = value; }
        /// <summary>
        /// Width returns the same character width as WidthInCharacters, whereas in DevExpress Width
        /// is measured in the workbook's Unit.
        /// </summary>
        public double Width { get => col.Width; set => col.Width = value; }
        public bool Visible { get => !col.IsHidden; set { if (value) col.Unhide(); else col.Hide(); } }
    }

    public class RowCollection
    {
        private readonly IXLWorksheet ws;
        internal RowCollection(IXLWorksheet ws) { this.ws = ws; }
        public Row this[int index] => new Row(ws.Row(index + 1));
    }

    public class ColumnCollection
    {
        private readonly IXLWorksheet ws;
        internal ColumnCollection(IXLWorksheet ws) { this.ws = ws; }
        public Column this[int index] => new Column(ws.Column(index + 1));
    }

    public class WorksheetView
    {
        private readonly IXLWorksheet ws;
        internal WorksheetView(IXLWorksheet ws) { this.ws = ws; }
        public bool ShowRightToLeft { get => ws.RightToLeft; set => ws.RightToLeft = value; }
        public bool ShowGridlines { get => ws.ShowGridLines; set => ws.ShowGridLines = value; }
        public int Zoom { get => ws.SheetView.ZoomScale; set => ws.SheetView.ZoomScale = Math.Max(10, Math.Min(400, value)); }
        public float ZoomFactor { get => ws.SheetView.ZoomScale / 100f; set => ws.SheetView.ZoomScale = (int)Math.Round(Math.Max(0.1f, Math.Min(4f, value)) * 100); }
        public PageOrientation Orientation
        {
            get => ws.PageSetup.PageOrientation == XLPageOrientation.Landscape ? PageOrientation.Landscape : ws.PageSetup.PageOrientation == XLPageOrientation.Portrait ? PageOrientation.Portrait : PageOrientation.Default;
            set => ws.PageSetup.PageOrientation = value == PageOrientation.Landscape ? XLPageOrientation.Landscape : value == PageOrientation.Portrait ? XLPageOrientation.Portrait : XLPageOrientation.Default;
        }
    }

    public class WorksheetPrintOptions
    {
        private readonly IXLWorksheet ws;
        internal WorksheetPrintOptions(IXLWorksheet ws) { this.ws = ws; }
        private int width = 1, height = 1;
        /// <summary>
        /// FitToPage is stored only, and the fit is applied as soon as FitToWidth or FitToHeight is
        /// set; in DevExpress those two counts apply only while FitToPage is true.
        /// </summary>
        public bool FitToPage { get; set; }
        public int FitToWidth { get => width; set { width = value; ws.PageSetup.FitToPages(width, height); } }
        public int FitToHeight { get => height; set { height = value; ws.PageSetup.FitToPages(width, height); } }
    }

    public class HeaderFooterSection
    {
        private readonly IXLHeaderFooter hf;
        internal HeaderFooterSection(IXLHeaderFooter hf) { this.hf = hf; }
        public string Left { get => hf.Left.GetText(XLHFOccurrence.OddPages); set { hf.Left.Clear(); hf.Left.AddText(value ?? "", XLHFOccurrence.OddPages); } }
        public string Center { get => hf.Center.GetText(XLHFOccurrence.OddPages); set { hf.Center.Clear(); hf.Center.AddText(value ?? "", XLHFOccurrence.OddPages); } }
        public string Right { get => hf.Right.GetText(XLHFOccurrence.OddPages); set { hf.Right.Clear(); hf.Right.AddText(value ?? "", XLHFOccurrence.OddPages); } }
    }

    public class WorksheetHeaderFooterOptions
    {
        private readonly IXLWorksheet ws;
        internal WorksheetHeaderFooterOptions(IXLWorksheet ws) { this.ws = ws; }
        public HeaderFooterSection OddFooter => new HeaderFooterSection(ws.PageSetup.Footer);
    }

    public class DefinedNameCollection
    {
        private readonly IXLWorksheet ws;
        internal DefinedNameCollection(IXLWorksheet ws) { this.ws = ws; }
        /// <summary>Print titles ("'Sheet'!$a:$b") set the rows to repeat; other names become named ranges.</summary>
        public void Add(string name, string refersTo)
        {
            if (string.Equals(name, "_xlnm.Print_Titles", StringComparison.OrdinalIgnoreCase))
            {
                var rows = refersTo.Substring(refersTo.LastIndexOf('!') + 1).Replace("$", "").Split(':');
                ws.PageSetup.SetRowsToRepeatAtTop(int.Parse(rows[0]), int.Parse(rows[rows.Length - 1]));
            }
            else ws.NamedRanges.Add(name, refersTo);
        }
    }

    public class AutoFilter
    {
        private readonly IXLWorksheet ws;
        internal AutoFilter(IXLWorksheet ws) { this.ws = ws; }
        public void Apply(CellRange range) => range.Range.SetAutoFilter();
        public void Clear() => ws.AutoFilter.Clear();
    }

    public class PictureCollection
    {
        private readonly IXLWorksheet ws;
        internal PictureCollection(IXLWorksheet ws) { this.ws = ws; }
        /// <summary>
        /// Both overloads return nothing and place the picture at its own size on the range's first
        /// cell, while DevExpress returns the new Picture.
        /// </summary>
        public void AddPicture(string path, CellRange range) => ws.AddPicture(path).MoveTo(range.First);
        public void AddPicture(Image image, CellRange range)
        {
            var ms = new MemoryStream();
            image.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
            ms.Position = 0;
            ws.AddPicture(ms).MoveTo(range.First);
        }
    }

    public class Worksheet
    {
        internal readonly IXLWorksheet Sheet;
        internal Worksheet(IXLWorksheet sheet)
        {
            Sheet = sheet;
            Range = new RangeProvider(sheet); Rows = new RowCollection(sheet); Columns = new ColumnCollection(sheet);
            ActiveView = new WorksheetView(sheet); PrintOptions = new WorksheetPrintOptions(sheet); HeaderFooterOptions = new WorksheetHeaderFooterOptions(sheet);
            DefinedNames = new DefinedNameCollection(sheet); AutoFilter = new AutoFilter(sheet); Pictures = new PictureCollection(sheet);
        }
        public string Name { get => Sheet.Name; set => Sheet.Name = value; }
        public int Index => Sheet.Position - 1;
        public WorksheetVisibilityType VisibilityType
        {
            get => (WorksheetVisibilityType)(int)Sheet.Visibility;
            set => Sheet.Visibility = (XLWorksheetVisibility)(int)value;
        }
        public Cell this[int row, int column] => new Cell(Sheet.Cell(row + 1, column + 1));
        public CellRange this[string reference] => Range[reference];
        public Cell Cells(int row, int column) => this[row, column];
        public RangeProvider Range { get; }
        public RowCollection Rows { get; }
        public ColumnCollection Columns { get; }
        public WorksheetView ActiveView { get; }
        public WorksheetPrintOptions PrintOptions { get; }
        public WorksheetHeaderFooterOptions HeaderFooterOptions { get; }
        public DefinedNameCollection DefinedNames { get; }
        public AutoFilter AutoFilter { get; }
        public PictureCollection Pictures { get; }
        public Charts.ChartCollection Charts { get; } = new Charts.ChartCollection();
        public CellRange SelectedCell { get => new CellRange(Sheet.ActiveCell?.AsRange() ?? Sheet.Cell(1, 1).AsRange()); set => value.First.SetActive(); }
        public void FreezeRows(int rowIndex) => Sheet.SheetView.FreezeRows(rowIndex + 1);
        public void FreezePanes(int rowIndex, int columnIndex) => Sheet.SheetView.Freeze(rowIndex + 1, columnIndex + 1);
        public void SetPrintRange(CellRange range) { Sheet.PageSetup.PrintAreas.Clear(); Sheet.PageSetup.PrintAreas.Add(range.Range.RangeAddress.ToStringRelative()); }
    }

    public class WorksheetCollection : IEnumerable<Worksheet>
    {
        private readonly Workbook wb;
        internal WorksheetCollection(Workbook wb) { this.wb = wb; }
        public int Count => wb.Book.Worksheets.Count;
        public Worksheet this[int index] => wb.Wrap(wb.Book.Worksheet(index + 1));
        public Worksheet this[string name] => wb.Book.Worksheets.TryGetWorksheet(name, out var ws) ? wb.Wrap(ws) : null;
        public Worksheet Add() => Add("Sheet" + (Count + 1));
        public Worksheet Add(string name) => wb.Wrap(wb.Book.Worksheets.Add(name));
        public void RemoveAt(int index) => wb.Book.Worksheets.Delete(index + 1);
        public void Remove(Worksheet sheet) => wb.Book.Worksheets.Delete(sheet.Name);
        public Worksheet ActiveWorksheet
        {
            get => wb.Wrap(wb.Book.Worksheets.FirstOrDefault(w => w.TabActive) ?? wb.Book.Worksheet(1));
            set { foreach (var w in wb.Book.Worksheets) w.TabActive = w.TabSelected = false; value.Sheet.SetTabActive().SetTabSelected(); }
        }
        public IEnumerator<Worksheet> GetEnumerator() => wb.Book.Worksheets.Select(wb.Wrap).GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>A workbook held by ClosedXML; it always has at least one sheet.</summary>
    public class Workbook : IWorkbook
    {
        internal XLWorkbook Book { get; private set; }
        private readonly Dictionary<IXLWorksheet, Worksheet> sheets = new Dictionary<IXLWorksheet, Worksheet>();
        internal Worksheet Wrap(IXLWorksheet ws) { if (!sheets.TryGetValue(ws, out var w)) sheets[ws] = w = new Worksheet(ws); return w; }
        public Workbook() { CreateNewDocument(); }
        public WorksheetCollection Worksheets => new WorksheetCollection(this);
        public StyleCollection Styles => new StyleCollection(this);
        /// <summary>
        /// Stored only; no size or position is converted by it, unlike DevExpress, where it sets
        /// the unit for measurements.
        /// </summary>
        public DevExpress.Office.DocumentUnit Unit { get; set; } = DevExpress.Office.DocumentUnit.Document;
        public event EventHandler DocumentLoaded;

        public void CreateNewDocument()
        {
            Book?.Dispose();
            sheets.Clear();
            Book = new XLWorkbook();
            Book.AddWorksheet("Sheet1");
        }

        public void LoadDocument(string path) => LoadDocument(path, FormatOf(path));
        public void LoadDocument(string path, DocumentFormat format) { using (var fs = File.OpenRead(path)) LoadDocument(fs, format); }
        public void LoadDocument(Stream stream, DocumentFormat format)
        {
            Book?.Dispose();
            sheets.Clear();
            if (format == DocumentFormat.Csv || format == DocumentFormat.Text)
            {
                Book = new XLWorkbook();
                var ws = Book.AddWorksheet("Sheet1");
                int r = 1;
                using (var reader = new StreamReader(stream, Encoding.UTF8, true, 4096, true))
                    for (var line = reader.ReadLine(); line != null; line = reader.ReadLine(), r++)
                    {
                        int c = 1;
                        // Every field is stored as a text value, while DevExpress turns numbers
                        // and dates it recognizes into typed values when importing CSV.
                        foreach (var field in Csv.Split(line, format == DocumentFormat.Text ? '\t' : ',')) ws.Cell(r, c++).Value = field;
                    }
            }
            else
            {
                // The workbook reads its parts from this stream again when saved, so it keeps its own copy.
                var copy = new MemoryStream();
                stream.CopyTo(copy);
                copy.Position = 0;
                Book = new XLWorkbook(copy);
            }
            DocumentLoaded?.Invoke(this, EventArgs.Empty);
        }

        public void SaveDocument(string path, DocumentFormat format) { using (var fs = File.Create(path)) SaveDocument(fs, format); }
        public void SaveDocument(string path) => SaveDocument(path, FormatOf(path));
        public void SaveDocument(Stream stream, DocumentFormat format)
        {
            if (format == DocumentFormat.Csv || format == DocumentFormat.Text)
            {
                var sep = format == DocumentFormat.Text ? "\t" : ",";
                var w = new StreamWriter(stream, new UTF8Encoding(true));
                var used = Worksheets.ActiveWorksheet.Sheet.RangeUsed();
                if (used != null)
                    foreach (var row in used.Rows()) w.WriteLine(string.Join(sep, row.Cells().Select(c => Csv.Quote(c.GetFormattedString(), sep[0]))));
                w.Flush();
            }
            else Book.SaveAs(stream);
        }

        /// <summary>The used cells of every sheet as text lines in a plain PDF.</summary>
        public void ExportToPdf(string path) { using (var fs = File.Create(path)) ExportToPdf(fs); }
        public void ExportToPdf(Stream stream)
        {
            var ps = new XtraPrinting.PrintingSystem();
            ps.SetLines(Book.Worksheets.SelectMany(ws => (ws.RangeUsed()?.Rows() ?? Enumerable.Empty<IXLRangeRow>()).Select(r => string.Join(" | ", r.Cells().Select(c => c.GetFormattedString())))));
            ps.ExportToPdf(stream);
        }

        internal static DocumentFormat FormatOf(string path)
        {
            switch (Path.GetExtension(path ?? "").ToLowerInvariant())
            {
                case ".csv": return DocumentFormat.Csv;
                case ".txt": return DocumentFormat.Text;
                case ".xlsm": return DocumentFormat.Xlsm;
                case ".xls": return DocumentFormat.Xls;
                default: return DocumentFormat.Xlsx;
            }
        }

        public void Dispose() => Book?.Dispose();
    }

    internal static class Csv
    {
        internal static IEnumerable<string> Split(string line, char sep)
        {
            var sb = new StringBuilder();
            bool quoted = false;
            for (int i = 0; i < line.Length; i++)
            {
                char c = line[i];
                if (quoted) { if (c == '"') { if (i + 1 < line.Length && line[i + 1] == '"') { sb.Append('"'); i++; } else quoted = false; } else sb.Append(c); }
                else if (c == '"') quoted = true;
                else if (c == sep) { yield return sb.ToString(); sb.Clear(); }
                else sb.Append(c);
            }
            yield return sb.ToString();
        }

        internal static string Quote(string s, char sep) =>
            s.IndexOf(sep) >= 0 || s.Contains("\"") || s.Contains("\n") ? "\"" + s.Replace("\"", "\"\"") + "\"" : s;
    }
}

namespace DevExpress.Spreadsheet
{
    /// <summary>A picture or chart placed over the cells: it spans from its top-left to its bottom-right cell.</summary>
    public class FloatingObject
    {
        public CellRange TopLeftCell { get; set; }
        public CellRange BottomRightCell { get; set; }
    }
}

namespace DevExpress.Spreadsheet.Charts
{
    public enum ChartType { ColumnClustered, BarClustered, Line, LineMarker, Pie, Area }
    public enum LegendPosition { Bottom, Top, Left, Right }

    public class ChartTitle
    {
        public bool Visible { get; set; }
        public string Text { get; private set; }
        public void SetValue(string text) { Text = text; }
    }

    public class Legend
    {
        public bool Visible { get; set; } = true;
        public LegendPosition Position { get; set; } = LegendPosition.Right;
    }

    public class Series
    {
        internal Series(CellRange name, CellRange arguments, CellRange values) { Name = name; Arguments = arguments; Values = values; }
        public CellRange Name { get; }
        public CellRange Arguments { get; }
        public CellRange Values { get; }
    }

    public class SeriesCollection : List<Series>
    {
        public Series Add(CellRange name, CellRange arguments, CellRange values) { var s = new Series(name, arguments, values); Add(s); return s; }
    }

    /// <summary>A chart's data and titles, kept with its sheet (the saved file carries no chart).</summary>
    public class Chart : FloatingObject
    {
        internal Chart(ChartType type) { ChartType = type; }
        public ChartType ChartType { get; set; }
        public SeriesCollection Series { get; } = new SeriesCollection();
        public ChartTitle Title { get; } = new ChartTitle();
        public Legend Legend { get; } = new Legend();
    }

    public class ChartCollection : List<Chart>
    {
        public Chart Add(ChartType type) { var c = new Chart(type); Add(c); return c; }
    }
}
