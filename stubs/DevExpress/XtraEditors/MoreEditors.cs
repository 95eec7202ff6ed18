// Stands in for further DevExpress.XtraEditors editors: ImageComboBoxEdit, CheckedComboBoxEdit, MemoExEdit, GridLookUpEdit, SearchLookUpEdit,
// RadioGroup, PictureEdit, progress bars, TrackBarControl — each on the nearest WinForms control, keeping EditValue.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors.Controls
{
    public class ImageComboBoxItem
    {
        public ImageComboBoxItem() { }
        public ImageComboBoxItem(object value) { Value = value; }
        public ImageComboBoxItem(string description, object value) { Description = description; Value = value; }
        public ImageComboBoxItem(string description, int imageIndex) { Description = description; ImageIndex = imageIndex; Value = description; }
        public ImageComboBoxItem(string description, object value, int imageIndex) : this(description, value) { ImageIndex = imageIndex; }
        public string Description { get; set; } = "";
        public object Value { get; set; }
        public int ImageIndex { get; set; } = -1;
        public object Tag { get; set; }
        public override string ToString() => Description;
    }

    public class ImageComboBoxItemCollection : ComboBoxItemCollection
    {
        public void Add(string description, object value, int imageIndex) => Add(new ImageComboBoxItem(description, value, imageIndex));
        public void AddEnum(Type enumType) { foreach (var v in Enum.GetValues(enumType)) Add(new ImageComboBoxItem(v.ToString(), v)); }
        public void AddEnum<T>() => AddEnum(typeof(T));
        public ImageComboBoxItem GetItem(object value) => this.OfType<ImageComboBoxItem>().FirstOrDefault(i => Equals(i.Value, value) || (i.Value != null && value != null && Convert.ToString(i.Value) == Convert.ToString(value)));
    }

    public class RadioGroupItem
    {
        public RadioGroupItem() { }
        public RadioGroupItem(object value, string description) { Value = value; Description = description; }
        public RadioGroupItem(object value, string description, bool enabled) : this(value, description) { Enabled = enabled; }
        public object Value { get; set; }
        public string Description { get; set; } = "";
        public bool Enabled { get; set; } = true;
        public object Tag { get; set; }
    }

    public class RadioGroupItemCollection : Collection<RadioGroupItem>
    {
        public event EventHandler CollectionChanged;
        public void AddRange(RadioGroupItem[] items) { foreach (var i in items) Add(i); }
        public RadioGroupItem GetItemByValue(object value) { int i = GetItemIndexByValue(value); return i < 0 ? null : this[i]; }
        public int GetItemIndexByValue(object value) { for (int i = 0; i < Count; i++) if (Equals(this[i].Value, value)) return i; return -1; }
        protected override void InsertItem(int index, RadioGroupItem item) { base.InsertItem(index, item); CollectionChanged?.Invoke(this, EventArgs.Empty); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); CollectionChanged?.Invoke(this, EventArgs.Empty); }
        protected override void ClearItems() { base.ClearItems(); CollectionChanged?.Invoke(this, EventArgs.Empty); }
    }
}

namespace DevExpress.XtraEditors
{
    public enum RadioGroupItemsLayout { Default, Column, Flow }
    public enum RadioItemHorzAlignment { Default, Near, Center, Far }
    public enum SvgImageSizeMode { Clip, Stretch, Zoom, Squeeze, Default }
    public enum FindMode { Default, Always, FindClick }
    public enum HighlightStyle { Default, Skinned, Standard }
    public enum MessageBeepSound { Default, None, Asterisk, Beep, Exclamation, Hand, Question }
}

namespace DevExpress.XtraEditors.Repository
{
    public class RepositoryItemImageComboBox : RepositoryItemComboBox
    {
        public new ImageComboBoxItemCollection Items { get; } = new ImageComboBoxItemCollection();
        public object SmallImages { get; set; }
        public HorzAlignment GlyphAlignment { get; set; }
        public override string GetDisplayText(FormatInfo format, object editValue)
        {
            var item = Items.GetItem(editValue);
            return item != null ? item.Description : base.GetDisplayText(format, editValue);
        }
        public override BaseEdit CreateEditor() => new ImageComboBoxEdit();
    }

