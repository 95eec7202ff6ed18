// Stands in for DevExpress DevExpress.XtraGrid.Columns: grid columns and their collection.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.XtraGrid.Columns
{
    public class GridColumn : Component
    {
        string fieldName = "", caption, name = "";
        bool visible;
        int visibleIndex = -1, width = 75;
        internal ColumnView view;

        public GridColumn() { Summary = new GridColumnSummaryItemCollection(this); }

        public ColumnView View => view;
        public string Name { get => name; set => name = value ?? ""; }
        public string FieldName { get => fieldName; set { fieldName = value ?? ""; view?.OnColumnsChanged(); } }
        public string Caption { get => caption ?? ""; set { caption = value; view?.OnLayoutChanged(); } }
        public string ToolTip { get; set; }
        public object Tag { get; set; }
        public int Width { get => width; set { width = value; view?.OnLayoutChanged(); } }
        public int MinWidth { get; set; } = 20;
        public int MaxWidth { get; set; }
        public int AbsoluteIndex => view == null ? -1 : view.Columns.IndexOf(this);

        public bool Visible
        {
            get => visible;
            set
            {
                if (visible == value) return;
                visible = value;
                if (view != null) view.SetColumnVisible(this, value, -1); else visibleIndex = value ? 0 : -1;
            }
        }

        public int VisibleIndex
        {
            get => visibleIndex;
            set { if (view != null) view.SetColumnVisible(this, value >= 0, value); else { visibleIndex = value; visible = value >= 0; } }
        }
        internal void SetVisibleIndex(int index) { visibleIndex = index; visible = index >= 0; }

        /// <summary>Type of the column's values: the bound field's type, or the unbound type.</summary>
        public Type ColumnType
        {
            get
            {
                if (UnboundType != DevExpress.Data.UnboundColumnType.Bound) return unboundDataType ?? DevExpress.Data.UnboundTypes.ToType(UnboundType);
                return view?.GetFieldType(FieldName) ?? typeof(object);
            }
        }

        public DevExpress.Data.UnboundColumnType UnboundType { get; set; }
        /// <summary>The unbound column's value type; setting it makes the column unbound.</summary>
        public Type UnboundDataType
        {
            get => UnboundType == DevExpress.Data.UnboundColumnType.Bound ? typeof(void) : unboundDataType ?? DevExpress.Data.UnboundTypes.ToType(UnboundType);
            set { unboundDataType = value == typeof(void) ? null : value; UnboundType = unboundDataType == null ? DevExpress.Data.UnboundColumnType.Bound : DevExpress.Data.UnboundTypes.FromType(unboundDataType); }
        }
        Type unboundDataType;
        public string UnboundExpression { get; set; } = "";

        public DevExpress.Data.ColumnSortOrder SortOrder { get => sortOrder; set { sortOrder = value; if (value != DevExpress.Data.ColumnSortOrder.None && sortIndex < 0) sortIndex = 0; if (value == DevExpress.Data.ColumnSortOrder.None) sortIndex = -1; view?.OnDataChanged(); } }
        DevExpress.Data.ColumnSortOrder sortOrder;
        public int SortIndex { get => sortIndex; set { sortIndex = value; if (value >= 0 && sortOrder == DevExpress.Data.ColumnSortOrder.None) sortOrder = DevExpress.Data.ColumnSortOrder.Ascending; if (value < 0) sortOrder = DevExpress.Data.ColumnSortOrder.None; view?.OnDataChanged(); } }
        int sortIndex = -1;
        public int GroupIndex { get => groupIndex; set { groupIndex = value; view?.OnDataChanged(); } }
        int groupIndex = -1;
        public string FieldNameSortGroup { get => fieldNameSortGroup; set { fieldNameSortGroup = value ?? ""; view?.OnDataChanged(); } }
        string fieldNameSortGroup = "";
        /// <summary>Format of the group row text ({0} caption, {1} value text, {2} summary).</summary>
        public DevExpress.Utils.FormatInfo GroupFormat { get; } = new DevExpress.Utils.FormatInfo();
        /// <summary>Groups the view by this column, after the columns already grouped.</summary>
        public void Group() { if (groupIndex < 0) GroupIndex = view == null ? 0 : view.Columns.Cast<GridColumn>().Count(c => c.GroupIndex >= 0); }

        public string GetCaption() => string.IsNullOrEmpty(caption) ? SplitName(FieldName) : caption;
        static string SplitName(string field)
        {
            var sb = new System.Text.StringBuilder();
            for (int i = 0; i < field.Length; i++)
            {
                if (i > 0 && char.IsUpper(field[i]) && char.IsLower(field[i - 1])) sb.Append(' ');
                sb.Append(field[i]);
            }
            return sb.ToString();
        }

        public DevExpress.Utils.FormatInfo DisplayFormat { get; } = new DevExpress.Utils.FormatInfo();
        public DevExpress.Utils.AppearanceObject AppearanceCell { get; } = new DevExpress.Utils.AppearanceObject();
        public DevExpress.Utils.AppearanceObject AppearanceHeader { get; } = new DevExpress.Utils.AppearanceObject();
        public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
        public OptionsColumnFilter OptionsFilter { get; } = new OptionsColumnFilter();
        public FixedStyle Fixed { get; set; }
        public DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum ShowButtonMode { get; set; }
        public DevExpress.XtraGrid.ColumnFilterMode FilterMode { get; set; }
        public DevExpress.XtraGrid.ColumnSortMode SortMode { get; set; }

        ColumnFilterInfo filterInfo = new ColumnFilterInfo();
        public ColumnFilterInfo FilterInfo { get => filterInfo; set { filterInfo = value ?? new ColumnFilterInfo(); view?.OnColumnFilterChanged(); } }

        public GridColumnSummaryItemCollection Summary { get; }
        /// <summary>The column's first total summary (made on first use).</summary>
        public GridColumnSummaryItem SummaryItem { get { if (Summary.Count == 0) Summary.Add(new GridColumnSummaryItem()); return Summary[0]; } }

        DevExpress.XtraEditors.Repository.RepositoryItem columnEdit;
        string columnEditName = "";
        /// <summary>The column's editor; when only its name was given, the grid's repository item of that name.</summary>
        public DevExpress.XtraEditors.Repository.RepositoryItem ColumnEdit
        {
            get => columnEdit ?? (columnEditName.Length == 0 ? null : view?.GridControl?.RepositoryItems.FirstOrDefault(r => r.Name == columnEditName));
            set { columnEdit = value; columnEditName = value?.Name ?? ""; }
        }
        public string ColumnEditName { get => columnEdit?.Name ?? columnEditName; set { columnEditName = value ?? ""; if (columnEdit != null && columnEdit.Name != columnEditName) columnEdit = null; } }

        /// <summary>The value's text: through the column's editor when it has one (the column's format, when set, first).</summary>
        internal string FormatDisplayText(object value) =>
            ColumnEdit != null ? ColumnEdit.GetDisplayText(DisplayFormat.IsEmpty ? null : DisplayFormat, value) : DisplayFormat.GetDisplayText(value);
        /// <summary>
        /// The width comes from the caption text alone, plus 16 pixels and never below MinWidth.
        /// DevExpress also measures the column's cell values when it finds the best width.
        /// </summary>
        public int GetBestWidth() => Math.Max(MinWidth, System.Windows.Forms.TextRenderer.MeasureText(GetCaption(), System.Drawing.SystemFonts.DefaultFont).Width + 16);
        public void BestFit() => Width = GetBestWidth();

        public override string ToString() => GetCaption();
    }

    public enum FixedStyle { None, Left, Right }
        /// <summary>Filter mode kept by column definitions built in code.</summary>
    public enum ColumnFilterMode { Value, DisplayText }
    /// <summary>Fixed side kept by column definitions built in code.</summary>
    public enum FixedKind { None, Left, Right }

    public class OptionsColumn
    {
        public bool AllowEdit { get; set; } = true;
        public bool ReadOnly { get; set; }
        public bool AllowFocus { get; set; } = true;
        public bool AllowShowHide { get; set; } = true;
        public DevExpress.Utils.DefaultBoolean AllowGroup { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public bool AllowMove { get; set; } = true;
        public DevExpress.Utils.DefaultBoolean AllowSort { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public bool AllowSize { get; set; } = true;
        public DevExpress.Utils.DefaultBoolean AllowMerge { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public bool AllowIncrementalSearch { get; set; } = true;
        public bool FixedWidth { get; set; }
        public bool ShowCaption { get; set; } = true;
        public bool ShowInCustomizationForm { get; set; } = true;
        public bool ShowInExpressionEditor { get; set; } = true;
        public bool TabStop { get; set; } = true;
        public DevExpress.Utils.DefaultBoolean Printable { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
    }

    public class OptionsColumnFilter
    {
        public bool AllowFilter { get; set; } = true;
        public bool AllowAutoFilter { get; set; } = true;
        public DevExpress.XtraGrid.Columns.AutoFilterCondition AutoFilterCondition { get; set; }
    }
    public enum AutoFilterCondition { Default, Like, Equals, Contains, BeginsWith, EndsWith, Greater, Less }

    /// <summary>A column's filter: a criteria over the rows.</summary>
    public class ColumnFilterInfo
    {
        public ColumnFilterInfo() { }
        public ColumnFilterInfo(string filterString) { FilterCriteria = DevExpress.Data.Filtering.CriteriaOperator.Parse(filterString); }
        public ColumnFilterInfo(string filterString, string displayText) : this(filterString) { DisplayText = displayText; }
        public string DisplayText { get; } = "";
        public ColumnFilterInfo(DevExpress.Data.Filtering.CriteriaOperator criteria) { FilterCriteria = criteria; }
        public DevExpress.Data.Filtering.CriteriaOperator FilterCriteria { get; }
        public string FilterString => DevExpress.Data.Filtering.CriteriaOperator.ToString(FilterCriteria);
        /// <summary>The compared value when the filter is a single comparison.</summary>
        public object Value => (FilterCriteria as DevExpress.Data.Filtering.BinaryOperator)?.RightOperand is DevExpress.Data.Filtering.OperandValue v ? v.Value
            : ((FilterCriteria as DevExpress.Data.Filtering.FunctionOperator)?.Operands.Count > 1 ? ((FilterCriteria as DevExpress.Data.Filtering.FunctionOperator).Operands[1] as DevExpress.Data.Filtering.OperandValue)?.Value : null);
        public static ColumnFilterInfo Empty => new ColumnFilterInfo();
    }

    public class GridColumnReadOnlyCollection : ReadOnlyCollectionBase, IEnumerable<GridColumn>
    {
        internal GridColumnReadOnlyCollection(IEnumerable<GridColumn> columns) { foreach (var c in columns) InnerList.Add(c); }
        public GridColumn this[int index] => (GridColumn)InnerList[index];
        public bool Contains(GridColumn column) => InnerList.Contains(column);
        public int IndexOf(GridColumn column) => InnerList.IndexOf(column);
        IEnumerator<GridColumn> IEnumerable<GridColumn>.GetEnumerator() { foreach (GridColumn c in InnerList) yield return c; }
    }

    public class GridColumnCollection : CollectionBase, IEnumerable<GridColumn>
    {
        readonly ColumnView view;
        public GridColumnCollection(ColumnView view) { this.view = view; }

        public GridColumn this[int index] => (GridColumn)InnerList[index];
        public GridColumn this[string fieldName] => ColumnByFieldName(fieldName);

        public GridColumn Add() { var c = new GridColumn(); Add(c); return c; }
        public void Add(GridColumn column)
        {
            if (InnerList.Contains(column)) return;
            column.view = view;
            InnerList.Add(column);
            view?.OnColumnAdded(column);
        }
        public void AddRange(GridColumn[] columns) { foreach (var c in columns) Add(c); }
        public GridColumn AddField(string fieldName) { var c = new GridColumn { FieldName = fieldName }; Add(c); return c; }
        public GridColumn AddVisible(string fieldName, string caption = null)
        {
            var c = new GridColumn { FieldName = fieldName, Caption = caption };
            Add(c);
            c.Visible = true;
            return c;
        }
        public void Remove(GridColumn column)
        {
            if (!InnerList.Contains(column)) return;
            column.Visible = false;
            InnerList.Remove(column);
            column.view = null;
            view?.OnColumnsChanged();
        }
        public int IndexOf(GridColumn column) => InnerList.IndexOf(column);
        public bool Contains(GridColumn column) => InnerList.Contains(column);
        public GridColumn ColumnByFieldName(string fieldName)
        {
            foreach (GridColumn c in InnerList) if (string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase)) return c;
            return null;
        }
        public GridColumn ColumnByName(string name)
        {
            foreach (GridColumn c in InnerList) if (c.Name == name) return c;
            return null;
        }
        protected override void OnClear() { foreach (GridColumn c in InnerList) { c.SetVisibleIndex(-1); c.view = null; } }
        protected override void OnClearComplete() => view?.OnColumnsChanged();
        protected override void OnRemoveComplete(int index, object value) => view?.OnColumnsChanged();

        IEnumerator<GridColumn> IEnumerable<GridColumn>.GetEnumerator() { foreach (GridColumn c in InnerList) yield return c; }
    }
}
