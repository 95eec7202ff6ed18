// Stands in for DevExpress.XtraTab: a WinForms TabControl whose pages can be hidden (PageVisible) and which raises the page-changing/changed events.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraTab.ViewInfo;

namespace DevExpress.XtraTab
{
    public enum TabHeaderLocation { Top, Bottom, Left, Right }
    public enum TabPageImagePosition { None, Near, Far, Center }
    public enum ClosePageButtonShowMode { Default, InActiveTabPageHeader, InAllTabPageHeaders, InActiveTabPageHeaderAndOnMouseHover, InAllTabPagesAndTabControlHeader, InTabControlHeader }
    public enum TabButtons { None = 0, Prev = 1, Next = 2, Close = 4, Default = 8 }

    public class PageAppearance
    {
        public AppearanceObject Header { get; } = new AppearanceObject();
        public AppearanceObject HeaderActive { get; } = new AppearanceObject();
        public AppearanceObject HeaderHotTracked { get; } = new AppearanceObject();
    }

    public class XtraTabPageImageOptions : ImageCollectionImageOptions { }

    public class XtraTabPage : TabPage
    {
        private bool pageVisible = true;
        private bool pageEnabled = true;
        public XtraTabPage() { UseVisualStyleBackColor = true; }
        public XtraTabPage(string text) : this() { Text = text; }
        public XtraTabPageImageOptions ImageOptions { get; } = new XtraTabPageImageOptions();
        public PageAppearance Appearance { get; } = new PageAppearance();
        public string Tooltip { get => ToolTipText; set => ToolTipText = value; }
        public DefaultBoolean ShowCloseButton { get; set; }
        public DefaultBoolean AllowTouchScroll { get; set; }
        internal XtraTabControl Owner { get; set; }
        public XtraTabControl TabControl => Owner;
        /// <summary>A hidden page stays in TabPages but its header is taken out of the WinForms control.</summary>
        public bool PageVisible { get => pageVisible; set { if (pageVisible == value) return; pageVisible = value; Owner?.SyncPages(); } }
        /// <summary>
        /// In this stub only the page's Enabled flag changes, so a disabled page can still be
        /// selected through its header. DevExpress greys out the header and does not let it be
        /// selected.
        /// </summary>
        public bool PageEnabled { get => pageEnabled; set { pageEnabled = value; Enabled = value; } }
    }

    public class XtraTabPageCollection : IEnumerable<XtraTabPage>
    {
        private readonly List<XtraTabPage> pages = new List<XtraTabPage>();
        private readonly XtraTabControl owner;
        internal XtraTabPageCollection(XtraTabControl owner) { this.owner = owner; }
        public int Count => pages.Count;
        public XtraTabPage this[int index] => pages[index];
        public XtraTabPage this[string name] => pages.FirstOrDefault(p => p.Name == name);
        public XtraTabPage Add() => Add("");
        public XtraTabPage Add(string text) { var p = new XtraTabPage(text); Add(p); return p; }
        public void Add(XtraTabPage page) => Insert(pages.Count, page);
        public void AddRange(XtraTabPage[] items) { foreach (var p in items) Add(p); }
        public void Insert(int index, XtraTabPage page)
        {
            if (page == null || pages.Contains(page)) return;
            pages.Insert(Math.Min(index, pages.Count), page); page.Owner = owner; owner.SyncPages();
        }
        public void Remove(XtraTabPage page) { if (pages.Remove(page)) { page.Owner = null; owner.SyncPages(); } }
        public void RemoveAt(int index) => Remove(pages[index]);
        public void Clear() { foreach (var p in pages) p.Owner = null; pages.Clear(); owner.SyncPages(); }
        public int IndexOf(XtraTabPage page) => pages.IndexOf(page);
        public bool Contains(XtraTabPage page) => pages.Contains(page);
        public void Move(int newIndex, XtraTabPage page) { pages.Remove(page); pages.Insert(Math.Min(newIndex, pages.Count), page); owner.SyncPages(); }
        public IEnumerator<XtraTabPage> GetEnumerator() => pages.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => pages.GetEnumerator();
    }

    public class TabPageChangedEventArgs : EventArgs
    {
        public TabPageChangedEventArgs(XtraTabPage prevPage, XtraTabPage page) { PrevPage = prevPage; Page = page; }
        public XtraTabPage PrevPage { get; }
        public XtraTabPage Page { get; }
    }
    public delegate void TabPageChangedEventHandler(object sender, TabPageChangedEventArgs e);

    public class TabPageChangingEventArgs : TabPageChangedEventArgs
    {
        public TabPageChangingEventArgs(XtraTabPage prevPage, XtraTabPage page) : base(prevPage, page) { }
        public bool Cancel { get; set; }
    }
    public delegate void TabPageChangingEventHandler(object sender, TabPageChangingEventArgs e);

