using System;
using SharpCompress.Archives;
using SharpCompress.Common;

namespace Dorsarix.Tools
{
    /// <summary>
    /// Archives (zip, 7z, rar, tar). UtilitiesPath is the folder of the archiver tool; the archives
    /// are read here by SharpCompress, so no tool is run from it.
    /// </summary>
    public static class Zip
    {
        public static string UtilitiesPath;

        /// <summary>
        /// Extracts every file of the archive into folder, keeping its paths and replacing files
        /// that are there. False when the archive can't be read.
        /// </summary>
        public static bool Extract(string archiveFile, string folder)
        {
            try
            {
                System.IO.Directory.CreateDirectory(folder);
                using (IArchive archive = ArchiveFactory.Open(archiveFile))
                {
                    archive.WriteToDirectory(folder, new ExtractionOptions { ExtractFullPath = true, Overwrite = true });
                }
                return true;
            }
            catch (Exception exception)
            {
                LogFile.WriteLine("Zip", "Extract", exception.Message, exception.StackTrace);
                return false;
            }
        }
    }
}
