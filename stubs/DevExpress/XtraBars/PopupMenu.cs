// Stands in for DevExpress.XtraBars.PopupMenu: its links show as a real ContextMenuStrip; clicking an entry
// raises the item's ItemClick.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.XtraBars
{
    public class PopupControl : Component, ISupportInitialize
    {
        public string Name { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class PopupMenuBase : PopupControl
    {
        private Controls.PopupMenuBarControl shown;

        public PopupMenuBase() { ItemLinks = new BarItemLinkCollection(this); }
        public PopupMenuBase(IContainer container) : this() { container?.Add(this); }
        public PopupMenuBase(BarManager manager) : this() { Manager = manager; }

        public BarManager Manager { get; set; }
        public BarItemLinkCollection ItemLinks { get; }
        public LinksInfo LinksPersistInfo => new LinksInfo(ItemLinks);
        public bool Visible => shown != null && !shown.IsDisposed && shown.Visible;
        public bool Opened => Visible;
        public object Ribbon { get; set; }

        public event CancelEventHandler BeforePopup;
        public event EventHandler Popup;

        public BarItemLink AddItem(BarItem item) => ItemLinks.Add(item);
        public void AddItems(BarItem[] items) { foreach (var i in items) ItemLinks.Add(i); }
        public void ClearLinks() => ItemLinks.Clear();

        public void ShowPopup() => ShowPopup(Control.MousePosition);
        public void ShowPopup(BarManager manager, Point screenPoint) { if (manager != null) Manager = manager; ShowPopup(screenPoint); }
        public void ShowPopup(Point screenPoint)
        {
            var cancel = new CancelEventArgs();
            BeforePopup?.Invoke(this, cancel);
            if (cancel.Cancel) return;
            HidePopup();
            // In this stub, each showing builds a new WinForms ContextMenuStrip from the current
            // links and disposes it once the menu closes. DevExpress draws its popup menus with
            // its own bar controls instead.
            var menu = new Controls.PopupMenuBarControl(this);
            if (Manager?.RightToLeft == Utils.DefaultBoolean.True) menu.RightToLeft = RightToLeft.Yes;
            else if (Manager?.RightToLeft == Utils.DefaultBoolean.False) menu.RightToLeft = RightToLeft.No;
            else if (Manager?.Form != null) menu.RightToLeft = Manager.Form.RightToLeft;
            FillMenu(menu.Items);
            menu.Closed += (s, e) =>
            {
                menu.BeginInvoke(new Action(menu.Dispose));
            };
            shown = menu;
            menu.Show(screenPoint);
            Popup?.Invoke(this, EventArgs.Empty);
        }

        internal void HidePopup()
        {
            if (shown != null && !shown.IsDisposed) shown.Close();
            shown = null;
        }

        internal void FillMenu(ToolStripItemCollection target) => Fill(target, ItemLinks);

        /// <summary>Replaces the entries with one per link (the old entries are disposed, which unbinds them).</summary>
        internal static void Fill(ToolStripItemCollection target, BarItemLinkCollection links)
        {
            foreach (var old in target.Cast<ToolStripItem>().ToList()) old.Dispose();
            target.Clear();
            foreach (var link in links)
            {
                if (link.Item == null) continue;
                if (link.BeginGroup && target.Count > 0) target.Add(new ToolStripSeparator());
                target.Add(link.Item.CreateMenuItem(link));
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) HidePopup();
            base.Dispose(disposing);
        }
    }

    public class PopupMenu : PopupMenuBase
    {
        public PopupMenu() { }
        public PopupMenu(IContainer container) : base(container) { }
        public PopupMenu(BarManager manager) : base(manager) { }
    }
}

namespace DevExpress.XtraBars.Controls
{
    /// <summary>The window that shows an open popup menu.</summary>
    public class PopupMenuBarControl : ContextMenuStrip
    {
        internal PopupMenuBarControl(PopupMenuBase menu) { Menu = menu; }
        public PopupMenuBase Menu { get; }
    }
}
