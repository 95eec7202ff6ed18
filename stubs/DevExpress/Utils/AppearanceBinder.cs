// Part of the DevExpress stand-in: carries an appearance object's colours and font over to the WinForms control that shows it, now and whenever it changes.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    internal sealed class AppearanceBinder
    {
        private readonly Control control;
        private readonly AppearanceObject appearance;
        private readonly Action extra;
        private Color lastFore = Color.Empty, lastBack = Color.Empty;
        private Font lastFont;

        public AppearanceBinder(Control control, AppearanceObject appearance, Action extra = null)
        {
            this.control = control; this.appearance = appearance; this.extra = extra;
            appearance.Changed += (s, e) => { if (control.IsHandleCreated) Apply(); };
            control.HandleCreated += (s, e) => Apply();
        }

        /// <summary>Set colours and font go to the control; ones cleared again give the control back its own.</summary>
        public void Apply()
        {
            var a = appearance;
            if (!a.ForeColor.IsEmpty) { control.ForeColor = a.ForeColor; lastFore = a.ForeColor; }
            else if (!lastFore.IsEmpty) { if (control.ForeColor == lastFore) control.ForeColor = Cleared(false); lastFore = Color.Empty; }
            if (!a.BackColor.IsEmpty)
            {
                // A control that can't take a see-through colour shows its parent's colour instead.
                try { control.BackColor = a.BackColor; }
                catch (ArgumentException) { control.BackColor = control.Parent?.BackColor ?? Color.Empty; }
                lastBack = a.BackColor;
            }
            else if (!lastBack.IsEmpty) { if (control.BackColor == lastBack) control.BackColor = Cleared(true); lastBack = Color.Empty; }
            if (a.HasFont) { var f = a.Font; if (!f.Equals(control.Font)) control.Font = f; lastFont = f; }
            else if (lastFont != null) { if (control.Font == lastFont) control.Font = null; lastFont = null; }
            extra?.Invoke();
            control.Invalidate();
        }

        /// <summary>A text box keeps colours of its own (the editor around it asks it for them), so a cleared colour is its
        /// default; an empty one would send it to its parent, the editor, and back.</summary>
        private Color Cleared(bool back) => control is TextBoxBase ? (back ? SystemColors.Window : SystemColors.WindowText) : Color.Empty;
    }
}
