// Stands in for DevExpress.XtraReports.UI report controls: values set are kept, expressions are
// bound to the current data row when the report is built, and Before/AfterPrint are raised.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using DevExpress.Drawing;
using DevExpress.Utils;
using DevExpress.XtraPrinting;

namespace DevExpress.XtraReports.UI
{
    public enum RightToLeft { No, Yes, Inherit }
    public enum RightToLeftLayout { No, Yes }
    public enum TextFitMode { None, ShrinkOnly, GrowOnly, ShrinkAndGrow }
    public enum LineDirection { Horizontal, Vertical, Slant, BackSlant }
    public enum PageBreak { None, BeforeBand, AfterBand, BeforeBandExceptFirstEntry, AfterBandExceptLastEntry }
    public enum PrintOnPages { AllPages, NotWithReportHeader, NotWithReportFooter, NotWithReportHeaderAndFooter }
    public enum GroupUnion { None, WholePage, WithFirstDetail }
    public enum ProcessHiddenCellMode { Default, StretchNextCell, LeaveEmptySpace }
    public enum XRColumnSortOrder { None, Ascending, Descending }
    public enum ReportUnit { HundredthsOfAnInch, TenthsOfAMillimeter, Pixels }
    public enum SummaryRunning { None, Group, Page, Report }
    public enum SummaryFunc { Sum, Avg, Count, Min, Max, RecordNumber, Median }
    public enum BandKind { TopMargin, BottomMargin, ReportHeader, ReportFooter, PageHeader, PageFooter, GroupHeader, GroupFooter, Detail, DetailReport, SubBand }

    public class StylePriority
    {
        public bool UseFont { get; set; } = true;
        public bool UseTextAlignment { get; set; } = true;
        public bool UseBackColor { get; set; } = true;
        public bool UseForeColor { get; set; } = true;
        public bool UseBorders { get; set; } = true;
        public bool UseBorderColor { get; set; } = true;
        public bool UseBorderWidth { get; set; } = true;
        public bool UseBorderDashStyle { get; set; } = true;
        public bool UsePadding { get; set; } = true;
    }

    public class XRSummary
    {
        public XRSummary() { }
        public XRSummary(SummaryRunning running) { Running = running; }
        public XRSummary(SummaryRunning running, SummaryFunc func, string formatString) { Running = running; Func = func; FormatString = formatString; }
        public SummaryRunning Running { get; set; }
        public SummaryFunc Func { get; set; }
        public string FormatString { get; set; }
        public bool TreatStringsAsNumerics { get; set; } = true;
    }

    public class ExpressionBinding
    {
        public ExpressionBinding() { }
        public ExpressionBinding(string propertyName, string expression) : this("BeforePrint", propertyName, expression) { }
        public ExpressionBinding(string eventName, string propertyName, string expression) { EventName = eventName; PropertyName = propertyName; Expression = expression; }
        public string EventName { get; set; }
        public string PropertyName { get; set; }
        public string Expression { get; set; }
        public string DataMember { get; set; }
    }

    public class ExpressionBindingCollection : Collection<ExpressionBinding>
    {
        public void AddRange(IEnumerable<ExpressionBinding> items) { foreach (var i in items) Add(i); }
    }

    /// <summary>Old-style binding of a property to a data member.</summary>
    public class XRBinding
    {
        public XRBinding(string propertyName, object dataSource, string dataMember) : this(propertyName, dataSource, dataMember, null) { }
        public XRBinding(string propertyName, object dataSource, string dataMember, string formatString) { PropertyName = propertyName; DataSource = dataSource; DataMember = dataMember; FormatString = formatString; }
        public string PropertyName { get; }
        public object DataSource { get; }
        public string DataMember { get; }
        public string FormatString { get; set; }
    }

    public class XRBindingCollection : Collection<XRBinding> { }

    public class RuleFormatting
    {
        public Color BackColor { get; set; } = Color.Empty;
        public Color ForeColor { get; set; } = Color.Empty;
        public DXFont Font { get; set; }
    }

    public class FormattingRule : Component
    {
        public string Name { get; set; }
        public string Condition { get; set; }
        public string DataMember { get; set; }
        public object DataSource { get; set; }
        public RuleFormatting Formatting { get; } = new RuleFormatting();
    }

