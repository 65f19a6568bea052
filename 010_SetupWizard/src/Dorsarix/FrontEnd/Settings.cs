using System;

namespace Dorsarix.FrontEnd
{
    /// <summary>
    /// The front end's paths and wizard-wide values. frmMain.Main fills the folders and files for
    /// the chosen layout before anything reads them.
    /// </summary>
    public static class Settings
    {
        public static class Folders
        {
            public static string App, Root, AppDataPath, Config, Data, Plugins, Addins, Themes, Utilities, Log, Languages;
            public static string AdvancedEmulatorConfig, SystemProfiles, EmulatorData, MAMEData;

            public static class AppData
            {
                public static string Cache, Data, Logs;

                public static class Users
                {
                    public static class Default
                    {
                        public static string Assets, Emulators, ROMs, Systems;

                        public static class DataFiles
                        {
                            public static string MapFiles, SystemProfiles, MAMESystemProfiles;
                        }
                    }
                }
            }
        }

        public static class Files
        {
            public static string SetupWizardLog, RalveRixIni, CustomInputIni, DataMdb, AdvancedConfigEditorExe;
            public static string RepositoryListIni, RepositoryListXml, SendKeysHtm, ZipExe, LogFile;

            public static class MAME
            {
                public static string MAMEFilter, MAMEExe;
            }
        }

        public static class SetupWizard
        {
            public static float FontSize = 1.0f;
            public static float MaxFontSize = 3.0f;
            /// <summary>
            /// Starts true so that the first page builds the section list.
            /// </summary>
            public static bool NeedsRefresh = true;
            public static IRefreshControls IRefreshControls;
            public static bool IsRalveRixEvo;
            public static string EmuPath1, AssetPath1, ROMPath1;
            public static bool DefaultPathPrompt = true;
            public static bool DownloadDatabasePrompt = true;
            public static bool DownloadEmulatorPrompt = true;
        }

        public static class RepoAPI
        {
            /// <summary>
            /// Address of the repository list. The environment variable SETUPWIZARD_REPO_URL
            /// overrides it, so a run can point it at a local server.
            /// </summary>
            public static string DownloadRepoXml = Environment.GetEnvironmentVariable("SETUPWIZARD_REPO_URL") ?? "http://frontend-tools.example/repository/RepositoryList.xml";
        }

        public static class Themes
        {
            public static class Default
            {
                public static string Main = @"000 Default";
            }
        }
    }
}
