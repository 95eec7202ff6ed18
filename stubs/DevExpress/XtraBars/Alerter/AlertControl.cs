// Stands in for DevExpress.XtraBars.Alerter: the alert control shows a small plain form with a caption and text
// near the owner's lower right corner, closes it after AutoFormDelay, and raises AlertClick when it is clicked.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraBars.Alerter
{
    public delegate void AlertClickEventHandler(object sender, AlertClickEventArgs e);

    public class AlertClickEventArgs : EventArgs
    {
        public AlertClickEventArgs(AlertForm alertForm) { AlertForm = alertForm; }
        public AlertForm AlertForm { get; }
    }

    public class AlertForm : Form
    {
        internal AlertForm(string caption, string text, bool rightToLeft)
        {
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            TopMost = true;
            Size = new Size(320, 120);
            Text = caption;
            RightToLeft = rightToLeft ? RightToLeft.Yes : RightToLeft.No;
            Body = new Label { Dock = DockStyle.Fill, Text = text, Padding = new Padding(8) };
            Controls.Add(Body);
        }
        internal Label Body { get; }
    }

    public class AlertControl : Component
    {
        public AlertControl() { }
        public AlertControl(IContainer container) { container?.Add(this); }

        /// <summary>How long each alert stays on screen, in milliseconds.</summary>
        public int AutoFormDelay { get; set; } = 7000;
        /// <summary>
        /// AppearanceCaption is stored but never applied, and only the right-to-left option of
        /// AppearanceText is read; DevExpress applies both appearances to the alert window.
        /// </summary>
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public AppearanceObject AppearanceText { get; } = new AppearanceObject();

        public event AlertClickEventHandler AlertClick;

        public void Show(Form owner, string caption, string text)
        {
            var rtl = AppearanceText.TextOptions.RightToLeft || (owner != null && owner.RightToLeft == RightToLeft.Yes);
            var form = new AlertForm(caption, text, rtl);
            var area = owner != null && owner.IsHandleCreated ? owner.Bounds : Screen.PrimaryScreen.WorkingArea;
            // Every alert gets this same corner position, so alerts shown close together overlap,
            // whereas DevExpress stacks its alert windows.
            form.Location = new Point(area.Right - form.Width - 8, area.Bottom - form.Height - 8);
            EventHandler click = (s, e) => AlertClick?.Invoke(this, new AlertClickEventArgs(form));
            form.Click += click;
            form.Body.Click += click;
            var timer = new Timer { Interval = Math.Max(1, AutoFormDelay) };
            timer.Tick += (s, e) => { timer.Dispose(); if (!form.IsDisposed) form.Close(); };
            form.FormClosed += (s, e) => { timer.Dispose(); form.Dispose(); };
            if (owner != null && !owner.IsDisposed) form.Show(owner); else form.Show();
            timer.Start();
        }
    }
}
