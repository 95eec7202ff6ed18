// Stands in for DevExpress DevExpress.XtraPivotGrid: the pivot grid. It sums the data-area fields by the row-area and
// column-area field values of its data source and shows the result (with totals) in a DataGridView.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data.PivotGrid;
using DevExpress.Utils;
using DevExpress.XtraPivotGrid.Localization;

namespace DevExpress.XtraPivotGrid
{
    public enum PivotArea { RowArea, ColumnArea, FilterArea, DataArea }

    public class PivotGridControl : UserControl, ISupportInitialize
    {
        /// <summary>
        /// The pivot result is shown as a flat DataGridView table, one column per column-key and
        /// data-field pair, with row-field values repeated on each row, unlike DevExpress, which
        /// draws nested field-value headers with group subtotals and expand buttons.
        /// </summary>
        readonly DataGridView grid = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersVisible = false };
        object dataSource;
        int updateLock;

        public PivotGridControl() { Controls.Add(grid); Fields = new PivotGridFieldCollection(this); }

        public PivotGridFieldCollection Fields { get; }
        public PivotGridOptionsView OptionsView { get; } = new PivotGridOptionsView();
        public PivotGridOptionsCustomization OptionsCustomization { get; } = new PivotGridOptionsCustomization();
        /// <summary>
        /// Appearance settings, here and on each field, are kept but never applied to the grid in
        /// this stub, unlike DevExpress, which paints cells and headers with them.
        /// </summary>
        public PivotGridAppearances Appearance { get; } = new PivotGridAppearances();
        public object DataSource { get => dataSource; set { dataSource = value; RefreshData(); } }
        public string DataMember { get; set; } = "";

        public void BeginUpdate() => updateLock++;
        public void EndUpdate() { if (updateLock > 0) updateLock--; RefreshData(); }
        public void BeginInit() => updateLock++;
        public void EndInit() => EndUpdate();
        public void RefreshData() { if (updateLock == 0) grid.DataSource = BuildResult(); }
        internal void OnFieldsChanged() => RefreshData();

