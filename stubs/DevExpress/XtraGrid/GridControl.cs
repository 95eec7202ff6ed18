// Stands in for DevExpress DevExpress.XtraGrid: the grid control. Its main view's rows are shown by a DataGridView inside
// (virtual mode: cells are read from and written back to the view); mouse, key and menu actions are passed to the view.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;

namespace DevExpress.XtraGrid
{
    public class GridControl : DevExpress.XtraEditors.Container.EditorContainer
    {
        public const int InvalidRowHandle = int.MinValue;
        public const int NewItemRowHandle = int.MinValue + 1;
        public const int AutoFilterRowHandle = int.MinValue + 2;

        readonly DataGridView grid;
        readonly Label footer;
        readonly DevExpress.XtraGrid.Controls.FindControl findBox;
        readonly Panel filterRow = new Panel { Dock = DockStyle.Top, Height = 22, Visible = false };
        BaseView mainView;
        object dataSource;
        int updateLock, syncing;
        bool hasNewItemRow;
        int hoverRow = -2, hoverCol = -2;

        public GridControl()
        {
            grid = new DataGridView
            {
                Dock = DockStyle.Fill, VirtualMode = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
                AllowUserToOrderColumns = true, SelectionMode = DataGridViewSelectionMode.FullRowSelect, MultiSelect = false,
                AutoGenerateColumns = false, BackgroundColor = SystemColors.Window, BorderStyle = BorderStyle.None,
                EditMode = DataGridViewEditMode.EditProgrammatically, ReadOnly = true,
            };
            footer = new Label { Dock = DockStyle.Bottom, Height = 22, Visible = false, TextAlign = ContentAlignment.MiddleLeft };
            findBox = new DevExpress.XtraGrid.Controls.FindControl { Dock = DockStyle.Top, Visible = false };
            Controls.Add(grid);
            Controls.Add(footer);
            Controls.Add(filterRow);
            Controls.Add(findBox);
            ViewCollection = new ViewRepositoryCollection(this);
            LevelTree = new GridLevelTree(this);
            HookGrid();
            // Each change of the find text filters the rows at once, unlike DevExpress, whose find
            // panel waits a short delay or for its Find button, depending on its find mode.
            findBox.FindEdit.MaskBox.TextChanged += (s, e) => (mainView as ColumnView)?.ApplyFindFilter(findBox.FindEdit.Text);
            MainView = defaultView = new GridView();
        }
        BaseView defaultView;

        public BaseView MainView
        {
            get => mainView;
            set
            {
                if (value == null || value == mainView) return;
                if (mainView != null && mainView == defaultView) { ViewCollection.Remove(defaultView); defaultView = null; }
                mainView = value;
                if (value.GridControl != this) value.GridControl = this;
                if (!ViewCollection.Contains(value)) ViewCollection.Add(value);
                if (dataSource != null && value is ColumnView cv) cv.SetDataSource(dataSource);
                SyncView();
            }
        }
        public BaseView DefaultView => mainView;
        /// <summary>
        /// Setting FocusedView does nothing here and reading it always gives the main view, unlike
        /// DevExpress, where setting it moves focus to the given view.
        /// </summary>
        public BaseView FocusedView { get => mainView; set { } }
        public ViewRepositoryCollection ViewCollection { get; }
        public GridLevelTree LevelTree { get; }
        public ControlNavigator EmbeddedNavigator { get; } = new ControlNavigator();
        public DevExpress.Utils.ToolTipController ToolTipController { get; set; }
        public DevExpress.LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new DevExpress.LookAndFeel.UserLookAndFeel();
        /// <summary>
        /// Always false in this stub, unlike DevExpress, where it tells whether the grid is being
        /// printed or exported at the moment.
        /// </summary>
        public bool IsPrinting => false;

        public object DataSource
        {
            get => (mainView as ColumnView)?.DataSource ?? dataSource;
            set
            {
                dataSource = value;
                (mainView as ColumnView)?.SetDataSource(value);
                DataSourceChanged?.Invoke(this, EventArgs.Empty);
            }
        }
        string dataMember = "";
        public string DataMember { get => dataMember; set { dataMember = value ?? ""; if (dataSource != null) (mainView as ColumnView)?.SetDataSource(dataSource); } }
        public event EventHandler DataSourceChanged;

        public override void BeginInit() { updateLock++; }
        public override void EndInit() { if (updateLock > 0) updateLock--; SyncView(); }
        public void BeginUpdate() { updateLock++; }
        public void EndUpdate() { if (updateLock > 0) updateLock--; SyncView(); }
        public void ForceInitialize() => SyncView();
        public void RefreshDataSource() { (mainView as ColumnView)?.RefreshData(); SyncView(); }
        /// <summary>Raised for each key the grid gets, before the grid acts on it.</summary>
        public event KeyEventHandler ProcessGridKey;

        public void ExportToXlsx(string path) => mainView?.ExportToXlsx(path);
        /// <summary>Export options (of the printing library) only tune the look; the rows written are the same.</summary>
        public void ExportToXlsx(string path, object options) => mainView?.ExportToXlsx(path);
        public void ShowPrintPreview() => mainView?.ShowPrintPreview();
        public void Print() => mainView?.Print();

        // ---- showing the main view ----
        ColumnView View => mainView as ColumnView;
        List<GridColumn> shownColumns = new List<GridColumn>();

        bool syncPending;
        /// <summary>Shows the view's rows once the current burst of data changes is over.</summary>
        internal void ScheduleSync()
        {
            if (syncPending) return;
            syncPending = true;
            if (IsHandleCreated) BeginInvoke((Action)(() => { if (syncPending) SyncView(); }));
        }
        protected override void OnHandleCreated(EventArgs e) { base.OnHandleCreated(e); SyncView(); }

