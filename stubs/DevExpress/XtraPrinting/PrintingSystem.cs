// Stands in for DevExpress.XtraPrinting: the printing system that holds a built document as plain
// text pages, shows it in a plain preview, prints it through System.Drawing.Printing and exports it.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using DevExpress.XtraPrinting.Drawing;

namespace DevExpress.XtraPrinting
{
    /// <summary>One page of a built document: its lines of text.</summary>
    public class Page
    {
        public Page(IEnumerable<string> lines) { Lines = new List<string>(lines); }
        public List<string> Lines { get; }
        public int Index { get; internal set; }
    }

    public class PageList : Collection<Page>
    {
        public void AddRange(IEnumerable<Page> pages) { foreach (var p in pages.ToList()) Add(p); }
    }

    /// <summary>Changes a built document: pages of another document are appended as copies.</summary>
    public class DocumentModifier
    {
        private readonly PrintingSystemBase ps;
        internal DocumentModifier(PrintingSystemBase ps) { this.ps = ps; }
        public void AddPages(IEnumerable<Page> pages)
        {
            foreach (var p in pages.ToList()) ps.Pages.Add(new Page(p.Lines) { Index = ps.Pages.Count });
        }
    }

    public class Document
    {
        private readonly PrintingSystemBase owner;
        internal Document(PrintingSystemBase owner) { this.owner = owner; }
        public int AutoFitToPagesWidth { get; set; }
        public string Name { get; set; }
        public int PageCount => owner.Pages.Count;
        public PageList Pages => owner.Pages;
        public bool IsEmpty => owner.Pages.Count == 0;
    }

    public class PrintPreviewOptions { public string DefaultFileName { get; set; } = "Document"; }
    public class ExportOptions { public PrintPreviewOptions PrintPreview { get; } = new PrintPreviewOptions(); }
    public class ExportOptionsBase { }
    public class PdfDocumentOptions
    {
        public string Author { get; set; } = "";
        public string Title { get; set; } = "";
        public string Subject { get; set; } = "";
    }
    /// <summary>The document information written into the PDF's Info entry.</summary>
    public class PdfExportOptions : ExportOptionsBase { public PdfDocumentOptions DocumentOptions { get; } = new PdfDocumentOptions(); }
    public class TextExportOptions : ExportOptionsBase
    {
        public System.Text.Encoding Encoding { get; set; } = System.Text.Encoding.UTF8;
    }
    /// <summary>XLSX export options with the export type (the stand-in writes the same sheet for either type).</summary>
    public class XlsxExportOptionsEx : XlsxExportOptions
    {
        public DevExpress.Export.ExportType ExportType { get; set; }
    }
    public class XlsxExportOptions : ExportOptionsBase
    {
        public TextExportMode TextExportMode { get; set; }
        public string SheetName { get; set; }
    }

    public class XtraPageSettings
    {
        public bool Landscape { get; set; }
        /// <summary>
        /// PaperKind is kept but never applied: printing passes on only Landscape and PrinterName,
        /// and the PDF always uses one fixed page size, unlike DevExpress, which lays pages out for
        /// the paper kind.
        /// </summary>
        public DevExpress.Drawing.Printing.DXPaperKind PaperKind { get; set; } = DevExpress.Drawing.Printing.DXPaperKind.A4;
        public string PrinterName { get; set; }
    }

    public class PrintingSystemBase : Component
    {
        public const int LinesPerPage = 60;
        public PrintingSystemBase() { Document = new Document(this); }
        public PageList Pages { get; } = new PageList();
        public Document Document { get; }
        public PageWatermark Watermark { get; } = new PageWatermark();
        public ExportOptions ExportOptions { get; } = new ExportOptions();
        public XtraPageSettings PageSettings { get; } = new XtraPageSettings();
        public bool ShowMarginsWarning { get; set; } = true;
        public bool ShowPrintStatusDialog { get; set; } = true;
        /// <summary>The handlers the preview's commands go to while they are added.</summary>
        internal List<ICommandHandler> CommandHandlers { get; } = new List<ICommandHandler>();
        /// <summary>
        /// The handlers and the command visibility kept here are stored but never consulted by the
        /// plain preview, unlike DevExpress, where handlers receive the preview's commands and
        /// visibility hides them.
        /// </summary>
        public void AddCommandHandler(ICommandHandler handler) { if (handler != null && !CommandHandlers.Contains(handler)) CommandHandlers.Add(handler); }
        public void RemoveCommandHandler(ICommandHandler handler) { CommandHandlers.Remove(handler); }
        private readonly Dictionary<PrintingSystemCommand, CommandVisibility> commandVisibility = new Dictionary<PrintingSystemCommand, CommandVisibility>();
        /// <summary>Kept per command; a command never set is visible everywhere.</summary>
        public void SetCommandVisibility(PrintingSystemCommand[] commands, CommandVisibility visibility) { foreach (var c in commands) commandVisibility[c] = visibility; }
        public CommandVisibility GetCommandVisibility(PrintingSystemCommand command) => commandVisibility.TryGetValue(command, out var v) ? v : CommandVisibility.All;
        public event EventHandler AfterBuildPages;
        public event EventHandler<ExceptionEventArgs> CreateDocumentException;

