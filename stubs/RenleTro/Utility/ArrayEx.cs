// Stand-in for the maker's RenleTro.Utility library (not served by any registry): array helpers.
// ArrayEx is partial so other stand-in files can add the members their callers need.
using System;
using System.Linq;

namespace RenleTro.Utility
{
    public static partial class ArrayEx
    {
        /// <summary>Each element formatted with format, joined by separator.</summary>
        public static string AsString<T>(T[] array, string format, string separator = "") where T : IFormattable
        {
            return string.Join(separator, array.Select(x => x.ToString(format, null)));
        }

        /// <summary>A copy of count elements starting at start.</summary>
        public static T[] GetSubset<T>(T[] array, int start, int count)
        {
            T[] result = new T[count];
            Array.Copy(array, start, result, 0, count);
            return result;
        }

        /// <summary>The element at index (lets Visual Basic write array.Item(i)).</summary>
        public static T Item<T>(this T[] array, int index)
        {
            return array[index];
        }
    }
}
