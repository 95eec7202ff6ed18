// Stands in for DevExpress.XtraBars.Ribbon.RibbonForm: a form (an XtraForm, so a WinForms Form) that knows its ribbon and status bar.
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.XtraBars.Ribbon
{
    public class RibbonForm : XtraEditors.XtraForm
    {
        private RibbonControl ribbon;
        private RibbonStatusBar statusBar;
        private RibbonVisibility ribbonVisibility;

        /// <summary>The ribbon set here, or else the first one among the form's controls.</summary>
        public RibbonControl Ribbon
        {
            get => ribbon ?? Controls.OfType<RibbonControl>().FirstOrDefault();
            set { ribbon = value; ApplyRibbonVisibility(); }
        }

        public RibbonStatusBar StatusBar
        {
            get => statusBar ?? Controls.OfType<RibbonStatusBar>().FirstOrDefault();
            set => statusBar = value;
        }


        /// <summary>Hidden hides the ribbon's display (its pages) while the ribbon control stays on the form.</summary>
        public RibbonVisibility RibbonVisibility
        {
            get => ribbonVisibility;
            set { ribbonVisibility = value; ApplyRibbonVisibility(); }
        }

        private void ApplyRibbonVisibility() { Ribbon?.SetDisplayHidden(ribbonVisibility == RibbonVisibility.Hidden); }
    }
}
