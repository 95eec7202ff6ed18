// Stands in for DevExpress.Utils.DPI.ScaleHelper: scales sizes by a DPI factor (1 here).
using System.Drawing;

namespace DevExpress.Utils.DPI
{
    public class ScaleHelper
    {
        public ScaleHelper() : this(1f) { }
        public ScaleHelper(float scaleFactor) { ScaleFactor = scaleFactor; }
        public float ScaleFactor { get; }
    }
}
