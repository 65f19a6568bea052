using System.Text.RegularExpressions;

namespace hi2txt.java.util.regex {
    public static class Matcher {
        /// <summary>
        /// True when the pattern matched the line.
        /// </summary>
        public static bool matches(MatchCollection matches) {
            return matches.Count > 0;
        }
    }
}
