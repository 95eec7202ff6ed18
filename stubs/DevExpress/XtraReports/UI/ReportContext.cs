// Stands in for the DevExpress.XtraReports data binding: the rows of a data source and data member,
// and the field, parameter and calculated-field values of the current row.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.XtraReports.UI
{
    internal sealed class ReportContext
    {
        internal ReportContext(XtraReport report) { Report = report; }
        internal XtraReport Report { get; }
        internal IList Rows { get; set; } = new object[0];
        internal object Row { get; set; }
        internal int Index { get; set; } = -1;
        internal bool InDetail { get; set; }

        internal IEnumerable<XRControl> Order(IEnumerable<XRControl> controls) => controls.OrderBy(c => Math.Round(c.TopF)).ThenBy(c => c.LeftF).ToList();

        internal IEnumerable<object> ScopeRows() => InDetail ? Rows.Cast<object>().Take(Index + 1) : Rows.Cast<object>();

        internal object ParameterValue(string name) => Report?.Parameters[name]?.Value;

        internal object Field(string name)
        {
            if (string.IsNullOrEmpty(name)) return null;
            if (name.StartsWith("Parameters.", StringComparison.OrdinalIgnoreCase)) return ParameterValue(name.Substring(11));
            var calc = Report?.CalculatedFields.FirstOrDefault(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase));
            if (calc != null) return new ReportExpression(calc.Expression).Evaluate(this, null);
            return FieldOf(Row, name);
        }

        /// <summary>A field of one row: a column of a data row, a dictionary entry or a property; a dotted name falls back to its last part.</summary>
        internal object FieldOf(object row, string name)
        {
            if (row == null || string.IsNullOrEmpty(name)) return null;
            DataRow dr = row is DataRowView v ? v.Row : row as DataRow;
            foreach (var n in new[] { name, name.Substring(name.LastIndexOf('.') + 1) })
            {
                if (dr != null) { if (dr.Table.Columns.Contains(n)) return dr.RowState == DataRowState.Detached || dr.RowState == DataRowState.Deleted ? null : dr[n]; continue; }
                if (row is IDictionary d) { if (d.Contains(n)) return d[n]; continue; }
                var p = TypeDescriptor.GetProperties(row).Find(n, true);
                if (p != null) return p.GetValue(row);
            }
            return null;
        }

        /// <summary>The rows a detail report prints: the current row's child rows through a relation, else its own data.</summary>
        internal IList ChildRows(DetailReportBand band)
        {
            var member = band.DataMember ?? "";
            var relation = member.Substring(member.LastIndexOf('.') + 1);
            if (Row is DataRowView view && view.Row.Table.ChildRelations.Contains(relation))
                return view.CreateChildView(relation);
            return RowsOf(band.DataSource ?? Report?.DataSource, member);
        }

        /// <summary>The rows of a data source and data member (a table of a data set, a table, a view, a binding source or a list).</summary>
        internal static IList RowsOf(object source, string member)
        {
            switch (source)
            {
                case null: return new object[0];
                case DataSet ds:
                    if (ds.Tables.Count == 0) return new object[0];
                    var name = string.IsNullOrEmpty(member) ? null : member.Split('.')[0];
                    var table = name != null && ds.Tables.Contains(name) ? ds.Tables[name] : ds.Tables[0];
                    return table.DefaultView;
                case DataTable t: return t.DefaultView;
                case DataView dv: return dv;
                case BindingSource bs: return bs.List;
                case IListSource ls: return ls.GetList();
                case IList list: return list;
                case string _: return new object[] { source };
                case IEnumerable e: return e.Cast<object>().ToList();
                default: return new[] { source };
            }
        }
    }
}