        /// <summary>The pivot table: one row per row-field value combination, one column per column value and data field, plus grand totals.</summary>
        internal DataTable BuildResult()
        {
            var list = DevExpress.XtraGrid.Views.Base.ColumnView.ResolveList(dataSource, DataMember);
            var result = new DataTable("Pivot");
            if (list == null) return result;
            var props = ListBindingHelper.GetListItemProperties(list);
            object Get(object item, string field) => item is DataRowView drv ? (drv.Row.Table.Columns.Contains(field) ? drv.Row[field] : null) : props.Find(field, true)?.GetValue(item);
            List<PivotGridField> InArea(PivotArea a) => Fields.Cast<PivotGridField>().Where(f => f.Visible && f.Area == a).OrderBy(f => f.AreaIndex).ToList();
            var rowFields = InArea(PivotArea.RowArea);
            var colFields = InArea(PivotArea.ColumnArea);
            var dataFields = InArea(PivotArea.DataArea);
            var items = list.Cast<object>().ToList();
            string Key(object item, List<PivotGridField> fs) => string.Join(" | ", fs.Select(f => f.ValueFormat.GetDisplayText(Get(item, f.FieldName))));
            // Column keys, and row groups below, are sorted by their display text, so a value of
            // 10 comes before 9, whereas DevExpress by default sorts field values by the values
            // themselves.
            var colKeys = colFields.Count == 0 ? new List<string> { "" } : items.Select(i => Key(i, colFields)).Distinct().OrderBy(k => k).ToList();
            string grand = PivotGridLocalizer.Active.GetLocalizedString(PivotGridStringId.GrandTotal);

            foreach (var f in rowFields) result.Columns.Add(f.Caption, typeof(string));
            var valueColumns = new List<(string col, PivotGridField data)>();
            foreach (var ck in colKeys)
                foreach (var d in dataFields)
                {
                    string name = ck.Length == 0 ? d.Caption : ck + (dataFields.Count > 1 ? " - " + d.Caption : "");
                    if (!result.Columns.Contains(name)) result.Columns.Add(name, typeof(object));
                    valueColumns.Add((name, d));
                }
            // Grand-total columns are added whenever there are column fields, because this stub
            // ignores OptionsView.ShowColumnGrandTotals, which hides them in DevExpress when set
            // to false.
            if (colFields.Count > 0)
                foreach (var d in dataFields)
                {
                    string name = grand + (dataFields.Count > 1 ? " - " + d.Caption : "");
                    if (!result.Columns.Contains(name)) result.Columns.Add(name, typeof(object));
                }

            void AddRow(IEnumerable<string> labels, List<object> group)
            {
                var row = result.NewRow();
                int i = 0;
                foreach (var l in labels) row[i++] = l;
                foreach (var ck in colKeys)
                    foreach (var d in dataFields)
                    {
                        var cell = colFields.Count == 0 ? group : group.Where(x => Key(x, colFields) == ck).ToList();
                        string name = ck.Length == 0 ? d.Caption : ck + (dataFields.Count > 1 ? " - " + d.Caption : "");
                        row[name] = Summarize(d, cell.Select(x => Get(x, d.FieldName)));
                    }
                if (colFields.Count > 0)
                    foreach (var d in dataFields)
                        row[grand + (dataFields.Count > 1 ? " - " + d.Caption : "")] = Summarize(d, group.Select(x => Get(x, d.FieldName)));
                result.Rows.Add(row);
            }

            if (rowFields.Count > 0)
                foreach (var g in items.GroupBy(i => Key(i, rowFields)).OrderBy(g => g.Key))
                    AddRow(rowFields.Select(f => f.ValueFormat.GetDisplayText(Get(g.First(), f.FieldName))), g.ToList());
            if (dataFields.Count > 0 && (OptionsView.ShowRowGrandTotals || rowFields.Count == 0))
                AddRow(rowFields.Count > 0 ? new[] { grand }.Concat(Enumerable.Repeat("", rowFields.Count - 1)) : Enumerable.Empty<string>(), items);
            return result;
        }

