/*
 * Java String methods recast as static calls over .NET strings: index pairs become start and
 * length, regex calls anchor or split as Java does, and case changes and comparisons are invariant
 * or ordinal. format scans the pattern with one regex and takes the arguments in order, one per
 * specifier. Integer conversions take BigInteger and floating ones take decimal. A number is
 * formatted from its absolute value; then sign, zero padding, case and width are applied in that
 * order. formatDecimal and significantDigits round f, e and g by hand, halves upward.
 */
using System;
using System.Globalization;
using System.Numerics;
using System.Text;
using System.Text.RegularExpressions;
using hi2txt.java.util;
using hi2txt.langx.math;

namespace hi2txt.java.lang {
    /// <summary>
    /// Java's String methods as static calls: end indexes, regular expressions on the whole string,
    /// ordinal comparison and printf-style formatting.
    /// </summary>
    public static class StringUtil {
        public static String valueOf(Object o) {
            // Null becomes the text "null", as in Java; other values use invariant rules, so 1.5m
            // gives "1.5" whatever the current culture.
            return o == null ? "null" : Convert.ToString(o, CultureInfo.InvariantCulture);
        }

        public static int length(String s) {
            return s.Length;
        }

        public static char charAt(String s, int index) {
            return s[index];
        }

        public static String substring(String s, int begin) {
            return s.Substring(begin);
        }

        public static String substring(String s, int begin, int end) {
            // Java passes an end index and .NET a length: substring("hello", 1, 3) takes 3 - 1 = 2
            // characters, "el".
            return s.Substring(begin, end - begin);
        }

        public static bool equals(String s1, String s2) {
            return String.Equals(s1, s2, StringComparison.Ordinal);
        }

        public static bool equalsIgnoreCase(String s1, String s2) {
            return String.Equals(s1, s2, StringComparison.OrdinalIgnoreCase);
        }

        public static bool isEmpty(String s) {
            return s.Length == 0;
        }

        public static bool startsWith(String s, String prefix) {
            return s.StartsWith(prefix, StringComparison.Ordinal);
        }

        public static bool endsWith(String s, String suffix) {
            return s.EndsWith(suffix, StringComparison.Ordinal);
        }

        public static String toLowerCase(String s) {
            return s.ToLowerInvariant();
        }

        public static String toUpperCase(String s) {
            return s.ToUpperInvariant();
        }

        /// <summary>
        /// Removes every character up to U+0020 from both ends.
        /// </summary>
        public static String trim(String s) {
            int begin = 0, end = s.Length;
            // Any character at or below a space counts, control characters included, so "\t x \n"
            // trims to "x".
            while (begin < end && s[begin] <= ' ') {
                begin++;
            }
            while (end > begin && s[end - 1] <= ' ') {
                end--;
            }
            return s.Substring(begin, end - begin);
        }

        public static bool matches(String s, String regex) {
            // The non-capturing group keeps an alternation inside the anchors; without it, "a|bc"
            // would match "ax" through its first branch.
            return Regex.IsMatch(s, "\\A(?:" + regex + ")\\z");
        }

        public static String replaceAll(String s, String regex, String replacement) {
            return Regex.Replace(s, regex, replacement);
        }

        public static String replaceFirst(String s, String regex, String replacement) {
            // A count of 1 replaces only the leftmost match.
            return new Regex(regex).Replace(s, replacement, 1);
        }

        /// <summary>
        /// Trailing empty strings are dropped, so "a;b;;" gives ["a", "b"].
        /// </summary>
        public static String[] split(String s, String regex) {
            String[] parts = Regex.Split(s, regex);
            int count = parts.Length;
            // A single part stays even if it is empty, so splitting "" gives [""]; with more
            // parts, "a;b;;" splits to a, b, "", "" and count drops to 2.
            if (count > 1) {
                while (count > 0 && parts[count - 1].Length == 0) {
                    count--;
                }
            }
            String[] result = new String[count];
            Array.Copy(parts, result, count);
            return result;
        }

        public static byte[] getBytes(String s) {
            return Encoding.UTF8.GetBytes(s);
        }

