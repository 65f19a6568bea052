/*
 * Loads and saves the setup wizard's state, moving values between an INI store reached through
 * RalveRixIniFile and two settings objects: Dorsarix.FrontEnd.Settings.SetupWizard and
 * MySettings.SetupWizard. ReadSettings and WriteSettings mirror each other key for key. Both
 * choose the section and key names for the three content paths by MySettings.Options.WizardType.
 * WriteDefaultSettings stores fixed starting values instead of current ones, including a Language
 * key in [General]. The window methods persist the main form's size, location and state apart from
 * the other settings, so they can be called on their own.
 */
using System.Windows.Forms;

using Dorsarix.FrontEnd;
using static Dorsarix.FrontEnd.Globals;

namespace SetupWizard
{
    public class ConfigIO
    {
        /// <summary>
        /// Copies stored values into the settings objects. Apart from the paths above and the two
        /// arcade-dependent keys at the end, every read passes the property's current value as its
        /// fallback, so a missing key keeps whatever the property already held.
        /// </summary>
        public static void ReadSettings()
        {
            // RalveRixEvo keeps its paths as PATH_* keys in [Paths], with the user's default folders
            // as fallbacks. Other wizard types keep them in [SetupWizard] with fixed C:\Emulation
            // folders as fallbacks.
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
            {
                Dorsarix.FrontEnd.Settings.SetupWizard.EmuPath1 = RalveRixIniFile.Read("Paths", "PATH_EMULATORS", Dorsarix.FrontEnd.Settings.Folders.AppData.Users.Default.Emulators);
                Dorsarix.FrontEnd.Settings.SetupWizard.AssetPath1 = RalveRixIniFile.Read("Paths", "PATH_ASSETS", Dorsarix.FrontEnd.Settings.Folders.AppData.Users.Default.Assets);
                Dorsarix.FrontEnd.Settings.SetupWizard.ROMPath1 = RalveRixIniFile.Read("Paths", "PATH_ROMS", Dorsarix.FrontEnd.Settings.Folders.AppData.Users.Default.ROMs);
            }
            else
            {
                Dorsarix.FrontEnd.Settings.SetupWizard.EmuPath1 = RalveRixIniFile.Read("SetupWizard", "EmuPath1", @"C:\Emulation\Emulators");
                Dorsarix.FrontEnd.Settings.SetupWizard.AssetPath1 = RalveRixIniFile.Read("SetupWizard", "AssetPath1", @"C:\Emulation\Assets");
                Dorsarix.FrontEnd.Settings.SetupWizard.ROMPath1 = RalveRixIniFile.Read("SetupWizard", "ROMPath1", @"C:\Emulation\ROMs");
            }
            // The three prompt flags are always read from [SetupWizard], whatever the wizard type.
            Dorsarix.FrontEnd.Settings.SetupWizard.DefaultPathPrompt = RalveRixIniFile.Read<bool>("SetupWizard", "DefaultPathPrompt", Dorsarix.FrontEnd.Settings.SetupWizard.DefaultPathPrompt);
            Dorsarix.FrontEnd.Settings.SetupWizard.DownloadDatabasePrompt = RalveRixIniFile.Read<bool>("SetupWizard", "DownloadDatabasePrompt", Dorsarix.FrontEnd.Settings.SetupWizard.DownloadDatabasePrompt);
            Dorsarix.FrontEnd.Settings.SetupWizard.DownloadEmulatorPrompt = RalveRixIniFile.Read<bool>("SetupWizard", "DownloadEmulatorPrompt", Dorsarix.FrontEnd.Settings.SetupWizard.DownloadEmulatorPrompt);

            MySettings.SetupWizard.WizardMode = RalveRixIniFile.Read<WizardMode>("SetupWizard", "WizardMode", MySettings.SetupWizard.WizardMode);
            MySettings.SetupWizard.CustomArray = RalveRixIniFile.ReadArray<string>("SetupWizard", "CustomArray", MySettings.SetupWizard.CustomArray);
            MySettings.SetupWizard.SearchArray = RalveRixIniFile.ReadArray<string>("SetupWizard", "SearchArray", MySettings.SetupWizard.SearchArray);
            MySettings.SetupWizard.SavePosition = RalveRixIniFile.Read<bool>("SetupWizard", "SavePosition", MySettings.SetupWizard.SavePosition);

            // SavePosition must already be read at this point because it decides whether the
            // stored section is restored. With SavePosition false the wizard starts at section 0,
            // so a stored SectionIndex of 4 is ignored.
            MySettings.SetupWizard.SectionIndex = MySettings.SetupWizard.SavePosition ? RalveRixIniFile.Read<int>("SetupWizard", "SectionIndex", MySettings.SetupWizard.SectionIndex) : 0;
            MySettings.SetupWizard.SearchText = RalveRixIniFile.Read("SetupWizard", "SearchText", MySettings.SetupWizard.SearchText);
            // These list indexes are restored whether or not SavePosition is set, unlike
            // SectionIndex.
            MySettings.SetupWizard.EmulatorIndex = RalveRixIniFile.Read<int>("SetupWizard", "EmulatorIndex", MySettings.SetupWizard.EmulatorIndex);
            MySettings.SetupWizard.EmulatorGroupIndex = RalveRixIniFile.Read<int>("SetupWizard", "EmulatorGroupIndex", MySettings.SetupWizard.EmulatorGroupIndex);
            MySettings.SetupWizard.DaphneIndex = RalveRixIniFile.Read<int>("SetupWizard", "DaphneIndex", MySettings.SetupWizard.DaphneIndex);
            MySettings.SetupWizard.HTMLAppsIndex = RalveRixIniFile.Read<int>("SetupWizard", "HTMLAppsIndex", MySettings.SetupWizard.HTMLAppsIndex);
            MySettings.SetupWizard.ExternalAppsIndex = RalveRixIniFile.Read<int>("SetupWizard", "ExternalAppsIndex", MySettings.SetupWizard.ExternalAppsIndex);
            MySettings.SetupWizard.RadioStationsIndex = RalveRixIniFile.Read<int>("SetupWizard", "RadioStationsIndex", MySettings.SetupWizard.RadioStationsIndex);
            MySettings.SetupWizard.NewsFeedsIndex = RalveRixIniFile.Read<int>("SetupWizard", "NewsFeedsIndex", MySettings.SetupWizard.NewsFeedsIndex);
            MySettings.SetupWizard.MappedDrivesIndex = RalveRixIniFile.Read<int>("SetupWizard", "MappedDrivesIndex", MySettings.SetupWizard.MappedDrivesIndex);
            MySettings.SetupWizard.SystemIndex = RalveRixIniFile.Read<int>("SetupWizard", "SystemIndex", MySettings.SetupWizard.SystemIndex);

            // In arcade mode ShowPanel and FontSize are not read and keep their current values.
            // Otherwise a missing key gives true and 1, not the current value.
            if (!MySettings.SetupWizard.ArcadeMode)
            {
                MySettings.SetupWizard.ShowPanel = RalveRixIniFile.Read<bool>("SetupWizard", "ShowPanel", true);
                Dorsarix.FrontEnd.Settings.SetupWizard.FontSize = RalveRixIniFile.Read<float>("SetupWizard", "FontSize", 1);
            }
        }
        /// <summary>
        /// Writes a fixed first-run configuration rather than anything held in memory: paths by
        /// wizard type, prompts on, panel shown, font scale 1, Basic mode, empty custom and search
        /// lists, position saving off and every index 0.
        /// </summary>
        public static void WriteDefaultSettings()
        {
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
            {
                RalveRixIniFile.Write("Paths", "PATH_EMULATORS", Dorsarix.FrontEnd.Settings.Folders.AppData.Users.Default.Emulators);
                RalveRixIniFile.Write("Paths", "PATH_ASSETS", Dorsarix.FrontEnd.Settings.Folders.AppData.Users.Default.Assets);
                RalveRixIniFile.Write("Paths", "PATH_ROMS", Dorsarix.FrontEnd.Settings.Folders.AppData.Users.Default.ROMs);
            }
            else
            {
                RalveRixIniFile.Write("SetupWizard", "EmuPath1", @"C:\Emulation\Emulators");
                RalveRixIniFile.Write("SetupWizard", "AssetPath1", @"C:\Emulation\Assets");
                RalveRixIniFile.Write("SetupWizard", "RomPath1", @"C:\Emulation\ROMs");
            }
            RalveRixIniFile.Write("SetupWizard", "DefaultPathPrompt", "true");
            RalveRixIniFile.Write("SetupWizard", "DownloadDatabasePrompt", "true");
            RalveRixIniFile.Write("SetupWizard", "DownloadEmulatorPrompt", "true");

            // Unlike WriteSettings, this writes ShowPanel and FontSize even in arcade mode.
            RalveRixIniFile.Write("SetupWizard", "ShowPanel", "true");
            RalveRixIniFile.Write("SetupWizard", "FontSize", 1.0f);
            // Language is the only [General] key this class touches, and ReadSettings does not
            // read it back.
            RalveRixIniFile.Write("General", "Language", "English");

            RalveRixIniFile.Write("SetupWizard", "WizardMode", WizardMode.Basic);
            RalveRixIniFile.WriteArray("SetupWizard", "CustomArray", new string[] { });
            RalveRixIniFile.WriteArray("SetupWizard", "SearchArray", new string[] { });
            RalveRixIniFile.Write("SetupWizard", "SavePosition", "False");

            RalveRixIniFile.Write("SetupWizard", "SectionIndex", 0);
            RalveRixIniFile.Write("SetupWizard", "SearchText", string.Empty);

            RalveRixIniFile.Write("SetupWizard", "EmulatorIndex", 0);
            RalveRixIniFile.Write("SetupWizard", "EmulatorGroupIndex", 0);
            RalveRixIniFile.Write("SetupWizard", "DaphneIndex", 0);
            RalveRixIniFile.Write("SetupWizard", "HTMLAppsIndex", 0);
            RalveRixIniFile.Write("SetupWizard", "ExternalAppsIndex", 0);
            RalveRixIniFile.Write("SetupWizard", "RadioStationsIndex", 0);
            RalveRixIniFile.Write("SetupWizard", "NewsFeedsIndex", 0);
            RalveRixIniFile.Write("SetupWizard", "MappedDrivesIndex", 0);
            RalveRixIniFile.Write("SetupWizard", "SystemIndex", 0);
        }
        /// <summary>
        /// Persists the in-memory values to the same sections and keys that ReadSettings uses, with
        /// the same WizardType test for the paths. The two therefore round-trip, except
        /// SectionIndex, which ReadSettings drops when SavePosition is false.
        /// </summary>
        public static void WriteSettings()
        {
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
            {
                RalveRixIniFile.Write("Paths", "PATH_EMULATORS", Dorsarix.FrontEnd.Settings.SetupWizard.EmuPath1);
                RalveRixIniFile.Write("Paths", "PATH_ASSETS", Dorsarix.FrontEnd.Settings.SetupWizard.AssetPath1);
                RalveRixIniFile.Write("Paths", "PATH_ROMS", Dorsarix.FrontEnd.Settings.SetupWizard.ROMPath1);
            }
            else
            {
                RalveRixIniFile.Write("SetupWizard", "EmuPath1", Dorsarix.FrontEnd.Settings.SetupWizard.EmuPath1);
                RalveRixIniFile.Write("SetupWizard", "AssetPath1", Dorsarix.FrontEnd.Settings.SetupWizard.AssetPath1);
                RalveRixIniFile.Write("SetupWizard", "ROMPath1", Dorsarix.FrontEnd.Settings.SetupWizard.ROMPath1);
            }
            RalveRixIniFile.Write("SetupWizard", "DefaultPathPrompt", Dorsarix.FrontEnd.Settings.SetupWizard.DefaultPathPrompt);
            RalveRixIniFile.Write("SetupWizard", "DownloadDatabasePrompt", Dorsarix.FrontEnd.Settings.SetupWizard.DownloadDatabasePrompt);
            RalveRixIniFile.Write("SetupWizard", "DownloadEmulatorPrompt", Dorsarix.FrontEnd.Settings.SetupWizard.DownloadEmulatorPrompt);

            RalveRixIniFile.Write("SetupWizard", "WizardMode", MySettings.SetupWizard.WizardMode);
            RalveRixIniFile.WriteArray("SetupWizard", "CustomArray", MySettings.SetupWizard.CustomArray);
            RalveRixIniFile.WriteArray("SetupWizard", "SearchArray", MySettings.SetupWizard.SearchArray);
            RalveRixIniFile.Write("SetupWizard", "SavePosition", MySettings.SetupWizard.SavePosition);

            // SectionIndex is written even when SavePosition is false. ReadSettings then ignores
            // it and starts at 0.
            RalveRixIniFile.Write("SetupWizard", "SectionIndex", MySettings.SetupWizard.SectionIndex);
            RalveRixIniFile.Write("SetupWizard", "SearchText", MySettings.SetupWizard.SearchText);

            RalveRixIniFile.Write("SetupWizard", "EmulatorIndex", MySettings.SetupWizard.EmulatorIndex);
            RalveRixIniFile.Write("SetupWizard", "EmulatorGroupIndex", MySettings.SetupWizard.EmulatorGroupIndex);
            RalveRixIniFile.Write("SetupWizard", "DaphneIndex", MySettings.SetupWizard.DaphneIndex);
            RalveRixIniFile.Write("SetupWizard", "HTMLAppsIndex", MySettings.SetupWizard.HTMLAppsIndex);
            RalveRixIniFile.Write("SetupWizard", "ExternalAppsIndex", MySettings.SetupWizard.ExternalAppsIndex);
            RalveRixIniFile.Write("SetupWizard", "RadioStationsIndex", MySettings.SetupWizard.RadioStationsIndex);
            RalveRixIniFile.Write("SetupWizard", "NewsFeedsIndex", MySettings.SetupWizard.NewsFeedsIndex);
            RalveRixIniFile.Write("SetupWizard", "MappedDrivesIndex", MySettings.SetupWizard.MappedDrivesIndex);
            RalveRixIniFile.Write("SetupWizard", "SystemIndex", MySettings.SetupWizard.SystemIndex);

            // Skipped in arcade mode, which leaves any stored ShowPanel and FontSize as they were.
            // This matches ReadSettings, which does not load them then either.
            if (!MySettings.SetupWizard.ArcadeMode)
            {
                RalveRixIniFile.Write("SetupWizard", "ShowPanel", MySettings.SetupWizard.ShowPanel);
                RalveRixIniFile.Write("SetupWizard", "FontSize", Dorsarix.FrontEnd.Settings.SetupWizard.FontSize);
            }
        }
        #region WindowPosition
        /// <summary>
        /// Restores the main form's geometry, using its current size, location and state as
        /// fallbacks when no key is stored. Size and location are set before the window state, so a
        /// saved minimized or maximized state is applied after the normal bounds are in place.
        /// </summary>
        public static void LoadWindowPosition()
        {
            MainForm.Size = RalveRixIniFile.Read("SetupWizard", "WindowSize", MainForm.Size);
            MainForm.Location = RalveRixIniFile.Read("SetupWizard", "WindowLocation", MainForm.Location);
            MainForm.WindowState = RalveRixIniFile.Read("SetupWizard", "WindowState", MainForm.WindowState);
        }

        /// <summary>
        /// Saves the window state first, then the bounds the form has when shown normally, so the
        /// next load can restore both.
        /// </summary>
        public static void SaveWindowPosition()
        {
            RalveRixIniFile.Write("SetupWizard", "WindowState", MainForm.WindowState);
            // When the form is minimized or maximized, Size and Location describe that state, so
            // RestoreBounds supplies the normal-state bounds instead. For example, a window
            // maximized on a 1920x1080 screen still saves its earlier 800x600 normal size.
            if (MainForm.WindowState == FormWindowState.Normal)
            {
                RalveRixIniFile.Write("SetupWizard", "WindowSize", MainForm.Size);
                RalveRixIniFile.Write("SetupWizard", "WindowLocation", MainForm.Location);
            }
            else
            {
                RalveRixIniFile.Write("SetupWizard", "WindowSize", MainForm.RestoreBounds.Size);
                RalveRixIniFile.Write("SetupWizard", "WindowLocation", MainForm.RestoreBounds.Location);
            }
        }
        #endregion
    }
}
