// Stands in for DevExpress.XtraPdfViewer: a plain control that opens a PDF file and shows the
// current page's text (through the PdfPig-backed processor), pages through it and prints page images.
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Windows.Forms;
using DevExpress.Pdf;

namespace DevExpress.XtraPdfViewer
{
    public enum PdfZoomMode { Custom, ActualSize, PageLevel, FitToWidth, FitToVisible }
    public enum PdfNavigationPaneVisibility { Default, Hidden, Visible, Collapsed, Expanded }
    public enum PdfViewerRenderingEngine { Default, DirectX, GdiPlus, GDIPlus = GdiPlus, Skia }

    public class PdfSelectionContent
    {
        internal PdfSelectionContent(string text) { Text = text; }
        public string Text { get; }
    }

    public class PdfViewer : UserControl
    {
        /// <summary>
        /// This stub shows each page only as its extracted text in this read-only text box, under a
        /// page-number header, unlike the DevExpress PdfViewer, which draws the rendered pages.
        /// </summary>
        private readonly TextBox box = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, RightToLeft = RightToLeft.Yes };
        private PdfDocumentProcessor processor;
        private string[] pageTexts = new string[0];
        private int current = 1;
        private string selection;

        public PdfViewer() { Controls.Add(box); }

        /// <summary>
        /// ZoomMode and ZoomFactor are only stored in this stub and change nothing on screen,
        /// unlike DevExpress, where they set the scale at which pages are shown.
        /// </summary>
        public PdfZoomMode ZoomMode { get; set; } = PdfZoomMode.PageLevel;
        public float ZoomFactor { get; set; } = 100f;
        public PdfNavigationPaneVisibility NavigationPaneInitialVisibility { get; set; }
        public PdfViewerRenderingEngine RenderingEngine { get; set; }
        public bool ReadOnly { get; set; }
        public bool IsDocumentOpened => processor != null;
        public int PageCount => pageTexts.Length;
        public event EventHandler DocumentChanged;

        public int CurrentPageNumber
        {
            get => current;
            set { current = Math.Max(1, Math.Min(value, Math.Max(1, PageCount))); ShowPage(); }
        }

        public void LoadDocument(string path) { using (var fs = File.OpenRead(path)) LoadDocument(fs); }
        public void LoadDocument(Stream stream)
        {
            CloseDocument();
            processor = new PdfDocumentProcessor();
            processor.LoadDocument(stream);
            pageTexts = processor.Text.Split(new[] { Environment.NewLine }, StringSplitOptions.None);
            if (processor.Document.Pages.Count != pageTexts.Length) pageTexts = new string[processor.Document.Pages.Count];
            CurrentPageNumber = 1;
            DocumentChanged?.Invoke(this, EventArgs.Empty);
        }

        public void CloseDocument()
        {
            processor?.Dispose();
            processor = null; pageTexts = new string[0]; selection = null; current = 1;
            box.Text = "";
        }

        private void ShowPage() => box.Text = PageCount == 0 ? "" : $"[{current} / {PageCount}]{Environment.NewLine}{pageTexts[current - 1]}";

        public void SelectAllText() => selection = string.Join(Environment.NewLine, pageTexts);
        public PdfSelectionContent GetSelectionContent() => new PdfSelectionContent(selection ?? "");
        public Bitmap CreateBitmap(int pageNumber, int largestEdgeLength) => processor.CreateBitmap(pageNumber, largestEdgeLength);

        /// <summary>Prints each page as its plain bitmap.</summary>
        public void Print()
        {
            if (processor == null) return;
            int page = 1;
            using (var doc = new PrintDocument())
            {
                doc.PrintPage += (s, e) =>
                {
                    using (var bmp = CreateBitmap(page, 1600)) e.Graphics.DrawImage(bmp, e.MarginBounds);
                    e.HasMorePages = ++page <= PageCount;
                };
                doc.Print();
            }
        }

        protected override void Dispose(bool disposing) { if (disposing) CloseDocument(); base.Dispose(disposing); }
    }
}
