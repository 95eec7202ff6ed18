// Stands in for DevExpress.XtraBars: item links (an item shown in a bar, group, menu or status bar) and their collections.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Linq;
using DevExpress.XtraBars.Ribbon;

namespace DevExpress.XtraBars
{
    public class BarItemLink
    {
        internal BarItemLinkCollection Owner;
        private bool visible = true, enabled = true;
        internal BarItemLink(BarItem item) { Item = item; }

        public BarItem Item { get; }
        public bool Visible { get => visible; set { visible = value; Refresh(); } }
        public bool Enabled { get => enabled; set { enabled = value; Refresh(); } }
        private void Refresh() { if (ShownBy != null && !ShownBy.IsDisposed) Item?.Apply(ShownBy, this); }
        public bool BeginGroup { get; set; }
        public string Caption { get; set; }
        public string DisplayCaption => string.IsNullOrEmpty(Caption) ? Item?.Caption : Caption;
        public RibbonItemStyles UserRibbonStyle { get; set; }
        public RibbonItemStyles ActualRibbonStyle => UserRibbonStyle != RibbonItemStyles.Default ? UserRibbonStyle : Item?.RibbonStyle ?? RibbonItemStyles.Default;
        /// <summary>Screen bounds of the control showing the link, or empty while it is not shown.</summary>
        public Rectangle ScreenBounds
        {
            get
            {
                var shown = ShownBy;
                if (shown?.Owner == null || shown.Owner.IsDisposed || !shown.Owner.IsHandleCreated) return Rectangle.Empty;
                return shown.Owner.RectangleToScreen(shown.Bounds);
            }
        }
        internal System.Windows.Forms.ToolStripItem ShownBy;

        public void Remove() { Owner?.Remove(this); }
    }

    public class BarItemLinkCollection : Collection<BarItemLink>
    {
        internal readonly object OwnerObject;
        internal event EventHandler Changed;
        internal BarItemLinkCollection(object owner) { OwnerObject = owner; }

        internal void NotifyChanged() { Changed?.Invoke(this, EventArgs.Empty); }

        public BarItemLink Add(BarItem item) => Add(item, false);
        public BarItemLink Add(BarItem item, bool beginGroup)
        {
            var link = new BarItemLink(item) { BeginGroup = beginGroup };
            base.Add(link);
            return link;
        }
        public BarItemLink Insert(int index, BarItem item)
        {
            var link = new BarItemLink(item);
            base.Insert(index, link);
            return link;
        }
        public void AddRange(BarItem[] items) { foreach (var i in items) Add(i); }
        public bool Remove(BarItem item)
        {
            var link = this.FirstOrDefault(l => l.Item == item);
            return link != null && base.Remove(link);
        }
        public BarItemLink[] ToArray() => this.ToList().ToArray();

        protected override void InsertItem(int index, BarItemLink link)
        {
            base.InsertItem(index, link);
            if (OwnerObject != null) { link.Owner = this; link.Item?.Links.Track(link); }
            NotifyChanged();
        }
        protected override void RemoveItem(int index)
        {
            var link = this[index];
            base.RemoveItem(index);
            if (OwnerObject != null) { link.Owner = null; link.Item?.Links.Untrack(link); }
            NotifyChanged();
        }
        protected override void ClearItems()
        {
            if (OwnerObject != null) foreach (var l in this) { l.Owner = null; l.Item?.Links.Untrack(l); }
            base.ClearItems();
            NotifyChanged();
        }
        protected override void SetItem(int index, BarItemLink link) { RemoveItem(index); InsertItem(index, link); }

        // An item's own Links list only mirrors the links that hold it.
        internal void Track(BarItemLink link) { Items.Add(link); }
        internal void Untrack(BarItemLink link) { Items.Remove(link); }
    }

    /// <summary>A designer's record of one link: the item and whether a group starts before it.</summary>
    public class LinkPersistInfo
    {
        public LinkPersistInfo(BarItem item) : this(item, false) { }
        public LinkPersistInfo(BarItem item, bool beginGroup) { Item = item; BeginGroup = beginGroup; }
        public BarItem Item { get; set; }
        public bool BeginGroup { get; set; }
    }

    /// <summary>The designer's link list: what is added here becomes links of the owner.</summary>
    public class LinksInfo
    {
        private readonly BarItemLinkCollection links;
        internal LinksInfo(BarItemLinkCollection links) { this.links = links; }
        /// <summary>
        /// Each added record becomes a link at once and is not kept, while the DevExpress LinksInfo
        /// is a collection that holds the records.
        /// </summary>
        public void Add(LinkPersistInfo info) { if (info?.Item != null) links.Add(info.Item, info.BeginGroup); }
        public void AddRange(LinkPersistInfo[] infos) { foreach (var i in infos) Add(i); }
    }

    /// <summary>A list of items that tells its owner when it changes.</summary>
    public class BarItems : Collection<BarItem>
    {
        internal event EventHandler Changed;
        internal Action<BarItem> Added, Removed;
        public void AddRange(BarItem[] items) { foreach (var i in items) if (i != null && !Contains(i)) Add(i); }
        public BarItem this[string name] => this.FirstOrDefault(i => i.Name == name);
        protected override void InsertItem(int index, BarItem item)
        {
            base.InsertItem(index, item);
            Added?.Invoke(item);
            Changed?.Invoke(this, EventArgs.Empty);
        }
        protected override void RemoveItem(int index)
        {
            var item = this[index];
            base.RemoveItem(index);
            Removed?.Invoke(item);
            Changed?.Invoke(this, EventArgs.Empty);
        }
        protected override void ClearItems()
        {
            var old = this.ToList();
            base.ClearItems();
            foreach (var i in old) Removed?.Invoke(i);
            Changed?.Invoke(this, EventArgs.Empty);
        }
    }
}
