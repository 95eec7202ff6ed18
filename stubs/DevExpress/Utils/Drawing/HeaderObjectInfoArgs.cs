// Stands in for DevExpress.Utils.Drawing ObjectInfoArgs and HeaderObjectInfoArgs: what a header is drawn with;
// a custom-draw handler may change the caption before the header is painted.
using System.Drawing;

namespace DevExpress.Utils.Drawing
{
    public class ObjectInfoArgs
    {
        public Rectangle Bounds { get; set; }
    }

    public class HeaderObjectInfoArgs : ObjectInfoArgs
    {
        public string Caption { get; set; } = "";
    }
}
