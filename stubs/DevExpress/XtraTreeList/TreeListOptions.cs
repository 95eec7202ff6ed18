// Stands in for DevExpress DevExpress.XtraTreeList: tree list options, appearances, events and hit info.
using System;
using System.ComponentModel;
using System.Linq;
using System.Drawing;
using DevExpress.Utils;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;

namespace DevExpress.XtraTreeList
{
    public enum ScrollVisibility { Auto, Always, Never }
    public enum TreeListEditorShowMode { Default, MouseDown, MouseUp, Click, MouseDownFocused, DoubleClick }
    public enum DrawFocusRectStyle { None, CellFocus, RowFocus, RowFullFocus }
    public enum FindMode { Default, Always, FindClick }
    public enum FilterMode { Default, Standard, Smart, Extended, ParentBranch, EntireBranch, Matches }
    public enum AutoFilterCondition { Default, Like, Equals, Contains, BeginsWith, EndsWith }
    public enum DefaultNodeCheckBoxStyle { Default, Check, Radio }
    public enum HitInfoType { None, Cell, Row, Column, ColumnEdge, Button, StateImage, SelectImage, NodeCheckBox, RowIndicator, Empty, VScrollBar, HScrollBar, FilterPanel, AutoFilterRow }

    public class TreeListOptionsView
    {
        public bool ShowIndicator { get; set; } = true;
        public bool AutoWidth { get; set; } = true;
        public bool ShowAutoFilterRow { get; set; }
        public bool ShowHorzLines { get; set; } = true;
        public bool ShowVertLines { get; set; } = true;
        public bool ShowColumns { get; set; } = true;
        public bool ShowCheckBoxes { get; set; }
        public bool ShowButtons { get; set; } = true;
        public bool EnableAppearanceEvenRow { get; set; }
        public bool EnableAppearanceOddRow { get; set; }
        public DrawFocusRectStyle FocusRectStyle { get; set; }
        public DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode ShowFilterPanelMode { get; set; }
        public DefaultNodeCheckBoxStyle CheckBoxStyle { get; set; }
    }

    public class TreeListOptionsBehavior
    {
        public bool Editable { get; set; } = true;
        public bool ReadOnly { get; set; }
        public bool AllowExpandOnDblClick { get; set; } = true;
        public bool AllowRecursiveNodeChecking { get; set; }
        public bool AutoNodeHeight { get; set; } = true;
        public bool ExpandNodesOnFiltering { get; set; }
        public bool AllowIndeterminateCheckState { get; set; }
        public TreeListEditorShowMode EditorShowMode { get; set; }
    }

    public class TreeListOptionsSelection
    {
        public bool EnableAppearanceFocusedCell { get; set; } = true;
        public bool EnableAppearanceFocusedRow { get; set; } = true;
        public bool MultiSelect { get; set; }
    }

    public class TreeListOptionsFind
    {
        public bool AllowFindPanel { get; set; } = true;
        public bool AlwaysVisible { get; set; }
        public bool ShowFindButton { get; set; } = true;
        public bool ShowClearButton { get; set; } = true;
        public bool ShowCloseButton { get; set; } = true;
        public DevExpress.Utils.DefaultBoolean ExpandNodesOnSearch { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public string FindNullPrompt { get; set; } = "";
        public string FindFilterColumns { get; set; } = "*";
        public FindMode FindMode { get; set; }
        public DevExpress.Data.Filtering.FilterCondition Condition { get; set; }
    }

    public class TreeListOptionsPrint
    {
        public bool PrintFilledTreeIndent { get; set; }
        public bool PrintTreeButtons { get; set; } = true;
        public bool UsePrintStyles { get; set; } = true;
        public void Assign(TreeListOptionsPrint source) { PrintFilledTreeIndent = source.PrintFilledTreeIndent; PrintTreeButtons = source.PrintTreeButtons; UsePrintStyles = source.UsePrintStyles; }
    }

    public class TreeListOptionsMenu
    {
        public bool EnableColumnMenu { get; set; } = true;
        public bool EnableFooterMenu { get; set; } = true;
        public bool EnableNodeMenu { get; set; } = true;
    }

    public class TreeListOptionsFilter
    {
        public DevExpress.Utils.DefaultBoolean AllowAutoFilterConditionChange { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public bool ExpandNodesOnFiltering { get; set; }
        public FilterMode FilterMode { get; set; }
    }

    public class TreeListOptionsCustomization
    {
        public bool AllowFilter { get; set; } = true;
        public bool AllowSort { get; set; } = true;
        public bool AllowColumnMoving { get; set; } = true;
        public bool AllowColumnResizing { get; set; } = true;
    }

    public class TreeListOptionsLayout : OptionsLayoutBase
    {
    }

