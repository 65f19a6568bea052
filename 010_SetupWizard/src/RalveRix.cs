/*
 * Supplies a setup wizard with lists for its combo boxes, plus conversions of stored values into
 * display text, drawn from the shared Globals.RalveRixIniFile, MySettings, the Settings folders
 * and a few system APIs. Most slot lists label each entry "N: name" with a 1-based N, and many
 * file lists begin with an empty entry so that no choice can be selected. GetSectionIndex turns a
 * section type into the wizard's remembered slot index, and FixSectionNames uses such an index to
 * renumber a setting's ini section and key. The logo and background lists find their folder
 * through GetThemeMediaFolder, which reads the theme named in the ini file.
 */
using System;
using System.Collections.Generic;
using Dorsarix.FrontEnd;
using SetupWizard;
using System.IO;
using Dorsarix.Tools;
using System.Net;
using Dorsarix.DVD;

namespace SetupWizard
{
    /// <summary>
    /// Every member is static and the class holds no state of its own. Each call reads the current
    /// contents of the global ini file, MySettings or Settings.Folders, so a result reflects
    /// whatever was loaded or written before that call.
    /// </summary>
    public class RalveRix
    {
        /// <summary>
        /// The slots of RalveRix.ini: Emulator_1 to Emulator_255 and EmulatorGroup_1 to EmulatorGroup_30.
        /// </summary>
        public const int NumberOfEmulators = 255;
        public const int NumberOfGroups = 30;

        /// <summary>
        /// Counts the sections whose lower-cased name contains "emulator_", so the result is the
        /// number of emulator sections actually present and not the slot constant. For example,
        /// General, Emulator_1 and Emulator_7 give 2. EmulatorGroup_ sections do not match because
        /// "emulatorgroup_" has no underscore directly after "emulator".
        /// </summary>
        public static int GetEmulatorTotal()
        {
            int count = 0;
            List<string> sectionList = Dorsarix.FrontEnd.Globals.RalveRixIniFile.GetSectionList();
            foreach (string sectionName in sectionList)
            {
                if (sectionName.ToLower().IndexOf("emulator_") != -1)
                {
                    count++;
                }
            }
            return count;
        }

        /// <summary>
        /// In Evo mode the list is the system profile names from the default user's data folder.
        /// Otherwise it always has 255 entries formatted "N: StartPageName", so entry i belongs to
        /// Emulator_(i+1) even when the name is empty, as in "3: ".
        /// </summary>
        public static string[] GetSystemArray()
        {
            List<string> systemList = new List<string> ();
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
            {
                systemList = SystemProfileManager.GetSystemProfileNameList(Settings.Folders.AppData.Users.Default.DataFiles.SystemProfiles);
            }
            else
            {
                for (int count = 0; count < NumberOfEmulators; count++)
                {
                    systemList.Add((count + 1).ToString() + ": " + Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read("Emulator_" + (count + 1).ToString(), "StartPageName"));
                }
            }

            return systemList.ToArray();
        }

        /// <summary>
        /// Walks Emulator_1 through Emulator_255 and deletes each key that TryGetKeyList reports
        /// for that section, with one TryDeleteKey call per key.
        /// </summary>
        public static void ClearEmulators()
        {
            for (int count = 0; count < NumberOfEmulators; count++)
            {
                string systemSection = string.Format("Emulator_{0}", count + 1);
                List<string> keyList = null;
                Dorsarix.FrontEnd.Globals.RalveRixIniFile.TryGetKeyList(systemSection, ref keyList);
                for (int keyIndex = 0; keyIndex < keyList.Count; keyIndex++)
                {
                    Dorsarix.FrontEnd.Globals.RalveRixIniFile.TryDeleteKey(systemSection, keyList[keyIndex]);
                }
            }
        }

        /// <summary>
        /// Uses the same "N: StartPageName" pattern over EmulatorGroup_1 to EmulatorGroup_30, so
        /// the array always has 30 entries and position i matches group i+1.
        /// </summary>
        public static string[] GetEmulatorGroups()
        {
            List<string> emulatorList = new List<string>();

            for (int count = 0; count < NumberOfGroups; count++)
            {
                emulatorList.Add((count + 1).ToString()  + ": " + Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read("EmulatorGroup_" + (count + 1).ToString(), "StartPageName"));
            }

            return emulatorList.ToArray();
        }

