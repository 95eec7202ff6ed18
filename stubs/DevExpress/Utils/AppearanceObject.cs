// Stands in for DevExpress.Utils: appearance settings that hold the values set on them.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace DevExpress.Utils
{
    public class AppearanceObject
    {
        private Font font;
        private Color backColor = Color.Empty, backColor2 = Color.Empty, foreColor = Color.Empty, borderColor = Color.Empty;
        private LinearGradientMode gradientMode;
        private Image image;
        private FontStyle fontStyleDelta;
        private float fontSizeDelta;
        private int updating;
        public AppearanceObject() { TextOptions.Owner = this; Options.Owner = this; }
        public AppearanceObject(AppearanceObject source) : this() { if (source != null) Assign(source); }
        /// <summary>Raised when a value changes, so the control showing it can repaint.</summary>
        public event EventHandler Changed;
        internal void OnChanged() { if (updating == 0) Changed?.Invoke(this, EventArgs.Empty); }
        private void Set<T>(ref T field, T value) { if (Equals(field, value)) return; field = value; OnChanged(); }
        // Setting a value also switches on its Use option, as the callers expect.
        public Color BackColor { get => backColor; set { Options.UseBackColor = true; Set(ref backColor, value); } }
        public Color BackColor2 { get => backColor2; set => Set(ref backColor2, value); }
        public Color ForeColor { get => foreColor; set { Options.UseForeColor = true; Set(ref foreColor, value); } }
        public Color BorderColor { get => borderColor; set { Options.UseBorderColor = true; Set(ref borderColor, value); } }
        public Image Image { get => image; set { Options.UseImage = true; Set(ref image, value); } }
        public Font Font
        {
            get { var f = font ?? Control_DefaultFont; return FontStyleDelta == 0 && FontSizeDelta == 0 ? f : new Font(f.FontFamily, Math.Max(1, f.Size + FontSizeDelta), f.Style | FontStyleDelta); }
            set { Options.UseFont = true; Set(ref font, value); }
        }
        public TextOptions TextOptions { get; } = new TextOptions();
        public AppearanceOptions Options { get; } = new AppearanceOptions();
        public string Name { get; set; }
        internal bool HasFont => font != null || fontStyleDelta != 0 || fontSizeDelta != 0;
        public FontStyle FontStyleDelta { get => fontStyleDelta; set => Set(ref fontStyleDelta, value); }
        public float FontSizeDelta { get => fontSizeDelta; set => Set(ref fontSizeDelta, value); }
        public object Clone() { var c = new AppearanceObject(); c.Assign(this); return c; }
        private static Font Control_DefaultFont => System.Windows.Forms.Control.DefaultFont;
        public Font GetFont() => Font;
        public Brush GetBackBrush(Drawing.GraphicsCache cache) => cache.GetSolidBrush(BackColor.IsEmpty ? SystemColors.Window : BackColor);
        public Brush GetForeBrush(Drawing.GraphicsCache cache) => cache.GetSolidBrush(ForeColor.IsEmpty ? SystemColors.WindowText : ForeColor);
        /// <summary>Draws text in the bounds with these colours, font and alignment.</summary>
        public void DrawString(Drawing.GraphicsCache cache, string text, Rectangle bounds)
        {
            // This stub's DrawString reads only alignment, word wrap and right-to-left from
            // TextOptions and leaves Trimming and HotkeyPrefix unused, unlike DevExpress, which
            // applies those settings too when it draws text.
            using (var format = new StringFormat())
            {
                format.Alignment = TextOptions.HAlignment == HorzAlignment.Center ? StringAlignment.Center : TextOptions.HAlignment == HorzAlignment.Far ? StringAlignment.Far : StringAlignment.Near;
                format.LineAlignment = TextOptions.VAlignment == VertAlignment.Top ? StringAlignment.Near : TextOptions.VAlignment == VertAlignment.Bottom ? StringAlignment.Far : StringAlignment.Center;
                if (TextOptions.WordWrap != WordWrap.Wrap) format.FormatFlags |= StringFormatFlags.NoWrap;
                if (TextOptions.RightToLeft) format.FormatFlags |= StringFormatFlags.DirectionRightToLeft;
                cache.Graphics.DrawString(text ?? "", Font, GetForeBrush(cache), bounds, format);
            }
        }
        public void Assign(AppearanceObject source)
        {
            if (source == null) return;
            BeginUpdate();
            backColor = source.backColor; backColor2 = source.backColor2; foreColor = source.foreColor; borderColor = source.borderColor;
            gradientMode = source.gradientMode; image = source.image; font = source.font; fontStyleDelta = source.fontStyleDelta; fontSizeDelta = source.fontSizeDelta;
            TextOptions.Assign(source.TextOptions); Options.Assign(source.Options);
            EndUpdate();
        }
        public void Reset()
        {
            BeginUpdate();
            backColor = backColor2 = foreColor = borderColor = Color.Empty; font = null; image = null; fontStyleDelta = 0; fontSizeDelta = 0;
            TextOptions.Assign(new TextOptions()); Options.Assign(new AppearanceOptions());
            EndUpdate();
        }
        public void BeginUpdate() => updating++;
        public void EndUpdate() { if (updating > 0) updating--; OnChanged(); }
    }

    public class SerializableAppearanceObject : AppearanceObject { }

    public class AppearanceOptions
    {
        private bool useBackColor, useForeColor, useBorderColor, useFont, useTextOptions, useImage;
        internal AppearanceObject Owner;
        private void Set(ref bool field, bool value) { if (field == value) return; field = value; Owner?.OnChanged(); }
        public bool UseBackColor { get => useBackColor; set => Set(ref useBackColor, value); }
        public bool UseForeColor { get => useForeColor; set => Set(ref useForeColor, value); }
        public bool UseBorderColor { get => useBorderColor; set => Set(ref useBorderColor, value); }
        public bool UseFont { get => useFont; set => Set(ref useFont, value); }
        public bool UseTextOptions { get => useTextOptions; set => Set(ref useTextOptions, value); }
        public bool UseImage { get => useImage; set => Set(ref useImage, value); }
        public void Assign(AppearanceOptions o)
        {
            useBackColor = o.useBackColor; useForeColor = o.useForeColor; useBorderColor = o.useBorderColor;
            useFont = o.useFont; useTextOptions = o.useTextOptions; useImage = o.useImage; Owner?.OnChanged();
        }
    }

    public class TextOptions
    {
        private HorzAlignment hAlignment;
        private VertAlignment vAlignment;
        private WordWrap wordWrap;
        private Trimming trimming;
        private HKeyPrefix hotkeyPrefix;
        private bool rightToLeft;
        internal AppearanceObject Owner;
        private void Set<T>(ref T field, T value) { if (Owner != null) Owner.Options.UseTextOptions = true; if (Equals(field, value)) return; field = value; Owner?.OnChanged(); }
        public HorzAlignment HAlignment { get => hAlignment; set => Set(ref hAlignment, value); }
        public VertAlignment VAlignment { get => vAlignment; set => Set(ref vAlignment, value); }
        public WordWrap WordWrap { get => wordWrap; set => Set(ref wordWrap, value); }
        public Trimming Trimming { get => trimming; set => Set(ref trimming, value); }
        public HKeyPrefix HotkeyPrefix { get => hotkeyPrefix; set => Set(ref hotkeyPrefix, value); }
        public bool RightToLeft { get => rightToLeft; set => Set(ref rightToLeft, value); }
        public void Assign(TextOptions o)
        {
            hAlignment = o.hAlignment; vAlignment = o.vAlignment; wordWrap = o.wordWrap; trimming = o.trimming; hotkeyPrefix = o.hotkeyPrefix; rightToLeft = o.rightToLeft; Owner?.OnChanged();
        }
    }

    /// <summary>Default colours and alignment a control falls back on.</summary>
    public class AppearanceDefault
    {
        public AppearanceDefault() { }
        public AppearanceDefault(Color foreColor, Color backColor) { ForeColor = foreColor; BackColor = backColor; }
        public AppearanceDefault(Color foreColor, Color backColor, HorzAlignment hAlignment) : this(foreColor, backColor) { HAlignment = hAlignment; }
        public Color ForeColor { get; set; }
        public Color BackColor { get; set; }
        public Color BorderColor { get; set; }
        public Font Font { get; set; }
        public HorzAlignment HAlignment { get; set; }
        public VertAlignment VAlignment { get; set; }
    }
}
