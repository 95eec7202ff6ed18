// Stands in for DevExpress DevExpress.XtraGrid.Views.Grid: the tabular grid view, with its options, appearances and row/cell events.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;

namespace DevExpress.XtraGrid.Views.Grid
{
    public class GridView : ColumnView
    {
        public GridView() { GroupSummary = new GridGroupSummaryItemCollection(this); OptionsView = CreateOptionsView(); OptionsView.View = this; Appearance = CreateAppearances(); }
        internal virtual GridOptionsView CreateOptionsView() => new GridOptionsView();
        internal virtual GridViewAppearances CreateAppearances() => new GridViewAppearances();
        public GridView(GridControl grid) : this() { GridControl = grid; }

        public GridOptionsView OptionsView { get; }
        public GridOptionsCustomization OptionsCustomization { get; } = new GridOptionsCustomization();
        public GridOptionsPrint OptionsPrint { get; } = new GridOptionsPrint();
        public GridOptionsMenu OptionsMenu { get; } = new GridOptionsMenu();
        public GridOptionsDetail OptionsDetail { get; } = new GridOptionsDetail();
        public GridOptionsNavigation OptionsNavigation { get; } = new GridOptionsNavigation();
        public GridOptionsClipboard OptionsClipboard { get; } = new GridOptionsClipboard();
        public GridOptionsEditForm OptionsEditForm { get; } = new GridOptionsEditForm();
        public GridViewAppearances Appearance { get; }
        public GridViewAppearances AppearancePrint { get; } = new GridViewAppearances();
        public GridViewAppearances PaintAppearance => Appearance;
        public GridGroupSummaryItemCollection GroupSummary { get; }
        public GridColumnSortInfoCollection SortInfo => new GridColumnSortInfoCollection(this);

        public int RowHeight { get; set; } = -1;
        public int DetailHeight { get; set; } = 350;
        public int ColumnPanelRowHeight { get; set; } = -1;
        public int FixedLineWidth { get; set; } = 2;
        public int IndicatorWidth { get; set; } = -1;
        public int FooterPanelHeight { get; set; } = -1;
        public int GroupRowHeight { get; set; } = -1;
        public int BestFitMaxRowCount { get; set; } = -1;
        public Rectangle CustomizationFormBounds { get; set; }
        public string GroupPanelText { get; set; } = "";
        public string GroupFormat { get; set; } = "{0}: [#image]{1} {2}";
        public string NewItemRowText { get; set; } = "";
        public string ViewCaption { get; set; } = "";
        public DrawFocusRectStyle FocusRectStyle { get; set; }
        public ScrollVisibility HorzScrollVisibility { get; set; }
        public GridState State => IsEditing ? GridState.Editing : GridState.Normal;
        /// <summary>Setting it groups by the first columns of the sort order.</summary>
        public int GroupCount
        {
            get => Columns.Cast<GridColumn>().Count(c => c.GroupIndex >= 0);
            set
            {
                var sorted = Columns.Cast<GridColumn>().Where(c => c.SortIndex >= 0).OrderBy(c => c.SortIndex).ToList();
                for (int i = 0; i < sorted.Count; i++) sorted[i].GroupIndex = i < value ? i : -1;
            }
        }
        public bool IsFindPanelVisible { get; private set; }

