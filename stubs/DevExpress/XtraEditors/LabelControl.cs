// Stands in for DevExpress.XtraEditors.LabelControl and HyperlinkLabelControl: WinForms labels that keep the suite's appearance settings.
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors
{
    public enum LabelAutoSizeMode { Default, None, Horizontal, Vertical }
    public enum LineLocation { Default, Top, Bottom, Left, Right, Center }
    public enum LineOrientation { Default, Horizontal, Vertical }

    public class LabelControlImageOptions : ImageCollectionImageOptions
    {
        public ContentAlignment Alignment { get; set; } = ContentAlignment.MiddleLeft;
    }

    public class LabelControl : Label, System.ComponentModel.ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        private LabelAutoSizeMode autoSizeMode;
        private string toolTip = "";
        public LabelControl() { AutoSize = true; new AppearanceBinder(this, Appearance, ApplyTextOptions); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHovered { get; } = new AppearanceObject();
        public AppearanceObject AppearancePressed { get; } = new AppearanceObject();
        public AppearanceObject AppearanceDisabled { get; } = new AppearanceObject();
        public LabelControlImageOptions ImageOptions { get; } = new LabelControlImageOptions();
        public ImageAlignToText ImageAlignToText { get; set; }
        /// <summary>
        /// LineVisible, LineLocation, LineOrientation and LineColor are only stored in this stub
        /// and no line is drawn, unlike DevExpress, whose LabelControl draws the line when
        /// LineVisible is set.
        /// </summary>
        public bool LineVisible { get; set; }
        public LineLocation LineLocation { get; set; }
        public LineOrientation LineOrientation { get; set; }
        public Color LineColor { get; set; }
        public new BorderStyles BorderStyle { get; set; }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public IStyleController StyleController { get; set; }
        public ToolTipController ToolTipController { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public string ToolTipTitle { get; set; }
        public ToolTipIconType ToolTipIconType { get; set; }
        public string ToolTip { get => toolTip; set { toolTip = value ?? ""; BaseControl.SharedTips.SetToolTip(this, toolTip); } }
        public event HyperlinkClickEventHandler HyperlinkClick;

        /// <summary>None keeps the size set; Horizontal grows the width to the text; Vertical wraps the text to the width set.</summary>
        public new LabelAutoSizeMode AutoSizeMode
        {
            get => autoSizeMode;
            set { autoSizeMode = value; AutoSize = value == LabelAutoSizeMode.Default || value == LabelAutoSizeMode.Horizontal; }
        }
        public virtual Size CalcBestSize() => GetPreferredSize(new Size(autoSizeMode == LabelAutoSizeMode.Vertical ? Width : 0, 0));
        protected void RaiseHyperlinkClick(HyperlinkClickEventArgs e) => HyperlinkClick?.Invoke(this, e);

        private void ApplyTextOptions()
        {
            if (Appearance.Options.UseTextOptions)
            {
                var h = Appearance.TextOptions.HAlignment; var v = Appearance.TextOptions.VAlignment;
                int col = h == HorzAlignment.Center ? 1 : h == HorzAlignment.Far ? 2 : 0;
                int row = v == VertAlignment.Top ? 0 : v == VertAlignment.Bottom ? 2 : 1;
                TextAlign = (ContentAlignment)(1 << (row * 4 + col));
            }
            if (ImageOptions.Image != null && Image == null) { Image = ImageOptions.Image; ImageAlign = ImageOptions.Alignment; }
        }
    }

    public class HyperlinkLabelControl : LabelControl
    {
        public HyperlinkLabelControl() { Cursor = Cursors.Hand; }
        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            // Any click raises HyperlinkClick here, with the whole Text as both text and link,
            // unlike DevExpress, which raises it for a clicked hyperlink and takes the link from
            // its href.
            RaiseHyperlinkClick(new HyperlinkClickEventArgs { Text = Text, Link = Text });
        }
    }
}

namespace DevExpress.Utils
{
    public class HyperlinkClickEventArgs : EventArgs
    {
        public string Text { get; set; }
        public string Link { get; set; }
        public MouseEventArgs MouseArgs { get; set; }
    }
    public delegate void HyperlinkClickEventHandler(object sender, HyperlinkClickEventArgs e);
}
