using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using Dorsarix.FrontEnd;

namespace Dorsarix.Tools
{
    [Flags]
    public enum CacheFlags
    {
        Assets = 1,
        Data = 2,
        Files = 4,
        Fonts = 8,
        Hyperspin = 16,
        LastRunOutput = 32,
        Pdf = 64,
        Textures = 128,
        Themes = 256,
        All = 511
    }

    /// <summary>
    /// The front end's path variables and its cache, one folder per CacheFlags value under
    /// Settings.Folders.AppData.Cache. The cache exists only in the engine's layout; without it the
    /// variables give null.
    /// </summary>
    public static class PathTools
    {
        /// <summary>
        /// The last part of a path, with either kind of slash.
        /// </summary>
        public static string GetFileName(string path) => path?.Substring(path.LastIndexOfAny(new[] { '\\', '/' }) + 1);

        public static string GetPath(string variable)
        {
            string path = null;
            TryGetPath(variable, ref path);
            return path;
        }

        public static bool TryGetPath(string variable, ref string path)
        {
            string cache = Settings.Folders.AppData.Cache;
            Dictionary<string, string[]> paths = new Dictionary<string, string[]>(StringComparer.OrdinalIgnoreCase)
            {
                { "[THEME_DIRECTORY_MAIN]", new[] { Settings.Folders.Themes } },
                { "[PATH_CACHE_THEMES_CURRENT_SYSTEMS_ICONS]", new[] { cache, "Themes", GetFileName(Settings.Themes.Default.Main), "Systems", "Icons" } },
                { "[PATH_CACHE_LAST_RUN_OUTPUT]", new[] { cache, CacheFlags.LastRunOutput.ToString() } }
            };
            string[] parts;
            if (!paths.TryGetValue(variable, out parts) || Array.IndexOf(parts, null) != -1)
            {
                return false;
            }
            path = Path.Combine(parts);
            return true;
        }

        /// <summary>
        /// Empties the cache folders that flags name.
        /// </summary>
        public static void ClearCache(CacheFlags flags)
        {
            if (Settings.Folders.AppData.Cache == null) return;
            foreach (CacheFlags flag in Enum.GetValues(typeof(CacheFlags)))
            {
                string folder = Path.Combine(Settings.Folders.AppData.Cache, flag.ToString());
                if (flag != CacheFlags.All && (flags & flag) == flag && Directory.Exists(folder))
                {
                    FileIO.ClearDirectory(folder);
                }
            }
        }
    }

    /// <summary>
    /// A process that carries an object for its event handlers.
    /// </summary>
    public class ProcessEx : Process
    {
        public object Tag;
    }
}
