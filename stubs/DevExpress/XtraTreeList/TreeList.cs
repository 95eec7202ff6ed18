// Stands in for DevExpress DevExpress.XtraTreeList: the tree list. Nodes come from a data source (KeyFieldName/ParentFieldName)
// or from AppendNode; a WinForms TreeView inside shows them, and focus, expand, check and menu actions raise the tree list's events.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data.Filtering;
using DevExpress.Utils;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;

namespace DevExpress.XtraTreeList
{
    public class TreeList : UserControl, ISupportInitialize
    {
        readonly TreeView view;
        readonly TextBox findBox;
        object dataSource;
        IList list;
        PropertyDescriptorCollection props = PropertyDescriptorCollection.Empty;
        int nextId, updateLock, syncing;
        TreeListNode focused;
        CriteriaOperator filter;
        string findText = "";

        public TreeList()
        {
            view = new TreeView { Dock = DockStyle.Fill, HideSelection = false, BorderStyle = BorderStyle.None, FullRowSelect = true };
            findBox = new TextBox { Dock = DockStyle.Top, Visible = false };
            Controls.Add(view);
            Controls.Add(findBox);
            Nodes = new TreeListNodes(this, null);
            Columns = new TreeListColumnCollection(this);
            Selection = new TreeListMultiSelection(this);
            findBox.TextChanged += (s, e) => ApplyFindFilter(findBox.Text);
            HookView();
        }

        public TreeListNodes Nodes { get; }
        public DevExpress.XtraEditors.Repository.RepositoryItemCollection RepositoryItems { get; } = new DevExpress.XtraEditors.Repository.RepositoryItemCollection();
        public TreeListColumnCollection Columns { get; }
        public TreeListMultiSelection Selection { get; }
        public TreeListOptionsView OptionsView { get; } = new TreeListOptionsView();
        public TreeListOptionsBehavior OptionsBehavior { get; } = new TreeListOptionsBehavior();
        public TreeListOptionsSelection OptionsSelection { get; } = new TreeListOptionsSelection();
        public TreeListOptionsFind OptionsFind { get; } = new TreeListOptionsFind();
        public TreeListOptionsPrint OptionsPrint { get; } = new TreeListOptionsPrint();
        public TreeListOptionsMenu OptionsMenu { get; } = new TreeListOptionsMenu();
        public TreeListOptionsFilter OptionsFilter { get; } = new TreeListOptionsFilter();
        public TreeListOptionsCustomization OptionsCustomization { get; } = new TreeListOptionsCustomization();
        public TreeListOptionsLayout OptionsLayout { get; } = new TreeListOptionsLayout();
        public TreeListAppearanceCollection Appearance { get; } = new TreeListAppearanceCollection();
        public TreeListPrintAppearanceCollection AppearancePrint { get; } = new TreeListPrintAppearanceCollection();
        public string KeyFieldName { get; set; } = "ID";
        public string ParentFieldName { get; set; } = "ParentID";
        public string DataMember { get; set; } = "";
        public int RowHeight { get; set; } = -1;
        public int ColumnPanelRowHeight { get; set; } = -1;
        public int TreeLevelWidth { get; set; } = 18;
        public object StateImageList { get; set; }
        public object SelectImageList { get; set; }
        /// <summary>
        /// Setting HorzScrollVisibility has no effect in this stub, since nothing reads it back; in
        /// DevExpress it decides when the horizontal scroll bar is shown.
        /// </summary>
        public ScrollVisibility HorzScrollVisibility { get; set; }
        /// <summary>
        /// FocusedColumn is a plain stored value here: setting it moves no cell focus and raises no
        /// event, unlike DevExpress, where it moves focus to that column.
        /// </summary>
        public TreeListColumn FocusedColumn { get; set; }
        /// <summary>
        /// IsLoading is always false in this stub, even between BeginInit and EndInit; in
        /// DevExpress it reports true while the control is being initialized.
        /// </summary>
        public bool IsLoading => false;

