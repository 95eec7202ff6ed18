// Stands in for DevExpress.XtraEditors XtraMessageBox, XtraInputBox and XtraDialog: they show a real WinForms message box / input form and return the answer.
// A box shown from arguments is an XtraForm of its own: Showing hands its form and buttons to the caller before it opens.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors
{
    public class XtraMessageBoxArgs
    {
        public XtraMessageBoxArgs() { }
        public XtraMessageBoxArgs(IWin32Window owner, string text, string caption, DialogResult[] buttons, Icon icon, int defaultButtonIndex)
        { Owner = owner; Text = text; Caption = caption; Buttons = buttons; Icon = icon; DefaultButtonIndex = defaultButtonIndex; }
        public XtraMessageBoxArgs(IWin32Window owner, string text, string caption, DialogResult[] buttons, Icon icon, EventHandler<XtraMessageShowingArgs> showing, int defaultButtonIndex, DefaultBoolean allowHtmlText, object imageOptions)
            : this(owner, text, caption, buttons, icon, defaultButtonIndex) { AllowHtmlText = allowHtmlText; if (showing != null) Showing += showing; ImageOptions.Assign(imageOptions as ImageCollectionImageOptions); }
        public IWin32Window Owner { get; set; }
        public string Text { get; set; } = "";
        public string Caption { get; set; } = "";
        public DialogResult[] Buttons { get; set; } = { DialogResult.OK };
        public Icon Icon { get; set; }
        public ImageCollectionImageOptions ImageOptions { get; } = new ImageCollectionImageOptions();
        public HorzAlignment ButtonAlignment { get; set; }
        public int DefaultButtonIndex { get; set; }
        public DefaultBoolean AllowHtmlText { get; set; }
        public int Delay { get; set; }
        public bool ShowTimerOnDefaultButton { get; set; }
        public AutoCloseOptions AutoCloseOptions { get; } = new AutoCloseOptions();
        public event EventHandler<XtraMessageShowingArgs> Showing;
        internal void RaiseShowing(XtraMessageShowingArgs e) => Showing?.Invoke(this, e);
    }

    public class AutoCloseOptions
    {
        public int Delay { get; set; }
        public bool ShowTimerOnDefaultButton { get; set; }
    }

    public class XtraMessageShowingArgs : EventArgs
    {
        public XtraMessageShowingArgs(XtraMessageBoxArgs args, XtraMessageBoxForm form) { MessageBoxArgs = args; MessageBoxForm = form; }
        public XtraMessageBoxArgs MessageBoxArgs { get; }
        public XtraMessageBoxForm MessageBoxForm { get; }
        public Form Form => MessageBoxForm;
        /// <summary>The box's buttons by the answer each gives.</summary>
        public Dictionary<DialogResult, SimpleButton> Buttons => MessageBoxForm.Buttons;
    }

    /// <summary>The message box window: icon, content (message text or an input editor) and one button per answer.</summary>
    public class XtraMessageBoxForm : XtraForm
    {
        private readonly XtraMessageBoxArgs args;
        private Timer autoClose;
        internal Dictionary<DialogResult, SimpleButton> Buttons { get; } = new Dictionary<DialogResult, SimpleButton>();

        internal XtraMessageBoxForm(XtraMessageBoxArgs args, Control content)
        {
            this.args = args;
            Text = args.Caption ?? "";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false; MaximizeBox = false; ShowInTaskbar = false;
            AutoSize = true; AutoSizeMode = AutoSizeMode.GrowAndShrink;
            if ((args.Owner as Control)?.RightToLeft == RightToLeft.Yes) { RightToLeft = RightToLeft.Yes; RightToLeftLayout = true; }
            var table = new TableLayoutPanel { AutoSize = true, ColumnCount = 2, RowCount = 2, Padding = new Padding(10), Dock = DockStyle.Fill };
            var icon = args.Icon?.ToBitmap() ?? args.ImageOptions.Image;
            if (icon == null && args.ImageOptions.SvgImage != null)
                icon = Utils.Svg.SvgBitmap.Create(args.ImageOptions.SvgImage).Render(args.ImageOptions.SvgImageSize.IsEmpty ? new Size(32, 32) : args.ImageOptions.SvgImageSize, null);
            if (icon != null) table.Controls.Add(new PictureBox { Image = icon, SizeMode = PictureBoxSizeMode.AutoSize, Margin = new Padding(0, 0, 10, 0) }, 0, 0);
            table.Controls.Add(content, 1, 0);
            var bar = new FlowLayoutPanel { AutoSize = true, WrapContents = false, Margin = new Padding(0, 12, 0, 0) };
            bar.Anchor = args.ButtonAlignment == HorzAlignment.Center ? AnchorStyles.None : args.ButtonAlignment == HorzAlignment.Near ? AnchorStyles.Left : AnchorStyles.Right;
            var results = args.Buttons == null || args.Buttons.Length == 0 ? new[] { DialogResult.OK } : args.Buttons;
            foreach (var r in results)
            {
                if (Buttons.ContainsKey(r)) continue;
                var b = new SimpleButton { Text = ButtonText(r), DialogResult = r, AutoSize = true, MinimumSize = new Size(80, 26) };
                Buttons[r] = b;
                bar.Controls.Add(b);
            }
            table.Controls.Add(bar, 0, 1);
            table.SetColumnSpan(bar, 2);
            Controls.Add(table);
            var def = Buttons[results[Math.Max(0, Math.Min(args.DefaultButtonIndex, results.Length - 1))]];
            AcceptButton = def;
            ActiveControl = content is Label ? (Control)def : content;
            CancelButton = Buttons.TryGetValue(DialogResult.Cancel, out var cancel) ? cancel : results.Length == 1 ? def : null;
        }

        private static string ButtonText(DialogResult r)
        {
            StringId id; string english;
            switch (r)
            {
                case DialogResult.Cancel: id = StringId.XtraMessageBoxCancelButtonText; english = "Cancel"; break;
                case DialogResult.Yes: id = StringId.XtraMessageBoxYesButtonText; english = "Yes"; break;
                case DialogResult.No: id = StringId.XtraMessageBoxNoButtonText; english = "No"; break;
                case DialogResult.Abort: id = StringId.XtraMessageBoxAbortButtonText; english = "Abort"; break;
                case DialogResult.Retry: id = StringId.XtraMessageBoxRetryButtonText; english = "Retry"; break;
                case DialogResult.Ignore: id = StringId.XtraMessageBoxIgnoreButtonText; english = "Ignore"; break;
                default: id = StringId.XtraMessageBoxOkButtonText; english = "OK"; break;
            }
            var text = Localizer.Active.GetLocalizedString(id);
            return string.IsNullOrEmpty(text) || text == id.ToString() ? english : text;
        }

        /// <summary>With an auto-close delay the default button answers once the delay has passed.</summary>
        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            // ShowTimerOnDefaultButton is never read. The default button shows no countdown while
            // the delay runs, unlike DevExpress, which shows one when that option is set.
            var delay = args.AutoCloseOptions.Delay > 0 ? args.AutoCloseOptions.Delay : args.Delay;
            if (delay <= 0 || !(AcceptButton is Button def)) return;
            autoClose = new Timer { Interval = delay };
            autoClose.Tick += (s, a) => { autoClose.Stop(); DialogResult = def.DialogResult; };
            autoClose.Start();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) autoClose?.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>Raises Showing with this box, then shows it modally.</summary>
        internal DialogResult Run()
        {
            args.RaiseShowing(new XtraMessageShowingArgs(args, this));
            return ShowDialog(args.Owner);
        }
    }

    public static class XtraMessageBox
    {
        /// <summary>
        /// Nothing in this stub reads this flag. In DevExpress it sets whether HTML formatting is
        /// allowed in message boxes by default.
        /// </summary>
        public static bool AllowHtmlText { get; set; }

        public static DialogResult Show(string text) => Show(null, text, "", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(string text, string caption) => Show(null, text, caption, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons) => Show(null, text, caption, buttons, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) => Show(null, text, caption, buttons, icon, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton) => Show(null, text, caption, buttons, icon, defaultButton);
        /// <summary>
        /// The allowHtmlText argument is dropped here and in the other overloads that take it.
        /// DevExpress uses it to turn on HTML formatting in the message text, and here no
        /// formatting is applied.
        /// </summary>
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, DefaultBoolean allowHtmlText) => Show(null, text, caption, buttons, icon, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(IWin32Window owner, string text) => Show(owner, text, "", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(IWin32Window owner, string text, string caption) => Show(owner, text, caption, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons) => Show(owner, text, caption, buttons, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) => Show(owner, text, caption, buttons, icon, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, DefaultBoolean allowHtmlText) => Show(owner, text, caption, buttons, icon, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, DefaultBoolean allowHtmlText) => Show(owner, text, caption, buttons, icon, defaultButton);

        /// <summary>Shows a WinForms message box (right-to-left when the owner is) and returns the button pressed.</summary>
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton)
        {
            // The system MessageBox opens here, not the skinned DevExpress message form the
            // library shows. So the suite's look and feel and its localized button texts don't
            // apply to these overloads.
            var rtl = (owner as Control)?.RightToLeft == RightToLeft.Yes;
            var options = rtl ? MessageBoxOptions.RightAlign | MessageBoxOptions.RtlReading : 0;
            return owner == null ? MessageBox.Show(text ?? "", caption ?? "", buttons, icon, defaultButton, options)
                                 : MessageBox.Show(owner, text ?? "", caption ?? "", buttons, icon, defaultButton, options);
        }

        /// <summary>Shows the message with the buttons the arguments name; maps the pressed button back to its DialogResult.</summary>
        public static DialogResult Show(XtraMessageBoxArgs args)
        {
            // The text goes into a plain Label, so AllowHtmlText has no effect and any tags show
            // as written. In DevExpress the message renders HTML formatting when that option is
            // on.
            var label = new Label { Text = args.Text ?? "", AutoSize = true, MaximumSize = new Size(480, 0), Margin = new Padding(0, 6, 0, 0) };
            using (var form = new XtraMessageBoxForm(args, label)) return form.Run();
        }
    }

    public class XtraInputBoxArgs : XtraMessageBoxArgs
    {
        public string Prompt { get; set; } = "";
        public object DefaultResponse { get; set; }
        public BaseEdit Editor { get; set; }
    }

    public static class XtraInputBox
    {
        public static string Show(string prompt, string title, string defaultResponse) => Show(null, prompt, title, defaultResponse);

        /// <summary>Asks for a text in a small form; returns what was typed, or "" when cancelled.</summary>
        public static string Show(IWin32Window owner, string prompt, string title, string defaultResponse)
        {
            var r = Show(new XtraInputBoxArgs { Owner = owner, Prompt = prompt, Caption = title, DefaultResponse = defaultResponse });
            return r == null ? "" : Convert.ToString(r);
        }

        /// <summary>Asks for a value of type T; returns it, or T's default when cancelled or not convertible.</summary>
        public static T Show<T>(string prompt, string title, T defaultResponse)
        {
            var r = Show(new XtraInputBoxArgs { Prompt = prompt, Caption = title, DefaultResponse = defaultResponse });
            if (r == null || r is DBNull || (r is string t && t.Trim() == "")) return default(T);
            try { return (T)Convert.ChangeType(r, typeof(T)); } catch (Exception) { return default(T); }
        }

        /// <summary>Shows the prompt and the editor (a text box when none is given) with OK and Cancel; returns the value entered, or null when cancelled.</summary>
        public static object Show(XtraInputBoxArgs args)
        {
            if (args.Buttons == null || args.Buttons.Length < 2 || Array.IndexOf(args.Buttons, DialogResult.OK) < 0) args.Buttons = new[] { DialogResult.OK, DialogResult.Cancel };
            var panel = new TableLayoutPanel { AutoSize = true, ColumnCount = 1 };
            panel.Controls.Add(new Label { Text = args.Prompt ?? args.Text ?? "", AutoSize = true, MaximumSize = new Size(480, 0) });
            Control editor = args.Editor ?? (Control)new TextBox();
            editor.Width = 340; editor.Dock = DockStyle.Fill;
            if (args.Editor != null) args.Editor.EditValue = args.DefaultResponse; else editor.Text = Convert.ToString(args.DefaultResponse);
            panel.Controls.Add(editor);
            using (var form = new XtraMessageBoxForm(args, panel))
            {
                form.ActiveControl = editor;
                try
                {
                    if (form.Run() != DialogResult.OK) return null;
                    return args.Editor != null ? args.Editor.EditValue : editor.Text;
                }
                finally { panel.Controls.Remove(editor); }
            }
        }
    }

    public static class XtraDialog
    {
        /// <summary>Shows a control in a dialog with the given buttons and returns the button pressed.</summary>
        public static DialogResult Show(IWin32Window owner, Control content, string caption, MessageBoxButtons buttons)
        {
            // A plain WinForms Form with fixed English button captions is built here. In
            // DevExpress the dialog is a skinned form whose button texts come from the active
            // localizer.
            using (var form = new Form { Text = caption ?? "", StartPosition = FormStartPosition.CenterParent, ClientSize = new Size(Math.Max(300, content.Width + 20), content.Height + 60) })
            {
                content.Dock = DockStyle.Top;
                var bar = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 40 };
                void add(string t, DialogResult r) => bar.Controls.Add(new Button { Text = t, DialogResult = r });
                switch (buttons)
                {
                    case MessageBoxButtons.OKCancel: add("Cancel", DialogResult.Cancel); add("OK", DialogResult.OK); break;
                    case MessageBoxButtons.YesNo: add("No", DialogResult.No); add("Yes", DialogResult.Yes); break;
                    case MessageBoxButtons.YesNoCancel: add("Cancel", DialogResult.Cancel); add("No", DialogResult.No); add("Yes", DialogResult.Yes); break;
                    default: add("OK", DialogResult.OK); break;
                }
                form.Controls.Add(content); form.Controls.Add(bar);
                var r = form.ShowDialog(owner);
                form.Controls.Remove(content);
                return r;
            }
        }
        public static DialogResult Show(Control content, string caption) => Show(null, content, caption, MessageBoxButtons.OKCancel);
        public static DialogResult Show(IWin32Window owner, Control content, string caption) => Show(owner, content, caption, MessageBoxButtons.OKCancel);
    }
}
