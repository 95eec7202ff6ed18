// Stands in for DevExpress.XtraBars.Ribbon.RibbonControl: pages, groups and item links kept as set, shown as a real
// TabControl (a tab per visible page, a captioned box per visible group, a ToolStrip of the group's items), with the
// caption bar's and quick access toolbar's links on a ToolStrip above the tabs.
// Clicking an item raises its ItemClick; choosing a tab sets SelectedPage.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraBars.Ribbon
{
    [Flags]
    public enum RibbonItemStyles { Default = 0, Large = 1, SmallWithText = 2, SmallWithoutText = 4, All = 7 }
    public enum RibbonControlStyle { Default, Office2007, Office2010, Office2013, Office2019, Office365, OfficeUniversal, TabletOffice, MacOffice }
    public enum RibbonQuickAccessToolbarLocation { Default, Above, Below, Hidden }
    public enum ShowPageHeadersMode { Default, Show, Hide, ShowOnMultiplePages }
    public enum RibbonVisibility { Auto, Visible, Hidden }

    public class RibbonBarManager : BarManager
    {
        internal RibbonBarManager(RibbonControl ribbon) { Ribbon = ribbon; }
        public RibbonControl Ribbon { get; }
    }

    public class RibbonExpandCollapseItem : BarButtonItem { }

    public class RibbonQuickAccessToolbar
    {
        internal RibbonQuickAccessToolbar() { }
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection(new object());
        public bool ShowCustomizeItem { get; set; } = true;
    }

    public delegate void RibbonCustomizationMenuEventHandler(object sender, RibbonCustomizationMenuEventArgs e);

    public class RibbonCustomizationMenuEventArgs : EventArgs
    {
        internal RibbonCustomizationMenuEventArgs(BarItemLink link, PopupMenu menu) { Link = link; CustomizationMenu = menu; }
        public BarItemLink Link { get; }
        public PopupMenu CustomizationMenu { get; }
        public bool ShowCustomizationMenu { get; set; } = true;
    }

    public class RibbonControl : Control, ISupportInitialize
    {
        private readonly TabControl tabs = new TabControl { Dock = DockStyle.Fill };
        private readonly ToolStrip captionStrip = new ToolStrip { Dock = DockStyle.Top, GripStyle = ToolStripGripStyle.Hidden, Visible = false };
        private RibbonPage selectedPage;
        private bool rebuildPending, building;

        public RibbonControl()
        {
            Manager = new RibbonBarManager(this);
            Pages = new RibbonPageCollection(this);
            Dock = DockStyle.Top;
            // The height is fixed at 130 pixels and never fitted to the pages, unlike DevExpress,
            // which works out the ribbon's height itself.
            Height = 130;
            Controls.Add(tabs);
            Controls.Add(captionStrip);
            CaptionBarItemLinks.Changed += (s, e) => ScheduleRebuild();
            Toolbar.ItemLinks.Changed += (s, e) => ScheduleRebuild();
            tabs.SelectedIndexChanged += (s, e) =>
            {
                if (building) return;
                if (tabs.SelectedTab?.Tag is RibbonPage p) SetSelectedPage(p, false);
            };
            ExpandCollapseItem = new RibbonExpandCollapseItem();
        }

        public RibbonBarManager Manager { get; }
        public BarItems Items => Manager.Items;
        public RibbonPageCollection Pages { get; }
        /// <summary>
        /// Categories and their pages are only kept: Rebuild reads Pages alone, so a category's
        /// pages get no tab, unlike DevExpress, which shows them as contextual tabs while the
        /// category is visible.
        /// </summary>
        public RibbonPageCategoryCollection PageCategories { get; } = new RibbonPageCategoryCollection();
        public BarItemLinkCollection CaptionBarItemLinks { get; } = new BarItemLinkCollection(new object());
        public RibbonQuickAccessToolbar Toolbar { get; } = new RibbonQuickAccessToolbar();
        public RibbonExpandCollapseItem ExpandCollapseItem { get; }
        public RibbonStatusBar StatusBar { get; set; }
        public int MaxItemId { get => Manager.MaxItemId; set => Manager.MaxItemId = value; }
        /// <summary>
        /// RibbonStyle, the Show options, DrawGroupCaptions, AllowMinimizeRibbon, Minimized,
        /// ShowPageHeadersMode and ToolbarLocation are only stored and nothing here reads them,
        /// unlike DevExpress, where they change the ribbon's look and Minimized collapses the
        /// pages.
        /// </summary>
        public RibbonControlStyle RibbonStyle { get; set; }
        public DefaultBoolean ShowApplicationButton { get; set; } = DefaultBoolean.Default;
        public DefaultBoolean ShowDisplayOptionsMenuButton { get; set; } = DefaultBoolean.Default;
        public DefaultBoolean ShowMoreCommandsButton { get; set; } = DefaultBoolean.Default;
        public DefaultBoolean ShowExpandCollapseButton { get; set; } = DefaultBoolean.Default;
        public DefaultBoolean DrawGroupCaptions { get; set; } = DefaultBoolean.Default;
        public bool ShowToolbarCustomizeItem { get; set; } = true;
        public bool AllowMinimizeRibbon { get; set; } = true;
        public bool Minimized { get; set; }
        public ShowPageHeadersMode ShowPageHeadersMode { get; set; }
        public RibbonQuickAccessToolbarLocation ToolbarLocation { get; set; }

        public RibbonPage SelectedPage
        {
            get => selectedPage ?? Pages.FirstOrDefault(p => p.Visible);
            set => SetSelectedPage(value, true);
        }

        public event EventHandler SelectedPageChanged;
        public event RibbonCustomizationMenuEventHandler ShowCustomizationMenu;

        private void SetSelectedPage(RibbonPage page, bool selectTab)
        {
            if (page == selectedPage) return;
            selectedPage = page;
            if (selectTab)
            {
                var tab = tabs.TabPages.Cast<TabPage>().FirstOrDefault(t => t.Tag == page);
                if (tab != null) { building = true; tabs.SelectedTab = tab; building = false; }
            }
            SelectedPageChanged?.Invoke(this, EventArgs.Empty);
        }

        public void BeginInit() { }
        public void EndInit() { ScheduleRebuild(); }

        private int shownHeight;
        private bool displayHidden;
        /// <summary>The form hides or shows the ribbon's pages; the control itself stays where it is.</summary>
        internal void SetDisplayHidden(bool hidden)
        {
            if (hidden == displayHidden) return;
            displayHidden = hidden;
            tabs.Visible = !hidden;
            if (hidden) { shownHeight = Height; Height = 0; }
            else if (shownHeight > 0) Height = shownHeight;
        }

        /// <summary>Called when pages, groups or links change: the tabs are rebuilt once the changes settle.</summary>
        internal void ScheduleRebuild()
        {
            if (!IsHandleCreated || IsDisposed || rebuildPending) return;
            rebuildPending = true;
            BeginInvoke(new Action(Rebuild));
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            Rebuild();
        }

        private void Rebuild()
        {
            rebuildPending = false;
            if (IsDisposed) return;
            building = true;
            SuspendLayout();
            try
            {
                foreach (var old in tabs.TabPages.Cast<TabPage>().ToList()) old.Dispose();
                tabs.TabPages.Clear();
                foreach (var page in Pages.Where(p => p.Visible))
                {
                    var tab = new TabPage(page.Text) { Tag = page, Name = page.Name };
                    var flow = new FlowLayoutPanel { Dock = DockStyle.Fill, WrapContents = false, AutoScroll = true };
                    foreach (var group in page.Groups.Where(g => g.Visible))
                        flow.Controls.Add(CreateGroupBox(group));
                    tab.Controls.Add(flow);
                    tabs.TabPages.Add(tab);
                    if (page == selectedPage) tabs.SelectedTab = tab;
                }
                foreach (var old in captionStrip.Items.Cast<ToolStripItem>().ToList()) old.Dispose();
                captionStrip.Items.Clear();
                // Quick access toolbar links come first and caption bar links follow on the one
                // strip above the tabs, whatever ToolbarLocation holds, and ExpandCollapseItem is
                // put on no strip; in DevExpress the toolbar sits in the caption or below the
                // ribbon.
                foreach (var link in Toolbar.ItemLinks.Concat(CaptionBarItemLinks))
                    if (link.Item != null) captionStrip.Items.Add(link.Item.CreateStripItem(link));
                captionStrip.Visible = captionStrip.Items.Count > 0;
            }
            finally
            {
                ResumeLayout();
                building = false;
            }
        }

        private Control CreateGroupBox(RibbonPageGroup group)
        {
            var box = new GroupBox { Text = group.Text, Name = group.Name, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, Tag = group };
            var strip = new ToolStrip { Dock = DockStyle.None, Location = new Point(3, 16), GripStyle = ToolStripGripStyle.Hidden, CanOverflow = false, AutoSize = true, Tag = group };
            foreach (var link in group.ItemLinks)
            {
                if (link.Item == null) continue;
                if (link.BeginGroup && strip.Items.Count > 0) strip.Items.Add(new ToolStripSeparator());
                var t = link.Item.CreateStripItem(link);
                var l = link;
                t.MouseUp += (s, e) => { if (e.Button == MouseButtons.Right) OnItemRightClick(l, strip, e.Location); };
                strip.Items.Add(t);
            }
            box.Controls.Add(strip);
            return box;
        }

        private void OnItemRightClick(BarItemLink link, Control strip, Point location)
        {
            // The menu starts with no links, so it opens only when a ShowCustomizationMenu handler
            // adds some; in DevExpress the customization menu comes with its own commands, such as
            // adding the item to the quick access toolbar.
            var menu = new PopupMenu(Manager);
            var args = new RibbonCustomizationMenuEventArgs(link, menu);
            ShowCustomizationMenu?.Invoke(this, args);
            if (args.ShowCustomizationMenu && menu.ItemLinks.Count > 0) menu.ShowPopup(strip.PointToScreen(location));
        }
    }

    public class RibbonPageCollection : Collection<RibbonPage>
    {
        private readonly RibbonControl ribbon;
        internal RibbonPageCollection(RibbonControl ribbon) { this.ribbon = ribbon; }
        public void AddRange(RibbonPage[] pages) { foreach (var p in pages) Add(p); }
        public RibbonPage this[string text] => this.FirstOrDefault(p => p.Text == text);
        protected override void InsertItem(int index, RibbonPage page)
        {
            base.InsertItem(index, page);
            page.Ribbon = ribbon;
            ribbon.ScheduleRebuild();
        }
        protected override void RemoveItem(int index)
        {
            this[index].Ribbon = null;
            base.RemoveItem(index);
            ribbon.ScheduleRebuild();
        }
        protected override void ClearItems()
        {
            foreach (var p in this) p.Ribbon = null;
            base.ClearItems();
            ribbon.ScheduleRebuild();
        }
        protected override void SetItem(int index, RibbonPage page) { RemoveItem(index); InsertItem(index, page); }
    }

    public class RibbonPageImageOptions
    {
        public Utils.Svg.SvgImage SvgImage { get; set; }
        public Size SvgImageSize { get; set; }
        public Image Image { get; set; }
        public int ImageIndex { get; set; } = -1;
    }

    public class RibbonPage : Component
    {
        private string text = "";
        private bool visible = true;
        public RibbonPage() { Groups = new RibbonPageGroupCollection(this); }
        public RibbonPage(string text) : this() { this.text = text ?? ""; }

        public RibbonControl Ribbon { get; internal set; }
        public string Name { get; set; }
        public string Text { get => text; set { text = value ?? ""; Changed(); } }
        public bool Visible { get => visible; set { if (visible == value) return; visible = value; Changed(); } }
        public object Tag { get; set; }
        public RibbonPageGroupCollection Groups { get; }
        /// <summary>
        /// Page and group images are kept but never drawn, since tabs and group boxes show text
        /// only, unlike DevExpress, which can show them.
        /// </summary>
        public RibbonPageImageOptions ImageOptions { get; } = new RibbonPageImageOptions();
        public Collection<ReduceOperation> ReduceOperations { get; } = new Collection<ReduceOperation>();
        internal void Changed() { Ribbon?.ScheduleRebuild(); }
    }

    public enum ReduceOperationType { LargeButtons, SmallButtonsWithText, ButtonGroups, Gallery, CollapseGroup }
    public enum ReduceOperationBehavior { Default, Single, UntilAvailable }

    /// <summary>How a group shrinks when the ribbon is narrow; kept as set (the tabs here do not shrink).</summary>
    public class ReduceOperation
    {
        public RibbonPageGroup Group { get; set; }
        public ReduceOperationType Operation { get; set; }
        public ReduceOperationBehavior Behavior { get; set; }
        public int ItemLinkIndex { get; set; }
        public int ItemLinksCount { get; set; }
    }

    public class RibbonPageGroupCollection : Collection<RibbonPageGroup>
    {
        private readonly RibbonPage page;
        internal RibbonPageGroupCollection(RibbonPage page) { this.page = page; }
        public void AddRange(RibbonPageGroup[] groups) { foreach (var g in groups) Add(g); }
        public RibbonPageGroup this[string text] => this.FirstOrDefault(g => g.Text == text);
        protected override void InsertItem(int index, RibbonPageGroup group)
        {
            base.InsertItem(index, group);
            group.Page = page;
            page.Changed();
        }
        protected override void RemoveItem(int index)
        {
            if (this[index].Page == page) this[index].Page = null;
            base.RemoveItem(index);
            page.Changed();
        }
        protected override void ClearItems()
        {
            foreach (var g in this) if (g.Page == page) g.Page = null;
            base.ClearItems();
            page.Changed();
        }
        protected override void SetItem(int index, RibbonPageGroup group) { RemoveItem(index); InsertItem(index, group); }
    }

    public class RibbonPageGroup : Component
    {
        private string text = "";
        private bool visible = true;
        public RibbonPageGroup()
        {
            ItemLinks = new BarItemLinkCollection(this);
            ItemLinks.Changed += (s, e) => Page?.Changed();
        }
        public RibbonPageGroup(string text) : this() { this.text = text ?? ""; }

        public RibbonPage Page { get; internal set; }
        public string Name { get; set; }
        public string Text { get => text; set { text = value ?? ""; Page?.Changed(); } }
        public bool Visible { get => visible; set { if (visible == value) return; visible = value; Page?.Changed(); } }
        public object Tag { get; set; }
        public BarItemLinkCollection ItemLinks { get; }
        public bool ShowCaptionButton { get; set; } = true;
        public RibbonPageImageOptions ImageOptions { get; } = new RibbonPageImageOptions();
    }

    public class RibbonPageCategory : Component
    {
        public string Text { get; set; }
        public bool Visible { get; set; } = true;
        public Collection<RibbonPage> Pages { get; } = new Collection<RibbonPage>();
    }

    public class RibbonPageCategoryCollection : Collection<RibbonPageCategory>
    {
        public void AddRange(RibbonPageCategory[] categories) { foreach (var c in categories) Add(c); }
    }

    /// <summary>The status bar under a ribbon form: its links show as a ToolStrip docked at the bottom.</summary>
    public class RibbonStatusBar : Control
    {
        private readonly ToolStrip strip = new ToolStrip { Dock = DockStyle.Fill, GripStyle = ToolStripGripStyle.Hidden };
        private bool rebuildPending;

        public RibbonStatusBar()
        {
            Dock = DockStyle.Bottom;
            Height = 26;
            Controls.Add(strip);
            ItemLinks = new BarItemLinkCollection(this);
            ItemLinks.Changed += (s, e) => ScheduleRebuild();
        }

        public RibbonControl Ribbon { get; set; }
        public BarItemLinkCollection ItemLinks { get; }
        public ViewInfo.RibbonStatusBarViewInfo ViewInfo => new ViewInfo.RibbonStatusBarViewInfo(this);

        /// <summary>Lays the items out again now.</summary>
        public void LayoutChanged()
        {
            if (rebuildPending) Rebuild();
            strip.PerformLayout();
            Invalidate(true);
        }

        private void ScheduleRebuild()
        {
            if (!IsHandleCreated || IsDisposed || rebuildPending) return;
            rebuildPending = true;
            BeginInvoke(new Action(Rebuild));
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            Rebuild();
        }

        private void Rebuild()
        {
            rebuildPending = false;
            if (IsDisposed) return;
            strip.SuspendLayout();
            foreach (var old in strip.Items.Cast<ToolStripItem>().ToList()) old.Dispose();
            strip.Items.Clear();
            foreach (var link in ItemLinks)
                if (link.Item != null) strip.Items.Add(link.Item.CreateStripItem(link));
            strip.ResumeLayout();
        }
    }
}
