// Stands in for DevExpress.Utils.PointFloat (report control positions) and the small Utils helpers the project calls.
using System;
using System.Drawing;

namespace DevExpress.Utils
{
    public struct PointFloat
    {
        public PointFloat(float x, float y) { X = x; Y = y; }
        public PointFloat(PointF p) : this(p.X, p.Y) { }
        public float X { get; set; }
        public float Y { get; set; }
        public bool IsEmpty => X == 0 && Y == 0;
        public static PointFloat Empty => new PointFloat(0, 0);
        public static implicit operator PointF(PointFloat p) => new PointF(p.X, p.Y);
        public static implicit operator PointFloat(PointF p) => new PointFloat(p.X, p.Y);
        public override string ToString() => $"{{X={X}, Y={Y}}}";
    }

    public enum HKeyPrefix { None, Show, Hide }
}

namespace DevExpress.Utils.Drawing.Helpers
{
    public static class StockIconHelper
    {
        /// <summary>The icon to show for a system icon; here the system icon itself.</summary>
        public static Icon GetWindows8AssociatedIcon(Icon icon) => icon;
    }
}
