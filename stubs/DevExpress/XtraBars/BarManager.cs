// Stands in for DevExpress.XtraBars.BarManager, Bar and BarDockControl: the manager owns the items; each bar
// shows as a real ToolStrip docked on the manager's form; popup menus can be bound to controls.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraBars
{
    public enum BarDockStyle { None = 0, Left = 1, Top = 2, Right = 3, Bottom = 4, Standalone = 5 }

    public class BarManager : Component, ISupportInitialize
    {
        private Control form;
        private int updateLevel;

        public BarManager() { Init(); }
        public BarManager(IContainer container) { container?.Add(this); Init(); }
        private void Init()
        {
            Items.Added = i => i.SetManager(this);
            Items.Removed = i => { if (i.Manager == this) i.SetManager(null); };
            Bars = new Bars(this);
        }

        public BarItems Items { get; } = new BarItems();
        public Bars Bars { get; private set; }
        public Collection<BarDockControl> DockControls { get; } = new Collection<BarDockControl>();
        public int MaxItemId { get; set; }
        public Bar MainMenu { get; set; }
        public Bar StatusBar { get; set; }
        public XtraEditors.Repository.RepositoryItemCollection RepositoryItems { get; } = new XtraEditors.Repository.RepositoryItemCollection();
        public DefaultBoolean RightToLeft { get; set; } = DefaultBoolean.Default;
        internal bool IsUpdateLocked => updateLevel > 0;

        /// <summary>The form whose edges hold the bars.</summary>
        public Control Form
        {
            get => form;
            set { form = value; ShowBars(); }
        }

        public event ItemClickEventHandler ItemClick;
        internal void RaiseItemClick(ItemClickEventArgs e) { ItemClick?.Invoke(this, e); }

        public void BeginUpdate() { updateLevel++; }
        public void EndUpdate() { if (updateLevel > 0) updateLevel--; }
        public void ForceInitialize() { ShowBars(); }
        public void BeginInit() { updateLevel++; }
        public void EndInit() { if (updateLevel > 0) updateLevel--; ShowBars(); }

        internal void ShowBars()
        {
            if (form == null || IsUpdateLocked) return;
            foreach (var bar in Bars) bar.Show(form);
        }

        /// <summary>Right-clicking the control shows the menu at the pointer.</summary>
        public void SetPopupContextMenu(Control control, PopupMenuBase menu)
        {
            if (control == null) return;
            control.MouseUp += (s, e) =>
            {
                if (e.Button == MouseButtons.Right && menu != null) menu.ShowPopup(control.PointToScreen(e.Location));
            };
        }
    }

    public class Bars : Collection<Bar>
    {
        private readonly BarManager manager;
        internal Bars(BarManager manager) { this.manager = manager; }
        public void AddRange(Bar[] bars) { foreach (var b in bars) Add(b); }
        public Bar this[string name] => this.FirstOrDefault(b => b.BarName == name);
        /// <summary>
        /// Only inserting is overridden, so a bar taken out of Bars keeps its ToolStrip on the
        /// form, unlike DevExpress, where a removed bar leaves the form.
        /// </summary>
        protected override void InsertItem(int index, Bar bar)
        {
            base.InsertItem(index, bar);
            bar.Manager = manager;
            manager.ShowBars();
        }
    }

    /// <summary>A tool bar: its links show as a ToolStrip on the manager's form.</summary>
    public class Bar
    {
        private ToolStrip strip;
        public Bar() { ItemLinks = new BarItemLinkCollection(this); ItemLinks.Changed += (s, e) => Rebuild(); }
        public Bar(BarManager manager) : this() { manager?.Bars.Add(this); }
        public Bar(BarManager manager, string name) : this() { BarName = name; Text = name; manager?.Bars.Add(this); }

        public BarManager Manager { get; internal set; }
        public string BarName { get; set; }
        public string Text { get; set; }
        public int DockCol { get; set; }
        public int DockRow { get; set; }
        public BarDockStyle DockStyle { get; set; } = BarDockStyle.Top;
        public bool Visible { get => strip?.Visible ?? visible; set { visible = value; if (strip != null) strip.Visible = value; } }
        private bool visible = true;
        public BarItemLinkCollection ItemLinks { get; }
        public LinksInfo LinksPersistInfo => new LinksInfo(ItemLinks);
        public BarItemLink AddItem(BarItem item) => ItemLinks.Add(item);
        public void AddItems(BarItem[] items) { foreach (var i in items) ItemLinks.Add(i); }

        /// <summary>
        /// The strip is made once, so DockStyle and Text set after the first Show are never
        /// applied, unlike DevExpress, where setting DockStyle moves the bar to the new edge.
        /// </summary>
        internal void Show(Control form)
        {
            if (strip != null && !strip.IsDisposed) return;
            strip = new ToolStrip { Text = Text, Visible = visible, GripStyle = ToolStripGripStyle.Hidden };
            switch (DockStyle)
            {
                case BarDockStyle.Bottom: strip.Dock = System.Windows.Forms.DockStyle.Bottom; break;
                case BarDockStyle.Left: strip.Dock = System.Windows.Forms.DockStyle.Left; break;
                case BarDockStyle.Right: strip.Dock = System.Windows.Forms.DockStyle.Right; break;
                default: strip.Dock = System.Windows.Forms.DockStyle.Top; break;
            }
            Rebuild();
            form.Controls.Add(strip);
        }

        private void Rebuild()
        {
            if (strip == null || strip.IsDisposed) return;
            strip.SuspendLayout();
            foreach (var old in strip.Items.Cast<ToolStripItem>().ToList()) old.Dispose();
            strip.Items.Clear();
            foreach (var link in ItemLinks)
            {
                if (link.Item == null) continue;
                if (link.BeginGroup && strip.Items.Count > 0) strip.Items.Add(new ToolStripSeparator());
                strip.Items.Add(link.Item.CreateStripItem(link));
            }
            strip.ResumeLayout();
        }
    }

    /// <summary>One edge of the form where bars dock; here an empty panel (the bars dock on the form itself).</summary>
    public class BarDockControl : Controls.CustomControl
    {
        public BarDockControl() { TabStop = false; }
    }
}

namespace DevExpress.XtraBars.Controls
{
    public class CustomControl : Control
    {
        public BarManager Manager { get; set; }
    }
}
