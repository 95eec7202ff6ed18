// Stands in for DevExpress.Pdf: a document processor that hands on to PdfPig to read pages and text,
// merge documents, draw pages as plain bitmaps and save marks (ink, boxes, text) onto the pages.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using UglyToad.PdfPig;
using UglyToad.PdfPig.Writer;
using Pig = UglyToad.PdfPig.Core;

namespace DevExpress.Pdf
{
    public enum PdfTextJustification { LeftJustified, Centered, RightJustified }
    public enum PdfTextMarkupAnnotationType { Highlight, Underline, Squiggly, StrikeOut }

    public class PdfPoint
    {
        public PdfPoint(double x, double y) { X = x; Y = y; }
        public double X { get; }
        public double Y { get; }
    }

    public class PdfRectangle
    {
        public PdfRectangle(double left, double bottom, double right, double top) { Left = left; Bottom = bottom; Right = right; Top = top; }
        public double Left { get; }
        public double Bottom { get; }
        public double Right { get; }
        public double Top { get; }
        public double Width => Right - Left;
        public double Height => Top - Bottom;
    }

    public class PdfRGBColor
    {
        public PdfRGBColor(double r, double g, double b) { R = r; G = g; B = b; }
        public double R { get; }
        public double G { get; }
        public double B { get; }
        internal byte[] Bytes => new[] { (byte)(R * 255), (byte)(G * 255), (byte)(B * 255) };
    }

    public class PdfPage
    {
        internal PdfPage(PdfRectangle crop, int rotation) { CropBox = crop; Rotate = rotation; }
        public PdfRectangle CropBox { get; }
        internal int Rotate { get; }
    }

    public class PdfDocument
    {
        /// <summary>
        /// Here any encrypted file counts as one that forbids changing annotations, whereas
        /// DevExpress reads the document's permission flags.
        /// </summary>
        internal PdfDocument(List<PdfPage> pages, bool encrypted) { Pages = pages; AllowAnnotationsAndFormsModifying = !encrypted; }
        public IList<PdfPage> Pages { get; }
        public bool AllowAnnotationsAndFormsModifying { get; }
    }

    /// <summary>A mark added to a page, drawn onto it when the document is saved.</summary>
    public class PdfMarkupAnnotationFacade
    {
        internal PdfRectangle Rect;
        internal IList<IList<PdfPoint>> Ink;
        internal string Text;
        internal bool Filled;
        public PdfRGBColor Color { get; set; }
        public PdfRGBColor InteriorColor { get; set; }
        public double BorderWidth { get; set; } = 1;
        public double Opacity { get; set; } = 1;
        public string Author { get; set; }
    }

    public class PdfFreeTextAnnotationFacade : PdfMarkupAnnotationFacade
    {
        public string FontName { get; set; }
        public double FontSize { get; set; } = 12;
        public PdfRGBColor FontColor { get; set; }
        public PdfTextJustification TextJustification { get; set; }
        public int RotationAngle { get; set; }
    }

    public class PdfTextMarkupAnnotationFacade : PdfMarkupAnnotationFacade { }
    public class PdfSquareAnnotationFacade : PdfMarkupAnnotationFacade { }
    public class PdfInkAnnotationFacade : PdfMarkupAnnotationFacade { }

    public class PdfPageFacade
    {
        internal readonly List<PdfMarkupAnnotationFacade> Marks = new List<PdfMarkupAnnotationFacade>();
        internal PdfPageFacade(int rotation) { RotationAngle = rotation; }
        public int RotationAngle { get; }
        private T Add<T>(T mark) where T : PdfMarkupAnnotationFacade { Marks.Add(mark); return mark; }
        public PdfFreeTextAnnotationFacade AddFreeTextAnnotation(PdfRectangle rect, string text) => Add(new PdfFreeTextAnnotationFacade { Rect = rect, Text = text });
        /// <summary>
        /// The markup type is ignored, so underline, squiggly and strike-out become filled boxes
        /// like a highlight; DevExpress adds a markup annotation of the given type.
        /// </summary>
        public PdfTextMarkupAnnotationFacade AddTextMarkupAnnotation(PdfRectangle rect, PdfTextMarkupAnnotationType type) => Add(new PdfTextMarkupAnnotationFacade { Rect = rect, Filled = true });
        public PdfSquareAnnotationFacade AddSquareAnnotation(PdfRectangle rect) => Add(new PdfSquareAnnotationFacade { Rect = rect, Filled = true });
        public PdfInkAnnotationFacade AddInkAnnotation(IList<IList<PdfPoint>> ink) => Add(new PdfInkAnnotationFacade { Ink = ink });
    }

