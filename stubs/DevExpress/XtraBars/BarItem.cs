// Stands in for DevExpress.XtraBars: bar items. Each item keeps what is set on it and turns into a real
// WinForms tool strip item (button, label, check button, drop-down) wherever a bar, ribbon or menu shows it;
// a click on that control raises ItemClick with the item in the event args.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.Utils.Svg;
using DevExpress.XtraBars.Ribbon;

namespace DevExpress.XtraBars
{
    public enum BarItemVisibility { Always = 0, Never = 1, OnlyInCustomizing = 2, OnlyInRuntime = 3 }
    public enum BarItemPaintStyle { Standard, Caption, CaptionInMenu, CaptionGlyph }
    public enum BarButtonStyle { Default, DropDown, Check, CheckDropDown }

    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    public class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item, BarItemLink link) { Item = item; Link = link; }
        public BarItem Item { get; }
        public BarItemLink Link { get; }
    }

    /// <summary>
    /// Only Image and LargeImage reach the shown control; SvgImage, SvgImageSize and ImageIndex are
    /// kept but never drawn, where DevExpress paints the vector image or the indexed image.
    /// </summary>
    public class BarItemImageOptions
    {
        internal event EventHandler Changed;
        private SvgImage svgImage; private Image image, largeImage;
        public SvgImage SvgImage { get => svgImage; set { svgImage = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public Size SvgImageSize { get; set; }
        public Image Image { get => image; set { image = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public Image LargeImage { get => largeImage; set { largeImage = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public int ImageIndex { get; set; } = -1;
    }

    public class BarItemAppearance
    {
        public AppearanceObject Normal { get; } = new AppearanceObject();
    }

    public class BarItem : Component
    {
        private string caption = "", hint;
        private bool enabled = true;
        private BarItemVisibility visibility = BarItemVisibility.Always;
        private BarManager manager;

        public BarItem() { ImageOptions.Changed += (s, e) => OnChanged(); }

        public string Caption { get => caption; set { caption = value ?? ""; OnChanged(); } }
        public string Name { get; set; }
        public int Id { get; set; } = -1;
        public object Tag { get; set; }
        public string Hint { get => hint; set { hint = value; OnChanged(); } }
        public bool Enabled { get => enabled; set { enabled = value; OnChanged(); } }
        public BarItemVisibility Visibility { get => visibility; set { visibility = value; OnChanged(); } }
        public BarItemImageOptions ImageOptions { get; } = new BarItemImageOptions();
        /// <summary>
        /// RibbonStyle, PaintStyle, ItemInMenuAppearance, ShortcutKeyDisplayString and LargeWidth
        /// are stored without effect on the shown control, and only Normal.ForeColor of
        /// ItemAppearance is used, whereas DevExpress lays out and paints items with them.
        /// </summary>
        public RibbonItemStyles RibbonStyle { get; set; }
        public BarItemPaintStyle PaintStyle { get; set; }
        public BarItemAppearance ItemAppearance { get; } = new BarItemAppearance();
        public BarItemAppearance ItemInMenuAppearance { get; } = new BarItemAppearance();
        public string ShortcutKeyDisplayString { get; set; }
        public int LargeWidth { get; set; }
        public bool IsDisposed { get; private set; }

        public BarManager Manager
        {
            get => manager;
            set
            {
                if (manager == value) return;
                manager?.Items.Remove(this);
                manager = value;
                if (value != null && !value.Items.Contains(this)) value.Items.Add(this);
            }
        }
        internal void SetManager(BarManager m) { manager = m; }

        /// <summary>The links that show this item, in bars, ribbon groups, menus and status bars.</summary>
        public BarItemLinkCollection Links { get; } = new BarItemLinkCollection(null);

        public event ItemClickEventHandler ItemClick;
        internal event EventHandler Changed;

        protected void OnChanged() { Changed?.Invoke(this, EventArgs.Empty); }

        /// <summary>Raises ItemClick as a click would; a disabled item's control can't be clicked, but this still runs.</summary>
        public void PerformClick() { PerformClick(null); }
        internal virtual void PerformClick(BarItemLink link)
        {
            var args = new ItemClickEventArgs(this, link);
            ItemClick?.Invoke(this, args);
            Manager?.RaiseItemClick(args);
        }

        internal bool ShownAtRuntime => Visibility == BarItemVisibility.Always || Visibility == BarItemVisibility.OnlyInRuntime;

        /// <summary>The control that shows this item on a tool strip (bar, ribbon group, status bar).</summary>
        internal virtual ToolStripItem CreateStripItem(BarItemLink link)
        {
            var b = new ToolStripButton();
            Fill(b, link);
            b.Click += (s, e) => PerformClick(link);
            return b;
        }

        /// <summary>The control that shows this item in a drop-down menu.</summary>
        internal virtual ToolStripItem CreateMenuItem(BarItemLink link)
        {
            var m = new ToolStripMenuItem();
            Fill(m, link);
            m.Click += (s, e) => PerformClick(link);
            return m;
        }

        /// <summary>Shows the item on the given strip item now and whenever the item changes later.</summary>
        protected void Fill(ToolStripItem t, BarItemLink link)
        {
            t.Tag = this;
            if (link != null) link.ShownBy = t;
            EventHandler h = (s, e) => Apply(t, link);
            Changed += h;
            t.Disposed += (s, e) => Changed -= h;
            Apply(t, link);
        }

        internal virtual void Apply(ToolStripItem t, BarItemLink link)
        {
            t.Text = link?.DisplayCaption ?? Caption;
            t.Name = Name;
            t.Enabled = Enabled && (link == null || link.Enabled);
            t.Available = ShownAtRuntime && (link == null || link.Visible);
            t.ToolTipText = Hint;
            t.Image = ImageOptions.Image ?? ImageOptions.LargeImage;
            if (ItemAppearance.Normal.ForeColor != Color.Empty) t.ForeColor = ItemAppearance.Normal.ForeColor;
        }

        public void Close() { }

        protected override void Dispose(bool disposing)
        {
            if (disposing && !IsDisposed)
            {
                IsDisposed = true;
                foreach (var l in Links.ToArray()) l.Remove();
                manager?.Items.Remove(this);
            }
            base.Dispose(disposing);
        }
    }

    public class BarButtonItem : BarItem
    {
        public BarButtonItem() { }
        public BarButtonItem(BarManager manager, string caption) : this(manager, caption, -1) { }
        public BarButtonItem(BarManager manager, string caption, int imageIndex)
        {
            Caption = caption;
            ImageOptions.ImageIndex = imageIndex;
            Manager = manager;
        }
        /// <summary>
        /// Only the DropDown style with a PopupMenu changes the control; Check and CheckDropDown
        /// show as plain buttons that never stay pressed, unlike DevExpress.
        /// </summary>
        public BarButtonStyle ButtonStyle { get; set; }
        public bool ActAsDropDown { get; set; }
        public PopupControl DropDownControl { get; set; }

        internal override ToolStripItem CreateStripItem(BarItemLink link)
        {
            if (!(DropDownControl is PopupMenu menu) || ButtonStyle != BarButtonStyle.DropDown) return base.CreateStripItem(link);
            var b = new ToolStripSplitButton();
            Fill(b, link);
            b.ButtonClick += (s, e) => { if (ActAsDropDown) b.ShowDropDown(); else PerformClick(link); };
            b.DropDownOpening += (s, e) => menu.FillMenu(b.DropDownItems);
            b.DropDownItems.Add(new ToolStripSeparator());
            return b;
        }
    }

    public class BarCheckItem : BarItem
    {
        private bool isChecked;
        public BarCheckItem() { }
        public BarCheckItem(BarManager manager) { Manager = manager; }
        public BarCheckItem(BarManager manager, bool check) { isChecked = check; Manager = manager; }

        public bool Checked
        {
            get => isChecked;
            set
            {
                if (isChecked == value) return;
                isChecked = value;
                OnChanged();
                CheckedChanged?.Invoke(this, new ItemClickEventArgs(this, null));
            }
        }
        public bool BindableChecked { get => Checked; set => Checked = value; }
        public int GroupIndex { get; set; }
        public event ItemClickEventHandler CheckedChanged;

        internal override void PerformClick(BarItemLink link)
        {
            if (GroupIndex == 0) Checked = !Checked;
            else if (!Checked)
            {
                if (Manager != null)
                    foreach (var other in Manager.Items)
                        if (other is BarCheckItem c && c != this && c.GroupIndex == GroupIndex) c.Checked = false;
                Checked = true;
            }
            base.PerformClick(link);
        }

        internal override void Apply(ToolStripItem t, BarItemLink link)
        {
            base.Apply(t, link);
            if (t is ToolStripButton b) b.Checked = Checked;
            if (t is ToolStripMenuItem m) m.Checked = Checked;
        }
    }

    /// <summary>Shows text only; clicking it still raises ItemClick.</summary>
    public class BarStaticItem : BarItem
    {
        internal override ToolStripItem CreateStripItem(BarItemLink link)
        {
            var l = new ToolStripLabel { IsLink = false };
            Fill(l, link);
            l.Click += (s, e) => PerformClick(link);
            return l;
        }
    }

    public class BarHeaderItem : BarStaticItem
    {
        internal override ToolStripItem CreateMenuItem(BarItemLink link)
        {
            var l = new ToolStripLabel();
            Fill(l, link);
            l.Font = new Font(l.Font, FontStyle.Bold);
            return l;
        }
    }

    /// <summary>An item holding an editor; its value is kept in EditValue.</summary>
    public class BarEditItem : BarItem
    {
        private object editValue;
        /// <summary>
        /// Edit is never read: the item always shows a plain text box, and EditValue becomes the
        /// typed string, while DevExpress shows the editor that Edit describes.
        /// </summary>
        public XtraEditors.Repository.RepositoryItem Edit { get; set; }
        public int EditWidth { get; set; }
        public object EditValue
        {
            get => editValue;
            set
            {
                if (Equals(editValue, value)) return;
                editValue = value;
                EditValueChanged?.Invoke(this, EventArgs.Empty);
            }
        }
        public event EventHandler EditValueChanged;

        internal override ToolStripItem CreateStripItem(BarItemLink link)
        {
            // The text box gets Caption, Enabled and EditValue only once, here; later changes to
            // them don't reach it, unlike a DevExpress bar editor.
            var t = new ToolStripTextBox { Text = Convert.ToString(EditValue), ToolTipText = Caption, Enabled = Enabled };
            if (EditWidth > 0) t.Width = EditWidth;
            t.TextChanged += (s, e) => EditValue = t.Text;
            return t;
        }
        internal override ToolStripItem CreateMenuItem(BarItemLink link) => CreateStripItem(link);
    }

    /// <summary>A sub-menu: its links show as a drop-down.</summary>
    public class BarSubItem : BarItem
    {
        public BarSubItem() { ItemLinks = new BarItemLinkCollection(this); }
        public BarSubItem(BarManager manager, string caption) : this() { Caption = caption; Manager = manager; }
        public BarItemLinkCollection ItemLinks { get; }
        public LinksInfo LinksPersistInfo => new LinksInfo(ItemLinks);
        public BarItemLink AddItem(BarItem item) => ItemLinks.Add(item);
        public void AddItems(BarItem[] items) { foreach (var i in items) ItemLinks.Add(i); }
        public void ClearLinks() => ItemLinks.Clear();

        internal override ToolStripItem CreateStripItem(BarItemLink link)
        {
            var d = new ToolStripDropDownButton();
            Fill(d, link);
            d.DropDownOpening += (s, e) => { PerformClick(link); PopupMenuBase.Fill(d.DropDownItems, ItemLinks); };
            d.DropDownItems.Add(new ToolStripSeparator());
            return d;
        }

        internal override ToolStripItem CreateMenuItem(BarItemLink link)
        {
            var m = new ToolStripMenuItem();
            Fill(m, link);
            PopupMenuBase.Fill(m.DropDownItems, ItemLinks);
            m.DropDownOpening += (s, e) => PopupMenuBase.Fill(m.DropDownItems, ItemLinks);
            return m;
        }
    }

    /// <summary>Lists the open MDI children of the manager's form; a click activates one.</summary>
    public class BarMdiChildrenListItem : BarSubItem
    {
        internal override ToolStripItem CreateMenuItem(BarItemLink link)
        {
            var m = new ToolStripMenuItem();
            Fill(m, link);
            m.DropDownOpening += (s, e) =>
            {
                m.DropDownItems.Clear();
                if (Manager?.Form is Form f && f.IsMdiContainer)
                    foreach (var child in f.MdiChildren)
                    {
                        var c = child;
                        m.DropDownItems.Add(c.Text, null, (o, a) => c.Activate());
                    }
            };
            m.DropDownItems.Add(new ToolStripSeparator());
            return m;
        }
    }

    /// <summary>Skin pickers: there are no skins here, so they are plain items.</summary>
    public class SkinDropDownButtonItem : BarButtonItem { }
    public class SkinPaletteDropDownButtonItem : BarButtonItem { }
    public class SkinRibbonGalleryBarItem : BarButtonItem { }
    public class SkinPaletteRibbonGalleryBarItem : BarButtonItem { }
}
