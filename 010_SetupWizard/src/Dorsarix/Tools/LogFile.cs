using System;
using System.Drawing;
using System.IO;

namespace Dorsarix.Tools
{
    /// <summary>
    /// The program's log: one time-stamped line per entry in FileName, whose folder is made when
    /// missing.
    /// </summary>
    public static class LogFile
    {
        public static string FileName;

        private static readonly object m_lock = new object();

        public static void ClearLog()
        {
            lock (m_lock)
            {
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(FileName)));
                File.WriteAllText(FileName, string.Empty);
            }
        }

        public static void WriteLine(string text)
        {
            lock (m_lock)
            {
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(FileName)));
                File.AppendAllText(FileName, string.Format("{0:yyyy-MM-dd HH:mm:ss} {1}{2}", DateTime.Now, text, Environment.NewLine));
            }
        }

        /// <summary>
        /// An error: where it happened, its message and its stack trace.
        /// </summary>
        public static void WriteLine(string className, string methodName, string message, string stackTrace) =>
            WriteLine(string.Format("{0}.{1}: {2}{3}{4}", className, methodName, message, Environment.NewLine, stackTrace));

        /// <summary>
        /// The file holds plain text, so the colour is not kept.
        /// </summary>
        public static void WriteLine(string text, Color color) => WriteLine(text);
    }
}
