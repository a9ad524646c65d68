using System;
using System.Collections.Generic;
using System.Linq;
using MetroFramework;

namespace AlbeRia
{
    /// <summary>
    /// The theme and colour style in force for every form, and the names the configuration may give them.
    /// </summary>
    public static class ApplicationData
    {
        public static MetroThemeStyle Theme { get; set; } = MetroThemeStyle.Light;

        public static MetroColorStyle Style { get; set; } = MetroColorStyle.Blue;

        /// <summary>Each theme by its name (AppConfig.ApplicationTheme).</summary>
        public static readonly Dictionary<string, MetroThemeStyle> ValidThemes =
            Enum.GetValues(typeof(MetroThemeStyle)).Cast<MetroThemeStyle>().ToDictionary(t => t.ToString());

        /// <summary>Each colour style by its name (AppConfig.ApplicationStyle).</summary>
        public static readonly Dictionary<string, MetroColorStyle> ValidStyles =
            Enum.GetValues(typeof(MetroColorStyle)).Cast<MetroColorStyle>().ToDictionary(s => s.ToString());
    }
}
