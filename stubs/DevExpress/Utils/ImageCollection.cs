// Stands in for DevExpress.Utils image collections: keep the images (and SVG bytes) added, keyed by name.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using DevExpress.Utils.Svg;

namespace DevExpress.Utils
{
    public class ImageCollection : Component, ISupportInitialize
    {
        public ImageCollection() { }
        public ImageCollection(IContainer container) { container?.Add(this); }
        public ImageCollectionStreamer ImageStream { get; set; }
        public Size ImageSize { get; set; } = new Size(16, 16);
        public Images Images { get; } = new Images();
        public void AddImage(Image image) => Images.Add(image);
        public void AddImage(Image image, string name) => Images.Add(image, name);
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class ImageCollectionStreamer { }

    public class Images : List<Image>
    {
        private readonly List<string> keys = new List<string>();
        public new void Add(Image image) { base.Add(image); keys.Add(""); }
        public void Add(Image image, string name) { base.Add(image); keys.Add(name ?? ""); }
        public Image this[string name] { get { int i = keys.IndexOf(name); return i < 0 ? null : this[i]; } }
        public IList<string> Keys => keys;
    }

    public class SvgImageCollection : Component, ISupportInitialize, IEnumerable<SvgImage>
    {
        private readonly List<SvgImage> items = new List<SvgImage>();
        private readonly List<string> keys = new List<string>();
        public SvgImageCollection() { }
        public SvgImageCollection(IContainer container) { container?.Add(this); }
        public Size ImageSize { get; set; } = new Size(16, 16);
        public int Count => items.Count;
        public SvgImage this[int index] => index >= 0 && index < items.Count ? items[index] : null;
        public SvgImage this[string name] { get { int i = keys.IndexOf(name); return i < 0 ? null : items[i]; } }
        public void Add(SvgImage image) => Add(image?.GetHashCode().ToString() ?? "", image);
        public void Add(string name, SvgImage image) { items.Add(image); keys.Add(name ?? ""); }
        /// <summary>
        /// This stub ignores the resource name and adds a null image under the key; DevExpress
        /// loads the SVG image from that resource.
        /// </summary>
        public void Add(string name, string resourceName) => Add(name, (SvgImage)null);
        public void Insert(int index, string name, SvgImage image) { items.Insert(index, image); keys.Insert(index, name ?? ""); }
        public bool ContainsKey(string name) => keys.Contains(name);
        public int IndexOf(string name) => keys.IndexOf(name);
        public void Remove(string name) { int i = keys.IndexOf(name); if (i >= 0) { items.RemoveAt(i); keys.RemoveAt(i); } }
        public void Clear() { items.Clear(); keys.Clear(); }
        public IList<string> Keys => keys;
        /// <summary>
        /// This stub returns a blank bitmap of ImageSize for any index, even one out of range;
        /// DevExpress renders the stored SVG image.
        /// </summary>
        public Image GetImage(int index) => new Bitmap(ImageSize.Width, ImageSize.Height);
        public Image GetImage(string name) => keys.Contains(name) ? new Bitmap(ImageSize.Width, ImageSize.Height) : null;
        public void BeginInit() { }
        public void EndInit() { }
        public IEnumerator<SvgImage> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }
}