    public class RepositoryItemCheckedComboBoxEdit : RepositoryItemPopupBase
    {
        public CheckedListItemCollection Items { get; } = new CheckedListItemCollection();
        public char SeparatorChar { get; set; } = ',';
        public string SelectAllItemCaption { get; set; } = "(Select All)";
        public bool SelectAllItemVisible { get; set; } = true;
        /// <summary>
        /// DataSource, DisplayMember and ValueMember are only stored here, so Items is never filled
        /// from a data source, unlike DevExpress, which builds the items from it.
        /// </summary>
        public object DataSource { get; set; }
        public string DisplayMember { get; set; }
        public string ValueMember { get; set; }
        public bool ShowButtons { get; set; } = true;
        public object GetCheckedItems() => string.Join(SeparatorChar + " ", Items.Where(i => i.Checked).Select(i => Convert.ToString(i.Value)));
        public override BaseEdit CreateEditor() => new CheckedComboBoxEdit();
    }

    public class CheckedListItemCollection : Collection<CheckedListBoxItem>
    {
        // base.Add: an unqualified Add(item) picks Add(object) here, which called itself for ever.
        public void Add(object value) => base.Add(value as CheckedListBoxItem ?? new CheckedListBoxItem(value));
        public void Add(object value, bool isChecked) => base.Add(new CheckedListBoxItem(value, isChecked));
        public void Add(object value, string description) => base.Add(new CheckedListBoxItem(value, description));
        public void Add(object value, string description, CheckState state, bool enabled) => base.Add(new CheckedListBoxItem(value, description, state, enabled));
        public void AddRange(CheckedListBoxItem[] items) { foreach (var i in items) base.Add(i); }
        public System.Collections.Generic.List<object> GetCheckedValues() => this.Where(i => i.Checked).Select(i => i.Value).ToList();
        public void BeginUpdate() { }
        public void EndUpdate() { }
    }

    public class RepositoryItemMemoExEdit : RepositoryItemPopupBase
    {
        public bool ShowIcon { get; set; } = true;
        public bool WordWrap { get; set; } = true;
        public ScrollBars ScrollBars { get; set; } = ScrollBars.Vertical;
        public override BaseEdit CreateEditor() => new MemoExEdit();
    }

    public class RepositoryItemGridLookUpEditBase : RepositoryItemLookUpEditBase
    {
        /// <summary>The grid view shown in the popup (any view object the caller sets).</summary>
        public object PopupView { get; set; }
        public object View { get => PopupView; set => PopupView = value; }
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        public bool ShowClearButton { get; set; } = true;
        public bool AutoComplete { get; set; }
        public bool ImmediatePopup { get; set; }
    }
    public class RepositoryItemGridLookUpEdit : RepositoryItemGridLookUpEditBase { public override BaseEdit CreateEditor() => new GridLookUpEdit(); }
    public class RepositoryItemSearchLookUpEdit : RepositoryItemGridLookUpEditBase { public override BaseEdit CreateEditor() => new SearchLookUpEdit(); }

    public class RepositoryItemCollection : Collection<RepositoryItem>
    {
        public void AddRange(RepositoryItem[] items) { foreach (var i in items) Add(i); }
    }

    public class RepositoryItemRadioGroup : RepositoryItem
    {
        public RadioGroupItemCollection Items { get; } = new RadioGroupItemCollection();
        public int Columns { get; set; }
        public RadioGroupItemsLayout ItemsLayout { get; set; }
        public RadioItemHorzAlignment ItemHorzAlignment { get; set; }
        public object GlyphAlignment { get; set; }
        public override BaseEdit CreateEditor() => new RadioGroup();
        public override string GetDisplayText(FormatInfo format, object editValue) => Items.FirstOrDefault(i => Equals(i.Value, editValue))?.Description ?? "";
    }