        static object Summarize(PivotGridField field, IEnumerable<object> values)
        {
            var present = values.Where(v => v != null && !(v is DBNull)).ToList();
            decimal Num(object v) { try { return Convert.ToDecimal(v); } catch { return 0m; } }
            object raw;
            switch (field.SummaryType)
            {
                case PivotSummaryType.Count: raw = present.Count; break;
                case PivotSummaryType.Average: raw = present.Count == 0 ? (object)null : present.Average(Num); break;
                case PivotSummaryType.Min: raw = present.Count == 0 ? (object)null : present.Min(Num); break;
                case PivotSummaryType.Max: raw = present.Count == 0 ? (object)null : present.Max(Num); break;
                // PivotSummaryType.Custom falls into this sum in the stub, while DevExpress
                // computes a custom summary through its CustomSummary event.
                default: raw = present.Count == 0 ? (object)null : present.Sum(Num); break;
            }
            return raw == null ? null : field.CellFormat.GetDisplayText(raw);
        }
    }

    public class PivotGridField
    {
        internal PivotGridControl owner;
        PivotArea area;
        public PivotGridField() { }
        public PivotGridField(string fieldName, PivotArea area) { FieldName = fieldName; this.area = area; }
        public string Name { get; set; } = "";
        public string FieldName { get; set; } = "";
        string caption;
        public string Caption { get => string.IsNullOrEmpty(caption) ? FieldName : caption; set => caption = value; }
        public PivotArea Area { get => area; set { area = value; owner?.OnFieldsChanged(); } }
        public int AreaIndex { get; set; }
        public bool Visible { get; set; } = true;
        /// <summary>
        /// Width is stored but never applied to a grid column in this stub, unlike DevExpress,
        /// where it sets the field's width.
        /// </summary>
        public int Width { get; set; } = 100;
        public PivotSummaryType SummaryType { get; set; }
        public FormatInfo ValueFormat { get; } = new FormatInfo();
        public FormatInfo CellFormat { get; } = new FormatInfo();
        public PivotGridFieldAppearances Appearance { get; } = new PivotGridFieldAppearances();
    }

    public class PivotGridFieldCollection : CollectionBase
    {
        readonly PivotGridControl owner;
        internal PivotGridFieldCollection(PivotGridControl owner) { this.owner = owner; }
        public PivotGridField this[int index] => (PivotGridField)InnerList[index];
        public PivotGridField this[string fieldName] => InnerList.Cast<PivotGridField>().FirstOrDefault(f => f.FieldName == fieldName);
        public PivotGridField Add(PivotGridField field) { field.owner = owner; InnerList.Add(field); owner.OnFieldsChanged(); return field; }
        public PivotGridField Add(string fieldName, PivotArea area) => Add(new PivotGridField(fieldName, area));
        public void AddRange(PivotGridField[] fields) { foreach (var f in fields) Add(f); }
        public void Remove(PivotGridField field) { InnerList.Remove(field); owner.OnFieldsChanged(); }
        protected override void OnClearComplete() => owner.OnFieldsChanged();
    }

    public class PivotGridOptionsView
    {
        public bool ShowFilterHeaders { get; set; } = true;
        public bool ShowColumnHeaders { get; set; } = true;
        public bool ShowDataHeaders { get; set; } = true;
        public bool ShowRowHeaders { get; set; } = true;
        public bool ShowRowGrandTotals { get; set; } = true;
        public bool ShowColumnGrandTotals { get; set; } = true;
    }

    public class PivotGridOptionsCustomization { public bool AllowDrag { get; set; } = true; }

    public class PivotGridAppearances
    {
        public AppearanceObject Cell { get; } = new AppearanceObject();
        public AppearanceObject TotalCell { get; } = new AppearanceObject();
        public AppearanceObject GrandTotalCell { get; } = new AppearanceObject();
        public AppearanceObject FieldValue { get; } = new AppearanceObject();
        public AppearanceObject FieldValueTotal { get; } = new AppearanceObject();
        public AppearanceObject FieldValueGrandTotal { get; } = new AppearanceObject();
        public AppearanceObject FieldHeader { get; } = new AppearanceObject();
    }

    public class PivotGridFieldAppearances
    {
        public AppearanceObject Header { get; } = new AppearanceObject();
        public AppearanceObject Value { get; } = new AppearanceObject();
        public AppearanceObject Cell { get; } = new AppearanceObject();
    }
}

namespace DevExpress.XtraPivotGrid.Localization
{
    public enum PivotGridStringId
    {
        GrandTotal, TotalFormat, RowHeadersCustomization, ColumnHeadersCustomization, FilterHeadersCustomization, DataHeadersCustomization,
        RowArea, ColumnArea, FilterArea, DataArea, DataFieldCaption, FilterShowAll, FilterShowBlanks, FilterOk, FilterCancel,
        PopupMenuRefreshData, PopupMenuHideField, PopupMenuShowFieldList, PopupMenuHideFieldList, PopupMenuFieldOrder,
        PopupMenuMovetoBeginning, PopupMenuMovetoEnd, PopupMenuMovetoLeft, PopupMenuMovetoRight, PopupMenuCollapse, PopupMenuExpand,
        PopupMenuCollapseAll, PopupMenuExpandAll, PopupMenuSortAscending, PopupMenuSortDescending, PopupMenuClearSorting,
        PopupMenuShowPrefilter, PopupMenuHidePrefilter, CustomizationFormCaption, CustomizationFormText
    }

    public class PivotGridLocalizer : DevExpress.Utils.Localization.XtraLocalizer<PivotGridStringId>
    {
        static PivotGridLocalizer active = new PivotGridLocalizer();
        public static PivotGridLocalizer Active { get => active; set => active = value ?? new PivotGridLocalizer(); }
        public override string GetLocalizedString(PivotGridStringId id) => DevExpress.XtraGrid.Localization.DefaultTexts.Get(id.ToString());
    }
}

namespace DevExpress.Data.PivotGrid
{
    public enum PivotSummaryType { Sum, Count, Average, Min, Max, Custom }
}
