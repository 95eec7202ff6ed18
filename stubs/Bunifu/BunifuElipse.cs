// Stand-in for Bunifu.Framework.UI.BunifuElipse: rounds the corners of TargetControl by
// ElipseRadius, again whenever the control is resized.
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Bunifu.Framework.UI
{
    /// <summary>
    /// Setting TargetControl moves the resize handler to the new control; radius, target or size
    /// changes rebuild its Region from corner arcs of diameter 2×radius, skipping non-positive
    /// sizes.
    /// </summary>
    public class BunifuElipse : Component
    {
        private Control _target;
        private int _radius = 5;

        public BunifuElipse() { }

        public BunifuElipse(IContainer container) { container?.Add(this); }

        public int ElipseRadius
        {
            get => _radius;
            set { _radius = value; Apply(); }
        }

        public Control TargetControl
        {
            get => _target;
            set
            {
                if (_target != null) _target.SizeChanged -= TargetSizeChanged;
                _target = value;
                if (_target != null) _target.SizeChanged += TargetSizeChanged;
                Apply();
            }
        }

        private void TargetSizeChanged(object sender, System.EventArgs e) => Apply();

        private void Apply()
        {
            if (_target == null || _radius <= 0 || _target.Width <= 0 || _target.Height <= 0) return;
            int d = _radius * 2;
            using (var path = new GraphicsPath())
            {
                path.AddArc(0, 0, d, d, 180, 90);
                path.AddArc(_target.Width - d, 0, d, d, 270, 90);
                path.AddArc(_target.Width - d, _target.Height - d, d, d, 0, 90);
                path.AddArc(0, _target.Height - d, d, d, 90, 90);
                path.CloseFigure();
                var old = _target.Region;
                _target.Region = new Region(path);
                old?.Dispose();
            }
        }
    }
}