        public event FocusedNodeChangedEventHandler FocusedNodeChanged;
        public event NodeEventHandler AfterCheckNode;
        public event NodeEventHandler AfterExpand;
        public event NodeEventHandler AfterCollapse;
        public event BeforeExpandEventHandler BeforeExpand;
        public event BeforeCollapseEventHandler BeforeCollapse;
        public event CustomColumnDisplayTextEventHandler CustomColumnDisplayText;
        public event GetCustomNodeCellStyleEventHandler NodeCellStyle;
        /// <summary>
        /// CustomDrawNodeCell, CalcNodeHeight and CustomDrawNodeButton are never raised in this
        /// stub, so handlers on them never run; DevExpress raises them while it measures and paints
        /// nodes and their expand buttons.
        /// </summary>
        public event CustomDrawNodeCellEventHandler CustomDrawNodeCell;
        public event PopupMenuShowingEventHandler PopupMenuShowing;
        public event CalcNodeHeightEventHandler CalcNodeHeight;
        public event CellValueChangedEventHandler CellValueChanged;
        public event CancelEventHandler ShowingEditor;
        public event EventHandler ColumnFilterChanged;
        public event EventHandler DataSourceChanged;
        public event EventHandler ColumnPositionChanged;
        public event LayoutAllowEventHandler BeforeLoadLayout;
        public event EventHandler SelectionChanged;
        public event CustomDrawNodeButtonEventHandler CustomDrawNodeButton;
        public DevExpress.XtraTreeList.ViewInfo.TreeListViewInfo ViewInfo => new DevExpress.XtraTreeList.ViewInfo.TreeListViewInfo(this);
        internal void RaiseSelectionChanged() => SelectionChanged?.Invoke(this, EventArgs.Empty);
        public void RefreshCell(TreeListNode node, TreeListColumn column) => RefreshShown();
        /// <summary>Moves the node (with its children) under the destination node, or to the root when that is null.</summary>
        public bool MoveNode(TreeListNode sourceNode, TreeListNode destinationNode)
        {
            if (sourceNode == null || sourceNode == destinationNode || (destinationNode != null && destinationNode.HasAsParent(sourceNode))) return false;
            (sourceNode.ParentNode?.Nodes ?? Nodes).RemoveInternal(sourceNode);
            sourceNode.ParentNode = destinationNode;
            (destinationNode?.Nodes ?? Nodes).AddInternal(sourceNode);
            if (sourceNode.dataRow != null && destinationNode?.dataRow != null) SetNodeValue(sourceNode, null, Prop(destinationNode.dataRow, KeyFieldName), ParentFieldName);
            RefreshShown();
            return true;
        }

        // ---- data ----
        public object DataSource
        {
            get => dataSource;
            set { dataSource = value; BuildFromDataSource(); DataSourceChanged?.Invoke(this, EventArgs.Empty); }
        }

        void BuildFromDataSource()
        {
            if (list is IBindingList old) old.ListChanged -= OnListChanged;
            list = DevExpress.XtraGrid.Views.Base.ColumnView.ResolveList(dataSource, DataMember);
            props = list == null ? PropertyDescriptorCollection.Empty : ListBindingHelper.GetListItemProperties(list);
            if (list is IBindingList bl) bl.ListChanged += OnListChanged;
            LoadNodes();
        }

        void OnListChanged(object sender, ListChangedEventArgs e) { if (updateLock == 0 && syncing == 0) LoadNodes(); }

        void LoadNodes()
        {
            var expandedKeys = new HashSet<object>(AllNodes().Where(n => n.Expanded && n.dataRow != null).Select(NodeKey));
            object focusedKey = focused?.dataRow != null ? NodeKey(focused) : null;
            ClearAll();
            if (list != null)
            {
                if (Columns.Count == 0)
                    foreach (PropertyDescriptor p in props) if (p.Name != KeyFieldName && p.Name != ParentFieldName) Columns.AddVisible(p.Name);
                var byKey = new Dictionary<object, TreeListNode>();
                var created = new List<TreeListNode>();
                foreach (var item in list.Cast<object>())
                {
                    var n = new TreeListNode(this, null, nextId++) { dataRow = item };
                    created.Add(n);
                    object k = Prop(item, KeyFieldName);
                    if (k != null && !(k is DBNull) && !byKey.ContainsKey(k)) byKey[k] = n;
                }
                foreach (var n in created)
                {
                    object p = Prop(n.dataRow, ParentFieldName);
                    if (p != null && !(p is DBNull) && byKey.TryGetValue(p, out var parent) && parent != n && !parent.HasAsParent(n))
                    { n.ParentNode = parent; parent.Nodes.AddInternal(n); }
                    else Nodes.AddInternal(n);
                    if (expandedKeys.Contains(NodeKey(n))) n.SetExpanded(true);
                }
            }
            ApplyFilter();
            var f = focusedKey != null ? FindNodeByKeyID(focusedKey) : null;
            SetFocusedNode(f ?? VisibleNodes().FirstOrDefault());
        }