        public event RowCellStyleEventHandler RowCellStyle;
        public event RowStyleEventHandler RowStyle;
        public event PopupMenuShowingEventHandler PopupMenuShowing;
        public event RowClickEventHandler RowClick;
        public event RowCellClickEventHandler RowCellClick;
        public event RowCellCustomDrawEventHandler CustomDrawCell;
        public event RowIndicatorCustomDrawEventHandler CustomDrawRowIndicator;
        public event ColumnHeaderCustomDrawEventHandler CustomDrawColumnHeader;
        public event CustomRowCellEditEventHandler CustomRowCellEdit;
        public event RowHeightEventHandler CalcRowHeight;
        public event GridMenuItemClickEventHandler GridMenuItemClick;
        public event EventHandler ColumnPositionChanged;
        public event EventHandler ColumnWidthChanged;
        public event EventHandler EndSorting;
        public event LayoutAllowEventHandler BeforeLoadLayout;
        public event DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventHandler ValidatingEditor;
        public event DevExpress.XtraEditors.Controls.InvalidValueExceptionEventHandler InvalidValueException;
        public event MasterRowGetChildListEventHandler MasterRowGetChildList;
        public event MasterRowGetRelationCountEventHandler MasterRowGetRelationCount;
        public event MasterRowGetRelationNameEventHandler MasterRowGetRelationName;
        public event MasterRowEmptyEventHandler MasterRowEmpty;
        public event CustomMasterRowEventHandler MasterRowExpanded;
        public event CustomMasterRowEventHandler MasterRowCollapsed;
        public event MasterRowCanExpandEventHandler MasterRowExpanding;
        public event CustomDrawEventHandler CustomDrawEmptyForeground;
        public event RowObjectCustomDrawEventHandler CustomDrawGroupRow;
        public event EventHandler TopRowChanged;
        public event EventHandler Layout;
        public event EventHandler ColumnChanged;
        internal void RaiseCustomDrawEmptyForeground(CustomDrawEventArgs e) => CustomDrawEmptyForeground?.Invoke(this, e);
        internal bool HasEmptyForeground => CustomDrawEmptyForeground != null;
        internal void RaiseTopRowChanged(int top) { TopRowIndex = top; TopRowChanged?.Invoke(this, EventArgs.Empty); }
        public event EventHandler LeftCoordChanged;
        internal void RaiseLeftCoordChanged() => LeftCoordChanged?.Invoke(this, EventArgs.Empty);
        /// <summary>The columns' horizontal scroll position in pixels; setting it scrolls.</summary>
        public int LeftCoord
        {
            get => GridControl?.LeftCoord ?? 0;
            set { if (GridControl == null || GridControl.LeftCoord == value) return; GridControl.LeftCoord = value; RaiseLeftCoordChanged(); }
        }
        /// <summary>Repaints one cell.</summary>
        public void RefreshRowCell(int rowHandle, GridColumn column) => GridControl?.RefreshCell(rowHandle, column);
        public override void LayoutChanged() { base.LayoutChanged(); if (!IsLocked) Layout?.Invoke(this, EventArgs.Empty); }
        internal override void OnColumnAdded(GridColumn column) { base.OnColumnAdded(column); ColumnChanged?.Invoke(this, EventArgs.Empty); }
        internal bool HasCustomDrawCell => CustomDrawCell != null;
        internal bool HasCustomDrawRowIndicator => CustomDrawRowIndicator != null;
        internal bool HasCustomDrawColumnHeader => CustomDrawColumnHeader != null;
        internal void RaiseCustomDrawColumnHeader(ColumnHeaderCustomDrawEventArgs e) => CustomDrawColumnHeader?.Invoke(this, e);
        internal void RaiseCustomDrawRowIndicator(RowIndicatorCustomDrawEventArgs e) => CustomDrawRowIndicator?.Invoke(this, e);
        internal void RaiseCustomDrawCell(RowCellCustomDrawEventArgs e) => CustomDrawCell?.Invoke(this, e);