        internal void SyncView()
        {
            syncPending = false;
            var cv = View;
            if (cv == null || updateLock > 0 || syncing > 0 || IsDisposed) return;
            syncing++;
            try
            {
                var cols = cv.ShownColumns.ToList();
                bool IsCheck(GridColumn c) => c.ColumnType == typeof(bool) || c.ColumnEdit is DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit;
                if (!cols.SequenceEqual(shownColumns) || cols.Where((c, i) => IsCheck(c) != grid.Columns[i] is DataGridViewCheckBoxColumn).Any())
                {
                    if (inplace != null) CloseInplaceEditor(true);
                    grid.Columns.Clear();
                    foreach (var c in cols)
                    {
                        DataGridViewColumn dc = IsCheck(c) ? (DataGridViewColumn)new DataGridViewCheckBoxColumn((c.ColumnEdit as DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit)?.AllowGrayed == true) : new DataGridViewTextBoxColumn();
                        dc.Tag = c;
                        dc.SortMode = DataGridViewColumnSortMode.Programmatic;
                        grid.Columns.Add(dc);
                    }
                    shownColumns = cols;
                }
                var gv = cv as GridView;
                bool editable = cv.OptionsBehavior.Editable && !cv.OptionsBehavior.ReadOnly;
                foreach (DataGridViewColumn dc in grid.Columns)
                {
                    var c = (GridColumn)dc.Tag;
                    dc.HeaderText = c.GetCaption();
                    dc.Name = string.IsNullOrEmpty(c.Name) ? c.FieldName : c.Name;
                    dc.ToolTipText = c.ToolTip ?? "";
                    dc.MinimumWidth = Math.Max(2, Math.Min(c.MinWidth, Math.Max(c.Width, 2)));
                    if (gv == null || !gv.OptionsView.ColumnAutoWidth) dc.Width = Math.Max(c.Width, 5);
                    else dc.FillWeight = Math.Max(1, c.Width);
                    dc.ReadOnly = !editable || !c.OptionsColumn.AllowEdit || c.OptionsColumn.ReadOnly || (c.UnboundType != DevExpress.Data.UnboundColumnType.Bound && !string.IsNullOrEmpty(c.UnboundExpression));
                    dc.HeaderCell.SortGlyphDirection = c.SortOrder == DevExpress.Data.ColumnSortOrder.Ascending ? SortOrder.Ascending : c.SortOrder == DevExpress.Data.ColumnSortOrder.Descending ? SortOrder.Descending : SortOrder.None;
                    // The grid refuses frozen columns where they fill its width: a fixed column of an auto-width view stays in line.
                    dc.Frozen = c.Fixed == FixedStyle.Left && (gv == null || !gv.OptionsView.ColumnAutoWidth);
                }
                grid.MultiSelect = cv.OptionsSelection.MultiSelect;
                if (gv != null)
                {
                    grid.RowHeadersVisible = gv.OptionsView.ShowIndicator;
                    grid.ColumnHeadersVisible = gv.OptionsView.ShowColumnHeaders;
                    grid.ColumnHeadersDefaultCellStyle.Font = FontOf(gv.Appearance.HeaderPanel) ?? Font;
                    if (!gv.Appearance.HeaderPanel.ForeColor.IsEmpty) grid.ColumnHeadersDefaultCellStyle.ForeColor = gv.Appearance.HeaderPanel.ForeColor;
                    grid.AutoSizeColumnsMode = gv.OptionsView.ColumnAutoWidth ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None;
                    if (gv.RowHeight > 0) grid.RowTemplate.Height = gv.RowHeight;
                    footer.Visible = gv.OptionsView.ShowFooter;
                    // The footer is a single line of text that lists every column's summaries as
                    // caption and text, unlike DevExpress, which draws each summary in a footer
                    // cell under its own column.
                    if (footer.Visible) footer.Text = string.Join("   ", cv.Columns.Cast<GridColumn>().SelectMany(c => c.Summary.Cast<GridSummaryItem>()
                        .Where(s => s.SummaryType != DevExpress.Data.SummaryItemType.None).Select(s => c.GetCaption() + ": " + s.GetDisplayText(s.SummaryValue))));
                }
                findBox.Visible = cv.OptionsFind.AlwaysVisible || (gv?.IsFindPanelVisible ?? false);
                filterRow.Visible = gv != null && gv.OptionsView.ShowAutoFilterRow;
                bool allowAdd = gv != null && gv.OptionsView.NewItemRowPosition != NewItemRowPosition.None && editable && cv.OptionsBehavior.AllowAddRows != DefaultBoolean.False;
                hasNewItemRow = allowAdd;
                // A grid without columns holds no rows (Mono's grid throws on a row count then, e.g. while the view's columns are cleared).
                int count = grid.Columns.Count == 0 ? 0 : cv.RowCount + (allowAdd ? 1 : 0);
                if (grid.RowCount != count)
                {
                    if (inplace != null && editRow >= count) CloseInplaceEditor(false);
                    // Dropping rows one by one is slow, so fewer rows start from an empty grid.
                    try { if (count < grid.RowCount) grid.Rows.Clear(); grid.RowCount = count; }
                    catch (InvalidOperationException) { grid.CurrentCell = null; grid.Rows.Clear(); grid.RowCount = count; }
                    // Mono's grid can fail to lay out the new rows' heights (a column added to an empty view); the rows are then set again from empty.
                    catch (ArgumentOutOfRangeException) { grid.CurrentCell = null; grid.Rows.Clear(); if (grid.RowCount != count) grid.RowCount = count; }
                }
                grid.Invalidate();
            }
            finally { syncing--; }
            // The filter boxes are laid out once the columns and rows are in: while each column is added the grid fills its
            // width again and tells of every column's new width, and a layout of all the boxes at each (thousands of window
            // moves for one column shown) kept Mono's X11 driver busy for minutes.
            if (filterRow.Visible) LayoutFilterRow();
            SyncFocus();
        }