        object NodeKey(TreeListNode n) => Prop(n.dataRow, KeyFieldName) ?? n.Id;
        object Prop(object item, string field)
        {
            if (item == null || string.IsNullOrEmpty(field)) return null;
            if (item is DataRowView drv) return drv.Row.Table.Columns.Contains(field) ? drv.Row[field] : null;
            return props.Find(field, true)?.GetValue(item);
        }

        public void RefreshDataSource() { if (list != null) LoadNodes(); else RefreshShown(); }
        public void BeginUnboundLoad() { updateLock++; }
        public void EndUnboundLoad() { if (updateLock > 0) updateLock--; ApplyFilter(); RefreshShown(); }
        public new void BeginUpdate() { updateLock++; }
        public new void EndUpdate() { if (updateLock > 0) updateLock--; RefreshShown(); }
        public void BeginInit() { updateLock++; }
        public void EndInit() { if (updateLock > 0) updateLock--; RefreshShown(); }
        public void ForceInitialize() => RefreshShown();
        public void LayoutChanged() => RefreshShown();
        public new void Invalidate() { base.Invalidate(); RefreshShown(); }

        /// <summary>Adds an unbound node whose values are given by column index.</summary>
        public TreeListNode AppendNode(object nodeData, TreeListNode parentNode)
        {
            var n = new TreeListNode(this, parentNode, nextId++);
            if (nodeData is object[] arr) n.values = (object[])arr.Clone();
            else if (nodeData is DataRow row) n.values = row.ItemArray;
            else if (nodeData != null) n.values = new[] { nodeData };
            else n.values = new object[0];
            (parentNode?.Nodes ?? Nodes).AddInternal(n);
            if (updateLock == 0)
            {
                if (!ReferenceEquals(filter, null) || findText.Length > 0) ApplyFilter();
                ScheduleRefresh();
            }
            return n;
        }
        public TreeListNode AppendNode(object nodeData, TreeListNode parentNode, object tag) { var n = AppendNode(nodeData, parentNode); n.Tag = tag; return n; }

        public void DeleteNode(TreeListNode node)
        {
            if (node == null) return;
            (node.ParentNode?.Nodes ?? Nodes).RemoveInternal(node);
            if (node.dataRow is DataRowView drv) { syncing++; try { drv.Delete(); } finally { syncing--; } }
            if (focused == node || (focused != null && focused.HasAsParent(node))) SetFocusedNode(VisibleNodes().FirstOrDefault());
            RefreshShown();
        }
        public void ClearNodes() => Nodes.Clear();
        internal void OnNodesCleared() { ClearAll(); SetFocusedNode(null); }
        void ClearAll() { foreach (var n in Nodes.ToList()) Nodes.RemoveInternal(n); Selection.ClearInternal(); RefreshShown(); }

        internal object GetNodeValue(TreeListNode node, TreeListColumn column)
        {
            if (node == null || column == null) return null;
            if (node.dataRow != null) return Prop(node.dataRow, column.FieldName);
            int i = column.AbsoluteIndex;
            return node.values != null && i >= 0 && i < node.values.Length ? node.values[i] : null;
        }
        internal object GetNodeValue(TreeListNode node, string fieldName)
        {
            var c = Columns.ColumnByFieldName(fieldName);
            if (c != null) return GetNodeValue(node, c);
            return node?.dataRow != null ? Prop(node.dataRow, fieldName) : null;
        }
        internal void SetNodeValue(TreeListNode node, TreeListColumn column, object value, string fieldName = null)
        {
            string field = column?.FieldName ?? fieldName;
            if (node.dataRow is DataRowView drv) { syncing++; try { drv.Row[field] = value ?? DBNull.Value; } finally { syncing--; } }
            else if (node.dataRow != null) props.Find(field, true)?.SetValue(node.dataRow, value);
            else if (column != null)
            {
                int i = column.AbsoluteIndex;
                if (node.values == null || node.values.Length <= i) Array.Resize(ref node.values, i + 1);
                node.values[i] = value;
            }
            CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(node, column, value));
            RefreshShown();
        }
        internal string GetNodeDisplayText(TreeListNode node, TreeListColumn column)
        {
            if (column == null) return "";
            object v = GetNodeValue(node, column);
            string text = column.ColumnEdit != null ? column.ColumnEdit.GetDisplayText(column.Format.IsEmpty ? null : column.Format, v) : column.Format.GetDisplayText(v);
            if (CustomColumnDisplayText != null)
            {
                var e = new CustomColumnDisplayTextEventArgs(node, column, v, text);
                CustomColumnDisplayText(this, e);
                text = e.DisplayText;
            }
            return text ?? "";
        }