    public class PdfDocumentFacade
    {
        internal PdfDocumentFacade(IList<PdfPageFacade> pages) { Pages = pages; }
        public IList<PdfPageFacade> Pages { get; }
    }

    public class PdfDocumentProcessor : IDisposable
    {
        private byte[] bytes;
        private Stream target;
        public PdfDocument Document { get; private set; }
        public PdfDocumentFacade DocumentFacade { get; private set; }

        public void LoadDocument(string path) => Load(File.ReadAllBytes(path));
        public void LoadDocument(Stream stream) { var ms = new MemoryStream(); stream.CopyTo(ms); Load(ms.ToArray()); }

        private void Load(byte[] data)
        {
            var pages = new List<PdfPage>();
            bool encrypted = false;
            if (data != null)
                using (var doc = UglyToad.PdfPig.PdfDocument.Open(data))
                {
                    encrypted = doc.IsEncrypted;
                    foreach (var p in doc.GetPages())
                    {
                        var b = p.CropBox.Bounds;
                        pages.Add(new PdfPage(new PdfRectangle(b.Left, b.Bottom, b.Right, b.Top), p.Rotation.Value));
                    }
                }
            bytes = data;
            Document = new PdfDocument(pages, encrypted);
            DocumentFacade = new PdfDocumentFacade(pages.Select(p => new PdfPageFacade(p.Rotate)).ToList());
        }

        /// <summary>All pages' text, a page to a line.</summary>
        public string Text
        {
            get
            {
                if (bytes == null) return "";
                using (var doc = UglyToad.PdfPig.PdfDocument.Open(bytes))
                    return string.Join(Environment.NewLine, doc.GetPages().Select(p => p.Text));
            }
        }

        /// <summary>Starts an empty document that is written to the stream as pages are appended.</summary>
        public void CreateEmptyDocument(Stream stream) { target = stream; Load(null); }
        public void CreateEmptyDocument() => CreateEmptyDocument((Stream)null);

        public void AppendDocument(Stream stream)
        {
            var ms = new MemoryStream();
            stream.CopyTo(ms);
            Load(bytes == null ? ms.ToArray() : PdfMerger.Merge(new List<byte[]> { bytes, ms.ToArray() }));
            Flush();
        }

        private void Flush()
        {
            if (target == null || bytes == null) return;
            target.SetLength(0);
            target.Write(bytes, 0, bytes.Length);
        }

        public Bitmap CreateBitmap(int pageNumber, int largestEdgeLength) => PdfPageImage.Render(bytes, pageNumber, largestEdgeLength);

        /// <summary>Prints each page, drawn as a bitmap, on the printer the settings name.</summary>
        public void Print(PdfPrinterSettings settings)
        {
            int page = 0;
            using (var document = new System.Drawing.Printing.PrintDocument { PrinterSettings = settings.Settings })
            {
                document.PrintPage += (s, e) =>
                {
                    using (var image = CreateBitmap(page + 1, 2000)) e.Graphics.DrawImage(image, e.MarginBounds);
                    e.HasMorePages = ++page < Document.Pages.Count;
                };
                if (Document.Pages.Count > 0) document.Print();
            }
        }

        public void SaveDocument(string path) { using (var fs = File.Create(path)) SaveDocument(fs); }
        public void SaveDocument(Stream stream)
        {
            var data = WithMarks();
            stream.Write(data, 0, data.Length);
        }

