using System;

namespace hi2txt.java.lang {
    public static class StringX {
        /// <summary>
        /// Java's String.compareTo: by UTF-16 code unit.
        /// </summary>
        public static int compareTo(String s1, String s2) {
            return String.CompareOrdinal(s1, s2);
        }
    }
}
