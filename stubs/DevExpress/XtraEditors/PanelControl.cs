// Stands in for DevExpress.XtraEditors PanelControl, GroupControl, SidePanel and XtraScrollableControl: WinForms panels that keep the suite's settings.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors
{
    public class PanelControl : Panel, ISupportInitialize
    {
        private BorderStyles borderStyle;
        public PanelControl() { new AppearanceBinder(this, Appearance); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        /// <summary>
        /// StyleController and AllowTouchScroll are only stored in this stub, whereas DevExpress
        /// applies the style controller's appearance and enables touch scrolling.
        /// </summary>
        public IStyleController StyleController { get; set; }
        public bool AllowTouchScroll { get; set; }
        /// <summary>NoBorder draws none; any other style draws a single line.</summary>
        public new BorderStyles BorderStyle
        {
            get => borderStyle;
            set { borderStyle = value; base.BorderStyle = value == BorderStyles.NoBorder ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.FixedSingle; }
        }
        /// <summary>
        /// BeginInit and EndInit do nothing in this stub; in DevExpress they hold back the
        /// control's updates until initialization ends.
        /// </summary>
        public void BeginInit() { }
        public virtual void EndInit() { }
    }

    public class GroupControl : PanelControl
    {
        private bool showCaption = true;
        public event XtraBars.Docking2010.BaseButtonEventHandler CustomButtonClick;
        public event XtraBars.Docking2010.BaseButtonEventHandler CustomButtonChecked;
        public event XtraBars.Docking2010.BaseButtonEventHandler CustomButtonUnchecked;
        private readonly FlowLayoutPanel headerButtons = new FlowLayoutPanel { AutoSize = true, WrapContents = false, Anchor = AnchorStyles.Top | AnchorStyles.Right, Margin = Padding.Empty };
        public GroupControl()
        {
            SetStyle(ControlStyles.ResizeRedraw, true);
            CustomHeaderButtons.CollectionChanged += (s, e) => RebuildHeaderButtons();
            AppearanceCaption.Changed += (s, e) => { PerformLayout(); Invalidate(); };
        }
        /// <summary>Shows the header buttons in the caption; a click raises CustomButtonClick (and toggles a check button).</summary>
        private void RebuildHeaderButtons()
        {
            headerButtons.Controls.Clear();
            foreach (var ib in CustomHeaderButtons)
            {
                if (ib is ButtonsPanelControl.GroupBoxButton gb) gb.Owner = this;
                if (!ib.Visible) continue;
                var btn = new Button { Text = ib.Caption, AutoSize = true, Enabled = ib.Enabled, FlatStyle = FlatStyle.Flat, TabStop = false, Margin = new Padding(1) };
                var item = ib;
                btn.Click += (s, e) =>
                {
                    if (item is ButtonsPanelControl.GroupBoxButton g && g.Style == XtraBars.Docking2010.ButtonStyle.CheckButton) g.Checked = !g.Checked;
                    CustomButtonClick?.Invoke(this, new XtraBars.Docking2010.BaseButtonEventArgs(item));
                };
                headerButtons.Controls.Add(btn);
            }
            if (headerButtons.Parent == null) Controls.Add(headerButtons);
            headerButtons.Location = new Point(RightToLeft == RightToLeft.Yes ? 2 : Math.Max(0, Width - headerButtons.Width - 2), 1);
            headerButtons.BringToFront();
        }
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public ButtonPanel.BaseButtonCollection CustomHeaderButtons { get; } = new ButtonPanel.BaseButtonCollection();
        public bool ShowCaption { get => showCaption; set { showCaption = value; UpdatePadding(); Invalidate(); } }
        public int CaptionHeight => showCaption ? CaptionFont.Height + 8 : 0;
        private Font CaptionFont => AppearanceCaption.Options.UseFont ? AppearanceCaption.Font : Font;
        private void UpdatePadding() { if (IsHandleCreated) PerformLayout(); }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (!showCaption) return;
            var r = new Rectangle(0, 0, Width, CaptionHeight);
            // The caption is filled with the system control colour here, not drawn from the skin
            // or AppearanceCaption's back colour as DevExpress paints it.
            using (var b = new SolidBrush(SystemColors.Control)) e.Graphics.FillRectangle(b, r);
            TextRenderer.DrawText(e.Graphics, Text, CaptionFont, r, ForeColor,
                TextFormatFlags.VerticalCenter | (RightToLeft == RightToLeft.Yes ? TextFormatFlags.Right | TextFormatFlags.RightToLeft : TextFormatFlags.Left));
        }
        /// <summary>Children are laid out below the caption.</summary>
        public override Rectangle DisplayRectangle
        {
            get { var r = base.DisplayRectangle; int h = CaptionHeight; return new Rectangle(r.X, r.Y + h, r.Width, Math.Max(0, r.Height - h)); }
        }
        protected internal void RaiseCustomButtonChecked(XtraBars.Docking2010.BaseButtonEventArgs e, bool isChecked) => (isChecked ? CustomButtonChecked : CustomButtonUnchecked)?.Invoke(this, e);
    }

    public class SidePanel : Panel, ISupportInitialize
    {
        public SidePanel() { new AppearanceBinder(this, Appearance); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        /// <summary>
        /// BorderThickness, AllowResize and AllowSnap are only stored in this stub, while the
        /// DevExpress SidePanel draws its border and lets the user drag its edge to resize it.
        /// </summary>
        public int BorderThickness { get; set; } = 1;
        public bool AllowResize { get; set; } = true;
        public bool AllowSnap { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class XtraScrollableControl : ScrollableControl, ISupportInitialize
    {
        public XtraScrollableControl() { AutoScroll = true; new AppearanceBinder(this, Appearance); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        /// <summary>
        /// FireScrollEventOnMouseWheel and AllowTouchScroll are only stored here; DevExpress acts
        /// on them.
        /// </summary>
        public bool FireScrollEventOnMouseWheel { get; set; }
        public bool AllowTouchScroll { get; set; }
        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>Mono's ScrollableControl leaves a scroll bar's Maximum at -1 when the control was narrower (lower) than the
        /// other bar with nothing to scroll that way; the next layout that hides the bar sets its Value to 0 and throws. The
        /// Maximum is kept at 0 or more.</summary>
        protected override void OnLayout(LayoutEventArgs levent)
        {
            foreach (var name in new[] { "hscrollbar", "vscrollbar" })
                if (typeof(ScrollableControl).GetField(name, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)?.GetValue(this) is ScrollBar bar && bar.Maximum < 0)
                    bar.Maximum = 0;
            base.OnLayout(levent);
        }
    }
}
