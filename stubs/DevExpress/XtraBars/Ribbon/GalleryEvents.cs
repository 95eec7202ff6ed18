// Stands in for DevExpress.XtraBars.Ribbon gallery custom-draw event arguments: what to paint and where.
using System;
using System.Drawing;
using DevExpress.Utils.Drawing;

namespace DevExpress.XtraBars.Ribbon
{
    public class GalleryCustomDrawEventArgs : EventArgs
    {
        public GalleryCustomDrawEventArgs(GraphicsCache cache, Rectangle bounds) { Cache = cache; Bounds = bounds; }
        public GraphicsCache Cache { get; }
        public Rectangle Bounds { get; }
        public bool Handled { get; set; }
    }

    public class GalleryItemCustomDrawEventArgs : GalleryCustomDrawEventArgs
    {
        public GalleryItemCustomDrawEventArgs(GraphicsCache cache, Rectangle bounds) : base(cache, bounds) { }
    }
}