        public object GetDataRecordByNode(TreeListNode node) => node?.dataRow ?? node?.values;
        public TreeListNode FindNodeByKeyID(object keyID) => AllNodes().FirstOrDefault(n => n.dataRow != null && FilterEquals(Prop(n.dataRow, KeyFieldName), keyID));
        public TreeListNode FindNodeByFieldValue(string fieldName, object cellValue) => AllNodes().FirstOrDefault(n => FilterEquals(GetNodeValue(n, fieldName), cellValue));
        public TreeListNode FindNodeByID(int id) => AllNodes().FirstOrDefault(n => n.Id == id);
        public TreeListNode FindNode(Predicate<TreeListNode> match) => AllNodes().FirstOrDefault(n => match(n));
        static bool FilterEquals(object a, object b) => CriteriaEvaluator.ValuesEqual(a, b);

        public IEnumerable<TreeListNode> GetNodeList() => AllNodes().ToList();
        public List<TreeListNode> GetAllCheckedNodes() => AllNodes().Where(n => n.Checked).ToList();
        internal IEnumerable<TreeListNode> AllNodes() { foreach (var n in Nodes) foreach (var x in Walk(n)) yield return x; }
        static IEnumerable<TreeListNode> Walk(TreeListNode n) { yield return n; foreach (var c in n.Nodes) foreach (var x in Walk(c)) yield return x; }
        IEnumerable<TreeListNode> VisibleNodes() { foreach (var n in Nodes) foreach (var x in WalkVisible(n)) yield return x; }
        IEnumerable<TreeListNode> WalkVisible(TreeListNode n)
        {
            if (!n.Visible || !n.FilterVisible) yield break;
            yield return n;
            if (n.Expanded) foreach (var c in n.Nodes) foreach (var x in WalkVisible(c)) yield return x;
        }
        public int VisibleNodesCount => VisibleNodes().Count();
        public TreeListNode GetNodeByVisibleIndex(int index) => index >= 0 ? VisibleNodes().ElementAtOrDefault(index) : null;
        public int GetVisibleIndexByNode(TreeListNode node) => VisibleNodes().ToList().IndexOf(node);
        /// <summary>
        /// TopVisibleNodeIndex only stores the number here and does not scroll the inner tree view;
        /// in DevExpress setting it scrolls the list so that the node at that visible index is at
        /// the top.
        /// </summary>
        public int TopVisibleNodeIndex { get; set; }

