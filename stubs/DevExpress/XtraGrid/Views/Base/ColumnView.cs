// Stands in for DevExpress DevExpress.XtraGrid.Views.Base: a view over a data source's rows and columns,
// with filtering, sorting, focus, selection, editing and summaries done over the rows.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Data.Filtering;
using DevExpress.XtraGrid.Columns;

namespace DevExpress.XtraGrid.Views.Base
{
    public class ColumnView : BaseView
    {
        object dataSource;
        IList list;
        PropertyDescriptorCollection props = PropertyDescriptorCollection.Empty;
        List<int> rows = new List<int>();
        bool dirty = true;
        readonly HashSet<int> changedItems = new HashSet<int>();
        int focusedRowHandle = GridControl.InvalidRowHandle;
        int focusedListIndex = -1;
        GridColumn focusedColumn;
        readonly HashSet<object> selected = new HashSet<object>();
        readonly Dictionary<object, Dictionary<GridColumn, object>> unboundValues = new Dictionary<object, Dictionary<GridColumn, object>>();
        CriteriaOperator activeFilter;
        string findFilterText = "";
        object pendingNew;

        public ColumnView() { Columns = new GridColumnCollection(this); }
        public ColumnView(GridControl grid) : this() { GridControl = grid; }

        public GridColumnCollection Columns { get; }
        public ColumnViewOptionsBehavior OptionsBehavior { get; } = new ColumnViewOptionsBehavior();
        public ColumnViewOptionsSelection OptionsSelection { get; } = new ColumnViewOptionsSelection();
        public ColumnViewOptionsFind OptionsFind { get; } = new ColumnViewOptionsFind();
        public DevExpress.XtraGrid.Views.Grid.GridOptionsLayout OptionsLayout { get; } = new DevExpress.XtraGrid.Views.Grid.GridOptionsLayout();
        /// <summary>The in-place editor while a cell is edited (the grid control's editing control), else null.</summary>
        public DevExpress.XtraEditors.BaseEdit ActiveEditor => GridControl?.InplaceEditor;

        public event FocusedRowChangedEventHandler FocusedRowChanged;
        public event FocusedColumnChangedEventHandler FocusedColumnChanged;
        public event CellValueChangedEventHandler CellValueChanged;
        public event CellValueChangedEventHandler CellValueChanging;
        public event CustomColumnDisplayTextEventHandler CustomColumnDisplayText;
        public event CustomColumnDataEventHandler CustomUnboundColumnData;
        public event RowFilterEventHandler CustomRowFilter;
        public event ValidateRowEventHandler ValidateRow;
        public event InvalidRowExceptionEventHandler InvalidRowException;
        public event RowObjectEventHandler RowUpdated;
        public event RowObjectEventHandler RowDeleted;
        public event SelectionChangedEventHandler SelectionChanged;
        public event CustomSummaryEventHandler CustomSummaryCalculate;
        public event EventHandler ColumnFilterChanged;
        public event EventHandler RowCountChanged;
        public event CancelEventHandler ShowingEditor;
        public event EventHandler ShownEditor;
        public event EventHandler HiddenEditor;

        // ---- data source ----
        public object DataSource
        {
            get => dataSource;
            set { if (ReferenceEquals(dataSource, value) && list != null) return; dataSource = value; Bind(); }
        }
        internal void SetDataSource(object value) { dataSource = value; Bind(); }

        void Bind()
        {
            if (list is IBindingList old) old.ListChanged -= OnListChanged;
            list = ResolveList(dataSource, GridControl?.DataMember);
            props = list == null ? PropertyDescriptorCollection.Empty : ListBindingHelper.GetListItemProperties(list);
            if (list is IBindingList bl) bl.ListChanged += OnListChanged;
            unboundValues.Clear();
            selected.Clear();
            pendingNew = null;
            if (Columns.Count == 0 && OptionsBehavior.AutoPopulateColumns) PopulateColumns();
            dirty = true;
            focusedListIndex = -1;
            int prev = focusedRowHandle;
            focusedRowHandle = RowCount > 0 ? 0 : GridControl.InvalidRowHandle;
            focusedListIndex = focusedRowHandle >= 0 ? rows[0] : -1;
            RaiseDataSourceChanged();
            LayoutChanged();
            if (prev != focusedRowHandle || focusedRowHandle >= 0) FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(prev, focusedRowHandle));
        }

        internal static IList ResolveList(object source, string member)
        {
            if (source == null) return null;
            if (source is DataSet ds)
            {
                DataTable t = !string.IsNullOrEmpty(member) && ds.Tables.Contains(member) ? ds.Tables[member] : (ds.Tables.Count > 0 ? ds.Tables[0] : null);
                return t?.DefaultView;
            }
            if (source is DataTable dt) return dt.DefaultView;
            if (source is IListSource ls) return ls.GetList();
            if (source is IList l) return l;
            if (source is IEnumerable e && !(source is string)) return e.Cast<object>().ToList();
            return new object[] { source };
        }

        void OnListChanged(object sender, ListChangedEventArgs e)
        {
            if (e.ListChangedType == ListChangedType.PropertyDescriptorAdded || e.ListChangedType == ListChangedType.PropertyDescriptorDeleted || e.ListChangedType == ListChangedType.PropertyDescriptorChanged)
                props = ListBindingHelper.GetListItemProperties(list);
            // A changed value moves no row unless the rows are filtered or sorted.
            if (e.ListChangedType != ListChangedType.ItemChanged) dirty = true;
            else if (OrdersRows && !dirty) changedItems.Add(e.NewIndex);
            if (!IsLocked) GridControl?.ScheduleSync();
        }

