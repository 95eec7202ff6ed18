// Stands in for DevExpress.XtraLayout: a panel that places its controls by a tree of layout items
// (table groups by row/column definitions, regular groups by the items' bounds) and draws the item captions.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraLayout.Utils;

namespace DevExpress.XtraLayout.Utils
{
    public enum LayoutMode { Regular, Table, Flow }
    public enum LayoutVisibility { Always, Never, OnlyInCustomization, OnlyInRuntime }

    public struct Padding
    {
        public Padding(int all) : this(all, all, all, all) { }
        public Padding(int left, int right, int top, int bottom) { Left = left; Right = right; Top = top; Bottom = bottom; }
        public int Left { get; set; }
        public int Right { get; set; }
        public int Top { get; set; }
        public int Bottom { get; set; }
        public int All { get => Left == Right && Left == Top && Left == Bottom ? Left : -1; set { Left = Right = Top = Bottom = value; } }
        public int Width => Left + Right;
        public int Height => Top + Bottom;
        public static Padding Empty => new Padding(0);
        public static implicit operator Padding(System.Windows.Forms.Padding p) => new Padding(p.Left, p.Right, p.Top, p.Bottom);
        internal Rectangle Deflate(Rectangle r) => new Rectangle(r.X + Left, r.Y + Top, Math.Max(0, r.Width - Width), Math.Max(0, r.Height - Height));
    }

    public class BaseItemCollection : Collection<BaseLayoutItem>
    {
        internal LayoutGroup Owner { get; set; }
        public void AddRange(BaseLayoutItem[] items) { foreach (var i in items) Add(i); }
        public BaseLayoutItem FindByName(string name) { foreach (var i in this) if (i.Name == name) return i; return null; }
        protected override void InsertItem(int index, BaseLayoutItem item)
        {
            item.Parent?.Items.Remove(item);
            base.InsertItem(index, item); item.Parent = Owner; Owner?.Changed();
        }
        protected override void RemoveItem(int index) { this[index].Parent = null; base.RemoveItem(index); Owner?.Changed(); }
        protected override void ClearItems() { foreach (var i in this) i.Parent = null; base.ClearItems(); Owner?.Changed(); }
    }
}

namespace DevExpress.XtraLayout
{
    public enum TextAlignModeItem { UseParentOptions, AutoSize, CustomSize, AutoSizeDefault }
    public enum SizeConstraintsType { Default, SupportHorzAlignment, Custom }

    public class RowDefinition
    {
        public RowDefinition() { }
        public RowDefinition(double height, SizeType sizeType) { Height = height; SizeType = sizeType; }
        public double Height { get; set; } = 20;
        public SizeType SizeType { get; set; } = SizeType.Absolute;
    }

    public class ColumnDefinition
    {
        public ColumnDefinition() { }
        public ColumnDefinition(double width, SizeType sizeType) { Width = width; SizeType = sizeType; }
        public double Width { get; set; } = 20;
        public SizeType SizeType { get; set; } = SizeType.Absolute;
    }

    public class RowDefinitions : List<RowDefinition> { }
    public class ColumnDefinitions : List<ColumnDefinition> { }

    public class OptionsTableLayoutGroup
    {
        public RowDefinitions RowDefinitions { get; } = new RowDefinitions();
        public ColumnDefinitions ColumnDefinitions { get; } = new ColumnDefinitions();
    }

    public class OptionsTableLayoutItem
    {
        public int RowIndex { get; set; }
        public int ColumnIndex { get; set; }
        public int RowSpan { get; set; } = 1;
        public int ColumnSpan { get; set; } = 1;
    }

