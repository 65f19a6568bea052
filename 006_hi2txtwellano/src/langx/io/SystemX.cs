using System;

namespace hi2txt.langx.io {
    public static class SystemX {
        /// <summary>
        /// Ends the program with the status; does not return.
        /// </summary>
        public static void exit(int status) {
            Console.Out.Flush();
            Environment.Exit(status);
        }
    }

    public static class ExceptionUtil {
        public static String getMessage(Exception e) {
            return e.Message;
        }
    }
}
