// Stands in for the DevExpress.XtraPrinting renderer: a plain preview form with the document's text,
// printing through System.Drawing.Printing, and exports of that text (PDF by hand, XLSX by ClosedXML).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace DevExpress.XtraPrinting
{
    internal static class PlainExport
    {
        internal static string Text(PrintingSystemBase ps) => string.Join(Environment.NewLine, ps.AllLines());

        internal static Form PreviewForm(PrintingSystemBase ps, string title)
        {
            var form = new Form { Text = title ?? "", Width = 900, Height = 700, StartPosition = FormStartPosition.CenterScreen };
            // The preview is one read-only, right-to-left text box holding Text(ps), with a single
            // Print button above it, unlike DevExpress, which shows the rendered pages with zoom
            // and a full toolbar of commands.
            var box = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, WordWrap = false, Text = Text(ps), RightToLeft = RightToLeft.Yes };
            var print = new Button { Text = "Print", Dock = DockStyle.Top };
            print.Click += (s, e) => Print(ps, ps.PageSettings.PrinterName, true);
            form.Controls.Add(box);
            form.Controls.Add(print);
            return form;
        }

        internal static void ShowPreview(PrintingSystemBase ps, string title, bool modal)
        {
            var form = PreviewForm(ps, title);
            if (modal) using (form) form.ShowDialog();
            else form.Show();
        }

        internal static void Print(PrintingSystemBase ps, string printerName, bool askPrinter)
        {
            var lines = ps.AllLines().ToList();
            using (var doc = new PrintDocument())
            {
                if (!string.IsNullOrEmpty(printerName)) doc.PrinterSettings.PrinterName = printerName;
                doc.DefaultPageSettings.Landscape = ps.PageSettings.Landscape;
                if (askPrinter)
                    using (var dlg = new PrintDialog { Document = doc })
                        if (dlg.ShowDialog() != DialogResult.OK) return;
                int next = 0;
                using (var font = new Font(FontFamily.GenericSansSerif, 9f))
                {
                    doc.PrintPage += (s, e) =>
                    {
                        float y = e.MarginBounds.Top, h = font.GetHeight(e.Graphics);
                        var fmt = new StringFormat(StringFormatFlags.DirectionRightToLeft);
                        // Printed pages are cut again here by the 9-point font's height and the
                        // printer margins, so printed page breaks need not match the 60-line pages
                        // in Pages.
                        while (next < lines.Count && y + h <= e.MarginBounds.Bottom)
                        {
                            e.Graphics.DrawString(lines[next++], font, Brushes.Black, new RectangleF(e.MarginBounds.Left, y, e.MarginBounds.Width, h), fmt);
                            y += h;
                        }
                        e.HasMorePages = next < lines.Count;
                    };
                    doc.Print();
                }
            }
        }

        /// <summary>A plain PDF: one PDF page per document page, its lines in Helvetica (Latin-1 only, other letters as '?').</summary>
        internal static void WritePdf(IList<Page> pages, Stream stream, PdfDocumentOptions info = null)
        {
            var objects = new List<string>();
            var pageIds = new List<int>();
            int pagesId = 2, fontId = 3;
            objects.Add("<< /Type /Catalog /Pages 2 0 R >>");
            objects.Add(null);
            objects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>");
            foreach (var page in pages.Count == 0 ? new List<Page> { new Page(new string[0]) } : pages)
            {
                var content = new StringBuilder("BT /F1 10 Tf 40 800 Td 12 TL\n");
                foreach (var line in page.Lines) content.Append('(').Append(Escape(line)).Append(") '\n");
                content.Append("ET");
                objects.Add($"<< /Length {content.Length} >>\nstream\n{content}\nendstream");
                int contentId = objects.Count;
                objects.Add($"<< /Type /Page /Parent {pagesId} 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 {fontId} 0 R >> >> /Contents {contentId} 0 R >>");
                pageIds.Add(objects.Count);
            }
            string infoRef = "";
            if (info != null)
            {
                objects.Add($"<< /Author ({Escape(info.Author)}) /Title ({Escape(info.Title)}) /Subject ({Escape(info.Subject)}) >>");
                infoRef = $" /Info {objects.Count} 0 R";
            }
            objects[1] = $"<< /Type /Pages /Kids [{string.Join(" ", pageIds.Select(i => i + " 0 R"))}] /Count {pageIds.Count} >>";
            var enc = Encoding.GetEncoding(28591);
            var offsets = new List<long>();
            var ms = new MemoryStream();
            void W(string s) { var b = enc.GetBytes(s); ms.Write(b, 0, b.Length); }
            W("%PDF-1.4\n");
            for (int i = 0; i < objects.Count; i++) { offsets.Add(ms.Length); W($"{i + 1} 0 obj\n{objects[i]}\nendobj\n"); }
            long xref = ms.Length;
            W($"xref\n0 {objects.Count + 1}\n0000000000 65535 f \n");
            foreach (var o in offsets) W($"{o:D10} 00000 n \n");
            W($"trailer\n<< /Size {objects.Count + 1} /Root 1 0 R{infoRef} >>\nstartxref\n{xref}\n%%EOF\n");
            ms.Position = 0;
            ms.CopyTo(stream);
        }

        private static string Escape(string s)
        {
            var sb = new StringBuilder();
            foreach (var c in s ?? "")
            {
                if (c == '(' || c == ')' || c == '\\') sb.Append('\\').Append(c);
                else sb.Append(c < 256 ? c : '?');
            }
            return sb.ToString();
        }

        /// <summary>The document's lines into one sheet, a cell per " | " part.</summary>
        internal static void WriteXlsx(IEnumerable<string> lines, Stream stream, string sheetName)
        {
            using (var wb = new ClosedXML.Excel.XLWorkbook())
            {
                var ws = wb.AddWorksheet(string.IsNullOrEmpty(sheetName) ? "Sheet1" : sheetName);
                int r = 1;
                foreach (var line in lines)
                {
                    int c = 1;
                    foreach (var part in line.Split(new[] { " | " }, StringSplitOptions.None)) ws.Cell(r, c++).Value = part;
                    r++;
                }
                wb.SaveAs(stream);
            }
        }
    }
}
