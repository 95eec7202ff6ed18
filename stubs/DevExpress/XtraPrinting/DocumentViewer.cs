// Stands in for DevExpress.XtraPrinting.Preview.DocumentViewer: a plain control that shows the text
// of its document source (a report, a link or a printing system).
using System.Windows.Forms;

namespace DevExpress.XtraPrinting.Preview
{
    public class DocumentViewer : UserControl
    {
        private readonly TextBox box = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, WordWrap = false, RightToLeft = RightToLeft.Yes };
        private object source;
        public DocumentViewer() { Controls.Add(box); }

        public object DocumentSource { get => source; set { source = value; ShowDocument(); } }

        internal PrintingSystemBase PrintingSystem =>
            source is DevExpress.XtraReports.UI.XtraReport r ? r.PrintingSystem : source is LinkBase l ? l.PrintingSystemBase : source as PrintingSystemBase;

        private void ShowDocument() { var ps = PrintingSystem; box.Text = ps == null ? "" : PlainExport.Text(ps); }

        public override void Refresh() { ShowDocument(); base.Refresh(); }
    }
}