        // ---- focus, expand, check ----
        public TreeListNode FocusedNode { get => focused; set => SetFocusedNode(value); }
        void SetFocusedNode(TreeListNode node)
        {
            if (node == focused) return;
            var old = focused;
            focused = node;
            if (node != null) for (var p = node.ParentNode; p != null; p = p.ParentNode) p.SetExpanded(true);
            if (syncing == 0)
            {
                if (node?.shown != null && node.shown.TreeView == view && !refreshPending)
                {
                    syncing++;
                    try { node.shown.EnsureVisible(); view.SelectedNode = node.shown; } finally { syncing--; }
                }
                else RefreshShown();
            }
            FocusedNodeChanged?.Invoke(this, new FocusedNodeChangedEventArgs(old, node));
        }
        public object GetFocusedRowCellValue(TreeListColumn column) => GetNodeValue(focused, column);
        public object GetFocusedRowCellValue(string fieldName) => GetNodeValue(focused, fieldName);
        public string GetFocusedRowCellDisplayText(TreeListColumn column) => focused == null ? "" : GetNodeDisplayText(focused, column);
        public string GetFocusedRowCellDisplayText(string fieldName) => GetFocusedRowCellDisplayText(Columns.ColumnByFieldName(fieldName));
        public void MakeNodeVisible(TreeListNode node) { if (node == null) return; for (var p = node.ParentNode; p != null; p = p.ParentNode) p.SetExpanded(true); RefreshShown(); node.shown?.EnsureVisible(); }
        /// <summary>
        /// MakeColumnVisible does nothing in this stub; DevExpress scrolls horizontally until the
        /// given column is in view.
        /// </summary>
        public void MakeColumnVisible(TreeListColumn column) { }
        public void ExpandAll() { foreach (var n in AllNodes()) n.SetExpanded(true); RefreshShown(); }
        public void CollapseAll() { foreach (var n in AllNodes()) n.SetExpanded(false); RefreshShown(); }
        public void ExpandToLevel(int level) { foreach (var n in AllNodes()) n.SetExpanded(n.Level < level); RefreshShown(); }
        public void SelectAll() { foreach (var n in VisibleNodes()) Selection.Add(n); }
        internal bool RaiseBeforeExpand(TreeListNode n) { var e = new BeforeExpandEventArgs(n); BeforeExpand?.Invoke(this, e); return e.CanExpand; }
        internal bool RaiseBeforeCollapse(TreeListNode n) { var e = new BeforeCollapseEventArgs(n); BeforeCollapse?.Invoke(this, e); return e.CanCollapse; }
        internal void OnNodeExpandedChanged(TreeListNode n)
        {
            if (n.Expanded) AfterExpand?.Invoke(this, new NodeEventArgs(n)); else AfterCollapse?.Invoke(this, new NodeEventArgs(n));
            RefreshShown();
        }
        internal void OnNodeChecked(TreeListNode n)
        {
            if (OptionsBehavior.AllowRecursiveNodeChecking) foreach (var c in n.Nodes) c.Checked = n.Checked;
            AfterCheckNode?.Invoke(this, new NodeEventArgs(n));
            RefreshShown();
        }

        // ---- editing stand-ins ----
        public object ActiveEditor => null;
        TreeListNode autoFilterNode;
        /// <summary>The auto filter row's node: it holds no data; editing it types into the filter box above the tree.</summary>
        internal TreeListNode AutoFilterNode => autoFilterNode ?? (autoFilterNode = new TreeListNode(this, null, -1));
        public bool IsAutoFilterNode(TreeListNode node) => node != null && node == autoFilterNode;
        /// <summary>
        /// ShowEditor opens no in-place cell editor in this stub. Past the ShowingEditor event, it
        /// acts only when the auto filter node has focus, and then it shows the find box instead;
        /// DevExpress activates the focused cell's editor.
        /// </summary>
        public void ShowEditor()
        {
            var e = new CancelEventArgs();
            ShowingEditor?.Invoke(this, e);
            if (!e.Cancel && IsAutoFilterNode(focused)) { findShown = true; findBox.Visible = true; findBox.Focus(); }
        }
        /// <summary>
        /// CloseEditor and PostEditor have empty bodies here, since no cell editor is ever opened;
        /// in DevExpress they save the active editor's value to the cell, and CloseEditor also
        /// hides that editor.
        /// </summary>
        public void CloseEditor() { }
        public void PostEditor() { }
        bool findShown;
        public void HideFindPanel() { findShown = false; findBox.Visible = OptionsFind.AlwaysVisible; ApplyFindFilter(""); }
        public void ShowFindPanel() { findShown = true; findBox.Visible = true; }
        /// <summary>Opens a window listing the columns; ticking one shows it, unticking hides it.</summary>
        public void ShowCustomization()
        {
            if (CustomizationForm != null) { CustomizationForm.Activate(); return; }
            var form = new DevExpress.XtraEditors.XtraForm { Text = "Customization", FormBorderStyle = FormBorderStyle.SizableToolWindow, StartPosition = FormStartPosition.CenterParent, ClientSize = new Size(220, 260), RightToLeft = RightToLeft };
            var list = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
            var cols = Columns.Cast<TreeListColumn>().Where(c => c.OptionsColumn.ShowInCustomizationForm).ToList();
            foreach (var c in cols) list.Items.Add(c.GetCaption(), c.Visible);
            list.ItemCheck += (s, e) => cols[e.Index].Visible = e.NewValue == CheckState.Checked;
            form.Controls.Add(list);
            form.FormClosed += (s, e) => CustomizationForm = null;
            CustomizationForm = form;
            ShowCustomizationForm?.Invoke(this, EventArgs.Empty);
            form.Show(FindForm());
        }
        public Form CustomizationForm { get; private set; }
        public event EventHandler ShowCustomizationForm;
        /// <summary>The column whose text leads each node (the one that shows the tree lines).</summary>
        public TreeListColumn HierarchyColumn { get; set; }