    public class TreeListAppearanceCollection
    {
        public AppearanceObject BandPanel { get; } = new AppearanceObject();
        public AppearanceObject Caption { get; } = new AppearanceObject();
        public AppearanceObject CustomizationFormHint { get; } = new AppearanceObject();
        public AppearanceObject Empty { get; } = new AppearanceObject();
        public AppearanceObject EvenRow { get; } = new AppearanceObject();
        public AppearanceObject FilterPanel { get; } = new AppearanceObject();
        public AppearanceObject FixedLine { get; } = new AppearanceObject();
        public AppearanceObject FocusedCell { get; } = new AppearanceObject();
        public AppearanceObject FocusedRow { get; } = new AppearanceObject();
        public AppearanceObject FooterPanel { get; } = new AppearanceObject();
        public AppearanceObject GroupButton { get; } = new AppearanceObject();
        public AppearanceObject GroupFooter { get; } = new AppearanceObject();
        public AppearanceObject HeaderPanel { get; } = new AppearanceObject();
        public AppearanceObject HeaderPanelBackground { get; } = new AppearanceObject();
        public AppearanceObject HideSelectionRow { get; } = new AppearanceObject();
        public AppearanceObject HorzLine { get; } = new AppearanceObject();
        public AppearanceObject HotTrackedRow { get; } = new AppearanceObject();
        public AppearanceObject Lines { get; } = new AppearanceObject();
        public AppearanceObject OddRow { get; } = new AppearanceObject();
        public AppearanceObject Preview { get; } = new AppearanceObject();
        public AppearanceObject Row { get; } = new AppearanceObject();
        public AppearanceObject SelectedRow { get; } = new AppearanceObject();
        public AppearanceObject Separator { get; } = new AppearanceObject();
        public AppearanceObject TopNewRow { get; } = new AppearanceObject();
        public AppearanceObject TreeLine { get; } = new AppearanceObject();
        public AppearanceObject VertLine { get; } = new AppearanceObject();
    }

    public class TreeListPrintAppearanceCollection : TreeListAppearanceCollection { }

    public class TreeListHitInfo
    {
        internal TreeListHitInfo(TreeListNode node, TreeListColumn column, HitInfoType type, Rectangle bounds) { Node = node; Column = column; HitInfoType = type; Bounds = bounds; }
        public TreeListNode Node { get; }
        public TreeListColumn Column { get; }
        public HitInfoType HitInfoType { get; }
        public Rectangle Bounds { get; }
        public bool InRow => Node != null;
        public bool InRowCell => HitInfoType == HitInfoType.Cell;
        public bool InColumnPanel => HitInfoType == HitInfoType.Column;
    }

    public class NodeEventArgs : EventArgs
    {
        public NodeEventArgs(TreeListNode node) { Node = node; }
        public TreeListNode Node { get; }
    }
    public delegate void NodeEventHandler(object sender, NodeEventArgs e);

    public class FocusedNodeChangedEventArgs : NodeEventArgs
    {
        public FocusedNodeChangedEventArgs(TreeListNode oldNode, TreeListNode node) : base(node) { OldNode = oldNode; }
        public TreeListNode OldNode { get; }
    }
    public delegate void FocusedNodeChangedEventHandler(object sender, FocusedNodeChangedEventArgs e);

    public class BeforeExpandEventArgs : NodeEventArgs
    {
        public BeforeExpandEventArgs(TreeListNode node) : base(node) { }
        public bool CanExpand { get; set; } = true;
    }
    public delegate void BeforeExpandEventHandler(object sender, BeforeExpandEventArgs e);

    public class BeforeCollapseEventArgs : NodeEventArgs
    {
        public BeforeCollapseEventArgs(TreeListNode node) : base(node) { }
        public bool CanCollapse { get; set; } = true;
    }
    public delegate void BeforeCollapseEventHandler(object sender, BeforeCollapseEventArgs e);

    public class CustomColumnDisplayTextEventArgs : EventArgs
    {
        public CustomColumnDisplayTextEventArgs(TreeListNode node, TreeListColumn column, object value, string displayText) { Node = node; Column = column; Value = value; DisplayText = displayText; }
        public TreeListNode Node { get; }
        public TreeListColumn Column { get; }
        public object Value { get; }
        public string DisplayText { get; set; }
    }
    public delegate void CustomColumnDisplayTextEventHandler(object sender, CustomColumnDisplayTextEventArgs e);

    public class GetCustomNodeCellStyleEventArgs : NodeEventArgs
    {
        public GetCustomNodeCellStyleEventArgs(TreeListNode node, TreeListColumn column, AppearanceObject appearance) : base(node) { Column = column; Appearance = appearance; }
        public TreeListColumn Column { get; }
        public AppearanceObject Appearance { get; }
    }
    public delegate void GetCustomNodeCellStyleEventHandler(object sender, GetCustomNodeCellStyleEventArgs e);