        /// <summary>
        /// These names are keys GameName_1 to GameName_23 inside one Daphne section, not separate
        /// sections, so the array always has 23 entries.
        /// </summary>
        public static string[] GetDaphneGames()
        {
            List<string> gameList = new List<string>();

            for (int count = 0; count < 23; count++)
            {
                gameList.Add((count + 1).ToString() + ": " + Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read("Daphne", "GameName_" + (count + 1).ToString()));
            }

            return gameList.ToArray();
        }

        /// <summary>
        /// Reads six fixed slots, keys Name_1 to Name_6 in the HTMLApplications section.
        /// </summary>
        public static string[] GetHTMLApps()
        {
            List<string> appList = new List<string>();

            for (int count = 0; count < 6; count++)
            {
                appList.Add((count + 1).ToString() + ": " + Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read("HTMLApplications", "Name_" + (count + 1).ToString()));
            }

            return appList.ToArray();
        }

        /// <summary>
        /// Reads fifty fixed slots, keys Name_1 to Name_50 in the ExternalApplications section.
        /// </summary>
        public static string[] GetExternalApps()
        {
            List<string> appList = new List<string>();

            for (int count = 0; count < 50; count++)
            {
                appList.Add((count + 1).ToString() + ": " + Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read("ExternalApplications", "Name_" + (count + 1).ToString()));
            }

            return appList.ToArray();
        }

        /// <summary>
        /// Reads thirty-six fixed slots, keys Name_1 to Name_36 in the Radio section.
        /// </summary>
        public static string[] GetRadioStations()
        {
            List<string> radioList = new List<string>();

            for (int count = 0; count < 36; count++)
            {
                radioList.Add((count + 1).ToString() + ": " + Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read("Radio", "Name_" + (count + 1).ToString()));
            }

            return radioList.ToArray();
        }

        /// <summary>
        /// Builds labels only, "News Feed 1" to "News Feed 36", without reading the ini file.
        /// </summary>
        public static string[] GetNewsFeeds()
        {
            List<string> newsList = new List<string>();

            for (int count = 0; count < 36; count++)
            {
                newsList.Add("News Feed " + (count + 1).ToString());
            }

            return newsList.ToArray();
        }

        /// <summary>
        /// Builds eight labels, "Mapped Drive 1" to "Mapped Drive 8", without reading the ini file.
        /// </summary>
        public static string[] GetMappedDrives()
        {
            List<string> drivesList = new List<string>();

            for (int count = 0; count < 8; count++)
            {
                drivesList.Add("Mapped Drive " + (count + 1).ToString());
            }

            return drivesList.ToArray();
        }

        /// <summary>
        /// Returns the stored value as an int, or -1 when it is empty or Convert.ToInt32 rejects
        /// it, so a caller can treat -1 as no selection. For example, "4" gives 4, while "" or
        /// "abc" gives -1. A stored "-3" parses and is returned as -3.
        /// </summary>
        public static int GetComboBoxIndex(string section, string name)
        {
            int index = -1;
            string value = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(section, name);
            // The empty check returns early, so a missing key never reaches the exception path.
            if (value == "")
            {
                return -1;
            }
            try
            {
                index = Convert.ToInt32(value);
            }
            catch
            {
                return -1;
            }
            return index;
        }

        /// <summary>
        /// Maps an empty stored value to null, which lets callers tell an unset key apart from a
        /// text value.
        /// </summary>
        public static string GetComboBoxValue(string section, string name)
        {
            string value = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(section, name);
            if (value == "")
            {
                return null;
            }
            return value;
        }

        /// <summary>
        /// Opens DVD(0) and collects the name of each video decoder it reports. The using block
        /// disposes the object even if enumeration throws.
        /// </summary>
        public static string[] GetDVDCodecArray()
        {
            List<string> result = new List<string>();
            try
            {
                using (DVD dvd = new DVD(0))
                {
                    for (int index = 0; index < dvd.GetVideoSPDecoderCount; index++)
                    {
                        result.Add(dvd.GetVideoSPDecoderName(index));
                    }
                }
            }
            catch
            {
                //Ignore
            }
            // The list is still empty here when no decoders were found or an exception was
            // swallowed above, so the returned array is never empty.
            if (result.Count == 0)
            {
                //For the null.clsid codec
                result.Add("");
            }
            return result.ToArray();
        }

