/*
 * Existence checks on a path: one is true only for a directory, the other only for a file.
 */
using System;
using System.IO;

namespace hi2txt.langx.io {
    public static class FileX {
        public static bool isDirectory(String path) {
            return Directory.Exists(path);
        }

        public static bool isFile(String path) {
            return File.Exists(path);
        }
    }
}
