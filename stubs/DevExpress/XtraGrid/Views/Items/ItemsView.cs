// Stands in for DevExpress DevExpress.XtraGrid.Views.Items: the templated items view (rows shown by the grid control; templates asked per row).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using DevExpress.Utils.Html;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.XtraGrid.Views.Items
{
    public class ItemsView : ColumnView
    {
        public ItemsView() { }
        public ItemsView(GridControl grid) : base(grid) { }

        public HtmlTemplate HtmlTemplate { get; } = new HtmlTemplate();
        public int TopRowPixel { get; set; }
        public object HtmlImages { get; set; }
        public DevExpress.XtraEditors.Controls.BorderStyles BorderStyle { get; set; }
        public bool IsLastVisibleRow => FocusedRowHandle == RowCount - 1;

        public event QueryItemTemplateEventHandler QueryItemTemplate;

        internal override IEnumerable<GridColumn> ShownColumns { get { var v = VisibleColumnsList.ToList(); return v.Count > 0 ? v : Columns.Cast<GridColumn>(); } }
        internal override void OnRowShown(int rowHandle) => QueryItemTemplate?.Invoke(this, new QueryItemTemplateEventArgs(rowHandle, GetRow(rowHandle), HtmlTemplate));

        public void ScrollToEnd() => MakeRowVisible(RowCount - 1);
        public void MoveLastVisible() => MoveLast();
        public override DevExpress.XtraGrid.Views.Base.ViewInfo.BaseViewInfo GetViewInfo() => new DevExpress.XtraGrid.Views.Items.ViewInfo.ItemsViewInfo(this);
    }

    public class QueryItemTemplateEventArgs : EventArgs
    {
        public QueryItemTemplateEventArgs(int rowHandle, object row, HtmlTemplate template) { RowHandle = rowHandle; Row = row; Template = template; }
        public int RowHandle { get; }
        public object Row { get; }
        public HtmlTemplate Template { get; set; }
    }
    public delegate void QueryItemTemplateEventHandler(object sender, QueryItemTemplateEventArgs e);
}

namespace DevExpress.XtraGrid.Views.Items.ViewInfo
{
    /// <summary>Items view layout info; items are plain grid rows here, so no pixel measure is kept.</summary>
    public class ItemsViewInfo : DevExpress.XtraGrid.Views.Base.ViewInfo.BaseViewInfo
    {
        internal ItemsViewInfo(ItemsView view) : base(view) { }
        public ItemsMeasureInfo ItemsMeasureInfo => null;
    }

    public class ItemsMeasureInfo
    {
        public bool HasItems { get; set; }
        public int TopRowPixel { get; set; }
        public int TopRowHandle { get; set; }
        public int PixelToEnd { get; set; }
        public List<ItemInfo> Items { get; } = new List<ItemInfo>();
    }

    public class ItemInfo
    {
        public Rectangle Bounds { get; set; }
        public int RowHandle { get; set; }
    }
}
