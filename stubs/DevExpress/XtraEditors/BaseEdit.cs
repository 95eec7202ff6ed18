// Stands in for DevExpress.XtraEditors BaseControl/BaseEdit: a WinForms control that keeps an edit value and raises its change events.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    public interface IStyleController { }

    public class BaseControl : Control, ISupportInitialize
    {
        /// <summary>
        /// Tips show through one plain WinForms ToolTip, and only the ToolTip text appears.
        /// ToolTipTitle, ToolTipIconType, SuperTip, ToolTipAnchor, ToolTipController and
        /// ShowToolTips are kept but never read in this file. DevExpress shows tips through a
        /// ToolTipController and follows these settings.
        /// </summary>
        internal static readonly ToolTip SharedTips = new ToolTip();
        private string toolTip = "";
        public string ToolTip { get => toolTip; set { toolTip = value ?? ""; SharedTips.SetToolTip(this, toolTip); OnToolTipChanged(); } }
        public string ToolTipTitle { get; set; }
        public ToolTipIconType ToolTipIconType { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public ToolTipAnchor ToolTipAnchor { get; set; }
        public ToolTipController ToolTipController { get; set; }
        public bool ShowToolTips { get; set; } = true;
        /// <summary>
        /// LookAndFeel, StyleController and BorderStyle are stored, but nothing in this file reads
        /// them; DevExpress paints editors according to skin, style controller and border style.
        /// </summary>
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public IStyleController StyleController { get; set; }
        public BorderStyles BorderStyle { get; set; }
        protected virtual void OnToolTipChanged() { }
        public virtual Size CalcBestSize() => PreferredSize;
        public virtual void BeginInit() { }
        public virtual void EndInit() { }
    }

    public class BaseEdit : BaseControl
    {
        private RepositoryItem properties;
        private object editValue;
        private int suppressDisplay;

        public BaseEdit()
        {
            properties = CreateRepositoryItem();
            properties.OwnerEdit = this;
            properties.PropertiesChanged += (s, e) => OnPropertiesChanged();
            new AppearanceBinder(AppearanceTarget, properties.Appearance);
            Size = new Size(100, 20);
        }

        protected virtual RepositoryItem CreateRepositoryItem() => new RepositoryItem();
        /// <summary>A grid's in-place editor takes its column's item itself (where it is of the editor's kind), so that the
        /// item's settings show and its events (ButtonClick, KeyDown, ...) reach the handlers the program put on it.</summary>
        internal void ShareProperties(RepositoryItem item)
        {
            if (item == null || item == properties || !properties.GetType().IsInstanceOfType(item)) return;
            properties = item;
            EventHandler changed = (s, e) => OnPropertiesChanged();
            item.PropertiesChanged += changed;
            Disposed += (s, e) => item.PropertiesChanged -= changed;
            OnPropertiesChanged();
        }
        /// <summary>The WinForms part that shows the appearance (the hosted box where there is one).</summary>
        protected virtual Control AppearanceTarget => this;
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RepositoryItem Properties => properties;

        public event EventHandler EditValueChanged;
        public event ChangingEventHandler EditValueChanging;
        public event CustomDisplayTextEventHandler CustomDisplayText;
        public event InvalidValueExceptionEventHandler InvalidValue;
        public event ConvertEditValueEventHandler ParseEditValue;
        public event ConvertEditValueEventHandler FormatEditValue;
        public event EventHandler Modified;

        public object OldEditValue { get; private set; }
        public bool IsModified { get; set; }
        public bool EnterMoveNextControl { get; set; }
        public string ErrorText { get; set; }
        public bool IsEditorActive => Focused || ContainsFocus;
        public bool ReadOnly { get => Properties.ReadOnly; set => Properties.ReadOnly = value; }

        [Bindable(true)]
        public virtual object EditValue { get => editValue; set => SetEditValue(value); }

        /// <summary>Sets the value: EditValueChanging may cancel or change it, then EditValueChanged fires and the display follows.</summary>
        protected internal bool SetEditValue(object value, bool updateDisplay = true)
        {
            if (ValuesEqual(value, editValue)) { if (updateDisplay) RefreshDisplay(); return true; }
            var e = new ChangingEventArgs(editValue, value);
            EditValueChanging?.Invoke(this, e);
            if (!e.Cancel) Properties.RaiseEditValueChanging(this, e);
            if (e.Cancel) { RefreshDisplay(); return false; }
            OldEditValue = editValue;
            editValue = e.NewValue;
            IsModified = true;
            if (updateDisplay) RefreshDisplay();
            OnEditValueChanged();
            return true;
        }

        protected virtual void OnEditValueChanged()
        {
            EditValueChanged?.Invoke(this, EventArgs.Empty);
            Properties.RaiseEditValueChanged(this, EventArgs.Empty);
            Modified?.Invoke(this, EventArgs.Empty);
        }

        private static bool ValuesEqual(object a, object b)
        {
            if (a is DBNull) a = null;
            if (b is DBNull) b = null;
            return Equals(a, b) && (a == null || a.GetType() == b.GetType());
        }

        /// <summary>Shows the value as text (display format, then CustomDisplayText).</summary>
        protected void RefreshDisplay()
        {
            if (suppressDisplay > 0) return;
            suppressDisplay++;
            try { UpdateDisplayText(GetDisplayText(EditValue)); } finally { suppressDisplay--; }
        }
        protected bool DisplayUpdating => suppressDisplay > 0;
        protected virtual void UpdateDisplayText(string text) => base.Text = text;
        public void UpdateDisplayText() => RefreshDisplay();

        protected virtual string GetDisplayText(object value)
        {
            var text = Properties.GetDisplayText(Properties.FormatValue(FormatValue(value)));
            if (CustomDisplayText != null) { var e = new CustomDisplayTextEventArgs(value, text); CustomDisplayText(this, e); text = e.DisplayText; }
            return text;
        }
        private object FormatValue(object value)
        {
            if (FormatEditValue == null) return value;
            var e = new ConvertEditValueEventArgs(value); FormatEditValue(this, e); return e.Value;
        }
        /// <summary>The editor's laid-out parts.</summary>
        public virtual ViewInfo.BaseEditViewInfo GetViewInfo() => new ViewInfo.BaseEditViewInfo(this);
        protected object ParseValue(object value)
        {
            if (ParseEditValue != null) { var e = new ConvertEditValueEventArgs(value); ParseEditValue(this, e); value = e.Value; }
            return Properties.ParseValue(value);
        }
        protected void RaiseInvalidValue(string error, object value)
        {
            var e = new InvalidValueExceptionEventArgs(error, null, value);
            InvalidValue?.Invoke(this, e);
        }

        protected virtual void OnPropertiesChanged() => ApplyProperties();
        /// <summary>Applies the repository settings (appearance, read-only, ...) to the WinForms parts.</summary>
        protected virtual void ApplyProperties() { }
        protected override void OnHandleCreated(EventArgs e) { base.OnHandleCreated(e); ApplyProperties(); RefreshDisplay(); }
        public override void EndInit() => ApplyProperties();

        public virtual void Reset() => EditValue = null;
        public virtual void SelectAll() { }
        public virtual bool DoValidate() { var e = new CancelEventArgs(); OnValidating(e); if (!e.Cancel) OnValidated(EventArgs.Empty); return !e.Cancel; }
        public virtual void ShowPopup() { }
        public virtual void ClosePopup() { }
        public void RefreshEditValue() => RefreshDisplay();

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (!e.Handled) Properties.RaiseKeyDown(this, e);
            if (!e.Handled && EnterMoveNextControl && e.KeyCode == Keys.Enter && !e.Control && !e.Alt)
            {
                e.Handled = true; e.SuppressKeyPress = true;
                FindForm()?.SelectNextControl(this, !e.Shift, true, true, true);
            }
        }
        protected override void OnKeyPress(KeyPressEventArgs e) { base.OnKeyPress(e); if (!e.Handled) Properties.RaiseKeyPress(this, e); }
        protected override void OnKeyUp(KeyEventArgs e) { base.OnKeyUp(e); Properties.RaiseKeyUp(this, e); }
        protected override void OnClick(EventArgs e) { base.OnClick(e); Properties.RaiseClick(this, e); }
        protected override void OnDoubleClick(EventArgs e) { base.OnDoubleClick(e); Properties.RaiseDoubleClick(this, e); }
        protected override void OnEnter(EventArgs e) { base.OnEnter(e); Properties.RaiseEnter(this, e); }
        protected override void OnLeave(EventArgs e) { base.OnLeave(e); Properties.RaiseLeave(this, e); }
        protected override void OnValidating(CancelEventArgs e) { base.OnValidating(e); Properties.RaiseValidating(this, e); }

        /// <summary>Hooks a hosted WinForms control so its input events come out of this editor.</summary>
        protected void Forward(Control inner)
        {
            inner.KeyDown += (s, e) => OnKeyDown(e);
            inner.KeyPress += (s, e) => OnKeyPress(e);
            inner.KeyUp += (s, e) => OnKeyUp(e);
            inner.Click += (s, e) => OnClick(e);
            inner.DoubleClick += (s, e) => OnDoubleClick(e);
            inner.MouseDown += (s, e) => OnMouseDown(Translate(inner, e));
            inner.MouseUp += (s, e) => OnMouseUp(Translate(inner, e));
            inner.MouseMove += (s, e) => OnMouseMove(Translate(inner, e));
            inner.MouseEnter += (s, e) => OnMouseEnter(e);
            inner.MouseLeave += (s, e) => OnMouseLeave(e);
            inner.MouseHover += (s, e) => OnMouseHover(e);
            inner.MouseWheel += (s, e) => OnMouseWheel(Translate(inner, e));
            inner.GotFocus += (s, e) => OnGotFocus(e);
            inner.LostFocus += (s, e) => OnLostFocus(e);
            inner.PreviewKeyDown += (s, e) => OnPreviewKeyDown(e);
        }
        private MouseEventArgs Translate(Control inner, MouseEventArgs e) =>
            new DXMouseEventArgs(e.Button, e.Clicks, e.X + inner.Left, e.Y + inner.Top, e.Delta);
        protected override void OnToolTipChanged() { foreach (Control c in Controls) SharedTips.SetToolTip(c, ToolTip); }
    }
}
