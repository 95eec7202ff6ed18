// Stand-in for Bunifu.Framework.UI.BunifuImageButton: a PictureBox that shows ImageActive and
// grows by Zoom pixels while the mouse is over it.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Bunifu.Framework.UI
{
    /// <summary>
    /// Mouse enter saves Image and Bounds, then grows each side by Zoom/2; mouse leave restores
    /// both.
    /// </summary>
    public class BunifuImageButton : PictureBox
    {
        private Image _normal;
        private Rectangle _bounds;
        private bool _hover;

        public Image ImageActive { get; set; }

        public int Zoom { get; set; }

        protected override void OnMouseEnter(EventArgs e)
        {
            _hover = true;
            _normal = Image;
            _bounds = Bounds;
            if (ImageActive != null) Image = ImageActive;
            if (Zoom > 0) Bounds = Rectangle.Inflate(_bounds, Zoom / 2, Zoom / 2);
            base.OnMouseEnter(e);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            if (_hover)
            {
                _hover = false;
                Image = _normal;
                Bounds = _bounds;
            }
            base.OnMouseLeave(e);
        }
    }
}
