// Stands in for DevExpress.XtraEditors.TextEdit, MemoEdit and ButtonEdit: a TextBox inside an editor that keeps EditValue and Text in step.
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    public class TextEdit : BaseEdit
    {
        private readonly TextBox box = new TextBox { BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle, Dock = DockStyle.Fill };
        private bool typing;

        public TextEdit()
        {
            Controls.Add(box);
            Forward(box);
            box.TextChanged += (s, e) => OnBoxTextChanged();
            box.MouseUp += (s, e) => { if (e.Button == MouseButtons.Right) ShowMenu(e.Location); };
            box.ContextMenuStrip = new ContextMenuStrip();
        }

        public event BeforeShowMenuEventHandler BeforeShowMenu;

        /// <summary>The edit menu (cut, copy, paste, select all); BeforeShowMenu handlers may add to it before it shows.</summary>
        private void ShowMenu(Point location)
        {
            var menu = new Utils.Menu.DXPopupMenu();
            menu.Items.Add(new Utils.Menu.DXMenuItem("Cut", (s, e) => box.Cut()) { Enabled = !box.ReadOnly && box.SelectionLength > 0 });
            menu.Items.Add(new Utils.Menu.DXMenuItem("Copy", (s, e) => box.Copy()) { Enabled = box.SelectionLength > 0 });
            menu.Items.Add(new Utils.Menu.DXMenuItem("Paste", (s, e) => box.Paste()) { Enabled = !box.ReadOnly });
            menu.Items.Add(new Utils.Menu.DXMenuItem("Select All", (s, e) => box.SelectAll()) { BeginGroup = true });
            var args = new BeforeShowMenuEventArgs(menu, location);
            BeforeShowMenu?.Invoke(this, args);
            Properties.RaiseBeforeShowMenu(this, args);
            if (menu.Items.Count > 0) menu.ShowPopup(box, location);
        }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemTextEdit();
        public new RepositoryItemTextEdit Properties => (RepositoryItemTextEdit)base.Properties;
        /// <summary>The TextBox that takes the typing.</summary>
        public TextBox MaskBox => box;
        protected override Control AppearanceTarget => box;
        public Control Editor => box;

        public override string Text { get => box.Text; set => box.Text = value ?? ""; }
        public int SelectionStart { get => box.SelectionStart; set => box.SelectionStart = value; }
        public int SelectionLength { get => box.SelectionLength; set => box.SelectionLength = value; }
        public string SelectedText { get => box.SelectedText; set => box.SelectedText = value; }
        public int TextLength => box.TextLength;
        public bool CanUndo => box.CanUndo;
        public override void SelectAll() => box.SelectAll();
        public void Select(int start, int length) => box.Select(start, length);
        public void Copy() => box.Copy();
        public void Cut() => box.Cut();
        public void Paste() => box.Paste();
        public void Undo() => box.Undo();

        protected override void UpdateDisplayText(string text) { if (!typing && box.Text != text) box.Text = text; }

        private void OnBoxTextChanged()
        {
            if (!DisplayUpdating)
            {
                typing = true;
                try
                {
                    if (TryParseText(box.Text, out var value)) SetEditValue(ParseValue(value), false);
                }
                finally { typing = false; }
            }
            OnTextChanged(EventArgs.Empty);
        }

        /// <summary>Turns typed text into the edit value; false leaves the value as it is.</summary>
        protected virtual bool TryParseText(string text, out object value)
        {
            value = text;
            // The mask only picks how typed text is parsed: no key is filtered and EditMask is
            // never applied. Text that fails to parse stays in the box while EditValue keeps its
            // old value. DevExpress masks restrict what can be typed.
            if (Properties.Mask.MaskType == Mask.MaskType.Numeric)
            {
                if (text.Length == 0) { value = null; return true; }
                if (decimal.TryParse(text, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out var d)) { value = d; return true; }
                return false;
            }
            if (Properties.Mask.MaskType == Mask.MaskType.DateTime || Properties.Mask.MaskType == Mask.MaskType.DateTimeAdvancingCaret)
            {
                if (text.Length == 0) { value = null; return true; }
                if (DateTime.TryParse(text, out var t)) { value = t; return true; }
                return false;
            }
            return true;
        }

        protected override void ApplyProperties()
        {
            base.ApplyProperties();
            var p = Properties;
            // Any TextEditStyle other than Standard only makes the box read-only, whereas
            // DevExpress's HideTextEditor also hides the text area.
            box.ReadOnly = p.ReadOnly || (p is RepositoryItemButtonEdit b && b.TextEditStyle != TextEditStyles.Standard);
            // A MaxLength of 0 becomes the TextBox's own 32767-character limit, whereas DevExpress
            // treats 0 as no limit.
            box.MaxLength = p.MaxLength > 0 ? p.MaxLength : 32767;
            box.UseSystemPasswordChar = p.UseSystemPasswordChar;
            box.PasswordChar = p.PasswordChar;
            box.CharacterCasing = p.CharacterCasing;
            var h = p.Appearance.TextOptions.HAlignment;
            box.TextAlign = h == HorzAlignment.Center ? HorizontalAlignment.Center : h == HorzAlignment.Far ? HorizontalAlignment.Right : HorizontalAlignment.Left;
            if (string.IsNullOrEmpty(ToolTip) == false) SharedTips.SetToolTip(box, ToolTip);
        }

        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); if (!box.Focused && box.CanFocus) box.Focus(); }
        /// <summary>Selecting the editor (code's Select, Tab) selects its text box, so the keys typed go there.</summary>
        protected override void Select(bool directed, bool forward) { if (box.CanSelect) box.Select(); else base.Select(directed, forward); }
        protected override void OnEnabledChanged(EventArgs e) { base.OnEnabledChanged(e); box.Enabled = Enabled; }
        /// <summary>Colours belong to the text box (a TextBox keeps its own, not the parent's); a cleared one is the box's
        /// default, since an empty one would send the box to its parent, this editor, and back.</summary>
        public override Color BackColor { get => box.BackColor; set => box.BackColor = value.IsEmpty ? SystemColors.Window : value; }
        public override Color ForeColor { get => box.ForeColor; set => box.ForeColor = value.IsEmpty ? SystemColors.WindowText : value; }
        protected override void OnRightToLeftChanged(EventArgs e) { base.OnRightToLeftChanged(e); box.RightToLeft = RightToLeft; }
        protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
        {
            if (Properties.AutoHeight && !(this is MemoEdit) && Dock != DockStyle.Fill && Dock != DockStyle.Left && Dock != DockStyle.Right)
                height = Math.Max(box.PreferredHeight, 20);
            base.SetBoundsCore(x, y, width, height, specified);
        }
    }

    public class MemoEdit : TextEdit
    {
        public MemoEdit()
        {
            MaskBox.Multiline = true;
            MaskBox.AcceptsReturn = true;
            MaskBox.ScrollBars = ScrollBars.Vertical;
            Size = new Size(100, 96);
        }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemMemoEdit();
        public new RepositoryItemMemoEdit Properties => (RepositoryItemMemoEdit)base.Properties;
        public string[] Lines { get => MaskBox.Lines; set => MaskBox.Lines = value; }
        protected override void ApplyProperties()
        {
            base.ApplyProperties();
            MaskBox.WordWrap = Properties.WordWrap;
            MaskBox.ScrollBars = Properties.ScrollBars;
            MaskBox.AcceptsReturn = Properties.AcceptsReturn;
            MaskBox.AcceptsTab = Properties.AcceptsTab;
        }
    }

    public class ButtonEdit : TextEdit
    {
        /// <summary>
        /// Every visible button goes into this right-docked panel whatever its IsLeft, whereas
        /// DevExpress places left buttons before the text. GetViewInfo still sorts them by IsLeft.
        /// </summary>
        private readonly FlowLayoutPanel buttonsPanel = new FlowLayoutPanel { Dock = DockStyle.Right, AutoSize = true, WrapContents = false, Margin = Padding.Empty, Padding = Padding.Empty };
        public event ButtonPressedEventHandler ButtonClick;
        public event ButtonPressedEventHandler ButtonPressed;

        public ButtonEdit()
        {
            Controls.Add(buttonsPanel);
            Controls.SetChildIndex(buttonsPanel, 1);
            RebuildButtons();
        }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemButtonEdit();
        public new RepositoryItemButtonEdit Properties => (RepositoryItemButtonEdit)base.Properties;

        /// <summary>Presses one of the editor's buttons: ButtonPressed then ButtonClick (here and on the repository item).</summary>
        public virtual void PerformClick(EditorButton button)
        {
            if (button == null) return;
            var e = new ButtonPressedEventArgs(button);
            ButtonPressed?.Invoke(this, e);
            ButtonClick?.Invoke(this, e);
            Properties.RaiseButtonClick(this, e);
        }

        protected override void ApplyProperties() { base.ApplyProperties(); RebuildButtons(); }

        /// <summary>The shown buttons with their bounds in this editor.</summary>
        public override ViewInfo.BaseEditViewInfo GetViewInfo()
        {
            var info = new ViewInfo.ButtonEditViewInfo(this);
            foreach (Control c in buttonsPanel.Controls)
            {
                if (!(c is EditorButtonControl bc)) continue;
                var b = bc.Button;
                var args = new ViewInfo.EditorButtonObjectInfoArgs(b, new Rectangle(buttonsPanel.Left + c.Left, buttonsPanel.Top + c.Top, c.Width, c.Height));
                (b.IsLeft ? info.LeftButtons : info.RightButtons).Add(args);
            }
            return info;
        }

        // The editor's buttons are no child controls under DevExpress, so their Tag stays free for the program's own walks
        // of Controls (a required-field check compares each Tag with text): the button they stand for is kept here.
        private sealed class EditorButtonControl : Button { public EditorButton Button; }

        private void RebuildButtons()
        {
            if (buttonsPanel == null) return;
            buttonsPanel.Controls.Clear();
            foreach (EditorButton b in Properties.Buttons)
            {
                if (!b.Visible) continue;
                // Each button is a flat WinForms button 20 pixels high that shows its Caption or a
                // text glyph from Glyph, whereas DevExpress paints the predefined kinds itself.
                var btn = new EditorButtonControl { Text = Glyph(b), Enabled = b.Enabled, Width = b.Width > 0 ? b.Width : 20, Height = 20, Margin = Padding.Empty, FlatStyle = FlatStyle.Flat, TabStop = false, Button = b };
                if (!string.IsNullOrEmpty(b.ToolTip)) SharedTips.SetToolTip(btn, b.ToolTip);
                var eb = b;
                btn.Click += (s, e) => PerformClick(eb);
                buttonsPanel.Controls.Add(btn);
            }
        }

        private static string Glyph(EditorButton b)
        {
            if (!string.IsNullOrEmpty(b.Caption)) return b.Caption;
            switch (b.Kind)
            {
                case ButtonPredefines.Combo: case ButtonPredefines.DropDown: case ButtonPredefines.Down: case ButtonPredefines.SpinDown: return "▾";
                case ButtonPredefines.Up: case ButtonPredefines.SpinUp: return "▴";
                case ButtonPredefines.Ellipsis: return "…";
                case ButtonPredefines.Plus: return "+";
                case ButtonPredefines.Minus: return "-";
                case ButtonPredefines.Delete: case ButtonPredefines.Clear: case ButtonPredefines.Close: return "×";
                case ButtonPredefines.OK: return "✓";
                case ButtonPredefines.Search: return "?";
                case ButtonPredefines.Right: case ButtonPredefines.SpinRight: return "›";
                case ButtonPredefines.Left: case ButtonPredefines.SpinLeft: return "‹";
                default: return "";
            }
        }
    }
}