        /// <summary>The editor item for a cell about to be edited: CustomRowCellEdit may replace the column's.</summary>
        internal DevExpress.XtraEditors.Repository.RepositoryItem RaiseCustomRowCellEditForEditing(int rowHandle, GridColumn column, DevExpress.XtraEditors.Repository.RepositoryItem item)
        {
            var e = new CustomRowCellEditEventArgs(rowHandle, column, item);
            CustomRowCellEdit?.Invoke(this, e);
            return e.RepositoryItem;
        }
        internal void RaiseRowCellStyle(RowCellStyleEventArgs e) => RowCellStyle?.Invoke(this, e);
        internal void RaiseRowStyle(RowStyleEventArgs e) => RowStyle?.Invoke(this, e);
        internal bool HasStyleHandlers => RowCellStyle != null || RowStyle != null;
        internal void RaisePopupMenuShowing(PopupMenuShowingEventArgs e) => PopupMenuShowing?.Invoke(this, e);
        internal void RaiseRowClick(RowClickEventArgs e) => RowClick?.Invoke(this, e);
        internal void RaiseRowCellClick(RowCellClickEventArgs e) => RowCellClick?.Invoke(this, e);
        internal void RaiseGridMenuItemClick(GridMenuItemClickEventArgs e) => GridMenuItemClick?.Invoke(this, e);
        internal void RaiseColumnPositionChanged(GridColumn column) => ColumnPositionChanged?.Invoke(column, EventArgs.Empty);
        internal void RaiseColumnWidthChanged() => ColumnWidthChanged?.Invoke(this, EventArgs.Empty);
        internal void RaiseEndSorting() => EndSorting?.Invoke(this, EventArgs.Empty);
        internal bool RaiseValidatingEditor(DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventArgs e)
        {
            ValidatingEditor?.Invoke(this, e);
            if (e.Valid) return true;
            var x = new DevExpress.XtraEditors.Controls.InvalidValueExceptionEventArgs(e.ErrorText, null, e.Value) { ExceptionMode = DevExpress.XtraEditors.Controls.ExceptionMode.DisplayError, WindowCaption = "Error" };
            InvalidValueException?.Invoke(this, x);
            if (x.ExceptionMode == DevExpress.XtraEditors.Controls.ExceptionMode.DisplayError) MessageBox.Show(x.ErrorText, x.WindowCaption);
            return false;
        }

        public GridOptionsScrollAnnotations OptionsScrollAnnotations { get; } = new GridOptionsScrollAnnotations();
        public DevExpress.XtraEditors.Controls.BorderStyles BorderStyle { get; set; }
        public int RowSeparatorHeight { get; set; }
        public GridColumnReadOnlyCollection GroupedColumns => new GridColumnReadOnlyCollection(Columns.Cast<GridColumn>().Where(c => c.GroupIndex >= 0).OrderBy(c => c.GroupIndex));
        public bool IsFocusedView => GridControl?.FocusedView == this;
        public int GetFocusedDataSourceRowIndex() => GetDataSourceRowIndex(FocusedRowHandle);
        /// <summary>
        /// This stub always returns null, whereas DevExpress returns the value that the group row
        /// groups by.
        /// </summary>
        public object GetGroupRowValue(int rowHandle) => null;
        public object GetGroupRowValue(int rowHandle, GridColumn column) => null;
        /// <summary>
        /// This stub always returns GridControl.InvalidRowHandle, whereas DevExpress returns the
        /// handle of the child row at childIndex within the group.
        /// </summary>
        public int GetChildRowHandle(int rowHandle, int childIndex) => GridControl.InvalidRowHandle;
        /// <summary>
        /// This stub returns the group row handle unchanged, whereas DevExpress maps a group row to
        /// a data row inside it.
        /// </summary>
        public int GetDataRowHandleByGroupRowHandle(int groupRowHandle) => groupRowHandle;
        public void InvalidateRows() => GridControl?.SyncView();
        public void InvalidateRow(int rowHandle) => GridControl?.SyncView();
        /// <summary>
        /// The key press argument is ignored here, so the editor opens without the typed character;
        /// DevExpress passes the key on to the opened editor.
        /// </summary>
        public void ShowEditorByKeyPress(KeyPressEventArgs e) => ShowEditor();
        public void BeginSort() => BeginUpdate();
        public void EndSort() { EndUpdate(); RaiseEndSorting(); }
        public void BeginSelection() => BeginUpdate();
        public void EndSelection() => EndUpdate();

