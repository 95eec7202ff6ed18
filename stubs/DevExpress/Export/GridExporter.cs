// Stands in for DevExpress DevExpress.Export: writes a view's shown rows and columns to xlsx, csv, html or text.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Security;
using System.Text;
using System.Windows.Forms;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.Export
{
    public enum ExportType { Default, DataAware, WYSIWYG }
    public enum PasteMode { Default, Append, Update }
    enum ExportFormat { Xlsx, Csv }

    static class GridExporter
    {
        internal static void Export(BaseView view, string path, ExportFormat format)
        {
            if (!(view is ColumnView cv)) throw new NotSupportedException("Only column views export their rows");
            var cols = cv.VisibleColumnsList.Where(c => c.OptionsColumn.Printable != DevExpress.Utils.DefaultBoolean.False).ToList();
            var header = cols.Select(c => c.GetCaption()).ToList();
            var rows = Enumerable.Range(0, cv.RowCount).Select(h => cols.Select(c => cv.GetRowCellValue(h, c)).ToList()).ToList();
            var texts = Enumerable.Range(0, cv.RowCount).Select(h => cols.Select(c => cv.GetRowCellDisplayText(h, c)).ToList()).ToList();
            Write(path, format, header, rows, texts);
        }

        internal static void Write(string path, ExportFormat format, List<string> header, List<List<object>> rows, List<List<string>> texts)
        {
            switch (format)
            {
                case ExportFormat.Xlsx: WriteXlsx(path, header, rows, texts); break;
                default: File.WriteAllText(path, string.Join("\r\n", new[] { header }.Concat(texts).Select(r => string.Join(",", r.Select(Csv)))), new UTF8Encoding(true)); break;
            }
        }

        internal static string AsText(List<string> header, List<List<string>> texts) =>
            string.Join(Environment.NewLine, new[] { header }.Concat(texts).Select(r => string.Join("\t", r)));

        internal static void Preview(BaseView view)
        {
            if (!(view is ColumnView cv)) return;
            var cols = cv.VisibleColumnsList.ToList();
            var texts = Enumerable.Range(0, cv.RowCount).Select(h => cols.Select(c => cv.GetRowCellDisplayText(h, c)).ToList()).ToList();
            ShowText(AsText(cols.Select(c => c.GetCaption()).ToList(), texts));
        }

        internal static void ShowText(string text)
        {
            // Print preview here is a read-only text box of tab-separated cells, not the
            // DevExpress document preview, and nothing can be printed or exported from it.
            using (var f = new Form { Text = "Print Preview", Width = 800, Height = 600 })
            {
                f.Controls.Add(new TextBox { Multiline = true, ReadOnly = true, Dock = DockStyle.Fill, ScrollBars = ScrollBars.Both, Text = text });
                f.ShowDialog();
            }
        }

        static string Csv(string s) => s.IndexOfAny(new[] { ',', '"', '\n', '\r' }) >= 0 ? "\"" + s.Replace("\"", "\"\"") + "\"" : s;

        /// <summary>A minimal SpreadsheetML workbook: one sheet, a header row, numbers as numbers and the rest as text.</summary>
        internal static void WriteXlsx(string path, List<string> header, List<List<object>> rows, List<List<string>> texts)
        {
            if (File.Exists(path)) File.Delete(path);
            using (var zip = ZipFile.Open(path, ZipArchiveMode.Create))
            {
                void Put(string name, string xml) { using (var w = new StreamWriter(zip.CreateEntry(name).Open(), new UTF8Encoding(false))) w.Write(xml); }
                Put("[Content_Types].xml", "<?xml version=\"1.0\" encoding=\"UTF-8\"?><Types xmlns=\"http://schemas.openxmlformats.org/package/2006/content-types\"><Default Extension=\"rels\" ContentType=\"application/vnd.openxmlformats-package.relationships+xml\"/><Default Extension=\"xml\" ContentType=\"application/xml\"/><Override PartName=\"/xl/workbook.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml\"/><Override PartName=\"/xl/worksheets/sheet1.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml\"/></Types>");
                Put("_rels/.rels", "<?xml version=\"1.0\" encoding=\"UTF-8\"?><Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"><Relationship Id=\"rId1\" Type=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument\" Target=\"xl/workbook.xml\"/></Relationships>");
                Put("xl/workbook.xml", "<?xml version=\"1.0\" encoding=\"UTF-8\"?><workbook xmlns=\"http://schemas.openxmlformats.org/spreadsheetml/2006/main\" xmlns:r=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships\"><sheets><sheet name=\"Sheet1\" sheetId=\"1\" r:id=\"rId1\"/></sheets></workbook>");
                Put("xl/_rels/workbook.xml.rels", "<?xml version=\"1.0\" encoding=\"UTF-8\"?><Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"><Relationship Id=\"rId1\" Type=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet\" Target=\"worksheets/sheet1.xml\"/></Relationships>");
                var sb = new StringBuilder("<?xml version=\"1.0\" encoding=\"UTF-8\"?><worksheet xmlns=\"http://schemas.openxmlformats.org/spreadsheetml/2006/main\"><sheetData>");
                string Cell(object v, string text) => v != null && (v is int || v is long || v is short || v is decimal || v is double || v is float || v is byte)
                    ? "<c t=\"n\"><v>" + Convert.ToString(v, CultureInfo.InvariantCulture) + "</v></c>"
                    : "<c t=\"inlineStr\"><is><t xml:space=\"preserve\">" + SecurityElement.Escape(text ?? "") + "</t></is></c>";
                sb.Append("<row>").Append(string.Concat(header.Select(h => Cell(null, h)))).Append("</row>");
                for (int r = 0; r < rows.Count; r++)
                    sb.Append("<row>").Append(string.Concat(rows[r].Select((v, i) => Cell(v, texts[r][i])))).Append("</row>");
                sb.Append("</sheetData></worksheet>");
                Put("xl/worksheets/sheet1.xml", sb.ToString());
            }
        }
    }
}
