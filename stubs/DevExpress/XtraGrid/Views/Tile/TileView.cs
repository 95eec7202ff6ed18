// Stands in for DevExpress DevExpress.XtraGrid.Views.Tile: the tile view (its rows are shown by the grid control; clicks raise ItemClick).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.XtraGrid.Views.Tile
{
    public enum HighlightFocusedTileStyle { Default, None, Border, Content, BorderAndContent }
    public enum TileViewLayoutMode { Default, List, Kanban }

    public class TileView : ColumnView
    {
        public TileView() { }
        public TileView(GridControl grid) : base(grid) { }

        public TileViewOptionsTiles OptionsTiles { get; } = new TileViewOptionsTiles();
        public TileViewOptionsView OptionsView { get; } = new TileViewOptionsView();
        public TileViewOptionsHtmlTemplate OptionsHtmlTemplate { get; } = new TileViewOptionsHtmlTemplate();
        public TileViewAppearances Appearance { get; } = new TileViewAppearances();
        public TileViewItemAppearances AppearanceItem { get; } = new TileViewItemAppearances();
        public DevExpress.Utils.Html.HtmlTemplate TileHtmlTemplate { get; } = new DevExpress.Utils.Html.HtmlTemplate();
        public DevExpress.XtraEditors.Controls.BorderStyles BorderStyle { get; set; }
        public bool AnimateArrival { get; set; }
        public Color FocusBorderColor { get; set; }

        public event TileViewItemClickEventHandler ItemClick;
        public event TileViewItemClickEventHandler ItemDoubleClick;
        public event TileViewItemCustomizeEventHandler ItemCustomize;
        /// <summary>
        /// Nothing in this class ever raises CustomDrawTile, so handlers never run in this stub,
        /// unlike DevExpress, which raises it while painting each tile.
        /// </summary>
        public event TileViewCustomDrawTileEventHandler CustomDrawTile;

        internal override IEnumerable<GridColumn> ShownColumns { get { var v = VisibleColumnsList.ToList(); return v.Count > 0 ? v : Columns.Cast<GridColumn>(); } }
        internal override void OnRowShown(int rowHandle) => ItemCustomize?.Invoke(this, new TileViewItemCustomizeEventArgs(new TileViewItem(rowHandle)));
        internal override void OnRowClicked(int rowHandle, MouseEventArgs e, bool doubleClick)
        {
            var args = new TileViewItemClickEventArgs(new TileViewItem(rowHandle));
            if (doubleClick) ItemDoubleClick?.Invoke(this, args); else ItemClick?.Invoke(this, args);
        }

        public DevExpress.XtraGrid.Views.Tile.ViewInfo.TileViewHitInfo CalcHitInfo(Point point)
        {
            var h = GridControl?.CalcHitInfo(point);
            return new DevExpress.XtraGrid.Views.Tile.ViewInfo.TileViewHitInfo(h?.InRow == true ? h.RowHandle : GridControl.InvalidRowHandle, h?.Column);
        }
    }

    public class TileViewItem
    {
        public TileViewItem(int rowHandle) { RowHandle = rowHandle; }
        public int RowHandle { get; }
    }

    public class TileViewItemClickEventArgs : EventArgs
    {
        public TileViewItemClickEventArgs(TileViewItem item) { Item = item; }
        public TileViewItem Item { get; }
    }
    public delegate void TileViewItemClickEventHandler(object sender, TileViewItemClickEventArgs e);

    public class TileViewItemCustomizeEventArgs : EventArgs
    {
        public TileViewItemCustomizeEventArgs(TileViewItem item) { Item = item; }
        public TileViewItem Item { get; }
        public int RowHandle => Item.RowHandle;
        /// <summary>The tile's HTML element; tiles here are plain rows, so there is none.</summary>
        public object HtmlElement => null;
    }
    public delegate void TileViewItemCustomizeEventHandler(object sender, TileViewItemCustomizeEventArgs e);

    public class TileViewItemCustomDrawEventArgs : EventArgs
    {
        public TileViewItemCustomDrawEventArgs(TileViewItem item, Rectangle bounds) { Item = item; Bounds = bounds; }
        public TileViewItem Item { get; }
        public int RowHandle => Item.RowHandle;
        public Rectangle Bounds { get; }
        public bool Handled { get; set; }
    }
    public delegate void TileViewCustomDrawTileEventHandler(object sender, TileViewItemCustomDrawEventArgs e);

    public class TileViewOptionsTiles
    {
        public Size ItemSize { get; set; } = new Size(248, 120);
        public Padding Padding { get; set; }
        public Padding ItemPadding { get; set; }
        public int IndentBetweenItems { get; set; } = 8;
        public int ColumnCount { get; set; }
        public int RowCount { get; set; }
        public bool StretchItems { get; set; }
        public bool AllowItemHover { get; set; }
        public bool AllowPressAnimation { get; set; } = true;
        public Orientation Orientation { get; set; } = Orientation.Horizontal;
        public HorzAlignment HorizontalContentAlignment { get; set; }
        public VertAlignment VerticalContentAlignment { get; set; }
        public HighlightFocusedTileStyle HighlightFocusedTileStyle { get; set; }
        public TileViewLayoutMode LayoutMode { get; set; }
        public DevExpress.XtraEditors.TileItemBorderVisibility ItemBorderVisibility { get; set; }
        public DevExpress.XtraEditors.TileControlScrollMode ScrollMode { get; set; }
    }

    public class TileViewOptionsView : ColumnViewOptionsView { }
    public class TileViewOptionsHtmlTemplate { public bool ItemAutoHeight { get; set; } }

    public class TileViewAppearances
    {
        public AppearanceObject EmptySpace { get; } = new AppearanceObject();
        public AppearanceObject ItemNormal { get; } = new AppearanceObject();
        public AppearanceObject ItemHovered { get; } = new AppearanceObject();
        public AppearanceObject ItemPressed { get; } = new AppearanceObject();
        public AppearanceObject ItemFocused { get; } = new AppearanceObject();
        public AppearanceObject ItemSelected { get; } = new AppearanceObject();
        public AppearanceObject ViewCaption { get; } = new AppearanceObject();
    }

    public class TileViewItemAppearances
    {
        public AppearanceObject Normal { get; } = new AppearanceObject();
        public AppearanceObject Selected { get; } = new AppearanceObject();
        public AppearanceObject Focused { get; } = new AppearanceObject();
    }
}

namespace DevExpress.XtraGrid.Views.Tile.ViewInfo
{
    public enum TileControlHitTest { None, Item, Group, Control }

    public class TileViewHitInfo
    {
        internal TileViewHitInfo(int rowHandle, GridColumn column) { RowHandle = rowHandle; Column = column; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public bool InItem => RowHandle >= 0;
        /// <summary>
        /// Only Item or None is reported, from whether the row handle is zero or above. Group and
        /// Control are never returned in this stub, unlike DevExpress, which also reports hits on
        /// groups and on the control's empty space.
        /// </summary>
        public TileControlHitTest HitTest => InItem ? TileControlHitTest.Item : TileControlHitTest.None;
        public bool IsValid => InItem;
    }
}

namespace DevExpress.XtraGrid.Columns
{
    public class TileViewColumn : GridColumn { }
}
