/*
 * Escapes text for HTML output. encode swaps each of the five characters in ESCAPE_CHARS for the
 * entity at the same index in ESCAPE_STRINGS. encodeEntities turns each character above U+007F
 * into a decimal numeric reference and leaves the rest as they are. Both copy one character at a
 * time into a StringBuilder, and both hand back the very same input reference when it is null,
 * empty or needed no change.
 */
using System;
using System.Collections.Generic;
using hi2txt.wellano.common.utils;
using hi2txt.java.lang;
using hi2txt.langx.util;

namespace hi2txt.wellano.common.html {
    public static class HtmlEncoder {
        /// <summary>
        /// Paired by index with ESCAPE_STRINGS: the character at position j is replaced by the
        /// string at position j, so the two must always change together.
        /// </summary>
        public static String ESCAPE_CHARS = "<>&\"'";
        public static IList<String> ESCAPE_STRINGS = new List<String> { "&lt;",
                "&gt;", "&amp;", "&quot;", "&apos;", };
        private static String UNICODE_LOW = String.Concat(' ');
        private static String UNICODE_HIGH = String.Concat('\u007F');

        public static String encode(String content) {
            String returnValue = content;

            if (content != null && StringUtil.length(content) > 0) {
                bool lStringChanged = false;
                System.Text.StringBuilder lEncoded = new System.Text.StringBuilder(StringUtil.length(content));

                for (int i = 0, n = StringUtil.length(content); i < n; i++) {
                    String lChar = StringUtil.substring(content, i, (i + 1));

                    // Stays -1 when the character is not an escape character; otherwise it holds
                    // the character's index, e.g. '&' gives 2 and so "&amp;".
                    int lLocationCharInEscapeChars = -1;
                    for (int j = 0; j < StringUtil.length(ESCAPE_CHARS); j++) {
                        if (StringX.compareTo(lChar, String.Concat(StringUtil.charAt(ESCAPE_CHARS, j))) == 0) {
                            lLocationCharInEscapeChars = j;
                            break;
                        }
                    }
                    if (lLocationCharInEscapeChars > -1) {
                        lEncoded.Append(ESCAPE_STRINGS[lLocationCharInEscapeChars]);
                        lStringChanged = true;
                    } else {
                        lEncoded.Append(lChar);
                    }
                }

                // A new string is built only after a substitution, so "a<b" returns "a&lt;b" while
                // "ab" returns the original instance.
                if (lStringChanged) {
                    returnValue = lEncoded.ToString();
                }
            }

            return returnValue;
        }

        public static String encodeEntities(String content) {
            String returnValue = content;

            if (content != null && StringUtil.length(content) > 0) {
                bool lStringChanged = false;
                System.Text.StringBuilder lEncoded = new System.Text.StringBuilder(StringUtil.length(content));


                for (int i = 0, n = StringUtil.length(content); i < n; i++) {
                    String lChar = StringUtil.substring(content, i, (i + 1));

                    // Compares by ordinal, so only characters above U+007F become numeric
                    // references; for example 'é' becomes "&#233;".
                    if (StringX.compareTo(lChar, UNICODE_HIGH) < 1) {
                        lEncoded.Append(lChar);
                    } else {
                        // The cast gives the UTF-16 code unit, so a character outside the Basic
                        // Multilingual Plane comes out as two references, one per surrogate.
                        lEncoded.Append("&#").Append((int) StringUtil.charAt(lChar, 0)).Append(";");
                        lStringChanged = true;
                    }
                }
                if (lStringChanged) {
                    returnValue = lEncoded.ToString();
                }
            }

            return returnValue;
        }
    }
}