        // ---- filtering ----
        public CriteriaOperator ActiveFilterCriteria
        {
            get => filter;
            set { filter = value; ApplyFilter(); RefreshShown(); ColumnFilterChanged?.Invoke(this, EventArgs.Empty); }
        }
        public string ActiveFilterString { get => CriteriaOperator.ToString(filter); set => ActiveFilterCriteria = CriteriaOperator.Parse(value); }
        public string FindFilterText => findText;
        public void ApplyFindFilter(string text) { findText = text ?? ""; ApplyFilter(); RefreshShown(); }

        void ApplyFilter() { foreach (var n in Nodes) FilterNode(n); }
        bool FilterNode(TreeListNode n)
        {
            bool any = false;
            foreach (var c in n.Nodes) any |= FilterNode(c);
            bool fits = CriteriaEvaluator.Fit(filter, f => GetNodeValue(n, f)) && MatchesFind(n);
            n.FilterVisible = fits || any;
            if (any && (!ReferenceEquals(filter, null) || findText.Length > 0)) n.SetExpanded(true);
            return n.FilterVisible;
        }
        bool MatchesFind(TreeListNode n)
        {
            string t = findText.Trim();
            if (t.Length == 0) return true;
            return Columns.Cast<TreeListColumn>().Where(c => c.Visible).Any(c => GetNodeDisplayText(n, c).IndexOf(t, StringComparison.CurrentCultureIgnoreCase) >= 0);
        }

        // ---- hit test ----
        public TreeListHitInfo CalcHitInfo(Point point)
        {
            var h = view.HitTest(new Point(point.X - view.Left, point.Y - view.Top));
            var node = (h.Node?.Tag) as TreeListNode;
            var type = node == null ? HitInfoType.None : h.Location == TreeViewHitTestLocations.PlusMinus ? HitInfoType.Button : h.Location == TreeViewHitTestLocations.StateImage ? HitInfoType.NodeCheckBox : HitInfoType.Cell;
            // The hit info always names the first visible column by VisibleIndex, wherever the
            // point falls on the row. It tells only a node button, a check box or a cell apart.
            // DevExpress reports the column under the point and many more hit kinds.
            return new TreeListHitInfo(node, node == null ? null : Columns.Cast<TreeListColumn>().Where(c => c.Visible).OrderBy(c => c.VisibleIndex).FirstOrDefault(), type, h.Node?.Bounds ?? Rectangle.Empty);
        }

