// Stands in for DevExpress.XtraSplashScreen and DevExpress.XtraWaitForm: wait forms and overlays shown as plain WinForms forms and closed again.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;

namespace DevExpress.XtraWaitForm
{
    /// <summary>A label pair (caption, description) with a marquee bar.</summary>
    public class ProgressPanel : Control
    {
        private readonly Label caption = new Label { Dock = DockStyle.Top, Height = 22, Font = new Font(SystemFonts.DefaultFont, FontStyle.Bold) };
        private readonly Label description = new Label { Dock = DockStyle.Top, Height = 20 };
        private readonly ProgressBar bar = new ProgressBar { Dock = DockStyle.Top, Height = 14, Style = ProgressBarStyle.Marquee };
        public ProgressPanel() { SetStyle(ControlStyles.SupportsTransparentBackColor, true); Controls.Add(bar); Controls.Add(description); Controls.Add(caption); Size = new Size(246, 66); }
        public string Caption { get => caption.Text; set => caption.Text = value; }
        public string Description { get => description.Text; set => description.Text = value; }
        public override string Text { get => Caption; set => Caption = value; }
        public bool ShowCaption { get => caption.Visible; set => caption.Visible = value; }
        public bool ShowDescription { get => description.Visible; set => description.Visible = value; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new LookAndFeel.UserLookAndFeel();
        public ContentAlignment ContentAlignment { get; set; }
        public bool AutoHeight { get; set; }
        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            if (Appearance.Options.UseBackColor && !Appearance.BackColor.IsEmpty) BackColor = Appearance.BackColor;
        }
    }

    public class WaitForm : XtraEditors.XtraForm
    {
        public virtual void SetCaption(string caption) { }
        public virtual void SetDescription(string description) { }
        public virtual void ProcessCommand(Enum cmd, object arg) { }
    }

    /// <summary>The default wait form: a progress panel in a small borderless form.</summary>
    public class DemoWaitForm : WaitForm
    {
        internal readonly ProgressPanel Panel = new ProgressPanel { Dock = DockStyle.Fill };
        public DemoWaitForm()
        {
            FormBorderStyle = FormBorderStyle.FixedSingle; ControlBox = false; ShowInTaskbar = false; StartPosition = FormStartPosition.CenterScreen;
            ClientSize = new Size(260, 70); TopMost = true;
            Controls.Add(Panel);
            Panel.Caption = "Please Wait"; Panel.Description = "Loading ...";
        }
        public override void SetCaption(string caption) => Panel.Caption = caption ?? "";
        public override void SetDescription(string description) => Panel.Description = description ?? "";
    }
}

namespace DevExpress.XtraSplashScreen
{
    public enum ParentFormState { Locked, Unlocked }

    public class SplashScreen : XtraEditors.XtraForm
    {
        public virtual void ProcessCommand(Enum cmd, object arg) { }
    }

    public interface IOverlaySplashScreenHandle : IDisposable
    {
        void Close();
    }

    public class OverlayLayeredWindowObjectInfoArgs
    {
        public Rectangle Bounds { get; set; }
        public Rectangle ImageBounds { get; set; }
        public Rectangle TextBounds { get; set; }
        public GraphicsCache Cache { get; set; }
    }

    /// <summary>Draws a text on an overlay; subclasses place and draw it.</summary>
    public class OverlayTextPainter
    {
        public OverlayTextPainter() : this("") { }
        public OverlayTextPainter(string text) { Text = text; }
        public string Text { get; set; }
        public Color Color { get; set; } = SystemColors.ControlText;
        public Font Font { get; set; }
        protected Rectangle Bounds { get; private set; }
        protected Font GetFont() => Font ?? SystemFonts.DefaultFont;
        protected virtual Size CalcTextSize(OverlayLayeredWindowObjectInfoArgs drawArgs) => TextRenderer.MeasureText(Text ?? "", GetFont());
        protected virtual Rectangle CalcTextBounds(OverlayLayeredWindowObjectInfoArgs drawArgs)
        {
            var s = CalcTextSize(drawArgs);
            return new Rectangle(drawArgs.Bounds.Left + (drawArgs.Bounds.Width - s.Width) / 2, drawArgs.ImageBounds.Bottom + 8, s.Width, s.Height);
        }
        protected virtual void DrawText(GraphicsCache cache) => cache.DrawString(Text ?? "", GetFont(), Color, Bounds);
        internal void Draw(OverlayLayeredWindowObjectInfoArgs args) { Bounds = CalcTextBounds(args); DrawText(args.Cache); }
    }

    public class OverlayWindowOptions
    {
        public Color BackColor { get; set; } = SystemColors.Control;
        public Color ForeColor { get; set; } = SystemColors.ControlText;
        public double Opacity { get; set; } = 0.5;
        public bool FadeIn { get; set; } = true;
        public bool FadeOut { get; set; } = true;
        public int StartupDelay { get; set; }
        public bool DisableInput { get; set; } = true;
        public bool TrackOwnerBounds { get; set; } = true;
        public bool UseDirectX { get; set; }
        public Size ImageSize { get; set; } = new Size(48, 48);
        public Image Image { get; set; }
        public OverlayTextPainter CustomPainter { get; set; }
    }

    /// <summary>Shows and closes wait forms; only one default wait form is open at a time.</summary>
    public class SplashScreenManager : Component
    {
        private static Form current;
        public static SplashScreenManager Default { get; private set; }
        public static bool IsSplashFormVisible => current != null && !current.IsDisposed && current.Visible;
        public SplashScreenManager() { }
        /// <summary>
        /// useFadeIn and useFadeOut are ignored here, while DevExpress uses them to fade the splash
        /// form in and out.
        /// </summary>
        public SplashScreenManager(Form parentForm, Type splashFormType, bool useFadeIn, bool useFadeOut) { ParentForm = parentForm; SplashFormType = splashFormType; }
        public Form ParentForm { get; set; }
        public Type SplashFormType { get; set; }

