using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Dorsarix.Tools;

namespace Dorsarix.FrontEnd
{
    /// <summary>
    /// One system (an emulator set up for a platform) as the lists show it.
    /// </summary>
    public partial class SystemProfile
    {
        public bool Enabled;
        public string Name, Platform, Category, Emulator, Version, Rating, RequiredFiles, Website, Info, FileName, DownloadId;
    }

    /// <summary>
    /// A profile of the classic layout: the first section of an ini file in the profiles folder.
    /// </summary>
    public class LegacySystemProfile : SystemProfile
    {
        public string System, WorkingPath;
    }

    /// <summary>
    /// The profile files and the numbered Emulator_N sections of RalveRix.ini.
    /// </summary>
    public static class SystemProfileManager
    {
        /// <summary>
        /// The profiles of folder\*.ini. Name and FileName are the file's name without extension,
        /// so folder\Name.ini is the profile's file.
        /// </summary>
        public static List<SystemProfile> GetSystemProfileList(string folder)
        {
            List<SystemProfile> systemProfileList = new List<SystemProfile>();
            foreach (string name in FileIO.GetFileWithoutExtensionList(folder, "*.ini").OrderBy(name => name, StringComparer.OrdinalIgnoreCase))
            {
                using (IniFile iniFile = new IniFile(Path.Combine(folder, name + ".ini")))
                {
                    string section = iniFile.GetSectionList().FirstOrDefault();
                    if (section == null) continue;
                    string system = iniFile.Read(section, "System");
                    systemProfileList.Add(new LegacySystemProfile
                    {
                        Name = name,
                        FileName = name,
                        Enabled = iniFile.Read<bool>(section, "Enabled"),
                        System = system,
                        Platform = iniFile.Read(section, "Platform", system),
                        Category = iniFile.Read(section, "Category"),
                        Emulator = iniFile.Read(section, "Emulator"),
                        Version = iniFile.Read(section, "Version"),
                        Rating = iniFile.Read(section, "Rating"),
                        RequiredFiles = iniFile.Read(section, "RequiredFiles"),
                        Website = iniFile.Read(section, "Website"),
                        Info = iniFile.Read(section, "Info"),
                        DownloadId = iniFile.Read(section, "DownloadId"),
                        WorkingPath = iniFile.Read(section, "WorkingPath")
                    });
                }
            }
            return systemProfileList;
        }

        /// <summary>
        /// The names of the engine's profiles (folder\*.xml).
        /// </summary>
        public static List<string> GetSystemProfileNameList(string folder) => FileIO.GetFileWithoutExtensionList(folder, "*.xml");

        /// <summary>
        /// The section of slot index, counted from 0: Emulator_1 is slot 0.
        /// </summary>
        public static string GetSystemProfileSection(int index) => "Emulator_" + (index + 1);

        /// <summary>
        /// Whether a slot holds a system with the profile's name (StartPageName); slot is that slot.
        /// </summary>
        public static bool SystemProfileExists(IniFile iniFile, SystemProfile systemProfile, ref int slot)
        {
            for (int i = 0; i < SetupWizard.RalveRix.NumberOfEmulators; i++)
            {
                if (string.Equals(iniFile.Read(GetSystemProfileSection(i), "StartPageName"), systemProfile.Name, StringComparison.OrdinalIgnoreCase))
                {
                    slot = i;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Deletes the keys of the slot; its section stays.
        /// </summary>
        public static void DeleteSystemProfile(IniFile iniFile, int slot)
        {
            List<string> keyList = null;
            iniFile.TryGetKeyList(GetSystemProfileSection(slot), ref keyList);
            foreach (string key in keyList)
            {
                iniFile.TryDeleteKey(GetSystemProfileSection(slot), key);
            }
        }

        /// <summary>
        /// The first slot without a StartPageName, or -1 when all are taken.
        /// </summary>
        public static int GetEmptySystemProfileSlot(IniFile iniFile)
        {
            for (int i = 0; i < SetupWizard.RalveRix.NumberOfEmulators; i++)
            {
                if (string.IsNullOrEmpty(iniFile.Read(GetSystemProfileSection(i), "StartPageName")))
                {
                    return i;
                }
            }
            return -1;
        }
    }
}
