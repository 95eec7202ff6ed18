// Stands in for DevExpress.XtraEditors XtraMessageBox, XtraInputBox and XtraDialog: they show a real WinForms message box / input form and return the answer.
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraEditors
{
    public class XtraMessageBoxArgs
    {
        public XtraMessageBoxArgs() { }
        public XtraMessageBoxArgs(IWin32Window owner, string text, string caption, DialogResult[] buttons, Icon icon, int defaultButtonIndex)
        { Owner = owner; Text = text; Caption = caption; Buttons = buttons; Icon = icon; DefaultButtonIndex = defaultButtonIndex; }
        public XtraMessageBoxArgs(IWin32Window owner, string text, string caption, DialogResult[] buttons, Icon icon, EventHandler<XtraMessageShowingArgs> showing, int defaultButtonIndex, DefaultBoolean allowHtmlText, object imageOptions)
            : this(owner, text, caption, buttons, icon, defaultButtonIndex) { AllowHtmlText = allowHtmlText; if (showing != null) Showing += showing; }
        public IWin32Window Owner { get; set; }
        public string Text { get; set; } = "";
        public string Caption { get; set; } = "";
        public DialogResult[] Buttons { get; set; } = { DialogResult.OK };
        public Icon Icon { get; set; }
        public Image ImageOptions { get; set; }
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
        public Form Form { get; set; }
        public XtraMessageBoxArgs MessageBoxArgs { get; set; }
        public object Buttons { get; set; }
    }

    public static class XtraMessageBox
    {
        public static bool AllowHtmlText { get; set; }

        public static DialogResult Show(string text) => Show(null, text, "", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(string text, string caption) => Show(null, text, caption, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons) => Show(null, text, caption, buttons, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) => Show(null, text, caption, buttons, icon, MessageBoxDefaultButton.Button1);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton) => Show(null, text, caption, buttons, icon, defaultButton);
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
            var rtl = (owner as Control)?.RightToLeft == RightToLeft.Yes;
            var options = rtl ? MessageBoxOptions.RightAlign | MessageBoxOptions.RtlReading : 0;
            return owner == null ? MessageBox.Show(text ?? "", caption ?? "", buttons, icon, defaultButton, options)
                                 : MessageBox.Show(owner, text ?? "", caption ?? "", buttons, icon, defaultButton, options);
        }

        /// <summary>Shows the message with the buttons the arguments name; maps the pressed button back to its DialogResult.</summary>
        public static DialogResult Show(XtraMessageBoxArgs args)
        {
            args.RaiseShowing(new XtraMessageShowingArgs { MessageBoxArgs = args });
            var set = args.Buttons ?? new[] { DialogResult.OK };
            MessageBoxButtons buttons = MessageBoxButtons.OK;
            bool has(DialogResult r) => Array.IndexOf(set, r) >= 0;
            if (has(DialogResult.Abort)) buttons = MessageBoxButtons.AbortRetryIgnore;
            else if (has(DialogResult.Yes) && has(DialogResult.Cancel)) buttons = MessageBoxButtons.YesNoCancel;
            else if (has(DialogResult.Yes)) buttons = MessageBoxButtons.YesNo;
            else if (has(DialogResult.Retry)) buttons = MessageBoxButtons.RetryCancel;
            else if (has(DialogResult.Cancel)) buttons = MessageBoxButtons.OKCancel;
            var def = args.DefaultButtonIndex == 1 ? MessageBoxDefaultButton.Button2 : args.DefaultButtonIndex == 2 ? MessageBoxDefaultButton.Button3 : MessageBoxDefaultButton.Button1;
            var icon = args.Icon == SystemIcons.Error || args.Icon == SystemIcons.Hand ? MessageBoxIcon.Error
                     : args.Icon == SystemIcons.Warning || args.Icon == SystemIcons.Exclamation ? MessageBoxIcon.Warning
                     : args.Icon == SystemIcons.Question ? MessageBoxIcon.Question
                     : args.Icon == SystemIcons.Information || args.Icon == SystemIcons.Asterisk ? MessageBoxIcon.Information : MessageBoxIcon.None;
            return Show(args.Owner, args.Text, args.Caption, buttons, icon, def);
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

        public static object Show(XtraInputBoxArgs args)
        {
            using (var form = new Form { Text = args.Caption ?? "", FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterParent, MinimizeBox = false, MaximizeBox = false, ClientSize = new Size(360, 110) })
            {
                if ((args.Owner as Control)?.RightToLeft == RightToLeft.Yes) { form.RightToLeft = RightToLeft.Yes; form.RightToLeftLayout = true; }
                var label = new Label { Text = args.Prompt ?? args.Text ?? "", Location = new Point(10, 10), Size = new Size(340, 20) };
                Control editor = args.Editor ?? (Control)new TextBox();
                editor.Location = new Point(10, 35); editor.Width = 340;
                if (args.Editor != null) args.Editor.EditValue = args.DefaultResponse; else editor.Text = Convert.ToString(args.DefaultResponse);
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(190, 72) };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(275, 72) };
                form.Controls.AddRange(new Control[] { label, editor, ok, cancel });
                form.AcceptButton = ok; form.CancelButton = cancel;
                if (form.ShowDialog(args.Owner) != DialogResult.OK) return null;
                return args.Editor != null ? args.Editor.EditValue : editor.Text;
            }
        }
    }

    public static class XtraDialog
    {
        /// <summary>Shows a control in a dialog with the given buttons and returns the button pressed.</summary>
        public static DialogResult Show(IWin32Window owner, Control content, string caption, MessageBoxButtons buttons)
        {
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
