// Stand-in for MetroFramework (outside UI library): the theme/style enums and the colours and fonts
// that they give. Light theme = white back, black text; Dark theme = near-black back, light text;
// a colour style is the accent colour of the same name (Default = Blue).
using System.Drawing;
using System.Windows.Forms;

namespace MetroFramework
{
    public enum MetroThemeStyle { Default, Light, Dark }
    public enum MetroColorStyle { Default, Black, White, Silver, Blue, Green, Lime, Teal, Orange, Brown, Pink, Magenta, Purple, Red, Yellow }
    public enum MetroLabelSize { Small, Medium, Tall }
    public enum MetroLabelWeight { Light, Regular, Bold }
    public enum MetroButtonSize { Small, Medium, Tall }
    public enum MetroButtonWeight { Light, Regular, Bold }
    public enum MetroTextBoxSize { Small, Medium, Tall }
    public enum MetroTextBoxWeight { Light, Regular, Bold }
    public enum MetroCheckBoxSize { Small, Medium, Tall }
    public enum MetroCheckBoxWeight { Light, Regular, Bold }
    public enum MetroTabControlSize { Small, Medium, Tall }
    public enum MetroTabControlWeight { Light, Regular, Bold }

    /// <summary>A control whose colours follow a theme and a colour style.</summary>
    public interface IMetroControl
    {
        MetroThemeStyle Theme { get; set; }
        MetroColorStyle Style { get; set; }
    }

    public static class MetroPaint
    {
        public static Color BackColor(MetroThemeStyle theme) => theme == MetroThemeStyle.Dark ? Color.FromArgb(17, 17, 17) : Color.White;
        public static Color ForeColor(MetroThemeStyle theme) => theme == MetroThemeStyle.Dark ? Color.FromArgb(210, 210, 210) : Color.Black;
        public static Color AccentColor(MetroColorStyle style) => Color.FromName((style == MetroColorStyle.Default ? MetroColorStyle.Blue : style).ToString());

        /// <summary>Paints a control in its theme's colours, leaving those it keeps custom.</summary>
        public static void Apply(Control control, MetroThemeStyle theme, bool customBack = false, bool customFore = false)
        {
            if (!customBack) control.BackColor = BackColor(theme);
            if (!customFore) control.ForeColor = ForeColor(theme);
        }

        /// <summary>Sets theme and style on every Metro control of a tree.</summary>
        public static void ApplyTree(Control control, MetroThemeStyle theme, MetroColorStyle style)
        {
            if (control is IMetroControl metro) { metro.Theme = theme; metro.Style = style; }
            foreach (Control child in control.Controls) ApplyTree(child, theme, style);
        }
    }
}

namespace MetroFramework.Fonts
{
    public static class MetroFonts
    {
        public static Font Get(int size, int weight)
        {
            float px = size == 0 ? 12f : size == 1 ? 14f : 18f;
            return new Font("Segoe UI", px, weight == 2 ? FontStyle.Bold : FontStyle.Regular, GraphicsUnit.Pixel);
        }
    }
}

namespace MetroFramework.Drawing
{
    public enum MetroBackgroundImageAlignment { TopLeft, TopCenter, TopRight, MiddleLeft, MiddleCenter, MiddleRight, BottomLeft, BottomCenter, BottomRight, Tile, TileCenter }
}