        // ---- master rows: details are not shown here, so rows only keep their expanded flag ----
        readonly HashSet<object> expandedMasters = new HashSet<object>();
        /// <summary>
        /// Only an expanded flag per row object is kept here; unlike DevExpress, no detail view is
        /// created or shown when a master row expands.
        /// </summary>
        public bool GetMasterRowExpanded(int rowHandle) { var r = GetRow(rowHandle); return r != null && expandedMasters.Contains(r); }
        public void ExpandMasterRow(int rowHandle) => ExpandMasterRow(rowHandle, 0);
        public void ExpandMasterRow(int rowHandle, int relationIndex)
        {
            var r = GetRow(rowHandle);
            if (r == null || expandedMasters.Contains(r)) return;
            var e = new MasterRowCanExpandEventArgs(rowHandle, relationIndex);
            MasterRowExpanding?.Invoke(this, e);
            if (!e.Allow) return;
            expandedMasters.Add(r);
            MasterRowExpanded?.Invoke(this, new CustomMasterRowEventArgs(rowHandle, relationIndex));
        }
        public void CollapseMasterRow(int rowHandle) => CollapseMasterRow(rowHandle, 0);
        public void CollapseMasterRow(int rowHandle, int relationIndex)
        {
            var r = GetRow(rowHandle);
            if (r != null && expandedMasters.Remove(r)) MasterRowCollapsed?.Invoke(this, new CustomMasterRowEventArgs(rowHandle, relationIndex));
        }
        /// <summary>
        /// This stub always returns null, even for an expanded master row, whereas DevExpress
        /// returns the open detail view.
        /// </summary>
        public BaseView GetDetailView(int rowHandle, int relationIndex) => null;

        // ---- column errors of the focused row ----
        readonly Dictionary<GridColumn, string> columnErrors = new Dictionary<GridColumn, string>();
        object errorRow;
        public void SetColumnError(GridColumn column, string errorText) => SetColumnError(column, errorText, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Default);
        /// <summary>
        /// The ErrorType argument is ignored in this stub, so every error is kept as plain text;
        /// DevExpress uses the type to pick the icon shown in the cell.
        /// </summary>
        public void SetColumnError(GridColumn column, string errorText, DevExpress.XtraEditors.DXErrorProvider.ErrorType type)
        {
            var row = GetFocusedRow();
            if (!ReferenceEquals(row, errorRow)) { columnErrors.Clear(); errorRow = row; }
            if (column == null) return;
            if (string.IsNullOrEmpty(errorText)) columnErrors.Remove(column); else columnErrors[column] = errorText;
            GridControl?.SyncView();
        }
        public void ClearColumnErrors() { columnErrors.Clear(); GridControl?.SyncView(); }
        internal string GetCellError(int rowHandle, GridColumn column) => column != null && errorRow != null && ReferenceEquals(GetRow(rowHandle), errorRow) && columnErrors.TryGetValue(column, out var t) ? t : "";

        // ---- cell selection ----
        readonly HashSet<(object, GridColumn)> selectedCells = new HashSet<(object, GridColumn)>();
        public GridCell[] GetSelectedCells()
        {
            if (OptionsSelection.MultiSelectMode != GridMultiSelectMode.CellSelect)
                return GetSelectedRows().SelectMany(h => VisibleColumnsList.Select(c => new GridCell(h, c))).ToArray();
            var result = new List<GridCell>();
            for (int h = 0; h < RowCount; h++) { var r = GetRow(h); foreach (var c in VisibleColumnsList) if (selectedCells.Contains((r, c))) result.Add(new GridCell(h, c)); }
            return result.ToArray();
        }
        public bool IsCellSelected(int rowHandle, GridColumn column) => selectedCells.Contains((GetRow(rowHandle), column)) || OptionsSelection.MultiSelectMode != GridMultiSelectMode.CellSelect && IsRowSelected(rowHandle);
        public void SelectCell(int rowHandle, GridColumn column) { var r = GetRow(rowHandle); if (r != null && column != null) selectedCells.Add((r, column)); }
        public void SelectCells(int startRowHandle, GridColumn startColumn, int endRowHandle, GridColumn endColumn)
        {
            var cols = VisibleColumnsList.ToList();
            int c1 = cols.IndexOf(startColumn), c2 = cols.IndexOf(endColumn);
            for (int h = Math.Min(startRowHandle, endRowHandle); h <= Math.Max(startRowHandle, endRowHandle); h++)
                for (int c = Math.Min(c1, c2); c >= 0 && c <= Math.Max(c1, c2); c++) SelectCell(h, cols[c]);
        }

