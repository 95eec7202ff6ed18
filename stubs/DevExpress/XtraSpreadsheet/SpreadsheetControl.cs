// Stands in for DevExpress.XtraSpreadsheet.SpreadsheetControl: a workbook (ClosedXML-backed) shown
// as a grid of the active sheet's used cells.
using System;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Spreadsheet;

namespace DevExpress.XtraSpreadsheet
{
    public class SpreadsheetControl : UserControl
    {
        /// <summary>
        /// The grid is always read-only and ReadOnly is only stored, whereas DevExpress allows
        /// editing unless ReadOnly is set.
        /// </summary>
        private readonly DataGridView grid = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = false, ReadOnly = true, RowHeadersVisible = false };
        private readonly Workbook workbook = new Workbook();

        public SpreadsheetControl() { Controls.Add(grid); }
        public IWorkbook Document => workbook;
        public bool ReadOnly { get; set; }
        public event EventHandler DocumentLoaded;

        public void CreateNewDocument() { workbook.CreateNewDocument(); ShowSheet(); }
        public void LoadDocument(string path) { workbook.LoadDocument(path); ShowSheet(); DocumentLoaded?.Invoke(this, EventArgs.Empty); }
        public void LoadDocument(System.IO.Stream stream, DevExpress.Spreadsheet.DocumentFormat format) { workbook.LoadDocument(stream, format); ShowSheet(); DocumentLoaded?.Invoke(this, EventArgs.Empty); }
        public void SaveDocument(string path, DevExpress.Spreadsheet.DocumentFormat format) => workbook.SaveDocument(path, format);

        /// <summary>Fills the grid with the active sheet's used cells.</summary>
        private void ShowSheet()
        {
            grid.Rows.Clear(); grid.Columns.Clear();
            var sheet = workbook.Worksheets.ActiveWorksheet;
            grid.RightToLeft = sheet.ActiveView.ShowRightToLeft ? RightToLeft.Yes : RightToLeft.No;
            var used = sheet.Sheet.RangeUsed();
            if (used == null) return;
            int cols = used.RangeAddress.LastAddress.ColumnNumber;
            for (int c = 1; c <= cols; c++) grid.Columns.Add("C" + c, ClosedXML.Excel.XLHelper.GetColumnLetterFromNumber(c));
            for (int r = 1; r <= used.RangeAddress.LastAddress.RowNumber; r++)
                grid.Rows.Add(Enumerable.Range(1, cols).Select(c => (object)sheet.Sheet.Cell(r, c).GetFormattedString()).ToArray());
        }

        /// <summary>
        /// Previews each used row as plain text with its cells joined by " | ", not the formatted
        /// sheet that DevExpress prints.
        /// </summary>
        public void ShowPrintPreview()
        {
            var ps = new XtraPrinting.PrintingSystem();
            var used = workbook.Worksheets.ActiveWorksheet.Sheet.RangeUsed();
            ps.SetLines(used == null ? new string[0] : used.Rows().Select(r => string.Join(" | ", r.Cells().Select(c => c.GetFormattedString()))));
            ps.ShowPreviewDialog();
        }

        protected override void Dispose(bool disposing) { if (disposing) workbook.Dispose(); base.Dispose(disposing); }
    }
}
