// Stands in for DevExpress.XtraReports.UI.XtraReport and ReportPrintTool: the report keeps its bands,
// styles and parameters; CreateDocument fills its controls row by row into a plain text document.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using DevExpress.Drawing;
using DevExpress.Drawing.Printing;
using DevExpress.XtraPrinting;
using DevExpress.XtraPrinting.Drawing;

namespace DevExpress.XtraReports.UI
{
    public class WatermarkCollection : Collection<Watermark>
    {
        public void AddRange(IEnumerable<Watermark> items) { foreach (var i in items) Add(i); }
    }

    public class ComponentCollection : Collection<IComponent>
    {
        public void AddRange(IEnumerable<IComponent> items) { foreach (var i in items) Add(i); }
    }

    public class FormattingRuleSheet : Collection<FormattingRule>
    {
        public void AddRange(IEnumerable<FormattingRule> items) { foreach (var i in items) Add(i); }
    }

    public class XtraReport : XtraReportBase, ISupportInitialize, ICommandHandler, IReport
    {
        private PrintingSystemBase printingSystem;
        public XtraReport() { WidthF = 0; }
        public PrintingSystemBase PrintingSystem => printingSystem ?? (printingSystem = new XtraPrinting.PrintingSystem());
        public PageList Pages => PrintingSystem.Pages;
        public DXPaperKind PaperKind { get => PrintingSystem.PageSettings.PaperKind; set => PrintingSystem.PageSettings.PaperKind = value; }
        public string PaperName { get; set; }
        public DXMargins Margins { get; set; } = new DXMargins(100, 100, 100, 100);
        public int PageWidth { get; set; } = 850;
        public int PageHeight { get; set; } = 1100;
        public bool Landscape { get => PrintingSystem.PageSettings.Landscape; set => PrintingSystem.PageSettings.Landscape = value; }
        public string PrinterName { get => PrintingSystem.PageSettings.PrinterName; set => PrintingSystem.PageSettings.PrinterName = value; }
        public string Version { get; set; }
        public string DisplayName { get; set; }
        public RightToLeftLayout RightToLeftLayout { get; set; }
        public ReportUnit ReportUnit { get; set; }
        public float SnapGridSize { get; set; }
        public bool RequestParameters { get; set; } = true;
        public PageWatermark Watermark => PrintingSystem.Watermark;
        public WatermarkCollection Watermarks { get; } = new WatermarkCollection();
        public XRControlStyleSheet StyleSheet { get; } = new XRControlStyleSheet();
        public Parameters.ParameterPanelLayoutItemCollection ParameterPanelLayoutItems { get; } = new Parameters.ParameterPanelLayoutItemCollection();
        public ComponentCollection ComponentStorage { get; } = new ComponentCollection();
        public FormattingRuleSheet FormattingRuleSheet { get; } = new FormattingRuleSheet();

        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>The report's lines: BeforePrint of the report, then its bands over its data, then AfterPrint.</summary>
        internal List<string> BuildLines()
        {
            if (!RaiseBeforePrint()) return new List<string>();
            var ctx = new ReportContext(this);
            var lines = PrintRows(ctx, ReportContext.RowsOf(DataSource, DataMember)).ToList();
            RaiseAfterPrint();
            return lines;
        }

        public void CreateDocument() => CreateDocument(false);
        /// <summary>
        /// buildPagesInBackground is ignored here. The stub always builds the whole document before
        /// returning, unlike XtraReports, which can build pages in the background when this is
        /// true.
        /// </summary>
        public void CreateDocument(bool buildPagesInBackground)
        {
            building = true;
            try { PrintingSystem.SetLines(BuildLines()); }
            catch (Exception ex) when (PrintingSystem.RaiseCreateDocumentException(ex)) { }
            finally { building = false; }
            var modifications = pendingModifications.ToList();
            pendingModifications.Clear();
            foreach (var m in modifications) m(new DocumentModifier(PrintingSystem));
        }

        private bool building;
        private readonly List<Action<DocumentModifier>> pendingModifications = new List<Action<DocumentModifier>>();
        /// <summary>Changes the built document (adds pages); asked while the document is being built, it runs once the pages are there.</summary>
        public void ModifyDocument(Action<DocumentModifier> modify)
        {
            if (modify == null) return;
            if (building) { pendingModifications.Add(modify); return; }
            EnsureDocument();
            modify(new DocumentModifier(PrintingSystem));
        }

        private void EnsureDocument() { if (Pages.Count == 0) CreateDocument(); }
        private string Title => string.IsNullOrEmpty(DisplayName) ? Name ?? GetType().Name : DisplayName;

        public void ShowPreview() { EnsureDocument(); PlainExport.ShowPreview(PrintingSystem, Title, false); }
        public void ShowPreviewDialog() { EnsureDocument(); PlainExport.ShowPreview(PrintingSystem, Title, true); }
        /// <summary>
        /// This shows the same plain preview as ShowPreview; there is no ribbon toolbar here.
        /// </summary>
        public void ShowRibbonPreview() => ShowPreview();
        public void ShowRibbonPreviewDialog() => ShowPreviewDialog();
        public void Print() => Print(PrinterName);
        public void Print(string printerName) { EnsureDocument(); PlainExport.Print(PrintingSystem, printerName, false); }
        /// <summary>
        /// This always returns true here, whatever happens in the dialog, while the real method
        /// reports whether the user chose to print.
        /// </summary>
        public bool? PrintDialog() { EnsureDocument(); PlainExport.Print(PrintingSystem, PrinterName, true); return true; }

