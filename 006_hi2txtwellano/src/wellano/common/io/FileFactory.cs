/*
 * Thin wrappers over System.IO that return a file's extension with its leading dot, its name
 * without the extension, and its whole content as bytes.
 */
using System;
using System.IO;
using hi2txt.wellano.common.io;

namespace hi2txt.wellano.common.io {
    public class FileFactory {
        public static String getExtension(String pFileName) {
            return Path.GetExtension(pFileName);
        }

        public static String getBasename(String pFileName) {
            return Path.GetFileNameWithoutExtension(pFileName);
        }

        public static byte[] file2Bytes(FileInfo pFile) {
            return File.ReadAllBytes(pFile.FullName);
        }
    }
}