        /// <summary>
        /// Java's printf: %[flags][width][.precision]conversion with the flags - # + space 0 , and
        /// the conversions d o x X (BigInteger), f e E g G (decimal), s S, % and n.
        /// </summary>
        public static String format(Locale l, String format, params Object[] args) {
            NumberFormatInfo nfi = l.getNumberFormat();
            int argIndex = 0;
            // argIndex is captured by the lambda, so each specifier takes the next argument as
            // matches run left to right; %% and %n take none.
            return Regex.Replace(format, "%([-#+ 0,]*)(\\d+)?(?:\\.(\\d+))?(.)", m => {
                String flags = m.Groups[1].Value;
                // Width 0 means no padding, because padding to 0 leaves the text unchanged.
                int width = m.Groups[2].Success ? int.Parse(m.Groups[2].Value, CultureInfo.InvariantCulture) : 0;
                // -1 marks a missing precision: strings are then not cut and numbers take 6
                // digits.
                int precision = m.Groups[3].Success ? int.Parse(m.Groups[3].Value, CultureInfo.InvariantCulture) : -1;
                char conversion = m.Groups[4].Value[0];
                if (conversion == '%') {
                    return pad("%", width, flags.Contains("-"));
                }
                if (conversion == 'n') {
                    return Environment.NewLine;
                }
                // A pattern with more specifiers than arguments throws here.
                if (argIndex >= args.Length) {
                    throw new FormatException("Format specifier '" + m.Value + "'");
                }
                Object arg = args[argIndex++];
                String text;
                bool negative = false;
                switch (conversion) {
                case 's':
                case 'S':
                    text = valueOf(arg);
                    // Precision cuts strings: "%.3s" of "hello" gives "hel".
                    if (precision >= 0 && precision < text.Length) {
                        text = text.Substring(0, precision);
                    }
                    return pad(conversion == 'S' ? toUpperCase(text) : text, width, flags.Contains("-"));
                case 'd':
                case 'o':
                case 'x':
                case 'X':
                    // Only BigInteger is accepted, so a boxed int or long throws here.
                    if (!(arg is BigInteger)) {
                        throw new FormatException(conversion + " != " + arg.GetType());
                    }
                    BigInteger integer = (BigInteger)arg;
                    negative = integer.Sign < 0;
                    // The sign is set aside so that zero padding and the # prefix go after it.
                    integer = BigInteger.Abs(integer);
                    if (conversion == 'd') {
                        text = integer.ToString(CultureInfo.InvariantCulture);
                        // The , flag groups only %d; for %o and %x it has no effect.
                        if (flags.Contains(",")) {
                            text = group(text, nfi);
                        }
                    } else {
                        text = conversion == 'o' ? toOctalString(integer) : BigIntegerX.toHexaString(integer);
                        if (flags.Contains("#")) {
                            // The prefix follows the absolute value: %#x of -31 gives "-0x1f", and
                            // %#X gives "-0X1F" once uppercased.
                            text = (conversion == 'o' ? "0" : "0x") + text;
                        }
                    }
                    break;
                case 'f':
                case 'e':
                case 'E':
                case 'g':
                case 'G':
                    if (!(arg is decimal)) {
                        throw new FormatException(conversion + " != " + arg.GetType());
                    }
                    decimal number = (decimal)arg;
                    negative = number < 0;
                    // E and G are lowercased here and uppercased at the end; precision defaults to
                    // 6.
                    text = formatDecimal(Math.Abs(number), Char.ToLowerInvariant(conversion), precision < 0 ? 6 : precision, flags.Contains(","), nfi);
                    break;
                default:
                    throw new FormatException("Conversion = '" + conversion + "'");
                }
                // A minus sign wins over the + flag, which wins over the space flag.
                String sign = negative ? "-" : flags.Contains("+") ? "+" : flags.Contains(" ") ? " " : "";
                if (flags.Contains("0")) {
                    // Zeros fill the width less the sign: %05d of -42 pads "42" to "0042", then
                    // gives "-0042".
                    text = text.PadLeft(width - sign.Length, '0');
                }
                text = sign + text;
                // An upper-case conversion uppercases the whole text, so %E of 12345 gives
                // "1.234500E+04" and %X gives upper-case digits.
                return pad(Char.IsUpper(conversion) ? toUpperCase(text) : text, width, flags.Contains("-"));
            });
        }

        private static String pad(String text, int width, bool leftJustify) {
            // The - flag pads on the right; otherwise padding goes on the left.
            return leftJustify ? text.PadRight(width) : text.PadLeft(width);
        }

        private static String group(String digits, NumberFormatInfo nfi) {
            StringBuilder grouped = new StringBuilder(digits);
            // Separators go in from the right every three digits, so earlier insert points stay
            // valid: "1234567" takes one at 4, then at 1, giving "1,234,567".
            for (int i = digits.Length - 3; i > 0; i -= 3) {
                grouped.Insert(i, nfi.NumberGroupSeparator);
            }
            return grouped.ToString();
        }