        /// <summary>
        /// In Evo mode the stored string is returned untouched. Otherwise the string is split on
        /// "|" and "&amp;". Each piece that parses as an unsigned integer is replaced by
        /// KeyCodes.DIKToString of that code, any other piece is appended as it is, and the pieces
        /// are joined with no separator added here.
        /// </summary>
        public static string GetDIKString(string keyString)
        {
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
            {
                return keyString;
            }
            if (string.IsNullOrEmpty(keyString))
            {
                return string.Empty;
            }
            string result = string.Empty;
            string[] keyCodes = StringTools.SplitString(keyString, new string[] { "|", "&" }, true);
            foreach (string value in keyCodes)
            {
                uint keyCode = 0;
                if (uint.TryParse(value, out keyCode))
                {
                    result += KeyCodes.DIKToString(keyCode);
                }
                else
                {
                    result += value;
                }
            }
            return result;
        }

        /// <summary>
        /// Does the same splitting and rebuilding as GetDIKString, but converts codes with
        /// KeyCodes.KeyToString and has no Evo bypass.
        /// </summary>
        public static string GetKeyString(string keyString)
        {
            if (string.IsNullOrEmpty(keyString))
            {
                return string.Empty;
            }
            string result = string.Empty;
            string[] keyCodes = StringTools.SplitString(keyString, new string[] { "|", "&" }, true);
            foreach (string value in keyCodes)
            {
                uint keyCode = 0;
                if (uint.TryParse(value, out keyCode))
                {
                    result += KeyCodes.KeyToString(keyCode);
                }
                else
                {
                    result += value;
                }
            }
            return result;
        }
        /// <summary>
        /// Converts numeric pieces into bracketed tags for joystick 1, whatever the input. Codes
        /// 200 to 203 are axis directions and 300 to 303 are hat directions. Any other number
        /// counts as a zero-based button index that is shown one-based, so "5" yields
        /// "[JOYCODE_1_BUTTON6]". Non-numeric pieces pass through unchanged.
        /// </summary>
        public static string GetJoyString(string joyString)
        {
            if (string.IsNullOrEmpty(joyString))
            {
                return string.Empty;
            }
            string result = string.Empty;
            string[] joyCodes = StringTools.SplitString(joyString, new string[] { "|", "&" }, true);
            foreach (string value in joyCodes)
            {
                uint joyCode = 0;
                if (uint.TryParse(value, out joyCode))
                {
                    switch (joyCode)
                    {
                        case 200:
                            result += "[JOYCODE_1_XAXIS_LEFT_SWITCH]";
                            break;
                        case 201:
                            result += "[JOYCODE_1_XAXIS_RIGHT_SWITCH]";
                            break;
                        case 202:
                            result += "[JOYCODE_1_YAXIS_UP_SWITCH]";
                            break;
                        case 203:
                            result += "[JOYCODE_1_YAXIS_DOWN_SWITCH]";
                            break;
                        case 300:
                            result += "[JOYCODE_1_HATSWITCHL]";
                            break;
                        case 301:
                            result += "[JOYCODE_1_HATSWITCHR]";
                            break;
                        case 302:
                            result += "[JOYCODE_1_HATSWITCHU]";
                            break;
                        case 303:
                            result += "[JOYCODE_1_HATSWITCHD]";
                            break;
                        default:
                            // Adds one to the button code, so code 0 becomes BUTTON1 and code 199
                            // becomes BUTTON200.
                            result += string.Format("[JOYCODE_1_BUTTON{0}]", joyCode + 1);
                            break;
                    }
                }
                else
                {
                    result += value;
                }
            }
            return result;
        }

        /// <summary>
        /// The fixed first entry takes index 0, so device k from DirectInput ends up at index k+1.
        /// </summary>
        public static string[] GetJoystickArray()
        {
            List<string> result = new List<string>();
            result.Add("-all attached devices-");
            string[] deviceNames = DirectInput.GetJoystickArray();
            result.AddRange(deviceNames);
            return result.ToArray();
        }