        // ---- auto filter row: a text box over each shown column; typing filters that column ----
        void LayoutFilterRow()
        {
            while (filterRow.Controls.Count > shownColumns.Count) filterRow.Controls.RemoveAt(filterRow.Controls.Count - 1);
            for (int i = 0; i < shownColumns.Count; i++)
            {
                if (filterRow.Controls.Count <= i)
                {
                    // Each auto filter cell is a plain text box whatever editor the column has,
                    // unlike DevExpress, whose auto filter row edits each cell with an editor of
                    // the column's kind, such as a check or date editor.
                    var tb = new TextBox { BorderStyle = BorderStyle.FixedSingle };
                    tb.TextChanged += (s, e) => ApplyAutoFilter((GridColumn)((TextBox)s).Tag, ((TextBox)s).Text);
                    filterRow.Controls.Add(tb);
                }
                var box = (TextBox)filterRow.Controls[i];
                var c = shownColumns[i];
                box.Tag = c;
                box.Enabled = c.OptionsFilter.AllowAutoFilter && c.OptionsFilter.AllowFilter;
                // While the view adds its columns one by one the inner grid may not hold column i yet.
                var r = i < grid.Columns.Count ? grid.GetColumnDisplayRectangle(i, false) : Rectangle.Empty;
                box.Visible = r.Width > 0;
                box.SetBounds(r.X, 0, r.Width, filterRow.Height);
            }
        }

        void ApplyAutoFilter(GridColumn c, string text)
        {
            if (c == null || syncing > 0) return;
            if (string.IsNullOrWhiteSpace(text)) { c.FilterInfo = new ColumnFilterInfo(); return; }
            var prop = new DevExpress.Data.Filtering.OperandProperty(c.FieldName);
            var value = new DevExpress.Data.Filtering.OperandValue(text.Trim());
            DevExpress.Data.Filtering.CriteriaOperator criteria;
            switch (c.OptionsFilter.AutoFilterCondition)
            {
                case AutoFilterCondition.Equals: criteria = new DevExpress.Data.Filtering.BinaryOperator(prop, value, DevExpress.Data.Filtering.BinaryOperatorType.Equal); break;
                case AutoFilterCondition.Like: case AutoFilterCondition.BeginsWith: criteria = new DevExpress.Data.Filtering.FunctionOperator(DevExpress.Data.Filtering.FunctionOperatorType.StartsWith, prop, value); break;
                case AutoFilterCondition.EndsWith: criteria = new DevExpress.Data.Filtering.FunctionOperator(DevExpress.Data.Filtering.FunctionOperatorType.EndsWith, prop, value); break;
                case AutoFilterCondition.Greater: criteria = new DevExpress.Data.Filtering.BinaryOperator(prop, value, DevExpress.Data.Filtering.BinaryOperatorType.Greater); break;
                case AutoFilterCondition.Less: criteria = new DevExpress.Data.Filtering.BinaryOperator(prop, value, DevExpress.Data.Filtering.BinaryOperatorType.Less); break;
                default: criteria = new DevExpress.Data.Filtering.FunctionOperator(DevExpress.Data.Filtering.FunctionOperatorType.Contains, prop, value); break;
            }
            c.FilterInfo = new ColumnFilterInfo(criteria);
        }

        internal void SyncFocus()
        {
            var cv = View;
            if (cv == null || syncing > 0 || grid.Columns.Count == 0) return;
            int row = cv.FocusedRowHandle;
            if (row == NewItemRowHandle) row = NewItemRowIndex;
            syncing++;
            try
            {
                if (row < 0 || row >= grid.RowCount) return;
                int colIndex = Math.Max(0, shownColumns.IndexOf(cv.FocusedColumn));
                var cell = grid.Rows[row].Cells[colIndex];
                if (grid.CurrentCell != cell && cell.Visible) grid.CurrentCell = cell;
            }
            catch (InvalidOperationException) { }
            finally { syncing--; }
        }

        internal void SyncSelection()
        {
            var cv = View;
            if (cv == null || syncing > 0 || !cv.OptionsSelection.MultiSelect) return;
            syncing++;
            try
            {
                var sel = new HashSet<int>(cv.GetSelectedRows());
                for (int i = 0; i < grid.RowCount; i++) grid.Rows[i].Selected = sel.Contains(i);
            }
            finally { syncing--; }
        }

        internal void MakeRowVisible(int rowHandle)
        {
            if (rowHandle >= 0 && rowHandle < grid.RowCount && grid.Rows[rowHandle].Displayed == false)
                try { grid.FirstDisplayedScrollingRowIndex = rowHandle; } catch (InvalidOperationException) { }
        }
        internal int MeasureColumn(GridColumn c)
        {
            int i = shownColumns.IndexOf(c);
            return i < 0 ? 0 : grid.Columns[i].GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, true);
        }
        internal Rectangle GetColumnBounds(GridColumn c)
        {
            int i = shownColumns.IndexOf(c);
            return i < 0 ? Rectangle.Empty : grid.GetColumnDisplayRectangle(i, false);
        }

        public event KeyEventHandler EditorKeyDown;

