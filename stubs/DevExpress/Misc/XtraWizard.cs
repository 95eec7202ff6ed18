// Stands in for DevExpress.XtraWizard: a control that shows one page at a time with Back/Next/Finish/Cancel buttons raising their events.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraWizard
{
    public enum WizardStyle { Wizard97, WizardAero }

    public class BaseWizardPage : Panel
    {
        public BaseWizardPage() { Dock = DockStyle.Fill; Visible = false; }
        public bool AllowBack { get; set; } = true;
        public bool AllowNext { get; set; } = true;
        public bool AllowFinish { get; set; }
        public bool AllowCancel { get; set; } = true;
        /// <summary>
        /// Stored only, since nothing here draws it, whereas DevExpress shows the description in
        /// the page header.
        /// </summary>
        public string DescriptionText { get; set; }
    }
    public class WizardPage : BaseWizardPage { }
    /// <summary>
    /// Welcome and completion pages are plain panels like WizardPage here; in DevExpress they have
    /// their own full-page layout.
    /// </summary>
    public class WelcomeWizardPage : BaseWizardPage { }
    public class CompletionWizardPage : BaseWizardPage { }

    public class WizardPageCollection : Collection<BaseWizardPage>
    {
        internal WizardControl Owner;
        public void AddRange(BaseWizardPage[] pages) { foreach (var p in pages) Add(p); }
        protected override void InsertItem(int index, BaseWizardPage item) { base.InsertItem(index, item); Owner?.PageAdded(item); }
    }

    public class WizardCommandButtonClickEventArgs : EventArgs
    {
        public WizardCommandButtonClickEventArgs(BaseWizardPage page) { Page = page; }
        public BaseWizardPage Page { get; }
        public bool Handled { get; set; }
    }
    public delegate void WizardCommandButtonClickEventHandler(object sender, WizardCommandButtonClickEventArgs e);

    public class WizardPageChangedEventArgs : EventArgs
    {
        public WizardPageChangedEventArgs(BaseWizardPage prevPage, BaseWizardPage page) { PrevPage = prevPage; Page = page; }
        public BaseWizardPage PrevPage { get; }
        public BaseWizardPage Page { get; }
    }
    public delegate void WizardPageChangedEventHandler(object sender, WizardPageChangedEventArgs e);

    public class WizardAppearanceCollection
    {
        public AppearanceObject AeroWizardTitle { get; } = new AppearanceObject();
        public AppearanceObject PageTitle { get; } = new AppearanceObject();
        public AppearanceObject Page { get; } = new AppearanceObject();
    }

    public class WizardControl : Control, ISupportInitialize
    {
        private readonly FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 36, FlowDirection = FlowDirection.RightToLeft };
        private readonly Button back = new Button(), next = new Button(), finish = new Button(), cancel = new Button();
        private BaseWizardPage selected;
        public event WizardCommandButtonClickEventHandler NextClick;
        public event WizardCommandButtonClickEventHandler PrevClick;
        public event CancelEventHandler CancelClick;
        public event CancelEventHandler FinishClick;
        public event WizardPageChangedEventHandler SelectedPageChanged;

        public WizardControl()
        {
            Pages = new WizardPageCollection { Owner = this };
            buttons.Controls.AddRange(new Control[] { cancel, finish, next, back });
            Controls.Add(buttons);
            back.Click += (s, e) => { var a = new WizardCommandButtonClickEventArgs(selected); PrevClick?.Invoke(this, a); if (!a.Handled) Move(-1); };
            next.Click += (s, e) => { var a = new WizardCommandButtonClickEventArgs(selected); NextClick?.Invoke(this, a); if (!a.Handled) Move(1); };
            finish.Click += (s, e) => { var a = new CancelEventArgs(); FinishClick?.Invoke(this, a); if (!a.Cancel) { var f = FindForm(); if (f != null) { f.DialogResult = DialogResult.OK; f.Close(); } } };
            cancel.Click += (s, e) => { var a = new CancelEventArgs(); CancelClick?.Invoke(this, a); if (!a.Cancel) { var f = FindForm(); if (f != null) { f.DialogResult = DialogResult.Cancel; f.Close(); } } };
            UpdateButtons();
        }

        public WizardPageCollection Pages { get; }
        /// <summary>
        /// Stored only, so the look never changes; in DevExpress, WizardAero switches the control
        /// to the Aero layout.
        /// </summary>
        public WizardStyle WizardStyle { get; set; }
        public WizardAppearanceCollection Appearance { get; } = new WizardAppearanceCollection();
        public ImageCollectionImageOptions TitleImageOptions { get; } = new ImageCollectionImageOptions();
        public ImageCollectionImageOptions ImageOptions { get; } = new ImageCollectionImageOptions();
        public bool AllowPagePadding { get; set; } = true;
        public string NextText { get => next.Text; set { next.Text = value; } }
        public string PreviousText { get => back.Text; set { back.Text = value; } }
        public string FinishText { get => finish.Text; set { finish.Text = value; } }
        public string CancelText { get => cancel.Text; set { cancel.Text = value; } }

        public BaseWizardPage SelectedPage
        {
            get => selected;
            set
            {
                if (value == selected || value == null) return;
                var prev = selected;
                selected = value;
                foreach (var p in Pages) p.Visible = p == value;
                UpdateButtons();
                SelectedPageChanged?.Invoke(this, new WizardPageChangedEventArgs(prev, value));
            }
        }
        public int SelectedPageIndex { get => Pages.IndexOf(selected); set { if (value >= 0 && value < Pages.Count) SelectedPage = Pages[value]; } }

        internal void PageAdded(BaseWizardPage page)
        {
            if (page.Parent != this) Controls.Add(page);
            page.BringToFront();
            if (selected == null) SelectedPage = page; else page.Visible = false;
        }
        private new void Move(int step) => SelectedPageIndex = SelectedPageIndex + step;
        private void UpdateButtons()
        {
            if (back.Text.Length == 0) { back.Text = "< Back"; next.Text = "Next >"; finish.Text = "Finish"; cancel.Text = "Cancel"; }
            int i = SelectedPageIndex;
            back.Enabled = selected != null && selected.AllowBack && i > 0;
            next.Visible = !(selected?.AllowFinish ?? false) && i < Pages.Count - 1;
            next.Enabled = selected?.AllowNext ?? false;
            finish.Visible = (selected?.AllowFinish ?? false) || (i >= 0 && i == Pages.Count - 1);
            cancel.Enabled = selected?.AllowCancel ?? true;
        }
        public void BeginInit() { }
        public void EndInit() => UpdateButtons();
    }
}
