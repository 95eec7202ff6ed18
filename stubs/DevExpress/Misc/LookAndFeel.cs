// Stands in for DevExpress.LookAndFeel and DevExpress.Skins: look-and-feel settings that are kept, and skin colours taken from the system colours.
using System;
using System.Drawing;
using DevExpress.Skins;

namespace DevExpress.LookAndFeel
{
    public enum LookAndFeelStyle { Flat, UltraFlat, Style3D, Office2003, Skin }

    public class UserLookAndFeel : ISkinProvider
    {
        private string skinName = "";
        public static UserLookAndFeel Default { get; } = new UserLookAndFeel();
        public string SkinName { get => skinName; set { if (skinName == value) return; skinName = value ?? ""; OnStyleChanged(); } }
        public bool UseDefaultLookAndFeel { get; set; } = true;
        public LookAndFeelStyle Style { get; set; } = LookAndFeelStyle.Skin;
        public string ActiveSkinName => UseDefaultLookAndFeel && this != Default ? Default.ActiveSkinName : skinName;
        public string ActiveSvgPaletteName { get; set; } = "";
        public event EventHandler StyleChanged;
        public void SetSkinStyle(string name) => SkinName = name;
        public void SetSkinStyle(string name, string paletteName) { ActiveSvgPaletteName = paletteName ?? ""; SkinName = name; }
        protected void OnStyleChanged() => StyleChanged?.Invoke(this, EventArgs.Empty);
        /// <summary>
        /// updateOpenForms is ignored and only the flag is set, so forms that are already open keep
        /// their layout, unlike DevExpress, which can apply the mode to them.
        /// </summary>
        public static void ForceCompactUIMode(bool force, bool updateOpenForms = false) => CompactUIMode = force;
        public static bool CompactUIMode { get; private set; }
        string ISkinProvider.SkinName => ActiveSkinName;
    }

    public static class LookAndFeelHelper
    {
        /// <summary>The colour the look-and-feel paints a system colour with: its current value (there are no skins here).</summary>
        public static Color GetSystemColor(UserLookAndFeel lookAndFeel, Color color) => color.IsSystemColor ? Color.FromArgb(color.ToArgb()) : color;
    }

    /// <summary>Named colours of the active skin; here the matching system colours.</summary>
    public static class DXSkinColors
    {
        public static class ForeColors
        {
            public static Color Critical => Color.Firebrick;
            public static Color Warning => Color.DarkOrange;
            public static Color Information => Color.SteelBlue;
            public static Color Question => Color.SteelBlue;
            public static Color Success => Color.SeaGreen;
            public static Color Primary => Color.RoyalBlue;
            public static Color DisabledText => SystemColors.GrayText;
            public static Color ControlText => SystemColors.ControlText;
            public static Color WindowText => SystemColors.WindowText;
        }
        public static class FillColors
        {
            public static Color Primary => Color.RoyalBlue;
            public static Color Critical => Color.Firebrick;
            public static Color Warning => Color.DarkOrange;
            public static Color Success => Color.SeaGreen;
            public static Color Question => Color.SteelBlue;
        }
    }
}

namespace DevExpress.Skins
{
    public interface ISkinProvider { string SkinName { get; } }

    public class Skin
    {
        public SkinColors Colors { get; } = new SkinColors();
        public string Name { get; set; }
        public SkinElement this[string name] => new SkinElement { Name = name };
    }

    public class SkinElement { public string Name { get; set; } public SkinColor Color { get; } = new SkinColor(); }
    public class SkinColor { public Color BackColor { get; set; } = SystemColors.Control; public Color ForeColor { get; set; } = SystemColors.ControlText; }

    /// <summary>Skin colours by name, falling back on the colour the caller gives.</summary>
    public class SkinColors
    {
        public Color GetColor(string name) => GetColor(name, Color.Empty);
        public Color GetColor(string name, Color defaultColor)
        {
            switch (name)
            {
                case "Window": return SystemColors.Window;
                case "WindowText": return SystemColors.WindowText;
                case "Control": return SystemColors.Control;
                case "ControlText": return SystemColors.ControlText;
                case "DisabledText": return SystemColors.GrayText;
                case "Highlight": return SystemColors.Highlight;
                case "HighlightText": return SystemColors.HighlightText;
                default: return defaultColor;
            }
        }
    }

    public static class CommonSkins
    {
        /// <summary>
        /// Each call builds a new Skin, and every element it hands out carries the system Control
        /// colours whatever skin is named, whereas DevExpress returns the loaded skin's own
        /// elements and colours.
        /// </summary>
        public static Skin GetSkin(ISkinProvider provider) => new Skin { Name = provider?.SkinName };
    }

}