        /// <summary>
        /// Builds an empty entry, then .mdb names, then .db3 names, with extensions removed, each
        /// group in the order FileIO returns it. A database present in both formats appears twice.
        /// </summary>
        public static string[] GetDatabaseArray()
        {
            List<string> result = new List<string>();
            List<string> mdbList = FileIO.GetFileWithoutExtensionList(Settings.Folders.EmulatorData, "*.mdb");
            List<string> sqliteList = FileIO.GetFileWithoutExtensionList(Settings.Folders.EmulatorData, "*.db3");
            result.Add(@"");
            foreach (string dbString in mdbList)
            {
                result.Add(dbString);
            }
            foreach (string dbString in sqliteList)
            {
                result.Add(dbString);
            }
            return result.ToArray();
        }

        /// <summary>
        /// Fills two parallel outputs from the filtered available list, so row i of columnArray
        /// describes the same package as repoList[i]. Rows hold a blank first cell, name, version,
        /// author and description. Category is kept only in the RepoNode. The method returns true
        /// whenever it reaches the end, and exceptions from GXRepoAPI propagate to the caller.
        /// </summary>
        public static bool GetRepoDownloadList(string filterText, out string[][] columnArray, out List<RepoNode> repoList)
        {
            columnArray = null;
            repoList = new List<RepoNode>();
            List<RepoDownloadNode> downloadList = GXRepoAPI.GetAvailableList(filterText);

            columnArray = new string[downloadList.Count][];
            for (int index = 0; index < downloadList.Count; index++)
            {
                string id = downloadList[index].Id;
                string name = downloadList[index].Name;
                string version = downloadList[index].Version;
                string author = downloadList[index].Author;
                string category = downloadList[index].Category;
                // Strips HTML from the description, so both the list cell and the RepoNode hold
                // plain text.
                string description = StringTools.StripHTML(downloadList[index].Description);
                RepoNode repoNode = new RepoNode(id, name, null, null, version, author, category, description);
                columnArray[index] = new string[] { "", name, version, author, description };
                repoList.Add(repoNode);
            }
            return true;
        }

        /// <summary>
        /// Calls GXRepoAPI.GetRepositoryList before asking for the updated list, and ignores its
        /// return value. Each row has six cells, because category is shown as well, which is one
        /// more than in GetRepoDownloadList.
        /// </summary>
        public static bool GetRepoUpdateList(string filterText, out string[][] columnArray, out List<RepoNode> repoList)
        {
            GXRepoAPI.GetRepositoryList();
            columnArray = null;
            repoList = new List<RepoNode>();
            List<RepoDownloadNode> downloadList = GXRepoAPI.GetUpdatedList(filterText);

            columnArray = new string[downloadList.Count][];
            for (int index = 0; index < downloadList.Count; index++)
            {
                string id = downloadList[index].Id;
                string name = downloadList[index].Name;
                string version = downloadList[index].Version;
                string author = downloadList[index].Author;
                string category = downloadList[index].Category;
                string description = StringTools.StripHTML(downloadList[index].Description);
                RepoNode repoNode = new RepoNode(id, name, null, null, version, author, category, description);
                columnArray[index] = new string[] { "", name, version, author, category, description };
                repoList.Add(repoNode);
            }
            return true;
        }

        /// <summary>
        /// Builds an empty entry followed by the .png file names, with extensions, found directly
        /// in the resolved theme media folder.
        /// </summary>
        public static string[] GetCustomBackArray()
        {
            List<string> result = new List<string>();
            string themePath = RalveRix.GetThemeMediaFolder();
            List<string> mediaList = FileIO.GetFileNameList(themePath, "*.png");
            result.Add(@"");
            foreach (string mediaName in mediaList)
            {
                result.Add(mediaName);
            }
            return result.ToArray();
        }

