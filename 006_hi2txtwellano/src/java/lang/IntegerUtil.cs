using System;
using System.Globalization;

namespace hi2txt.java.lang {
    public static class IntegerUtil {
        /// <summary>
        /// Java's Integer.valueOf: an optional sign and decimal digits; anything else, or a value
        /// out of the int range, throws FormatException.
        /// </summary>
        public static int valueOf(String s) {
            try {
                return int.Parse(s, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture);
            } catch (OverflowException) {
                throw new FormatException("For input string: \"" + s + "\"");
            }
        }
    }
}