    public class FormattingRuleCollection : Collection<FormattingRule>
    {
        public void AddRange(IEnumerable<FormattingRule> items) { foreach (var i in items) Add(i); }
    }

    public class XRControlCollection : Collection<XRControl>
    {
        private readonly XRControl owner;
        internal XRControlCollection(XRControl owner) { this.owner = owner; }
        public void AddRange(IEnumerable<XRControl> items) { foreach (var i in items.ToList()) Add(i); }
        public XRControl this[string name] => this.FirstOrDefault(c => c.Name == name);
        protected override void InsertItem(int index, XRControl item) { base.InsertItem(index, item); if (item != null) item.Parent = owner; }
        protected override void RemoveItem(int index) { var c = this[index]; base.RemoveItem(index); if (c != null && c.Parent == owner) c.Parent = null; }
    }

    public class XRControl : Component
    {
        private XRControlCollection controls;
        public XRControl() { }
        public string Name { get; set; }
        public virtual string Text { get; set; }
        public bool Visible { get; set; } = true;
        public object Tag { get; set; }
        public DXFont Font { get; set; }
        public Color ForeColor { get; set; } = Color.Empty;
        public Color BackColor { get; set; } = Color.Empty;
        public Color BorderColor { get; set; } = Color.Empty;
        public float BorderWidth { get; set; } = 1f;
        public BorderSide Borders { get; set; }
        public BorderDashStyle BorderDashStyle { get; set; }
        public PaddingInfo Padding { get; set; } = new PaddingInfo();
        public TextAlignment TextAlignment { get; set; }
        public RightToLeft RightToLeft { get; set; }
        public float LeftF { get; set; }
        public float TopF { get; set; }
        public virtual float WidthF { get; set; } = 100f;
        public virtual float HeightF { get; set; } = 23f;
        public PointFloat LocationFloat { get => new PointFloat(LeftF, TopF); set { LeftF = value.X; TopF = value.Y; } }
        public PointF LocationF { get => new PointF(LeftF, TopF); set { LeftF = value.X; TopF = value.Y; } }
        public SizeF SizeF { get => new SizeF(WidthF, HeightF); set { WidthF = value.Width; HeightF = value.Height; } }
        public float BottomF => TopF + HeightF;
        public RectangleF BoundsF { get => new RectangleF(LeftF, TopF, WidthF, HeightF); set { LocationF = value.Location; SizeF = value.Size; } }
        public float Dpi { get; set; } = 100f;
        /// <summary>
        /// CanGrow, CanShrink, KeepTogether, WordWrap and Multiline are kept only: the stub prints
        /// text with no layout, unlike DevExpress, which sizes and splits controls by them.
        /// </summary>
        public bool CanGrow { get; set; } = true;
        public bool CanShrink { get; set; }
        public bool KeepTogether { get; set; }
        public bool WordWrap { get; set; } = true;
        public bool Multiline { get; set; }
        public string TextFormatString { get; set; }
        public bool LockedInUserDesigner { get; set; }
        public StylePriority StylePriority { get; } = new StylePriority();
        public ExpressionBindingCollection ExpressionBindings { get; } = new ExpressionBindingCollection();
        public XRBindingCollection DataBindings { get; } = new XRBindingCollection();
        public FormattingRuleCollection FormattingRules { get; } = new FormattingRuleCollection();
        public XRControlCollection Controls => controls ?? (controls = new XRControlCollection(this));
        public XRControl Parent { get; internal set; }
        public Band Band { get { for (var c = this; c != null; c = c.Parent) if (c is Band b) return b; return null; } }
        public XtraReport RootReport { get { XtraReport r = null; for (var c = this; c != null; c = c.Parent) if (c is XtraReport x) r = x; return r; } }
        public XtraReportBase Report { get { for (var c = Parent; c != null; c = c.Parent) if (c is XtraReportBase r) return r; return this as XtraReportBase; } }

        /// <summary>Finds a control by name among this control's children, at any depth (bands and sub-bands included).</summary>
        public XRControl FindControl(string name, bool ignoreCase)
        {
            var cmp = ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
            return XtraReportBase.Walk(this).FirstOrDefault(c => string.Equals(c.Name, name, cmp));
        }