        public GridHitInfo CalcHitInfo(Point point) => GridControl?.CalcHitInfo(point) ?? new GridHitInfo();
        public GridHitInfo CalcHitInfo(int x, int y) => CalcHitInfo(new Point(x, y));
        public override DevExpress.XtraGrid.Views.Base.ViewInfo.BaseViewInfo GetViewInfo() => new GridViewInfo(this);

        /// <summary>
        /// Grouping never collapses rows in this stub, so ExpandAllGroups, CollapseAllGroups and
        /// ExpandGroupRow do nothing; in DevExpress they change which group rows are expanded.
        /// </summary>
        public void ExpandAllGroups() { }
        public void CollapseAllGroups() { }
        public void ExpandGroupRow(int rowHandle) { }
        public void ClearGrouping() { BeginUpdate(); foreach (GridColumn c in Columns) c.GroupIndex = -1; EndUpdate(); }
        public void BestFitColumns() { foreach (var c in VisibleColumnsList) c.Width = Math.Max(c.GetBestWidth(), GridControl?.MeasureColumn(c) ?? 0); LayoutChanged(); }
        /// <summary>
        /// The onlyVisibleRows argument is ignored, and the same best fit as the parameterless
        /// overload runs.
        /// </summary>
        public void BestFitColumns(bool onlyVisibleRows) => BestFitColumns();
        public void ShowFindPanel() { IsFindPanelVisible = true; OptionsFind.AlwaysVisible = true; GridControl?.SyncView(); }
        public void HideFindPanel() { IsFindPanelVisible = false; ClearFindFilter(); GridControl?.SyncView(); }
        /// <summary>
        /// This method does nothing in this stub, whereas DevExpress opens the Customization Form
        /// for hidden columns.
        /// </summary>
        public void ShowCustomization() { }
        /// <summary>
        /// ShowLoadingPanel and HideLoadingPanel do nothing in this stub, whereas DevExpress shows
        /// and hides a loading indicator over the view.
        /// </summary>
        public void ShowLoadingPanel() { }
        public void HideLoadingPanel() { }
        public void CopyToClipboard()
        {
            var cols = VisibleColumnsList.ToList();
            var lines = new List<string>();
            if (OptionsBehavior.CopyToClipboardWithColumnHeaders) lines.Add(string.Join("\t", cols.Select(c => c.GetCaption())));
            foreach (int h in GetSelectedRows()) lines.Add(string.Join("\t", cols.Select(c => GetRowCellDisplayText(h, c))));
            Clipboard.SetText(string.Join(Environment.NewLine, lines));
        }

        /// <summary>Writes the columns' visibility, order, width, sorting and grouping as XML.</summary>
        public void SaveLayoutToXml(string path) { using (var s = File.Create(path)) SaveLayoutToStream(s); }
        /// <summary>
        /// Unlike DevExpress, which stores many view options, this stub writes only the per-column
        /// attributes listed in LayoutSerializer.Save.
        /// </summary>
        public void SaveLayoutToStream(Stream stream) => LayoutSerializer.Save(this, stream);
        public void RestoreLayoutFromXml(string path) { if (File.Exists(path)) using (var s = File.OpenRead(path)) RestoreLayoutFromStream(s); }
        public void RestoreLayoutFromStream(Stream stream)
        {
            // Unlike DevExpress, no layout version is read from the stream, so the event args
            // carry only the view's own OptionsLayout.LayoutVersion.
            var e = new LayoutAllowEventArgs(OptionsLayout.LayoutVersion);
            BeforeLoadLayout?.Invoke(this, e);
            if (e.Allow) LayoutSerializer.Restore(this, stream);
        }
    }