        /// <summary>
        /// Gathers logo base names from the active theme's LOGOS folder, then from the default
        /// theme's, and skips any name already present, so "arcade.png" and "arcade.jpg" give a
        /// single "arcade". The match is case-sensitive. A folder that does not exist is simply
        /// skipped.
        /// </summary>
        public static string[] GetLogoArray()
        {
            List<string> result = new List<string>();
            string themePath = RalveRix.GetThemeMediaFolder();
            string mediaPath = Path.Combine(themePath, @"LOGOS");
            result.Add(@"");
            if (Directory.Exists(mediaPath))
            {
                List<string> mediaList = FileIO.GetFileNameList(mediaPath, Globals.LogoFormatArray);
                foreach (string mediaName in mediaList)
                {
                    //Filter for logo names without extensions
                    string logoName = Path.GetFileNameWithoutExtension(mediaName);
                    if (!result.Contains(logoName))
                    {
                        result.Add(logoName);
                    }
                }
            }
            //Add logos in the default theme as well
            mediaPath = Path.Combine(Settings.Folders.App, @"THEMES\Default - Default\MEDIA\LOGOS");
            // This path is fixed under the App folder whatever theme is active. When the active
            // theme is the default, its names are already present and are not added again.
            if (Directory.Exists(mediaPath))
            {
                List<string> mediaList = FileIO.GetFileNameList(mediaPath, Globals.LogoFormatArray);
                foreach (string mediaName in mediaList)
                {
                    //Filter for logo names without extensions
                    string logoName = Path.GetFileNameWithoutExtension(mediaName);
                    if (!result.Contains(logoName))
                    {
                        result.Add(logoName);
                    }
                }
            }
            //Resort
            result.Sort();
            // Returns the list after the Sort above, which reorders both sources together and
            // keeps the empty entry first because an empty string sorts before any other.
            return result.ToArray();
        }

        /// <summary>
        /// Reads General/Theme and opens THEMES\&lt;theme&gt;\Theme.ini. If that file names a
        /// ThemeImages theme whose MEDIA folder exists, that folder is returned. Otherwise the
        /// method returns THEMES\&lt;theme&gt;\MEDIA without checking that it exists. For example,
        /// Theme=Blue with ThemeImages=Default gives App\THEMES\Default\MEDIA when that folder
        /// exists.
        /// </summary>
        public static string GetThemeMediaFolder()
        {
            string themeName = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read("General", "Theme");
            string themeIniFile = Path.Combine(Settings.Folders.App, Path.Combine("THEMES", themeName) + @"\Theme.ini");

            //First see if this theme is based on another theme that should hold the media
            using (IniFile iniFile = new IniFile(themeIniFile))
            {
                string themeImages = iniFile.Read("General", "ThemeImages");
                if (!(string.IsNullOrEmpty(themeImages)))
                {
                    string newMediaPath = Path.Combine(Settings.Folders.App, Path.Combine("THEMES", themeImages) + @"\MEDIA");
                    if (Directory.Exists(newMediaPath))
                    {
                        //Use the new Media path
                        return newMediaPath;
                    }
                }
            }

            return Path.Combine(Settings.Folders.App, Path.Combine("THEMES", themeName) + @"\MEDIA");
        }

        /// <summary>
        /// Builds an empty entry followed by the .ini names, without extensions, from the advanced
        /// emulator config folder.
        /// </summary>
        public static string[] GetEmuConfigArray()
        {
            List<string> result = new List<string>();
            List<string> emuConfigList = FileIO.GetFileWithoutExtensionList(Settings.Folders.AdvancedEmulatorConfig, "*.ini");
            result.Add(string.Empty);
            foreach (string emuConfigName in emuConfigList)
            {
                result.Add(emuConfigName);
            }
            return result.ToArray();
        }

        /// <summary>
        /// Puts the loopback address first, then every address DNS returns for the local host name,
        /// IPv4 and IPv6 alike, in resolver order. A failed lookup throws out of this method.
        /// </summary>
        public static string[] GetIPAddressArray()
        {
            List<string> result = new List<string>();

            result.Add("127.0.0.1");
            IPHostEntry ipEntry = Dns.GetHostEntry(Dns.GetHostName());
            for (int i = 0; i < ipEntry.AddressList.Length; i++)
            {
                result.Add(ipEntry.AddressList[i].ToString());
            }
            return result.ToArray();
        }

        /// <summary>
        /// Builds an empty entry followed by each installed font family name.
        /// </summary>
        public static string[] GetFontArray()
        {
            List<string> result = new List<string>();
            System.Drawing.Text.InstalledFontCollection fonts = new System.Drawing.Text.InstalledFontCollection();
            System.Drawing.FontFamily[] fontFamilyList = fonts.Families;
            result.Add(string.Empty);
            for (int count = 0; count < fontFamilyList.Length; count++)
            {
                result.Add(fontFamilyList[count].Name);
            }
            return result.ToArray();
        }

