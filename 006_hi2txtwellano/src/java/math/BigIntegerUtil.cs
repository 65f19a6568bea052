using System;
using System.Globalization;
using System.Numerics;

namespace hi2txt.java.math {
    public static class BigIntegerUtil {
        public static BigInteger valueOf(long value) {
            return new BigInteger(value);
        }

        /// <summary>
        /// Java's new BigInteger(String): an optional sign and decimal digits.
        /// </summary>
        public static BigInteger valueOf(String value) {
            return BigInteger.Parse(value, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Reads big-endian bytes as a non-negative number, like new BigInteger(1, bytes).
        /// </summary>
        public static BigInteger createUnsigned(byte[] bytes) {
            byte[] littleEndian = new byte[bytes.Length + 1];
            for (int i = 0; i < bytes.Length; i++) {
                littleEndian[i] = bytes[bytes.Length - 1 - i];
            }
            return new BigInteger(littleEndian);
        }

        /// <summary>
        /// Big-endian two's complement in the fewest bytes, sign bit included.
        /// </summary>
        public static byte[] toByteArray(BigInteger value) {
            byte[] bytes = value.ToByteArray();
            Array.Reverse(bytes);
            return bytes;
        }
    }
}
