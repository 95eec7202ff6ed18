// Stands in for DevExpress.XtraBars.Ribbon.ViewInfo: where a status-bar link is drawn (the bounds of the tool strip
// item that shows it) and how wide a caption would be in the bar's font.
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils.Drawing;

namespace DevExpress.XtraBars.Ribbon.ViewInfo
{
    public class RibbonStatusBarViewInfo
    {
        private readonly RibbonStatusBar bar;
        internal RibbonStatusBarViewInfo(RibbonStatusBar bar) { this.bar = bar; }
        public RibbonItemViewInfoCollection Items => new RibbonItemViewInfoCollection(bar);
    }

    public class RibbonItemViewInfoCollection
    {
        private readonly RibbonStatusBar bar;
        internal RibbonItemViewInfoCollection(RibbonStatusBar bar) { this.bar = bar; }
        /// <summary>The view of a link the bar shows, or Nothing.</summary>
        public RibbonItemViewInfo this[BarItemLink link]
        {
            get
            {
                var shown = link?.ShownBy;
                if (shown == null || shown.IsDisposed || shown.Owner == null || shown.Owner.Parent != bar) return null;
                return new RibbonItemViewInfo(shown, bar.Font);
            }
        }
    }

    public class RibbonItemViewInfo
    {
        private readonly ToolStripItem shown;
        internal RibbonItemViewInfo(ToolStripItem shown, Font font) { this.shown = shown; ItemCalculator = new RibbonItemViewInfoCalculator(font); }
        public Rectangle CaptionBounds => shown.ContentRectangle;
        public RibbonItemViewInfoCalculator ItemCalculator { get; }
    }

    public class RibbonItemViewInfoCalculator
    {
        private readonly Font font;
        internal RibbonItemViewInfoCalculator(Font font) { this.font = font; }
        public Size CalcLineTextSize(GraphicsCache cache, RibbonItemViewInfo item, string text) =>
            TextRenderer.MeasureText(cache.Graphics, text ?? "", font);
    }
}
