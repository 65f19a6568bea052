/*
 * Text helpers: culture-invariant conversion and an integer check, replacement under a chosen
 * string comparison, splitting on several separators with the option of keeping them, and tag
 * stripping, with an integer clamp in MathTools. None of the methods keep state, so they can be
 * called in any order.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Text.RegularExpressions;

namespace Dorsarix.Tools
{
    public static class StringTools
    {
        /// <summary>
        /// Converts text with the invariant culture; text that does not convert gives defaultValue.
        /// </summary>
        public static T FromString<T>(string value, T defaultValue = default(T))
        {
            // Every exception gives defaultValue, including the NotSupportedException of a type
            // that has no converter from string.
            try
            {
                return (T)TypeDescriptor.GetConverter(typeof(T)).ConvertFromString(null, CultureInfo.InvariantCulture, value);
            }
            catch (Exception)
            {
                return defaultValue;
            }
        }

        /// <summary>
        /// NumberStyles.Integer allows surrounding white space and a leading sign, so " -7 " is
        /// true, while "3000000000" is false because it overflows int.
        /// </summary>
        public static bool IsInteger(string value) => int.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, out _);

        public static string Replace(string value, string oldValue, string newValue, StringComparison comparison)
        {
            // value must not be null.
            int index = value.IndexOf(oldValue, comparison);
            while (index != -1)
            {
                value = value.Substring(0, index) + newValue + value.Substring(index + oldValue.Length);
                // The search resumes after the inserted text, so text that newValue brings in is
                // not replaced again: replacing "a" by "aa" in "aXa" gives "aaXa", then "aaXaa",
                // then stops. A null newValue inserts nothing, hence the ?? for its length.
                index = value.IndexOf(oldValue, index + (newValue ?? string.Empty).Length, comparison);
            }
            return value;
        }

        /// <summary>
        /// Splits at any of the separators; with keepSeparators each separator found is an item of
        /// its own, so "30|31" gives "30", "|", "31".
        /// </summary>
        public static string[] SplitString(string value, string[] separators, bool keepSeparators)
        {
            List<string> result = new List<string>();
            int start = 0;
            for (int i = 0; i < value.Length; i++)
            {
                // At each position the first matching separator in array order wins, so with {"|",
                // "||"} and keepSeparators the text "a||b" gives "a", "|", "|", "b".
                string separator = Array.Find(separators, item => string.CompareOrdinal(value, i, item, 0, item.Length) == 0);
                if (separator == null) continue;
                // Adjacent separators, or one at the start, add no empty item.
                if (i > start) result.Add(value.Substring(start, i - start));
                if (keepSeparators) result.Add(separator);
                start = i + separator.Length;
                // After the loop's i++, scanning resumes just past the separator.
                i = start - 1;
            }
            // Trailing text is kept, and an empty value gives an empty array.
            if (start < value.Length) result.Add(value.Substring(start));
            return result.ToArray();
        }

        /// <summary>
        /// Removes each span from "&lt;" to the next "&gt;"; a "&lt;" with no closing "&gt;" stays.
        /// </summary>
        public static string StripHTML(string value) => value == null ? string.Empty : Regex.Replace(value, "<[^>]*>", string.Empty);
    }

    public static class MathTools
    {
        /// <summary>
        /// Throws ArgumentOutOfRangeException when max is below min, e.g. for an empty list.
        /// </summary>
        public static int Clamp(int value, int min, int max)
        {
            if (max < min) throw new ArgumentOutOfRangeException(nameof(max));
            return Math.Max(min, Math.Min(max, value));
        }
    }
}
