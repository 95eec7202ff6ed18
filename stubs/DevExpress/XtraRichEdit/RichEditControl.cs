// Stands in for DevExpress.XtraRichEdit.RichEditControl: a rich text box that holds RTF or plain
// text and opens .rtf, .txt and .docx files (the text of a .docx through the Open XML SDK).
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.XtraRichEdit
{
    public enum DragDropMode { Standard, Manual }

    public class RichEditView
    {
        private readonly RichTextBox box;
        internal RichEditView(RichTextBox box) { this.box = box; }
        public float ZoomFactor { get => box.ZoomFactor; set => box.ZoomFactor = Math.Max(0.016f, Math.Min(64f, value)); }
    }

    public class RichEditControl : RichTextBox
    {
        public RichEditControl() { ActiveView = new RichEditView(this); }
        public RichEditView ActiveView { get; }
        public DragDropMode DragDropMode { get; set; }
        public string RtfText { get => Rtf; set => Rtf = value; }

        public void CreateNewDocument() => CreateNewDocument(false);
        public bool CreateNewDocument(bool raiseInvalidOperation) { Clear(); return true; }

        public void LoadDocument(string path)
        {
            switch (Path.GetExtension(path).ToLowerInvariant())
            {
                case ".rtf": LoadFile(path, RichTextBoxStreamType.RichText); break;
                // Unlike DevExpress, which loads a .docx with its formatting, this stub keeps only
                // each paragraph's plain text, one paragraph per line.
                case ".docx":
                    using (var doc = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(path, false))
                        Text = string.Join(Environment.NewLine, doc.MainDocumentPart.Document.Body
                            .Descendants<DocumentFormat.OpenXml.Wordprocessing.Paragraph>().Select(p => p.InnerText));
                    break;
                default: Text = File.ReadAllText(path); break;
            }
        }

        /// <summary>Shows the text in the standard print preview.</summary>
        public void ShowPrintPreview()
        {
            var lines = Lines;
            int next = 0;
            using (var doc = new PrintDocument())
            using (var dlg = new PrintPreviewDialog { Document = doc })
            {
                doc.BeginPrint += (s, e) => next = 0;
                // Prints only the plain lines in the control's font, with no wrapping, whereas
                // DevExpress previews the formatted document.
                doc.PrintPage += (s, e) =>
                {
                    float y = e.MarginBounds.Top, h = Font.GetHeight(e.Graphics);
                    while (next < lines.Length && y + h <= e.MarginBounds.Bottom)
                    {
                        e.Graphics.DrawString(lines[next++], Font, Brushes.Black, e.MarginBounds.Left, y);
                        y += h;
                    }
                    e.HasMorePages = next < lines.Length;
                };
                dlg.ShowDialog();
            }
        }
    }
}
