// Stands in for DevExpress DevExpress.Utils and DevExpress.Utils.Menu (borrowed until the editors stand-in provides these; delete on merge).
using System;
using System.Drawing;

namespace DevExpress.Utils
{
    public enum FormatType { None, Numeric, DateTime, Custom }
    public enum HorzAlignment { Default, Near, Center, Far }
    public enum VertAlignment { Default, Top, Center, Bottom }
    public enum WordWrap { Default, Wrap, NoWrap }
    public enum DefaultBoolean { True = 0, False = 1, Default = 2 }
    public enum EditorShowMode { Default, MouseDown, MouseUp, Click, MouseDownFocused }

    public class FormatInfo
    {
        public FormatType FormatType { get; set; }
        public string FormatString { get; set; } = "";
        public IFormatProvider Format { get; set; }
        public string GetDisplayText(object value)
        {
            if (value == null || value is DBNull) return "";
            if (!string.IsNullOrEmpty(FormatString) && FormatType != FormatType.None)
            {
                string f = FormatString.Contains("{") ? FormatString : "{0:" + FormatString + "}";
                try { return string.Format(Format, f, value); } catch (FormatException) { }
            }
            return Convert.ToString(value);
        }
    }

    public class TextOptions
    {
        public HorzAlignment HAlignment { get; set; }
        public VertAlignment VAlignment { get; set; }
        public WordWrap WordWrap { get; set; }
    }

    public class AppearanceOptions
    {
        public bool UseFont { get; set; }
        public bool UseForeColor { get; set; }
        public bool UseBackColor { get; set; }
        public bool UseTextOptions { get; set; }
        public bool UseBorderColor { get; set; }
    }

    public class AppearanceObject
    {
        Font font; Color fore, back;
        public AppearanceOptions Options { get; } = new AppearanceOptions();
        public TextOptions TextOptions { get; } = new TextOptions();
        public Font Font { get => font; set { font = value; Options.UseFont = value != null; } }
        public Color ForeColor { get => fore; set { fore = value; Options.UseForeColor = !value.IsEmpty; } }
        public Color BackColor { get => back; set { back = value; Options.UseBackColor = !value.IsEmpty; } }
        public Color BackColor2 { get; set; }
        public Color BorderColor { get; set; }
        public FontStyle FontStyleDelta { get; set; }
        public float FontSizeDelta { get; set; }
        public void Assign(AppearanceObject source)
        {
            if (source == null) return;
            font = source.font; fore = source.fore; back = source.back; BackColor2 = source.BackColor2; BorderColor = source.BorderColor;
            FontStyleDelta = source.FontStyleDelta; FontSizeDelta = source.FontSizeDelta;
            Options.UseFont = source.Options.UseFont; Options.UseForeColor = source.Options.UseForeColor; Options.UseBackColor = source.Options.UseBackColor;
            TextOptions.HAlignment = source.TextOptions.HAlignment; TextOptions.VAlignment = source.TextOptions.VAlignment; TextOptions.WordWrap = source.TextOptions.WordWrap;
        }
    }
}

namespace DevExpress.Utils
{
    public class LayoutAllowEventArgs : EventArgs
    {
        public LayoutAllowEventArgs(string previousVersion) { PreviousVersion = previousVersion; }
        public string PreviousVersion { get; }
        public bool Allow { get; set; } = true;
    }
    public delegate void LayoutAllowEventHandler(object sender, LayoutAllowEventArgs e);
}

namespace DevExpress.Utils.Menu
{
    using System.Collections.Generic;
    using System.Windows.Forms;

    public class DXMenuItem
    {
        public DXMenuItem() { }
        public DXMenuItem(string caption) { Caption = caption; }
        public DXMenuItem(string caption, EventHandler click) : this(caption) { if (click != null) Click += click; }
        public DXMenuItem(string caption, EventHandler click, Image image) : this(caption, click) { Image = image; }
        public string Caption { get; set; }
        public bool BeginGroup { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public object Tag { get; set; }
        public Image Image { get; set; }
        public event EventHandler Click;
        public void PerformClick() => Click?.Invoke(this, EventArgs.Empty);
        internal virtual ToolStripItem ToStripItem()
        {
            var t = new ToolStripMenuItem(Caption, Image) { Enabled = Enabled, Visible = Visible, Tag = this };
            t.Click += (s, e) => PerformClick();
            return t;
        }
    }

    public class DXMenuCheckItem : DXMenuItem
    {
        public DXMenuCheckItem() { }
        public DXMenuCheckItem(string caption) : base(caption) { }
        public DXMenuCheckItem(string caption, bool check) : base(caption) { Checked = check; }
        public bool Checked { get; set; }
        public event EventHandler CheckedChanged;
        internal override ToolStripItem ToStripItem()
        {
            var t = (ToolStripMenuItem)base.ToStripItem();
            t.Checked = Checked;
            t.Click += (s, e) => { Checked = !Checked; CheckedChanged?.Invoke(this, EventArgs.Empty); };
            return t;
        }
    }

    public class DXSubMenuItem : DXMenuItem
    {
        public DXSubMenuItem() { }
        public DXSubMenuItem(string caption) : base(caption) { }
        public DXMenuItemCollection Items { get; } = new DXMenuItemCollection();
        internal override ToolStripItem ToStripItem()
        {
            var t = (ToolStripMenuItem)base.ToStripItem();
            foreach (DXMenuItem i in Items) { if (i.BeginGroup) t.DropDownItems.Add(new ToolStripSeparator()); t.DropDownItems.Add(i.ToStripItem()); }
            return t;
        }
    }

    public class DXPopupMenu : DXSubMenuItem
    {
        public DXPopupMenu() { }
        public DXPopupMenu(EventHandler beforePopup) { }
        /// <summary>The menu as a WinForms context menu.</summary>
        public ContextMenuStrip ToContextMenu()
        {
            var m = new ContextMenuStrip { RightToLeft = RightToLeft.Inherit };
            foreach (DXMenuItem i in Items) { if (i.BeginGroup && m.Items.Count > 0) m.Items.Add(new ToolStripSeparator()); m.Items.Add(i.ToStripItem()); }
            return m;
        }
    }

    public class DXMenuItemCollection : System.Collections.CollectionBase, IEnumerable<DXMenuItem>
    {
        public DXMenuItem this[int index] => (DXMenuItem)InnerList[index];
        public DXMenuItem Add(DXMenuItem item) { InnerList.Add(item); return item; }
        public void AddRange(DXMenuItem[] items) { foreach (var i in items) Add(i); }
        public void Insert(int index, DXMenuItem item) => InnerList.Insert(index, item);
        public void Remove(DXMenuItem item) => InnerList.Remove(item);
        public bool Contains(DXMenuItem item) => InnerList.Contains(item);
        public int IndexOf(DXMenuItem item) => InnerList.IndexOf(item);
        IEnumerator<DXMenuItem> IEnumerable<DXMenuItem>.GetEnumerator() { foreach (DXMenuItem i in InnerList) yield return i; }
    }
}

namespace DevExpress.Utils.Localization
{
    /// <summary>Base of the localizers: maps an id to its display text.</summary>
    public abstract class XtraLocalizer<T> where T : struct
    {
        public virtual string GetLocalizedString(T id) => DevExpress.XtraGrid.Localization.DefaultTexts.Get(id.ToString());
        public virtual string Language => "English";
    }
}
