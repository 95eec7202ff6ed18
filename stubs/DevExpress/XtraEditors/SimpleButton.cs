// Stands in for DevExpress.XtraEditors.SimpleButton, CheckButton and DropDownButton: WinForms buttons that keep the suite's appearance settings.
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors
{
    public enum ImageLocation { Default, TopLeft, TopCenter, TopRight, MiddleLeft, MiddleCenter, MiddleRight, BottomLeft, BottomCenter, BottomRight, AfterText, BeforeText }
    public enum ImageAlignToText { None, LeftTop, LeftCenter, LeftBottom, RightTop, RightCenter, RightBottom, TopLeft, TopCenter, TopRight, BottomLeft, BottomCenter, BottomRight }
    public enum DropDownArrowStyle { Default, SplitButton, Show, Hide }

    public class SimpleButtonImageOptions : ImageCollectionImageOptions
    {
        public ImageLocation Location { get; set; }
        public ImageAlignToText ImageToTextAlignment { get; set; }
        public int ImageToTextIndent { get; set; } = -1;
    }

    public class SimpleButton : Button, IButtonControl
    {
        private string toolTip = "";
        public SimpleButton() { UseVisualStyleBackColor = true; new AppearanceBinder(this, Appearance, () => { if (ImageOptions.Image != null && Image == null) Image = ImageOptions.Image; }); }
        public SimpleButtonImageOptions ImageOptions { get; } = new SimpleButtonImageOptions();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHovered { get; } = new AppearanceObject();
        public AppearanceObject AppearancePressed { get; } = new AppearanceObject();
        public AppearanceObject AppearanceDisabled { get; } = new AppearanceObject();
        /// <summary>
        /// PaintStyle, ButtonStyle, ShowFocusRectangle, AllowHtmlDraw, LookAndFeel and
        /// StyleController are only stored in this stub, and the button paints as a plain WinForms
        /// Button. In DevExpress these settings change how the button is drawn.
        /// </summary>
        public PaintStyles PaintStyle { get; set; }
        public BorderStyles ButtonStyle { get; set; }
        public DefaultBoolean ShowFocusRectangle { get; set; }
        public bool AllowFocus { get => GetStyle(ControlStyles.Selectable); set { SetStyle(ControlStyles.Selectable, value); TabStop = TabStop && value; } }
        public bool AllowHtmlDraw { get; set; }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public IStyleController StyleController { get; set; }
        public ToolTipController ToolTipController { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public string ToolTip { get => toolTip; set { toolTip = value ?? ""; BaseControl.SharedTips.SetToolTip(this, toolTip); } }
        public string ToolTipTitle { get; set; }
        public ToolTipIconType ToolTipIconType { get; set; }
        public Utils.Svg.SvgImage SvgImage { get => ImageOptions.SvgImage; set => ImageOptions.SvgImage = value; }
        public ImageAlignToText ImageToTextAlignment { get => ImageOptions.ImageToTextAlignment; set => ImageOptions.ImageToTextAlignment = value; }
        public ImageLocation ImageLocation { get => ImageOptions.Location; set => ImageOptions.Location = value; }
        public virtual Size CalcBestSize() => GetPreferredSize(Size.Empty);
        /// <summary>Raises Click on a shown, enabled button, also one that takes no focus (AllowFocus false).</summary>
        public new void PerformClick() { if (AllowFocus) base.PerformClick(); else if (Visible && Enabled) OnClick(EventArgs.Empty); }

    }

    public class CheckButton : SimpleButton
    {
        private bool isChecked;
        public event EventHandler CheckedChanged;
        public CheckButton() { }
        public CheckButton(bool check) { isChecked = check; }
        public int GroupIndex { get; set; } = -1;
        public bool AllowAllUnchecked { get; set; }

        /// <summary>Checked state; checking a button of a group unchecks the others of that group in the same parent.</summary>
        public bool Checked
        {
            get => isChecked;
            set
            {
                if (isChecked == value) return;
                isChecked = value;
                if (value && GroupIndex >= 0 && Parent != null)
                    foreach (Control c in Parent.Controls)
                        if (c is CheckButton other && other != this && other.GroupIndex == GroupIndex) other.Checked = false;
                FlatStyle = value ? FlatStyle.Flat : FlatStyle.Standard;
                CheckedChanged?.Invoke(this, EventArgs.Empty);
            }
        }
        protected override void OnClick(EventArgs e)
        {
            if (!Checked) Checked = true;
            else if (GroupIndex < 0 || AllowAllUnchecked) Checked = false;
            base.OnClick(e);
        }
    }

    public class DropDownButton : SimpleButton
    {
        public event EventHandler ArrowButtonClick;
        public event EventHandler ShowDropDownControl;
        public object DropDownControl { get; set; }
        public object MenuManager { get; set; }
        /// <summary>
        /// DropDownArrowStyle and ShowArrowButton are only stored: no arrow part is drawn, so the
        /// menu opens only through ShowDropDown or a click with ActAsDropDown set. DevExpress draws
        /// an arrow part that opens it.
        /// </summary>
        public DropDownArrowStyle DropDownArrowStyle { get; set; }
        public bool ActAsDropDown { get; set; }
        public bool ShowArrowButton { get; set; } = true;
        /// <summary>Shows the drop-down menu below the button, if it is a WinForms menu.</summary>
        public void ShowDropDown()
        {
            ArrowButtonClick?.Invoke(this, EventArgs.Empty);
            ShowDropDownControl?.Invoke(this, EventArgs.Empty);
            if (DropDownControl is ContextMenuStrip m) m.Show(this, new Point(0, Height));
            else if (DropDownControl is Utils.Menu.DXPopupMenu p) p.ShowPopup(this, new Point(0, Height));
        }
        protected override void OnClick(EventArgs e)
        {
            if (ActAsDropDown) ShowDropDown(); else base.OnClick(e);
        }
    }
}
