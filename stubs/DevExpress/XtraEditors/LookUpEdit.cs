// Stands in for DevExpress.XtraEditors.LookUpEdit and its repository item: a value picked from the rows of a data source by ValueMember, shown by DisplayMember.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Forms;
using DevExpress.Data.Filtering;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors.Controls
{
    public class LookUpColumnInfo
    {
        public LookUpColumnInfo() { }
        public LookUpColumnInfo(string fieldName) { FieldName = fieldName; }
        public LookUpColumnInfo(string fieldName, string caption) : this(fieldName) { Caption = caption; }
        public LookUpColumnInfo(string fieldName, int width) : this(fieldName) { Width = width; }
        public LookUpColumnInfo(string fieldName, string caption, int width) : this(fieldName, caption) { Width = width; }
        public LookUpColumnInfo(string fieldName, string caption, int width, FormatType formatType, string formatString, bool visible, HorzAlignment alignment)
            : this(fieldName, caption, width) { FormatType = formatType; FormatString = formatString; Visible = visible; Alignment = alignment; }
        public string FieldName { get; set; } = "";
        public string Caption { get; set; } = "";
        public int Width { get; set; } = 20;
        public bool Visible { get; set; } = true;
        public FormatType FormatType { get; set; }
        public string FormatString { get; set; } = "";
        public HorzAlignment Alignment { get; set; }
        public DevExpress.Data.ColumnSortOrder SortOrder { get; set; }
    }


    public class LookUpColumnInfoCollection : Collection<LookUpColumnInfo>
    {
        public void AddRange(LookUpColumnInfo[] columns) { foreach (var c in columns) Add(c); }
        public LookUpColumnInfo this[string fieldName] { get { foreach (var c in this) if (c.FieldName == fieldName) return c; return null; } }
        public int VisibleCount { get { int n = 0; foreach (var c in this) if (c.Visible) n++; return n; } }
    }
}

namespace DevExpress.XtraEditors
{
    public enum PopupFilterMode { Default, StartsWith, Contains }
    public enum BestFitMode { None, BestFit, BestFitResizePopup }
}

namespace DevExpress.XtraEditors.Repository
{
    public class RepositoryItemLookUpEditBase : RepositoryItemPopupBase
    {
        private object dataSource;
        private string displayMember = "", valueMember = "";
        public object DataSource { get => dataSource; set { dataSource = value; OnPropertiesChanged(); } }
        public string DisplayMember { get => displayMember; set { displayMember = value ?? ""; OnPropertiesChanged(); } }
        public string ValueMember { get => valueMember; set { valueMember = value ?? ""; OnPropertiesChanged(); } }
        public int PopupWidth { get; set; }
        public int DropDownRows { get; set; } = 7;
        public PopupFilterMode PopupFilterMode { get; set; }
        public BestFitMode BestFitMode { get; set; }
        public SearchMode SearchMode { get; set; }
        public bool ShowFooter { get; set; } = true;
        public bool CaseSensitiveSearch { get; set; }
        public bool ImmediatePopup { get; set; }

        /// <summary>The rows of the data source (DataView rows for a table).</summary>
        public IList Rows => dataSource == null ? new object[0] : ListBindingHelper.GetList(dataSource, null) as IList ?? new object[0];

        internal static object FieldValue(object row, string member)
        {
            if (row == null) return null;
            if (string.IsNullOrEmpty(member)) return row;
            var prop = TypeDescriptor.GetProperties(row).Find(member, true);
            return prop?.GetValue(row);
        }

        public int GetDataSourceRowIndex(string fieldName, object value)
        {
            var rows = Rows;
            for (int i = 0; i < rows.Count; i++)
            {
                var v = FieldValue(rows[i], fieldName);
                if (Equals(v, value) || (v != null && value != null && !(value is DBNull) && Convert.ToString(v) == Convert.ToString(value))) return i;
            }
            return -1;
        }
        public object GetDataSourceRowByKeyValue(object keyValue) { int i = GetDataSourceRowIndex(ValueMember, keyValue); return i < 0 ? null : Rows[i]; }
        public object GetDataSourceRowByDisplayValue(object displayValue) { int i = GetDataSourceRowIndex(DisplayMember, displayValue); return i < 0 ? null : Rows[i]; }
        public void ForceInitialize() { }

        public override string GetDisplayText(FormatInfo format, object editValue)
        {
            if (editValue == null || editValue is DBNull) return NullText;
            var row = GetDataSourceRowByKeyValue(editValue);
            return row == null ? NullText : base.GetDisplayText(format, FieldValue(row, DisplayMember));
        }
    }

