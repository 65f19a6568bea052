/*
 * Tests IniFile against a temporary file holding a comment line, a General section with an empty
 * Theme and a spaced Language key, and an Emulator_1 section. The constructor rewrites that
 * content for every test, and Dispose deletes the file. Most tests work through one instance; the
 * last opens a second IniFile on the same path to see what the first one wrote.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using Dorsarix.Tools;
using Xunit;

namespace SetupWizard.Tests
{
    /// <summary>
    /// The contract the wizard's callers rely on: null for a missing key and "" for an empty one,
    /// names in any case, key lists as new copies, '|' arrays, typed values, and every write on
    /// the disk at once.
    /// </summary>
    public class IniFileTests : IDisposable
    {
        /// <summary>
        /// A GUID in the name keeps tests from sharing one file.
        /// </summary>
        private readonly string m_fileName = Path.Combine(Path.GetTempPath(), "010-ini-" + Guid.NewGuid().ToString("N") + ".ini");

        public IniFileTests()
        {
            // "Language = English" has spaces around '=', and the reads expect English with them
            // trimmed.
            File.WriteAllText(m_fileName, "; front end settings\n[General]\nTheme=\nLanguage = English\n\n[Emulator_1]\nStartPageName=MAME\nEnabled=True\n");
        }

        public void Dispose() => File.Delete(m_fileName);

        [Fact]
        public void MissingKeysAreNullEmptyKeysAreEmptyAndNamesIgnoreCase()
        {
            using (IniFile iniFile = new IniFile(m_fileName))
            {
                Assert.Equal(string.Empty, iniFile.Read("General", "Theme"));
                Assert.Null(iniFile.Read("General", "Missing"));
                Assert.Null(iniFile.Read("Missing", "Theme"));
                Assert.Equal("English", iniFile.Read("GENERAL", "language"));
                // The three-argument Read returns its default only when the key is missing.
                Assert.Equal("x", iniFile.Read("General", "Missing", "x"));
                // The section list keeps file order and leaves out the comment line.
                Assert.Equal(new List<string> { "General", "Emulator_1" }, iniFile.GetSectionList());

                // ConfigIO writes RomPath1 and reads ROMPath1.
                iniFile.Write("SetupWizard", "RomPath1", @"C:\ROMs");
                Assert.Equal(@"C:\ROMs", iniFile.Read("setupwizard", "ROMPath1"));
            }
        }

        [Fact]
        public void KeyListsAreNewCopies()
        {
            using (IniFile iniFile = new IniFile(m_fileName))
            {
                List<string> names = new List<string> { "stale" };
                // A missing section returns false and clears the list passed by ref, so "stale" is
                // gone.
                Assert.False(iniFile.TryGetKeyList("Emulator_2", ref names));
                Assert.Empty(names);

                List<IniKeyNode> nodes = null;
                Assert.True(iniFile.TryGetKeyList("emulator_1", ref nodes));
                IniKeyNodeList nodeList;
                Assert.True(iniFile.TryGetKeyList("Emulator_1", out nodeList));
                Assert.True(iniFile.TryDeleteKey("Emulator_1", "StartPageName"));
                iniFile.Write("Emulator_1", "Enabled", "False");

                // The delete and the rewrite made after both lists were taken leave them
                // untouched: each still holds the two original keys and values.
                Assert.Equal(new[] { "StartPageName=MAME", "Enabled=True" }, nodes.ConvertAll(node => node.ToString()));
                Assert.Equal(2, nodeList.Count);
                // A key that is already deleted gives false on a second delete.
                Assert.False(iniFile.TryDeleteKey("Emulator_1", "StartPageName"));
            }
        }

        [Fact]
        public void TypedValuesAndArraysRoundTrip()
        {
            using (IniFile iniFile = new IniFile(m_fileName))
            {
                iniFile.Write("SetupWizard", "ShowPanel", true);
                iniFile.Write("SetupWizard", "FontSize", 1.5f);
                iniFile.Write("SetupWizard", "WizardMode", WizardMode.Search);
                iniFile.Write("SetupWizard", "WindowSize", new Size(800, 600));
                iniFile.WriteArray("SetupWizard", "CustomArray", new[] { "Paths", "Display" });
                iniFile.WriteArray("SetupWizard", "SearchArray", new string[0]);

                Assert.True(iniFile.Read<bool>("SetupWizard", "ShowPanel"));
                Assert.Equal(1.5f, iniFile.Read<float>("SetupWizard", "FontSize", 1));
                Assert.Equal(WizardMode.Search, iniFile.Read<WizardMode>("SetupWizard", "WizardMode", WizardMode.Basic));
                Assert.Equal(new Size(800, 600), iniFile.Read<Size>("SetupWizard", "WindowSize"));
                // Arrays are stored joined with '|', so the raw value reads back as Paths|Display.
                Assert.Equal("Paths|Display", iniFile.Read("SetupWizard", "CustomArray"));
                Assert.Equal(new[] { "Paths", "Display" }, iniFile.ReadArray<string>("SetupWizard", "CustomArray", null));
                // An array written empty reads back empty rather than as the null default.
                Assert.Empty(iniFile.ReadArray<string>("SetupWizard", "SearchArray", null));
                // A missing key gives the default array passed in.
                Assert.Equal(new[] { "x" }, iniFile.ReadArray("SetupWizard", "Missing", new[] { "x" }));

                // A value that does not convert gives the default, as a missing one does.
                Assert.Equal(7, iniFile.Read<int>("General", "Language", 7));
                // A missing section with no default given yields default(bool), which is false.
                Assert.False(iniFile.Read<bool>("Emulator_9", "Enabled"));
            }
        }

        [Fact]
        public void WritesReachTheDiskWithoutFlush()
        {
            IniFile iniFile = new IniFile(m_fileName);
            iniFile.Write("General", "Theme", "Arcade");
            // Writing null removes the key, so the second reader gets null for Language.
            iniFile.Write("General", "Language", null);
            iniFile.Write("Plugin_1", "Name", "Clock");

            IniFile second = new IniFile(m_fileName);
            Assert.Equal("Arcade", second.Read("General", "Theme"));
            Assert.Null(second.Read("General", "Language"));
            Assert.Equal("Clock", second.Read("Plugin_1", "Name"));
            // The leading comment survives the rewrites.
            Assert.StartsWith("; front end settings", File.ReadAllText(m_fileName));

            second.Write("General", "Theme", "Dark");
            // Reload rereads the file and picks up the value the second instance wrote.
            iniFile.Reload();
            Assert.Equal("Dark", iniFile.Read("General", "Theme"));
            iniFile.Dispose();
            // A second Dispose must not throw.
            iniFile.Dispose();
        }
    }
}