        public event CancelEventHandler BeforePrint;
        public event EventHandler AfterPrint;

        /// <summary>Raises BeforePrint; false when a handler cancels printing of this control.</summary>
        internal bool RaiseBeforePrint()
        {
            var e = new CancelEventArgs();
            BeforePrint?.Invoke(this, e);
            return !e.Cancel;
        }
        internal void RaiseAfterPrint() => AfterPrint?.Invoke(this, EventArgs.Empty);

        /// <summary>Applies its expression bindings and data bindings to the current row.</summary>
        internal virtual void BindToRow(ReportContext ctx)
        {
            foreach (var b in DataBindings)
            {
                var v = ctx.Field(b.DataMember);
                SetProperty(b.PropertyName, string.IsNullOrEmpty(b.FormatString) ? v : ReportExpression.Format(b.FormatString, v));
            }
            // Every expression binding is applied here before printing, whatever its EventName,
            // unlike DevExpress, which evaluates PrintOnPage bindings only when each page is
            // printed.
            foreach (var b in ExpressionBindings)
                if (!string.IsNullOrEmpty(b.Expression)) SetProperty(b.PropertyName, new ReportExpression(b.Expression).Evaluate(ctx, this));
            foreach (var rule in FormattingRules)
                if (!string.IsNullOrEmpty(rule.Condition) && ReportExpression.IsTrue(new ReportExpression(rule.Condition).Evaluate(ctx, this)))
                {
                    if (!rule.Formatting.BackColor.IsEmpty) BackColor = rule.Formatting.BackColor;
                    if (!rule.Formatting.ForeColor.IsEmpty) ForeColor = rule.Formatting.ForeColor;
                    if (rule.Formatting.Font != null) Font = rule.Formatting.Font;
                }
        }

        internal virtual void SetProperty(string property, object value)
        {
            // Only Text, Visible, ForeColor, BackColor and Tag take bound values here (and Image
            // or ImageSource in the picture box); any other property name is silently ignored,
            // while DevExpress binds any bindable property.
            switch (property)
            {
                case "Text": Text = value == null || value is DBNull ? "" : !string.IsNullOrEmpty(TextFormatString) ? ReportExpression.Format(TextFormatString, value) : Convert.ToString(value); break;
                case "Visible": Visible = ReportExpression.IsTrue(value); break;
                case "ForeColor": ForeColor = value is Color c ? c : Color.FromName(Convert.ToString(value)); break;
                case "BackColor": BackColor = value is Color b ? b : Color.FromName(Convert.ToString(value)); break;
                case "Tag": Tag = value; break;
            }
        }

        /// <summary>The printed text of this control and its children, in order.</summary>
        internal virtual IEnumerable<string> PrintedText(ReportContext ctx)
        {
            if (!string.IsNullOrEmpty(Text)) yield return Text;
            foreach (var child in Children(ctx)) yield return child;
        }

        internal IEnumerable<string> Children(ReportContext ctx)
        {
            var parts = new List<string>();
            foreach (var c in ctx.Order(Controls))
            {
                c.BindToRow(ctx);
                if (!c.Visible || !c.RaiseBeforePrint() || !c.Visible) continue;
                parts.AddRange(c.PrintedText(ctx));
                c.RaiseAfterPrint();
            }
            return parts;
        }
    }

    public class XRFieldEmbeddableControl : XRControl { }

    public class XRLabel : XRFieldEmbeddableControl
    {
        /// <summary>
        /// Kept only: no summary is ever computed and the label prints its Text, unlike DevExpress,
        /// where a label with a running Summary shows a group, page or report total.
        /// </summary>
        public XRSummary Summary { get; set; } = new XRSummary();
        public TextFitMode TextFitMode { get; set; }
        public bool AllowMarkupText { get; set; }
        public float Angle { get; set; }
    }

    public class XRTableCell : XRLabel
    {
        public double Weight { get; set; } = 1d;
        public XRTableRow Row => Parent as XRTableRow;
    }

