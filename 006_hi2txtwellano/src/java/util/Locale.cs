/*
 * Wraps a culture whose number separators format reads; the constructor is private, so ENGLISH is
 * the only instance.
 */
using System.Globalization;

namespace hi2txt.java.util {
    /// <summary>
    /// The language whose separators StringUtil.format uses.
    /// </summary>
    public sealed class Locale {
        public static readonly Locale ENGLISH = new Locale("en");

        private readonly CultureInfo mCulture;

        private Locale(string name) {
            mCulture = CultureInfo.GetCultureInfo(name);
        }

        public NumberFormatInfo getNumberFormat() {
            return mCulture.NumberFormat;
        }
    }
}
