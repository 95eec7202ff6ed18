// Stands in for DevExpress.XtraReports.UI bands: each band keeps its controls and prints them as lines.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace DevExpress.XtraReports.UI
{
    public enum MultiColumnMode { None, UseColumnCount, UseColumnWidth }

    /// <summary>
    /// Kept only: the detail band always prints in one column whatever the mode, unlike DevExpress,
    /// which lays the detail out in the set number or width of columns.
    /// </summary>
    public class MultiColumn
    {
        public MultiColumnMode Mode { get; set; }
        public int ColumnCount { get; set; } = 1;
        public float ColumnWidth { get; set; }
        public float ColumnSpacing { get; set; }
    }

    public class SubBandCollection : Collection<SubBand>
    {
        private readonly Band owner;
        internal SubBandCollection(Band owner) { this.owner = owner; }
        public void AddRange(IEnumerable<SubBand> items) { foreach (var i in items) Add(i); }
        protected override void InsertItem(int index, SubBand item) { base.InsertItem(index, item); item.Parent = owner; }
    }

    public class Band : XRControl
    {
        private SubBandCollection subBands;
        public Band() { WidthF = 0; HeightF = 100f; }
        public virtual BandKind BandKind => BandKind.Detail;
        public SubBandCollection SubBands => subBands ?? (subBands = new SubBandCollection(this));
        public PageBreak PageBreak { get; set; }
        public bool Expanded { get; set; } = true;
        public PrintOnPages PrintOn { get; set; }
        public int Level { get; set; }

        /// <summary>The band's lines for the current row: controls at one height share a line; table rows keep their own lines.</summary>
        internal virtual IEnumerable<string> PrintBand(ReportContext ctx)
        {
            // Bands here return plain text lines for the current row; PageBreak, PrintOn and
            // Expanded are kept but never read, while DevExpress lays bands out on pages and
            // honours them.
            BindToRow(ctx);
            if (!Visible || !RaiseBeforePrint()) return Enumerable.Empty<string>();
            var items = new List<(int top, int seq, string text)>();
            int seq = 0;
            foreach (var c in ctx.Order(Controls))
            {
                c.BindToRow(ctx);
                if (!c.Visible || !c.RaiseBeforePrint() || !c.Visible) continue;
                var parts = c.PrintedText(ctx).ToList();
                if (c is XRTable) foreach (var p in parts) items.Add(((int)Math.Round(c.TopF), ++seq, p));
                else if (parts.Count > 0) items.Add(((int)Math.Round(c.TopF), 0, string.Join(" ", parts)));
                c.RaiseAfterPrint();
            }
            var lines = items.GroupBy(i => (i.top, i.seq)).OrderBy(g => g.Key.top).ThenBy(g => g.Key.seq).Select(g => string.Join(" | ", g.Select(i => i.text))).ToList();
            foreach (var sub in SubBands) lines.AddRange(sub.PrintBand(ctx));
            RaiseAfterPrint();
            return lines;
        }
    }

    public class TopMarginBand : Band { public override BandKind BandKind => BandKind.TopMargin; }
    public class BottomMarginBand : Band { public override BandKind BandKind => BandKind.BottomMargin; }
    public class ReportHeaderBand : Band { public override BandKind BandKind => BandKind.ReportHeader; }
    public class ReportFooterBand : Band { public override BandKind BandKind => BandKind.ReportFooter; }
    public class PageHeaderBand : Band { public override BandKind BandKind => BandKind.PageHeader; }
    public class PageFooterBand : Band { public override BandKind BandKind => BandKind.PageFooter; }
    public class SubBand : Band { public override BandKind BandKind => BandKind.SubBand; }

    public class DetailBand : Band
    {
        public override BandKind BandKind => BandKind.Detail;
        public MultiColumn MultiColumn { get; } = new MultiColumn();
    }

    public class GroupHeaderBand : Band
    {
        public override BandKind BandKind => BandKind.GroupHeader;
        public GroupFieldCollection GroupFields { get; } = new GroupFieldCollection();
        /// <summary>
        /// Kept only: with no pages in this stub nothing repeats, unlike DevExpress, which reprints
        /// the group header on each page the group spans.
        /// </summary>
        public bool RepeatEveryPage { get; set; }
        public GroupUnion GroupUnion { get; set; }
    }

    public class GroupFooterBand : Band
    {
        public override BandKind BandKind => BandKind.GroupFooter;
        public bool RepeatEveryPage { get; set; }
    }

    public class BandCollection : Collection<Band>
    {
        private readonly XtraReportBase owner;
        internal BandCollection(XtraReportBase owner) { this.owner = owner; }
        public void AddRange(IEnumerable<Band> items) { foreach (var i in items.ToList()) Add(i); }
        public Band this[BandKind kind] => this.FirstOrDefault(b => b.BandKind == kind);
        public Band this[string name] => this.FirstOrDefault(b => b.Name == name);
        public Band GetBandByType(Type type) => this.FirstOrDefault(b => type.IsInstanceOfType(b));
        protected override void InsertItem(int index, Band item) { base.InsertItem(index, item); item.Parent = owner; }
    }

    /// <summary>A report or detail report: its bands, printed once per row of its data.</summary>
    public class XtraReportBase : Band
    {
        public XtraReportBase() { Bands = new BandCollection(this); }
        public BandCollection Bands { get; }
        public object DataSource { get; set; }
        public string DataMember { get; set; }
        public string FilterString { get; set; }
        public Parameters.ParameterCollection Parameters { get; } = new Parameters.ParameterCollection();
        public CalculatedFieldCollection CalculatedFields { get; } = new CalculatedFieldCollection();
        private ReportContext current;
        private object currentRow;

        /// <summary>A field of the row this report (or detail report) is printing now.</summary>
        public object GetCurrentColumnValue(string columnName) => current?.FieldOf(currentRow, columnName);

        public IEnumerable<T> AllControls<T>() where T : XRControl
        {
            foreach (var band in Bands)
            {
                if (band is T tb) yield return tb;
                foreach (var c in Walk(band)) if (c is T t) yield return t;
            }
        }

        internal static IEnumerable<XRControl> Walk(XRControl parent)
        {
            var children = parent.Controls.Cast<XRControl>().ToList();
            if (parent is Band b) children.AddRange(b.SubBands);
            if (parent is XtraReportBase r) children.AddRange(r.Bands);
            foreach (var c in children) { yield return c; foreach (var d in Walk(c)) yield return d; }
        }

        /// <summary>The report body: header bands, each row's detail (with groups and detail reports), footer bands.</summary>
        internal IEnumerable<string> PrintRows(ReportContext ctx, IList rows)
        {
            var lines = new List<string>();
            var outer = (ctx.Rows, ctx.Row, ctx.Index, ctx.InDetail);
            // FilterString is never applied, so every row prints, unlike DevExpress, which filters
            // the report's data by it.
            ctx.Rows = rows; ctx.Index = -1; ctx.InDetail = false;
            ctx.Row = rows.Count > 0 ? rows[0] : null;
            current = ctx;
            void Print(BandKind kind) { currentRow = ctx.Row; foreach (var b in Bands.Where(x => x.BandKind == kind)) lines.AddRange(b.PrintBand(ctx)); }
            // Page header and page footer print once around the whole body here, while DevExpress
            // prints them on every page.
            Print(BandKind.TopMargin); Print(BandKind.ReportHeader); Print(BandKind.PageHeader);
            // Only the lowest-level group header that has fields groups the rows, in the order
            // each group first appears; GroupField.SortOrder and the other group headers are
            // ignored, unlike DevExpress, which sorts rows by the group fields and nests every
            // group level.
            var header = Bands.OfType<GroupHeaderBand>().OrderBy(g => g.Level).FirstOrDefault(g => g.GroupFields.Count > 0);
            var groups = header == null
                ? new List<List<object>> { rows.Cast<object>().ToList() }
                : rows.Cast<object>().GroupBy(r => string.Join("\u0001", header.GroupFields.Select(f => Convert.ToString(ctx.FieldOf(r, f.FieldName))))).Select(g => g.ToList()).ToList();
            int index = 0;
            foreach (var group in groups)
            {
                if (group.Count == 0) continue;
                ctx.Row = group[0]; ctx.InDetail = false;
                Print(BandKind.GroupHeader);
                foreach (var row in group)
                {
                    ctx.Row = row; ctx.Index = index++; ctx.InDetail = true;
                    Print(BandKind.Detail);
                    foreach (var detail in Bands.OfType<DetailReportBand>()) lines.AddRange(detail.PrintDetail(ctx));
                    ctx.InDetail = false;
                }
                ctx.Row = group[group.Count - 1];
                Print(BandKind.GroupFooter);
            }
            if (rows.Count == 0 && DataSource == null && !(this is DetailReportBand))
            {
                Print(BandKind.Detail);
                foreach (var detail in Bands.OfType<DetailReportBand>()) lines.AddRange(detail.PrintDetail(ctx));
            }
            ctx.Row = rows.Count > 0 ? rows[rows.Count - 1] : null; ctx.Index = rows.Count - 1; ctx.InDetail = false;
            Print(BandKind.ReportFooter); Print(BandKind.PageFooter); Print(BandKind.BottomMargin);
            (ctx.Rows, ctx.Row, ctx.Index, ctx.InDetail) = outer;
            return lines;
        }
    }

    public class DetailReportBand : XtraReportBase
    {
        public override BandKind BandKind => BandKind.DetailReport;

        internal IEnumerable<string> PrintDetail(ReportContext ctx)
        {
            BindToRow(ctx);
            if (!Visible || !RaiseBeforePrint()) return Enumerable.Empty<string>();
            var lines = PrintRows(ctx, ctx.ChildRows(this)).ToList();
            RaiseAfterPrint();
            return lines;
        }
    }
}
