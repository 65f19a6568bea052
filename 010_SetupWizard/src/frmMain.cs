/*
 * Runs a setup wizard: Main builds every folder and file path in the shared Settings object,
 * choosing one of two layouts by the configured wizard type. It then creates first-run folders,
 * opens the log and the ini file or files, reads saved settings, and handles command-line
 * switches. Three of those switches run a batch job and return before any window exists. Otherwise
 * the form runs; Load applies the arcade or saved-window layout, publishes its panels through
 * Globals and builds the XmlSectionManager that every toolbar handler then drives. Closing saves
 * sections, settings and window position, then disposes the ini files; the paths and ini objects
 * must exist before ConfigIO.ReadSettings and before the form loads.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using Dorsarix.FrontEnd;
using Dorsarix.Tools;

namespace SetupWizard
{
    public partial class frmMain : Form
    {
        /// <summary>
        /// Set when the window becomes maximized, so the next change back to Normal state causes
        /// exactly one refresh. SizeChanged alone cannot tell a restore apart from an ordinary
        /// resize.
        /// </summary>
        private bool m_isMaximized = false;
        /// <summary>
        /// Set by every Resize event and cleared by ResizeEnd, so controls are rebuilt once when a
        /// drag finishes instead of at every intermediate size.
        /// </summary>
        private bool m_isResizing = false;

        public frmMain()
        {
            InitializeComponent();
        }

        /// <summary>
        /// WinForms and the FolderBrowserDialog used by the HTML button need a single-threaded
        /// apartment on the UI thread.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            // Computed once and reused for RepositoryListXml in both layouts; the folder itself is
            // only created further down, after logging is set up.
            string TempFolder = FileIO.GetTempFolder();
            Settings.SetupWizard.IsRalveRixEvo = (MySettings.Options.WizardType == WizardType.RalveRixEvo);

						if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
						{
						    // Folder Paths
						    Settings.Folders.AppDataPath = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "RalveRix Evolution");
						    Settings.Folders.App = Application.StartupPath;
						    // Root is the parent of the startup folder, and GetFullPath collapses
						    // the "..". Example: a startup path of C:\Games\App\Bin gives a Root
						    // of C:\Games\App.
						    Settings.Folders.Root = Path.Combine(Application.StartupPath, "..");
						    Settings.Folders.Root = Path.GetFullPath(Settings.Folders.Root);
						    Settings.Folders.AppData.Cache = Path.Combine(Settings.Folders.AppDataPath, @"Cache");
						    Settings.Folders.AppData.Data = Path.Combine(Settings.Folders.AppDataPath, @"Data");
						    Settings.Folders.AppData.Logs = Path.Combine(Settings.Folders.AppDataPath, @"Logs");

						    // Per-user folders sit under AppData\Users\Default. Sub-paths such as
						    // "Default\Assets" embed a backslash, so these paths assume Windows
						    // separators.
						    string UserFolderPath = Path.Combine(Settings.Folders.AppDataPath, "Users");
						    Settings.Folders.AppData.Users.Default.Assets = Path.Combine(UserFolderPath, @"Default\Assets");
						    Settings.Folders.AppData.Users.Default.Emulators = Path.Combine(UserFolderPath, @"Default\Emulators");
						    Settings.Folders.AppData.Users.Default.ROMs = Path.Combine(UserFolderPath, @"Default\ROMs");
						    Settings.Folders.AppData.Users.Default.Systems = Path.Combine(UserFolderPath, @"Default\Systems");
						    Settings.Folders.AppData.Users.Default.DataFiles.MapFiles = Path.Combine(UserFolderPath, @"Default\Data Files\Map Files");
						    Settings.Folders.AppData.Users.Default.DataFiles.SystemProfiles = Path.Combine(UserFolderPath, @"Default\Data Files\System Profiles");
						    Settings.Folders.AppData.Users.Default.DataFiles.MAMESystemProfiles = Path.Combine(UserFolderPath, @"Default\Data Files\MAME System Profiles");

						    // Config and Data both resolve to Root\Data, so Languages,
						    // AdvancedEmulatorConfig and the database all end up inside that one
						    // folder.
						    Settings.Folders.Config = Path.Combine(Settings.Folders.Root, @"Data");
						    Settings.Folders.Plugins = Path.Combine(Settings.Folders.Root, @"Plugins");
						    Settings.Folders.Addins = Path.Combine(Settings.Folders.Root, @"Addins");
						    Settings.Folders.Themes = Path.Combine(Settings.Folders.Root, @"Themes");
						    Settings.Folders.Data = Path.Combine(Settings.Folders.Root, @"Data");
								Settings.Folders.Utilities = Path.Combine(Settings.Folders.Root, @"Utilities");

						    Settings.Folders.AdvancedEmulatorConfig = Path.Combine(Settings.Folders.Config, @"Emulators");
						    Settings.Folders.SystemProfiles = Path.Combine(Settings.Folders.Data, @"Systems\Profiles");
						    Settings.Folders.EmulatorData = Path.Combine(Settings.Folders.Data, @"Databases");
						    Settings.Folders.MAMEData = Path.Combine(Settings.Folders.Data, @"MAME");

						    Settings.Folders.Languages = Path.Combine(Settings.Folders.Config, @"Languages");

						    // Files Paths
						    Settings.Files.SetupWizardLog = Path.Combine(Settings.Folders.AppData.Logs, "[SETUPWIZARD].log");

						    // RalveRixIni and CustomInputIni are the same file here, which matches
						    // the single shared IniFile object set up further down.
						    Settings.Files.RalveRixIni = Path.Combine(Settings.Folders.AppData.Data, MySettings.Options.IniFileName);
						    // The database stays under the install root, while the ini file lives
						    // in the per-user AppData folder.
						    Settings.Files.DataMdb = Path.Combine(Settings.Folders.Data, @"Data.db3");
						    Settings.Files.CustomInputIni = Path.Combine(Settings.Folders.AppData.Data, MySettings.Options.IniFileName);
						    Settings.Files.AdvancedConfigEditorExe = Path.Combine(Settings.Folders.App, @"AdvancedConfigEditor.exe");
						    Settings.Files.RepositoryListIni = Path.Combine(Settings.Folders.Config, @"RepositoryList.ini");
						    // The downloaded repository list goes to the temp folder, so writing
						    // it needs no access to the install tree.
						    Settings.Files.RepositoryListXml = Path.Combine(TempFolder, @"RepositoryList.xml");
						    Settings.Files.SendKeysHtm = Path.Combine(Settings.Folders.Data, @"SendKeys.htm");
								Settings.Files.ZipExe = Path.Combine(Settings.Folders.Utilities, "7za.exe");
								Settings.Files.MAME.MAMEFilter = Path.Combine(Settings.Folders.MAMEData, @"[MAME_FILTER].xml");

				        //Create RalveRix Evolution folders for the first time
						    if (!Directory.Exists(Settings.Folders.AppData.Cache)) { Directory.CreateDirectory(Settings.Folders.AppData.Cache); }
						    // Each folder is created only when missing. CreateDirectory also
						    // builds any missing parents, so the order of these calls does not
						    // matter.
						    if (!Directory.Exists(Settings.Folders.AppData.Data)) { Directory.CreateDirectory(Settings.Folders.AppData.Data); }
						    if (!Directory.Exists(Settings.Folders.AppData.Logs)) { Directory.CreateDirectory(Settings.Folders.AppData.Logs); }
						    if (!Directory.Exists(UserFolderPath)) { Directory.CreateDirectory(UserFolderPath); }
						    if (!Directory.Exists(Settings.Folders.AppData.Users.Default.Assets)) { Directory.CreateDirectory(Settings.Folders.AppData.Users.Default.Assets); }
				        if (!Directory.Exists(Settings.Folders.AppData.Users.Default.Emulators)) { Directory.CreateDirectory(Settings.Folders.AppData.Users.Default.Emulators); }
				        if (!Directory.Exists(Settings.Folders.AppData.Users.Default.ROMs)) { Directory.CreateDirectory(Settings.Folders.AppData.Users.Default.ROMs); }
				        if (!Directory.Exists(Settings.Folders.AppData.Users.Default.Systems)) { Directory.CreateDirectory(Settings.Folders.AppData.Users.Default.Systems); }
				        if (!Directory.Exists(Settings.Folders.AppData.Users.Default.DataFiles.MapFiles)) { Directory.CreateDirectory(Settings.Folders.AppData.Users.Default.DataFiles.MapFiles); }
				        if (!Directory.Exists(Settings.Folders.AppData.Users.Default.DataFiles.SystemProfiles)) { Directory.CreateDirectory(Settings.Folders.AppData.Users.Default.DataFiles.SystemProfiles); }

						    // On first run, the ini file shipped in the install Data folder is
						    // copied to the per-user location. An existing per-user copy is never
						    // overwritten, so user edits survive; File.Copy throws if the shipped
						    // file is absent.
						    string RalveRixIniBackup = Path.Combine(Settings.Folders.Data, MySettings.Options.IniFileName);
						    if (!File.Exists(Settings.Files.RalveRixIni)) { File.Copy(RalveRixIniBackup, Settings.Files.RalveRixIni); }
						}
						else
			      {
			        // Folder Paths
			        Settings.Folders.App = Application.StartupPath;
			        // The other layout keeps everything beside the executable in uppercase
			        // subfolders, and nothing is placed in AppData.
			        Settings.Folders.Config = Path.Combine(Settings.Folders.App, @"CONFIG");
			        Settings.Folders.Plugins = Path.Combine(Settings.Folders.App, @"PLUGINS");
			        Settings.Folders.Addins = Path.Combine(Settings.Folders.App, @"ADDINS");
			        Settings.Folders.Themes = Path.Combine(Settings.Folders.App, @"THEMES");
			        Settings.Folders.Data = Path.Combine(Settings.Folders.App, @"DATA");
			        Settings.Folders.Log = Path.Combine(Settings.Folders.App, @"LOG");
			        Settings.Folders.AdvancedEmulatorConfig = Path.Combine(Settings.Folders.Config, @"EMULATORS");
			        // System profiles live two levels down: CONFIG\EMULATORS\IMPORT-EXPORT.
			        Settings.Folders.SystemProfiles = Path.Combine(Settings.Folders.AdvancedEmulatorConfig, @"IMPORT-EXPORT");
			        Settings.Folders.EmulatorData = Path.Combine(Settings.Folders.Data, @"EMULATORS");
			        Settings.Folders.Languages = Path.Combine(Settings.Folders.Config, @"LANGUAGES");

			        // Files Paths
			        Settings.Files.SetupWizardLog = Path.Combine(Settings.Folders.Log, "SetupWizard.log");

			        Settings.Files.RalveRixIni = Path.Combine(Settings.Folders.Config, MySettings.Options.IniFileName);
			        Settings.Files.DataMdb = Path.Combine(Settings.Folders.Data, @"Data.db3");
			        // Here CustomInput.ini is a separate file from the main ini, which is why a
			        // second IniFile is opened for it below.
			        Settings.Files.CustomInputIni = Path.Combine(Settings.Folders.Config, @"CustomInput.ini");
			        Settings.Files.AdvancedConfigEditorExe = Path.Combine(Settings.Folders.App, @"AdvancedConfigEditor.exe");
			        Settings.Files.RepositoryListIni = Path.Combine(Settings.Folders.Config, @"RepositoryList.ini");
			        Settings.Files.RepositoryListXml = Path.Combine(TempFolder, @"RepositoryList.xml");
				      Settings.Files.ZipExe = Path.Combine(Settings.Folders.App, "7za.exe");
							// Pointing Utilities at the startup folder keeps the Zip helper
							// consistent with ZipExe, which is also in the startup folder.
							Settings.Folders.Utilities = Settings.Folders.App;
						}
						
						//Setup Zip Helper to know where the 7za.exe file resides
						Zip.UtilitiesPath = Settings.Folders.Utilities;

	          // Setup Log file
	          LogFile.FileName = Settings.Files.SetupWizardLog;
	          // LogFile.FileName must be set before this call. Clearing first means each run
	          // starts a fresh log, headed by the version line.
	          LogFile.ClearLog();
            LogFile.WriteLine(String.Format("Setup Wizard {0}", MySettings.Options.Version));

            // The temp folder must exist before the repository download in Load writes
            // RepositoryListXml into it.
            if (!Directory.Exists(TempFolder)) { Directory.CreateDirectory(TempFolder); }

            // Open the ini file
						Dorsarix.FrontEnd.Globals.RalveRixIniFile = new IniFile(Settings.Files.RalveRixIni);

            // In RalveRixEvo mode both globals hold one IniFile, so a write through either one lands
            // in the same file.
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
						{
              //RalveRix Evo store configuration settings in RalveRix.ini, so we need to pass the same reference for the Global.CustomInputIniFile object
              Dorsarix.FrontEnd.Globals.CustomInputIniFile = Dorsarix.FrontEnd.Globals.RalveRixIniFile;
						}
						else
						{
							// Open the CustomInput.ini file
							Dorsarix.FrontEnd.Globals.CustomInputIniFile = new IniFile(Settings.Files.CustomInputIni);
						}

            // Read settings
            ConfigIO.ReadSettings();

            // Read Arguments
            for (int intCommand = 0; intCommand < args.Length; intCommand++)
            {
                // Matching uses a lower-cased copy with StartsWith, so switches are
                // case-insensitive prefixes: both "-HTML" and "-htmlx" enable HTML. The value
                // parts below are split from the original argument, so they keep their case.
                string command = args[intCommand].ToLower();
                if (command.StartsWith("-html"))
                {
                    MySettings.SetupWizard.EnableHTML = true;
                }
                if (command.StartsWith("-arcademode"))
                {
                    MySettings.SetupWizard.ArcadeMode = true;
                }
                if (command.StartsWith("-sections"))
                {
                    // Worked example: -sections="A|B" splits on '=' into "-sections" and
                    // "\"A|B\"". The quotes are stripped, and CustomArray becomes {"A","B"}. A
                    // value containing another '=' gives more than two parts, and the switch is
                    // ignored.
                    string[] parameval = args[intCommand].Split(new char[] { '=' }, StringSplitOptions.RemoveEmptyEntries); ;
                    if (parameval.Length == 2)
                    {
                        parameval[1] = parameval[1].Replace("\"", "");
                        MySettings.SetupWizard.CustomArray = parameval[1].Split(new char[] { '|' }, StringSplitOptions.RemoveEmptyEntries);
                        // CustomArray is only consumed later, when LoadSetupWizardXml passes it to
                        // AddCustomArray.
                        MySettings.SetupWizard.WizardMode = WizardMode.Custom;
                    }
                }
                // Unlike the other switches, this is an exact match, not a prefix match.
                if (args[intCommand].ToLower() == "-setdefaults")
                {
                    // Section defaults and emulator clearing only happen when the XML reads
                    // successfully. WriteDefaultSettings runs either way, and Main returns before
                    // the form is created.
                    Globals.XmlSectionManager = new XmlSectionManager();
                    if (Globals.XmlSectionManager.TryReadXmlFile())
                    {
                        Globals.XmlSectionManager.SetAllSectionDefaults();
                        RalveRix.ClearEmulators();
                        Globals.XmlSectionManager.Dispose();
                    }
                    ConfigIO.WriteDefaultSettings();
                    Application.Exit();
                    return;
                }
                if (command.StartsWith("-importlanguage"))
                {
                    string[] parameval = args[intCommand].Split(new char[] { '=' }, StringSplitOptions.RemoveEmptyEntries); ;
                    if (parameval.Length == 2)
                    {
                        LanguageNode languagenode = null;
                        // An unknown language code ends Main at once, without calling
                        // Application.Exit or creating the manager.
                        if (!Language.TryGetLanguageNodeFromCode(parameval[1], out languagenode))
                            return;
                        Globals.XmlSectionManager = new XmlSectionManager();
                        // The source ini is named from the language node's IniName and is read
                        // from the Languages folder.
                        IniFile languageini = new IniFile(Path.Combine(Settings.Folders.Languages, languagenode.IniName + ".ini"));
                        // Only settings in the section named "Text / Language" whose IniSection is
                        // "TEXT" take their Default from the language ini. All other settings keep
                        // the values read from the XML.
                        if (Globals.XmlSectionManager.TryReadXmlFile(languagenode.Code))
                        {
                            foreach (XmlSection xmlsection in Globals.XmlSectionManager.XmlSectionList)
                            {
                                if (xmlsection.Name == "Text / Language")
                                {
                                    foreach (XmlSetting xmlsetting in xmlsection.XmlSettingList)
                                    {
                                        if (xmlsetting.IniSection == "TEXT")
                                        {
                                            xmlsetting.Default = languageini.Read(xmlsetting.IniSection, xmlsetting.IniName);
                                        }
                                    }
                                }
                            }
                        }
                        // The write runs even when the read failed. The target name comes from
                        // XmlFileName_MultiLingual with the language code as {0}.
                        Globals.XmlSectionManager.TryWriteXmlFile(Path.Combine(Settings.Folders.Config, string.Format(MySettings.Options.XmlFileName_MultiLingual, languagenode.Code)), languagenode.Code);
                        Globals.XmlSectionManager.Dispose();
                    }
                    Application.Exit();
                    return;
                }
                if (command.StartsWith("-exportlanguage"))
                {
                    string[] parameval = args[intCommand].Split(new char[] { '=' }, StringSplitOptions.RemoveEmptyEntries); ;
                    if (parameval.Length == 2)
                    {
                        LanguageNode languagenode = null;
                        // Builds an ini text in memory: a "[TEXT]" header, then one
                        // IniName=Default line per text setting. For example, IniName "Title" with
                        // Default "Welcome" gives "Title=Welcome".
                        List<string> lines = new List<string>();
                        Globals.XmlSectionManager = new XmlSectionManager();
                        if (!Language.TryGetLanguageNodeFromCode(parameval[1], out languagenode))
                            return;
                        lines.Add("[TEXT]");
                        if (Globals.XmlSectionManager.TryReadXmlFile(languagenode.Code))
                        {
                            foreach (XmlSection xmlsection in Globals.XmlSectionManager.XmlSectionList)
                            {
                                if (xmlsection.Name == "Text / Language")
                                {
                                    foreach (XmlSetting xmlsetting in xmlsection.XmlSettingList)
                                    {
                                        if (xmlsetting.IniSection == "TEXT")
                                        {
                                            lines.Add(String.Format("{0}={1}", xmlsetting.IniName, xmlsetting.Default));
                                        }
                                    }
                                }
                            }
                        }
                        // WriteAllLines replaces any existing language ini completely. If the XML
                        // read failed, the file holds only the header.
                        File.WriteAllLines(Path.Combine(Settings.Folders.Languages, languagenode.IniName + ".ini"), lines.ToArray());
                        Globals.XmlSectionManager.Dispose();
                    }
                    Application.Exit();
                    return;
                }
            }

            // The form is stored in Globals before Application.Run, because Load passes
            // Globals.MainForm.Handle to CDROM.Initialize.
            frmMain frm = new frmMain();
            Dorsarix.FrontEnd.Globals.MainForm = frm;
            Application.Run(frm);
        }

        private void frmMain_Load(object sender, EventArgs e)
        {
            // Setup random number generator
            Dorsarix.FrontEnd.Globals.Random = new Random();
            // The repository list cached by an earlier run is read first, so data is available at
            // once. The download below re-reads the file when it completes asynchronously.
            GXRepoAPI.TryReadRepositoryXml(Settings.Files.RepositoryListXml);
            GXRepoAPI.TryGetRegistrationInfo();
            TryDownloadRepositoryList();
            // See if Arcade Mode switch is enabled
            if (MySettings.SetupWizard.ArcadeMode)
            {
                // Arcade mode doubles the font scale, hides the section panel and maximizes the
                // window. Window position is neither loaded here nor saved on closing.
                Settings.SetupWizard.FontSize = 2.0f;
                MySettings.SetupWizard.ShowPanel = false;
                MySettings.SetupWizard.TextColor = Color.White;
                MySettings.SetupWizard.LinkColor = Color.Orange;
                pnlMain.BackColor = Color.Black;
                toolStrip1.BackColor = Color.Black;
                WindowState = FormWindowState.Maximized;
            }
            else
            {
                // Load main Window position
                ConfigIO.LoadWindowPosition();
            }

            if (MySettings.SetupWizard.EnableHTML)
            {
                butGenerateHTML.Visible = true;
            }

            // Set the left panel width
            pnlLeft.Width = (int)(Settings.SetupWizard.FontSize * 160);

            // Update UI Settings
            butShowPanel.Checked = MySettings.SetupWizard.ShowPanel;
            pnlLeft.Visible = MySettings.SetupWizard.ShowPanel;

            // Populate the Language dropdown items
            butLanguage.DropDownItems.AddRange(Language.GetLanguageToolStripItems());

            // Show main window
            base.Show();
            // Setting TopMost to true and then back to false brings the window to the front
            // without leaving it above other windows.
            Activate();
            TopMost = true;
            TopMost = false;

            // Change title bar of form
            this.Text = this.Text.Replace("[APPNAME]", MySettings.Options.AppName);
            // Replaces the [APPNAME] and [VERSION] placeholders in the designer's title text.
            this.Text = this.Text.Replace("[VERSION]", MySettings.Options.Version);

            // Setup Globals
            Globals.LeftPanel = pnlLeft;
            Globals.MainPanel = pnlMain;
            // These controls are published through Globals so that code outside the form can reach
            // the panels and section list; they must be set before LoadSetupWizardXml runs.
            Globals.SectionListView = lvwSection;

            // Setup CD Rom driver detection
            VirtualDrive.Initialize();
            // base.Show above has already created the window, so its Handle is valid for driver
            // detection.
            CDROM.Initialize(Dorsarix.FrontEnd.Globals.MainForm.Handle);

						// Load the SetupWizard Control Panel to configure RalveRix
            LoadSetupWizardXml();


						//With RalveRix Evo, we preconfigure the base module, so we can jump in
						//at any point in the wizard to starting adding frontends.
						if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
						{
							//Load RalveRix-related Settings
							RalveRixEvo.LoadFrontEnd();

							//Restore previously sleected front ends
							FrontEnd.LoadData();
						}
        }

        /// <summary>
        /// Shutdown order: CD-ROM detection, section save, settings, window position, then the ini
        /// files. The ini files are disposed last, after every save step above has run.
        /// </summary>
        private void frmMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Shutdown CD Rom driver detection
            CDROM.Shutdown();

            // Save the settings
            if (Globals.XmlSectionManager.XmlSectionList.Count != 0)
            {
                // Sections are saved only when at least one was loaded. A failed XML read leaves
                // the list empty, so there is nothing to save.
                Globals.XmlSectionManager.SaveSettings();
                Globals.XmlSectionManager.Dispose();
            }

            // Write settings
            ConfigIO.WriteSettings();

            // Save window position
            if (!MySettings.SetupWizard.ArcadeMode)
            {
                ConfigIO.SaveWindowPosition();
            }

            // Close ini file
            if (Dorsarix.FrontEnd.Globals.RalveRixIniFile != null)
            {
                Dorsarix.FrontEnd.Globals.RalveRixIniFile.Dispose();
                // The global is cleared after disposal, so later code sees a null reference rather
                // than a closed IniFile.
                Dorsarix.FrontEnd.Globals.RalveRixIniFile = null;
            }

            // In RalveRixEvo mode this is the same object that was disposed just above.
            if (Dorsarix.FrontEnd.Globals.CustomInputIniFile != null)
            {
                Dorsarix.FrontEnd.Globals.CustomInputIniFile.Dispose();
                Dorsarix.FrontEnd.Globals.CustomInputIniFile = null;
            }
        }

        #region toolbar functions
        private void butBack_Click(object sender, EventArgs e)
        {
            // An empty section list means the XML failed to load, so navigation is skipped. After
            // each move, ShowButtons updates the state of Back, Defaults and Next.
            if (Globals.XmlSectionManager.XmlSectionList.Count == 0)
                return;
            Globals.XmlSectionManager.GoToPreviousSection();
            Globals.XmlSectionManager.ShowButtons(butBack, butDefault, butNext);
        }

        private void butHome_Click(object sender, EventArgs e)
        {
            if (Globals.XmlSectionManager.XmlSectionList.Count == 0)
                return;
            Globals.XmlSectionManager.GoToStartSection();
            Globals.XmlSectionManager.ShowButtons(butBack, butDefault, butNext);
        }

        private void butNext_Click(object sender, EventArgs e)
        {
            if (Globals.XmlSectionManager.XmlSectionList.Count == 0)
                return;
            Globals.XmlSectionManager.GoToNextSection();
            Globals.XmlSectionManager.ShowButtons(butBack, butDefault, butNext);
        }

        private void butDefault_Click(object sender, EventArgs e)
        {
            if (Globals.XmlSectionManager.XmlSectionList.Count == 0)
                return;
            // No ShowButtons call is made here, because resetting defaults does not change the
            // current section.
            Globals.XmlSectionManager.SetSectionDefaults();
        }

        private void butExit_Click(object sender, EventArgs e)
        {
            // Application.Exit raises FormClosing on open forms, so the save steps in
            // frmMain_FormClosing still run.
            Application.Exit();
        }

        private void butShowPanel_Click(object sender, EventArgs e)
        {
            // CheckOnClick has already toggled Checked before Click fires, so this reads the new
            // state.
            MySettings.SetupWizard.ShowPanel = butShowPanel.Checked;
            pnlLeft.Visible = MySettings.SetupWizard.ShowPanel;
            if (Globals.XmlSectionManager != null)
                Globals.XmlSectionManager.RefreshControls();
        }

        private void butFontLess_Click(object sender, EventArgs e)
        {
            // The scale moves in steps of 0.5 and only shrinks while it is above 1.0, so the
            // smallest reachable value is 1.0 (from 1.5).
            if (Settings.SetupWizard.FontSize > 1.0f)
            {
                Settings.SetupWizard.FontSize -= 0.5f;
                // NeedsRefresh is set before RefreshControls so that the manager rebuilds with the
                // new scale.
                Settings.SetupWizard.NeedsRefresh = true;
                UpdateLanguageDropDown();
                if (Globals.XmlSectionManager != null)
                    Globals.XmlSectionManager.RefreshControls();
            }
        }

        private void butFontMore_Click(object sender, EventArgs e)
        {
            // The scale grows only while it is below MaxFontSize. Starting from 2.5 with a maximum
            // of 3.0, one click reaches 3.0 and further clicks do nothing.
            if (Settings.SetupWizard.FontSize < Settings.SetupWizard.MaxFontSize)
            {
                Settings.SetupWizard.FontSize += 0.5f;
                Settings.SetupWizard.NeedsRefresh = true;
                UpdateLanguageDropDown();
                if (Globals.XmlSectionManager != null)
                    Globals.XmlSectionManager.RefreshControls();
            }
        }

        private void butLanguage_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            // Exactly the clicked entry is checked, matched by its display text. Every dropdown
            // item must be a ToolStripMenuItem, or the foreach cast throws.
            foreach (ToolStripMenuItem item in butLanguage.DropDown.Items)
            {
                if (item.Text == e.ClickedItem.Text)
                {
                    item.Checked = true;
                    UpdateLanguage(e.ClickedItem.Text);
                }
                else
                {
                    item.Checked = false;
                }
            }
        }

        private void butGenerateHTML_Click(object sender, EventArgs e)
        {
            // This button is visible only when the -html switch was given on the command line.
            FolderBrowserDialog fb = new FolderBrowserDialog();
            if (fb.ShowDialog() == DialogResult.OK)
            {
                Globals.XmlSectionManager.GenerateHTML(fb.SelectedPath);
            }
        }

        /// <summary>
        /// The dropdown font is 8 points times the scale, so a scale of 1.5 gives a 12-point font.
        /// Each entry is checked when its mapped ini name equals [General] Language in the main
        /// ini, using a case-sensitive comparison.
        /// </summary>
        public void UpdateLanguageDropDown()
        {
            // Change Language Dropdown Font
            butLanguage.DropDown.Font = new Font("Verdana", 8 * Settings.SetupWizard.FontSize, FontStyle.Regular, GraphicsUnit.Point);

            // Check correct language entry
            foreach (ToolStripMenuItem item in butLanguage.DropDown.Items)
            {
                string languageini = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read("General", "Language");
                string language = null;
                Language.TryGetLanguageNameToIniName(item.Text, out language);
                item.Checked = language.Equals(languageini);
            }
        }

        #endregion

        #region Repository Functions
        private bool TryDownloadRepositoryList()
        {
            // The file is downloaded asynchronously and the completion handler runs later. Load
            // ignores the returned value.
            return GXRepoAPI.TryDownloadFile(Settings.RepoAPI.DownloadRepoXml, Settings.Files.RepositoryListXml, null, TryDownloadRepositoryList_DownloadFileCompleted);
        }

        void TryDownloadRepositoryList_DownloadFileCompleted(object sender, AsyncCompletedEventArgs e)
        {
            // On error, the failure is logged and the cached list read earlier in Load stays in
            // use.
            if (e.Error != null)
            {
                LogFile.WriteLine("frmMain", "TryDownloadRepositoryList_DownloadFileCompleted", e.Error.Message, e.Error.StackTrace);
                return;
            }
            GXRepoAPI.TryReadRepositoryXml(Settings.Files.RepositoryListXml);
        }
        #endregion

        #region XML Functions
        /// <summary>
        /// Any previous manager is disposed and replaced, so a language change rebuilds every
        /// section. The dropdown check marks are updated before the read, so they are correct even
        /// if the read fails and the method returns with an empty list.
        /// </summary>
        public void LoadSetupWizardXml()
        {
            // Destroy old instance
            if (Globals.XmlSectionManager != null)
            {
                Globals.XmlSectionManager.Dispose();
                Globals.XmlSectionManager = null;
            }

            // Create new instance / Read and populate xml sections
            Globals.XmlSectionManager = new XmlSectionManager();

            // Check correct language entry
            UpdateLanguageDropDown();

            if (!Globals.XmlSectionManager.TryReadXmlFile())
            {
                return;
            }

            // Add custom sections 
            Globals.XmlSectionManager.AddCustomArray(MySettings.SetupWizard.CustomArray);

            // Add search items
            Globals.XmlSectionManager.AddSearchArray(MySettings.SetupWizard.SearchArray);

            // Show initial section
            Globals.XmlSectionManager.ShowSection();

            // Update buttons
            Globals.XmlSectionManager.ShowButtons(butBack, butDefault, butNext);

        }
        #endregion

        /// <summary>
        /// Maps the display name to its ini name, stores it under [General] Language and then
        /// reloads the whole XML. The section text therefore appears in the new language.
        /// </summary>
        public void UpdateLanguage(string language)
        {
            string ini = null;
            Language.TryGetLanguageNameToIniName(language, out ini);
            Dorsarix.FrontEnd.Globals.RalveRixIniFile.Write("General", "Language", ini);
            Settings.SetupWizard.NeedsRefresh = true;
            LoadSetupWizardXml();
        }

        /// <summary>
        /// Public so that code outside the form can lock or unlock wizard navigation while it
        /// works.
        /// </summary>
        public void EnableButtons()
        {
            butBack.Enabled = true;
            butDefault.Enabled = true;
            butNext.Enabled = true;
        }

        public void DisableButtons()
        {
            butBack.Enabled = false;
            butDefault.Enabled = false;
            butNext.Enabled = false;
        }

        /// <summary>
        /// Maximizing and restoring do not raise ResizeEnd, so this handler covers them. It
        /// refreshes on maximize and refreshes once when the window returns from maximized to
        /// Normal.
        /// </summary>
        private void frmMain_SizeChanged(object sender, EventArgs e)
        {
            if (WindowState == FormWindowState.Maximized)
            {
                if (Globals.XmlSectionManager != null)
                {
                    Globals.XmlSectionManager.RefreshControls();
                }
                m_isMaximized = true;
                return;
            }
            if (WindowState == FormWindowState.Normal)
            {
                if (m_isMaximized == true)
                {
                    if (Globals.XmlSectionManager != null)
                    {
                        Globals.XmlSectionManager.RefreshControls();
                    }
                    m_isMaximized = false;
                }
            }
        }

        // Refresh Controls on FormResize
        private void frmMain_ResizeEnd(object sender, EventArgs e)
        {
            // Moving the window also raises ResizeEnd but not Resize, so the flag stays false and
            // a move causes no refresh.
            if (m_isResizing == true)
            {
                if (Globals.XmlSectionManager != null)
                {
                    Globals.XmlSectionManager.RefreshControls();
                }
                m_isResizing = false;
            }
        }

        private void frmMain_Resize(object sender, EventArgs e)
        {
            m_isResizing = true;
        }

        /// <summary>
        /// Every message is passed straight to the base handler, with no extra handling.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            base.WndProc(ref m);

        }
    }
}