        private static String toOctalString(BigInteger value) {
            String text = "";
            // The do-while writes one digit even for zero; digits are prepended least significant
            // first, so 8 gives "10".
            do {
                text = (char)('0' + (int)(value % 8)) + text;
                value /= 8;
            } while (value > 0);
            return text;
        }

        /// <summary>
        /// Formats a non-negative value, rounding half up. %g gives precision significant digits,
        /// in fixed notation from 10^-4 up to 10^precision, else in scientific notation.
        /// </summary>
        private static String formatDecimal(decimal value, char conversion, int precision, bool grouping, NumberFormatInfo nfi) {
            if (conversion == 'g') {
                // As in Java, a precision of 0 counts as 1 significant digit.
                precision = precision == 0 ? 1 : precision;
                // Zero is kept out of significantDigits, which needs a positive value.
                int exponent = value == 0 ? 0 : significantDigits(value, precision, out String unused);
                // The exponent after rounding decides the notation: 123.456 at 6 digits has
                // exponent 2, so f with 3 decimals gives "123.456"; 1234567 rounds to exponent 6,
                // not below 6, so it goes to e.
                if (value == 0 || (value >= 0.0001m && exponent < precision)) {
                    return formatDecimal(value, 'f', precision - 1 - exponent, grouping, nfi);
                }
                return formatDecimal(value, 'e', precision - 1, grouping, nfi);
            }
            if (conversion == 'f') {
                // decimal.Round accepts at most 28 decimals, so the rounding is capped while F
                // still pads to the full precision; for a non-negative value, away from zero means
                // half up: %.0f of 2.5 gives "3".
                String text = decimal.Round(value, Math.Min(precision, 28), MidpointRounding.AwayFromZero).ToString("F" + precision, CultureInfo.InvariantCulture);
                // The invariant text always uses '.', so the split finds the point and the
                // locale's separator replaces it.
                int point = text.IndexOf('.');
                String integerPart = point < 0 ? text : text.Substring(0, point);
                return (grouping ? group(integerPart, nfi) : integerPart) + (point < 0 ? "" : nfi.NumberDecimalSeparator + text.Substring(point + 1));
            }
            // Zero skips significantDigits and keeps these zeros: %e of 0 gives "0.000000e+00".
            String digits = new String('0', precision + 1);
            int exp = value == 0 ? 0 : significantDigits(value, precision + 1, out digits);
            // One digit before the separator, and no separator at precision 0: %.0e of 12345 gives
            // "1e+04".
            String mantissa = digits.Substring(0, 1) + (precision > 0 ? nfi.NumberDecimalSeparator + digits.Substring(1) : "");
            // The exponent has a sign and at least two digits, as in e+04 or e-05.
            return mantissa + "e" + (exp < 0 ? "-" : "+") + Math.Abs(exp).ToString("00", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Rounds a positive value half up to count significant digits; returns its power of ten.
        /// </summary>
        private static int significantDigits(decimal value, int count, out String digits) {
            int[] bits = decimal.GetBits(value);
            // The scale, the power of ten the integer is divided by, sits in bits 16 to 23 of the
            // flags word: 1.50m is 150 with scale 2.
            int scale = (bits[3] >> 16) & 0xFF;
            // The uint casts stop each 32-bit word from being sign-extended when the 96-bit
            // integer is assembled.
            BigInteger unscaled = ((BigInteger)(uint)bits[2] << 64) | ((BigInteger)(uint)bits[1] << 32) | (uint)bits[0];
            String all = unscaled.ToString(CultureInfo.InvariantCulture);
            // The digit count less one, minus the scale, is the power of ten: 150 at scale 2 gives
            // 0, and 0.00123 (123 at scale 5) gives -3.
            int exponent = all.Length - 1 - scale;
            if (all.Length > count) {
                BigInteger kept = BigInteger.Parse(all.Substring(0, count), CultureInfo.InvariantCulture);
                // Only the first dropped digit decides, which rounds halves up.
                if (all[count] >= '5') {
                    kept += 1;
                }
                all = kept.ToString(CultureInfo.InvariantCulture);
                // A carry can add a digit: 9996 at 3 digits becomes 1000, is cut to "100", and its
                // exponent rises from 3 to 4.
                if (all.Length > count) {
                    all = all.Substring(0, count);
                    exponent++;
                }
            }
            // Short results are padded: 1.5 at 4 digits gives "1500".
            digits = all.PadRight(count, '0');
            return exponent;
        }
    }
}
