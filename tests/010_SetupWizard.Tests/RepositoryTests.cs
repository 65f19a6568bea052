/*
 * Drives the setup wizard's repository pages end to end inside one shown form. The constructor
 * builds an application folder tree and zips four source folders into a repository with its
 * RepositoryList.xml. It then starts a local HTTP server over that repository and points the
 * static Settings and Globals at all of it. Each test downloads and reads the list, draws a page
 * through Main.ShowSettings, ticks list items and presses a button while a timer answers the modal
 * windows, then inspects installed files and ini entries. The class rewrites shared statics, so it
 * sits in the same xUnit collection as the other 010 classes and does not run in parallel with
 * them.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Dorsarix.FrontEnd;
using Dorsarix.Tools;
using Xunit;
using FrontEndGlobals = Dorsarix.FrontEnd.Globals;

namespace SetupWizard.Tests
{
    /// <summary>
    /// The repository pages against the stand-in server started here: a theme, a plug-in and an
    /// emulator with its profile, served from a folder made by the test. Modal windows (sign-in,
    /// message boxes, the path dialog) are answered by a timer, as a user would.
    /// </summary>
    [Collection("010 statics")]
    public class RepositoryTests : IDisposable
    {
        /// <summary>
        /// The "N" GUID gives every test instance its own folder, so nothing left by one test
        /// reaches another; Dispose deletes the whole tree.
        /// </summary>
        readonly string m_folder = Path.Combine(Path.GetTempPath(), "010-repo-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// m_repo holds the zips and the list the server serves; m_app holds the folders the wizard
        /// installs into, plus the src folders the zips are built from.
        /// </summary>
        readonly string m_repo, m_app;
        readonly RepoServer.RepoServer m_server;
        readonly Form m_form = new Form();
        readonly Panel m_panel = new Panel { Width = 700, Height = 400 };
        /// <summary>
        /// Titles of the modal windows ClickAnswering accepted, in the order they were answered;
        /// tests compare it with the expected sequence.
        /// </summary>
        readonly List<string> m_dialogs = new List<string>();
        /// <summary>
        /// Typed into the sign-in form by the timer; the accounts file only holds tester:secret, so
        /// setting any other value before a click makes the sign-in fail.
        /// </summary>
        string m_password = "secret";

        /// <summary>
        /// Compiled in the constructor into TestPlugin.dll. Configure writes configured.txt beside
        /// the loaded assembly, which is how the plug-in setup test sees that the Configure button
        /// called into it.
        /// </summary>
        const string PluginSource = @"namespace RalveRix {
    public class Plugin {
        public void Configure() {
            System.IO.File.WriteAllText(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(typeof(Plugin).Assembly.Location), ""configured.txt""), ""Configure"");
        }
    }
}";

        public RepositoryTests()
        {
            m_repo = Path.Combine(m_folder, "repo");
            m_app = Path.Combine(m_folder, "app");
            // Creates both the install targets and the src subfolders the zips come from;
            // CreateDirectory makes parent folders too, so CONFIG/EMULATORS exists before the
            // profile is written into it.
            foreach (string folder in new[] { "CONFIG/EMULATORS/IMPORT-EXPORT", "THEMES", "PLUGINS", "ADDINS", "DATA/EMULATORS", "EMUS", "src/theme", "src/plugin", "src/emu", "src/db" })
            {
                Directory.CreateDirectory(Path.Combine(m_app, folder));
            }
            Directory.CreateDirectory(m_repo);
            // The wizard code reads these static paths, so they must be set before any list is
            // downloaded or page drawn.
            Settings.Folders.Themes = Path.Combine(m_app, "THEMES");
            Settings.Folders.Plugins = Path.Combine(m_app, "PLUGINS");
            Settings.Folders.Addins = Path.Combine(m_app, "ADDINS");
            Settings.Folders.SystemProfiles = Path.Combine(m_app, "CONFIG/EMULATORS/IMPORT-EXPORT");
            Settings.Folders.EmulatorData = Path.Combine(m_app, "DATA/EMULATORS");
            Settings.Files.RepositoryListIni = Path.Combine(m_app, "CONFIG/RepositoryList.ini");
            Settings.Files.RepositoryListXml = Path.Combine(m_app, "RepositoryList.xml");
            Settings.SetupWizard.EmuPath1 = Path.Combine(m_app, "EMUS");
            LogFile.FileName = Path.Combine(m_app, "SetupWizard.log");

            // The repository: a theme, a plug-in, an emulator and the emulator's profile.
            File.WriteAllText(Path.Combine(m_app, "src/theme/snap.png"), "png");
            // Compiling at run time yields a real assembly that the plug-in setup test can have
            // loaded and configured; an empty Errors collection confirms the build worked before
            // it is zipped.
            CompilerResults results = new Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(
                new CompilerParameters { OutputAssembly = Path.Combine(m_app, "src/plugin/TestPlugin.dll") }, PluginSource);
            Assert.Empty(results.Errors);
            File.WriteAllText(Path.Combine(m_app, "src/emu/miniemu.txt"), "emulator");
            // The same profile body goes into db.zip and into the shipped IMPORT-EXPORT folder,
            // with only Info differing, so the emulator test can tell by Info which copy was
            // imported.
            string profile = "[Emulator]\r\nStartPageName=MiniEmu\r\nSystem=Mini System\r\nEmulator=MiniEmu\r\nVersion=1.0\r\nDownloadId=emu1\r\nWorkingPath=MiniEmu\r\n";
            File.WriteAllText(Path.Combine(m_app, "src/db/MiniEmu.ini"), profile + "Info=Downloaded\r\n");
            File.WriteAllText(Path.Combine(Settings.Folders.SystemProfiles, "MiniEmu.ini"), profile + "Info=Shipped\r\n");
            foreach (string name in new[] { "theme", "plugin", "emu", "db" })
            {
                // Each src subfolder becomes <name>.zip in the repository, matching the url
                // attributes WriteRepositoryList writes (theme.zip, plugin.zip, emu.zip, db.zip).
                ZipFile.CreateFromDirectory(Path.Combine(m_app, "src", name), Path.Combine(m_repo, name + ".zip"));
            }
            WriteRepositoryList("1.0");
            // One user:password pair per line; the server checks sign-ins against this file.
            File.WriteAllText(Path.Combine(m_folder, "accounts.txt"), "tester:secret\n");

            m_server = new RepoServer.RepoServer(m_repo, Path.Combine(m_folder, "accounts.txt"));
            Settings.RepoAPI.DownloadRepoXml = string.Format("http://127.0.0.1:{0}/RepositoryList.xml", m_server.Start(0));

            File.WriteAllText(Path.Combine(m_app, "CONFIG/RalveRix.ini"), "[General]\r\nLanguage=English\r\n");
            FrontEndGlobals.RalveRixIniFile = new IniFile(Path.Combine(m_app, "CONFIG/RalveRix.ini"));
            FrontEndGlobals.CustomInputIniFile = new IniFile(Path.Combine(m_app, "CONFIG/CustomInput.ini"));
            m_form.Controls.Add(m_panel);
            // Buttons click only on a shown window.
            m_form.Show();
            FrontEndGlobals.MainForm = m_form;
            Globals.MainPanel = m_panel;
            // Each test signs in afresh.
            typeof(GXRepoAPI).GetField("m_user", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
        }

        public void Dispose()
        {
            // Main.Dispose runs first, while the ini files are still open, because leaving a page
            // can write to them (the plug-in setup test sees its slots written at that point).
            Main.Dispose();
            m_server.Stop();
            m_form.Dispose();
            FrontEndGlobals.RalveRixIniFile.Dispose();
            FrontEndGlobals.CustomInputIniFile.Dispose();
            // Runs after the server stops and the ini files are disposed, so no open handle keeps
            // the recursive delete from removing repo, app and the accounts file.
            Directory.Delete(m_folder, true);
        }

        /// <summary>
        /// Only the theme's version is a parameter, so a test can publish 1.1 after installing 1.0
        /// and see it offered as an update; the profile entry names emu1 as its parent.
        /// </summary>
        void WriteRepositoryList(string version)
        {
            File.WriteAllText(Path.Combine(m_repo, "RepositoryList.xml"), "<?xml version=\"1.0\"?><repository>" +
                "<download id=\"theme1\" name=\"Blue Sky\" version=\"" + version + "\" author=\"T\" category=\"Themes\" url=\"theme.zip\" folder=\"Blue Sky\" description=\"d\" />" +
                "<download id=\"plugin1\" name=\"Test Plugin\" version=\"1.0\" author=\"T\" category=\"Plugins\" url=\"plugin.zip\" description=\"d\" />" +
                "<download id=\"emu1\" name=\"MiniEmu\" version=\"1.0\" author=\"T\" category=\"Emulators\" url=\"emu.zip\" folder=\"MiniEmu\" description=\"d\" />" +
                "<download id=\"emu1db\" name=\"MiniEmu profile\" version=\"1.0\" author=\"T\" category=\"Databases\" url=\"db.zip\" parent=\"emu1\" description=\"d\" />" +
                "</repository>");
        }

        /// <summary>
        /// Fetches the repository list as the window does at its start (served: whether the
        /// download is to succeed), and reads it.
        /// </summary>
        static void DownloadRepositoryList(bool served = true)
        {
            bool done = false;
            // The callback sets done only when the outcome matches served: with true it needs no
            // error, with false it needs one. A download that succeeds when it ought to fail
            // therefore leaves done false and times out.
            Assert.True(GXRepoAPI.TryDownloadFile(Settings.RepoAPI.DownloadRepoXml, Settings.Files.RepositoryListXml, null, (sender, e) => done = (e.Error == null) == served));
            Stopwatch stopwatch = Stopwatch.StartNew();
            // Messages are pumped while waiting, in case the completion callback is delivered
            // through the message loop; after 10 s the loop gives up and the next assertion fails.
            while (!done && stopwatch.ElapsedMilliseconds < 10000)
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
            Assert.True(done);
            // After a failed download this reads whatever copy the earlier successful download
            // left at RepositoryListXml.
            Assert.True(GXRepoAPI.TryReadRepositoryXml(Settings.Files.RepositoryListXml));
        }

        /// <summary>
        /// Draws a page with one setting of the given type, as the window does.
        /// </summary>
        void ShowPage(string sectionType, string settingType)
        {
            // Disposing Main's current page and clearing the panel first means a later Find by
            // name only sees the new page's controls.
            Main.Dispose();
            m_panel.Controls.Clear();
            // With settingType null the section type itself picks the page (e.g. "emudownload");
            // otherwise a section with no type carries one setting of that type (e.g.
            // "themedownload").
            XmlSection section = new XmlSection("Page", null, sectionType, "All", "d");
            if (settingType != null)
            {
                XmlSetting setting = new XmlSetting("Setting", null, null, settingType, null, null, null, null, "d");
                // Link and registration options, which the thank-you page reads; the registration
                // test expects it to show the donation picture rather than the thank-you text.
                setting.AddXmlOption(new XmlOption(setting, "PayPal Link", null, null, "http://127.0.0.1/donate", null, null));
                setting.AddXmlOption(new XmlOption(setting, "Register", null, null, null, "Thanks", null));
                section.XmlSettingList.Add(setting);
            }
            Main.ShowSettings(m_panel, section, 1f, Color.Black, Color.Blue);
        }

        /// <summary>
        /// Clicks a button of the page while a timer answers the modal windows it opens: the
        /// sign-in form gets the user and m_password, message boxes and the path dialog are
        /// accepted. The titles of the windows answered are kept in m_dialogs.
        /// </summary>
        void ClickAnswering(string buttonName)
        {
            // A Windows Forms timer ticks on the UI thread, so it keeps firing while PerformClick
            // sits inside a modal ShowDialog loop; every 100 ms it scans the open forms.
            using (System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 100 })
            {
                timer.Tick += delegate
                {
                    // Only modal forms still waiting for an answer are handled. ToArray takes a
                    // copy because setting DialogResult closes forms while the loop runs.
                    foreach (Form form in Application.OpenForms.Cast<Form>().Where(form => form != m_form && form.Modal && form.DialogResult == DialogResult.None).ToArray())
                    {
                        // The first text box gets the user and the second the password, in the
                        // order the form's Controls collection holds them.
                        if (form.Text == "Sign in to the repository")
                        {
                            TextBox[] boxes = form.Controls.OfType<TextBox>().ToArray();
                            boxes[0].Text = "tester";
                            boxes[1].Text = m_password;
                        }
                        else if (form.Text != "Default Paths" && form.Controls.OfType<Button>().All(button => button.Text != "Yes" && button.Text != "OK"))
                        {
                            continue;
                        }
                        m_dialogs.Add(form.Text);
                        // Setting DialogResult on a modal form ends its ShowDialog; Yes is chosen
                        // whenever offered so confirmations are accepted, otherwise OK.
                        form.DialogResult = form.Controls.OfType<Button>().Any(button => button.Text == "Yes") ? DialogResult.Yes : DialogResult.OK;
                    }
                };
                // Started before the click because the click blocks until the page's work and its
                // dialogs finish; the using block disposes the timer afterwards.
                timer.Start();
                ((Button)m_panel.Controls.Find(buttonName, true)[0]).PerformClick();
            }
        }

        /// <summary>
        /// Ticks every item so the page's button acts on all offered downloads, and returns the
        /// list for the column checks.
        /// </summary>
        ListView CheckAll(string listName)
        {
            ListView listView = (ListView)m_panel.Controls.Find(listName, true)[0];
            foreach (ListViewItem item in listView.Items)
            {
                item.Checked = true;
            }
            return listView;
        }

        /// <summary>
        /// Index 0 is the item's own text, so the tests read names and versions from column 1
        /// onward.
        /// </summary>
        static string Column(ListView listView, int row, int column) => listView.Items[row].SubItems[column].Text;

        [Fact]
        public void ThemeDownloadInstallsIntoThemesAndANewerVersionShowsAsAnUpdate()
        {
            DownloadRepositoryList();
            ShowPage(null, "themedownload");
            ListView listView = CheckAll("lvwFileList");
            Assert.Equal("Blue Sky", Column(listView, 0, 1));

            ClickAnswering("butButton");

            // One sign-in is asked for the theme download and no other window is answered.
            Assert.Equal(new[] { "Sign in to the repository" }, m_dialogs);
            Assert.True(File.Exists(Path.Combine(Settings.Folders.Themes, "Blue Sky", "snap.png")));
            // RepositoryListIni keeps one section per installed item, named by its id, with the
            // version installed.
            using (IniFile installed = new IniFile(Settings.Files.RepositoryListIni))
            {
                Assert.Equal("1.0", installed.Read("theme1", "Version"));
            }
            Assert.Equal("Blue Sky", GXRepoAPI.GetInstalledList("Themes").Single().Name);

            // Installed and current: neither offered for download nor as an update.
            ShowPage(null, "themedownload");
            Assert.Empty(m_panel.Controls.Find("lvwFileList", true));
            // A sign-in refreshes the page; with no list there is nothing to rebuild.
            Main.RefreshDownloads();
            ShowPage(null, "repoupdates");
            Assert.Empty(m_panel.Controls.Find("lvwFileList", true));

            // Publishing 1.1 and reading the list again turns the installed 1.0 into an update.
            WriteRepositoryList("1.1");
            DownloadRepositoryList();
            ShowPage(null, "repoupdates");
            listView = CheckAll("lvwFileList");
            // Columns 1, 2 and 4 of the updates page hold the name, the offered version and the
            // category.
            Assert.Equal(new[] { "Blue Sky", "1.1", "Themes" }, new[] { Column(listView, 0, 1), Column(listView, 0, 2), Column(listView, 0, 4) });
            ClickAnswering("butButton");
            Assert.Equal("1.1", GXRepoAPI.GetInstalledList("Themes").Single().OldVersion);
        }

        [Fact]
        public void DownloadUpdatesListsTheInstalledItemsOnItsFirstVisitAndAFailedDownloadKeepsTheList()
        {
            // A fresh start: installed before, nothing read of the installed list yet.
            File.WriteAllText(Settings.Files.RepositoryListIni, "[theme1]\r\nName=Blue Sky\r\nVersion=1.0\r\nCategory=Themes\r\n[plugin1]\r\nName=Test Plugin\r\nVersion=0.9\r\nCategory=Plugins\r\n");
            // Empties the cached installed list by reflection, so the page has to read
            // RepositoryListIni as on a fresh start.
            typeof(GXRepoAPI).GetField("m_installed", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, new Dictionary<string, RepoNode>());
            WriteRepositoryList("1.1");
            DownloadRepositoryList();
            // Both ini entries are older than the list (theme 1.0 against 1.1, plug-in 0.9 against
            // 1.0), so both are offered.
            ShowPage(null, "repoupdates");
            ListView listView = CheckAll("lvwFileList");
            Assert.Equal(new[] { "Blue Sky", "Test Plugin" }, listView.Items.Cast<ListViewItem>().Select(item => item.SubItems[1].Text).OrderBy(name => name));

            // With the server stopped the next download must fail; the count of two shows the
            // earlier updates list survives the failure.
            m_server.Stop();
            DownloadRepositoryList(false);
            Assert.Equal(2, GXRepoAPI.GetUpdatedList("All").Count);
        }

        [Fact]
        public void EmulatorDownloadExtractsItAndTheImportOfferAddsItsProfile()
        {
            DownloadRepositoryList();
            ShowPage("emudownload", null);
            ListView listView = CheckAll("lvwFileList");
            // The emulator page shows the profile's System value in column 1.
            Assert.Equal("Mini System", Column(listView, 0, 1));

            ClickAnswering("butButton");

            Assert.True(File.Exists(Path.Combine(Settings.SetupWizard.EmuPath1, "MiniEmu", "miniemu.txt")));
            // Free items need no sign-in; the import offer comes, then the default paths.
            Assert.Equal(new[] { "Import", "Default Paths" }, m_dialogs);
            // Slot 1 got the downloaded profile (Info=Downloaded), not the shipped one with
            // Info=Shipped.
            Assert.Equal("MiniEmu", FrontEndGlobals.RalveRixIniFile.Read("Emulator_1", "StartPageName"));
            Assert.Equal("Downloaded", FrontEndGlobals.RalveRixIniFile.Read("Emulator_1", "Info"));
        }

        [Fact]
        public void AWrongLoginIsRefusedAndRegistrationStaysRefused()
        {
            DownloadRepositoryList();
            ShowPage(null, "plugindownload");
            CheckAll("lvwFileList");
            // The first click signs in with a password the server rejects.
            m_password = "wrong";

            ClickAnswering("butButton");

            // After the rejected sign-in a window titled "Sign in" offering Yes or OK is answered,
            // and nothing is installed or recorded.
            Assert.Equal(new[] { "Sign in to the repository", "Sign in" }, m_dialogs);
            Assert.Empty(Directory.GetFiles(Settings.Folders.Plugins));
            Assert.Empty(GXRepoAPI.GetInstalledList("All"));

            // The right password signs in; the registration is still refused, so the thank-you
            // page shows the donation picture.
            m_password = "secret";
            m_dialogs.Clear();
            ClickAnswering("butButton");
            Assert.Equal(new[] { "Sign in to the repository" }, m_dialogs);
            Assert.True(File.Exists(Path.Combine(Settings.Folders.Plugins, "TestPlugin.dll")));
            // The thank-you page reads the registration option added in ShowPage.
            ShowPage(null, "thankyou");
            Assert.NotEmpty(m_panel.Controls.Find("Donate", true));
            Assert.Empty(m_panel.Controls.Find("Thankyou", true));
        }

        [Fact]
        public void PluginSetupListsTheInstalledPluginWritesItsSlotAndConfiguresIt()
        {
            // The plug-in is already on disk and recorded with its FileName, so the setup page
            // lists it without any download.
            File.Copy(Path.Combine(m_app, "src/plugin/TestPlugin.dll"), Path.Combine(Settings.Folders.Plugins, "TestPlugin.dll"));
            File.WriteAllText(Settings.Files.RepositoryListIni, "[plugin1]\r\nName=Test Plugin\r\nVersion=1.0\r\nCategory=Plugins\r\nFileName=TestPlugin.dll\r\n");
            // A slot naming a file that does not exist; the test expects it gone once the page is
            // left.
            FrontEndGlobals.RalveRixIniFile.Write("Plugin_3", "Name", "Gone.dll");
            ShowPage(null, "pluginsetup");
            ListView listView = CheckAll("PluginList");
            Assert.Equal(new[] { "Test Plugin", "1.0" }, new[] { Column(listView, 0, 1), Column(listView, 0, 2) });

            // Configure acts on the selected item; configured.txt appearing in the Plugins folder
            // shows the DLL was loaded from there and its Configure called.
            listView.Items[0].Selected = true;
            ((Button)m_panel.Controls.Find("ConfigureButton", true)[0]).PerformClick();
            Assert.True(File.Exists(Path.Combine(Settings.Folders.Plugins, "configured.txt")));

            // Leaving the page writes the slots afresh.
            Main.Dispose();
            // Slots are rewritten from the list: the one plug-in goes to slot 1, written enabled
            // since CheckAll ticked it, and slot 3 is cleared.
            Assert.Equal("TestPlugin.dll", FrontEndGlobals.RalveRixIniFile.Read("Plugin_1", "Name"));
            Assert.True(FrontEndGlobals.RalveRixIniFile.Read<bool>("Plugin_1", "Enabled"));
            Assert.Null(FrontEndGlobals.RalveRixIniFile.Read("Plugin_3", "Name"));
        }
    }
}