    /// <summary>Column layout kept as XML (visible index, width, sort and group).</summary>
    static class LayoutSerializer
    {
        public static void Save(ColumnView view, Stream stream)
        {
            // Only the name, field name, visible index, width, sort order, sort index and group
            // index of each column are written. View options, filters, summaries and appearances,
            // which DevExpress also saves, are not written.
            var root = new System.Xml.Linq.XElement("Layout", view.Columns.Cast<GridColumn>().Select(c => new System.Xml.Linq.XElement("Column",
                new System.Xml.Linq.XAttribute("Name", c.Name), new System.Xml.Linq.XAttribute("FieldName", c.FieldName),
                new System.Xml.Linq.XAttribute("VisibleIndex", c.VisibleIndex), new System.Xml.Linq.XAttribute("Width", c.Width),
                new System.Xml.Linq.XAttribute("SortOrder", c.SortOrder), new System.Xml.Linq.XAttribute("SortIndex", c.SortIndex), new System.Xml.Linq.XAttribute("GroupIndex", c.GroupIndex))));
            root.Save(stream);
        }
        public static void Restore(ColumnView view, Stream stream)
        {
            var root = System.Xml.Linq.XElement.Load(stream);
            view.BeginUpdate();
            // Elements are applied in ascending VisibleIndex order, so hidden columns saved with
            // -1 come first. A column is matched by Name first and by FieldName second; a saved
            // column with no match is skipped, and no column is added or removed.
            foreach (var x in root.Elements("Column").OrderBy(x => (int)x.Attribute("VisibleIndex")))
            {
                var c = view.Columns.ColumnByName((string)x.Attribute("Name")) ?? view.Columns.ColumnByFieldName((string)x.Attribute("FieldName"));
                if (c == null) continue;
                c.Width = (int)x.Attribute("Width");
                c.VisibleIndex = (int)x.Attribute("VisibleIndex");
                c.SortOrder = (ColumnSortOrder)Enum.Parse(typeof(ColumnSortOrder), (string)x.Attribute("SortOrder"));
                c.SortIndex = (int)x.Attribute("SortIndex");
                c.GroupIndex = (int)x.Attribute("GroupIndex");
            }
            view.EndUpdate();
        }
    }

    public enum DrawFocusRectStyle { CellFocus, RowFocus, None, RowFullFocus }
    public enum GridMultiSelectMode { RowSelect, CellSelect, CheckBoxRowSelect }
    public enum NewItemRowPosition { None, Top, Bottom }
    public enum GroupFooterShowMode { Hidden, VisibleIfExpanded, VisibleAlways }
        public enum GridState { Normal, Editing, Selection, Sizing, Scrolling }
    public enum GridEditingMode { Default, Inplace, EditForm, EditFormInplace, EditFormInplaceHideCurrentRow }

