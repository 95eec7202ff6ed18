// Stands in for DevExpress.Utils.Svg.SvgImage: keeps the SVG bytes it was given and draws a blank image.
using System;
using System.Drawing;
using System.IO;

namespace DevExpress.Utils.Svg
{
    /// <summary>Lets a form's .resx hold an SvgImage as its bytes.</summary>
    public class SvgImageConverter : System.ComponentModel.TypeConverter
    {
        public override bool CanConvertFrom(System.ComponentModel.ITypeDescriptorContext context, Type sourceType)
            => sourceType == typeof(byte[]) || base.CanConvertFrom(context, sourceType);
        public override object ConvertFrom(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
            => value is byte[] bytes ? new SvgImage(bytes) : base.ConvertFrom(context, culture, value);
    }

    [System.ComponentModel.TypeConverter(typeof(SvgImageConverter))]
    public class SvgImage
    {
        private readonly byte[] data;
        public SvgImage() { data = new byte[0]; }
        public SvgImage(Stream stream) { data = ReadAll(stream); }
        public SvgImage(byte[] bytes) { data = bytes ?? new byte[0]; }

        public static SvgImage FromStream(Stream stream) => new SvgImage(stream);
        public static SvgImage FromFile(string path) => new SvgImage(File.ReadAllBytes(path));
        public static SvgImage FromResources(string resourceName, System.Reflection.Assembly assembly)
        {
            using (var s = assembly.GetManifestResourceStream(resourceName)) return s == null ? null : new SvgImage(s);
        }

        /// <summary>The SVG bytes as given.</summary>
        public byte[] GetBytes() => (byte[])data.Clone();
        public double Width { get; set; } = 16;
        public double Height { get; set; } = 16;
        public void Save(Stream stream) => stream.Write(data, 0, data.Length);
        public void Save(string path) => File.WriteAllBytes(path, data);
        public Image Render(object palette) => new Bitmap(Math.Max(1, (int)Width), Math.Max(1, (int)Height));

        private static byte[] ReadAll(Stream s)
        {
            if (s == null) return new byte[0];
            using (var ms = new MemoryStream()) { s.CopyTo(ms); return ms.ToArray(); }
        }

        public static implicit operator SvgImage(byte[] bytes) => bytes == null ? null : new SvgImage(bytes);
    }
}
