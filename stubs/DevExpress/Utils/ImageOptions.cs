// Stands in for DevExpress.Utils image options and key shortcuts: values kept as set.
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils.Svg;

namespace DevExpress.Utils
{
    public enum SvgImageColorizationMode { Default, None, Full, CommonPalette }

    public class ImageCollectionImageOptions
    {
        public Image Image { get; set; }
        public int ImageIndex { get; set; } = -1;
        public object Images { get; set; }
        public SvgImage SvgImage { get; set; }
        public Size SvgImageSize { get; set; }
        public SvgImageColorizationMode SvgImageColorizationMode { get; set; }
        public bool HasImage => Image != null || SvgImage != null;
        public void Reset() { Image = null; SvgImage = null; ImageIndex = -1; }
        public void Assign(ImageCollectionImageOptions source)
        {
            if (source == null) return;
            Image = source.Image; ImageIndex = source.ImageIndex; Images = source.Images; SvgImage = source.SvgImage; SvgImageSize = source.SvgImageSize; SvgImageColorizationMode = source.SvgImageColorizationMode;
        }
    }

    public class KeyShortcut
    {
        public KeyShortcut() { }
        public KeyShortcut(Keys key) { Key = key; }
        public Keys Key { get; set; }
        public static KeyShortcut Empty => new KeyShortcut(Keys.None);
        public bool IsExist => Key != Keys.None;
        /// <summary>
        /// This stub gives the Keys enum's own text, such as "S, Control" for Ctrl+S; DevExpress
        /// gives a readable shortcut such as "Ctrl+S".
        /// </summary>
        public override string ToString() => Key == Keys.None ? "" : Key.ToString();
    }
}
