// Stands in for DevExpress DevExpress.XtraGrid.Menu: the grid view's popup menu.
using DevExpress.Utils.Menu;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.XtraGrid.Menu
{
    public class GridViewMenu : DXPopupMenu
    {
        public GridViewMenu(GridView view) { View = view; }
        public GridView View { get; }
        public GridMenuType MenuType { get; internal set; }
        public void Init(object info) { }
        /// <summary>
        /// Init ignores its argument and adds no items in this stub, while the DevExpress menu
        /// builds its own items, so Show displays something only when items were added by hand.
        /// </summary>
        public void Show(System.Drawing.Point point) { if (View?.GridControl != null && Items.Count > 0) ShowPopup(View.GridControl, point); }
    }
}
