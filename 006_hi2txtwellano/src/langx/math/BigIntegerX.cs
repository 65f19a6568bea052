using System;
using System.Globalization;
using System.Numerics;

namespace hi2txt.langx.math {
    public static class BigIntegerX {
        /// <summary>
        /// Lower-case hex without leading zeros, a '-' before a negative value.
        /// </summary>
        public static String toHexaString(BigInteger value) {
            String hex = BigInteger.Abs(value).ToString("x", CultureInfo.InvariantCulture).TrimStart('0');
            return (value.Sign < 0 ? "-" : "") + (hex.Length == 0 ? "0" : hex);
        }
    }
}
