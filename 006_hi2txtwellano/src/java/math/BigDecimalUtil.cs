namespace hi2txt.java.math {
    public static class BigDecimalUtil {
        /// <summary>
        /// The quotient truncated toward zero and the remainder, which takes the dividend's sign.
        /// </summary>
        public static decimal[] divideAndRemainder(decimal dividend, decimal divisor) {
            return new decimal[] { decimal.Truncate(dividend / divisor), dividend % divisor };
        }
    }
}
