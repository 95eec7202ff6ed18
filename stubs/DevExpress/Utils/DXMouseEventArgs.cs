// Stands in for DevExpress.Utils.DXMouseEventArgs: mouse arguments a handler can mark handled.
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public class DXMouseEventArgs : MouseEventArgs
    {
        public DXMouseEventArgs(MouseButtons buttons, int clicks, int x, int y, int delta) : base(buttons, clicks, x, y, delta) { }
        public bool Handled { get; set; }
        public static DXMouseEventArgs GetMouseArgs(MouseEventArgs e) =>
            e as DXMouseEventArgs ?? new DXMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta);
        public static DXMouseEventArgs GetMouseArgs(Control control, System.EventArgs e) =>
            e is MouseEventArgs m ? GetMouseArgs(m) : new DXMouseEventArgs(Control.MouseButtons, 1, control.PointToClient(Control.MousePosition).X, control.PointToClient(Control.MousePosition).Y, 0);
    }
}
