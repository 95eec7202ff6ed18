// Stands in for DevExpress.XtraEditors popup editors (PopupBaseEdit, ComboBoxEdit, DateEdit, TimeEdit, SpinEdit):
// the drop-down is a plain WinForms drop-down holding a list or calendar.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    public class PopupBaseEdit : ButtonEdit
    {
        private ToolStripDropDown dropDown;
        public event CancelEventHandler QueryPopUp;
        public event EventHandler Popup;
        public event ClosedEventHandler Closed;

        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemPopupBase();
        public new RepositoryItemPopupBase Properties => (RepositoryItemPopupBase)base.Properties;
        public bool IsPopupOpen => dropDown != null && dropDown.Visible;

        public override void PerformClick(EditorButton button)
        {
            base.PerformClick(button);
            if (button != null && (button.Kind == ButtonPredefines.Combo || button.Kind == ButtonPredefines.DropDown) && !IsPopupOpen) ShowPopup();
        }

        /// <summary>The control shown in the drop-down; null shows none.</summary>
        protected virtual Control CreatePopupControl() => null;

        public override void ShowPopup()
        {
            var e = new CancelEventArgs();
            QueryPopUp?.Invoke(this, e);
            if (e.Cancel || !Properties.RaiseQueryPopUp(this) || Properties.ReadOnly) return;
            var content = CreatePopupControl();
            if (content == null) return;
            dropDown?.Dispose();
            dropDown = new ToolStripDropDown { Padding = Padding.Empty, AutoClose = true };
            content.Width = Math.Max(content.Width, Width);
            dropDown.Items.Add(new ToolStripControlHost(content) { Padding = Padding.Empty, Margin = Padding.Empty, AutoSize = false, Size = content.Size });
            // Every close is reported as PopupCloseMode.Normal in this stub, whether an item was
            // picked, Escape was pressed or a click outside dismissed the drop-down; DevExpress
            // passes the actual mode, such as Cancel.
            dropDown.Closed += (s, a) => OnPopupClosed(PopupCloseMode.Normal);
            Popup?.Invoke(this, EventArgs.Empty);
            Properties.RaisePopup(this);
            dropDown.Show(this, new Point(0, Height));
        }

        public override void ClosePopup() { if (IsPopupOpen) dropDown.Close(); }

        /// <summary>The drop-down goes with its editor (an in-place editor closed while its list is open).</summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing) { dropDown?.Dispose(); dropDown = null; }
            base.Dispose(disposing);
        }

        protected virtual void OnPopupClosed(PopupCloseMode mode)
        {
            Closed?.Invoke(this, new ClosedEventArgs(mode));
            Properties.RaiseClosed(this, mode);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (!e.Handled && (e.KeyCode == Keys.F4 || (e.Alt && e.KeyCode == Keys.Down))) { ShowPopup(); e.Handled = true; }
        }
    }

    public class ComboBoxEdit : PopupBaseEdit
    {
        private int lastIndex = -1;
        public event EventHandler SelectedIndexChanged;
        public event EventHandler SelectedValueChanged;

        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemComboBox();
        public new RepositoryItemComboBox Properties => (RepositoryItemComboBox)base.Properties;

        public int SelectedIndex
        {
            get => IndexOf(EditValue);
            set => EditValue = value >= 0 && value < Properties.Items.Count ? Properties.Items[value] : null;
        }
        public object SelectedItem
        {
            get { int i = SelectedIndex; return i >= 0 ? Properties.Items[i] : null; }
            set => EditValue = value;
        }

        private int IndexOf(object value)
        {
            if (value == null || value is DBNull) return -1;
            var items = Properties.Items;
            for (int i = 0; i < items.Count; i++) if (Equals(items[i], value)) return i;
            var text = Convert.ToString(value);
            for (int i = 0; i < items.Count; i++) if (Convert.ToString(items[i]) == text) return i;
            return -1;
        }

        protected override void OnEditValueChanged()
        {
            base.OnEditValueChanged();
            int i = SelectedIndex;
            if (i != lastIndex)
            {
                lastIndex = i;
                SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
                SelectedValueChanged?.Invoke(this, EventArgs.Empty);
                Properties.RaiseSelectedIndexChanged(this);
            }
        }

        protected override Control CreatePopupControl()
        {
            var list = new ListBox { IntegralHeight = false, RightToLeft = RightToLeft, Font = Font };
            foreach (var item in Properties.Items) list.Items.Add(item ?? "");
            list.Height = Math.Max(1, Math.Min(Properties.Items.Count, Properties.DropDownRows)) * list.ItemHeight + 4;
            list.SelectedIndex = SelectedIndex < list.Items.Count ? SelectedIndex : -1;
            list.Click += (s, e) => { if (list.SelectedIndex >= 0) { SelectedIndex = list.SelectedIndex; ClosePopup(); } };
            list.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter && list.SelectedIndex >= 0) { SelectedIndex = list.SelectedIndex; ClosePopup(); } };
            return list;
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled || Properties.ReadOnly || IsPopupOpen || e.Alt) return;
            var n = Properties.Items.Count;
            if (n == 0) return;
            if (e.KeyCode == Keys.Down) { SelectedIndex = Math.Min(n - 1, SelectedIndex + 1); e.Handled = true; }
            else if (e.KeyCode == Keys.Up) { SelectedIndex = Math.Max(0, SelectedIndex - 1); e.Handled = true; }
        }
    }

    public class DateEdit : PopupBaseEdit
    {
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemDateEdit();
        public new RepositoryItemDateEdit Properties => (RepositoryItemDateEdit)base.Properties;

        public DateTime DateTime
        {
            get => EditValue is DateTime d ? d : EditValue is DateTimeOffset o ? o.DateTime : DateTime.MinValue;
            set => EditValue = value;
        }
        public DateTimeOffset DateTimeOffset { get => new DateTimeOffset(DateTime); set => DateTime = value.DateTime; }

        protected override bool TryParseText(string text, out object value)
        {
            value = null;
            if (string.IsNullOrWhiteSpace(text)) return true;
            var f = Properties.EditFormat.FormatString;
            // Text is matched against the edit format's pattern and then the culture's general
            // rules; the editor's mask, which DevExpress parses by, is not used here.
            if (!string.IsNullOrEmpty(f) && f.Length > 1 && DateTime.TryParseExact(text, f, CultureInfo.CurrentCulture, DateTimeStyles.None, out var exact)) { value = exact; return true; }
            if (DateTime.TryParse(text, out var d)) { value = d; return true; }
            return false;
        }

        protected override Control CreatePopupControl()
        {
            var cal = new MonthCalendar { MaxSelectionCount = 1 };
            // The calendar here is not bounded by the editor's MinValue and MaxValue as it is in
            // DevExpress; a value outside the MonthCalendar's own range leaves its default
            // selection.
            if (EditValue is DateTime d && d >= cal.MinDate && d <= cal.MaxDate) cal.SetDate(d);
            cal.DateSelected += (s, e) => { EditValue = e.Start.Date.Add(EditValue is DateTime old ? old.TimeOfDay : TimeSpan.Zero); ClosePopup(); };
            return cal;
        }
    }

    public class DateTimeOffsetEdit : DateEdit
    {
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemDateTimeOffsetEdit();
        public new RepositoryItemDateTimeOffsetEdit Properties => (RepositoryItemDateTimeOffsetEdit)base.Properties;
    }

    public class TimeEdit : ButtonEdit
    {
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemTimeEdit();
        public new RepositoryItemTimeEdit Properties => (RepositoryItemTimeEdit)base.Properties;
        public DateTime Time { get => EditValue is DateTime d ? d : EditValue is TimeSpan t ? DateTime.MinValue.Add(t) : DateTime.MinValue; set => EditValue = value; }
        public TimeSpan TimeSpan { get => Time.TimeOfDay; set => Time = DateTime.Today.Add(value); }
        protected override bool TryParseText(string text, out object value)
        {
            value = null;
            if (string.IsNullOrWhiteSpace(text)) return true;
            // Text is parsed by the current culture's general date and time rules alone, ignoring
            // the mask and edit format that DevExpress applies for TimeEdit.
            if (DateTime.TryParse(text, out var d)) { value = d; return true; }
            return false;
        }
    }

    public class SpinEdit : ButtonEdit
    {
        public SpinEdit() { }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemSpinEdit();
        public new RepositoryItemSpinEdit Properties => (RepositoryItemSpinEdit)base.Properties;

        public decimal Value
        {
            get { try { return EditValue == null || EditValue is DBNull ? 0m : Convert.ToDecimal(EditValue); } catch (FormatException) { return 0m; } }
            set => EditValue = Clamp(value);
        }

        private decimal Clamp(decimal v)
        {
            var p = Properties;
            if (p.MinValue < p.MaxValue) v = Math.Max(p.MinValue, Math.Min(p.MaxValue, v));
            return p.IsFloatValue ? v : Math.Truncate(v);
        }

        protected override bool TryParseText(string text, out object value)
        {
            value = null;
            if (string.IsNullOrWhiteSpace(text)) return true;
            if (decimal.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, out var d)) { value = d; return true; }
            return false;
        }

        public override void PerformClick(EditorButton button)
        {
            base.PerformClick(button);
            if (button == null || Properties.ReadOnly) return;
            if (button.Kind == ButtonPredefines.SpinUp || button.Kind == ButtonPredefines.Up) Value = Value + Properties.Increment;
            else if (button.Kind == ButtonPredefines.SpinDown || button.Kind == ButtonPredefines.Down) Value = Value - Properties.Increment;
        }

        /// <summary>The spin pair is one narrow column, up over down, as DevExpress draws it; a Combo button (a spin
        /// editor's one button as the designer writes it) stands for that pair and is not shown again.</summary>
        protected override void ApplyProperties()
        {
            base.ApplyProperties();
            var column = Controls.OfType<FlowLayoutPanel>().FirstOrDefault();
            if (column == null) return;
            column.FlowDirection = FlowDirection.TopDown;
            var shown = Properties.Buttons.Where(b => b.Visible).ToList();
            for (var i = Math.Min(shown.Count, column.Controls.Count) - 1; i >= 0; i--)
            {
                if (shown[i].Kind == ButtonPredefines.Combo) column.Controls[i].Dispose();
                else if (shown[i].Kind == ButtonPredefines.SpinUp || shown[i].Kind == ButtonPredefines.SpinDown) column.Controls[i].Size = new Size(16, Math.Max(Height, 20) / 2);
            }
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled || Properties.ReadOnly) return;
            if (e.KeyCode == Keys.Up) { Value = Value + Properties.Increment; e.Handled = true; }
            else if (e.KeyCode == Keys.Down) { Value = Value - Properties.Increment; e.Handled = true; }
        }
    }
}
