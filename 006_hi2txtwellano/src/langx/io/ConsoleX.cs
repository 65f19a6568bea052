using System;

namespace hi2txt.langx.io {
    /// <summary>
    /// Standard output and error, as they are at the time of the call.
    /// </summary>
    public static class ConsoleX {
        public static void Write(String text) {
            Console.Out.Write(text);
        }

        public static void WriteLine(String text) {
            Console.Out.WriteLine(text);
        }

        public static void WriteLine() {
            Console.Out.WriteLine();
        }

        public static void ErrorWriteLine(String text) {
            Console.Error.WriteLine(text);
        }

        public static void ErrorFlush() {
            Console.Error.Flush();
        }
    }
}
