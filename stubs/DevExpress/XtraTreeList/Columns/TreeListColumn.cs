// Stands in for DevExpress DevExpress.XtraTreeList.Columns: tree list columns and their collection.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.Utils;

namespace DevExpress.XtraTreeList.Columns
{
    public class TreeListColumn : Component
    {
        internal TreeList treeList;
        bool visible;
        int visibleIndex = -1;
        string caption;

        public TreeList TreeList => treeList;
        public string Name { get; set; } = "";
        public string FieldName { get; set; } = "";
        public string Caption { get => caption ?? FieldName; set => caption = value; }
        public string ToolTip { get; set; }
        public object Tag { get; set; }
        public int Width { get; set; } = 75;
        public int MinWidth { get; set; } = 20;
        public int AbsoluteIndex => treeList == null ? -1 : treeList.Columns.IndexOf(this);
        public FormatInfo Format { get; } = new FormatInfo();
        public DevExpress.XtraEditors.Repository.RepositoryItem ColumnEdit { get; set; }
        public AppearanceObject AppearanceCell { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();
        public TreeListOptionsColumn OptionsColumn { get; } = new TreeListOptionsColumn();
        public TreeListOptionsColumnFilter OptionsFilter { get; } = new TreeListOptionsColumnFilter();
        public DevExpress.XtraTreeList.Data.UnboundColumnType UnboundType { get; set; }
        /// <summary>The unbound column's value type; setting it makes the column unbound.</summary>
        public Type UnboundDataType
        {
            get => unboundDataType ?? (UnboundType == DevExpress.XtraTreeList.Data.UnboundColumnType.Bound ? typeof(void) : DevExpress.Data.UnboundTypes.ToType((DevExpress.Data.UnboundColumnType)Enum.Parse(typeof(DevExpress.Data.UnboundColumnType), UnboundType.ToString())));
            set
            {
                unboundDataType = value == typeof(void) ? null : value;
                UnboundType = unboundDataType == null ? DevExpress.XtraTreeList.Data.UnboundColumnType.Bound
                    : (DevExpress.XtraTreeList.Data.UnboundColumnType)Enum.Parse(typeof(DevExpress.XtraTreeList.Data.UnboundColumnType), DevExpress.Data.UnboundTypes.FromType(unboundDataType).ToString());
            }
        }
        Type unboundDataType;
        public string UnboundExpression { get; set; } = "";
        public DevExpress.XtraGrid.Columns.ColumnFilterMode FilterMode { get; set; }
        public DevExpress.Data.ColumnSortOrder SortOrder { get; set; }
        public int SortIndex { get; set; } = -1;
        public string GetCaption() => Caption;

        public bool Visible
        {
            get => visible;
            set { if (visible == value) return; if (treeList != null) treeList.Columns.SetVisible(this, value, -1); else { visible = value; visibleIndex = value ? 0 : -1; } }
        }
        public int VisibleIndex
        {
            get => visibleIndex;
            set { if (treeList != null) treeList.Columns.SetVisible(this, value >= 0, value); else { visibleIndex = value; visible = value >= 0; } }
        }
        internal void SetVisibleIndex(int i) { visibleIndex = i; visible = i >= 0; }
        public override string ToString() => Caption;
    }

    public class TreeListOptionsColumn
    {
        public bool AllowEdit { get; set; } = true;
        public bool ReadOnly { get; set; }
        public bool AllowFocus { get; set; } = true;
        public bool AllowSort { get; set; } = true;
        public bool AllowMove { get; set; } = true;
        public bool AllowSize { get; set; } = true;
        public bool ShowInCustomizationForm { get; set; } = true;
        public bool FixedWidth { get; set; }
        public DevExpress.Utils.DefaultBoolean Printable { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public bool AllowIncrementalSearch { get; set; } = true;
        public bool AllowMoveToCustomizationForm { get; set; } = true;
        public bool ShowInExpressionEditor { get; set; } = true;
    }

    public class TreeListOptionsColumnFilter
    {
        public bool AllowFilter { get; set; } = true;
        public bool AllowAutoFilter { get; set; } = true;
        /// <summary>How the auto filter row compares a column's text.</summary>
        public AutoFilterCondition AutoFilterCondition { get; set; }
    }

    public class TreeListColumnCollection : CollectionBase, IEnumerable<TreeListColumn>
    {
        readonly TreeList owner;
        internal TreeListColumnCollection(TreeList owner) { this.owner = owner; }
        /// <summary>
        /// Add and Remove work on InnerList, which skips CollectionBase's insert and remove hooks.
        /// So in this stub CollectionChanged fires only for changes made through the IList
        /// interface (List), while DevExpress raises it whenever columns are added or removed.
        /// </summary>
        public event CollectionChangeEventHandler CollectionChanged;
        protected override void OnInsertComplete(int index, object value) => CollectionChanged?.Invoke(this, new CollectionChangeEventArgs(CollectionChangeAction.Add, value));
        protected override void OnRemoveComplete(int index, object value) => CollectionChanged?.Invoke(this, new CollectionChangeEventArgs(CollectionChangeAction.Remove, value));
        public TreeListColumn this[int index] => (TreeListColumn)InnerList[index];
        public TreeListColumn this[string fieldName] => ColumnByFieldName(fieldName);
        public TreeListColumn Add() { var c = new TreeListColumn(); Add(c); return c; }
        public void Add(TreeListColumn column) { if (InnerList.Contains(column)) return; column.treeList = owner; InnerList.Add(column); if (column.Visible) SetVisible(column, true, column.VisibleIndex); owner.RefreshShown(); }
        public void AddRange(TreeListColumn[] columns) { foreach (var c in columns) Add(c); }
        public TreeListColumn AddField(string fieldName) { var c = new TreeListColumn { FieldName = fieldName }; Add(c); return c; }
        public TreeListColumn AddVisible(string fieldName, string caption = null) { var c = AddField(fieldName); if (caption != null) c.Caption = caption; c.Visible = true; return c; }
        public int IndexOf(TreeListColumn column) => InnerList.IndexOf(column);
        public bool Contains(TreeListColumn column) => InnerList.Contains(column);
        public void Remove(TreeListColumn column) { InnerList.Remove(column); owner.RefreshShown(); }
        public TreeListColumn ColumnByFieldName(string fieldName) => this.FirstOrDefault(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase));
        public TreeListColumn ColumnByName(string name) => this.FirstOrDefault(c => c.Name == name);

        internal void SetVisible(TreeListColumn column, bool visible, int index)
        {
            var vis = this.Where(c => c.VisibleIndex >= 0 && c != column).OrderBy(c => c.VisibleIndex).ToList();
            if (visible) { if (index < 0 || index > vis.Count) index = vis.Count; vis.Insert(index, column); }
            else column.SetVisibleIndex(-1);
            for (int i = 0; i < vis.Count; i++) vis[i].SetVisibleIndex(i);
            owner?.RefreshShown();
        }
        IEnumerator<TreeListColumn> IEnumerable<TreeListColumn>.GetEnumerator() { foreach (TreeListColumn c in InnerList) yield return c; }
    }
}

namespace DevExpress.XtraTreeList.Data
{
    public enum UnboundColumnType { Bound, Integer, Decimal, DateTime, String, Boolean, Object }
}