    public class GridOptionsView : ColumnViewOptionsView
    {
        public bool ShowGroupPanel { get; set; } = true;
        public bool ColumnAutoWidth { get; set; } = true;
        public bool ShowIndicator { get; set; } = true;
        public bool ShowAutoFilterRow { get; set; }
        public bool RowAutoHeight { get; set; }
        public bool ShowFooter { get; set; }
        public bool EnableAppearanceEvenRow { get; set; }
        public bool EnableAppearanceOddRow { get; set; }
        public DevExpress.Utils.DefaultBoolean ColumnHeaderAutoHeight { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public bool ShowColumnHeaders { get; set; } = true;
        public DevExpress.Utils.DefaultBoolean ShowVerticalLines { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public DevExpress.Utils.DefaultBoolean ShowHorizontalLines { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public bool ShowDetailButtons { get; set; } = true;
        public int BestFitMaxRowCount { get; set; } = -1;
        internal GridView View;
        private NewItemRowPosition newItemRowPosition;
        /// <summary>Setting it shows or takes away the new-item row (and its cells) at once.</summary>
        public NewItemRowPosition NewItemRowPosition { get => newItemRowPosition; set { newItemRowPosition = value; View?.GridControl?.ScheduleSync(); } }
        public GroupFooterShowMode GroupFooterShowMode { get; set; }
        public DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode ShowFilterPanelMode { get; set; }
        public GroupDrawMode GroupDrawMode { get; set; }
    }
    public enum GroupDrawMode { Default, Standard, Office, Office2003 }

    public class GridOptionsCustomization
    {
        public bool AllowGroup { get; set; } = true;
        public bool AllowSort { get; set; } = true;
        public bool AllowFilter { get; set; } = true;
        public bool AllowColumnMoving { get; set; } = true;
        public bool AllowColumnResizing { get; set; } = true;
        public bool AllowQuickHideColumns { get; set; } = true;
    }

    public class GridOptionsPrint
    {
        public bool PrintDetails { get; set; }
        public bool PrintFilterInfo { get; set; }
        public bool PrintPreview { get; set; }
        public bool UsePrintStyles { get; set; } = true;
        public bool AutoWidth { get; set; } = true;
        public bool PrintVertLines { get; set; } = true;
        public bool PrintHorzLines { get; set; } = true;
        public bool EnableAppearanceEvenRow { get; set; }
        public bool EnableAppearanceOddRow { get; set; }
        public bool PrintGroupFooter { get; set; } = true;
        public bool PrintFooter { get; set; } = true;
        public bool PrintHeader { get; set; } = true;
        public bool ExpandAllGroups { get; set; } = true;
        public bool ExpandAllDetails { get; set; }
        public bool PrintSelectedRowsOnly { get; set; }
    }

    public class GridOptionsMenu
    {
        public bool EnableColumnMenu { get; set; } = true;
        public bool EnableFooterMenu { get; set; } = true;
        public bool EnableGroupPanelMenu { get; set; } = true;
        public bool EnableGroupRowMenu { get; set; }
        public DevExpress.Utils.DefaultBoolean ShowAddNewSummaryItem { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public bool ShowAutoFilterRowItem { get; set; } = true;
        public bool ShowConditionalFormattingItem { get; set; }
        public bool ShowDateTimeGroupIntervalItems { get; set; } = true;
        public bool ShowGroupSortSummaryItems { get; set; } = true;
        public bool ShowSplitItem { get; set; } = true;
        public DefaultBoolean ShowSummaryItemMode { get; set; }
    }

    public class GridOptionsDetail
    {
        public bool EnableMasterViewMode { get; set; } = true;
        public bool ShowDetailTabs { get; set; } = true;
        public bool AllowExpandEmptyDetails { get; set; }
        public bool SmartDetailHeight { get; set; }
        public bool EnableDetailToolTip { get; set; }
    }

    public class GridOptionsLayout : DevExpress.Utils.OptionsLayoutBase
    {
        public bool StoreVisualOptions { get; set; } = true;
        public OptionsColumnLayout Columns { get; } = new OptionsColumnLayout();
    }
    public class OptionsColumnLayout
    {
        public bool RemoveOldColumns { get; set; } = true;
    }

    public class GridOptionsNavigation
    {
        public bool EnterMoveNextColumn { get; set; }
        public bool AutoFocusNewRow { get; set; }
    }

    public class GridOptionsClipboard
    {
        public DefaultBoolean AllowCopy { get; set; }
        public DevExpress.Export.PasteMode PasteMode { get; set; }
    }

    public class GridOptionsScrollAnnotations
    {
        public DefaultBoolean ShowSelectedRows { get; set; }
    }

    public class GridOptionsEditForm
    {
        public int PopupEditFormWidth { get; set; } = 500;
    }

    public class GridViewAppearances
    {
        public AppearanceObject ColumnFilterButton { get; } = new AppearanceObject();
        public AppearanceObject ColumnFilterButtonActive { get; } = new AppearanceObject();
        public AppearanceObject CustomizationFormHint { get; } = new AppearanceObject();
        public AppearanceObject DetailTip { get; } = new AppearanceObject();
        public AppearanceObject Empty { get; } = new AppearanceObject();
        public AppearanceObject EvenRow { get; } = new AppearanceObject();
        public AppearanceObject FilterCloseButton { get; } = new AppearanceObject();
        public AppearanceObject FilterPanel { get; } = new AppearanceObject();
        public AppearanceObject FixedLine { get; } = new AppearanceObject();
        public AppearanceObject FocusedCell { get; } = new AppearanceObject();
        public AppearanceObject FocusedRow { get; } = new AppearanceObject();
        public AppearanceObject FooterPanel { get; } = new AppearanceObject();
        public AppearanceObject GroupButton { get; } = new AppearanceObject();
        public AppearanceObject GroupFooter { get; } = new AppearanceObject();
        public AppearanceObject GroupPanel { get; } = new AppearanceObject();
        public AppearanceObject GroupRow { get; } = new AppearanceObject();
        public AppearanceObject HeaderPanel { get; } = new AppearanceObject();
        public AppearanceObject HideSelectionRow { get; } = new AppearanceObject();
        public AppearanceObject HorzLine { get; } = new AppearanceObject();
        public AppearanceObject HotTrackedRow { get; } = new AppearanceObject();
        public AppearanceObject Lines { get; } = new AppearanceObject();
        public AppearanceObject NoSearchResults { get; } = new AppearanceObject();
        public AppearanceObject OddRow { get; } = new AppearanceObject();
        public AppearanceObject Preview { get; } = new AppearanceObject();
        public AppearanceObject Row { get; } = new AppearanceObject();
        public AppearanceObject RowSeparator { get; } = new AppearanceObject();
        public AppearanceObject SelectedRow { get; } = new AppearanceObject();
        public AppearanceObject TopNewRow { get; } = new AppearanceObject();
        public AppearanceObject VertLine { get; } = new AppearanceObject();
        public AppearanceObject ViewCaption { get; } = new AppearanceObject();
    }

    /// <summary>The view's sort columns, in order.</summary>
    public class GridColumnSortInfoCollection : IEnumerable
    {
        readonly GridView view;
        internal GridColumnSortInfoCollection(GridView view) { this.view = view; }
        List<GridColumn> Sorted => view.Columns.Cast<GridColumn>().Where(c => c.SortOrder != ColumnSortOrder.None).OrderBy(c => c.SortIndex).ToList();
        public int Count => Sorted.Count;
        public GridColumnSortInfo this[int index] { get { var c = Sorted[index]; return new GridColumnSortInfo(c, c.SortOrder); } }
        public void Clear() { view.BeginUpdate(); foreach (GridColumn c in view.Columns) c.SortOrder = ColumnSortOrder.None; view.EndUpdate(); }
        public void Add(GridColumnSortInfo info) => Add(info.Column, info.SortOrder);
        public void Add(GridColumn column, ColumnSortOrder order) { column.SortIndex = Count; column.SortOrder = order; view.RaiseEndSorting(); }
        public void AddRange(GridColumnSortInfo[] infos) { foreach (var i in infos) Add(i); }
        public IEnumerator GetEnumerator() => Sorted.Select(c => new GridColumnSortInfo(c, c.SortOrder)).GetEnumerator();
    }

}

namespace DevExpress.XtraGrid.Columns
{
    public class GridColumnSortInfo
    {
        public GridColumnSortInfo(GridColumn column, ColumnSortOrder sortOrder) { Column = column; SortOrder = sortOrder; }
        public GridColumn Column { get; }
        public ColumnSortOrder SortOrder { get; }
    }
}
