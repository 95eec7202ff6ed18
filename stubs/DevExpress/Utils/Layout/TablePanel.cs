// Stands in for DevExpress.Utils.Layout.TablePanel: a WinForms TableLayoutPanel whose row/column definitions become row/column styles.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Forms;

namespace DevExpress.Utils.Layout
{
    public enum TablePanelEntityStyle { Absolute, Relative, AutoSize }

    public abstract class TablePanelEntity
    {
        private TablePanelEntityStyle style;
        private float size;
        protected TablePanelEntity() : this(TablePanelEntityStyle.Relative, 1) { }
        protected TablePanelEntity(TablePanelEntityStyle style, float size) { this.style = style; this.size = size; }
        internal Action Changed;
        public TablePanelEntityStyle Style { get => style; set { style = value; Changed?.Invoke(); } }
        protected float SizeValue { get => size; set { size = value; Changed?.Invoke(); } }
        /// <summary>
        /// Unlike Style and size, setting Visible raises no Changed here, so the row and column
        /// styles keep their old size until another change resyncs them; DevExpress relayouts at
        /// once.
        /// </summary>
        public bool Visible { get; set; } = true;
        internal SizeType SizeType => style == TablePanelEntityStyle.Absolute ? SizeType.Absolute : style == TablePanelEntityStyle.AutoSize ? SizeType.AutoSize : SizeType.Percent;
        internal float Value => Visible ? size : 0;
    }

    public class TablePanelRow : TablePanelEntity
    {
        public TablePanelRow() { }
        public TablePanelRow(TablePanelEntityStyle style, float height) : base(style, height) { }
        public float Height { get => SizeValue; set => SizeValue = value; }
    }

    public class TablePanelColumn : TablePanelEntity
    {
        public TablePanelColumn() { }
        public TablePanelColumn(TablePanelEntityStyle style, float width) : base(style, width) { }
        public float Width { get => SizeValue; set => SizeValue = value; }
    }

    public class TablePanelEntityCollection<T> : Collection<T> where T : TablePanelEntity
    {
        private readonly Action sync;
        internal TablePanelEntityCollection(Action sync) { this.sync = sync; }
        public void AddRange(T[] items) { foreach (var i in items) Add(i); }
        protected override void InsertItem(int index, T item) { base.InsertItem(index, item); item.Changed = sync; sync(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); sync(); }
        protected override void ClearItems() { base.ClearItems(); sync(); }
        protected override void SetItem(int index, T item) { base.SetItem(index, item); item.Changed = sync; sync(); }
    }

    public class TablePanel : TableLayoutPanel, ISupportInitialize
    {
        public TablePanel()
        {
            Rows = new TablePanelEntityCollection<TablePanelRow>(Sync);
            Columns = new TablePanelEntityCollection<TablePanelColumn>(Sync);
        }
        public TablePanelEntityCollection<TablePanelRow> Rows { get; }
        public TablePanelEntityCollection<TablePanelColumn> Columns { get; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public void BeginInit() { }
        public void EndInit()
        {
            // This stub copies the appearance's back color only in EndInit, so later appearance
            // changes are not shown; DevExpress applies appearance changes when they are made.
            if (Appearance.Options.UseBackColor && !Appearance.BackColor.IsEmpty) BackColor = Appearance.BackColor;
        }

        private void Sync()
        {
            RowStyles.Clear(); ColumnStyles.Clear();
            foreach (var r in Rows) RowStyles.Add(new RowStyle(r.SizeType, r.Value));
            foreach (var c in Columns) ColumnStyles.Add(new ColumnStyle(c.SizeType, c.Value));
            RowCount = Math.Max(1, Rows.Count); ColumnCount = Math.Max(1, Columns.Count);
        }
    }
}
