// Stands in for DevExpress.XtraEditors.XtraForm and XtraUserControl: a WinForms Form / UserControl with the suite's settings kept.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;

namespace DevExpress.XtraEditors
{
    public enum FormBorderEffect { Default, None, Shadow, Glow }

    public class FormIconOptions
    {
        public Image Image { get; set; }
        public Icon Icon { get; set; }
        public Utils.Svg.SvgImage SvgImage { get; set; }
        public Size SvgImageSize { get; set; }
        public bool ShowIcon { get; set; } = true;
    }

    public class FormAppearance : AppearanceObject
    {
        public AppearanceObject Header { get; } = new AppearanceObject();
    }

    public class XtraForm : Form
    {
        public XtraForm() { new AppearanceBinder(this, Appearance); }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public FormIconOptions IconOptions { get; } = new FormIconOptions();
        public FormAppearance Appearance { get; } = new FormAppearance();
        public bool AllowFormSkin { get; set; } = true;
        public FormBorderEffect FormBorderEffect { get; set; }
        public string HtmlText { get; set; }

        /// <summary>Brings the icon and appearance set on the form to the WinForms form before it shows.</summary>
        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            if (IconOptions.Icon != null) Icon = IconOptions.Icon;
            else if (IconOptions.Image is Bitmap bmp) { try { Icon = Icon.FromHandle(bmp.GetHicon()); } catch (Exception) { } }
            ShowIcon = IconOptions.ShowIcon;
        }

        /// <summary>A form closed during its Load raises no Shown, as on Windows (Mono raises it anyway).</summary>
        protected override void OnShown(EventArgs e)
        {
            if (!IsDisposed && !Disposing && IsHandleCreated) base.OnShown(e);
        }
    }

    public class XtraUserControl : UserControl
    {
        public XtraUserControl() { new AppearanceBinder(this, Appearance); }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public string HtmlText { get; set; }
    }

    public static class WindowsFormsSettings
    {
        public static Font DefaultFont { get; set; } = Control.DefaultFont;
        public static void EnableFormSkins() { }
    }
}
