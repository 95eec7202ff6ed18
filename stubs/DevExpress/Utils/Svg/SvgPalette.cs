// Stands in for DevExpress.Utils.Svg SvgPalette, SvgColor and SvgPaletteHelper: named colours SVG icons are painted with.
// The look-and-feel's palette here is built from the system colours (the stand-in has no skins).
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using DevExpress.LookAndFeel;
using DevExpress.Utils.Drawing;

namespace DevExpress.Utils.Svg
{
    public class SvgColor
    {
        public SvgColor(string name, Color value) { Name = name; Value = value; }
        public string Name { get; }
        public Color Value { get; set; }
    }

    public class SvgPalette
    {
        public List<SvgColor> Colors { get; } = new List<SvgColor>();
        /// <summary>Colours that take precedence over this palette's own.</summary>
        public SvgPalette CustomPalette { get; set; }

        /// <summary>The colour of a style name (Black, Gray, Red, ...): the custom palette's first, then this palette's; empty when neither has it.</summary>
        public Color GetColorByStyleName(string styleName, string attribute)
        {
            var custom = CustomPalette?.GetColorByStyleName(styleName, attribute) ?? Color.Empty;
            if (!custom.IsEmpty) return custom;
            return Colors.FirstOrDefault(c => string.Equals(c.Name, styleName, System.StringComparison.OrdinalIgnoreCase))?.Value ?? Color.Empty;
        }

        public SvgPalette Clone()
        {
            var copy = new SvgPalette { CustomPalette = CustomPalette };
            foreach (var c in Colors) copy.Colors.Add(new SvgColor(c.Name, c.Value));
            return copy;
        }
    }

    public static class SvgPaletteHelper
    {
        /// <summary>The palette icons are painted with in the given state: the system colours by style name.</summary>
        public static SvgPalette GetSvgPalette(UserLookAndFeel lookAndFeel, ObjectState state)
        {
            var p = new SvgPalette();
            p.Colors.Add(new SvgColor("Black", SystemColors.ControlText));
            p.Colors.Add(new SvgColor("Gray", SystemColors.GrayText));
            p.Colors.Add(new SvgColor("White", SystemColors.Window));
            p.Colors.Add(new SvgColor("Blue", SystemColors.Highlight));
            return p;
        }
    }
}

namespace DevExpress.Utils.Drawing
{
    public enum ObjectState { Normal = 0 }
}
