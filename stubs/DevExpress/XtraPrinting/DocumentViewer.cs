// Stands in for DevExpress.XtraPrinting.Preview.DocumentViewer: a plain control that shows the text
// of its document source (a report, a link or a printing system), with the zoom, find and page
// commands run on that text.
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.XtraPrinting.Preview
{
    public class DocumentViewer : UserControl
    {
        private readonly TextBox box = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, WordWrap = false, RightToLeft = RightToLeft.Yes, HideSelection = false };
        private readonly float baseFontSize;
        private object source;
        private float zoom = 1f;
        private string findText = "";
        public DocumentViewer() { Controls.Add(box); baseFontSize = box.Font.Size; }

        public object DocumentSource { get => source; set { source = value; CurrentPageIndex = 0; ShowDocument(); } }

        public PrintingSystemBase PrintingSystem =>
            source is DevExpress.XtraReports.UI.XtraReport r ? r.PrintingSystem : source is LinkBase l ? l.PrintingSystemBase : source as PrintingSystemBase;

        /// <summary>Text scale, from 0.1 to 5; 1 is the control's own font size.</summary>
        public float Zoom
        {
            get => zoom;
            set { zoom = Math.Max(0.1f, Math.Min(5f, value)); box.Font = new Font(box.Font.FontFamily, baseFontSize * zoom); }
        }

        /// <summary>The page the last page command went to (0 = first).</summary>
        public int CurrentPageIndex { get; private set; }

        private void ShowDocument() { var ps = PrintingSystem; box.Text = ps == null ? "" : PlainExport.Text(ps); }

        // As the viewer's default RequestDocumentCreation: a report or link with no document yet is built when the viewer is refreshed or shown.
        public override void Refresh() { CreateMissingDocument(); ShowDocument(); base.Refresh(); }
        protected override void OnVisibleChanged(EventArgs e) { if (Visible) { CreateMissingDocument(); ShowDocument(); } base.OnVisibleChanged(e); }
        private void CreateMissingDocument()
        {
            if (PrintingSystem == null || PrintingSystem.Pages.Count > 0) return;
            if (source is DevExpress.XtraReports.UI.XtraReport r) r.CreateDocument(); else (source as LinkBase)?.CreateDocument();
        }

        /// <summary>Runs a preview command; a command the printing system hides (visibility None) does nothing.</summary>
        public void ExecCommand(PrintingSystemCommand command)
        {
            var ps = PrintingSystem;
            if (ps != null && ps.GetCommandVisibility(command) == CommandVisibility.None) return;
            switch (command)
            {
                case PrintingSystemCommand.ZoomIn: Zoom = zoom * 1.25f; break;
                case PrintingSystemCommand.ZoomOut: Zoom = zoom / 1.25f; break;
                case PrintingSystemCommand.Find: Find(); break;
                case PrintingSystemCommand.ShowFirstPage: GoToPage(0); break;
                case PrintingSystemCommand.ShowPrevPage: GoToPage(CurrentPageIndex - 1); break;
                case PrintingSystemCommand.ShowNextPage: GoToPage(CurrentPageIndex + 1); break;
                case PrintingSystemCommand.ShowLastPage: GoToPage(ps == null ? 0 : ps.Pages.Count - 1); break;
            }
        }

        private void GoToPage(int index)
        {
            var ps = PrintingSystem;
            if (ps == null || ps.Pages.Count == 0) return;
            CurrentPageIndex = Math.Max(0, Math.Min(ps.Pages.Count - 1, index));
            // The shown text starts with the watermark line when there is one, then every page's lines.
            int line = (string.IsNullOrEmpty(ps.Watermark.Text) ? 0 : 1) + ps.Pages.Take(CurrentPageIndex).Sum(p => p.Lines.Count);
            int start = box.GetFirstCharIndexFromLine(Math.Min(line, Math.Max(0, box.Lines.Length - 1)));
            box.Select(Math.Max(0, start), 0);
            box.ScrollToCaret();
        }

        /// <summary>Asks for the text and selects its next match after the selection, wrapping to the top.</summary>
        private void Find()
        {
            using (var form = new Form { Text = "Find", Width = 360, Height = 110, FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterParent, MinimizeBox = false, MaximizeBox = false })
            {
                var input = new TextBox { Dock = DockStyle.Top, Text = findText };
                var ok = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
                form.Controls.Add(input); form.Controls.Add(ok); form.AcceptButton = ok;
                if (form.ShowDialog(FindForm()) != DialogResult.OK || input.Text.Length == 0) return;
                findText = input.Text;
            }
            int from = box.SelectionStart + box.SelectionLength;
            int at = box.Text.IndexOf(findText, Math.Min(from, box.Text.Length), StringComparison.CurrentCultureIgnoreCase);
            if (at < 0) at = box.Text.IndexOf(findText, StringComparison.CurrentCultureIgnoreCase);
            if (at < 0) return;
            box.Select(at, findText.Length);
            box.ScrollToCaret();
        }
    }
}
