/*
 * Returns a copy of the string without any character that Char.IsWhiteSpace matches, keeping the
 * rest in order; a null input throws.
 */
using System;
using System.Linq;

namespace ZalraRex
{
    public static class StringExtensions
    {
        public static string RemoveWhitespace(this string input)
        {
            return new string(input.ToCharArray()
        .Where(c => !Char.IsWhiteSpace(c))
        .ToArray());
        }
    }
}