    public abstract class BaseLayoutItem : Component, ISupportInitialize
    {
        private string text = "";
        private LayoutVisibility visibility;
        public string Name { get; set; } = "";
        public virtual string Text { get => text; set { text = value ?? ""; Changed(); } }
        public string CustomizationFormText { get; set; }
        public bool TextVisible { get; set; } = true;
        public Locations TextLocation { get; set; }
        public Size TextSize { get; set; }
        public int TextToControlDistance { get; set; } = 5;
        public TextAlignModeItem TextAlignMode { get; set; }
        public Utils.Padding Padding { get; set; } = new Utils.Padding(2);
        public Utils.Padding Spacing { get; set; }
        public Point Location { get; set; }
        public Size Size { get; set; }
        public int Width { get => Size.Width; set => Size = new Size(value, Size.Height); }
        public int Height { get => Size.Height; set => Size = new Size(Size.Width, value); }
        /// <summary>
        /// MinSize, MaxSize and SizeConstraintsType are only stored, and the layout below never
        /// clamps an item to them, unlike DevExpress, which keeps items within custom size
        /// constraints.
        /// </summary>
        public Size MinSize { get; set; }
        public Size MaxSize { get; set; }
        public SizeConstraintsType SizeConstraintsType { get; set; }
        public AppearanceObject AppearanceItemCaption { get; } = new AppearanceObject();
        public OptionsTableLayoutItem OptionsTableLayoutItem { get; } = new OptionsTableLayoutItem();
        public bool AllowHotTrack { get; set; }
        public object Tag { get; set; }
        public LayoutGroup Parent { get; internal set; }
        public bool IsDisposed { get; private set; }
        public ImageCollectionImageOptions ImageOptions { get; } = new ImageCollectionImageOptions();
        public LayoutVisibility Visibility { get => visibility; set { visibility = value; Changed(); } }
        public bool Visible => visibility == LayoutVisibility.Always || visibility == LayoutVisibility.OnlyInRuntime;
        public bool IsHidden => !Visible;
        public virtual LayoutControl Owner => Parent?.Owner;
        public void HideToCustomization() { Visibility = LayoutVisibility.Never; }
        internal void Changed() { var o = Owner; if (o != null && !o.IsDisposed && !o.Disposing) o.PerformLayout(); }
        public void BeginInit() { }
        public void EndInit() { }
        protected override void Dispose(bool disposing) { IsDisposed = true; if (disposing) Parent?.Items.Remove(this); base.Dispose(disposing); }

        /// <summary>Where the caption was placed at the last layout, relative to the layout control.</summary>
        internal Rectangle CaptionBounds { get; set; }
    }

    public class LayoutControlItem : BaseLayoutItem
    {
        private Control control;
        public LayoutControlItem() { }
        public LayoutControlItem(LayoutControl layoutControl, Control control) { Control = control; layoutControl?.Root.Items.Add(this); }
        public Control Control
        {
            get => control;
            set { control = value; if (value != null && Owner != null && value.Parent != Owner) Owner.Controls.Add(value); Changed(); }
        }
        public VertAlignment ContentVertAlignment { get; set; }
    }

    public class SimpleLabelItem : BaseLayoutItem { }
    public class EmptySpaceItem : BaseLayoutItem { public EmptySpaceItem() { TextVisible = false; } }
    /// <summary>
    /// A separator draws no line in this stub and only takes a blank slot one text line high,
    /// unlike DevExpress, which draws a thin separating line.
    /// </summary>
    public class SimpleSeparator : BaseLayoutItem { }

    public class LayoutGroup : BaseLayoutItem
    {
        internal LayoutControl OwnerControl;
        public LayoutGroup() { Items = new BaseItemCollection { Owner = this }; Padding = new Utils.Padding(5); }
        public BaseItemCollection Items { get; }
        public LayoutMode LayoutMode { get; set; }
        public bool GroupBordersVisible { get; set; } = true;
        public DevExpress.Utils.DefaultBoolean EnableIndentsWithoutBorders { get; set; } = DevExpress.Utils.DefaultBoolean.Default;
        public bool ExpandButtonVisible { get; set; }
        /// <summary>
        /// Expanded is only stored: a collapsed group still lays out and shows all its items here,
        /// while DevExpress hides the content of a collapsed group.
        /// </summary>
        public bool Expanded { get; set; } = true;
        public FlowDirection FlowDirection { get; set; }
        public OptionsTableLayoutGroup OptionsTableLayoutGroup { get; } = new OptionsTableLayoutGroup();
        public override LayoutControl Owner => OwnerControl ?? Parent?.Owner;