    public class XRTableCellCollection : Collection<XRTableCell>
    {
        private readonly XRTableRow owner;
        internal XRTableCellCollection(XRTableRow owner) { this.owner = owner; }
        public void AddRange(IEnumerable<XRTableCell> items) { foreach (var i in items.ToList()) Add(i); }
        protected override void InsertItem(int index, XRTableCell item) { base.InsertItem(index, item); owner.Controls.Insert(Math.Min(index, owner.Controls.Count), item); }
        protected override void RemoveItem(int index) { owner.Controls.Remove(this[index]); base.RemoveItem(index); }
    }

    public class XRTableRow : XRControl
    {
        public XRTableRow() { Cells = new XRTableCellCollection(this); }
        public XRTableCellCollection Cells { get; }
        public double Weight { get; set; } = 1d;
        public string OddStyleName { get; set; }
        public XRTable Table => Parent as XRTable;

        internal override IEnumerable<string> PrintedText(ReportContext ctx)
        {
            var parts = Children(ctx).ToList();
            if (parts.Count > 0) yield return string.Join(" | ", parts);
        }
    }

    public class XRTableRowCollection : Collection<XRTableRow>
    {
        private readonly XRTable owner;
        internal XRTableRowCollection(XRTable owner) { this.owner = owner; }
        public void AddRange(IEnumerable<XRTableRow> items) { foreach (var i in items.ToList()) Add(i); }
        public XRTableRow FirstRow => Count > 0 ? this[0] : null;
        protected override void InsertItem(int index, XRTableRow item) { base.InsertItem(index, item); owner.Controls.Insert(Math.Min(index, owner.Controls.Count), item); }
        protected override void RemoveItem(int index) { owner.Controls.Remove(this[index]); base.RemoveItem(index); }
    }

    public class XRTable : XRControl, ISupportInitialize
    {
        public XRTable() { Rows = new XRTableRowCollection(this); }
        public XRTableRowCollection Rows { get; }
        /// <summary>
        /// Odd and even style names are kept only: no style from a style sheet is applied to
        /// printed output, unlike DevExpress, which alternates row styles.
        /// </summary>
        public string OddStyleName { get; set; }
        public string EvenStyleName { get; set; }
        public ProcessHiddenCellMode ProcessHiddenCellMode { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
        public void BeginInit(bool suspendLayout) { }
        public void EndInit(bool resumeLayout) { }
        internal override IEnumerable<string> PrintedText(ReportContext ctx) => Children(ctx);
    }

    public class XRPanel : XRControl { }

    public class XRLine : XRControl
    {
        public int LineWidth { get; set; } = 1;
        public DXDashStyle LineStyle { get; set; }
        public LineDirection LineDirection { get; set; }
        /// <summary>
        /// A line prints as twenty dashes of text whatever its direction, width or style, instead
        /// of being drawn.
        /// </summary>
        internal override IEnumerable<string> PrintedText(ReportContext ctx) { yield return new string('-', 20); }
    }

    public class XRPageInfo : XRLabel
    {
        public PageInfo PageInfo { get; set; } = PageInfo.NumberOfTotal;
        internal override IEnumerable<string> PrintedText(ReportContext ctx)
        {
            var fmt = string.IsNullOrEmpty(TextFormatString) ? null : TextFormatString;
            // The stub does not paginate, so the page number and page count are both always 1,
            // unlike DevExpress, which shows the real page number and total.
            switch (PageInfo)
            {
                case PageInfo.DateTime: yield return fmt == null ? DateTime.Now.ToString() : string.Format(fmt, DateTime.Now); break;
                case PageInfo.UserName: yield return Environment.UserName; break;
                case PageInfo.Number: yield return fmt == null ? "1" : string.Format(fmt, 1); break;
                case PageInfo.NumberOfTotal: yield return fmt == null ? "1 / 1" : string.Format(fmt, 1, 1); break;
                default: foreach (var s in base.PrintedText(ctx)) yield return s; break;
            }
        }
    }

    public class XRPictureBox : XRControl
    {
        public Image Image { get => ImageSource?.Image; set => ImageSource = value == null ? null : new XtraPrinting.Drawing.ImageSource(value); }
        public XtraPrinting.Drawing.ImageSource ImageSource { get; set; }
        public string ImageUrl { get; set; }
        public ImageAlignment ImageAlignment { get; set; }
        public ImageSizeMode Sizing { get; set; }

