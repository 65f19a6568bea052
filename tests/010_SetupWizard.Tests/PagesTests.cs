/*
 * Drives the setup wizard's custom pages inside a real, shown WinForms form: path verification,
 * the profile generator, a settings page whose button launches a script, and the karaoke plugin
 * check. The constructor writes SetupWizard_en.xml into a temporary folder and points the front
 * end's Config and App folders at it. It also sets the wizard's main panel, installs a
 * WindowsFormsSynchronizationContext and loads the XML; each test then writes RalveRix.ini through
 * WriteIni. The "010 statics" collection keeps xUnit from running this class alongside others in
 * that collection, since it rewrites these globals. Dispose restores the earlier context and
 * disposes the form and ini files before deleting the folder.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Dorsarix.Tools;
using Microsoft.Win32;
using SetupWizard;
using Xunit;
using FrontEndGlobals = Dorsarix.FrontEnd.Globals;
using FrontEndSettings = Dorsarix.FrontEnd.Settings;

namespace SetupWizard.Tests
{
    /// <summary>
    /// The custom pages as the window builds them: verify setup, launch file and the karaoke check,
    /// on a CONFIG folder and ini files made here.
    /// </summary>
    [Collection("010 statics")]
    public class PagesTests : IDisposable
    {
        readonly string m_folder = Path.Combine(Path.GetTempPath(), "010-custom-" + Guid.NewGuid().ToString("N"));
        readonly Form m_form = new Form();
        readonly Panel m_panel = new Panel { Width = 600, Height = 400 };
        /// <summary>
        /// Captured at construction so Dispose can put back whatever context was current before the
        /// test installed its own.
        /// </summary>
        readonly SynchronizationContext m_context = SynchronizationContext.Current;

        /// <summary>
        /// Each setting's inisection and ininame name the RalveRix.ini key it reads. [APP] in the
        /// launch file's FileName resolves to Folders.App, which the constructor sets to this
        /// folder, so it names calibrate.sh there.
        /// </summary>
        const string Xml = @"<?xml version=""1.0"" encoding=""utf-8""?>
<config version=""3.1.5"">
  <section name=""Welcome"" mode=""All"" description=""start"" />
  <section name=""Emulator Setup"" type=""emusetup"" mode=""Advanced"" description=""e"">
    <setting name=""Emulator"" type=""EmuSetup"" description=""d"" />
    <setting name=""Emulator Path"" type=""folder"" inisection=""Emulator_1"" ininame=""EmulatorPath"" description=""d"" />
  </section>
  <section name=""Mapped Drives"" type=""mappeddrives"" mode=""Advanced"" description=""n"">
    <setting name=""Network Path"" type=""textbox"" inisection=""MappedDrives_1"" ininame=""UncPath"" description=""d"" />
  </section>
  <section name=""Media"" mode=""Advanced"" description=""m"">
    <setting name=""Video Folders"" type=""multifolder"" inisection=""General"" ininame=""VideoFolders"" description=""d"" />
  </section>
  <section name=""Tools"" mode=""Advanced"" description=""t"">
    <setting name=""Calibration"" type=""launchfile"" inisection=""General"" ininame=""Calibration"" description=""d"">
      <option name=""FileName"" description=""[APP]/calibrate.sh"" />
    </setting>
  </section>
  <section name=""Karaoke"" mode=""Advanced"" description=""k"">
    <setting name=""Karaoke Plugin"" type=""karaokecheck"" description=""d"">
      <option name=""Warning"" description=""Not installed."" />
    </setting>
  </section>
</config>";

        public PagesTests()
        {
            Directory.CreateDirectory(m_folder);
            File.WriteAllText(Path.Combine(m_folder, "SetupWizard_en.xml"), Xml);
            FrontEndSettings.Folders.Config = m_folder;
            FrontEndSettings.Folders.App = m_folder;
            Globals.MainPanel = m_panel;
            Globals.VerifyText = string.Empty;
            m_form.Controls.Add(m_panel);
            // Showing the form makes the panel's buttons visible, which PerformClick needs before
            // it raises Click.
            m_form.Show();
            FrontEndGlobals.MainForm = m_form;
            // Work posted to the current context then runs through this thread's WinForms message
            // loop, which the tests pump with Application.DoEvents.
            SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            Globals.XmlSectionManager = new XmlSectionManager();
            // Setup fails at once if the "en" XML cannot be read.
            Assert.True(Globals.XmlSectionManager.TryReadXmlFile("en"));
        }

        public void Dispose()
        {
            SynchronizationContext.SetSynchronizationContext(m_context);
            Main.Dispose();
            m_form.Dispose();
            FrontEndGlobals.RalveRixIniFile?.Dispose();
            FrontEndGlobals.CustomInputIniFile?.Dispose();
            Directory.Delete(m_folder, true);
        }

        void WriteIni(string text)
        {
            File.WriteAllText(Path.Combine(m_folder, "RalveRix.ini"), text);
            // Both ini globals are replaced with fresh instances over the files, so pages read the
            // text just written.
            FrontEndGlobals.RalveRixIniFile = new IniFile(Path.Combine(m_folder, "RalveRix.ini"));
            FrontEndGlobals.CustomInputIniFile = new IniFile(Path.Combine(m_folder, "CustomInput.ini"));
        }

        XmlSection Section(string name)
        {
            // First throws if no section has that name.
            return Globals.XmlSectionManager.XmlSectionList.Cast<XmlSection>().First(s => s.Name == name);
        }

        static Color ColorOf(RichTextBox box, string text)
        {
            // Selects the first occurrence of the text and returns its colour, failing with the
            // text as the message when it is absent.
            int index = box.Text.IndexOf(text);
            Assert.True(index >= 0, text);
            box.Select(index, text.Length);
            return box.SelectionColor;
        }

        [Fact]
        public void VerifyReportsTheMissingFoldersOfEnabledEmulatorsInRed()
        {
            string good = Path.Combine(m_folder, "good");
            string missing = Path.Combine(m_folder, "missing");
            Directory.CreateDirectory(good);
            File.WriteAllText(Path.Combine(good, "emu.exe"), "x");
            // Emulator_1 is enabled with an existing folder, and Emulator_2 is enabled with a
            // missing one. Emulator_3 is disabled, VideoFolders lists one existing and one missing
            // folder, and the mapped-drive path "games" is expected to be reported as not valid.
            WriteIni("[General]\r\nVideoFolders=" + good + ";" + missing + "\r\n" +
                "[Emulator_1]\r\nEnabled=True\r\nStartPageName=Good\r\nEmulatorPath=" + good + "\r\n" +
                "[Emulator_2]\r\nEnabled=True\r\nStartPageName=Broken\r\nEmulatorPath=" + missing + "\r\n" +
                "[Emulator_3]\r\nEnabled=False\r\nStartPageName=Off\r\nEmulatorPath=" + missing + "3\r\n" +
                "[MappedDrives_1]\r\nUncPath=games\r\n");

            using (VerifySetup page = new VerifySetup(40))
            {
                // Single throws unless exactly one button named butVerify exists.
                m_panel.Controls.OfType<Button>().Single(b => b.Name == "butVerify").PerformClick();
                RichTextBox report = m_panel.Controls.OfType<RichTextBox>().Single();
                string text = report.Text;

                Assert.Equal(Color.Blue, ColorOf(report, "Verifying Emulator 1: Good..."));
                Assert.Equal(Color.Red, ColorOf(report, "Emulator Path: \"" + missing + "\" does not exist."));
                Assert.Equal(Color.Red, ColorOf(report, "games is not valid."));
                Assert.Equal(Color.Red, ColorOf(report, "Video Folders: \"" + missing + "\" does not exist."));
                // Existing paths are not quoted, the disabled Off emulator is skipped, and
                // Welcome, which has no settings, adds nothing.
                Assert.DoesNotContain("\"" + good + "\"", text);
                Assert.DoesNotContain("Off", text);
                Assert.DoesNotContain("Welcome", text);
                Assert.EndsWith("Finished!", text.TrimEnd());
                // Exactly two lines report a missing path: Emulator_2's path and the missing video
                // folder; Emulator_3's path is never checked.
                Assert.Equal(2, text.Split('\n').Count(line => line.Contains("does not exist")));

                // A good setup gives headings only.
                WriteIni("[General]\r\nVideoFolders=" + good + "\r\n[Emulator_1]\r\nEnabled=True\r\nEmulatorPath=" + good + "\r\n");
                // Verifying again on the same page after WriteIni must replace the report, not
                // append to the earlier errors.
                m_panel.Controls.OfType<Button>().Single(b => b.Name == "butVerify").PerformClick();
                Assert.DoesNotContain("does not exist", report.Text);
                Assert.DoesNotContain("No files found", report.Text);
                Assert.Contains("Verifying Emulator 1", report.Text);
            }
        }

        [Fact]
        public void GeneratingMAMEProfilesWithoutAVersionKeepsTheProfilesAndClosesTheProcessingForm()
        {
            string profiles = Path.Combine(m_folder, "MAME System Profiles");
            Directory.CreateDirectory(profiles);
            File.WriteAllText(Path.Combine(profiles, "pacman.ini"), "[Emulator]\r\n");
            RunWorkerCompletedEventArgs result = null;
            bool stuck = false;
            // A WinForms timer ticks only while this thread pumps messages. If the call below runs
            // a loop for more than 10 seconds, the timer closes every processing form and sets
            // stuck, so the test fails instead of hanging.
            using (System.Windows.Forms.Timer watchdog = new System.Windows.Forms.Timer { Interval = 10000 })
            {
                watchdog.Tick += delegate
                {
                    watchdog.Stop();
                    stuck = true;
                    foreach (Form form in Application.OpenForms.OfType<Dorsarix.FrontEnd.frmProcessing>().ToArray()) form.Close();
                };
                watchdog.Start();
                // The completion callback keeps its RunWorkerCompletedEventArgs so the test can
                // inspect Error afterwards.
                Main_GenerateMAMEProfiles.GenerateMAMEProfiles(profiles, (sender, e) => result = e);
            }

            // No MAME program here, so no version is read: nothing is generated or deleted.
            Assert.False(stuck);
            // The null-conditional turns a callback that never ran into a failed assertion rather
            // than a NullReferenceException.
            Assert.NotNull(result?.Error);
            Assert.True(File.Exists(Path.Combine(profiles, "pacman.ini")));
        }

        [Fact]
        public void LaunchFileRunsTheProgramAndShowsTheIniValueItWroteWhenItExits()
        {
            // Calibration starts as old, so the page first shows that value.
            WriteIni("[General]\r\nCalibration=old\r\n");
            string script = Path.Combine(m_folder, "calibrate.sh");
            // The script edits RalveRix.ini in place with sed, turning Calibration=old into
            // Calibration=done; the test therefore needs sh, sed and chmod.
            File.WriteAllText(script, "#!/bin/sh\nsed -i 's/^Calibration=old/Calibration=done/' '" + Path.Combine(m_folder, "RalveRix.ini") + "'\n");
            // Marks the script executable so it can be started directly.
            Process.Start("chmod", "+x \"" + script + "\"").WaitForExit();

            XmlSection tools = Section("Tools");
            Main.ShowSettings(m_panel, tools, 1f, Color.Black, Color.Blue);
            TextBox textBox = null;
            // TryGetControl finds the TextBox built for the launch-file setting; its text comes
            // from the current Calibration value.
            Assert.True(Dorsarix.FrontEnd.FormControls.TryGetControl(m_panel, tools.XmlSettingList[0], ref textBox));
            Assert.Equal("old", textBox.Text);

            // The launch button is the one whose Tag is that same setting object.
            m_panel.Controls.OfType<Button>().Single(b => b.Tag == tools.XmlSettingList[0]).PerformClick();
            Stopwatch watch = Stopwatch.StartNew();
            // Polls for up to 15 seconds, pumping messages every 20 ms so that handling of the
            // script's exit posted to this thread can run and update the TextBox.
            while (textBox.Text != "done" && watch.ElapsedMilliseconds < 15000)
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
            Assert.Equal("done", textBox.Text);
            // The global IniFile must report the script's value too, not the earlier old.
            Assert.Equal("done", FrontEndGlobals.RalveRixIniFile.Read("General", "Calibration"));
        }

        [Fact]
        public void KaraokeWarningAndInstallShowOnlyWithoutThePluginsRegistryKey()
        {
            WriteIni("[General]\r\n");
            XmlSetting setting = Section("Karaoke").XmlSettingList[0];
            // Removes the key if present; passing false stops a missing key from throwing.
            Registry.CurrentUser.DeleteSubKeyTree(RegistryTools.KaraokeKey, false);
            try
            {
                using (new CheckKaraoke(setting, 0))
                {
                    // With no key, the check shows the Warning option's text in one label and adds
                    // exactly one button.
                    Assert.Equal("Not installed.", m_panel.Controls.OfType<Label>().Single().Text);
                    Assert.Single(m_panel.Controls.OfType<Button>());
                }
                // Removes the first check's controls so the second check starts from an empty
                // panel.
                m_panel.Controls.Clear();

                // Creating the key, and disposing the returned handle at once, makes the plugin
                // count as installed, so the check adds no controls.
                Registry.CurrentUser.CreateSubKey(RegistryTools.KaraokeKey).Dispose();
                using (new CheckKaraoke(setting, 0))
                {
                    Assert.Empty(m_panel.Controls);
                }
            }
            finally
            {
                // Deletes the key again, even when an assertion failed, so none is left behind.
                Registry.CurrentUser.DeleteSubKeyTree(RegistryTools.KaraokeKey, false);
            }
        }
    }
}