    public class RepositoryItemPictureEdit : RepositoryItem
    {
        public PictureSizeMode SizeMode { get; set; }
        /// <summary>
        /// ShowMenu and the zoom and scroll settings are only stored in this stub: PictureEdit here
        /// shows no context menu, zoom or scroll bars.
        /// </summary>
        public bool ShowMenu { get; set; } = true;
        public DevExpress.Utils.DefaultBoolean ShowEditMenuItem { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public DevExpress.Utils.DefaultBoolean ShowZoomSubMenu { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public bool ShowCameraMenuItem { get; set; }
        public bool ShowScrollBars { get; set; }
        public DevExpress.Utils.DefaultBoolean AllowZoom { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public DevExpress.Utils.DefaultBoolean AllowScrollOnMouseWheel { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public bool AllowScrollViaMouseDrag { get; set; }
        public DevExpress.Utils.DefaultBoolean AllowAnimationOnValueChanged { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public int ZoomPercent { get; set; } = 100;
        public string NullText { get; set; } = "";
        public PictureStoreMode PictureStoreMode { get; set; }
        public ImageCollectionImageOptions InitialImageOptions { get; } = new ImageCollectionImageOptions();
        public override BaseEdit CreateEditor() => new PictureEdit();
    }

    public class RepositoryItemImageEdit : RepositoryItemPopupBase
    {
        public PictureSizeMode SizeMode { get; set; }
        public bool ShowMenu { get; set; } = true;
        public PictureStoreMode PictureStoreMode { get; set; }
        public ImageCollectionImageOptions Images { get; } = new ImageCollectionImageOptions();
    }

    public class RepositoryItemProgressBar : RepositoryItem
    {
        public int Minimum { get; set; }
        public int Maximum { get; set; } = 100;
        public int Step { get; set; } = 10;
        public bool ShowTitle { get; set; }
        public override BaseEdit CreateEditor() => new ProgressBarControl();
    }

    public class RepositoryItemMarqueeProgressBar : RepositoryItem
    {
        public int MarqueeAnimationSpeed { get; set; } = 100;
        public bool Stopped { get; set; }
        public bool ShowTitle { get; set; }
        public override BaseEdit CreateEditor() => new MarqueeProgressBarControl();
    }

    public class RepositoryItemTrackBar : RepositoryItem
    {
        public int Minimum { get; set; }
        public int Maximum { get; set; } = 10;
        public int SmallChange { get; set; } = 1;
        public int LargeChange { get; set; } = 5;
        /// <summary>
        /// ShowValueToolTip and ShowLabels are only stored; the WinForms TrackBar used here shows
        /// neither a value tip nor labels.
        /// </summary>
        public bool ShowValueToolTip { get; set; }
        public bool ShowLabels { get; set; }
        public TickStyle TickStyle { get; set; } = TickStyle.BottomRight;
        public override BaseEdit CreateEditor() => new TrackBarControl();
    }
}

namespace DevExpress.XtraEditors
{
    public class ImageComboBoxEdit : ComboBoxEdit
    {
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemImageComboBox();
        public new RepositoryItemImageComboBox Properties => (RepositoryItemImageComboBox)base.Properties;
        public new int SelectedIndex
        {
            get { var item = Properties.Items.GetItem(EditValue); return item == null ? -1 : Properties.Items.IndexOf(item); }
            set => EditValue = value >= 0 && value < Properties.Items.Count ? (Properties.Items[value] as ImageComboBoxItem)?.Value : null;
        }
        public new object SelectedItem { get => SelectedIndex < 0 ? null : Properties.Items[SelectedIndex]; set => EditValue = (value as ImageComboBoxItem)?.Value; }
        protected override bool TryParseText(string text, out object value)
        {
            var item = Properties.Items.OfType<ImageComboBoxItem>().FirstOrDefault(i => i.Description == text);
            value = item?.Value;
            return item != null || text.Length == 0;
        }
        protected override Control CreatePopupControl()
        {
            // SmallImages and each item's ImageIndex are not drawn: the popup lists descriptions
            // only, unlike DevExpress, which shows the images beside them.
            var list = new ListBox { IntegralHeight = false, RightToLeft = RightToLeft, Font = Font };
            foreach (var item in Properties.Items) list.Items.Add(item);
            list.Height = Math.Max(1, Math.Min(Properties.Items.Count, Properties.DropDownRows)) * list.ItemHeight + 4;
            list.Click += (s, e) => { if (list.SelectedIndex >= 0) { SelectedIndex = list.SelectedIndex; ClosePopup(); } };
            return list;
        }
    }

    public class CheckedComboBoxEdit : PopupBaseEdit
    {
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemCheckedComboBoxEdit();
        public new RepositoryItemCheckedComboBoxEdit Properties => (RepositoryItemCheckedComboBoxEdit)base.Properties;
        /// <summary>Checks the items whose values the text names, and writes the checked values back into EditValue.</summary>
        public void SetEditValue(object value) { EditValue = value; SyncChecks(); }
        public void CheckAll() { foreach (var i in Properties.Items) i.Checked = true; EditValue = Properties.GetCheckedItems(); }
        private void SyncChecks()
        {
            var parts = Convert.ToString(EditValue).Split(Properties.SeparatorChar).Select(s => s.Trim()).ToList();
            foreach (var i in Properties.Items) i.Checked = parts.Contains(Convert.ToString(i.Value));
        }
        protected override Control CreatePopupControl()
        {
            // The popup has no select-all item and no OK or Cancel buttons, whatever
            // SelectAllItemVisible and ShowButtons say, unlike DevExpress, which shows them by
            // default.
            var list = new CheckedListBox { CheckOnClick = true, IntegralHeight = false, RightToLeft = RightToLeft, Height = 150 };
            SyncChecks();
            foreach (var i in Properties.Items) list.Items.Add(i, i.Checked);
            list.ItemCheck += (s, e) => { ((CheckedListBoxItem)list.Items[e.Index]).CheckState = e.NewValue; BeginInvoke((Action)(() => EditValue = Properties.GetCheckedItems())); };
            return list;
        }
    }

    public class MemoExEdit : PopupBaseEdit
    {
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemMemoExEdit();
        public new RepositoryItemMemoExEdit Properties => (RepositoryItemMemoExEdit)base.Properties;
        protected override Control CreatePopupControl()
        {
            var memo = new TextBox { Multiline = true, ScrollBars = ScrollBars.Vertical, Size = new Size(Math.Max(Width, 200), 120), Text = Text, ReadOnly = Properties.ReadOnly };
            memo.Leave += (s, e) => Text = memo.Text;
            return memo;
        }
    }

    public class GridLookUpEditBase : LookUpEditBase
    {
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemGridLookUpEditBase();
        public new RepositoryItemGridLookUpEditBase Properties => (RepositoryItemGridLookUpEditBase)base.Properties;
        public object GetSelectedDataRow() => Properties.GetDataSourceRowByKeyValue(EditValue);
        protected override Control CreatePopupControl()
        {
            // PopupView is ignored and a plain DataGridView bound to DataSource is shown, unlike
            // DevExpress, which shows the grid view set in PopupView.
            var grid = new DataGridView { DataSource = Properties.DataSource, ReadOnly = true, AllowUserToAddRows = false, SelectionMode = DataGridViewSelectionMode.FullRowSelect, Size = Properties.PopupFormSize.IsEmpty ? new Size(Math.Max(Width, 300), 200) : Properties.PopupFormSize, RightToLeft = RightToLeft };
            grid.CellDoubleClick += (s, e) =>
            {
                if (e.RowIndex < 0) return;
                EditValue = RepositoryItemLookUpEditBase.FieldValue(grid.Rows[e.RowIndex].DataBoundItem, Properties.ValueMember);
                ClosePopup();
            };
            return grid;
        }
    }

    public class GridLookUpEdit : GridLookUpEditBase
    {
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemGridLookUpEdit();
        public new RepositoryItemGridLookUpEdit Properties => (RepositoryItemGridLookUpEdit)base.Properties;
    }

    public class SearchLookUpEdit : GridLookUpEditBase
    {
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemSearchLookUpEdit();
        /// <summary>
        /// No find panel is shown, so this works like GridLookUpEdit, unlike the DevExpress
        /// SearchLookUpEdit, whose popup has a search box.
        /// </summary>
        public new RepositoryItemSearchLookUpEdit Properties => (RepositoryItemSearchLookUpEdit)base.Properties;
    }

    public class RadioGroup : BaseEdit
    {
        private readonly FlowLayoutPanel panel = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true };
        private int lastIndex = -1;
        public event EventHandler SelectedIndexChanged;
        public RadioGroup() { Controls.Add(panel); Properties.Items.CollectionChanged += (s, e) => Rebuild(); Size = new Size(100, 96); }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemRadioGroup();
        public new RepositoryItemRadioGroup Properties => (RepositoryItemRadioGroup)base.Properties;
        public int SelectedIndex
        {
            get => Properties.Items.GetItemIndexByValue(EditValue);
            set => EditValue = value >= 0 && value < Properties.Items.Count ? Properties.Items[value].Value : null;
        }
        private void Rebuild()
        {
            panel.Controls.Clear();
            // Columns other than 1 are not laid out as that many columns here: the items only run
            // top-down or flow left to right, unlike DevExpress, which arranges them in the given
            // number of columns.
            panel.FlowDirection = Properties.Columns == 1 || Properties.ItemsLayout == RadioGroupItemsLayout.Column ? FlowDirection.TopDown : FlowDirection.LeftToRight;
            for (int i = 0; i < Properties.Items.Count; i++)
            {
                var item = Properties.Items[i];
                var rb = new RadioButton { Text = item.Description, Enabled = item.Enabled, AutoSize = true, Tag = item };
                rb.CheckedChanged += (s, e) => { if (rb.Checked && !DisplayUpdating) EditValue = item.Value; };
                Forward(rb);
                panel.Controls.Add(rb);
            }
            RefreshDisplay();
        }
        protected override void UpdateDisplayText(string text)
        {
            foreach (RadioButton rb in panel.Controls) rb.Checked = Equals(((RadioGroupItem)rb.Tag).Value, EditValue);
        }
        protected override void OnEditValueChanged()
        {
            base.OnEditValueChanged();
            int i = SelectedIndex;
            if (i != lastIndex) { lastIndex = i; SelectedIndexChanged?.Invoke(this, EventArgs.Empty); }
        }
        protected override void ApplyProperties() { base.ApplyProperties(); if (panel != null) foreach (Control c in panel.Controls) c.Enabled = !Properties.ReadOnly; }
    }

    /// <summary>Shows an image held in EditValue (an Image or image bytes).</summary>
    public class PictureEdit : BaseEdit
    {
        private readonly PictureBox box = new PictureBox { Dock = DockStyle.Fill };
        public PictureEdit() { Controls.Add(box); Forward(box); Size = new Size(100, 96); }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemPictureEdit();
        public new RepositoryItemPictureEdit Properties => (RepositoryItemPictureEdit)base.Properties;
        public Image Image { get => EditValue as Image ?? box.Image; set => EditValue = value; }
        public Utils.Svg.SvgImage SvgImage { get; set; }
        public int HorizontalScrollPosition { get; set; }
        public int VerticalScrollPosition { get; set; }
        public bool AllowHtmlTextInToolTip { get; set; }
        public void LoadImage() { using (var d = new OpenFileDialog { Filter = "Images|*.png;*.jpg;*.jpeg;*.bmp;*.gif|All|*.*" }) if (d.ShowDialog(FindForm()) == DialogResult.OK) Image = Image.FromFile(d.FileName); }
        /// <summary>
        /// Loads synchronously from a file path and ignores any failure, unlike DevExpress, which
        /// loads the image from the URL in the background.
        /// </summary>
        public void LoadAsync(string url) { try { EditValue = Image.FromFile(url); } catch (Exception) { } }
        protected override void UpdateDisplayText(string text)
        {
            if (EditValue is Image img) box.Image = img;
            else if (EditValue is byte[] bytes && bytes.Length > 0) { try { box.Image = Image.FromStream(new MemoryStream(bytes)); } catch (ArgumentException) { box.Image = null; } }
            else box.Image = EditValue == null || EditValue is DBNull ? Properties.InitialImageOptions.Image : null;
        }
        protected override void ApplyProperties()
        {
            base.ApplyProperties();
            var m = Properties.SizeMode;
            // Squeeze maps to Zoom, so small images are scaled up as well, unlike DevExpress
            // Squeeze, which keeps an image that fits at full size.
            box.SizeMode = m == PictureSizeMode.Stretch ? PictureBoxSizeMode.StretchImage : m == PictureSizeMode.Zoom || m == PictureSizeMode.Squeeze ? PictureBoxSizeMode.Zoom : PictureBoxSizeMode.Normal;
            if (Properties.Appearance.Options.UseBackColor && !Properties.Appearance.BackColor.IsEmpty) box.BackColor = Properties.Appearance.BackColor;
        }
    }

    public class ProgressBarControl : BaseEdit
    {
        private readonly ProgressBar bar = new ProgressBar { Dock = DockStyle.Fill };
        public ProgressBarControl() { Controls.Add(bar); Forward(bar); Size = new Size(100, 18); }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemProgressBar();
        public new RepositoryItemProgressBar Properties => (RepositoryItemProgressBar)base.Properties;
        public int Position { get => EditValue == null || EditValue is DBNull ? 0 : Convert.ToInt32(EditValue); set => EditValue = value; }
        public void Increment(int value) => Position = Math.Min(Properties.Maximum, Position + value);
        public void Decrement(int value) => Position = Math.Max(Properties.Minimum, Position - value);
        protected override void UpdateDisplayText(string text) { bar.Minimum = Properties.Minimum; bar.Maximum = Math.Max(Properties.Minimum, Properties.Maximum); bar.Value = Math.Max(bar.Minimum, Math.Min(bar.Maximum, Position)); }
        protected override void ApplyProperties() { base.ApplyProperties(); UpdateDisplayText(null); }
    }

    public class MarqueeProgressBarControl : BaseEdit
    {
        private readonly ProgressBar bar = new ProgressBar { Dock = DockStyle.Fill, Style = ProgressBarStyle.Marquee };
        public MarqueeProgressBarControl() { Controls.Add(bar); Size = new Size(100, 18); }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemMarqueeProgressBar();
        public new RepositoryItemMarqueeProgressBar Properties => (RepositoryItemMarqueeProgressBar)base.Properties;
        public override string Text { get => Convert.ToString(EditValue); set => EditValue = value; }
        protected override void UpdateDisplayText(string text) { }
        protected override void ApplyProperties()
        {
            base.ApplyProperties();
            bar.MarqueeAnimationSpeed = Properties.Stopped ? 0 : Math.Max(1, Properties.MarqueeAnimationSpeed);
            bar.Style = Properties.Stopped ? ProgressBarStyle.Blocks : ProgressBarStyle.Marquee;
        }
    }

    public class TrackBarControl : BaseEdit
    {
        private readonly TrackBar bar = new TrackBar { Dock = DockStyle.Fill };
        public TrackBarControl() { Controls.Add(bar); Forward(bar); bar.ValueChanged += (s, e) => { if (!DisplayUpdating) EditValue = bar.Value; }; Size = new Size(104, 45); }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemTrackBar();
        public new RepositoryItemTrackBar Properties => (RepositoryItemTrackBar)base.Properties;
        public int Value { get => EditValue == null || EditValue is DBNull ? Properties.Minimum : Convert.ToInt32(EditValue); set => EditValue = value; }
        protected override void UpdateDisplayText(string text)
        {
            bar.Minimum = Properties.Minimum; bar.Maximum = Math.Max(Properties.Minimum, Properties.Maximum);
            bar.Value = Math.Max(bar.Minimum, Math.Min(bar.Maximum, Value));
        }
        protected override void ApplyProperties() { base.ApplyProperties(); bar.SmallChange = Properties.SmallChange; bar.LargeChange = Properties.LargeChange; bar.TickStyle = Properties.TickStyle; UpdateDisplayText(null); }
    }
}