    public class CustomDrawNodeCellEventArgs : EventArgs
    {
        public CustomDrawNodeCellEventArgs(DevExpress.Utils.Drawing.GraphicsCache cache, TreeListNode node, TreeListColumn column, AppearanceObject appearance, Rectangle bounds, string cellText)
        { Cache = cache; Node = node; Column = column; Appearance = appearance; Bounds = bounds; CellText = cellText; }
        public DevExpress.Utils.Drawing.GraphicsCache Cache { get; }
        public TreeListNode Node { get; }
        public TreeListColumn Column { get; }
        public AppearanceObject Appearance { get; }
        public Rectangle Bounds { get; }
        public string CellText { get; set; }
        public bool Handled { get; set; }
    }
    public delegate void CustomDrawNodeCellEventHandler(object sender, CustomDrawNodeCellEventArgs e);

    public class PopupMenuShowingEventArgs : EventArgs
    {
        public PopupMenuShowingEventArgs(DevExpress.XtraTreeList.Menu.TreeListMenu menu, TreeListHitInfo hitInfo, Point point) { Menu = menu; HitInfo = hitInfo; Point = point; }
        public DevExpress.XtraTreeList.Menu.TreeListMenuType MenuType => Menu?.MenuType ?? DevExpress.XtraTreeList.Menu.TreeListMenuType.User;
        public DevExpress.XtraTreeList.Menu.TreeListMenu Menu { get; set; }
        public TreeListHitInfo HitInfo { get; }
        public Point Point { get; }
        public bool Allow { get; set; } = true;
    }
    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);

    public class CustomDrawNodeButtonEventArgs : NodeEventArgs
    {
        public CustomDrawNodeButtonEventArgs(TreeListNode node, Rectangle bounds, bool expanded) : base(node) { Bounds = bounds; Expanded = expanded; }
        public Rectangle Bounds { get; }
        public bool Expanded { get; }
        public bool Handled { get; set; }
    }
    public delegate void CustomDrawNodeButtonEventHandler(object sender, CustomDrawNodeButtonEventArgs e);

    public class CalcNodeHeightEventArgs : NodeEventArgs
    {
        public CalcNodeHeightEventArgs(TreeListNode node, int height) : base(node) { NodeHeight = height; }
        public int NodeHeight { get; set; }
    }
    public delegate void CalcNodeHeightEventHandler(object sender, CalcNodeHeightEventArgs e);

    public class CellValueChangedEventArgs : NodeEventArgs
    {
        public CellValueChangedEventArgs(TreeListNode node, TreeListColumn column, object value) : base(node) { Column = column; Value = value; }
        public TreeListColumn Column { get; }
        public object Value { get; }
    }
    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);
}

namespace DevExpress.XtraTreeList
{
    public enum ShowFilterPanelMode { Default, ShowAlways, Never }
}

namespace DevExpress.XtraTreeList.Menu
{
    public enum TreeListMenuType { User, Column, Footer, RowFooter, Node, AutoFilter }

    public class TreeListMenu : DevExpress.Utils.Menu.DXPopupMenu
    {
        public TreeListMenu(TreeList treeList) { TreeList = treeList; }
        public TreeList TreeList { get; }
        public TreeListMenuType MenuType { get; internal set; }
        /// <summary>The menu item made for the given built-in command, if the menu has one.</summary>
        public DevExpress.Utils.Menu.DXMenuItem Find(DevExpress.XtraTreeList.Localization.TreeListStringId id)
        {
            foreach (DevExpress.Utils.Menu.DXMenuItem i in Items) if (Equals(i.Tag, id)) return i;
            return null;
        }
    }
}

namespace DevExpress.XtraTreeList.ViewInfo
{
    public class TreeListViewInfo
    {
        readonly TreeList treeList;
        internal TreeListViewInfo(TreeList treeList) { this.treeList = treeList; }
        public Rectangle Bounds => treeList.ClientRectangle;
        /// <summary>
        /// Every column gets the tree list's whole client rectangle as its bounds in this stub,
        /// whereas in DevExpress ColumnInfo.Bounds is the area of that column's own header.
        /// </summary>
        public ColumnInfo GetColumnInfo(DevExpress.XtraTreeList.Columns.TreeListColumn column) => column == null ? null : new ColumnInfo(column, treeList.ClientRectangle);
        public ColumnsInfo ColumnsInfo => new ColumnsInfo(this);
    }

    public class ColumnsInfo
    {
        readonly TreeListViewInfo info;
        internal ColumnsInfo(TreeListViewInfo info) { this.info = info; }
        public ColumnInfo this[DevExpress.XtraTreeList.Columns.TreeListColumn column] => info.GetColumnInfo(column);
    }

    public class ColumnInfo
    {
        internal ColumnInfo(DevExpress.XtraTreeList.Columns.TreeListColumn column, Rectangle bounds) { Column = column; Bounds = bounds; }
        public DevExpress.XtraTreeList.Columns.TreeListColumn Column { get; }
        public Rectangle Bounds { get; }
    }
}