        public void ClearContent() { Pages.Clear(); }

        /// <summary>Replaces the document with the given lines, cut into pages.</summary>
        internal void SetLines(IEnumerable<string> lines)
        {
            Pages.Clear();
            var all = lines.ToList();
            // Pages are fixed runs of LinesPerPage lines, and no lines still give one empty page;
            // e.g. 130 lines give pages of 60, 60 and 10. DevExpress instead breaks pages by paper
            // size, margins and content.
            for (int i = 0; i < all.Count || i == 0; i += LinesPerPage)
                Pages.Add(new Page(all.Skip(i).Take(LinesPerPage)) { Index = Pages.Count });
            AfterBuildPages?.Invoke(this, EventArgs.Empty);
        }

        internal bool RaiseCreateDocumentException(Exception ex)
        {
            var h = CreateDocumentException;
            if (h == null) return false;
            h(this, new ExceptionEventArgs(ex));
            return true;
        }

        /// <summary>All lines of all pages, with the watermark text first when it is set.</summary>
        internal IEnumerable<string> AllLines()
        {
            // The watermark becomes a bracketed first line in the preview, the printout and the
            // XLSX and text exports, unlike DevExpress, which draws it over each page; ExportToPdf
            // reads Pages and so leaves it out.
            if (!string.IsNullOrEmpty(Watermark.Text)) yield return "[" + Watermark.Text + "]";
            foreach (var p in Pages) foreach (var l in p.Lines) yield return l;
        }

        public void ExportToPdf(string path) => ExportToPdf(path, null);
        public void ExportToPdf(string path, PdfExportOptions options) { using (var fs = File.Create(path)) ExportToPdf(fs, options); }
        public void ExportToPdf(Stream stream) => ExportToPdf(stream, null);
        public void ExportToPdf(Stream stream, PdfExportOptions options) => PlainExport.WritePdf(Pages, stream, options?.DocumentOptions);
        public void ExportToXlsx(string path) => ExportToXlsx(path, null);
        public void ExportToXlsx(string path, XlsxExportOptions options) { using (var fs = File.Create(path)) ExportToXlsx(fs, options); }
        public void ExportToXlsx(Stream stream) => ExportToXlsx(stream, null);
        public void ExportToXlsx(Stream stream, XlsxExportOptions options) => PlainExport.WriteXlsx(AllLines(), stream, options?.SheetName);
        public void ExportToText(string path) => File.WriteAllLines(path, AllLines());
        /// <summary>The document's lines, in the options' encoding.</summary>
        public void ExportToText(Stream stream, TextExportOptions options)
        {
            var writer = new StreamWriter(stream, options?.Encoding ?? System.Text.Encoding.UTF8);
            foreach (var line in AllLines()) writer.WriteLine(line);
            writer.Flush();
        }

        public void Print() => Print(PageSettings.PrinterName);
        public void Print(string printerName) => PlainExport.Print(this, printerName, false);
        public void PrintDialog() => PlainExport.Print(this, PageSettings.PrinterName, true);
        public void ShowPreview() => PlainExport.ShowPreview(this, ExportOptions.PrintPreview.DefaultFileName, false);
        public void ShowPreviewDialog() => PlainExport.ShowPreview(this, ExportOptions.PrintPreview.DefaultFileName, true);
    }

    public class ExceptionEventArgs : EventArgs
    {
        public ExceptionEventArgs(Exception ex) { Exception = ex; }
        public Exception Exception { get; }
        public bool Handled { get; set; }
    }

    public class LinkCollection : Collection<LinkBase>
    {
        private readonly PrintingSystem owner;
        internal LinkCollection(PrintingSystem owner) { this.owner = owner; }
        public void AddRange(IEnumerable<LinkBase> links) { foreach (var l in links) Add(l); }
        protected override void InsertItem(int index, LinkBase item)
        {
            base.InsertItem(index, item);
            if (item != null && item.PrintingSystemBase == null) item.PrintingSystemBase = owner;
        }
    }

    public class PrintingSystem : PrintingSystemBase
    {
        public PrintingSystem() { Links = new LinkCollection(this); }
        public PrintingSystem(IContainer container) : this() { container?.Add(this); }
        public LinkCollection Links { get; }
    }
}