        // ---- layout and export ----
        public void SaveLayoutToXml(string path) { using (var s = File.Create(path)) SaveLayoutToStream(s); }
        /// <summary>
        /// The stub's layout holds only each column's FieldName, VisibleIndex and Width. On
        /// restore, columns are matched by field name and entries with no matching column are
        /// skipped. DevExpress saves and restores far more of the control's layout and options.
        /// </summary>
        public void SaveLayoutToStream(Stream stream) =>
            new System.Xml.Linq.XElement("Layout", Columns.Cast<TreeListColumn>().Select(c => new System.Xml.Linq.XElement("Column",
                new System.Xml.Linq.XAttribute("FieldName", c.FieldName), new System.Xml.Linq.XAttribute("VisibleIndex", c.VisibleIndex), new System.Xml.Linq.XAttribute("Width", c.Width)))).Save(stream);
        public void RestoreLayoutFromXml(string path) { if (File.Exists(path)) using (var s = File.OpenRead(path)) RestoreLayoutFromStream(s); }
        public void RestoreLayoutFromStream(Stream stream)
        {
            var e = new LayoutAllowEventArgs(OptionsLayout.LayoutVersion);
            BeforeLoadLayout?.Invoke(this, e);
            if (!e.Allow) return;
            foreach (var x in System.Xml.Linq.XElement.Load(stream).Elements("Column").OrderBy(x => (int)x.Attribute("VisibleIndex")))
            {
                var c = Columns.ColumnByFieldName((string)x.Attribute("FieldName"));
                if (c == null) continue;
                c.Width = (int)x.Attribute("Width");
                c.VisibleIndex = (int)x.Attribute("VisibleIndex");
            }
            ColumnPositionChanged?.Invoke(this, EventArgs.Empty);
        }
        public void ExportToXlsx(string path) => Export(path, DevExpress.Export.ExportFormat.Xlsx);
        void Export(string path, DevExpress.Export.ExportFormat format)
        {
            var cols = Columns.Cast<TreeListColumn>().Where(c => c.Visible).OrderBy(c => c.VisibleIndex).ToList();
            var nodes = AllNodes().Where(n => n.FilterVisible && n.Visible).ToList();
            DevExpress.Export.GridExporter.Write(path, format, cols.Select(c => c.Caption).ToList(),
                nodes.Select(n => cols.Select(c => GetNodeValue(n, c)).ToList()).ToList(),
                nodes.Select(n => cols.Select((c, i) => (i == 0 ? new string(' ', n.Level * 2) : "") + GetNodeDisplayText(n, c)).ToList()).ToList());
        }
        /// <summary>
        /// Print preview here passes plain text to GridExporter.ShowText: one line per visible
        /// node, indented two spaces per level. DevExpress instead builds a printable document
        /// through its printing library.
        /// </summary>
        public void ShowPrintPreview() => DevExpress.Export.GridExporter.ShowText(string.Join(Environment.NewLine,
            AllNodes().Where(n => n.FilterVisible && n.Visible).Select(n => new string(' ', n.Level * 2) + NodeText(n))));

        // ---- showing ----
        string NodeText(TreeListNode n) => string.Join("  ", Columns.Cast<TreeListColumn>().Where(c => c.Visible).OrderBy(c => c == HierarchyColumn ? -1 : c.VisibleIndex).Select(c => GetNodeDisplayText(n, c)));

        bool refreshPending;
        /// <summary>Shows the nodes once the current burst of changes is over.</summary>
        void ScheduleRefresh()
        {
            if (refreshPending) return;
            refreshPending = true;
            if (IsHandleCreated) BeginInvoke((Action)(() => { if (refreshPending) RefreshShown(); }));
        }
        protected override void OnHandleCreated(EventArgs e) { base.OnHandleCreated(e); if (refreshPending) RefreshShown(); }

        internal void RefreshShown()
        {
            refreshPending = false;
            if (updateLock > 0 || syncing > 0 || IsDisposed) return;
            syncing++;
            try
            {
                view.BeginUpdate();
                view.Nodes.Clear();
                view.CheckBoxes = OptionsView.ShowCheckBoxes;
                findBox.Visible = findShown || OptionsFind.AlwaysVisible;
                foreach (var n in Nodes) AddShown(view.Nodes, n);
                if (focused?.shown != null) view.SelectedNode = focused.shown;
                view.EndUpdate();
            }
            finally { syncing--; }
        }

        void AddShown(TreeNodeCollection target, TreeListNode n)
        {
            n.shown = null;
            if (!n.Visible || !n.FilterVisible) return;
            var tn = new TreeNode(NodeText(n)) { Tag = n, Checked = n.Checked };
            if (NodeCellStyle != null)
            {
                // NodeCellStyle is raised once per node, only for the first visible column, and
                // the result colours the whole row. DevExpress raises it for every cell and styles
                // each cell on its own.
                var first = Columns.Cast<TreeListColumn>().Where(c => c.Visible).OrderBy(c => c.VisibleIndex).FirstOrDefault();
                var a = new AppearanceObject();
                if (first != null) a.Assign(first.AppearanceCell);
                NodeCellStyle(this, new GetCustomNodeCellStyleEventArgs(n, first, a));
                if (!a.BackColor.IsEmpty) tn.BackColor = a.BackColor;
                if (!a.ForeColor.IsEmpty) tn.ForeColor = a.ForeColor;
                if (DevExpress.XtraGrid.GridControl.FontOf(a) != null) tn.NodeFont = a.Font;
            }
            n.shown = tn;
            target.Add(tn);
            foreach (var c in n.Nodes) AddShown(tn.Nodes, c);
            if (n.Expanded) tn.Expand();
        }

