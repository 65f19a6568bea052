namespace hi2txt.java.lang {
    public static class Character {
        /// <summary>
        /// The value of the digit in the radix, or -1 when it is not one.
        /// </summary>
        public static int digit(char c, int radix) {
            int value = c >= '0' && c <= '9' ? c - '0'
                : c >= 'a' && c <= 'z' ? c - 'a' + 10
                : c >= 'A' && c <= 'Z' ? c - 'A' + 10 : -1;
            return value < radix ? value : -1;
        }

        public static char toUpperCase(char c) {
            return char.ToUpperInvariant(c);
        }
    }
}