        public LayoutControlItem AddItem(string text, Control control) { var i = new LayoutControlItem { Text = text }; Items.Add(i); i.Control = control; return i; }
        public LayoutControlItem AddItem() { var i = new LayoutControlItem(); Items.Add(i); return i; }
        public BaseLayoutItem AddItem(BaseLayoutItem item) { Items.Add(item); return item; }
        public LayoutControlGroup AddGroup(string text) { var g = new LayoutControlGroup { Text = text }; Items.Add(g); return g; }
        public LayoutControlGroup AddGroup() => AddGroup("");
        public void Add(BaseLayoutItem item) => Items.Add(item);
        public void Remove(BaseLayoutItem item) => Items.Remove(item);
        public void Clear() => Items.Clear();
        /// <summary>
        /// BeginUpdate does nothing on a group, so each change inside it still lays out the whole
        /// control at once, unlike DevExpress, which defers layout until EndUpdate. The control's
        /// own BeginUpdate does defer layout.
        /// </summary>
        public void BeginUpdate() { }
        public void EndUpdate() => Changed();

        internal IEnumerable<BaseLayoutItem> AllItems()
        {
            foreach (var i in Items)
            {
                yield return i;
                if (i is LayoutGroup g) foreach (var c in g.AllItems()) yield return c;
            }
        }
    }

    public class LayoutControlGroup : LayoutGroup
    {
        public LayoutControlGroup() { }
    }

    /// <summary>
    /// A tabbed group here is a plain group. All its pages are laid out and shown together, stacked
    /// or placed by their bounds, not as DevExpress tabs that show one page at a time.
    /// </summary>
    public class TabbedControlGroup : LayoutGroup { }

    public class OptionsFocus { public bool EnableAutoTabOrder { get; set; } = true; }
    public class LayoutOptionsView { public bool RightToLeftMirroringApplied { get; set; } }
    public class LayoutAppearanceCollection
    {
        public AppearanceObject Control { get; } = new AppearanceObject();
        public AppearanceObject ControlDisabled { get; } = new AppearanceObject();
    }

    public class LayoutControl : Panel, ISupportInitialize, DevExpress.XtraEditors.IStyleController
    {
        private LayoutControlGroup root;
        private int updating;
        public LayoutControl() { SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer, true); }
        public LayoutControlGroup Root
        {
            get { if (root == null) Root = new LayoutControlGroup { GroupBordersVisible = false, TextVisible = false }; return root; }
            set { if (root != null) root.OwnerControl = null; root = value; if (root != null) root.OwnerControl = this; PerformLayout(); }
        }
        public OptionsFocus OptionsFocus { get; } = new OptionsFocus();
        public LayoutOptionsView OptionsView { get; } = new LayoutOptionsView();
        public LayoutAppearanceCollection Appearance { get; } = new LayoutAppearanceCollection();
        public bool AllowCustomization { get; set; } = true;
        public object MenuManager { get; set; }
        public object StyleController { get; set; }
        public IEnumerable<BaseLayoutItem> Items => Root.AllItems();

