/*
 * String checks in which two nulls count as equal, and only "1" or a case-insensitive "true" or
 * "yes" counts as true.
 */
using System;
using hi2txt.wellano.common.utils;
using hi2txt.java.lang;

namespace hi2txt.wellano.common.utils {
    static class StringFactory {
        public static bool equalsS(String s1, String s2) {
            return s1 == null && s2 == null || (s1 != null && s2 != null && s1.Equals(s2));
        }
        public static bool isTrue(String str) {
            return str.Equals("1") || StringUtil.equalsIgnoreCase(str, "true") || StringUtil.equalsIgnoreCase(str, "yes");
        }
    }
}
