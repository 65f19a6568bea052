using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace Dorsarix.Tools
{
    /// <summary>
    /// File and folder helpers. A missing folder gives an empty list.
    /// </summary>
    public static class FileIO
    {
        public static string GetTempFolder() => Path.GetTempPath();

        public static string GetRandomFolderName() => Path.GetFileNameWithoutExtension(Path.GetRandomFileName());

        public static string RemoveInvalidPathChars(string fileName) => new string(fileName.Where(c => Array.IndexOf(Path.GetInvalidFileNameChars(), c) == -1).ToArray());

        private static IEnumerable<string> GetFiles(string folder, string pattern, SearchOption option = SearchOption.TopDirectoryOnly) =>
            Directory.Exists(folder) ? Directory.GetFiles(folder, pattern, option) : new string[0];

        /// <summary>
        /// The files from the oldest to the newest, as full paths or as names.
        /// </summary>
        public static List<string> GetFileByDateList(string folder, string pattern, bool fullPath) =>
            GetFiles(folder, pattern).OrderBy(File.GetLastWriteTime).Select(file => fullPath ? file : Path.GetFileName(file)).ToList();

        public static List<string> GetFileWithoutExtensionList(string folder, string pattern) => GetFiles(folder, pattern).Select(Path.GetFileNameWithoutExtension).ToList();

        public static List<string> GetFileNameList(string folder, string pattern) => GetFiles(folder, pattern).Select(Path.GetFileName).ToList();

        /// <summary>
        /// The names of the files whose extension (with its dot) is one of extensions, in any case.
        /// </summary>
        public static List<string> GetFileNameList(string folder, string[] extensions) =>
            GetFiles(folder, "*").Where(file => extensions.Contains(Path.GetExtension(file), StringComparer.OrdinalIgnoreCase)).Select(Path.GetFileName).ToList();

        public static int GetFileCount(string folder, string pattern, bool recurse) => GetFiles(folder, pattern, recurse ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly).Count();

        /// <summary>
        /// Empties the folder and keeps it.
        /// </summary>
        public static void ClearDirectory(string folder)
        {
            foreach (string file in Directory.GetFiles(folder)) File.Delete(file);
            foreach (string directory in Directory.GetDirectories(folder)) Directory.Delete(directory, true);
        }

        /// <summary>
        /// Deletes the folder with everything in it.
        /// </summary>
        public static void DeleteAll(string folder) => Directory.Delete(folder, true);

        public static bool TrySelectFolder(IWin32Window owner, string startFolder, out string folder)
        {
            using (FolderBrowserDialog dialog = new FolderBrowserDialog { SelectedPath = startFolder })
            {
                bool selected = dialog.ShowDialog(owner) == DialogResult.OK;
                folder = selected ? dialog.SelectedPath : startFolder;
                return selected;
            }
        }
    }
}