    public class TabHeaderCustomDrawEventArgs : EventArgs
    {
        public TabHeaderCustomDrawEventArgs(Graphics graphics, Rectangle bounds, XtraTabPage page)
        { Graphics = graphics; Bounds = bounds; TabHeaderInfo = new BaseTabPageViewInfo { Page = page, Bounds = bounds, Content = bounds }; }
        public Graphics Graphics { get; }
        public Rectangle Bounds { get; }
        public BaseTabPageViewInfo TabHeaderInfo { get; }
        public bool Handled { get; set; }
    }
    public delegate void TabHeaderCustomDrawEventHandler(object sender, TabHeaderCustomDrawEventArgs e);

    public class XtraTabControl : TabControl, ISupportInitialize
    {
        private XtraTabPage lastSelected;
        private int syncing;
        private DefaultBoolean showTabHeader;
        public XtraTabControl() { TabPages = new XtraTabPageCollection(this); ItemSize = HeaderSize; }
        /// <summary>Mono sizes every header by the caption of the first page added, so a first page without one left all headers a few pixels high.</summary>
        private Size HeaderSize => new Size(0, Font.Height + 6);
        public new XtraTabPageCollection TabPages { get; }
        public PageAppearance AppearancePage { get; } = new PageAppearance();
        public new AppearanceObject Appearance { get; } = new AppearanceObject();
        /// <summary>The space inside the control around its pages (the control's padding, not the tab caption spacing).</summary>
        public new Padding Padding { get => ((Control)this).Padding; set => ((Control)this).Padding = value; }
        /// <summary>
        /// In this stub BorderStyle, BorderStylePage, PageImagePosition and ClosePageButtonShowMode
        /// are only stored and change nothing on screen. In DevExpress they change borders, header
        /// images and close buttons.
        /// </summary>
        public XtraEditors.Controls.BorderStyles BorderStyle { get; set; }
        public XtraEditors.Controls.BorderStyles BorderStylePage { get; set; }
        public TabPageImagePosition PageImagePosition { get; set; }
        /// <summary>
        /// Setting False reads back as Default here, since only the WinForms Multiline flag is
        /// kept, while DevExpress returns the value that was set.
        /// </summary>
        public DefaultBoolean MultiLine { get => Multiline ? DefaultBoolean.True : DefaultBoolean.Default; set => Multiline = value == DefaultBoolean.True; }
        public ClosePageButtonShowMode ClosePageButtonShowMode { get; set; }
        /// <summary>
        /// LookAndFeel is never read and CustomHeaderButtons are never drawn in this stub, so
        /// CustomHeaderButtonClick fires only through RaiseCustomHeaderButtonClick. DevExpress
        /// shows these buttons in the header and raises the event on click.
        /// </summary>
        public LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new LookAndFeel.UserLookAndFeel();
        public ButtonsPanel.CustomHeaderButtonCollection CustomHeaderButtons { get; } = new ButtonsPanel.CustomHeaderButtonCollection();
        public event TabPageChangedEventHandler SelectedPageChanged;
        public event TabPageChangingEventHandler SelectedPageChanging;
        public event TabHeaderCustomDrawEventHandler CustomDrawTabHeader;
        public event CustomHeaderButtonEventHandler CustomHeaderButtonClick;

        /// <summary>Hiding the header leaves only the page area (the headers are shrunk to nothing).</summary>
        public DefaultBoolean ShowTabHeader
        {
            get => showTabHeader;
            set
            {
                showTabHeader = value;
                // A hidden header here is a one-pixel strip of flat buttons, where DevExpress
                // shows no header row.
                if (value == DefaultBoolean.False) { Appearance_ = TabAppearance.FlatButtons; ItemSize = new Size(0, 1); SizeMode = TabSizeMode.Fixed; }
                else { Appearance_ = TabAppearance.Normal; SizeMode = TabSizeMode.Normal; ItemSize = HeaderSize; }
            }
        }
        private TabAppearance Appearance_ { get => base.Appearance; set => base.Appearance = value; }

        public XtraTabPage SelectedTabPage
        {
            get => SelectedTab as XtraTabPage;
            set { if (value != null && value.PageVisible && base.TabPages.Contains(value)) SelectedTab = value; }
        }
        public int SelectedTabPageIndex { get => TabPages.IndexOf(SelectedTabPage); set { if (value >= 0 && value < TabPages.Count) SelectedTabPage = TabPages[value]; } }
        public void MakePageVisible(XtraTabPage page) { if (page != null) page.PageVisible = true; }
        /// <summary>
        /// Only header rectangles are tested here, so a point over the page area gives None.
        /// DevExpress reports PageClient there.
        /// </summary>
        public XtraTabHitInfo CalcHitInfo(Point point)
        {
            for (int i = 0; i < base.TabPages.Count; i++)
                if (GetTabRect(i).Contains(point)) return new XtraTabHitInfo { HitTest = XtraTabHitTest.PageHeader, Page = base.TabPages[i] as XtraTabPage, HitPoint = point };
            return new XtraTabHitInfo { HitTest = XtraTabHitTest.None, HitPoint = point };
        }
        public void BeginInit() => syncing++;
        public void EndInit() { syncing = 0; SyncPages(); }
        public void BeginUpdate() => syncing++;
        public void EndUpdate() => EndInit();