        public void ExportToPdf(string path) => ExportToPdf(path, null);
        public void ExportToPdf(string path, PdfExportOptions options) { EnsureDocument(); PrintingSystem.ExportToPdf(path, options); }
        public void ExportToPdf(Stream stream) => ExportToPdf(stream, null);
        public void ExportToPdf(Stream stream, PdfExportOptions options) { EnsureDocument(); PrintingSystem.ExportToPdf(stream, options); }
        public void ExportToText(Stream stream, TextExportOptions options) { EnsureDocument(); PrintingSystem.ExportToText(stream, options); }
        public void ExportToXlsx(string path) => ExportToXlsx(path, null);
        public void ExportToXlsx(string path, XlsxExportOptions options) { EnsureDocument(); PrintingSystem.ExportToXlsx(path, options); }
        public void ExportToXlsx(Stream stream, XlsxExportOptions options = null) { EnsureDocument(); PrintingSystem.ExportToXlsx(stream, options); }

        /// <summary>Writes the layout: each named control's text, place, size and visibility, and the parameters' values.</summary>
        public void SaveLayoutToXml(Stream stream)
        {
            var root = new XElement("XtraReportsLayout", new XAttribute("Name", Name ?? ""), new XAttribute("DisplayName", DisplayName ?? ""));
            foreach (var c in AllControls<XRControl>().Where(c => !string.IsNullOrEmpty(c.Name)))
                root.Add(new XElement("Control", new XAttribute("Name", c.Name), new XAttribute("Text", c.Text ?? ""), new XAttribute("Visible", c.Visible),
                    new XAttribute("Left", c.LeftF), new XAttribute("Top", c.TopF), new XAttribute("Width", c.WidthF), new XAttribute("Height", c.HeightF)));
            foreach (var p in Parameters) root.Add(new XElement("Parameter", new XAttribute("Name", p.Name ?? ""), new XAttribute("Value", p.ValueInfo ?? "")));
            root.Save(stream);
        }
        public void SaveLayoutToXml(string path) { using (var fs = File.Create(path)) SaveLayoutToXml(fs); }

        /// <summary>Reads a layout written by SaveLayoutToXml back onto the controls with the same names.</summary>
        public void LoadLayoutFromXml(Stream stream) => LoadLayoutFromXml(stream, true);
        /// <summary>
        /// Only the display name and the text, visibility, place and size of controls found by name
        /// are read here, from the format SaveLayoutToXml writes. The real method restores a whole
        /// report layout.
        /// </summary>
        public void LoadLayoutFromXml(Stream stream, bool throwOnError)
        {
            XElement root;
            try { root = XElement.Load(stream); }
            catch (Exception) when (!throwOnError) { return; }
            var dn = (string)root.Attribute("DisplayName");
            if (!string.IsNullOrEmpty(dn)) DisplayName = dn;
            foreach (var e in root.Elements("Control"))
            {
                var c = FindControl((string)e.Attribute("Name"), false);
                if (c == null) continue;
                c.Text = (string)e.Attribute("Text");
                c.Visible = (bool?)e.Attribute("Visible") ?? c.Visible;
                c.LeftF = (float?)e.Attribute("Left") ?? c.LeftF; c.TopF = (float?)e.Attribute("Top") ?? c.TopF;
                c.WidthF = (float?)e.Attribute("Width") ?? c.WidthF; c.HeightF = (float?)e.Attribute("Height") ?? c.HeightF;
            }
        }
        public void LoadLayoutFromXml(string path) { using (var fs = File.OpenRead(path)) LoadLayoutFromXml(fs, true); }
        public void LoadLayout(Stream stream) => LoadLayoutFromXml(stream, true);
        public void LoadLayout(string path) => LoadLayoutFromXml(path);
        public void SaveLayout(Stream stream) => SaveLayoutToXml(stream);

        /// <summary>
        /// loadState is ignored here, and unreadable input yields an empty report. The real method
        /// loads a full saved report definition.
        /// </summary>
        public static XtraReport FromStream(Stream stream, bool loadState = true)
        {
            var r = new XtraReport();
            r.LoadLayoutFromXml(stream, false);
            return r;
        }
    }

    /// <summary>Shows or prints a report through the plain preview.</summary>
    public class ReportPrintTool : IDisposable
    {
        public ReportPrintTool(IReport report) { Report = report as XtraReport; }
        public ReportPrintTool(IReport report, bool createDocument) : this(report) { if (createDocument) Report?.CreateDocument(); }
        public XtraReport Report { get; }
        public PrintingSystemBase PrintingSystem => Report.PrintingSystem;
        public void ShowPreview() => Report.ShowPreview();
        public void ShowPreviewDialog() => Report.ShowPreviewDialog();
        public void ShowRibbonPreview() => Report.ShowPreview();
        public void ShowRibbonPreviewDialog() => Report.ShowPreviewDialog();
        public void Print() => Report.Print();
        public void Print(string printerName) => Report.Print(printerName);
        public bool? PrintDialog() => Report.PrintDialog();
        /// <summary>
        /// This frees nothing here, while the real tool disposes its preview resources.
        /// </summary>
        public void Dispose() { }
    }

    public interface IReport { }
}
