/*
 * Runs SetupWizard.exe under mono as a separate process with the -setdefaults, -exportlanguage and
 * -importlanguage switches. Each run happens in a fresh folder the constructor fills with the test
 * binaries, a two-section SetupWizard_en.xml and a RalveRix.ini holding non-default values. After
 * the process exits with code 0, the tests read back RalveRix.ini, the language file or the log.
 * The import test also parses the XML in process through XmlSectionManager.
 */
using System;
using System.Diagnostics;
using System.IO;
using Dorsarix.Tools;
using Xunit;
using FrontEndSettings = Dorsarix.FrontEnd.Settings;

namespace SetupWizard.Tests
{
    /// <summary>
    /// The command-line switches that run without a window: the program is started from a folder
    /// made here, with its own CONFIG files, and the files it leaves are read back.
    /// </summary>
    [Collection("010 statics")]
    public class SwitchTests : IDisposable
    {
        readonly string m_folder = Path.Combine(Path.GetTempPath(), "010-switches-" + Guid.NewGuid().ToString("N"));

        /// <summary>
        /// Display holds the TitleText default "Arcade"; the Text / Language section holds the TEXT
        /// Loading entry, the only text the language export writes.
        /// </summary>
        const string Xml = @"<?xml version=""1.0"" encoding=""utf-8""?>
<config version=""3.1.5"">
  <section name=""Display"" mode=""Basic"" description=""d"">
    <setting name=""Title Text"" default=""Arcade"" type=""textbox"" inisection=""General"" ininame=""TitleText"" description=""d"" />
  </section>
  <section name=""Text / Language"" mode=""Advanced"" description=""t"">
    <setting name=""Loading"" default=""Loading..."" type=""textbox"" inisection=""TEXT"" ininame=""Loading"" description=""d"" />
  </section>
</config>";

        string Config => Path.Combine(m_folder, "CONFIG");
        string XmlFile => Path.Combine(Config, "SetupWizard_en.xml");
        string LanguageFile => Path.Combine(Config, "LANGUAGES", "English.ini");

        public SwitchTests()
        {
            Directory.CreateDirectory(Path.Combine(Config, "LANGUAGES"));
            string bin = AppDomain.CurrentDomain.BaseDirectory;
            foreach (string file in Directory.GetFiles(bin))
            {
                string name = Path.GetFileName(file);
                // Only the assemblies, the executable and its config, and the SQLite config are
                // copied, which is enough for the program to start from m_folder.
                if (name.EndsWith(".dll") || name.StartsWith("SetupWizard.exe") || name == "System.Data.SQLite.dll.config")
                    File.Copy(file, Path.Combine(m_folder, name));
            }
            File.WriteAllText(XmlFile, Xml);
            // Every value differs from what -setdefaults writes (Custom language, Mine title,
            // Custom mode, a filled Emulator_2 slot), so each assertion sees a change.
            File.WriteAllText(Path.Combine(Config, "RalveRix.ini"),
                "[General]\r\nLanguage=Custom\r\nTitleText=Mine\r\n\r\n[SetupWizard]\r\nCustomArray=Display|Sound\r\nWizardMode=Custom\r\n\r\n[Emulator_2]\r\nStartPageName=NES\r\n");
        }

        public void Dispose() => Directory.Delete(m_folder, true);

        void Run(string argument)
        {
            // The working directory is the test folder, so the program finds CONFIG there and
            // writes LOG beside it.
            ProcessStartInfo startInfo = new ProcessStartInfo("mono", "SetupWizard.exe " + argument) { WorkingDirectory = m_folder, UseShellExecute = false };
            using (Process process = Process.Start(startInfo))
            {
                // Waits up to 60 s; the switch is passed as the failure message so a hang names
                // the run.
                Assert.True(process.WaitForExit(60000), argument);
                Assert.Equal(0, process.ExitCode);
            }
        }

        string Ini(string section, string key)
        {
            using (IniFile ini = new IniFile(Path.Combine(Config, "RalveRix.ini"))) return ini.Read(section, key);
        }

        [Fact]
        public void SetDefaultsWritesTheXmlDefaultsAndClearsTheEmulators()
        {
            Run("-setdefaults");

            Assert.Equal("Arcade", Ini("General", "TitleText"));
            Assert.Equal("Loading...", Ini("TEXT", "Loading"));
            Assert.Null(Ini("Emulator_2", "StartPageName"));
            Assert.Equal("Basic", Ini("SetupWizard", "WizardMode"));
        }

        [Fact]
        public void SetDefaultsWithoutTheXmlLogsTheErrorAndStillResetsTheSettings()
        {
            File.Delete(XmlFile);

            Run("-setdefaults");

            Assert.Contains("SetupWizard_en.xml", File.ReadAllText(Path.Combine(m_folder, "LOG", "SetupWizard.log")));
            // Without the XML, CustomArray is emptied and Language reset, while TitleText, which
            // only the XML defaults would change, stays "Mine".
            Assert.Equal("", Ini("SetupWizard", "CustomArray"));
            Assert.Equal("English", Ini("General", "Language"));
            Assert.Equal("Mine", Ini("General", "TitleText"));
        }

        [Fact]
        public void ExportLanguageWritesTheTextsAndImportLanguageReadsThemBack()
        {
            Run("-exportlanguage=en");
            Assert.Equal(new[] { "[TEXT]", "Loading=Loading..." }, File.ReadAllLines(LanguageFile));

            File.WriteAllText(LanguageFile, "[TEXT]\r\nLoading=Please wait\r\n");
            Run("-importlanguage=en");

            XmlSectionManager manager = new XmlSectionManager();
            // The static config folder is pointed at this folder before TryReadXmlFile reads the
            // "en" XML.
            FrontEndSettings.Folders.Config = Config;
            Assert.True(manager.TryReadXmlFile("en"));
            // The imported text replaced the Loading default in section 1, while the Display
            // default in section 0 is unchanged.
            Assert.Equal("Please wait", manager.XmlSectionList[1].XmlSettingList[0].Default);
            Assert.Equal("Arcade", manager.XmlSectionList[0].XmlSettingList[0].Default);
        }
    }
}