        /// <summary>The document with every page's marks drawn on it (ink as lines, boxes as rectangles, text in Helvetica).</summary>
        private byte[] WithMarks()
        {
            if (bytes == null || DocumentFacade.Pages.All(p => p.Marks.Count == 0)) return bytes ?? new byte[0];
            using (var doc = UglyToad.PdfPig.PdfDocument.Open(bytes))
            {
                var builder = new PdfDocumentBuilder();
                var font = builder.AddStandard14Font(UglyToad.PdfPig.Fonts.Standard14Fonts.Standard14Font.Helvetica);
                for (int i = 0; i < doc.NumberOfPages; i++)
                {
                    var page = builder.AddPage(doc, i + 1);
                    foreach (var m in DocumentFacade.Pages[i].Marks)
                    {
                        var color = (m.Color ?? m.InteriorColor ?? (m as PdfFreeTextAnnotationFacade)?.FontColor ?? new PdfRGBColor(0, 0, 0)).Bytes;
                        page.SetStrokeColor(color[0], color[1], color[2]);
                        page.SetTextAndFillColor(color[0], color[1], color[2]);
                        if (m.Ink != null)
                            foreach (var stroke in m.Ink)
                                for (int k = 1; k < stroke.Count; k++)
                                    page.DrawLine(new Pig.PdfPoint(stroke[k - 1].X, stroke[k - 1].Y), new Pig.PdfPoint(stroke[k].X, stroke[k].Y), Math.Max(0.5, m.BorderWidth));
                        else if (m is PdfFreeTextAnnotationFacade t)
                        {
                            // Characters at code 128 and above become '?', and FontName,
                            // TextJustification and RotationAngle are never read; DevExpress
                            // stores the text as a free text annotation in the given font,
                            // alignment and angle.
                            var text = new string((m.Text ?? "").Select(c => c < 128 ? c : '?').ToArray());
                            page.AddText(text, t.FontSize, new Pig.PdfPoint(m.Rect.Left, m.Rect.Top - t.FontSize), font);
                        }
                        else if (m.Rect != null)
                            page.DrawRectangle(new Pig.PdfPoint(m.Rect.Left, m.Rect.Bottom), m.Rect.Width, m.Rect.Height, Math.Max(0.5, m.BorderWidth), m.Filled && m.Opacity >= 1);
                        page.ResetColor();
                    }
                }
                return builder.Build();
            }
        }

        public void CloseDocument() { bytes = null; Document = null; DocumentFacade = null; }
        public void Dispose() { Flush(); target = null; }
    }

    /// <summary>Draws a page's letters where they stand on a white bitmap (the plain stand-in for rendering).</summary>
    internal static class PdfPageImage
    {
        internal static Bitmap Render(byte[] data, int pageNumber, int largestEdge)
        {
            using (var doc = UglyToad.PdfPig.PdfDocument.Open(data))
            {
                var page = doc.GetPage(Math.Max(1, Math.Min(pageNumber, doc.NumberOfPages)));
                double scale = largestEdge / Math.Max(page.Width, page.Height);
                var bmp = new Bitmap(Math.Max(1, (int)(page.Width * scale)), Math.Max(1, (int)(page.Height * scale)));
                using (var g = Graphics.FromImage(bmp))
                {
                    g.Clear(Color.White);
                    foreach (var l in page.Letters)
                    {
                        var r = l.GlyphRectangle;
                        float size = (float)Math.Max(1, r.Height * scale);
                        using (var f = new Font(FontFamily.GenericSansSerif, size, GraphicsUnit.Pixel))
                            g.DrawString(l.Value, f, Brushes.Black, (float)(r.Left * scale), (float)((page.Height - r.Top) * scale));
                    }
                }
                return bmp;
            }
        }
    }

    public class PdfPrinterSettings
    {
        public System.Drawing.Printing.PrinterSettings Settings { get; } = new System.Drawing.Printing.PrinterSettings();
    }
}
