// Stands in for DevExpress.Utils.Menu: popup menus whose items raise Click; shown as a WinForms context menu.
using System;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils.Svg;

namespace DevExpress.Utils.Menu
{
    public class DXMenuItemImageOptions : ImageCollectionImageOptions { }

    public class DXMenuItem
    {
        public DXMenuItem() { }
        public DXMenuItem(string caption) { Caption = caption; }
        public DXMenuItem(string caption, EventHandler click) : this(caption) { if (click != null) Click += click; }
        public DXMenuItem(string caption, EventHandler click, Image image) : this(caption, click) { ImageOptions.Image = image; }
        public DXMenuItem(string caption, EventHandler click, SvgImage svgImage, DXMenuItemPriority priority) : this(caption, click) { ImageOptions.SvgImage = svgImage; }
        public DXMenuItem(string caption, EventHandler click, Image image, Image disabledImage) : this(caption, click, image) { }
        public string Caption { get; set; } = "";
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public bool BeginGroup { get; set; }
        public object Tag { get; set; }
        public Image Image { get => ImageOptions.Image; set => ImageOptions.Image = value; }
        public SvgImage SvgImage { get => ImageOptions.SvgImage; set => ImageOptions.SvgImage = value; }
        public DXMenuItemImageOptions ImageOptions { get; } = new DXMenuItemImageOptions();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public Keys Shortcut { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public event EventHandler Click;
        protected virtual void OnClick() => Click?.Invoke(this, EventArgs.Empty);

        internal virtual ToolStripItem ToToolStrip()
        {
            // Only the raster Image goes to the WinForms item in this stub, so an SvgImage,
            // Appearance and SuperTip show nothing; DevExpress menus display all of them.
            var item = new ToolStripMenuItem(Caption, ImageOptions.Image) { Enabled = Enabled, Visible = Visible, Tag = this, ShortcutKeys = Shortcut };
            item.Click += (s, e) => OnClick();
            return item;
        }
    }

    public enum DXMenuItemPriority { Low, Normal, High }

    public class DXMenuCheckItem : DXMenuItem
    {
        private bool isChecked;
        public DXMenuCheckItem() { }
        public DXMenuCheckItem(string caption) : base(caption) { }
        public DXMenuCheckItem(string caption, bool check) : base(caption) { isChecked = check; }
        public DXMenuCheckItem(string caption, bool check, Image image, EventHandler checkedChanged) : base(caption) { isChecked = check; Image = image; if (checkedChanged != null) CheckedChanged += checkedChanged; }
        /// <summary>
        /// This stub never reads the flag, so the WinForms menu closes after each click; in
        /// DevExpress, false keeps the menu open when the item is checked.
        /// </summary>
        public bool CloseMenuOnClick { get; set; } = true;
        public bool Checked { get => isChecked; set { if (isChecked == value) return; isChecked = value; CheckedChanged?.Invoke(this, EventArgs.Empty); } }
        public event EventHandler CheckedChanged;
        protected override void OnClick() { Checked = !Checked; base.OnClick(); }
        internal override ToolStripItem ToToolStrip() { var i = (ToolStripMenuItem)base.ToToolStrip(); i.Checked = Checked; return i; }
    }

    public class DXSubMenuItem : DXMenuItem
    {
        public DXSubMenuItem() { }
        public DXSubMenuItem(string caption) : base(caption) { }
        public DXMenuItemCollection Items { get; } = new DXMenuItemCollection();
        public event EventHandler BeforePopup;
        internal override ToolStripItem ToToolStrip()
        {
            var i = (ToolStripMenuItem)base.ToToolStrip();
            BeforePopup?.Invoke(this, EventArgs.Empty);
            foreach (var child in Items) { if (child.BeginGroup && i.DropDownItems.Count > 0) i.DropDownItems.Add(new ToolStripSeparator()); i.DropDownItems.Add(child.ToToolStrip()); }
            return i;
        }
    }

    public class DXPopupMenu : DXSubMenuItem
    {
        public DXPopupMenu() { }
        public DXPopupMenu(DPI.ScaleHelper scaleHelper) { }
        public DXPopupMenu(EventHandler beforePopup) { if (beforePopup != null) BeforePopup += beforePopup; }
        public MenuViewType MenuViewType { get; set; }
        public event EventHandler CloseUp;

        /// <summary>Shows the items as a WinForms context menu at a point of a control.</summary>
        public void ShowPopup(Control control, Point point)
        {
            var menu = new ContextMenuStrip { RightToLeft = control?.RightToLeft == RightToLeft.Yes ? RightToLeft.Yes : RightToLeft.No };
            foreach (ToolStripItem i in ((ToolStripMenuItem)ToToolStrip()).DropDownItems.Cast()) menu.Items.Add(i);
            menu.Closed += (s, e) => CloseUp?.Invoke(this, EventArgs.Empty);
            if (control != null) menu.Show(control, point); else menu.Show(point);
        }
    }

    internal static class ToolStripExtensions
    {
        public static ToolStripItem[] Cast(this ToolStripItemCollection c) { var a = new ToolStripItem[c.Count]; c.CopyTo(a, 0); return a; }
    }

    public enum MenuViewType { Menu, Toolbar, RibbonMiniToolbar }

    public class DXMenuItemCollection : Collection<DXMenuItem>
    {
        public void AddRange(DXMenuItem[] items) { foreach (var i in items) Add(i); }
    }

    public interface IDXMenuManager { }

    public static class MenuManagerHelper
    {
        /// <summary>
        /// This stub ignores the look-and-feel and the menu manager and always shows a plain
        /// WinForms context menu; DevExpress lets the manager display the menu in its own style.
        /// </summary>
        public static void ShowMenu(DXPopupMenu menu, object lookAndFeel, IDXMenuManager manager, Control control, Point point) => menu?.ShowPopup(control, point);
    }
}
