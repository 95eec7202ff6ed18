// Stands in for DevExpress.XtraEditors.Container.EditorContainer (a control that keeps repository items for its in-place editors),
// DevExpress.XtraEditors.BaseStyleControl and HScrollBar.
using System.ComponentModel;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors.Container
{
    public class EditorContainer : UserControl, ISupportInitialize
    {
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        public virtual void BeginInit() { }
        public virtual void EndInit() { }
    }
}

namespace DevExpress.XtraEditors
{
    public class BaseStyleControl : BaseControl
    {
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    public class HScrollBar : System.Windows.Forms.HScrollBar
    {
        public LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new LookAndFeel.UserLookAndFeel();
    }
}