        /// <summary>
        /// Returns 257 entries: an empty one at index 0, then "0" to "255" at indexes 1 to 256, so
        /// value v sits at index v+1.
        /// </summary>
        public static string[] Get255Array()
        {
            List<string> result = new List<string>();
            result.Add(string.Empty);
            for (int count = 0; count < 256; count++)
            {
                result.Add(count.ToString());
            }
            return result.ToArray();
        }

        /// <summary>
        /// Maps a section type to the selection the wizard remembers for it. The match is
        /// case-sensitive, and any unknown type gives 0.
        /// </summary>
        public static int GetSectionIndex(XmlSection xmlSection)
        {
            switch (xmlSection.Type)
            {
                case "emusetup":
                    return MySettings.SetupWizard.EmulatorIndex;
                case "emugroups":
                    return MySettings.SetupWizard.EmulatorGroupIndex;
                case "htmlapps":
                    return MySettings.SetupWizard.HTMLAppsIndex;
                case "daphne":
                    return MySettings.SetupWizard.DaphneIndex;
                case "extapps":
                    return MySettings.SetupWizard.ExternalAppsIndex;
                case "radiostations":
                    return MySettings.SetupWizard.RadioStationsIndex;
                case "newsfeeds":
                    return MySettings.SetupWizard.NewsFeedsIndex;
                case "mappeddrives":
                    return MySettings.SetupWizard.MappedDrivesIndex;
                case "systemsetup":
                    return MySettings.SetupWizard.SystemIndex;
                default:
                    return 0;
            }
        }

        /// <summary>
        /// Renumbers a setting so that its section and key point at slot index+1. For each of
        /// IniSection and IniName, when the text after the last underscore is empty or an integer,
        /// it is replaced. For example, section "Emulator_1" and key "Name_" with index 4 become
        /// "Emulator_5" and "Name_5". A name with no underscore, or with a suffix that IsInteger
        /// rejects, stays as it is. Nothing changes unless both names are non-empty.
        /// </summary>
        public static void FixSectionNames(XmlSetting setting, int index)
        {
            if (setting == null)
            {
                return;
            }
            if (!string.IsNullOrEmpty(setting.IniSection) && !string.IsNullOrEmpty(setting.IniName))
            {
                string iniSection = setting.IniSection;
                string iniKey = setting.IniName;
                if (iniSection.LastIndexOf("_") != -1)
                {
                    int pos = iniSection.LastIndexOf("_");
                    int length = iniSection.Length;
                    string section = iniSection.Substring(0, pos + 1);
                    string number = iniSection.Substring(pos + 1, length - pos - 1);
                    if (number == string.Empty || StringTools.IsInteger(number))
                    {
                        // The prefix keeps the underscore because the substring ends at pos+1, so
                        // only the number part is replaced.
                        setting.IniSection = section + (index + 1).ToString();
                    }
                }
                if (iniKey.LastIndexOf("_") != -1)
                {
                    int keyPos = iniKey.LastIndexOf("_");
                    int keyLength = iniKey.Length;
                    string keyPrefix = iniKey.Substring(0, keyPos + 1);
                    string keyNumber = iniKey.Substring(keyPos + 1, keyLength - keyPos - 1);
                    if (keyNumber == string.Empty || StringTools.IsInteger(keyNumber))
                    {
                        setting.IniName = keyPrefix + (index + 1).ToString();
                    }
                }
            }
        }

        /// <summary>
        /// Expands the placeholders [APP], [myvideos] and [mypictures], in any letter case, into
        /// the App folder, the video folder from RegistryTools and the My Pictures folder. For
        /// example, "[app]\THEMES" becomes "&lt;App folder&gt;\THEMES". A null or empty name is
        /// returned unchanged.
        /// </summary>
        public static string FixFileName(string fileName)
        {
            if (string.IsNullOrEmpty(fileName)) { return fileName; }
            fileName = StringTools.Replace(fileName, "[APP]", Settings.Folders.App, StringComparison.CurrentCultureIgnoreCase);
            fileName = StringTools.Replace(fileName, "[myvideos]", RegistryTools.GetMyVideoFolder(), StringComparison.CurrentCultureIgnoreCase);
            fileName = StringTools.Replace(fileName, "[mypictures]", Environment.GetFolderPath(Environment.SpecialFolder.MyPictures), StringComparison.CurrentCultureIgnoreCase);
            return fileName;
        }
    }
}