        internal override void SetProperty(string property, object value)
        {
            if (property == "ImageSource" || property == "Image")
                ImageSource = value is byte[] bytes ? new XtraPrinting.Drawing.ImageSource(bytes) : value is Image img ? new XtraPrinting.Drawing.ImageSource(img) : value as XtraPrinting.Drawing.ImageSource;
            else base.SetProperty(property, value);
        }
        /// <summary>
        /// A picture prints only an image marker when it has an image, with no sizing or alignment
        /// applied.
        /// </summary>
        internal override IEnumerable<string> PrintedText(ReportContext ctx) { if (ImageSource?.Image != null) yield return "[image]"; }
    }

    public class XRBarCode : XRControl
    {
        public bool AutoModule { get; set; }
        public bool ShowText { get; set; } = true;
        public float Module { get; set; } = 2f;
        public XtraPrinting.BarCode.BarCodeOrientation BarCodeOrientation { get; set; }
        public XtraPrinting.BarCode.BarCodeGeneratorBase Symbology { get; set; }
        /// <summary>
        /// The bar code prints its Text in brackets instead of bars, and ShowText is ignored.
        /// </summary>
        internal override IEnumerable<string> PrintedText(ReportContext ctx) { if (!string.IsNullOrEmpty(Text)) yield return "[" + Text + "]"; }
    }

    /// <summary>A report chart: keeps its series (the charts stand-in's series objects) and prints their names.</summary>
    public class XRChart : XRControl
    {
        public List<object> Series { get; } = new List<object>();
        /// <summary>
        /// A chart prints only the text of its series objects, with no points or drawing.
        /// </summary>
        internal override IEnumerable<string> PrintedText(ReportContext ctx) { if (Series.Count > 0) yield return "[chart: " + string.Join(", ", Series) + "]"; }
    }

    /// <summary>
    /// No PDF content is read or printed; only the inherited Text, if any, appears in the output.
    /// </summary>
    public class XRPdfContent : XRControl
    {
        public object Source { get; set; }
        public string SourceUrl { get; set; }
        /// <summary>Whether the PDF's pages print as pages of their own rather than inside the band (kept).</summary>
        public bool GenerateOwnPages { get; set; }
    }

    public class XRControlStyle : Component
    {
        public string Name { get; set; }
        public PaddingInfo Padding { get; set; } = new PaddingInfo();
        public Color BackColor { get; set; } = Color.Empty;
        public Color ForeColor { get; set; } = Color.Empty;
        public Color BorderColor { get; set; } = Color.Empty;
        public BorderSide Borders { get; set; }
        public DXFont Font { get; set; }
        public TextAlignment TextAlignment { get; set; }
    }

    public class XRControlStyleSheet : Collection<XRControlStyle>
    {
        public void AddRange(IEnumerable<XRControlStyle> items) { foreach (var i in items) Add(i); }
        public XRControlStyle this[string name] => this.FirstOrDefault(s => s.Name == name);
    }

    public class XRWatermark : XtraPrinting.Drawing.Watermark { }

    public class CalculatedField : Component
    {
        public CalculatedField() { }
        public CalculatedField(object dataSource, string dataMember) { DataSource = dataSource; DataMember = dataMember; }
        public string Name { get; set; }
        public string Expression { get; set; }
        public string DataMember { get; set; }
        public object DataSource { get; set; }
        public string DisplayName { get; set; }
    }

    public class CalculatedFieldCollection : Collection<CalculatedField>
    {
        public void AddRange(IEnumerable<CalculatedField> items) { foreach (var i in items) Add(i); }
    }

    public class GroupField
    {
        public GroupField() { }
        public GroupField(string fieldName) { FieldName = fieldName; }
        public GroupField(string fieldName, XRColumnSortOrder sortOrder) { FieldName = fieldName; SortOrder = sortOrder; }
        public string FieldName { get; set; }
        public XRColumnSortOrder SortOrder { get; set; } = XRColumnSortOrder.Ascending;
    }

    public class GroupFieldCollection : Collection<GroupField>
    {
        public void AddRange(IEnumerable<GroupField> items) { foreach (var i in items) Add(i); }
    }
}
