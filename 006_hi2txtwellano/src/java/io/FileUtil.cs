using System;
using System.IO;
using System.Linq;
using hi2txt.wellano.common.io;

namespace hi2txt.java.io {
    /// <summary>
    /// Java's File methods on a FileInfo, which may name a file or a folder.
    /// </summary>
    public static class FileUtil {
        public static bool exists(FileInfo file) {
            return File.Exists(file.FullName) || Directory.Exists(file.FullName);
        }

        public static String getAbsolutePath(FileInfo file) {
            return file.FullName;
        }

        public static String getCanonicalPath(FileInfo file) {
            return Path.GetFullPath(file.FullName);
        }

        public static String getName(FileInfo file) {
            return file.Name;
        }

        /// <summary>
        /// Null when the path has no parent.
        /// </summary>
        public static FileInfo getParentFile(FileInfo file) {
            String parent = Path.GetDirectoryName(file.FullName);
            return parent == null ? null : new FileInfo(parent);
        }

        /// <summary>
        /// The files of the folder whose name ends with "." and the filter's extension.
        /// </summary>
        public static FileInfo[] listFiles(FileInfo dir, ExtensionFilter filter) {
            return new DirectoryInfo(dir.FullName).GetFiles()
                .Where(f => f.Name.EndsWith("." + filter.get(), StringComparison.Ordinal)).ToArray();
        }
    }
}
