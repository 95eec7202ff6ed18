// Stands in for DevExpress DevExpress.XtraGrid.Views.WinExplorer: the explorer-style view (text and description columns shown by the grid control).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.XtraGrid.Views.WinExplorer
{
    public enum WinExplorerViewStyle { Default, ExtraLarge, Large, Medium, Small, List, Tiles, Content, ExtraSmall }

    public class WinExplorerView : ColumnView
    {
        public WinExplorerView() { }
        public WinExplorerView(GridControl grid) : base(grid) { }

        public WinExplorerViewColumns ColumnSet { get; } = new WinExplorerViewColumns();
        public WinExplorerViewOptionsView OptionsView { get; } = new WinExplorerViewOptionsView();
        public WinExplorerViewOptionsViewStyles OptionsViewStyles { get; } = new WinExplorerViewOptionsViewStyles();
        public WinExplorerViewAppearances Appearance { get; } = new WinExplorerViewAppearances();

        public event WinExplorerViewCustomDrawItemEventHandler CustomDrawItem;
        public int TopLeftItemIndex { get => GridControl?.FirstShownRow ?? 0; set { if (GridControl != null) GridControl.FirstShownRow = value; } }
        /// <summary>Thumbnails are asked for again: every shown row raises CustomDrawItem on the next paint.</summary>
        public void ResetThumbnailCache() => GridControl?.SyncView();
        public DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo CalcHitInfo(System.Drawing.Point point) => GridControl?.CalcHitInfo(point) ?? new DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo();
        public event WinExplorerViewItemClickEventHandler ItemClick;
        public event WinExplorerViewItemDoubleClickEventHandler ItemDoubleClick;

        internal override IEnumerable<GridColumn> ShownColumns
        {
            get
            {
                var set = new[] { ColumnSet.TextColumn, ColumnSet.DescriptionColumn }.Where(c => c != null).ToList();
                return set.Count > 0 ? set : VisibleColumnsList;
            }
        }
        /// <summary>
        /// CustomDrawItem is raised once for each row the grid control shows. Its arguments carry
        /// no graphics or bounds, and Handled is never read back. In DevExpress it is raised while
        /// painting each item so the handler can draw it, and Handled skips the default drawing.
        /// </summary>
        internal override void OnRowShown(int rowHandle) => CustomDrawItem?.Invoke(this, new WinExplorerViewCustomDrawItemEventArgs(rowHandle));
        internal override void OnRowClicked(int rowHandle, MouseEventArgs e, bool doubleClick)
        {
            var bounds = GridControl?.GetRowsInfo().FirstOrDefault(r => r.RowHandle == rowHandle)?.Bounds ?? System.Drawing.Rectangle.Empty;
            var info = new WinExplorerItemViewInfo(rowHandle, bounds);
            if (doubleClick) ItemDoubleClick?.Invoke(this, new WinExplorerViewItemDoubleClickEventArgs(rowHandle, e) { ItemInfo = info });
            else ItemClick?.Invoke(this, new WinExplorerViewItemClickEventArgs(rowHandle, e) { ItemInfo = info });
        }
    }

    public class WinExplorerViewColumns
    {
        public GridColumn TextColumn { get; set; }
        public GridColumn DescriptionColumn { get; set; }
        public GridColumn MediumImageColumn { get; set; }
        public GridColumn LargeImageColumn { get; set; }
        public GridColumn CheckBoxColumn { get; set; }
    }

    public class WinExplorerViewOptionsView : ColumnViewOptionsView
    {
        public WinExplorerViewStyle Style { get; set; }
        public bool ShowCheckBoxes { get; set; }
    }

    public class WinExplorerViewOptionsViewStyles
    {
        public WinExplorerViewStyleOptions Tiles { get; } = new WinExplorerViewStyleOptions();
        public WinExplorerViewStyleOptions Large { get; } = new WinExplorerViewStyleOptions();
        public WinExplorerViewStyleOptions Medium { get; } = new WinExplorerViewStyleOptions();
        public WinExplorerViewStyleOptions Small { get; } = new WinExplorerViewStyleOptions();
        public WinExplorerViewStyleOptions List { get; } = new WinExplorerViewStyleOptions();
    }

    public class WinExplorerViewStyleOptions
    {
        public System.Drawing.Size ImageSize { get; set; }
        public int ItemWidth { get; set; }
        public int HorizontalIndent { get; set; }
        public int VerticalIndent { get; set; }
    }

    public class WinExplorerViewAppearances
    {
        public AppearanceObject ItemNormal { get; } = new AppearanceObject();
        public AppearanceObject ItemSelected { get; } = new AppearanceObject();
        public AppearanceObject ItemHovered { get; } = new AppearanceObject();
        public AppearanceObject ItemPressed { get; } = new AppearanceObject();
        public AppearanceObject ItemDescriptionNormal { get; } = new AppearanceObject();
        public AppearanceObject ItemDescriptionSelected { get; } = new AppearanceObject();
        public AppearanceObject ItemDescriptionHovered { get; } = new AppearanceObject();
        public AppearanceObject EmptySpace { get; } = new AppearanceObject();
    }

    public class WinExplorerViewCustomDrawItemEventArgs : EventArgs
    {
        public WinExplorerViewCustomDrawItemEventArgs(int rowHandle) { RowHandle = rowHandle; }
        public int RowHandle { get; }
        public bool Handled { get; set; }
    }
    public delegate void WinExplorerViewCustomDrawItemEventHandler(object sender, WinExplorerViewCustomDrawItemEventArgs e);

    public class WinExplorerViewItemClickEventArgs : EventArgs
    {
        public WinExplorerViewItemClickEventArgs(int rowHandle, MouseEventArgs mouse) { RowHandle = rowHandle; MouseInfo = mouse; }
        public int RowHandle { get; }
        public MouseEventArgs MouseInfo { get; }
        public WinExplorerItemViewInfo ItemInfo { get; internal set; }
    }

    /// <summary>Where a clicked item lies; items show as plain rows, so they have no check box of their own (empty bounds).</summary>
    public class WinExplorerItemViewInfo
    {
        internal WinExplorerItemViewInfo(int rowHandle, System.Drawing.Rectangle bounds) { RowHandle = rowHandle; Bounds = bounds; }
        public int RowHandle { get; }
        public System.Drawing.Rectangle Bounds { get; }
        public System.Drawing.Rectangle CheckBoxBounds => System.Drawing.Rectangle.Empty;
    }
    public delegate void WinExplorerViewItemClickEventHandler(object sender, WinExplorerViewItemClickEventArgs e);

    public class WinExplorerViewItemDoubleClickEventArgs : WinExplorerViewItemClickEventArgs
    {
        public WinExplorerViewItemDoubleClickEventArgs(int rowHandle, MouseEventArgs mouse) : base(rowHandle, mouse) { }
    }
    public delegate void WinExplorerViewItemDoubleClickEventHandler(object sender, WinExplorerViewItemDoubleClickEventArgs e);
}