        public LayoutControlItem AddItem(string text, Control control) => Root.AddItem(text, control);
        public LayoutControlGroup AddGroup(string text) => Root.AddGroup(text);
        public BaseLayoutItem GetItemByControl(Control control) => Items.OfType<LayoutControlItem>().FirstOrDefault(i => i.Control == control);
        public void BeginUpdate() => updating++;
        public void EndUpdate() { if (--updating <= 0) { updating = 0; PerformLayout(); Invalidate(); } }
        public void BestFit() => PerformLayout();
        public void BeginInit() => updating++;
        public void EndInit() => EndUpdate();

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            if (updating > 0 || root == null) return;
            var inner = Utils.Padding.Empty.Deflate(DisplayRectangle);
            ArrangeGroup(root, inner);
            Invalidate();
        }

        private bool Rtl => RightToLeft == RightToLeft.Yes;
        private Rectangle Mirror(Rectangle r) => Rtl ? new Rectangle(ClientSize.Width - r.Right, r.Y, r.Width, r.Height) : r;

        private void ArrangeGroup(LayoutGroup g, Rectangle r)
        {
            bool caption = g.GroupBordersVisible && g.TextVisible && g != root;
            var inner = g.Padding.Deflate(r);
            // Only the caption text of a group is drawn (see OnPaint), and no border frame is
            // painted around the group, unlike DevExpress group borders.
            if (caption) { int h = Font.Height + 6; g.CaptionBounds = Mirror(new Rectangle(r.X, r.Y, r.Width, h)); inner = new Rectangle(inner.X, inner.Y + h, inner.Width, Math.Max(0, inner.Height - h)); }
            else g.CaptionBounds = Rectangle.Empty;
            var items = g.Items.Where(i => i.Visible).ToList();
            foreach (var hidden in g.Items.Where(i => !i.Visible)) Hide(hidden);
            // Flow mode gets no wrapping here and is handled like Regular: items are placed by
            // their bounds when any item has a size, otherwise one item per full-width row,
            // whereas DevExpress flows items side by side and wraps them.
            if (g.LayoutMode == LayoutMode.Table) ArrangeTable(g, items, inner);
            else if (items.Any(i => !i.Size.IsEmpty)) foreach (var i in items) ArrangeItem(i, new Rectangle(inner.X + i.Location.X, inner.Y + i.Location.Y, i.Size.Width > 0 ? i.Size.Width : inner.Width, i.Size.Height > 0 ? i.Size.Height : PreferredHeight(i)));
            else
            {
                int y = inner.Y;
                foreach (var i in items) { int h = PreferredHeight(i); ArrangeItem(i, new Rectangle(inner.X, y, inner.Width, h)); y += h; }
            }
        }

        private void Hide(BaseLayoutItem item)
        {
            item.CaptionBounds = Rectangle.Empty;
            if (item is LayoutControlItem li && li.Control != null) li.Control.Visible = false;
            if (item is LayoutGroup g) foreach (var c in g.Items) Hide(c);
        }

        private int PreferredHeight(BaseLayoutItem i)
        {
            if (i is LayoutControlItem li && li.Control != null) return li.Control.Height + i.Padding.Height;
            if (i is LayoutGroup g) return g.Items.Where(x => x.Visible).Sum(PreferredHeight) + g.Padding.Height + (g.GroupBordersVisible && g.TextVisible ? Font.Height + 6 : 0);
            return Font.Height + i.Padding.Height + 4;
        }

        private static int[] Sizes(IList<double> values, IList<SizeType> types, int total)
        {
            var result = new int[values.Count];
            double fixedSum = 0, percentSum = 0;
            for (int i = 0; i < values.Count; i++) if (types[i] == SizeType.Percent) percentSum += values[i]; else fixedSum += values[i];
            double rest = Math.Max(0, total - fixedSum);
            for (int i = 0; i < values.Count; i++)
                result[i] = (int)Math.Round(types[i] == SizeType.Percent ? (percentSum > 0 ? rest * values[i] / percentSum : 0) : values[i]);
            return result;
        }

        private void ArrangeTable(LayoutGroup g, List<BaseLayoutItem> items, Rectangle inner)
        {
            var cols = g.OptionsTableLayoutGroup.ColumnDefinitions; var rows = g.OptionsTableLayoutGroup.RowDefinitions;
            var widths = cols.Count > 0 ? Sizes(cols.Select(c => c.Width).ToList(), cols.Select(c => c.SizeType).ToList(), inner.Width) : new[] { inner.Width };
            var heights = rows.Count > 0 ? Sizes(rows.Select(c => c.Height).ToList(), rows.Select(c => c.SizeType).ToList(), inner.Height) : new[] { inner.Height };
            foreach (var i in items)
            {
                var o = i.OptionsTableLayoutItem;
                int c0 = Math.Min(o.ColumnIndex, widths.Length - 1), r0 = Math.Min(o.RowIndex, heights.Length - 1);
                int c1 = Math.Min(widths.Length, c0 + Math.Max(1, o.ColumnSpan)), r1 = Math.Min(heights.Length, r0 + Math.Max(1, o.RowSpan));
                int x = inner.X + widths.Take(c0).Sum(), y = inner.Y + heights.Take(r0).Sum();
                ArrangeItem(i, new Rectangle(x, y, widths.Skip(c0).Take(c1 - c0).Sum(), heights.Skip(r0).Take(r1 - r0).Sum()));
            }
        }

        private void ArrangeItem(BaseLayoutItem item, Rectangle r)
        {
            if (item is LayoutGroup g) { ArrangeGroup(g, r); return; }
            var inner = item.Padding.Deflate(r);
            if (item is SimpleLabelItem) { item.CaptionBounds = Mirror(inner); return; }
            item.CaptionBounds = Rectangle.Empty;
            if (!(item is LayoutControlItem li) || li.Control == null) return;
            if (li.Control.Parent != this) Controls.Add(li.Control);
            if (item.TextVisible && item.Text.Length > 0)
            {
                var font = item.AppearanceItemCaption.Options.UseFont ? item.AppearanceItemCaption.Font : Font;
                if (item.TextLocation == Locations.Top || item.TextLocation == Locations.Bottom)
                {
                    int h = item.TextSize.Height > 0 && item.TextAlignMode == TextAlignModeItem.CustomSize ? item.TextSize.Height : font.Height + 2;
                    item.CaptionBounds = Mirror(new Rectangle(inner.X, item.TextLocation == Locations.Top ? inner.Y : inner.Bottom - h, inner.Width, h));
                    inner = new Rectangle(inner.X, item.TextLocation == Locations.Top ? inner.Y + h + item.TextToControlDistance : inner.Y, inner.Width, Math.Max(0, inner.Height - h - item.TextToControlDistance));
                }
                else
                {
                    // Each caption width comes from the item's own TextSize or measured text, so
                    // captions of sibling items are not aligned to one shared width, as DevExpress
                    // aligns them by default.
                    int w = item.TextSize.Width > 0 ? item.TextSize.Width : TextRenderer.MeasureText(item.Text, font).Width;
                    bool right = item.TextLocation == Locations.Right;
                    item.CaptionBounds = Mirror(new Rectangle(right ? inner.Right - w : inner.X, inner.Y, w, inner.Height));
                    int d = w + item.TextToControlDistance;
                    inner = new Rectangle(right ? inner.X : inner.X + d, inner.Y, Math.Max(0, inner.Width - d), inner.Height);
                }
            }
            var c = li.Control;
            // Only Center is honoured. Bottom and the other alignments leave the control filling
            // the whole area, whereas DevExpress places a Bottom-aligned control at the bottom.
            if (li.ContentVertAlignment == VertAlignment.Center && c.Height < inner.Height && !(c is ScrollableControl))
                inner = new Rectangle(inner.X, inner.Y + (inner.Height - c.Height) / 2, inner.Width, c.Height);
            c.Bounds = Mirror(inner);
            c.Visible = true;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (root == null) return;
            foreach (var i in new[] { (BaseLayoutItem)root }.Concat(root.AllItems()))
            {
                if (i.CaptionBounds.IsEmpty || !i.Visible) continue;
                var a = i.AppearanceItemCaption;
                var font = a.Options.UseFont ? a.Font : Font;
                var flags = TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis;
                var h = a.Options.UseTextOptions ? a.TextOptions.HAlignment : HorzAlignment.Near;
                flags |= h == HorzAlignment.Center ? TextFormatFlags.HorizontalCenter : (h == HorzAlignment.Far) != Rtl ? TextFormatFlags.Right : TextFormatFlags.Left;
                if (Rtl) flags |= TextFormatFlags.RightToLeft;
                TextRenderer.DrawText(e.Graphics, i.Text, font, i.CaptionBounds, a.ForeColor.IsEmpty ? ForeColor : a.ForeColor, flags);
            }
        }
    }
}
