// Stands in for DevExpress.XtraBars.Docking: a dock panel is a plain Panel; its container is a Panel too.
using System.Windows.Forms;

namespace DevExpress.XtraBars.Docking
{
    public class DockPanel : Panel
    {
    }

    public class ControlContainer : Panel
    {
    }
}
