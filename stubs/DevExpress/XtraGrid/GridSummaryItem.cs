// Stands in for DevExpress DevExpress.XtraGrid: total and group summary items computed over a view's rows.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using DevExpress.Data;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.XtraGrid
{
    public class GridSummaryItem
    {
        string fieldName;
        internal GridColumn owner;
        internal ColumnView view;

        public GridSummaryItem() { }
        public GridSummaryItem(SummaryItemType summaryType, string fieldName, string displayFormat)
        { SummaryType = summaryType; this.fieldName = fieldName; DisplayFormat = displayFormat; }

        public SummaryItemType SummaryType { get; set; } = SummaryItemType.None;
        public string FieldName { get => string.IsNullOrEmpty(fieldName) ? owner?.FieldName ?? "" : fieldName; set => fieldName = value; }
        public string DisplayFormat { get; set; } = "";
        public object Tag { get; set; }
        public SummaryMode Mode { get; set; }

        /// <summary>The summary over the view's current (filtered) rows.</summary>
        public object SummaryValue
        {
            get
            {
                var v = view ?? owner?.View;
                // Mode is not read here, so the value covers all row handles in every mode, while
                // DevExpress computes a Selection-mode summary over the selected rows only.
                return v == null || SummaryType == SummaryItemType.None ? null : v.CalcSummary(this, v.AllRowHandles, true);
            }
        }


        public string GetDisplayText(object value, bool isExport = false)
        {
            if (string.IsNullOrEmpty(DisplayFormat)) return Convert.ToString(value);
            string f = DisplayFormat.Contains("{") ? DisplayFormat : "{0:" + DisplayFormat + "}";
            try { return string.Format(f, value); } catch (FormatException) { return Convert.ToString(value); }
        }
    }

    public enum SummaryMode { AllRows, Selection, Mixed }
    public enum ColumnFilterMode { Value, DisplayText }
    public enum ColumnSortMode { Default, Value, DisplayText, Custom }

    public class GridColumnSummaryItem : GridSummaryItem
    {
        public GridColumnSummaryItem() { }
        public GridColumnSummaryItem(SummaryItemType summaryType) { SummaryType = summaryType; }
        public GridColumnSummaryItem(SummaryItemType summaryType, string fieldName, string displayFormat) : base(summaryType, fieldName, displayFormat) { }
        public GridColumnSummaryItem(SummaryItemType summaryType, string fieldName, string displayFormat, object tag) : base(summaryType, fieldName, displayFormat) { Tag = tag; }
    }

    public class GridGroupSummaryItem : GridSummaryItem
    {
        public GridGroupSummaryItem() { }
        public GridGroupSummaryItem(SummaryItemType summaryType, string fieldName, GridColumn showInGroupColumnFooter, string displayFormat)
            : base(summaryType, fieldName, displayFormat) { ShowInGroupColumnFooter = showInGroupColumnFooter; }
        public GridGroupSummaryItem(SummaryItemType summaryType, string fieldName, GridColumn showInGroupColumnFooter)
            : this(summaryType, fieldName, showInGroupColumnFooter, "") { }
        public GridColumn ShowInGroupColumnFooter { get; set; }
    }

    public class GridSummaryItemCollection : CollectionBase
    {
        internal ColumnView view;
        public GridSummaryItemCollection() { }
        internal GridSummaryItemCollection(ColumnView view) { this.view = view; }
        public GridSummaryItem this[int index] => (GridSummaryItem)InnerList[index];
        public virtual GridSummaryItem Add(GridSummaryItem item) { item.view = view; InnerList.Add(item); view?.LayoutChanged(); RaiseChanged(CollectionChangeAction.Add, item); return item; }
        public void AddRange(GridSummaryItem[] items) { foreach (var i in items) Add(i); }
        public void Remove(GridSummaryItem item) { if (!InnerList.Contains(item)) return; InnerList.Remove(item); RaiseChanged(CollectionChangeAction.Remove, item); }
        /// <summary>Raised when an item is added or removed, or the collection is cleared.</summary>
        public event CollectionChangeEventHandler CollectionChanged;
        protected void RaiseChanged(CollectionChangeAction action, object item) => CollectionChanged?.Invoke(this, new CollectionChangeEventArgs(action, item));
        protected override void OnRemoveComplete(int index, object value) => RaiseChanged(CollectionChangeAction.Remove, value);
        protected override void OnClearComplete() => RaiseChanged(CollectionChangeAction.Refresh, null);
        public bool Contains(GridSummaryItem item) => InnerList.Contains(item);
        public int IndexOf(GridSummaryItem item) => InnerList.IndexOf(item);
    }

    public class GridColumnSummaryItemCollection : GridSummaryItemCollection
    {
        readonly GridColumn column;
        public GridColumnSummaryItemCollection(GridColumn column) { this.column = column; }
        public new GridColumnSummaryItem this[int index] => (GridColumnSummaryItem)InnerList[index];
        public override GridSummaryItem Add(GridSummaryItem item) { item.owner = column; InnerList.Add(item); column.View?.LayoutChanged(); RaiseChanged(CollectionChangeAction.Add, item); return item; }
        public GridColumnSummaryItem Add(SummaryItemType summaryType, string fieldName, string displayFormat) => (GridColumnSummaryItem)Add(new GridColumnSummaryItem(summaryType, fieldName, displayFormat));
        public GridColumnSummaryItem Add(SummaryItemType summaryType, string fieldName) => Add(summaryType, fieldName, "");
        public GridColumnSummaryItem Add(SummaryItemType summaryType) => Add(summaryType, column.FieldName, "");
        public void AddRange(GridColumnSummaryItem[] items) { foreach (var i in items) Add(i); }
    }

    public class GridGroupSummaryItemCollection : GridSummaryItemCollection
    {
        internal GridGroupSummaryItemCollection(ColumnView view) : base(view) { }
        public new GridGroupSummaryItem this[int index] => (GridGroupSummaryItem)InnerList[index];
        public GridGroupSummaryItem Add(SummaryItemType summaryType, string fieldName, GridColumn showInGroupColumnFooter, string displayFormat) =>
            (GridGroupSummaryItem)Add(new GridGroupSummaryItem(summaryType, fieldName, showInGroupColumnFooter, displayFormat));
        public GridGroupSummaryItem Add(SummaryItemType summaryType, string fieldName, GridColumn showInGroupColumnFooter) => Add(summaryType, fieldName, showInGroupColumnFooter, "");
    }
}
