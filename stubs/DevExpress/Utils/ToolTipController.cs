// Stands in for DevExpress.Utils tooltips: a controller that asks its handlers for the tip to show, and super tips that hold their items.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public class ToolTipController : Component
    {
        private readonly ToolTip tip = new ToolTip();
        public ToolTipController() { }
        public ToolTipController(IContainer container) { container?.Add(this); }
        public int InitialDelay { get => tip.InitialDelay; set => tip.InitialDelay = value; }
        public int AutoPopDelay { get => tip.AutoPopDelay; set => tip.AutoPopDelay = value; }
        public int ReshowDelay { get => tip.ReshowDelay; set => tip.ReshowDelay = value; }
        public bool Active { get => tip.Active; set => tip.Active = value; }
        /// <summary>
        /// AllowHtmlText, Rounded, ToolTipType, IconType, ToolTipLocation and Appearance are only
        /// stored and never change the shown tip, which is a plain WinForms ToolTip; DevExpress
        /// draws its tips with these settings.
        /// </summary>
        public bool AllowHtmlText { get; set; }
        public bool Rounded { get; set; }
        public ToolTipType ToolTipType { get; set; }
        public ToolTipIconType IconType { get; set; }
        public ToolTipLocation ToolTipLocation { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public event ToolTipControllerGetActiveObjectInfoEventHandler GetActiveObjectInfo;
        public event ToolTipControllerBeforeShowEventHandler BeforeShow;

        /// <summary>Asks the handlers which tip belongs to a point of a control; the project's controls call this on hover.</summary>
        public ToolTipControlInfo RequestInfo(Control control, Point point)
        {
            var e = new ToolTipControllerGetActiveObjectInfoEventArgs(control, null, point);
            GetActiveObjectInfo?.Invoke(this, e);
            if (e.Info != null) ShowHint(e.Info.Text, control, point);
            return e.Info;
        }

        public void ShowHint(string text) => ShowHint(text, Form.ActiveForm, Cursor.Position);
        public void ShowHint(string text, Point location) => ShowHint(text, Form.ActiveForm, location);
        /// <summary>
        /// The title goes above the text as one plain string, where DevExpress shows the title
        /// apart from the text.
        /// </summary>
        public void ShowHint(string text, string title) => ShowHint(string.IsNullOrEmpty(title) ? text : title + Environment.NewLine + text);
        public void ShowHint(ToolTipControllerShowEventArgs args)
        {
            var be = new ToolTipControllerShowEventArgs { ToolTip = args?.ToolTip, Title = args?.Title, SuperTip = args?.SuperTip };
            BeforeShow?.Invoke(this, be);
            // The args' Title is dropped here, and a super tip shows only its items' text joined
            // by line breaks.
            ShowHint(args?.ToolTip ?? args?.SuperTip?.ToString());
        }
        /// <summary>Shows the hint at a screen point; with AutoHide off it stays until HideHint.</summary>
        public void ShowHint(ToolTipControllerShowEventArgs args, Point location)
        {
            var be = new ToolTipControllerShowEventArgs { ToolTip = args?.ToolTip, Title = args?.Title, SuperTip = args?.SuperTip, AutoHide = args?.AutoHide ?? true };
            BeforeShow?.Invoke(this, be);
            var text = args?.ToolTip ?? args?.SuperTip?.ToString();
            var control = Form.ActiveForm;
            if (control == null || string.IsNullOrEmpty(text)) return;
            if (be.AutoHide) tip.Show(text, control, control.PointToClient(location), AutoPopDelay > 0 ? AutoPopDelay : 5000);
            else tip.Show(text, control, control.PointToClient(location));
        }
        public void ShowHint(ToolTipControlInfo info) => ShowHint(info?.Text);
        private void ShowHint(string text, Control control, Point location)
        {
            if (control == null || string.IsNullOrEmpty(text)) return;
            tip.Show(text, control, control.PointToClient(location), AutoPopDelay > 0 ? AutoPopDelay : 5000);
        }
        public void HideHint() { foreach (Form f in Application.OpenForms) tip.Hide(f); }
        public void SetToolTip(Control control, string text) => tip.SetToolTip(control, text);
        public string GetToolTip(Control control) => tip.GetToolTip(control);
        protected override void Dispose(bool disposing) { if (disposing) tip.Dispose(); base.Dispose(disposing); }
    }

    public delegate void ToolTipControllerGetActiveObjectInfoEventHandler(object sender, ToolTipControllerGetActiveObjectInfoEventArgs e);
    public delegate void ToolTipControllerBeforeShowEventHandler(object sender, ToolTipControllerShowEventArgs e);

    public class ToolTipControllerGetActiveObjectInfoEventArgs : EventArgs
    {
        public ToolTipControllerGetActiveObjectInfoEventArgs(Control control, object obj, Point controlMousePosition)
        { SelectedControl = control; SelectedObject = obj; ControlMousePosition = controlMousePosition; }
        public Control SelectedControl { get; }
        public object SelectedObject { get; set; }
        public Point ControlMousePosition { get; }
        public ToolTipControlInfo Info { get; set; }
    }

    public class ToolTipControlInfo
    {
        public ToolTipControlInfo() { }
        public ToolTipControlInfo(object obj, string text) { Object = obj; Text = text; }
        public ToolTipControlInfo(object obj, string text, string title) : this(obj, text) { Title = title; }
        public ToolTipControlInfo(object obj, string text, string title, ToolTipIconType iconType) : this(obj, text, title) { IconType = iconType; }
        public object Object { get; set; }
        public string Text { get; set; }
        public string Title { get; set; }
        public ToolTipIconType IconType { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public ToolTipType ToolTipType { get; set; }
        public bool Interval { get; set; }
        public ToolTipLocation ToolTipLocation { get; set; }
        public bool AllowHtmlText { get; set; }
    }

    public class ToolTipControllerShowEventArgs : EventArgs
    {
        public string ToolTip { get; set; }
        public string Title { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public ToolTipType ToolTipType { get; set; }
        public ToolTipIconType IconType { get; set; }
        public ToolTipLocation ToolTipLocation { get; set; }
        public bool AllowHtmlText { get; set; }
        public bool Rounded { get; set; }
        public object SelectedObject { get; set; }
        public Control SelectedControl { get; set; }
        public bool AutoHide { get; set; } = true;
    }

    public class SuperToolTip
    {
        public ToolTipItemCollection Items { get; } = new ToolTipItemCollection();
        public bool AllowHtmlText { get; set; }
        public int MaxWidth { get; set; }
        public void Setup(SuperToolTipSetupArgs args)
        {
            Items.Clear();
            // The footer of the args is ignored and no item gets an image, while DevExpress also
            // shows the footer and the contents' image.
            if (!string.IsNullOrEmpty(args.Title.Text)) Items.Add(new ToolTipTitleItem { Text = args.Title.Text });
            if (!string.IsNullOrEmpty(args.Contents.Text)) Items.Add(new ToolTipItem { Text = args.Contents.Text });
        }
        public override string ToString() => string.Join(Environment.NewLine, Items.ConvertAll(i => i.Text));
    }

    public class SuperToolTipSetupArgs
    {
        public ToolTipItem Title { get; } = new ToolTipTitleItem();
        public ToolTipItem Contents { get; } = new ToolTipItem();
        public ToolTipItem Footer { get; } = new ToolTipTitleItem();
    }

    public class BaseToolTipItem { public string Text { get; set; } = ""; }
    public class ToolTipItem : BaseToolTipItem
    {
        public bool AllowHtmlText { get; set; }
        public Image Image { get; set; }
        public Svg.SvgImage SvgImage { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }
    public class ToolTipTitleItem : ToolTipItem { }
    public class ToolTipSeparatorItem : ToolTipItem { }

    public class ToolTipItemCollection : List<BaseToolTipItem>
    {
        public ToolTipItem Add(string text) { var i = new ToolTipItem { Text = text }; Add(i); return i; }
    }
}
