// Stands in for DevExpress.XtraCharts: the chart keeps its series, points, views, diagram and legend as set;
// series bound to a data source take their points from its rows; the control itself draws plain bars.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraCharts
{
    public enum ViewType { Bar, StackedBar, FullStackedBar, SideBySideStackedBar, Point, Bubble, Line, StepLine, Spline, ScatterLine, Area, SplineArea, StackedArea, Pie, Doughnut, Funnel, Pie3D, Doughnut3D }
    public enum ScaleType { Qualitative, Numerical, DateTime, Auto, TimeSpan }
    public enum LegendAlignmentHorizontal { Left, LeftOutside, Center, Right, RightOutside }
    public enum LegendAlignmentVertical { Top, TopOutside, Center, Bottom, BottomOutside }
    public enum LegendDirection { TopToBottom, BottomToTop, LeftToRight, RightToLeft }

    public class ChartControl : Control, ISupportInitialize
    {
        private Diagram diagram;
        private readonly XYDiagram xyDiagram = new XYDiagram();
        private readonly SimpleDiagram simpleDiagram = new SimpleDiagram();
        private object dataSource;

        public ChartControl()
        {
            Series = new SeriesCollection(this);
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer, true);
        }

        public SeriesCollection Series { get; }
        public Series[] SeriesSerializable
        {
            get => Series.ToArray();
            set { Series.Clear(); if (value != null) Series.AddRange(value); }
        }
        /// <summary>The diagram set, or else the one the first series' view needs (none with axes for pie, doughnut, funnel).</summary>
        public Diagram Diagram
        {
            get
            {
                if (diagram != null) return diagram;
                var view = Series.Count > 0 ? Series[0].View : null;
                return view is PieSeriesView || view is FunnelSeriesView ? (Diagram)simpleDiagram : xyDiagram;
            }
            set { diagram = value; Invalidate(); }
        }
        public Legend Legend { get; } = new Legend();
        public ChartBorderOptions BorderOptions { get; } = new ChartBorderOptions();
        public EmptyChartText EmptyChartText { get; } = new EmptyChartText();
        public string SeriesDataMember { get; set; }
        public object DataSource { get => dataSource; set { dataSource = value; RefreshData(); } }

        /// <summary>Rebinds every series that has a data source (its own or the chart's) and redraws.</summary>
        public void RefreshData()
        {
            foreach (var s in Series) s.Bind(s.DataSource ?? dataSource);
            Invalidate();
        }

        public ChartHitInfo CalcHitInfo(Point pt) => CalcHitInfo(pt, false);
        /// <summary>
        /// Only the stub's bars can be hit, so the result holds either a series and its point or
        /// two nulls; DevExpress hit info also reports the legend, axes, diagram and other chart
        /// elements.
        /// </summary>
        public ChartHitInfo CalcHitInfo(Point pt, bool useCache)
        {
            foreach (var hit in BarLayout())
                if (hit.Item1.Contains(pt)) return new ChartHitInfo(hit.Item2, hit.Item3);
            return new ChartHitInfo(null, null);
        }

        public void BeginInit() { }
        public void EndInit() { Invalidate(); }

        internal void Changed() { Invalidate(); }

        // The plain renderer: one bar per point of each visible series, side by side.
        private List<Tuple<Rectangle, Series, SeriesPoint>> BarLayout()
        {
            var list = new List<Tuple<Rectangle, Series, SeriesPoint>>();
            var shown = Series.Where(s => s.Visible && s.Points.Count > 0).ToList();
            if (shown.Count == 0) return list;
            var max = shown.SelectMany(s => s.Points).Select(p => Math.Abs(p.Values.FirstOrDefault())).DefaultIfEmpty(0).Max();
            if (max <= 0) max = 1;
            var area = Rectangle.Inflate(ClientRectangle, -8, -8);
            int slots = shown.Max(s => s.Points.Count) * shown.Count;
            int w = Math.Max(1, area.Width / Math.Max(1, slots));
            for (int si = 0; si < shown.Count; si++)
                for (int pi = 0; pi < shown[si].Points.Count; pi++)
                {
                    var p = shown[si].Points[pi];
                    int h = (int)(area.Height * Math.Abs(p.Values.FirstOrDefault()) / max);
                    var r = new Rectangle(area.Left + (pi * shown.Count + si) * w, area.Bottom - h, Math.Max(1, w - 2), h);
                    list.Add(Tuple.Create(r, shown[si], p));
                }
            return list;
        }

        /// <summary>
        /// Every visible series is drawn as plain bars in its view colour, whatever its view type,
        /// and the diagram, axes, legend and labels are never drawn; DevExpress draws lines, areas,
        /// pies and funnels according to each series' view, and draws the axes and legend from
        /// these settings.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var bars = BarLayout();
            if (bars.Count == 0)
            {
                TextRenderer.DrawText(e.Graphics, EmptyChartText.Text ?? "", Font, ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
                return;
            }
            foreach (var b in bars)
            {
                var c = b.Item2.View?.Color ?? Color.Empty;
                using (var brush = new SolidBrush(c.IsEmpty ? Color.SteelBlue : c)) e.Graphics.FillRectangle(brush, b.Item1);
            }
        }
    }

    public class ChartHitInfo
    {
        internal ChartHitInfo(Series series, SeriesPoint point) { Series = series; SeriesPoint = point; }
        public Series Series { get; }
        public SeriesPoint SeriesPoint { get; }
    }

    public class ChartBorderOptions
    {
        public DefaultBoolean Visibility { get; set; } = DefaultBoolean.Default;
        public Color Color { get; set; }
    }

    public class EmptyChartText
    {
        public string Text { get; set; } = "";
    }

    public class Legend
    {
        public DefaultBoolean Visibility { get; set; } = DefaultBoolean.Default;
        public LegendAlignmentHorizontal AlignmentHorizontal { get; set; } = LegendAlignmentHorizontal.RightOutside;
        public LegendAlignmentVertical AlignmentVertical { get; set; }
        public LegendDirection Direction { get; set; }
        public Font Font { get; set; }
        public Color BackColor { get; set; }
        public Color TextColor { get; set; }
    }

    public class SeriesCollection : Collection<Series>
    {
        private readonly ChartControl chart;
        internal SeriesCollection(ChartControl chart) { this.chart = chart; }
        public void AddRange(Series[] series) { foreach (var s in series) Add(s); }
        public Series this[string name] => this.FirstOrDefault(s => s.Name == name);
        public Series[] ToArray() => this.ToList().ToArray();
        protected override void InsertItem(int index, Series s) { base.InsertItem(index, s); s.Owner = chart; chart.Changed(); }
        protected override void RemoveItem(int index) { this[index].Owner = null; base.RemoveItem(index); chart.Changed(); }
        protected override void ClearItems() { foreach (var s in this) s.Owner = null; base.ClearItems(); chart.Changed(); }
        protected override void SetItem(int index, Series s) { RemoveItem(index); InsertItem(index, s); }
    }

    public class SeriesBase : ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        private SeriesViewBase view;
        internal ChartControl Owner;
        public SeriesViewBase View { get => view; set { view = value; Owner?.Changed(); } }
    }

    public class Series : SeriesBase
    {
        private bool visible = true;
        private object dataSource;

        public Series() { Points = new SeriesPointCollection(this); View = new SideBySideBarSeriesView(); }
        public Series(string name, ViewType viewType) : this() { Name = name; View = SeriesViewBase.Create(viewType); }

        public string Name { get; set; }
        public SeriesPointCollection Points { get; }
        public bool Visible { get => visible; set { visible = value; Owner?.Changed(); } }
        public ScaleType ArgumentScaleType { get; set; } = ScaleType.Auto;
        public ScaleType ValueScaleType { get; set; } = ScaleType.Numerical;
        public DefaultBoolean LabelsVisibility { get; set; } = DefaultBoolean.Default;
        public SeriesLabel Label { get; } = new SeriesLabel();
        public string LegendTextPattern { get; set; }
        public string ArgumentDataMember { get; set; }
        public string ValueDataMembersSerializable { get; set; }
        public object Tag { get; set; }

        /// <summary>Setting a data source replaces the points with one per row (argument and value members).</summary>
        public object DataSource { get => dataSource; set { dataSource = value; Bind(value); } }

        internal void Bind(object source)
        {
            if (source == null || string.IsNullOrEmpty(ArgumentDataMember) || string.IsNullOrEmpty(ValueDataMembersSerializable)) return;
            var valueMembers = ValueDataMembersSerializable.Split(';').Select(v => v.Trim()).Where(v => v != "").ToArray();
            Points.Clear();
            IEnumerable rows = source is DataTable t ? t.DefaultView : source as IEnumerable;
            if (rows == null) return;
            foreach (var row in rows)
            {
                var props = TypeDescriptor.GetProperties(row);
                var arg = props[ArgumentDataMember]?.GetValue(row);
                var values = valueMembers.Select(m => { var v = props[m]?.GetValue(row); return v == null || v is DBNull ? 0d : Convert.ToDouble(v); }).ToArray();
                Points.Add(new SeriesPoint(arg, values));
            }
        }
    }

    public class SeriesLabel
    {
        public string TextPattern { get; set; }
    }

    public class SeriesPointCollection : Collection<SeriesPoint>
    {
        private readonly Series series;
        internal SeriesPointCollection(Series series) { this.series = series; }
        public void AddRange(SeriesPoint[] points) { foreach (var p in points) Add(p); }
        protected override void InsertItem(int index, SeriesPoint p) { base.InsertItem(index, p); series.Owner?.Changed(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); series.Owner?.Changed(); }
        protected override void ClearItems() { base.ClearItems(); series.Owner?.Changed(); }
    }

    public class SeriesPoint
    {
        public SeriesPoint() { Values = new double[0]; }
        public SeriesPoint(object argument, params double[] values) { Argument = argument; Values = values ?? new double[0]; }
        public object Argument { get; set; }
        public double[] Values { get; set; }
        public object Tag { get; set; }
    }

    public abstract class SeriesViewBase : ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public Color Color { get; set; } = Color.Empty;

        /// <summary>
        /// Several view types share one view class here. Every line kind gives LineSeriesView, and
        /// Area and StackedArea give SplineAreaSeriesView. The 3D pie and doughnut types give the
        /// flat views, and Point, Bubble and the stacked bars fall through to
        /// SideBySideBarSeriesView. DevExpress creates a separate view class for each of these
        /// types.
        /// </summary>
        internal static SeriesViewBase Create(ViewType type)
        {
            switch (type)
            {
                case ViewType.Line: case ViewType.StepLine: case ViewType.Spline: case ViewType.ScatterLine: return new LineSeriesView();
                case ViewType.SplineArea: case ViewType.Area: case ViewType.StackedArea: return new SplineAreaSeriesView();
                case ViewType.Pie: case ViewType.Pie3D: return new PieSeriesView();
                case ViewType.Doughnut: case ViewType.Doughnut3D: return new DoughnutSeriesView();
                case ViewType.Funnel: return new FunnelSeriesView();
                default: return new SideBySideBarSeriesView();
            }
        }
    }

    public class BarSeriesView : SeriesViewBase { }
    public class SideBySideBarSeriesView : BarSeriesView { }
    public class LineSeriesView : SeriesViewBase
    {
        public LineStyle LineStyle { get; } = new LineStyle();
    }

    public class LineStyle
    {
        public int Thickness { get; set; } = 1;
    }
    public class SplineAreaSeriesView : SeriesViewBase
    {
        public byte Transparency { get; set; }
    }
    public class PieSeriesView : SeriesViewBase { }
    public class DoughnutSeriesView : PieSeriesView { }
    public class FunnelSeriesView : SeriesViewBase { }

    public enum AxisAlignment { Near, Far, Zero }

    public abstract class Diagram { }

    public class SimpleDiagram : Diagram { }

    public class XYDiagramPane
    {
        public Color BackColor { get; set; }
        public Color BorderColor { get; set; }
    }

    public class XYDiagram : Diagram, ISupportInitialize
    {
        public bool Rotated { get; set; }
        public XYDiagramPane DefaultPane { get; } = new XYDiagramPane();
        public AxisX AxisX { get; } = new AxisX();
        public AxisY AxisY { get; } = new AxisY();
        public void BeginInit() { }
        public void EndInit() { }
    }

    public abstract class Axis
    {
        public AxisRange VisualRange { get; } = new AxisRange();
        public AxisRange WholeRange { get; } = new AxisRange();
        public AxisTitle Title { get; } = new AxisTitle();
        public AxisLabel Label { get; } = new AxisLabel();
        public DefaultBoolean Visibility { get; set; } = DefaultBoolean.Default;
        public QualitativeScaleOptions QualitativeScaleOptions { get; } = new QualitativeScaleOptions();
        public string VisibleInPanesSerializable { get; set; }
        public Color Color { get; set; }
        public bool Reverse { get; set; }
        public AxisAlignment Alignment { get; set; }
    }
    public class AxisX : Axis { }
    public class AxisY : Axis { }

    public class AxisRange
    {
        public bool Auto { get; set; } = true;
    }

    public class AxisTitle
    {
        public string Text { get; set; }
        public DefaultBoolean Visibility { get; set; } = DefaultBoolean.Default;
    }

    public class AxisLabel
    {
        public bool Visible { get; set; } = true;
        public string TextPattern { get; set; }
        public int Angle { get; set; }
        public Font Font { get; set; }
        public Color TextColor { get; set; }
        public ResolveOverlappingOptions ResolveOverlappingOptions { get; } = new ResolveOverlappingOptions();
    }

    public class ResolveOverlappingOptions
    {
        public bool AllowRotate { get; set; } = true;
        public bool AllowStagger { get; set; } = true;
        public bool AllowHide { get; set; } = true;
        public int MinIndent { get; set; }
    }

    public class QualitativeScaleOptions
    {
        public bool AutoGrid { get; set; } = true;
    }
}
