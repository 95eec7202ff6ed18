// Stands in for DevExpress.XtraEditors.ButtonPanel / ButtonsPanelControl (header buttons of a group control)
// and for the button event arguments of DevExpress.XtraBars.Docking2010 that those buttons raise.
using System;
using System.Collections.ObjectModel;
using DevExpress.Utils;
using DevExpress.XtraBars.Docking2010;

namespace DevExpress.XtraBars.Docking2010
{
    public enum ButtonStyle { PushButton, CheckButton }

    public class BaseButtonEventArgs : EventArgs
    {
        public BaseButtonEventArgs(XtraEditors.ButtonPanel.IBaseButton button) { Button = button; }
        public XtraEditors.ButtonPanel.IBaseButton Button { get; }
    }
    public delegate void BaseButtonEventHandler(object sender, BaseButtonEventArgs e);
}

namespace DevExpress.XtraEditors.ButtonPanel
{
    public interface IBaseButton
    {
        string Caption { get; set; }
        bool Checked { get; set; }
        bool Visible { get; set; }
        bool Enabled { get; set; }
    }

    public class BaseButtonCollection : Collection<IBaseButton>
    {
        public event EventHandler CollectionChanged;
        public void AddRange(IBaseButton[] buttons) { foreach (var b in buttons) Add(b); }
        protected override void InsertItem(int index, IBaseButton item) { base.InsertItem(index, item); CollectionChanged?.Invoke(this, EventArgs.Empty); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); CollectionChanged?.Invoke(this, EventArgs.Empty); }
        protected override void ClearItems() { base.ClearItems(); CollectionChanged?.Invoke(this, EventArgs.Empty); }
    }
}

namespace DevExpress.XtraEditors.ButtonsPanelControl
{
    public class ButtonImageOptions : ImageCollectionImageOptions { }

    /// <summary>A caption button of a group control; a check button raises the group's checked/unchecked events when toggled.</summary>
    public class GroupBoxButton : ButtonPanel.IBaseButton
    {
        private bool isChecked;
        public GroupBoxButton() { }
        public GroupBoxButton(string caption, bool useCaption, ButtonImageOptions imageOptions, bool isCheckButton, string toolTip)
        { Caption = caption; UseCaption = useCaption; ImageOptions = imageOptions ?? new ButtonImageOptions(); Style = isCheckButton ? ButtonStyle.CheckButton : ButtonStyle.PushButton; ToolTip = toolTip; }
        public GroupBoxButton(string caption, bool useCaption, ButtonImageOptions imageOptions, ButtonStyle style, string toolTip, int width, bool enabled,
            SuperToolTip superTip, bool visible, bool isChecked, bool isLeft, object tag, int groupIndex)
            : this(caption, useCaption, imageOptions, style == ButtonStyle.CheckButton, toolTip)
        { Width = width; Enabled = enabled; SuperTip = superTip; Visible = visible; this.isChecked = isChecked; IsLeft = isLeft; Tag = tag; GroupIndex = groupIndex; }

        public string Caption { get; set; } = "";
        public bool UseCaption { get; set; } = true;
        public ButtonImageOptions ImageOptions { get; set; } = new ButtonImageOptions();
        public ButtonStyle Style { get; set; }
        public string ToolTip { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public int Width { get; set; } = -1;
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public bool IsLeft { get; set; }
        public object Tag { get; set; }
        public int GroupIndex { get; set; } = -1;
        internal GroupControl Owner { get; set; }
        /// <summary>
        /// Setting Checked here never clears other check buttons that have the same GroupIndex; in
        /// DevExpress, check buttons that share a group index act as a radio group.
        /// </summary>
        public bool Checked
        {
            get => isChecked;
            set { if (isChecked == value) return; isChecked = value; Owner?.RaiseCustomButtonChecked(new BaseButtonEventArgs(this), value); Owner?.Invalidate(); }
        }
    }
}
