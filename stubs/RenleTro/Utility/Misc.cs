// Stand-in for the maker's RenleTro.Utility library (not served by any registry): small helpers.
using System.IO;
using System.Linq;

namespace RenleTro.Utility
{
    public static class Misc
    {
        /// <summary>The name with every character that a file name may not hold replaced.</summary>
        public static string RemoveIllegalCharsInFileName(string fileName, string replacement)
        {
            if (fileName == null) return null;
            char[] illegal = Path.GetInvalidFileNameChars();
            return string.Concat(fileName.Select(c => illegal.Contains(c) ? replacement : c.ToString()));
        }
    }
}