        internal int FirstShownRow
        {
            get => Math.Max(0, grid.FirstDisplayedScrollingRowIndex);
            set { if (value >= 0 && value < grid.RowCount) try { grid.FirstDisplayedScrollingRowIndex = value; } catch (InvalidOperationException) { } }
        }
        /// <summary>How far the columns are scrolled to the side, in pixels.</summary>
        internal int LeftCoord { get => grid.HorizontalScrollingOffset; set => grid.HorizontalScrollingOffset = Math.Max(0, value); }
        internal void MakeColumnVisible(GridColumn c)
        {
            int i = shownColumns.IndexOf(c);
            if (i < 0 || grid.RowCount == 0 || grid.GetColumnDisplayRectangle(i, true).Width == grid.Columns[i].Width) return;
            try { grid.FirstDisplayedScrollingColumnIndex = i; } catch (InvalidOperationException) { }
        }
        internal void RefreshCell(int rowHandle, GridColumn c)
        {
            int i = shownColumns.IndexOf(c);
            if (i >= 0 && rowHandle >= 0 && rowHandle < grid.RowCount) grid.InvalidateCell(i, rowHandle);
        }
        internal int NewItemRowIndex => hasNewItemRow ? View?.RowCount ?? -1 : -1;
        internal int ColumnHeaderHeight => grid.ColumnHeadersVisible ? grid.ColumnHeadersHeight : 0;
        /// <summary>The column header band across the grid, and the width its shown columns take.</summary>
        internal Rectangle GetColumnPanel() { var r = grid.DisplayRectangle; return new Rectangle(r.Left, r.Top, r.Width, ColumnHeaderHeight); }
        internal int ColumnPanelWidth => grid.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).Sum(c => c.Width);
        internal int ContentHeight => ColumnHeaderHeight + grid.RowCount * grid.RowTemplate.Height + (footer.Visible ? footer.Height : 0)
            + (findBox.Visible ? findBox.Height : 0) + (filterRow.Visible ? filterRow.Height : 0);
        internal Rectangle GetRowsArea()
        {
            var r = grid.DisplayRectangle;
            int top = ColumnHeaderHeight;
            return new Rectangle(r.Left, r.Top + top, r.Width, Math.Max(0, r.Height - top));
        }
        internal List<GridRowInfo> GetRowsInfo()
        {
            var result = new List<GridRowInfo>();
            int count = View?.RowCount ?? 0;
            int first = Math.Max(0, grid.FirstDisplayedScrollingRowIndex);
            for (int i = first; i < grid.RowCount; i++)
            {
                var b = grid.GetRowDisplayRectangle(i, false);
                if (b.IsEmpty) break;
                var ind = grid.RowHeadersVisible ? new Rectangle(b.Left, b.Top, grid.RowHeadersWidth, b.Height) : Rectangle.Empty;
                result.Add(new GridRowInfo(i < count ? i : NewItemRowHandle, i, b, ind));
            }
            return result;
        }

        /// <summary>What lies under a point given in the grid control's coordinates.</summary>
        internal GridHitInfo CalcHitInfo(Point p) => HitGrid(new Point(p.X - grid.Left, p.Y - grid.Top));

        GridHitInfo HitGrid(Point p)
        {
            var h = grid.HitTest(p.X, p.Y);
            int row = hasNewItemRow && h.RowIndex == View?.RowCount ? NewItemRowHandle : h.RowIndex;
            GridColumn col = h.ColumnIndex >= 0 && h.ColumnIndex < shownColumns.Count ? shownColumns[h.ColumnIndex] : null;
            switch (h.Type)
            {
                case DataGridViewHitTestType.Cell: return new GridHitInfo(GridHitTest.RowCell, row, col, p);
                case DataGridViewHitTestType.RowHeader: return new GridHitInfo(GridHitTest.RowIndicator, row, null, p);
                case DataGridViewHitTestType.ColumnHeader: return new GridHitInfo(GridHitTest.Column, InvalidRowHandle, col, p);
                case DataGridViewHitTestType.TopLeftHeader: return new GridHitInfo(GridHitTest.ColumnPanel, InvalidRowHandle, null, p);
                case DataGridViewHitTestType.HorizontalScrollBar: return new GridHitInfo(GridHitTest.HScrollBar, InvalidRowHandle, null, p);
                case DataGridViewHitTestType.VerticalScrollBar: return new GridHitInfo(GridHitTest.VScrollBar, InvalidRowHandle, null, p);
            }
            return new GridHitInfo(GridHitTest.EmptyRow, InvalidRowHandle, null, p);
        }

        /// <summary>Mouse arguments of the inner grid, moved into the grid control's coordinates (the views' events carry these).</summary>
        DXMouseEventArgs ToControl(MouseEventArgs e) => new DXMouseEventArgs(e.Button, e.Clicks, e.X + grid.Left, e.Y + grid.Top, e.Delta);
        DXMouseEventArgs ToControl(EventArgs e, int clicks)
        {
            if (e is MouseEventArgs m) return ToControl(m);
            var p = PointToClient(MousePosition);
            return new DXMouseEventArgs(MouseButtons.Left, clicks, p.X, p.Y, 0);
        }

        GridColumn ColumnAt(int index) => index >= 0 && index < shownColumns.Count ? shownColumns[index] : null;
        /// <summary>A check cell's value: where its editor allows grayed, no value shows the grayed third state.</summary>
        static object CheckCellValue(object value, bool allowGrayed) => allowGrayed && (value == null || value is DBNull) ? null : (object)(value is true);

        void HookGrid()
        {
            grid.CellValueNeeded += (s, e) =>
            {
                var cv = View; var c = ColumnAt(e.ColumnIndex);
                if (cv == null || c == null) return;
                if (e.RowIndex >= cv.RowCount) { if (e.ColumnIndex == 0 && cv is GridView g0) e.Value = g0.NewItemRowText; return; }
                e.Value = grid.Columns[e.ColumnIndex] is DataGridViewCheckBoxColumn cb ? CheckCellValue(cv.GetRowCellValue(e.RowIndex, c), cb.ThreeState) : (object)cv.GetRowCellDisplayText(e.RowIndex, c);
            };

            grid.RowValidating += (s, e) =>
            {
                var cv = View;
                if (cv == null || syncing > 0 || e.RowIndex != cv.FocusedRowHandle || !cv.FocusedRowModified) return;
                if (!cv.UpdateCurrentRow()) e.Cancel = true;
            };
            grid.CancelRowEdit += (s, e) => View?.CancelUpdateCurrentRow();
            grid.RowPrePaint += (s, e) => { var cv = View; if (cv != null && e.RowIndex < cv.RowCount) cv.OnRowShown(e.RowIndex); };
            grid.CellPainting += (s, e) =>
            {
                if (e.ColumnIndex < 0 && e.RowIndex >= 0 && mainView is GridView gi && gi.HasCustomDrawRowIndicator)
                {
                    var ia = new RowIndicatorCustomDrawEventArgs(e.Graphics, e.CellBounds, new AppearanceObject(), e.RowIndex < gi.RowCount ? e.RowIndex : NewItemRowHandle);
                    gi.RaiseCustomDrawRowIndicator(ia);
                    if (!ia.Handled && !string.IsNullOrEmpty(ia.Info.DisplayText))
                    {
                        e.PaintBackground(e.CellBounds, true);
                        TextRenderer.DrawText(e.Graphics, ia.Info.DisplayText, e.CellStyle.Font, e.CellBounds, e.CellStyle.ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
                        ia.Handled = true;
                    }
                    e.Handled = ia.Handled;
                    return;
                }
                if (e.RowIndex == -1 && e.ColumnIndex >= 0 && mainView is GridView gh && gh.HasCustomDrawColumnHeader && ColumnAt(e.ColumnIndex) is GridColumn hc)
                {
                    // The handler may draw the header itself (Handled) or change the caption that is drawn.
                    var ha = new ColumnHeaderCustomDrawEventArgs(e.Graphics, e.CellBounds, new AppearanceObject { Font = e.CellStyle.Font, ForeColor = e.CellStyle.ForeColor }, hc);
                    gh.RaiseCustomDrawColumnHeader(ha);
                    if (!ha.Handled && ha.Info.Caption != Convert.ToString(e.FormattedValue))
                    {
                        e.PaintBackground(e.CellBounds, true);
                        TextRenderer.DrawText(e.Graphics, ha.Info.Caption, e.CellStyle.Font, e.CellBounds, e.CellStyle.ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
                        ha.Handled = true;
                    }
                    e.Handled = ha.Handled;
                    return;
                }
                if (!(mainView is GridView gv) || !gv.HasCustomDrawCell || e.RowIndex < 0 || e.RowIndex >= gv.RowCount) return;
                var c = ColumnAt(e.ColumnIndex);
                if (c == null) return;
                var a = new AppearanceObject { ForeColor = e.CellStyle.ForeColor, BackColor = e.CellStyle.BackColor, Font = e.CellStyle.Font };
                var args = new DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs(e.Graphics, e.CellBounds, a, e.RowIndex, c, gv.GetRowCellValue(e.RowIndex, c), Convert.ToString(e.FormattedValue));
                gv.RaiseCustomDrawCell(args);
                e.Handled = args.Handled;
            };
            grid.CellClick += (s, e) => { if (e.RowIndex >= 0) View?.OnRowClicked(e.RowIndex, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0), false); };
            grid.CellDoubleClick += (s, e) => { if (e.RowIndex >= 0) View?.OnRowClicked(e.RowIndex, new MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0), true); };
            grid.CellFormatting += (s, e) =>
            {
                var gv = mainView as GridView; var c = ColumnAt(e.ColumnIndex);
                if (gv == null || c == null || e.RowIndex < 0) return;
                var a = new AppearanceObject();
                a.Assign(gv.Appearance.Row);
                if (gv.OptionsView.EnableAppearanceEvenRow && e.RowIndex % 2 == 1) Merge(a, gv.Appearance.EvenRow);
                if (gv.OptionsView.EnableAppearanceOddRow && e.RowIndex % 2 == 0) Merge(a, gv.Appearance.OddRow);
                Merge(a, c.AppearanceCell);
                if (gv.HasStyleHandlers)
                {
                    gv.RaiseRowStyle(new RowStyleEventArgs(e.RowIndex, a));
                    gv.RaiseRowCellStyle(new RowCellStyleEventArgs(e.RowIndex, c, a, gv.GetRowCellValue(e.RowIndex, c)));
                }
                if (!a.BackColor.IsEmpty) e.CellStyle.BackColor = a.BackColor;
                if (!a.ForeColor.IsEmpty) e.CellStyle.ForeColor = a.ForeColor;
                Font f = FontOf(a);
                if (f != null) e.CellStyle.Font = f;
                if (a.TextOptions.HAlignment != HorzAlignment.Default)
                    e.CellStyle.Alignment = a.TextOptions.HAlignment == HorzAlignment.Near ? DataGridViewContentAlignment.MiddleLeft : a.TextOptions.HAlignment == HorzAlignment.Center ? DataGridViewContentAlignment.MiddleCenter : DataGridViewContentAlignment.MiddleRight;
            };
            grid.CurrentCellChanged += (s, e) =>
            {
                if (syncing > 0 || grid.CurrentCell == null) return;
                syncing++;
                try
                {
                    if (inplace != null && (grid.CurrentCell.RowIndex != editRow || ColumnAt(grid.CurrentCell.ColumnIndex) != editCol)) CloseInplaceEditor(true);
                    int r = grid.CurrentCell.RowIndex;
                    View?.OnGridFocus(hasNewItemRow && r == View.RowCount ? NewItemRowHandle : r, ColumnAt(grid.CurrentCell.ColumnIndex));
                }
                finally { syncing--; }
            };
            grid.SelectionChanged += (s, e) =>
            {
                var cv = View;
                if (syncing > 0 || cv == null || !cv.OptionsSelection.MultiSelect) return;
                syncing++;
                try { cv.SetSelection(grid.SelectedRows.Cast<DataGridViewRow>().Select(r => r.Index).Concat(grid.SelectedCells.Cast<DataGridViewCell>().Select(x => x.RowIndex)).Distinct()); }
                finally { syncing--; }
            };
            grid.CellMouseDown += (s, e) =>
            {
                clickOnCurrent = grid.CurrentCell != null && grid.CurrentCell.RowIndex == e.RowIndex && grid.CurrentCell.ColumnIndex == e.ColumnIndex;
                var mode = View?.OptionsBehavior.EditorShowMode ?? EditorShowMode.Default;
                if (e.Button == MouseButtons.Left && e.RowIndex >= 0 && (mode == EditorShowMode.MouseDown || mode == EditorShowMode.MouseDownFocused && clickOnCurrent))
                    BeginInvoke((Action)(() => ShowInplaceEditor(e.RowIndex, ColumnAt(e.ColumnIndex), null)));
            };
            grid.CellClick += (s, e) =>
            {
                var c = ColumnAt(e.ColumnIndex);
                if (e.RowIndex < 0 || c == null) return;
                if (grid.Columns[e.ColumnIndex] is DataGridViewCheckBoxColumn) { ToggleCheck(e.RowIndex, c); return; }
                var mode = View?.OptionsBehavior.EditorShowMode ?? EditorShowMode.Default;
                if (clickOnCurrent && (mode == EditorShowMode.Default || mode == EditorShowMode.Click || mode == EditorShowMode.MouseUp)) ShowInplaceEditor(e.RowIndex, c, null);
            };
            grid.DataError += (s, e) => e.ThrowException = false;
            grid.ColumnHeaderMouseClick += (s, e) =>
            {
                var c = ColumnAt(e.ColumnIndex);
                if (e.Button != MouseButtons.Left || c == null || c.OptionsColumn.AllowSort == DefaultBoolean.False || (mainView is GridView g && !g.OptionsCustomization.AllowSort)) return;
                var cv = View;
                cv.BeginUpdate();
                var next = c.SortOrder == DevExpress.Data.ColumnSortOrder.Ascending ? DevExpress.Data.ColumnSortOrder.Descending : DevExpress.Data.ColumnSortOrder.Ascending;
                if ((ModifierKeys & Keys.Shift) == 0) foreach (GridColumn o in cv.Columns) if (o != c && o.GroupIndex < 0) o.SortOrder = DevExpress.Data.ColumnSortOrder.None;
                c.SortOrder = next;
                cv.EndUpdate();
                (mainView as GridView)?.RaiseEndSorting();
            };
            grid.ColumnWidthChanged += (s, e) =>
            {
                var c = ColumnAt(e.Column.Index);
                if (syncing > 0 || c == null || grid.AutoSizeColumnsMode == DataGridViewAutoSizeColumnsMode.Fill) return;
                syncing++;
                try { c.Width = e.Column.Width; (mainView as GridView)?.RaiseColumnWidthChanged(); } finally { syncing--; }
            };
            grid.ColumnDisplayIndexChanged += (s, e) =>
            {
                var c = e.Column.Tag as GridColumn;
                if (syncing > 0 || c == null) return;
                syncing++;
                try { c.VisibleIndex = e.Column.DisplayIndex; (mainView as GridView)?.RaiseColumnPositionChanged(c); } finally { syncing--; }
            };
            grid.CellMouseClick += (s, e) =>
            {
                if (!(mainView is GridView gv) || e.RowIndex < 0) return;
                var gp = grid.PointToClient(Cursor.Position);
                var me = ToControl(new MouseEventArgs(e.Button, e.Clicks, gp.X, gp.Y, e.Delta));
                var hit = HitGrid(gp);
                var c = ColumnAt(e.ColumnIndex);
                if (c != null) gv.RaiseRowCellClick(new RowCellClickEventArgs(me, e.RowIndex, c, gv.GetRowCellValue(e.RowIndex, c), hit));
                gv.RaiseRowClick(new RowClickEventArgs(me, e.RowIndex, hit));
            };
            grid.MouseDown += (s, e) =>
            {
                var de = ToControl(e);
                mainView?.RaiseMouseDown(de);
                OnMouseDown(de);
                if (!de.Handled && e.Button == MouseButtons.Right) ShowViewMenu(e.Location);
            };
            grid.ColumnWidthChanged += (s, e) => { if (filterRow.Visible && syncing == 0) LayoutFilterRow(); };
            grid.Scroll += (s, e) => { if (filterRow.Visible && e.ScrollOrientation == ScrollOrientation.HorizontalScroll) LayoutFilterRow(); };
            grid.Resize += (s, e) => { if (filterRow.Visible) LayoutFilterRow(); };
            grid.MouseWheel += (s, e) => { var de = ToControl(e); mainView?.RaiseMouseWheel(de); OnMouseWheel(de); };
            grid.Scroll += (s, e) => { if (e.ScrollOrientation == ScrollOrientation.VerticalScroll) (mainView as GridView)?.RaiseTopRowChanged(grid.FirstDisplayedScrollingRowIndex); };
            grid.Scroll += (s, e) => { if (e.ScrollOrientation == ScrollOrientation.HorizontalScroll) (mainView as GridView)?.RaiseLeftCoordChanged(); };
            grid.CellErrorTextNeeded += (s, e) => { if (mainView is GridView gv && e.RowIndex >= 0) e.ErrorText = gv.GetCellError(e.RowIndex, ColumnAt(e.ColumnIndex)); };
            grid.Paint += (s, e) =>
            {
                if (!(mainView is GridView gv) || !gv.HasEmptyForeground || gv.RowCount > 0) return;
                gv.RaiseCustomDrawEmptyForeground(new DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs(e.Graphics, GetRowsArea(), new AppearanceObject()));
            };
            grid.MouseUp += (s, e) => { var de = ToControl(e); mainView?.RaiseMouseUp(de); OnMouseUp(de); };
            grid.MouseMove += (s, e) =>
            {
                var de = ToControl(e);
                mainView?.RaiseMouseMove(de);
                OnMouseMove(de);
                // The tooltip controller is asked once per hovered cell, with the point in the grid control's coordinates.
                var h = grid.HitTest(e.X, e.Y);
                if (ToolTipController != null && (h.RowIndex != hoverRow || h.ColumnIndex != hoverCol))
                {
                    hoverRow = h.RowIndex; hoverCol = h.ColumnIndex;
                    ToolTipController.RequestInfo(this, de.Location);
                }
            };
            grid.Click += (s, e) => { var de = ToControl(e, 1); mainView?.RaiseClick(de); OnClick(de); };
            grid.DoubleClick += (s, e) => { var de = ToControl(e, 2); mainView?.RaiseDoubleClick(de); OnDoubleClick(de); };
            grid.MouseDoubleClick += (s, e) => OnMouseDoubleClick(e);
            grid.KeyDown += OnGridKeyDown;
            grid.PreviewKeyDown += EnterIsInput;
            grid.KeyUp += (s, e) => { mainView?.RaiseKeyUp(e); if (!e.Handled) OnKeyUp(e); };
            grid.KeyPress += (s, e) =>
            {
                mainView?.RaiseKeyPress(e);
                if (!e.Handled) OnKeyPress(e);
                if (!e.Handled && inplace == null && !char.IsControl(e.KeyChar) && grid.CurrentCell != null)
                    e.Handled = ShowInplaceEditor(grid.CurrentCell.RowIndex, ColumnAt(grid.CurrentCell.ColumnIndex), e.KeyChar);
            };
            grid.Scroll += (s, e) => CloseInplaceEditor(true);
            grid.GotFocus += (s, e) => mainView?.RaiseGotFocus();
            grid.LostFocus += (s, e) => mainView?.RaiseLostFocus();
        }

        /// <summary>Enter in the grid or its editor comes to KeyDown (the view's and the program's handlers) instead of being taken as a dialog key.</summary>
        static void EnterIsInput(object sender, PreviewKeyDownEventArgs e) { if (e.KeyCode == Keys.Enter) e.IsInputKey = true; }

        void OnGridKeyDown(object sender, KeyEventArgs e)
        {
            ProcessGridKey?.Invoke(this, e);
            if (e.Handled) return;
            mainView?.RaiseKeyDown(e);
            if (!e.Handled) OnKeyDown(e);
            var cv = View;
            if (e.Handled || cv == null) return;
            if (e.KeyCode == Keys.Delete && e.Control && cv.OptionsBehavior.AllowDeleteRows != DefaultBoolean.False && cv.OptionsBehavior.Editable && !cv.OptionsBehavior.ReadOnly)
            { cv.DeleteRow(cv.FocusedRowHandle); e.Handled = true; }
            else if (e.KeyCode == Keys.F2 && grid.CurrentCell != null)
                e.Handled = ShowInplaceEditor(grid.CurrentCell.RowIndex, ColumnAt(grid.CurrentCell.ColumnIndex), null);
            else if (e.KeyCode == Keys.Escape && cv.FocusedRowModified)
            { cv.CancelUpdateCurrentRow(); e.Handled = true; }
        }

        // ---- in-place editors: the column's repository item makes an editor laid over the cell ----
        DevExpress.XtraEditors.BaseEdit inplace;
        int editRow = -1;
        GridColumn editCol;
        object editOldValue;
        bool closingEditor, clickOnCurrent;

        internal DevExpress.XtraEditors.BaseEdit InplaceEditor => inplace;

        bool CanEdit(ColumnView cv, GridColumn c) =>
            cv.OptionsBehavior.Editable && !cv.OptionsBehavior.ReadOnly && c.OptionsColumn.AllowEdit && !c.OptionsColumn.ReadOnly
            && (c.UnboundType == DevExpress.Data.UnboundColumnType.Bound || string.IsNullOrEmpty(c.UnboundExpression));

        void ToggleCheck(int row, GridColumn c)
        {
            var cv = View;
            if (cv == null || !CanEdit(cv, c) || !cv.RaiseShowingEditor()) return;
            if (row >= cv.RowCount) cv.AddNewRow();
            int h = Math.Min(row, cv.RowCount - 1);
            cv.SetRowCellValue(h, c, !(cv.GetRowCellValue(h, c) is true));
        }

        internal bool ShowInplaceEditor(int row, GridColumn c, char? firstChar)
        {
            var cv = View;
            if (cv == null || c == null || inplace != null || row < 0 || IsDisposed) return false;
            if (row == NewItemRowHandle) row = NewItemRowIndex;
            if (row >= cv.RowCount && !(hasNewItemRow && row == cv.RowCount)) return false;
            if (!CanEdit(cv, c) || !cv.RaiseShowingEditor()) return false;
            if (row == cv.RowCount) { cv.AddNewRow(); row = cv.FocusedRowHandle; if (row < 0) return false; }
            var item = c.ColumnEdit;
            if (cv is GridView gv) item = gv.RaiseCustomRowCellEditForEditing(row, c, item);
            var editor = item != null ? item.CreateEditor() : new DevExpress.XtraEditors.TextEdit();
            editor.ShareProperties(item);
            // A row added since the last pass is not in the grid until its deferred sync: it is synced now.
            if (syncPending) SyncView();
            int colIndex = shownColumns.IndexOf(c);
            if (colIndex < 0) return false;
            MakeRowVisible(row);
            var rect = grid.GetCellDisplayRectangle(colIndex, row, false);
            if (rect.IsEmpty) return false;
            editOldValue = cv.GetRowCellValue(row, c);
            editor.Bounds = rect;
            editor.EditValue = editOldValue is DBNull ? null : editOldValue;
            inplace = editor; editRow = row; editCol = c;
            grid.Controls.Add(editor);
            editor.KeyDown += OnInplaceKeyDown;
            editor.PreviewKeyDown += EnterIsInput;
            editor.EditValueChanged += (s, e) => { if (inplace == editor) cv.RaiseCellValueChanging(editRow, editCol, editor.EditValue); };
            editor.Leave += (s, e) => CloseInplaceEditor(true);
            editor.Focus();
            if (firstChar.HasValue && editor.Controls.Count > 0 && editor.Controls[0] is TextBoxBase tb) { tb.Text = firstChar.Value.ToString(); tb.SelectionStart = tb.Text.Length; }
            else if (firstChar.HasValue) editor.Text = firstChar.Value.ToString();
            cv.editing = true;
            cv.RaiseShownEditor();
            return true;
        }

        /// <summary>Writes the editor's value into the cell (after the view's validation); false when validation refuses it.</summary>
        internal bool PostInplaceEditor()
        {
            var cv = View;
            if (inplace == null || cv == null) return true;
            object v = inplace.EditValue;
            if (mainView is GridView gv)
            {
                var args = new DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventArgs(v);
                if (!gv.RaiseValidatingEditor(args)) return false;
                v = args.Value;
            }
            if (!Equals(v ?? DBNull.Value, editOldValue ?? DBNull.Value)) cv.SetRowCellValue(editRow, editCol, ConvertTo(v, editCol.ColumnType));
            editOldValue = v;
            return true;
        }

        internal bool CloseInplaceEditor(bool post)
        {
            if (inplace == null || closingEditor) return true;
            closingEditor = true;
            try
            {
                if (post && !PostInplaceEditor()) return false;
                var ed = inplace;
                inplace = null; editRow = -1; editCol = null;
                grid.Controls.Remove(ed);
                ed.Dispose();
                var cv = View;
                if (cv != null) cv.RaiseHiddenEditor();
                if (!IsDisposed) grid.Focus();
                return true;
            }
            finally { closingEditor = false; }
        }

        void OnInplaceKeyDown(object sender, KeyEventArgs e)
        {
            EditorKeyDown?.Invoke(this, e);
            // Keys the editor does not use itself also reach the view's KeyDown, as in the grid.
            if (!e.Handled && (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Tab || e.KeyCode == Keys.Escape || e.KeyCode == Keys.Up || e.KeyCode == Keys.Down))
                mainView?.RaiseKeyDown(e);
            if (e.Handled) return;
            if (e.KeyCode == Keys.Escape) { CloseInplaceEditor(false); e.Handled = true; }
            else if ((e.KeyCode == Keys.Up || e.KeyCode == Keys.Down) && !(sender is DevExpress.XtraEditors.PopupBaseEdit))
            {
                int row = editRow + (e.KeyCode == Keys.Up ? -1 : 1), col = shownColumns.IndexOf(editCol);
                if (!CloseInplaceEditor(true)) return;
                e.Handled = true;
                if (row >= 0 && row < grid.RowCount && col >= 0) grid.CurrentCell = grid.Rows[row].Cells[col];
            }
            else if (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Tab)
            {
                int row = editRow, col = shownColumns.IndexOf(editCol);
                if (!CloseInplaceEditor(true)) return;
                e.Handled = true; e.SuppressKeyPress = true;
                bool next = e.KeyCode == Keys.Tab || (mainView as GridView)?.OptionsNavigation.EnterMoveNextColumn == true;
                if (next && row >= 0 && row < grid.RowCount)
                {
                    if (col + 1 < grid.Columns.Count) grid.CurrentCell = grid.Rows[row].Cells[col + 1];
                    else if (row + 1 < grid.RowCount) grid.CurrentCell = grid.Rows[row + 1].Cells[0];
                }
            }
        }

        void ShowViewMenu(Point location)
        {
            if (!(mainView is GridView gv)) return;
            var hit = HitGrid(location);
            if (hit.InRow && hit.RowHandle >= 0) gv.FocusedRowHandle = hit.RowHandle;
            var type = hit.InRow ? GridMenuType.Row : hit.InColumnPanel ? GridMenuType.Column : GridMenuType.User;
            var menu = new DevExpress.XtraGrid.Menu.GridViewMenu(gv) { MenuType = type };
            var e = new PopupMenuShowingEventArgs(type, menu, hit, new Point(location.X + grid.Left, location.Y + grid.Top));
            gv.RaisePopupMenuShowing(e);
            if (e.Allow && e.Menu != null && e.Menu.Items.Count > 0) e.Menu.ShowPopup(grid, location);
        }

        /// <summary>The appearance's own font, or null when it keeps the default one.</summary>
        internal static Font FontOf(AppearanceObject a) => a.Font != null && (a.Options.UseFont || !a.Font.Equals(DefaultFont)) ? a.Font : null;

        static void Merge(AppearanceObject target, AppearanceObject source)
        {
            if (!source.BackColor.IsEmpty) target.BackColor = source.BackColor;
            if (!source.ForeColor.IsEmpty) target.ForeColor = source.ForeColor;
            if (FontOf(source) != null) target.Font = source.Font;
            if (source.TextOptions.HAlignment != HorzAlignment.Default) target.TextOptions.HAlignment = source.TextOptions.HAlignment;
        }

        static object ConvertTo(object value, Type type)
        {
            if (value == null || value is DBNull) return DBNull.Value;
            if (type == null || type == typeof(object) || type.IsInstanceOfType(value)) return value;
            if (value is string s && s.Length == 0) return DBNull.Value;
            try { return Convert.ChangeType(value, type); } catch (Exception) { return value; }
        }
    }

    /// <summary>The views a grid control owns.</summary>
    public class ViewRepositoryCollection : CollectionBase, IEnumerable<BaseView>
    {
        readonly GridControl owner;
        internal ViewRepositoryCollection(GridControl owner) { this.owner = owner; }
        public BaseView this[int index] => (BaseView)InnerList[index];
        public void Add(BaseView view) { if (InnerList.Contains(view)) return; InnerList.Add(view); if (view.GridControl != owner) view.GridControl = owner; }
        public void AddRange(BaseView[] views) { foreach (var v in views) Add(v); }
        public bool Contains(BaseView view) => InnerList.Contains(view);
        public void Remove(BaseView view) => InnerList.Remove(view);
        IEnumerator<BaseView> IEnumerable<BaseView>.GetEnumerator() { foreach (BaseView v in InnerList) yield return v; }
    }

    /// <summary>The tree of detail levels (relation name to view).</summary>
    public class GridLevelTree : GridLevelNode
    {
        /// <summary>
        /// The grid argument is ignored and levels added to the tree are only kept, unlike
        /// DevExpress, where the level tree makes the grid show detail views for the named
        /// relations.
        /// </summary>
        internal GridLevelTree(GridControl grid) { }
    }

    public class GridLevelNode
    {
        public GridLevelNode() { Nodes = new GridLevelNodeCollection(); }
        public string RelationName { get; set; } = "";
        public BaseView LevelTemplate { get; set; }
        public GridLevelNodeCollection Nodes { get; }
    }

    public class GridLevelNodeCollection : CollectionBase
    {
        public GridLevelNode this[int index] => (GridLevelNode)InnerList[index];
        public GridLevelNode Add(string relationName, BaseView template) { var n = new GridLevelNode { RelationName = relationName, LevelTemplate = template }; InnerList.Add(n); return n; }
        public void Add(GridLevelNode node) => InnerList.Add(node);
        public void AddRange(GridLevelNode[] nodes) { foreach (var n in nodes) Add(n); }
    }

    /// <summary>The grid's record navigator: a style control whose settings are kept (it is not placed on the grid).</summary>
    public class ControlNavigator : DevExpress.XtraEditors.BaseStyleControl
    {
    }
}

namespace DevExpress.XtraGrid.Controls
{
    /// <summary>The grid's find panel: the box whose text filters the rows.</summary>
    public class FindControl : Panel
    {
        /// <summary>
        /// Holds only the text box, without the Find and Clear buttons of the DevExpress find
        /// panel.
        /// </summary>
        public FindControl() { Height = 24; Controls.Add(FindEdit); }
        public DevExpress.XtraEditors.TextEdit FindEdit { get; } = new DevExpress.XtraEditors.TextEdit { Dock = DockStyle.Fill };
    }
}
