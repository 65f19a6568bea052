using System;
using System.IO.Compression;

namespace hi2txt.java.util.zip {
    public static class ZipUtil {
        /// <summary>
        /// The entry's path inside the archive.
        /// </summary>
        public static String getName(ZipArchiveEntry entry) {
            return entry.FullName;
        }
    }
}