        public override void PopulateColumns()
        {
            BeginUpdate();
            Columns.Clear();
            foreach (PropertyDescriptor p in props)
            {
                if (typeof(IList).IsAssignableFrom(p.PropertyType) && p.PropertyType != typeof(byte[])) continue;
                Columns.AddVisible(p.Name);
            }
            EndUpdate();
        }
        public override void PopulateColumns(object dataSource) { SetDataSource(dataSource); PopulateColumns(); }

        internal Type GetFieldType(string field)
        {
            var p = props.Find(field ?? "", true);
            if (p == null) return null;
            return Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
        }

        // ---- rows ----
        void EnsureRows()
        {
            if (!dirty && changedItems.Count == 0) return;
            int oldCount = rows.Count, oldFocus = focusedRowHandle;
            if (dirty) { rows = BuildRows(); changedItems.Clear(); } else ApplyItemChanges();
            dirty = false;
            int idx = focusedListIndex >= 0 ? rows.IndexOf(focusedListIndex) : -1;
            if (idx < 0 && rows.Count > 0) idx = focusedRowHandle >= 0 ? Math.Min(focusedRowHandle, rows.Count - 1) : 0;
            if (focusedRowHandle == GridControl.NewItemRowHandle) { if (oldCount != rows.Count) RowCountChanged?.Invoke(this, EventArgs.Empty); return; }
            focusedRowHandle = idx >= 0 ? idx : GridControl.InvalidRowHandle;
            focusedListIndex = idx >= 0 ? rows[idx] : -1;
            if (oldCount != rows.Count) RowCountChanged?.Invoke(this, EventArgs.Empty);
            // Rows coming or going move the focus as the grid shows it.
            if (oldFocus != focusedRowHandle) FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(oldFocus, focusedRowHandle));
        }

        bool OrdersRows => (ActiveFilterEnabled && !ReferenceEquals(activeFilter, null)) || findFilterText.Trim().Length > 0 || CustomRowFilter != null
            || Columns.Cast<GridColumn>().Any(c => c.FilterInfo.FilterCriteria != null || c.SortOrder != ColumnSortOrder.None || c.GroupIndex >= 0);

        List<int> BuildRows()
        {
            var result = new List<int>();
            if (list == null) return result;
            var filters = RowFilters();
            string find = (findFilterText ?? "").Trim();
            for (int i = 0; i < list.Count; i++) if (IsRowShown(i, filters, find)) result.Add(i);
            var sortCols = SortColumns();
            if (sortCols.Count > 0)
            {
                // Keys are read once per row; equal keys keep the source order.
                var keys = result.ToDictionary(li => li, li => sortCols.Select(c => SortValue(li, c)).ToArray());
                result.Sort((a, b) => CompareKeys(keys[a], keys[b], sortCols, a, b));
            }
            return result;
        }

        List<CriteriaOperator> RowFilters()
        {
            var result = Columns.Cast<GridColumn>().Where(c => c.FilterInfo.FilterCriteria != null).Select(c => c.FilterInfo.FilterCriteria).ToList();
            if (ActiveFilterEnabled && !ReferenceEquals(activeFilter, null)) result.Insert(0, activeFilter);
            return result;
        }

        bool IsRowShown(int i, List<CriteriaOperator> filters, string find)
        {
            object item = list[i];
            bool visible = true;
            Func<string, object> getter = f => GetListValue(i, item, f);
            foreach (var cf in filters) if (!CriteriaEvaluator.Fit(cf, getter)) { visible = false; break; }
            if (visible && find.Length > 0) visible = MatchesFind(i, item, find);
            if (CustomRowFilter != null)
            {
                var e = new RowFilterEventArgs(i, visible);
                CustomRowFilter(this, e);
                if (e.Handled) visible = e.Visible;
            }
            return visible;
        }

        List<GridColumn> SortColumns() => Columns.Cast<GridColumn>().Where(c => c.GroupIndex >= 0).OrderBy(c => c.GroupIndex)
            .Concat(Columns.Cast<GridColumn>().Where(c => c.GroupIndex < 0 && c.SortOrder != ColumnSortOrder.None).OrderBy(c => c.SortIndex)).ToList();

        /// <summary>A grouped column with FieldNameSortGroup orders its groups by that field's value.</summary>
        object SortValue(int li, GridColumn c) => c.GroupIndex >= 0 && !string.IsNullOrEmpty(c.FieldNameSortGroup) ? GetListValue(li, list[li], c.FieldNameSortGroup) : GetListValue(li, list[li], c);

        static int CompareKeys(object[] a, object[] b, List<GridColumn> sortCols, int ia, int ib)
        {
            for (int k = 0; k < sortCols.Count; k++)
            {
                int r = CompareValues(a[k], b[k]);
                if (r != 0) return sortCols[k].SortOrder == ColumnSortOrder.Descending ? -r : r;
            }
            return ia.CompareTo(ib);
        }

        /// <summary>Re-places only the rows whose values changed: each leaves its place and, when still shown, goes where its keys sort.</summary>
        void ApplyItemChanges()
        {
            var filters = RowFilters();
            string find = (findFilterText ?? "").Trim();
            var sortCols = SortColumns();
            object[] Key(int li) => sortCols.Select(c => SortValue(li, c)).ToArray();
            foreach (int li in changedItems)
            {
                int pos = rows.IndexOf(li);
                if (pos >= 0) rows.RemoveAt(pos);
                if (li < 0 || li >= list.Count || !IsRowShown(li, filters, find)) continue;
                var key = Key(li);
                int lo = 0, hi = rows.Count;
                while (lo < hi)
                {
                    int mid = (lo + hi) / 2;
                    if (CompareKeys(key, Key(rows[mid]), sortCols, li, rows[mid]) < 0) hi = mid; else lo = mid + 1;
                }
                rows.Insert(lo, li);
            }
            changedItems.Clear();
        }

        /// <summary>
        /// Each space-separated word of the find text must appear in at least one searched column.
        /// OptionsFind.Behavior, FindMode and FindDelay are never read, so the text always filters
        /// rows and takes effect at once. DevExpress can instead only highlight matches, and it
        /// also understands quoted phrases and field-name prefixes in the find text.
        /// </summary>
        bool MatchesFind(int listIndex, object item, string find)
        {
            var cols = VisibleColumns.ToList();
            string fields = OptionsFind.FindFilterColumns;
            if (!string.IsNullOrEmpty(fields) && fields != "*")
            {
                var names = fields.Split(';').Select(s => s.Trim());
                cols = Columns.Cast<GridColumn>().Where(c => names.Contains(c.FieldName, StringComparer.OrdinalIgnoreCase)).ToList();
            }
            foreach (string word in find.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
            {
                bool any = false;
                foreach (var c in cols)
                {
                    string text = Convert.ToString(GetListValue(listIndex, item, c)) ?? "";
                    bool hit = OptionsFind.Condition == DevExpress.Data.Filtering.FilterCondition.StartsWith
                        ? text.StartsWith(word, StringComparison.CurrentCultureIgnoreCase)
                        : text.IndexOf(word, StringComparison.CurrentCultureIgnoreCase) >= 0;
                    if (hit) { any = true; break; }
                }
                if (!any) return false;
            }
            return true;
        }

        internal static int CompareValues(object a, object b)
        {
            bool na = a == null || a is DBNull, nb = b == null || b is DBNull;
            if (na || nb) return na == nb ? 0 : (na ? -1 : 1);
            if (a.GetType() == b.GetType() && a is IComparable ca) return ca.CompareTo(b);
            if (CriteriaEvaluator.IsNumber(a) && CriteriaEvaluator.IsNumber(b)) return Convert.ToDecimal(a).CompareTo(Convert.ToDecimal(b));
            return string.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.CurrentCulture);
        }

        public override void RefreshData() { dirty = true; LayoutChanged(); }
        /// <summary>
        /// The row handle is ignored and the row list is not marked for rebuilding, so this only
        /// requests a layout sync; DevExpress re-reads that row's data and repaints it.
        /// </summary>
        public void RefreshRow(int rowHandle) => LayoutChanged();
        internal void OnDataChanged() { dirty = true; LayoutChanged(); }
        internal void OnLayoutChanged() => LayoutChanged();
        internal virtual void OnColumnAdded(GridColumn column) => LayoutChanged();
        internal void OnColumnsChanged() { dirty = true; LayoutChanged(); }

        internal void SetColumnVisible(GridColumn column, bool visible, int index)
        {
            var vis = Columns.Cast<GridColumn>().Where(c => c.VisibleIndex >= 0 && c != column).OrderBy(c => c.VisibleIndex).ToList();
            if (visible)
            {
                if (index < 0 || index > vis.Count) index = vis.Count;
                vis.Insert(index, column);
            }
            else column.SetVisibleIndex(-1);
            for (int i = 0; i < vis.Count; i++) vis[i].SetVisibleIndex(i);
            LayoutChanged();
        }

        internal IEnumerable<GridColumn> VisibleColumnsList => Columns.Cast<GridColumn>().Where(c => c.Visible && c.VisibleIndex >= 0).OrderBy(c => c.VisibleIndex);
        /// <summary>The columns the grid control shows, in order.</summary>
        internal virtual IEnumerable<GridColumn> ShownColumns => VisibleColumnsList;
        /// <summary>Called when the grid control paints a row, and when a row is clicked.</summary>
        internal virtual void OnRowShown(int rowHandle) { }
        internal virtual void OnRowClicked(int rowHandle, MouseEventArgs e, bool doubleClick) { }
        public GridColumnReadOnlyCollection VisibleColumns => new GridColumnReadOnlyCollection(VisibleColumnsList);
        public GridColumn GetVisibleColumn(int visibleIndex) => VisibleColumnsList.ElementAtOrDefault(visibleIndex);

        public int RowCount { get { EnsureRows(); return rows.Count; } }
        public int DataRowCount => RowCount;
        public int SelectedRowsCount => GetSelectedRows().Length;
        public bool IsEmpty => RowCount == 0;

        public bool IsValidRowHandle(int rowHandle) => rowHandle == GridControl.NewItemRowHandle ? pendingNew != null : rowHandle >= 0 && rowHandle < RowCount;
        public bool IsDataRow(int rowHandle) => rowHandle >= 0 && rowHandle < RowCount;
        /// <summary>
        /// Always false in this class, and its row list holds only data rows. Grouped columns
        /// (GroupIndex of zero or more) serve only as leading sort keys in SortColumns, so row
        /// handles run from zero over data rows alone. DevExpress grid views add group rows with
        /// negative handles.
        /// </summary>
        public virtual bool IsGroupRow(int rowHandle) => false;
        public bool IsNewItemRow(int rowHandle) => rowHandle == GridControl.NewItemRowHandle;
        /// <summary>
        /// Any data row counts as Visible whatever the scroll position; DevExpress reports whether
        /// the row is actually on screen, fully, partly or not at all.
        /// </summary>
        public DevExpress.XtraGrid.Views.Grid.RowVisibleState IsRowVisible(int rowHandle) => IsDataRow(rowHandle) ? DevExpress.XtraGrid.Views.Grid.RowVisibleState.Visible : DevExpress.XtraGrid.Views.Grid.RowVisibleState.Hidden;
        public int GetVisibleIndex(int rowHandle) => IsDataRow(rowHandle) ? rowHandle : -1;
        public int GetVisibleRowHandle(int visibleIndex) => IsDataRow(visibleIndex) ? visibleIndex : GridControl.InvalidRowHandle;
        public int GetNextVisibleRow(int visibleIndex) => visibleIndex + 1 < RowCount ? visibleIndex + 1 : GridControl.InvalidRowHandle;
        public int GetPrevVisibleRow(int visibleIndex) => visibleIndex - 1 >= 0 && visibleIndex - 1 < RowCount ? visibleIndex - 1 : GridControl.InvalidRowHandle;

        int ListIndex(int rowHandle)
        {
            if (rowHandle == GridControl.NewItemRowHandle && pendingNew != null) return list.IndexOf(pendingNew);
            EnsureRows();
            return rowHandle >= 0 && rowHandle < rows.Count ? rows[rowHandle] : -1;
        }
        public int GetDataSourceRowIndex(int rowHandle) => ListIndex(rowHandle);
        public int GetRowHandle(int dataSourceIndex) { EnsureRows(); int h = rows.IndexOf(dataSourceIndex); return h >= 0 ? h : GridControl.InvalidRowHandle; }

        public object GetRow(int rowHandle) { int i = ListIndex(rowHandle); return i >= 0 && i < list.Count ? list[i] : null; }
        public DataRow GetDataRow(int rowHandle) => (GetRow(rowHandle) as DataRowView)?.Row;
        public object GetFocusedRow() => GetRow(FocusedRowHandle);
        public DataRow GetFocusedDataRow() => GetDataRow(FocusedRowHandle);

        object GetListValue(int listIndex, object item, string field)
        {
            var col = Columns.ColumnByFieldName(field);
            if (col != null) return GetListValue(listIndex, item, col);
            return GetPropertyValue(item, field);
        }
        object GetPropertyValue(object item, string field)
        {
            if (item is DataRowView drv) return drv.Row.Table.Columns.Contains(field) ? drv.Row[field, drv.RowVersion == DataRowVersion.Proposed ? DataRowVersion.Proposed : DataRowVersion.Default] : null;
            var p = props.Find(field ?? "", true);
            return p?.GetValue(item);
        }
        object GetListValue(int listIndex, object item, GridColumn col)
        {
            if (col.UnboundType == UnboundColumnType.Bound && GetFieldType(col.FieldName) != null) return GetPropertyValue(item, col.FieldName);
            if (!string.IsNullOrEmpty(col.UnboundExpression))
                return CriteriaEvaluator.Evaluate(CriteriaOperator.Parse(col.UnboundExpression), f => f == col.FieldName ? null : GetListValue(listIndex, item, f));
            if (CustomUnboundColumnData != null)
            {
                var e = new CustomColumnDataEventArgs(col, listIndex, item, true, null);
                CustomUnboundColumnData(this, e);
                if (e.Value != null) return e.Value;
            }
            return unboundValues.TryGetValue(item, out var d) && d.TryGetValue(col, out var v) ? v : null;
        }

        public object GetRowCellValue(int rowHandle, GridColumn column)
        {
            int i = ListIndex(rowHandle);
            if (i < 0 || column == null) return null;
            return GetListValue(i, list[i], column);
        }
        public object GetRowCellValue(int rowHandle, string fieldName)
        {
            int i = ListIndex(rowHandle);
            if (i < 0) return null;
            return GetListValue(i, list[i], fieldName);
        }
        public object GetListSourceRowCellValue(int listSourceRowIndex, string fieldName) =>
            list != null && listSourceRowIndex >= 0 && listSourceRowIndex < list.Count ? GetListValue(listSourceRowIndex, list[listSourceRowIndex], fieldName) : null;
        public object GetListSourceRowCellValue(int listSourceRowIndex, GridColumn column) =>
            list != null && listSourceRowIndex >= 0 && listSourceRowIndex < list.Count && column != null ? GetListValue(listSourceRowIndex, list[listSourceRowIndex], column) : null;
        public object GetFocusedRowCellValue(GridColumn column) => GetRowCellValue(FocusedRowHandle, column);
        public object GetFocusedRowCellValue(string fieldName) => GetRowCellValue(FocusedRowHandle, fieldName);
        public object GetFocusedValue() => GetRowCellValue(FocusedRowHandle, FocusedColumn);

        public string GetRowCellDisplayText(int rowHandle, GridColumn column)
        {
            int i = ListIndex(rowHandle);
            if (i < 0 || column == null) return "";
            object value = GetListValue(i, list[i], column);
            return GetDisplayText(column, value, i);
        }
        public string GetRowCellDisplayText(int rowHandle, string fieldName)
        {
            var col = Columns.ColumnByFieldName(fieldName);
            return col != null ? GetRowCellDisplayText(rowHandle, col) : Convert.ToString(GetRowCellValue(rowHandle, fieldName));
        }
        public string GetFocusedRowCellDisplayText(GridColumn column) => GetRowCellDisplayText(FocusedRowHandle, column);
        public string GetFocusedRowCellDisplayText(string fieldName) => GetRowCellDisplayText(FocusedRowHandle, fieldName);

        internal string GetDisplayText(GridColumn column, object value, int listIndex)
        {
            string text = column.FormatDisplayText(value);
            if (CustomColumnDisplayText != null)
            {
                var e = new CustomColumnDisplayTextEventArgs(column, value, text, listIndex);
                CustomColumnDisplayText(this, e);
                text = e.DisplayText;
            }
            return text ?? "";
        }

        public void SetRowCellValue(int rowHandle, GridColumn column, object value)
        {
            int i = ListIndex(rowHandle);
            if (i < 0 || column == null) return;
            object item = list[i];
            if (column.UnboundType == UnboundColumnType.Bound && GetFieldType(column.FieldName) != null)
            {
                if (item is DataRowView drv) drv.Row[column.FieldName] = value ?? DBNull.Value;
                else props.Find(column.FieldName, true)?.SetValue(item, value);
            }
            else
            {
                if (CustomUnboundColumnData != null) CustomUnboundColumnData(this, new CustomColumnDataEventArgs(column, i, item, false, value));
                if (!unboundValues.TryGetValue(item, out var d)) unboundValues[item] = d = new Dictionary<GridColumn, object>();
                d[column] = value;
            }
            modifiedRow = item;
            CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(rowHandle, column, value));
            GridControl?.ScheduleSync();
        }
        public void SetRowCellValue(int rowHandle, string fieldName, object value)
        {
            var col = Columns.ColumnByFieldName(fieldName);
            if (col != null) { SetRowCellValue(rowHandle, col, value); return; }
            int i = ListIndex(rowHandle);
            if (i < 0) return;
            if (list[i] is DataRowView drv) drv.Row[fieldName] = value ?? DBNull.Value;
            else props.Find(fieldName, true)?.SetValue(list[i], value);
            modifiedRow = list[i];
            GridControl?.SyncView();
        }
        /// <summary>True while the focused row has edits not yet committed by UpdateCurrentRow.</summary>
        public bool FocusedRowModified => pendingNew != null || modifiedRow != null && ReferenceEquals(modifiedRow, GetFocusedRow());
        object modifiedRow;
        public void SetFocusedRowCellValue(GridColumn column, object value) => SetRowCellValue(FocusedRowHandle, column, value);
        public void SetFocusedRowCellValue(string fieldName, object value) => SetRowCellValue(FocusedRowHandle, fieldName, value);

        // ---- focus ----
        public int FocusedRowHandle
        {
            get { EnsureRows(); return pendingNew != null && focusedListIndex < 0 ? GridControl.NewItemRowHandle : focusedRowHandle; }
            set
            {
                // Focus moved in code closes the cell's editor first, its value posted while the focus is still its cell, as a move in the grid does.
                if (value != FocusedRowHandle) GridControl?.CloseInplaceEditor(true);
                EnsureRows();
                int prev = focusedRowHandle;
                if (value != GridControl.NewItemRowHandle) CommitPending();
                EnsureRows();
                if (value >= rows.Count) value = rows.Count - 1;
                if (value < 0 && value != GridControl.NewItemRowHandle) value = rows.Count > 0 && value != GridControl.InvalidRowHandle ? 0 : GridControl.InvalidRowHandle;
                if (value == prev) return;
                focusedRowHandle = value;
                focusedListIndex = value >= 0 ? rows[value] : -1;
                FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(prev, value));
                GridControl?.SyncFocus();
            }
        }
        public GridColumn FocusedColumn
        {
            get => focusedColumn ?? VisibleColumnsList.FirstOrDefault();
            set
            {
                if (focusedColumn == value) return;
                if (value != FocusedColumn) GridControl?.CloseInplaceEditor(true);
                var prev = focusedColumn;
                focusedColumn = value;
                FocusedColumnChanged?.Invoke(this, new FocusedColumnChangedEventArgs(prev, value));
                GridControl?.SyncFocus();
            }
        }
        /// <summary>
        /// Plain storage here: setting it scrolls nothing in this class, while DevExpress scrolls
        /// the view so that the given row is at the top.
        /// </summary>
        public int TopRowIndex { get; set; }
        public virtual DevExpress.XtraGrid.Views.Base.ViewInfo.BaseViewInfo GetViewInfo() => new DevExpress.XtraGrid.Views.Base.ViewInfo.BaseViewInfo(this);
        public void MoveFirst() => FocusedRowHandle = 0;
        public void MoveLast() => FocusedRowHandle = RowCount - 1;
        public void MoveNext() { if (FocusedRowHandle + 1 < RowCount) FocusedRowHandle = FocusedRowHandle + 1; }
        public void MoveBy(int delta) => FocusedRowHandle = Math.Max(0, Math.Min(RowCount - 1, FocusedRowHandle + delta));
        public void MakeRowVisible(int rowHandle) => GridControl?.MakeRowVisible(rowHandle);
        /// <summary>
        /// The invalidate argument is ignored; DevExpress uses it to decide whether to repaint.
        /// </summary>
        public void MakeRowVisible(int rowHandle, bool invalidate) => MakeRowVisible(rowHandle);
        public void MakeColumnVisible(GridColumn column) => GridControl?.MakeColumnVisible(column);

        internal void OnGridFocus(int rowHandle, GridColumn column)
        {
            if (column != null && column != focusedColumn) FocusedColumn = column;
            if (rowHandle != focusedRowHandle) FocusedRowHandle = rowHandle;
        }

        // ---- selection ----
        public int[] GetSelectedRows()
        {
            EnsureRows();
            if (!OptionsSelection.MultiSelect || selected.Count == 0)
                return focusedRowHandle >= 0 ? new[] { focusedRowHandle } : new int[0];
            var result = new List<int>();
            for (int h = 0; h < rows.Count; h++) if (selected.Contains(list[rows[h]])) result.Add(h);
            return result.ToArray();
        }
        public bool IsRowSelected(int rowHandle) => GetSelectedRows().Contains(rowHandle);
        public void SelectRow(int rowHandle) { var r = GetRow(rowHandle); if (r != null && selected.Add(r)) OnSelection(CollectionChangeAction.Add, rowHandle); }
        public void UnselectRow(int rowHandle) { var r = GetRow(rowHandle); if (r != null && selected.Remove(r)) OnSelection(CollectionChangeAction.Remove, rowHandle); }
        public void SelectRows(int startRowHandle, int endRowHandle) { for (int h = Math.Min(startRowHandle, endRowHandle); h <= Math.Max(startRowHandle, endRowHandle); h++) { var r = GetRow(h); if (r != null) selected.Add(r); } OnSelection(CollectionChangeAction.Refresh, GridControl.InvalidRowHandle); }
        public void SelectAll() => SelectRows(0, RowCount - 1);
        public void ClearSelection() { if (selected.Count == 0) return; selected.Clear(); OnSelection(CollectionChangeAction.Refresh, GridControl.InvalidRowHandle); }
        internal void SetSelection(IEnumerable<int> rowHandles)
        {
            var items = rowHandles.Select(GetRow).Where(r => r != null).ToList();
            if (items.Count == selected.Count && items.All(selected.Contains)) return;
            selected.Clear();
            foreach (var r in items) selected.Add(r);
            OnSelection(CollectionChangeAction.Refresh, GridControl.InvalidRowHandle);
        }
        void OnSelection(CollectionChangeAction action, int rowHandle)
        {
            SelectionChanged?.Invoke(this, new SelectionChangedEventArgs(action, rowHandle));
            GridControl?.SyncSelection();
        }

        // ---- adding, deleting, committing ----
        public void AddNewRow()
        {
            CommitPending();
            if (list == null) return;
            object item = null;
            if (list is IBindingList bl && bl.AllowNew) item = bl.AddNew();
            else if (!list.IsFixedSize && !list.IsReadOnly)
            {
                var t = ListBindingHelper.GetListItemType(list);
                if (t != null && t.GetConstructor(Type.EmptyTypes) != null) { item = Activator.CreateInstance(t); list.Add(item); }
            }
            if (item == null) return;
            pendingNew = item;
            dirty = true;
            EnsureRows();
            int prev = focusedRowHandle;
            int h = rows.IndexOf(list.IndexOf(item));
            focusedRowHandle = h >= 0 ? h : GridControl.NewItemRowHandle;
            focusedListIndex = h >= 0 ? rows[h] : -1;
            InitNewRow?.Invoke(this, new DevExpress.XtraGrid.Views.Grid.InitNewRowEventArgs(GridControl.NewItemRowHandle));
            FocusedRowChanged?.Invoke(this, new FocusedRowChangedEventArgs(prev, focusedRowHandle));
            LayoutChanged();
        }
        public event DevExpress.XtraGrid.Views.Grid.InitNewRowEventHandler InitNewRow;

        void CommitPending()
        {
            if (pendingNew == null) return;
            var item = pendingNew;
            pendingNew = null;
            if (item is IEditableObject eo) { try { eo.EndEdit(); } catch (Exception ex) { pendingNew = item; ReportInvalid(GridControl.NewItemRowHandle, item, ex.Message); return; } }
            dirty = true;
            RowUpdated?.Invoke(this, new RowObjectEventArgs(GetRowHandle(list.IndexOf(item)), item));
        }
        void ReportInvalid(int rowHandle, object row, string error)
        {
            var e = new InvalidRowExceptionEventArgs(rowHandle, row, error);
            InvalidRowException?.Invoke(this, e);
            if (e.ExceptionMode == DevExpress.XtraEditors.Controls.ExceptionMode.DisplayError) MessageBox.Show(e.ErrorText, e.WindowCaption);
        }

        public bool UpdateCurrentRow()
        {
            int h = FocusedRowHandle;
            object row = GetRow(h);
            if (row == null) return true;
            // As the grid does: a row without edits is neither validated nor reported updated.
            if (!FocusedRowModified) return true;
            if (ValidateRow != null)
            {
                var e = new ValidateRowEventArgs(h, row);
                ValidateRow(this, e);
                if (!e.Valid) { ReportInvalid(h, row, e.ErrorText); return false; }
            }
            modifiedRow = null;
            if (pendingNew != null) CommitPending();
            else RowUpdated?.Invoke(this, new RowObjectEventArgs(h, row));
            LayoutChanged();
            return true;
        }
        public void CancelUpdateCurrentRow()
        {
            if (pendingNew is IEditableObject eo) { pendingNew = null; eo.CancelEdit(); dirty = true; }
            else if (GetRow(FocusedRowHandle) is DataRowView drv && drv.Row.RowState == DataRowState.Modified) drv.Row.RejectChanges();
            LayoutChanged();
        }

        public void DeleteRow(int rowHandle)
        {
            int i = ListIndex(rowHandle);
            if (i < 0) return;
            object item = list[i];
            if (item == pendingNew) pendingNew = null;
            if (item is DataRowView drv) drv.Delete();
            else list.RemoveAt(i);
            selected.Remove(item);
            unboundValues.Remove(item);
            dirty = true;
            RowDeleted?.Invoke(this, new RowObjectEventArgs(rowHandle, item));
            EnsureRows();
            LayoutChanged();
        }
        public void DeleteSelectedRows() { foreach (int h in GetSelectedRows().OrderByDescending(x => x)) DeleteRow(h); }

        // ---- editor state (cells are edited in the grid control) ----
        internal bool editing;
        public override bool IsEditing => editing;
        public void ShowEditor() => GridControl?.ShowInplaceEditor(FocusedRowHandle, FocusedColumn, null);
        public void HideEditor() => GridControl?.CloseInplaceEditor(false);
        public void CloseEditor() => GridControl?.CloseInplaceEditor(true);
        public bool PostEditor() => GridControl?.PostInplaceEditor() ?? true;
        internal void RaiseCellValueChanging(int rowHandle, GridColumn column, object value) => CellValueChanging?.Invoke(this, new CellValueChangedEventArgs(rowHandle, column, value));
        internal bool RaiseShowingEditor() { var e = new CancelEventArgs(); ShowingEditor?.Invoke(this, e); return !e.Cancel; }
        internal void RaiseShownEditor() { editing = true; ShownEditor?.Invoke(this, EventArgs.Empty); }
        internal void RaiseHiddenEditor() { editing = false; HiddenEditor?.Invoke(this, EventArgs.Empty); }

        // ---- filtering ----
        public bool ActiveFilterEnabled { get => activeFilterEnabled; set { activeFilterEnabled = value; OnDataChanged(); } }
        bool activeFilterEnabled = true;
        /// <summary>
        /// Holds only the criteria set here. Column FilterInfo criteria are applied alongside it in
        /// RowFilters, but they never show up in this property, in ActiveFilterString or in
        /// ActiveFilter.IsEmpty. DevExpress keeps column filters and the active filter as one
        /// combined criteria.
        /// </summary>
        public CriteriaOperator ActiveFilterCriteria
        {
            get => activeFilter;
            set { activeFilter = value; OnDataChanged(); ColumnFilterChanged?.Invoke(this, EventArgs.Empty); }
        }
        public string ActiveFilterString
        {
            get => CriteriaOperator.ToString(activeFilter);
            set => ActiveFilterCriteria = CriteriaOperator.Parse(value);
        }
        public ViewFilter ActiveFilter => new ViewFilter(this);
        public string FindFilterText { get => findFilterText; set => ApplyFindFilter(value); }
        public void ApplyFindFilter(string text) { findFilterText = text ?? ""; OnDataChanged(); }
        public void ClearFindFilter() => ApplyFindFilter("");
        public void ClearColumnsFilter()
        {
            foreach (GridColumn c in Columns) c.FilterInfo = new ColumnFilterInfo();
            activeFilter = null;
            OnDataChanged();
            ColumnFilterChanged?.Invoke(this, EventArgs.Empty);
        }
        public void ClearSorting() { foreach (GridColumn c in Columns) c.SortOrder = ColumnSortOrder.None; }
        internal void OnColumnFilterChanged() { OnDataChanged(); ColumnFilterChanged?.Invoke(this, EventArgs.Empty); }

        /// <summary>First row handle (from startRowHandle) whose value in the column equals the given value.</summary>
        public int LocateByValue(int startRowHandle, GridColumn column, object value)
        {
            for (int h = Math.Max(0, startRowHandle); h < RowCount; h++) if (CriteriaEvaluator.ValuesEqual(GetRowCellValue(h, column), value)) return h;
            return GridControl.InvalidRowHandle;
        }
        public int LocateByValue(string fieldName, object value) => LocateByValue(0, fieldName, value);
        public int LocateByValue(int startRowHandle, string fieldName, object value)
        {
            for (int h = Math.Max(0, startRowHandle); h < RowCount; h++) if (CriteriaEvaluator.ValuesEqual(GetRowCellValue(h, fieldName), value)) return h;
            return GridControl.InvalidRowHandle;
        }
        public int FindRow(object row) { for (int h = 0; h < RowCount; h++) if (Equals(GetRow(h), row)) return h; return GridControl.InvalidRowHandle; }

        // ---- summaries ----
        internal object CalcSummary(GridSummaryItem item, IEnumerable<int> rowHandles, bool total)
        {
            var col = Columns.ColumnByFieldName(item.FieldName);
            if (item.SummaryType == SummaryItemType.Custom)
            {
                var start = new CustomSummaryEventArgs(GridControl.InvalidRowHandle, null, item, CustomSummaryProcess.Start, total);
                CustomSummaryCalculate?.Invoke(this, start);
                object totalValue = start.TotalValue;
                foreach (int h in rowHandles)
                {
                    var e = new CustomSummaryEventArgs(h, col != null ? GetRowCellValue(h, col) : GetRowCellValue(h, item.FieldName), item, CustomSummaryProcess.Calculate, total) { TotalValue = totalValue };
                    CustomSummaryCalculate?.Invoke(this, e);
                    totalValue = e.TotalValue;
                }
                var fin = new CustomSummaryEventArgs(GridControl.InvalidRowHandle, null, item, CustomSummaryProcess.Finalize, total) { TotalValue = totalValue };
                CustomSummaryCalculate?.Invoke(this, fin);
                return fin.TotalValue;
            }
            var values = rowHandles.Select(h => col != null ? GetRowCellValue(h, col) : GetRowCellValue(h, item.FieldName)).ToList();
            if (item.SummaryType == SummaryItemType.Count) return values.Count;
            var present = values.Where(v => v != null && !(v is DBNull)).ToList();
            switch (item.SummaryType)
            {
                case SummaryItemType.Sum: return present.Sum(v => ToDecimal(v));
                case SummaryItemType.Average: return present.Count == 0 ? (object)null : present.Average(v => ToDecimal(v));
                case SummaryItemType.Min: return present.Count == 0 ? null : present.Aggregate((a, b) => CompareValues(a, b) <= 0 ? a : b);
                case SummaryItemType.Max: return present.Count == 0 ? null : present.Aggregate((a, b) => CompareValues(a, b) >= 0 ? a : b);
                default: return null;
            }
        }
        static decimal ToDecimal(object v) { try { return Convert.ToDecimal(v); } catch { return 0m; } }
        internal IEnumerable<int> AllRowHandles => Enumerable.Range(0, RowCount);
        public void UpdateTotalSummary() => LayoutChanged();
        public void UpdateSummary() => LayoutChanged();
    }

    /// <summary>The view's filter as a set of column criteria.</summary>
    public class ViewFilter
    {
        readonly ColumnView view;
        internal ViewFilter(ColumnView view) { this.view = view; }
        public CriteriaOperator Criteria => view.ActiveFilterCriteria;
        public bool IsEmpty => ReferenceEquals(view.ActiveFilterCriteria, null);
        public void Clear() => view.ClearColumnsFilter();
        public void Add(GridColumn column, ColumnFilterInfo filter) { column.FilterInfo = filter; }
        List<ViewColumnFilterInfo> Items => view.Columns.Cast<GridColumn>().Where(c => c.FilterInfo.FilterCriteria != null).Select(c => new ViewColumnFilterInfo(c, c.FilterInfo)).ToList();
        public int Count => Items.Count;
        public ViewColumnFilterInfo this[int index] => Items[index];
        public override string ToString() => view.ActiveFilterString;
    }

    public class ViewColumnFilterInfo
    {
        public ViewColumnFilterInfo(GridColumn column, ColumnFilterInfo filter) { Column = column; Filter = filter; }
        public GridColumn Column { get; }
        public ColumnFilterInfo Filter { get; }
    }

    public class ColumnViewOptionsBehavior
    {
        public bool Editable { get; set; } = true;
        public bool ReadOnly { get; set; }
        public bool AutoPopulateColumns { get; set; } = true;
        public DevExpress.Utils.DefaultBoolean AllowAddRows { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public DevExpress.Utils.DefaultBoolean AllowDeleteRows { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public bool AutoExpandAllGroups { get; set; }
        public bool CopyToClipboardWithColumnHeaders { get; set; } = true;
        public DevExpress.Utils.EditorShowMode EditorShowMode { get; set; }
        public DevExpress.XtraGrid.Views.Grid.GridEditingMode EditingMode { get; set; }
    }

    public class ColumnViewOptionsView
    {
        public bool ShowViewCaption { get; set; }
    }

    public class ColumnViewOptionsSelection
    {
        public bool MultiSelect { get; set; }
        public bool EnableAppearanceFocusedCell { get; set; } = true;
        public bool EnableAppearanceFocusedRow { get; set; } = true;
        public bool EnableAppearanceHideSelection { get; set; } = true;
        public DevExpress.Utils.DefaultBoolean EnableAppearanceHotTrackedRow { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode MultiSelectMode { get; set; }
        public int CheckBoxSelectorColumnWidth { get; set; }
        public DevExpress.Utils.DefaultBoolean ShowCheckBoxSelectorInColumnHeader { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public DevExpress.Utils.DefaultBoolean AllowContentSelection { get; set; }
    }

    public class ColumnViewOptionsFind
    {
        public bool AlwaysVisible { get; set; }
        public bool AllowFindPanel { get; set; } = true;
        public bool ShowCloseButton { get; set; } = true;
        public bool ShowFindButton { get; set; } = true;
        public bool ShowClearButton { get; set; } = true;
        public bool ShowSearchNavButtons { get; set; } = true;
        public string FindNullPrompt { get; set; } = "";
        public string FindFilterColumns { get; set; } = "*";
        public int FindDelay { get; set; } = 1000;
        public FindMode FindMode { get; set; }
        public DevExpress.Data.Filtering.FilterCondition Condition { get; set; }
        public FindPanelBehavior Behavior { get; set; }
    }
    public enum FindMode { Default, Always, FindClick }
    public enum FindPanelBehavior { Filter, Search }
}
