/*
 * Holds the wizard's fixed language table and its shared static state. Each LanguageNode pairs a
 * display name, an INI name and a language code. The Try lookups scan the Languages array in order
 * and translate one field into another, returning false with a null result when nothing matches.
 * The menu builder turns the same table into ToolStrip items, so menu order follows array order.
 * Globals gathers static fields that other wizard files share, and forwards MainForm and the INI
 * file to Dorsarix.FrontEnd.Globals.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace SetupWizard
{
    public class Language
    {
        /// <summary>
        /// Array order matters because every lookup stops at the first match. Custom shares the
        /// code "en" with English, so a code lookup for "en" yields English, never Custom. Custom
        /// is the only entry with an empty INI name.
        /// </summary>
        public static LanguageNode[] Languages = new LanguageNode[] {
            new LanguageNode("Brazilian (Portuguese)", "Brazilian-Portuguese", "pt"),
            new LanguageNode("Danish", "Danish", "da"),
            new LanguageNode("Dutch", "Dutch", "nl"),
            new LanguageNode("English", "English", "en"),
            new LanguageNode("French", "French", "fr"),
            new LanguageNode("German", "German", "de"),
            new LanguageNode("Italian", "Italian", "it"),
            new LanguageNode("Japanese", "Japanese", "ja"),
            new LanguageNode("Spanish", "Spanish", "es"),
            new LanguageNode("Swedish", "Swedish", "sv"),
            new LanguageNode("Chinese (Simplified)", "Chinese-Simplified", "zh-CN"),
            new LanguageNode("Custom", "", "en")
        };

        public static bool TryGetLanguageNameToIniName(string name, out string iniName)
        {
            iniName = null;
            // String.Equals compares ordinally and case-sensitively, so "english" does not match
            // "English".
            foreach (LanguageNode language in Language.Languages)
            {
                if (language.Name.Equals(name))
                {
                    iniName = language.IniName;
                    return true;
                }
            }
            return false;
        }

        public static bool TryGetLanguageIniNameToCode(string iniName, out string languageCode)
        {
            languageCode = null;
            foreach (LanguageNode language in Language.Languages)
            {
                // Passing an empty string finds the Custom entry, so the result is "en".
                if (language.IniName.Equals(iniName))
                {
                    languageCode = language.Code;
                    return true;
                }
            }
            return false;
        }

        public static bool TryGetLanguageCodeToName(string languageCode, out string languageName)
        {
            languageName = null;
            foreach (LanguageNode language in Language.Languages)
            {
                if (language.Code.Equals(languageCode))
                {
                    languageName = language.Name;
                    return true;
                }
            }
            return false;
        }

        public static bool TryGetLanguageNodeFromCode(string languageCode, out LanguageNode language)
        {
            language = null;
            foreach (LanguageNode node in Language.Languages)
            {
                if (node.Code.Equals(languageCode))
                {
                    language = node;
                    return true;
                }
            }
            return false;
        }

        public static ToolStripMenuItem[] GetLanguageToolStripItems()
        {
            List<ToolStripMenuItem> items = new List<ToolStripMenuItem>();
            foreach (LanguageNode language in Language.Languages)
            {
                // The item has no tag, so its display-name text is the only link back to its table
                // entry.
                items.Add(new ToolStripMenuItem(language.Name));
            }
            return items.ToArray();
        }
    }

    public class LanguageNode
    {
        public string Name = string.Empty;
        public string IniName = string.Empty;
        public string Code = string.Empty;

        public LanguageNode(string name, string iniName, string code)
        {
            this.Name = name;
            this.IniName = iniName;
            this.Code = code;
        }
    }

    public class Globals
    {
        public static string[] LogoFormatArray = new string[] { ".png", ".jpg", ".avi", ".mpg", ".mpeg", ".mp4", ".flv" };
        public static ListView SectionListView = null;
        public static Panel LeftPanel = null;
        public static Panel MainPanel = null;
        public static XmlSectionManager XmlSectionManager = null;
        public static string VerifyText = string.Empty;
        public static Dorsarix.FrontEnd.FrontEnd FrontEnd;
        public static Dorsarix.FrontEnd.SystemProfile CurrentSystemProfile;
        public static object CurrentSystemInfo, CurrentGame;

        // frmMain sets these on Dorsarix.FrontEnd.Globals; the wizard's files read them here.
        public static Form MainForm { get => Dorsarix.FrontEnd.Globals.MainForm; set => Dorsarix.FrontEnd.Globals.MainForm = value; }
        /// <summary>
        /// Like MainForm, this property has no field of its own, so both namespaces read and write
        /// one shared INI object.
        /// </summary>
        public static Dorsarix.Tools.IniFile RalveRixIniFile { get => Dorsarix.FrontEnd.Globals.RalveRixIniFile; set => Dorsarix.FrontEnd.Globals.RalveRixIniFile = value; }
    }
}
