// Stands in for DevExpress DevExpress.XtraGrid.Views.Grid.ViewInfo: what lies under a point of the grid, and the view's layout info.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using DevExpress.XtraGrid.Columns;

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    public enum GridHitTest { None, Row, RowCell, Column, ColumnPanel, RowIndicator, EmptyRow, GroupPanel, Footer, RowFooter, FilterPanel, VScrollBar, HScrollBar }

    public class GridHitInfo
    {
        public GridHitInfo() { }
        /// <summary>
        /// The point argument is not kept, so hit info in this stub has no HitPoint, unlike
        /// DevExpress, whose hit info reports the point that was tested.
        /// </summary>
        internal GridHitInfo(GridHitTest hitTest, int rowHandle, GridColumn column, Point hitPoint) { HitTest = hitTest; RowHandle = rowHandle; Column = column; }
        public GridHitTest HitTest { get; } = GridHitTest.None;
        public int RowHandle { get; } = GridControl.InvalidRowHandle;
        public GridColumn Column { get; }
        public bool IsValid => HitTest != GridHitTest.None;
        public bool InRow => HitTest == GridHitTest.Row || HitTest == GridHitTest.RowCell || HitTest == GridHitTest.RowIndicator;
        public bool InRowCell => HitTest == GridHitTest.RowCell;
        public bool InColumnPanel => HitTest == GridHitTest.Column || HitTest == GridHitTest.ColumnPanel;
    }

    public class GridViewInfo : DevExpress.XtraGrid.Views.Base.ViewInfo.BaseViewInfo
    {
        readonly GridView view;
        internal GridViewInfo(GridView view) : base(view) { this.view = view; }
        public GridColumnsInfo ColumnsInfo => new GridColumnsInfo(view);
        public GridHitInfo CalcHitInfo(Point pt) => view.CalcHitInfo(pt);
        public bool IsEditing => view.IsEditing;
        /// <summary>The shown rows and their bounds in the grid control.</summary>
        public List<GridRowInfo> RowsInfo => view.GridControl?.GetRowsInfo() ?? new List<GridRowInfo>();
        public GridRowInfo GetGridRowInfo(int rowHandle)
        {
            int h = rowHandle == GridControl.NewItemRowHandle ? view.GridControl?.NewItemRowIndex ?? -1 : rowHandle;
            return RowsInfo.FirstOrDefault(r => r.RowHandle == h || rowHandle == GridControl.NewItemRowHandle && r.RowIndex == h);
        }
        public GridCellInfo GetGridCellInfo(int rowHandle, GridColumn column)
        {
            var row = GetGridRowInfo(rowHandle);
            if (row == null || column == null) return null;
            var colBounds = view.GridControl.GetColumnBounds(column);
            if (colBounds.IsEmpty) return null;
            return new GridCellInfo(row.RowHandle, column, new Rectangle(colBounds.Left, row.Bounds.Top, colBounds.Width, row.Bounds.Height));
        }
        public GridViewRects ViewRects => new GridViewRects(view.GridControl?.GetRowsArea() ?? Rectangle.Empty, Bounds)
        { ColumnPanel = view.GridControl?.GetColumnPanel() ?? Rectangle.Empty, ColumnPanelWidth = view.GridControl?.ColumnPanelWidth ?? 0 };
        public int ColumnRowHeight => view.GridControl?.ColumnHeaderHeight ?? 0;
        /// <summary>The height the view needs to show all its rows (header, rows, footer), at most the given bounds' height.</summary>
        public int CalcRealViewHeight(Rectangle bounds, bool fullHeight) => Math.Min(bounds.Height, view.GridControl?.ContentHeight ?? 0);
    }

    public class GridRowInfo
    {
        internal GridRowInfo(int rowHandle, int rowIndex, Rectangle bounds, Rectangle indicatorRect) { RowHandle = rowHandle; RowIndex = rowIndex; Bounds = bounds; IndicatorRect = indicatorRect; }
        public int RowHandle { get; }
        internal int RowIndex { get; }
        public Rectangle Bounds { get; }
        public Rectangle IndicatorRect { get; }
    }

    public class GridCellInfo
    {
        internal GridCellInfo(int rowHandle, GridColumn column, Rectangle bounds) { RowHandle = rowHandle; Column = column; Bounds = bounds; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public Rectangle Bounds { get; }
    }

    public class GridViewRects
    {
        internal GridViewRects(Rectangle rows, Rectangle client) { Rows = rows; Client = client; }
        public Rectangle Rows { get; }
        public Rectangle Client { get; }
        public Rectangle ColumnPanel { get; internal set; }
        public int ColumnPanelWidth { get; internal set; }
    }

    public class GridColumnsInfo
    {
        readonly GridView view;
        internal GridColumnsInfo(GridView view) { this.view = view; }
        public DevExpress.XtraGrid.Drawing.GridColumnInfoArgs this[GridColumn column] => column == null ? null : new DevExpress.XtraGrid.Drawing.GridColumnInfoArgs(column, view.GridControl?.GetColumnBounds(column) ?? Rectangle.Empty);
    }
}

namespace DevExpress.XtraGrid.Drawing
{
    public class GridColumnInfoArgs
    {
        internal GridColumnInfoArgs(GridColumn column, Rectangle bounds) { Column = column; Bounds = bounds; }
        public GridColumn Column { get; }
        public Rectangle Bounds { get; }
    }
}
