// Stands in for DevExpress.XtraTabbedMdi: keeps a page for each MDI child of its parent form and follows the active child.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraTabbedMdi
{
    public class XtraMdiTabPage
    {
        internal XtraMdiTabPage(Form child) { MdiChild = child; }
        public Form MdiChild { get; }
        public string Text { get => MdiChild.Text; set => MdiChild.Text = value; }
        public Image Image { get; set; }
        public XtraTab.XtraTabPageImageOptions ImageOptions { get; } = new XtraTab.XtraTabPageImageOptions();
        public bool ShowCloseButton { get; set; } = true;
        public bool AllowPin { get; set; }
        public int MaxTabPageWidth { get; set; }
        public string Tooltip { get; set; }
        public object Tag { get; set; }
        public XtraTab.PageAppearance Appearance { get; } = new XtraTab.PageAppearance();
    }

    public class MdiTabPageEventArgs : EventArgs
    {
        public MdiTabPageEventArgs(XtraMdiTabPage page) { Page = page; }
        public XtraMdiTabPage Page { get; }
    }
    public delegate void MdiTabPageEventHandler(object sender, MdiTabPageEventArgs e);

    public class XtraMdiTabPageCollection : List<XtraMdiTabPage>
    {
        public XtraMdiTabPage this[Form child] => Find(p => p.MdiChild == child);
    }

    public class XtraTabbedMdiHitInfo
    {
        public object Page { get; set; }
        public XtraTab.ViewInfo.XtraTabHitTest HitTest { get; set; }
    }

    public class XtraTabbedMdiManager : Component
    {
        private Form mdiParent;
        private XtraMdiTabPage selected;
        public XtraTabbedMdiManager() { }
        public XtraTabbedMdiManager(IContainer container) { container?.Add(this); }
        public XtraMdiTabPageCollection Pages { get; } = new XtraMdiTabPageCollection();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public XtraTab.PageAppearance AppearancePage { get; } = new XtraTab.PageAppearance();
        public XtraTab.ClosePageButtonShowMode ClosePageButtonShowMode { get; set; }
        public DefaultBoolean ShowToolTips { get; set; }
        public event MdiTabPageEventHandler PageAdded;
        public event MdiTabPageEventHandler PageRemoved;
        public event EventHandler SelectedPageChanged;
        /// <summary>
        /// No tab strip is drawn in this stub, so MouseUp and MouseDown are never raised, unlike
        /// DevExpress, which raises them for clicks on its tab headers.
        /// </summary>
        public event MouseEventHandler MouseUp;
        public event MouseEventHandler MouseDown;

        public Form MdiParent
        {
            get => mdiParent;
            set
            {
                if (mdiParent == value) return;
                if (mdiParent != null) mdiParent.MdiChildActivate -= OnChildActivate;
                mdiParent = value;
                Pages.Clear(); selected = null;
                if (mdiParent != null) { mdiParent.MdiChildActivate += OnChildActivate; OnChildActivate(mdiParent, EventArgs.Empty); }
            }
        }

        public XtraMdiTabPage SelectedPage
        {
            get => selected;
            set { if (value != null && Pages.Contains(value)) value.MdiChild.Activate(); }
        }

        /// <summary>
        /// This stub always reports no hit with a null Page, while DevExpress returns the tab page
        /// under the point.
        /// </summary>
        public XtraTabbedMdiHitInfo CalcHitInfo(Point point) => new XtraTabbedMdiHitInfo { Page = null, HitTest = XtraTab.ViewInfo.XtraTabHitTest.None };

        /// <summary>Adds pages for new children, drops pages of closed ones and follows the active child.</summary>
        private void OnChildActivate(object sender, EventArgs e)
        {
            var children = mdiParent.MdiChildren;
            foreach (var gone in Pages.Where(p => !children.Contains(p.MdiChild) || p.MdiChild.IsDisposed).ToList())
            { Pages.Remove(gone); PageRemoved?.Invoke(this, new MdiTabPageEventArgs(gone)); }
            foreach (var child in children.Where(c => Pages[c] == null))
            {
                var page = new XtraMdiTabPage(child);
                Pages.Add(page);
                child.FormClosed += (s, a) => { if (Pages.Remove(page)) { PageRemoved?.Invoke(this, new MdiTabPageEventArgs(page)); if (selected == page) { selected = null; SelectedPageChanged?.Invoke(this, EventArgs.Empty); } } };
                PageAdded?.Invoke(this, new MdiTabPageEventArgs(page));
            }
            var active = mdiParent.ActiveMdiChild == null ? null : Pages[mdiParent.ActiveMdiChild];
            if (active != selected) { selected = active; SelectedPageChanged?.Invoke(this, EventArgs.Empty); }
        }

        protected override void Dispose(bool disposing) { if (disposing) MdiParent = null; base.Dispose(disposing); }
    }
}