        /// <summary>Puts the visible pages, in collection order, into the WinForms tab control.</summary>
        internal void SyncPages()
        {
            if (syncing > 0) return;
            syncing++;
            try
            {
                var selected = SelectedTab;
                var visible = TabPages.Where(p => p.PageVisible).ToList();
                for (int i = base.TabPages.Count - 1; i >= 0; i--) if (!visible.Contains(base.TabPages[i])) base.TabPages.RemoveAt(i);
                for (int i = 0; i < visible.Count; i++)
                {
                    if (i < base.TabPages.Count && base.TabPages[i] == visible[i]) continue;
                    if (base.TabPages.Contains(visible[i])) base.TabPages.Remove(visible[i]);
                    base.TabPages.Insert(i, visible[i]);
                }
                if (selected != null && base.TabPages.Contains(selected)) SelectedTab = selected;
            }
            finally { syncing--; }
            RaiseChanged();
        }

        /// <summary>A page added through Controls joins TabPages too.</summary>
        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            if (syncing == 0 && e.Control is XtraTabPage p && !TabPages.Contains(p)) TabPages.Add(p);
        }
        protected override void OnSelecting(TabControlCancelEventArgs e)
        {
            base.OnSelecting(e);
            if (syncing > 0 || e.Cancel) return;
            var args = new TabPageChangingEventArgs(lastSelected, e.TabPage as XtraTabPage);
            SelectedPageChanging?.Invoke(this, args);
            e.Cancel = args.Cancel;
        }
        protected override void OnSelectedIndexChanged(EventArgs e) { base.OnSelectedIndexChanged(e); RaiseChanged(); }
        private void RaiseChanged()
        {
            var page = SelectedTabPage;
            if (page == lastSelected || syncing > 0) return;
            var prev = lastSelected; lastSelected = page;
            SelectedPageChanged?.Invoke(this, new TabPageChangedEventArgs(prev, page));
        }
        /// <summary>
        /// WinForms calls this only when DrawMode is OwnerDrawFixed, which this stub never sets,
        /// and the event comes after the default drawing, so Handled does nothing. DevExpress
        /// raises it for each header and skips its own drawing when Handled is set.
        /// </summary>
        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            base.OnDrawItem(e);
            CustomDrawTabHeader?.Invoke(this, new TabHeaderCustomDrawEventArgs(e.Graphics, e.Bounds, base.TabPages[e.Index] as XtraTabPage));
        }
        protected internal void RaiseCustomHeaderButtonClick(CustomHeaderButtonEventArgs e) => CustomHeaderButtonClick?.Invoke(this, e);
    }
}

namespace DevExpress.XtraTab.ViewInfo
{
    public enum XtraTabHitTest { None, PageHeader, PageClient, PageHeaderButtons, HeaderPanel }

    public class XtraTabHitInfo
    {
        public XtraTabHitTest HitTest { get; set; }
        public XtraTabPage Page { get; set; }
        public Point HitPoint { get; set; }
    }

    public class BaseTabPageViewInfo
    {
        public XtraTabPage Page { get; set; }
        public Rectangle Bounds { get; set; }
        public Rectangle Content { get; set; }
    }

    public class CustomHeaderButtonEventArgs : EventArgs
    {
        public CustomHeaderButtonEventArgs(ButtonsPanel.CustomHeaderButton button, XtraTabPage activePage) { Button = button; ActivePage = activePage; }
        public ButtonsPanel.CustomHeaderButton Button { get; }
        public XtraTabPage ActivePage { get; }
    }
    public delegate void CustomHeaderButtonEventHandler(object sender, CustomHeaderButtonEventArgs e);
}

namespace DevExpress.XtraTab.ButtonsPanel
{
    public class CustomHeaderButton
    {
        public CustomHeaderButton() { }
        public CustomHeaderButton(XtraEditors.Controls.ButtonPredefines kind) { Kind = kind; }
        public XtraEditors.Controls.ButtonPredefines Kind { get; set; }
        public string Caption { get; set; } = "";
        public string ToolTip { get; set; } = "";
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public object Tag { get; set; }
        public ImageCollectionImageOptions ImageOptions { get; } = new ImageCollectionImageOptions();
    }
    public class CustomHeaderButtonCollection : System.Collections.ObjectModel.Collection<CustomHeaderButton>
    {
        public void AddRange(CustomHeaderButton[] buttons) { foreach (var b in buttons) Add(b); }
    }
}