        public static void ShowDefaultWaitForm() => ShowDefaultWaitForm(null, null);
        public static void ShowDefaultWaitForm(string caption, string description) => ShowDefaultWaitForm(null, true, true, caption, description);
        public static void ShowDefaultWaitForm(Form parentForm, bool useFadeIn, bool useFadeOut, string caption, string description)
        {
            CloseForm(false);
            var f = new XtraWaitForm.DemoWaitForm();
            if (caption != null) f.SetCaption(caption);
            if (description != null) f.SetDescription(description);
            // The wait form is shown on the calling thread, unlike DevExpress, which runs its
            // splash and wait forms on a separate thread.
            Show(f, parentForm);
        }
        public static void ShowForm(Type type) => ShowForm(null, type, true, true, false);
        public static void ShowForm(Form parentForm, Type type, bool useFadeIn, bool useFadeOut, bool throwExceptionIfAlreadyOpened)
        {
            if (IsSplashFormVisible) { if (throwExceptionIfAlreadyOpened) throw new InvalidOperationException("Splash form has already been opened."); return; }
            Show((Form)Activator.CreateInstance(type), parentForm);
        }
        /// <summary>
        /// The state argument is ignored, so the parent form stays usable; in DevExpress, Locked
        /// disables the parent while the splash form is open.
        /// </summary>
        public static void ShowForm(Form parentForm, Type type, bool useFadeIn, bool useFadeOut, bool throwExceptionIfAlreadyOpened, ParentFormState state) => ShowForm(parentForm, type, useFadeIn, useFadeOut, throwExceptionIfAlreadyOpened);

        private static void Show(Form f, Form parent)
        {
            Default = Default ?? new SplashScreenManager();
            Default.ParentForm = parent;
            current = f;
            if (parent != null && parent.IsHandleCreated) { f.StartPosition = FormStartPosition.CenterParent; f.Show(parent); }
            else f.Show();
            f.Refresh();
        }

        public static void CloseDefaultWaitForm() => CloseForm(false);
        public static void CloseForm() => CloseForm(false);
        public static void CloseForm(bool throwExceptionIfAlreadyClosed)
        {
            var f = current;
            current = null;
            if (f == null) { if (throwExceptionIfAlreadyClosed) throw new InvalidOperationException("Splash form has already been closed."); return; }
            if (!f.IsDisposed) { if (f.InvokeRequired) f.BeginInvoke((Action)f.Close); else { f.Close(); f.Dispose(); } }
        }
        /// <summary>
        /// The closing delay and parent form are ignored and the form closes at once; DevExpress
        /// waits the given milliseconds before closing.
        /// </summary>
        public static void CloseForm(bool throwExceptionIfAlreadyClosed, int closingDelay, Form parentForm) => CloseForm(throwExceptionIfAlreadyClosed);

        public void SetWaitFormCaption(string caption) => (current as XtraWaitForm.WaitForm)?.SetCaption(caption);
        public void SetWaitFormDescription(string description) => (current as XtraWaitForm.WaitForm)?.SetDescription(description);

        /// <summary>Covers the owner with a plain borderless form that follows its bounds until closed.</summary>
        public static IOverlaySplashScreenHandle ShowOverlayForm(Control owner) => ShowOverlayForm(owner, new OverlayWindowOptions());
        public static IOverlaySplashScreenHandle ShowOverlayForm(Control owner, OverlayWindowOptions options) => new OverlayHandle(owner, options ?? new OverlayWindowOptions());
        public static void CloseOverlayForm(IOverlaySplashScreenHandle handle) => handle?.Close();

        private sealed class OverlayHandle : IOverlaySplashScreenHandle
        {
            private readonly Form cover;
            private readonly Control owner;
            private readonly OverlayWindowOptions options;
            public OverlayHandle(Control owner, OverlayWindowOptions options)
            {
                this.owner = owner; this.options = options;
                // Of the options, only BackColor, Opacity, ImageSize and CustomPainter take effect
                // here; DevExpress also applies fading, the startup delay, the image and its
                // animated wait indicator.
                cover = new Form { FormBorderStyle = FormBorderStyle.None, ShowInTaskbar = false, StartPosition = FormStartPosition.Manual, BackColor = options.BackColor, Opacity = Math.Max(0.01, options.Opacity) };
                cover.Paint += (s, e) =>
                {
                    var b = cover.ClientRectangle;
                    var img = new Rectangle(b.Left + (b.Width - options.ImageSize.Width) / 2, b.Top + (b.Height - options.ImageSize.Height) / 2, options.ImageSize.Width, options.ImageSize.Height);
                    using (var cache = new GraphicsCache(e.Graphics)) options.CustomPainter?.Draw(new OverlayLayeredWindowObjectInfoArgs { Bounds = b, ImageBounds = img, Cache = cache });
                };
                Track(null, EventArgs.Empty);
                owner.SizeChanged += Track; owner.LocationChanged += Track;
                cover.Show(owner.FindForm());
            }
            private void Track(object sender, EventArgs e) { if (!cover.IsDisposed && owner.IsHandleCreated) cover.Bounds = owner.RectangleToScreen(owner.ClientRectangle); }
            public void Close()
            {
                owner.SizeChanged -= Track; owner.LocationChanged -= Track;
                if (!cover.IsDisposed) { cover.Close(); cover.Dispose(); }
            }
            public void Dispose() => Close();
        }
    }
}
