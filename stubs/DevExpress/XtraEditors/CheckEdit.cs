// Stands in for DevExpress.XtraEditors.CheckEdit and ToggleSwitch: a CheckBox inside an editor whose EditValue follows the check.
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors.Repository
{
    public class BaseRepositoryItemCheckEdit : RepositoryItem
    {
        private string caption = "";
        public string Caption { get => caption; set { caption = value ?? ""; OnPropertiesChanged(); } }
        public bool AutoWidth { get; set; }
        public HorzAlignment GlyphAlignment { get; set; }
        public object ContentAlignment { get; set; }
    }

    public class RepositoryItemCheckEdit : BaseRepositoryItemCheckEdit
    {
        public object ValueChecked { get; set; } = true;
        public object ValueUnchecked { get; set; } = false;
        public object ValueGrayed { get; set; }
        public bool AllowGrayed { get; set; }
        /// <summary>
        /// NullStyle is stored but never read in this stub, so it has no effect on the box. In
        /// DevExpress it picks how a null EditValue is drawn.
        /// </summary>
        public StyleIndeterminate NullStyle { get; set; }
        /// <summary>
        /// The Style set here never changes the check glyph in this stub, unlike DevExpress, where
        /// it selects the glyph's look.
        /// </summary>
        public CheckBoxOptions CheckBoxOptions { get; } = new CheckBoxOptions();
        public ImageOptions ImageOptions { get; } = new ImageOptions();
        public event EventHandler CheckedChanged;
        public event EventHandler CheckStateChanged;
        internal void RaiseCheckedChanged(object sender) { CheckedChanged?.Invoke(sender, EventArgs.Empty); CheckStateChanged?.Invoke(sender, EventArgs.Empty); }
        public override BaseEdit CreateEditor() => new CheckEdit();
        public override string GetDisplayText(FormatInfo format, object editValue) => Equals(editValue, ValueChecked) ? "Checked" : "Unchecked";
    }

    public class CheckBoxOptions { public object Style { get; set; } public Size SvgImageSize { get; set; } }
    public class ImageOptions : ImageCollectionImageOptions { }

    public class RepositoryItemToggleSwitch : BaseRepositoryItemCheckEdit
    {
        public string OnText { get; set; } = "On";
        public string OffText { get; set; } = "Off";
        public bool ShowText { get; set; } = true;
        public object ValueOn { get; set; } = true;
        public object ValueOff { get; set; } = false;
        public event EventHandler Toggled;
        internal void RaiseToggled(object sender) => Toggled?.Invoke(sender, EventArgs.Empty);
        public override BaseEdit CreateEditor() => new ToggleSwitch();
    }
}

namespace DevExpress.XtraEditors
{
    public class CheckEdit : BaseEdit
    {
        private readonly CheckBox box = new CheckBox { Dock = DockStyle.Fill, AutoSize = false };
        public event EventHandler CheckedChanged;
        public event EventHandler CheckStateChanged;

        public CheckEdit()
        {
            Controls.Add(box);
            Forward(box);
            box.CheckStateChanged += (s, e) => { if (!DisplayUpdating) SetEditValue(ValueFor(box.CheckState), false); };
            SetEditValue(Properties.ValueUnchecked, false);
            Size = new Size(75, 20);
        }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemCheckEdit();
        protected override Control AppearanceTarget => box;
        public new RepositoryItemCheckEdit Properties => (RepositoryItemCheckEdit)base.Properties;

        public bool Checked { get => CheckState == CheckState.Checked; set => CheckState = value ? CheckState.Checked : CheckState.Unchecked; }
        public CheckState CheckState
        {
            get => Equals(EditValue, Properties.ValueChecked) || (EditValue is bool b && b && Properties.ValueChecked is bool) ? CheckState.Checked
                 : Properties.AllowGrayed && (EditValue == null || EditValue is DBNull || Equals(EditValue, Properties.ValueGrayed)) ? CheckState.Indeterminate : CheckState.Unchecked;
            set => EditValue = ValueFor(value);
        }
        public override string Text { get => Properties.Caption; set => Properties.Caption = value; }
        private object ValueFor(CheckState s) => s == CheckState.Checked ? Properties.ValueChecked : s == CheckState.Indeterminate ? Properties.ValueGrayed : Properties.ValueUnchecked;

        protected override void UpdateDisplayText(string text) { box.ThreeState = Properties.AllowGrayed; box.CheckState = CheckState; }
        protected override void OnEditValueChanged()
        {
            base.OnEditValueChanged();
            CheckedChanged?.Invoke(this, EventArgs.Empty);
            CheckStateChanged?.Invoke(this, EventArgs.Empty);
            Properties.RaiseCheckedChanged(this);
        }
        protected override void ApplyProperties()
        {
            base.ApplyProperties();
            box.Text = Properties.Caption;
            // The stub shows ReadOnly by disabling the inner box, which also grays it out. A
            // read-only DevExpress CheckEdit keeps its normal look and only refuses changes.
            box.Enabled = !Properties.ReadOnly;
            var h = Properties.GlyphAlignment;
            box.CheckAlign = h == HorzAlignment.Far ? ContentAlignment.MiddleRight : h == HorzAlignment.Center ? ContentAlignment.MiddleCenter : ContentAlignment.MiddleLeft;
        }
        protected override void OnRightToLeftChanged(EventArgs e) { base.OnRightToLeftChanged(e); box.RightToLeft = RightToLeft; }
    }

    public class ToggleSwitch : BaseEdit
    {
        /// <summary>
        /// The switch is drawn as a WinForms push-button check box that stays pressed while on. The
        /// DevExpress ToggleSwitch draws a sliding switch instead.
        /// </summary>
        private readonly CheckBox box = new CheckBox { Dock = DockStyle.Fill, Appearance = Appearance.Button, TextAlign = ContentAlignment.MiddleCenter };
        public event EventHandler Toggled;

        public ToggleSwitch()
        {
            Controls.Add(box);
            Forward(box);
            box.CheckedChanged += (s, e) => { if (!DisplayUpdating) IsOn = box.Checked; };
            SetEditValue(Properties.ValueOff, false);
            Size = new Size(95, 24);
        }
        protected override RepositoryItem CreateRepositoryItem() => new RepositoryItemToggleSwitch();
        public new RepositoryItemToggleSwitch Properties => (RepositoryItemToggleSwitch)base.Properties;

        public bool IsOn { get => Equals(EditValue, Properties.ValueOn); set => EditValue = value ? Properties.ValueOn : Properties.ValueOff; }
        public void Toggle() => IsOn = !IsOn;
        protected override void UpdateDisplayText(string text)
        {
            box.Checked = IsOn;
            box.Text = Properties.ShowText ? (IsOn ? Properties.OnText : Properties.OffText) : "";
        }
        protected override void OnEditValueChanged()
        {
            base.OnEditValueChanged();
            Toggled?.Invoke(this, EventArgs.Empty);
            Properties.RaiseToggled(this);
        }
        protected override void ApplyProperties() { base.ApplyProperties(); box.Enabled = !Properties.ReadOnly; UpdateDisplayText(null); }
    }
}