    public class RepositoryItemLookUpEdit : RepositoryItemLookUpEditBase
    {
        public RepositoryItemLookUpEdit() { NullText = "[EditValue is null]"; }
        public LookUpColumnInfoCollection Columns { get; } = new LookUpColumnInfoCollection();
        public bool ShowHeader { get; set; } = true;
        public void PopulateColumns()
        {
            Columns.Clear();
            var rows = Rows;
            var props = rows.Count > 0 ? TypeDescriptor.GetProperties(rows[0]) : ListBindingHelper.GetListItemProperties(DataSource);
            foreach (PropertyDescriptor p in props) Columns.Add(new LookUpColumnInfo(p.Name, p.DisplayName));
        }
        public override BaseEdit CreateEditor() => new LookUpEdit();
    }
}

namespace DevExpress.XtraEditors
{
    public class LookUpEditBase : PopupBaseEdit
    {
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemLookUpEditBase();
        public new RepositoryItemLookUpEditBase Properties => (RepositoryItemLookUpEditBase)base.Properties;

        protected override bool TryParseText(string text, out object value)
        {
            value = null;
            if (string.IsNullOrEmpty(text)) return true;
            var row = Properties.GetDataSourceRowByDisplayValue(text);
            if (row == null) return false;
            value = RepositoryItemLookUpEditBase.FieldValue(row, Properties.ValueMember);
            return true;
        }
        protected override void OnPropertiesChanged() { base.OnPropertiesChanged(); RefreshDisplay(); }
    }

    public class LookUpEdit : LookUpEditBase
    {
        public event PopupFilterEventHandler PopupFilter;
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemLookUpEdit();
        public new RepositoryItemLookUpEdit Properties => (RepositoryItemLookUpEdit)base.Properties;

        public int ItemIndex
        {
            get => Properties.GetDataSourceRowIndex(Properties.ValueMember, EditValue);
            set { var rows = Properties.Rows; EditValue = value >= 0 && value < rows.Count ? RepositoryItemLookUpEditBase.FieldValue(rows[value], Properties.ValueMember) : null; }
        }
        public object GetSelectedDataRow() => Properties.GetDataSourceRowByKeyValue(EditValue);

        protected override Control CreatePopupControl()
        {
            var filter = new PopupFilterEventArgs { SearchText = Text };
            PopupFilter?.Invoke(this, filter);
            // The popup lists the rows the handler's criteria keep; typed text (not the shown value's own text)
            // also narrows them by display text unless the handler suppressed that search.
            var rows = Properties.Rows;
            var current = Properties.GetDataSourceRowByKeyValue(EditValue);
            string typed = filter.SuppressSearchCriteria || string.IsNullOrEmpty(filter.SearchText) || filter.SearchText == Convert.ToString(RepositoryItemLookUpEditBase.FieldValue(current, Properties.DisplayMember)) ? null : filter.SearchText;
            var shown = new List<int>();
            for (int i = 0; i < rows.Count; i++)
            {
                var row = rows[i];
                if (filter.Criteria is CriteriaOperator op && !ReferenceEquals(op, null) && !CriteriaEvaluator.Fit(op, f => RepositoryItemLookUpEditBase.FieldValue(row, f))) continue;
                if (typed != null && Convert.ToString(RepositoryItemLookUpEditBase.FieldValue(row, Properties.DisplayMember)).IndexOf(typed, StringComparison.CurrentCultureIgnoreCase) < 0) continue;
                shown.Add(i);
            }
            // The popup is one ListBox of display texts: Columns, ShowHeader, ShowFooter and
            // BestFitMode are not used, unlike the DevExpress popup, which shows the columns.
            var list = new ListBox { IntegralHeight = false, RightToLeft = RightToLeft, Font = Font };
            foreach (var i in shown) list.Items.Add(Convert.ToString(RepositoryItemLookUpEditBase.FieldValue(rows[i], Properties.DisplayMember)));
            list.Height = Math.Max(1, Math.Min(shown.Count, Properties.DropDownRows)) * list.ItemHeight + 4;
            if (Properties.PopupWidth > 0) list.Width = Properties.PopupWidth;
            list.SelectedIndex = shown.IndexOf(ItemIndex);
            void pick() { if (list.SelectedIndex >= 0) { ItemIndex = shown[list.SelectedIndex]; ClosePopup(); } }
            list.Click += (s, e) => pick();
            list.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) pick(); };
            return list;
        }
    }
}
