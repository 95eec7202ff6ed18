// Stands in for DevExpress.XtraEditors list controls (ListBoxControl, CheckedListBoxControl, ImageListBoxControl) on the WinForms ListBox / CheckedListBox.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors.Controls
{
    public class ListBoxItem
    {
        public ListBoxItem() { }
        public ListBoxItem(object value) { Value = value; }
        public ListBoxItem(object value, string description) : this(value) { Description = description; }
        public object Value { get; set; }
        public string Description { get; set; }
        public object Tag { get; set; }
        public override string ToString() => Description ?? Convert.ToString(Value);
    }

    public class ImageListBoxItem : ListBoxItem
    {
        public ImageListBoxItem() { }
        public ImageListBoxItem(object value, int imageIndex) : base(value) { ImageIndex = imageIndex; }
        public ImageListBoxItem(object value, string description, int imageIndex) : base(value, description) { ImageIndex = imageIndex; }
        public int ImageIndex { get; set; } = -1;
        public ImageCollectionImageOptions ImageOptions { get; } = new ImageCollectionImageOptions();
    }

    public class CheckedListBoxItem : ListBoxItem
    {
        public CheckedListBoxItem() { }
        public CheckedListBoxItem(object value) : base(value) { }
        public CheckedListBoxItem(object value, bool isChecked) : base(value) { CheckState = isChecked ? CheckState.Checked : CheckState.Unchecked; }
        public CheckedListBoxItem(object value, CheckState checkState) : base(value) { CheckState = checkState; }
        public CheckedListBoxItem(object value, string description) : base(value, description) { }
        public CheckedListBoxItem(object value, string description, CheckState checkState) : base(value, description) { CheckState = checkState; }
        public CheckedListBoxItem(object value, string description, CheckState checkState, bool enabled) : this(value, description, checkState) { Enabled = enabled; }
        public CheckState CheckState { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Checked { get => CheckState == CheckState.Checked; set => CheckState = value ? CheckState.Checked : CheckState.Unchecked; }
    }

    public class ListBoxDrawItemEventArgs : EventArgs
    {
        public ListBoxDrawItemEventArgs(System.Drawing.Graphics g, AppearanceObject appearance, System.Drawing.Rectangle bounds, object item, int index, DrawItemState state)
        { Graphics = g; Appearance = appearance; Bounds = bounds; Item = item; Index = index; State = state; }
        public System.Drawing.Graphics Graphics { get; }
        public Utils.Drawing.GraphicsCache Cache => new Utils.Drawing.GraphicsCache(Graphics);
        public AppearanceObject Appearance { get; }
        public System.Drawing.Rectangle Bounds { get; }
        public object Item { get; }
        public int Index { get; }
        public DrawItemState State { get; }
        public bool Handled { get; set; }

        internal DrawItemEventArgs Source;
        internal string Text = "";
        internal bool RightToLeft, Drawn;
        /// <summary>Paints the item's background (the selection colour when selected).</summary>
        public void DrawItemBackground() { Source?.DrawBackground(); }
        /// <summary>Paints the item as the list would: background, text, focus frame.</summary>
        public void DefaultDraw()
        {
            if (Source == null) return;
            Source.DrawBackground();
            var flags = TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | (RightToLeft ? TextFormatFlags.Right | TextFormatFlags.RightToLeft : TextFormatFlags.Left);
            TextRenderer.DrawText(Graphics, Text, Source.Font, Bounds, Source.ForeColor, flags);
            Source.DrawFocusRectangle();
            Drawn = true;
        }
    }
    public delegate void ListBoxDrawItemEventHandler(object sender, ListBoxDrawItemEventArgs e);
}

namespace DevExpress.XtraEditors
{
    public class BaseListBoxControl : ListBox, ISupportInitialize
    {
        public BaseListBoxControl() { DrawMode = DrawMode.Normal; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new LookAndFeel.UserLookAndFeel();
        public new BorderStyles BorderStyle { get; set; }
        public bool HotTrackItems { get; set; }
        public bool HighlightedItemStyle { get; set; }
        public int ItemCount => Items.Count;
        public bool AllowHtmlDraw { get; set; }
        private ListBoxDrawItemEventHandler drawItem;
        /// <summary>Handlers draw the items: the list turns owner-drawn while any is attached.</summary>
        public event ListBoxDrawItemEventHandler DrawItem
        {
            // Attaching a handler switches the WinForms list to owner draw, and removing the last
            // one switches it back; DevExpress raises DrawItem without any draw mode to set.
            add { drawItem += value; DrawMode = DrawMode.OwnerDrawFixed; }
            remove { drawItem -= value; if (drawItem == null) DrawMode = DrawMode.Normal; }
        }
        public object GetItem(int index) => index >= 0 && index < Items.Count ? Items[index] : null;
        public string GetItemText(int index) => GetItemText(GetItem(index));
        public object GetItemValue(int index) { var i = GetItem(index); return i is ListBoxItem li ? li.Value : i; }
        public void BeginInit() { }
        public void EndInit() { if (Appearance.Options.UseFont) Font = Appearance.Font; }
        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            // Handlers get the item's painted appearance, its fore colour filled in (the selected text colour when selected).
            var appearance = new AppearanceObject(Appearance);
            if (appearance.ForeColor.IsEmpty) appearance.ForeColor = e.ForeColor;
            var args = new ListBoxDrawItemEventArgs(e.Graphics, appearance, e.Bounds, GetItem(e.Index), e.Index, e.State)
            { Source = e, Text = GetItemText(e.Index), RightToLeft = RightToLeft == RightToLeft.Yes };
            drawItem?.Invoke(this, args);
            if (!args.Handled && !args.Drawn && e.Index >= 0) args.DefaultDraw();
            base.OnDrawItem(e);
        }
    }

    public class ListBoxControl : BaseListBoxControl { }
    public class ImageListBoxControl : BaseListBoxControl { public object ImageList { get; set; } }

    public class CheckedListBoxControl : CheckedListBox, ISupportInitialize
    {
        public new event Controls.ItemCheckEventHandler ItemCheck;
        public event ItemCheckingEventHandler ItemChecking;
        /// <summary>
        /// DrawItem is declared but never raised in this stub, unlike DevExpress, which raises it
        /// for each item it paints.
        /// </summary>
        public event ListBoxDrawItemEventHandler DrawItem;
        private int syncing;
        public CheckedListBoxControl() { CheckOnClick = true; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public new BorderStyles BorderStyle { get; set; }
        public bool HotTrackItems { get; set; }
        public int ItemCount => Items.Count;
        public new CheckedListItems Items => new CheckedListItems(this);
        internal ObjectCollection BaseItems => base.Items;

        public object GetItem(int index) => index >= 0 && index < base.Items.Count ? base.Items[index] : null;
        public void CheckAll() { for (int i = 0; i < base.Items.Count; i++) SetItemChecked(i, true); }
        public object GetItemValue(int index) { var i = base.Items[index]; return i is ListBoxItem li ? li.Value : i; }
        public string GetItemText(int index) => GetItemText(base.Items[index]);
        public void BeginInit() { }
        public void EndInit() { }

        protected override void OnItemCheck(System.Windows.Forms.ItemCheckEventArgs e)
        {
            base.OnItemCheck(e);
            if (syncing > 0) return;
            var checking = new ItemCheckingEventArgs(e.Index, e.NewValue, e.CurrentValue);
            ItemChecking?.Invoke(this, checking);
            if (checking.Cancel) { e.NewValue = e.CurrentValue; return; }
            if (base.Items[e.Index] is CheckedListBoxItem item) item.CheckState = e.NewValue;
            var index = e.Index; var state = e.NewValue;
            Action raise = () => ItemCheck?.Invoke(this, new Controls.ItemCheckEventArgs(index, state));
            // A click's ItemCheck is posted to run after the click when the handle exists, and one
            // set in code runs at the end of SetItemCheckState; DevExpress raises ItemCheck as
            // soon as the state has changed.
            if (settingInCode > 0) checkSetInCode = raise; else BeginInvokeOrRun(raise);
        }
        private void BeginInvokeOrRun(Action a) { if (IsHandleCreated) BeginInvoke(a); else a(); }

        // A state set in code raises ItemCheck within the call, once the state is in, so the caller's guards around it hold
        // (a click's ItemCheck waits for the click to be done).
        private int settingInCode;
        private Action checkSetInCode;
        public new void SetItemCheckState(int index, CheckState value)
        {
            settingInCode++;
            try { base.SetItemCheckState(index, value); } finally { settingInCode--; }
            var raise = checkSetInCode; checkSetInCode = null; raise?.Invoke();
        }
        public new void SetItemChecked(int index, bool value) => SetItemCheckState(index, value ? CheckState.Checked : CheckState.Unchecked);

        internal void SyncCheck(int index)
        {
            if (base.Items[index] is CheckedListBoxItem item) { syncing++; try { SetItemCheckState(index, item.CheckState); } finally { syncing--; } }
        }
    }

    public class CheckedListItems : IEnumerable
    {
        private readonly CheckedListBoxControl owner;
        internal CheckedListItems(CheckedListBoxControl owner) { this.owner = owner; }
        public int Count => owner.BaseItems.Count;
        public object this[int index] { get => owner.BaseItems[index]; set => owner.BaseItems[index] = value; }
        public int Add(object item) { int i = owner.BaseItems.Add(item); owner.SyncCheck(i); return i; }
        public int Add(object value, bool isChecked) => Add(new CheckedListBoxItem(value, isChecked));
        public int Add(object value, CheckState state) => Add(new CheckedListBoxItem(value, state));
        public int Add(object value, string description) => Add(new CheckedListBoxItem(value, description));
        public int Add(object value, string description, CheckState state, bool enabled) => Add(new CheckedListBoxItem(value, description, state, enabled));
        public void AddRange(object[] items) { foreach (var i in items) Add(i); }
        public void AddRange(CheckedListBoxItem[] items) { foreach (var i in items) Add(i); }
        public void Insert(int index, object item) { owner.BaseItems.Insert(index, item); owner.SyncCheck(index); }
        public void Remove(object item) => owner.BaseItems.Remove(item);
        public void RemoveAt(int index) => owner.BaseItems.RemoveAt(index);
        public void Clear() => owner.BaseItems.Clear();
        public bool Contains(object item) => owner.BaseItems.Contains(item);
        public int IndexOf(object item) => owner.BaseItems.IndexOf(item);
        public void BeginUpdate() => owner.BeginUpdate();
        public void EndUpdate() => owner.EndUpdate();
        /// <summary>
        /// Yields the checked CheckedListBoxItem objects themselves, and skips plain items even
        /// when checked, unlike DevExpress, which returns the checked items' values.
        /// </summary>
        public IEnumerable<CheckedListBoxItem> GetCheckedValues() => owner.BaseItems.OfType<CheckedListBoxItem>().Where(i => i.Checked);
        public IEnumerator GetEnumerator() => owner.BaseItems.GetEnumerator();
    }
}
