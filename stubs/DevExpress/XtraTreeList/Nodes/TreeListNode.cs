// Stands in for DevExpress DevExpress.XtraTreeList.Nodes: tree list nodes and their collections.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using DevExpress.XtraTreeList.Columns;

namespace DevExpress.XtraTreeList.Nodes
{
    public class TreeListNode
    {
        internal object[] values;
        internal object dataRow;
        bool expanded, visible = true, isChecked;
        internal TreeNode shown;

        internal TreeListNode(TreeList treeList, TreeListNode parent, int id)
        {
            TreeList = treeList; ParentNode = parent; Id = id;
            Nodes = new TreeListNodes(treeList, this);
        }

        public TreeList TreeList { get; }
        public TreeListNode ParentNode { get; internal set; }
        public TreeListNode RootNode { get { var n = this; while (n.ParentNode != null) n = n.ParentNode; return n; } }
        public TreeListNodes Nodes { get; }
        public TreeListNodes Owner => ParentNode?.Nodes ?? TreeList.Nodes;
        public int Id { get; }
        public int Level => ParentNode == null ? 0 : ParentNode.Level + 1;
        public bool HasChildren => Nodes.Count > 0;
        public bool HasAsParent(TreeListNode node) { for (var p = ParentNode; p != null; p = p.ParentNode) if (p == node) return true; return false; }
        public object Tag { get; set; }
        public int ImageIndex { get; set; } = -1;
        public int SelectImageIndex { get; set; } = -1;
        public int StateImageIndex { get; set; } = -1;
        public bool Selected { get => TreeList.Selection.Contains(this); set { if (value) TreeList.Selection.Add(this); else TreeList.Selection.Remove(this); } }
        public bool Focused => TreeList.FocusedNode == this;
        public TreeListNode FirstNode => Nodes.FirstNode;
        public TreeListNode LastNode => Nodes.LastNode;

        public bool Expanded
        {
            get => expanded;
            set
            {
                if (expanded == value) return;
                if (value && !TreeList.RaiseBeforeExpand(this)) return;
                if (!value && !TreeList.RaiseBeforeCollapse(this)) return;
                expanded = value;
                TreeList.OnNodeExpandedChanged(this);
            }
        }
        internal void SetExpanded(bool value) => expanded = value;
        public bool Visible { get => visible; set { visible = value; TreeList.RefreshShown(); } }
        internal bool FilterVisible { get; set; } = true;
        public bool Checked { get => isChecked; set { if (isChecked == value) return; isChecked = value; TreeList.OnNodeChecked(this); } }
        /// <summary>
        /// This stub has only Checked and Unchecked: setting Indeterminate stores and reads back
        /// Unchecked, while DevExpress keeps an Indeterminate state.
        /// </summary>
        public CheckState CheckState { get => isChecked ? CheckState.Checked : CheckState.Unchecked; set => Checked = value == CheckState.Checked; }

        public object GetValue(TreeListColumn column) => TreeList.GetNodeValue(this, column);
        public object GetValue(string fieldName) => TreeList.GetNodeValue(this, fieldName);
        public object GetValue(int columnIndex) => columnIndex >= 0 && columnIndex < TreeList.Columns.Count ? GetValue(TreeList.Columns[columnIndex]) : null;
        public object GetValue(object column) => column is TreeListColumn c ? GetValue(c) : column is string s ? GetValue(s) : GetValue(Convert.ToInt32(column));
        public void SetValue(TreeListColumn column, object value) => TreeList.SetNodeValue(this, column, value);
        public void SetValue(string fieldName, object value) => TreeList.SetNodeValue(this, TreeList.Columns.ColumnByFieldName(fieldName), value, fieldName);
        public void SetValue(int columnIndex, object value) => SetValue(TreeList.Columns[columnIndex], value);
        public void SetValue(object column, object value) { if (column is TreeListColumn c) SetValue(c, value); else if (column is string s) SetValue(s, value); else SetValue(Convert.ToInt32(column), value); }
        public object this[object column] { get => GetValue(column); set => SetValue(column, value); }
        public string GetDisplayText(TreeListColumn column) => TreeList.GetNodeDisplayText(this, column);
        public string GetDisplayText(string fieldName) => GetDisplayText(TreeList.Columns.ColumnByFieldName(fieldName));
        public string GetDisplayText(int columnIndex) => GetDisplayText(TreeList.Columns[columnIndex]);

        public void ExpandAll() { Expanded = true; foreach (TreeListNode n in Nodes) n.ExpandAll(); }
        public void CollapseAll() { foreach (TreeListNode n in Nodes) n.CollapseAll(); Expanded = false; }
        public void Remove() => TreeList.DeleteNode(this);
    }

    public class TreeListNodes : IEnumerable<TreeListNode>, IEnumerable
    {
        readonly List<TreeListNode> items = new List<TreeListNode>();
        readonly TreeList treeList;
        internal TreeListNodes(TreeList treeList, TreeListNode parent) { this.treeList = treeList; ParentNode = parent; }
        public TreeListNode ParentNode { get; }
        public TreeList TreeList => treeList;
        public int Count => items.Count;
        public TreeListNode this[int index] => items[index];
        public TreeListNode FirstNode => items.Count > 0 ? items[0] : null;
        public TreeListNode LastNode => items.Count > 0 ? items[items.Count - 1] : null;
        public TreeListNode AutoFilterNode => treeList.AutoFilterNode;
        public int IndexOf(TreeListNode node) => items.IndexOf(node);
        public bool Contains(TreeListNode node) => items.Contains(node);
        public TreeListNode Add(object[] values) => treeList.AppendNode(values, ParentNode);
        public void Remove(TreeListNode node) => treeList.DeleteNode(node);
        public void Clear() { items.Clear(); if (ParentNode == null) treeList.OnNodesCleared(); else treeList.RefreshShown(); }
        internal void AddInternal(TreeListNode node) => items.Add(node);
        internal void RemoveInternal(TreeListNode node) => items.Remove(node);
        public IEnumerator<TreeListNode> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }
}