        /// <summary>Mouse arguments of the inner tree view, moved into the tree list's coordinates.</summary>
        DXMouseEventArgs ToControl(MouseEventArgs e) => new DXMouseEventArgs(e.Button, e.Clicks, e.X + view.Left, e.Y + view.Top, e.Delta);

        void HookView()
        {
            view.AfterSelect += (s, e) => { if (syncing == 0) { syncing++; try { SetFocusedNode(e.Node?.Tag as TreeListNode); } finally { syncing--; } } };
            view.BeforeExpand += (s, e) => { if (syncing == 0 && e.Node.Tag is TreeListNode n && !RaiseBeforeExpand(n)) e.Cancel = true; };
            view.BeforeCollapse += (s, e) => { if (syncing == 0 && e.Node.Tag is TreeListNode n && !RaiseBeforeCollapse(n)) e.Cancel = true; };
            view.AfterExpand += (s, e) => { if (syncing == 0 && e.Node.Tag is TreeListNode n) { n.SetExpanded(true); AfterExpand?.Invoke(this, new NodeEventArgs(n)); } };
            view.AfterCollapse += (s, e) => { if (syncing == 0 && e.Node.Tag is TreeListNode n) { n.SetExpanded(false); AfterCollapse?.Invoke(this, new NodeEventArgs(n)); } };
            view.AfterCheck += (s, e) =>
            {
                if (syncing > 0 || !(e.Node.Tag is TreeListNode n)) return;
                syncing++;
                try { n.Checked = e.Node.Checked; } finally { syncing--; }
                RefreshShown();
            };
            view.NodeMouseClick += (s, e) => { if (e.Button == MouseButtons.Right) view.SelectedNode = e.Node; };
            view.MouseDown += (s, e) =>
            {
                OnMouseDown(ToControl(e));
                if (e.Button != MouseButtons.Right || !OptionsMenu.EnableNodeMenu && !OptionsMenu.EnableColumnMenu) return;
                var hit = CalcHitInfo(ToControl(e).Location);
                var menu = new DevExpress.XtraTreeList.Menu.TreeListMenu(this) { MenuType = hit.Node != null ? DevExpress.XtraTreeList.Menu.TreeListMenuType.Node : DevExpress.XtraTreeList.Menu.TreeListMenuType.User };
                var args = new PopupMenuShowingEventArgs(menu, hit, e.Location);
                PopupMenuShowing?.Invoke(this, args);
                if (args.Allow && args.Menu != null && args.Menu.Items.Count > 0) args.Menu.ShowPopup(view, e.Location);
            };
            view.MouseUp += (s, e) => OnMouseUp(ToControl(e));
            view.MouseMove += (s, e) => OnMouseMove(ToControl(e));
            view.Click += (s, e) => OnClick(e is MouseEventArgs m ? ToControl(m) : e);
            view.DoubleClick += (s, e) => OnDoubleClick(e is MouseEventArgs m ? ToControl(m) : e);
            view.MouseDoubleClick += (s, e) => OnMouseDoubleClick(ToControl(e));
            view.KeyDown += (s, e) => OnKeyDown(e);
            view.KeyUp += (s, e) => OnKeyUp(e);
            view.KeyPress += (s, e) => OnKeyPress(e);
            view.Enter += (s, e) => OnEnter(e);
            view.Leave += (s, e) => OnLeave(e);
        }
    }

    public class TreeListMultiSelection : IEnumerable<TreeListNode>, IEnumerable
    {
        readonly List<TreeListNode> items = new List<TreeListNode>();
        readonly TreeList owner;
        internal TreeListMultiSelection(TreeList owner) { this.owner = owner; }
        public int Count => items.Count;
        public TreeListNode this[int index] => items[index];
        public void Add(TreeListNode node) { if (node != null && !items.Contains(node)) { items.Add(node); owner.RaiseSelectionChanged(); } }
        public void Remove(TreeListNode node) { if (items.Remove(node)) owner.RaiseSelectionChanged(); }
        public bool Contains(TreeListNode node) => items.Contains(node);
        public void Clear() => items.Clear();
        internal void ClearInternal() => items.Clear();
        public void Set(TreeListNode node) { items.Clear(); Add(node); }
        public IEnumerator<TreeListNode> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }
}
