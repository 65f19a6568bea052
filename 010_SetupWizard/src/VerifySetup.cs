/*
 * Builds a settings-verification page inside the wizard's main panel: a rich text box that holds
 * the report, with Print and Verify buttons below it. The report's RTF is copied to
 * Globals.VerifyText on every change and loaded back when the page is built again. Verify runs a
 * BackgroundWorker behind a modal progress form. The worker walks the XML sections and sends each
 * one, by its type, to a checker that reads the INI file and tests files, folders, logos or share
 * paths. The worker writes every report line through Control.Invoke, setting the selection colour
 * first (blue for headings, red for problems) and then appending the text.
 */
using System;
using System.IO;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

using Dorsarix.Tools;
using Dorsarix.FrontEnd;

namespace SetupWizard
{
    /// <summary>
    /// Constructing an instance is what puts the page on screen: the constructor creates the
    /// controls and adds them to Globals.MainPanel, and there is no separate show method.
    /// </summary>
    public class VerifySetup : IDisposable
    {
        private bool m_disposed;

        /// <summary>
        /// Holds the whole report; the worker thread reaches it only through Invoke, while the UI
        /// thread uses it directly.
        /// </summary>
        private RichTextBox m_rtbVerify;

        private Button m_butPrint;
        private Button m_butVerify;

        /// <summary>
        /// Ends every appended report line, so each check result starts on its own line.
        /// </summary>
        private string m_newLine = Environment.NewLine;

        public VerifySetup(int top)
        {
            // The panel size is read once, so the layout below is computed only for the panel's
            // size at construction time.
            int mainPanelWidth = Globals.MainPanel.Width;
            int mainPanelHeight = Globals.MainPanel.Height;

            // The button sizes come from their captions at the wizard font size, and the text box
            // height is derived from them so the buttons fit underneath.
            Size printSize = FormControls.GetDefaultTextSize(Globals.MainForm, "Print...", Settings.SetupWizard.FontSize);
            Size verifySize = FormControls.GetDefaultTextSize(Globals.MainForm, "Verify", Settings.SetupWizard.FontSize);

            // RichTextBox for displaying settings            
            m_rtbVerify = new RichTextBox();
            // Point size scales with Settings.SetupWizard.FontSize, so a factor of 1.5 gives 15
            // pt.
            m_rtbVerify.Font = new Font("Courier", 10 * Settings.SetupWizard.FontSize, FontStyle.Regular, GraphicsUnit.Point);
            m_rtbVerify.Location = new Point(16, top);
            m_rtbVerify.Multiline = true;
            m_rtbVerify.WordWrap = false;
            m_rtbVerify.AcceptsTab = true;
            m_rtbVerify.ScrollBars = RichTextBoxScrollBars.ForcedBoth;
            // Leaves 16 px margins left and right and reserves the button row below. For example,
            // with a 600x400 panel, top 50 and a button height of 24, the height is 400-50-24-16 =
            // 310.
            m_rtbVerify.Size = new Size(mainPanelWidth - 32, mainPanelHeight - top - printSize.Height - 16);
            m_rtbVerify.SelectionFont = new Font("Courier", 10 * Settings.SetupWizard.FontSize, FontStyle.Regular);
            m_rtbVerify.SelectionColor = Color.Black;
            // The saved report is loaded before TextChanged is subscribed, so this initial load
            // does not re-save the text or move the caret.
            m_rtbVerify.Rtf = Globals.VerifyText;
            // Not anchored to the bottom, so the height stays fixed and the buttons keep their
            // computed position under the box.
            m_rtbVerify.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            m_rtbVerify.TextChanged += new System.EventHandler(rtbVerify_TextChanged);

            // button for printing current settings
            m_butPrint = new Button();
            m_butPrint.Font = new Font("Verdana", 8 * Settings.SetupWizard.FontSize, FontStyle.Regular, GraphicsUnit.Point);
            m_butPrint.FlatStyle = FlatStyle.System;
            // Places the button row 8 px under the text box; with the example above this is y =
            // 50+310+8 = 368.
            m_butPrint.Location = new Point(16, m_rtbVerify.Top + m_rtbVerify.Height + 8);
            m_butPrint.Name = "butPrint";
            m_butPrint.Size = new Size(printSize.Width, printSize.Height);
            m_butPrint.Text = "Print...";
            m_butPrint.Click += new System.EventHandler(butPrint_Click);

            // button to start verifying
            m_butVerify = new Button();
            m_butVerify.Font = new Font("Verdana", 8 * Settings.SetupWizard.FontSize, FontStyle.Regular, GraphicsUnit.Point);
            m_butVerify.FlatStyle = FlatStyle.System;
            // Starts right where the Print button ends, so the two buttons sit side by side with
            // no gap.
            m_butVerify.Location = new Point(printSize.Width + 16, m_rtbVerify.Top + m_rtbVerify.Height + 8);
            m_butVerify.Name = "butVerify";
            m_butVerify.Size = new Size(verifySize.Width, verifySize.Height);
            m_butVerify.Text = "Verify";
            m_butVerify.Click += new System.EventHandler(butVerify_Click);

            // Applies the Courier font to all text loaded from the saved RTF, overriding any fonts
            // stored in it.
            m_rtbVerify.SelectAll();
            m_rtbVerify.SelectionFont = m_rtbVerify.Font;

            Globals.MainPanel.Controls.Add(m_rtbVerify);
            Globals.MainPanel.Controls.Add(m_butPrint);
            Globals.MainPanel.Controls.Add(m_butVerify);
        }

        /// <summary>
        /// Runs on every change, including each AppendText the worker marshals. It keeps
        /// Globals.VerifyText current and keeps the view scrolled to the newest line.
        /// </summary>
        private void rtbVerify_TextChanged(object sender, EventArgs e)
        {
            Globals.VerifyText = m_rtbVerify.Rtf;

            // Collapsing the selection and moving the caret to the end makes the next
            // SelectionColor and AppendText apply to new text only, never to earlier lines.
            m_rtbVerify.SelectionLength = 0;
            m_rtbVerify.SelectionStart = m_rtbVerify.Text.Length;
            m_rtbVerify.SelectionFont = m_rtbVerify.Font;
            m_rtbVerify.ScrollToCaret();
        }

        private void butPrint_Click(object sender, EventArgs e)
        {
            PrintTextBox printTextBox = new PrintTextBox();
            // Printing happens only when SetPrinterSettings returns true; otherwise the click does
            // nothing.
            if (printTextBox.SetPrinterSettings())
            {
                // Sends the plain Text, so the report's colours are not part of the printout.
                printTextBox.Print(m_rtbVerify.Text);
            }
        }

        private void butVerify_Click(object sender, EventArgs e)
        {
            ProcessSettings(Globals.MainForm);
        }

        /// <summary>
        /// The control argument is only the owner of the modal progress dialog. The method blocks
        /// in ShowDialog until the completion handler closes the dialog.
        /// </summary>
        private void ProcessSettings(Control control)
        {
            frmProcessing frmProcessing = new frmProcessing();

            BackgroundWorker bw = new BackgroundWorker();
            bw.WorkerReportsProgress = true;

            // BackgroundWorker raises ProgressChanged on the UI thread, so the progress form can
            // be updated here without Invoke.
            bw.ProgressChanged += delegate(object sender, ProgressChangedEventArgs e)
            {
                frmProcessing.UpdateProgressBar(e.ProgressPercentage, (string)e.UserState);
            };

            // Runs on a thread-pool thread, so every text box access inside goes through Invoke.
            // Invoke is synchronous, so the lambdas see the current values of captured loop
            // variables. An exception thrown here ends the loop and reaches RunWorkerCompleted as
            // e.Error.
            bw.DoWork += delegate
            {
                // clear rtfbox
                m_rtbVerify.Invoke(new Action(() =>
                {
                    m_rtbVerify.Clear();
                }));

                // When the section list is empty the loop body never runs, and only the completion
                // line is written.
                for (int i = 0; i < Globals.XmlSectionManager.XmlSectionList.Count; i++)
                {
                    XmlSection xmlSection = Globals.XmlSectionManager.XmlSectionList[i];
                    // ReportProgress only takes 0-100 as param..					
                    bw.ReportProgress((int)((float)i / Globals.XmlSectionManager.XmlSectionList.Count * 100.00), string.Format("Verifying '{0}'...", xmlSection.Translation));
                    // Sections whose Mode is All, Basic, Custom or Search, and sections whose Name
                    // contains "?", are skipped without a heading.
                    if (xmlSection.Mode != "All" && xmlSection.Mode != "Basic" && xmlSection.Mode != "Custom" && xmlSection.Mode != "Search" && xmlSection.Name.LastIndexOf("?") == -1)
                    {
                        m_rtbVerify.Invoke(new MethodInvoker(() => { m_rtbVerify.SelectionColor = Color.Blue; }));
                        m_rtbVerify.Invoke(new Action(() => { m_rtbVerify.AppendText("Verifying " + xmlSection.Translation + "..." + m_newLine); }));

                        if (xmlSection.Type != null)
                        {
                            // Type matching ignores case. A type not listed falls through to
                            // default and each setting is checked on its own, the same as when
                            // Type is null.
                            switch (xmlSection.Type.ToLower())
                            {
                                // Emulators
                                case "emusetup":
                                    CheckEmulators(xmlSection);
                                    break;
                                case "emugroups":
                                    CheckEmulatorGroups(xmlSection);
                                    break;
                                // HTMLApps
                                case "htmlapps":
                                    CheckHTMLApps(xmlSection);
                                    break;
                                // EXTApps
                                case "extapps":
                                    CheckExternalApps(xmlSection);
                                    break;
                                // Daphne
                                case "daphne":
                                    CheckDaphne(xmlSection);
                                    break;
                                // Radio
                                case "radiostations":
                                    CheckRadioStations(xmlSection);
                                    break;
                                // NewsFeed
                                case "newsfeeds":
                                    CheckNewsFeeds(xmlSection);
                                    break;
                                // MappedDrives
                                case "mappeddrives":
                                    CheckMappedDrives(xmlSection);
                                    break;
                                default:
                                    foreach (XmlSetting s in xmlSection.XmlSettingList)
                                    {
                                        ProcessSetting(s);
                                    }
                                    break;
                            }
                        }
                        else foreach (XmlSetting s in xmlSection.XmlSettingList)
                            {
                                ProcessSetting(s);
                            }
                    }
                }
            };

            // RunWorkerCompleted is raised on the UI thread that created the worker, so the text
            // box is used directly here. An error that stopped the worker is shown in red instead
            // of "Finished!".
            bw.RunWorkerCompleted += delegate(object sender, RunWorkerCompletedEventArgs e)
            {
                // RunWorkerCompleted runs after DoWork has returned, so the worker can be disposed
                // here. Closing the dialog lets ShowDialog below return.
                bw.Dispose();
                frmProcessing.Close();

                m_rtbVerify.SelectionColor = e.Error == null ? Color.Blue : Color.Red;
                m_rtbVerify.AppendText((e.Error == null ? "Finished!" : "Verification stopped: " + e.Error.Message) + m_newLine);
            };

            // The worker is started before the dialog is shown, because ShowDialog does not return
            // until the completion handler closes it.
            bw.RunWorkerAsync();
            frmProcessing.ShowDialog(control);
            frmProcessing.Dispose();
        }
                
        /// <summary>
        /// Reads the INI value named by the setting's IniSection and IniName and checks it
        /// according to Type, ignoring case. Types other than the four cases produce no output.
        /// </summary>
        private void ProcessSetting(XmlSetting xmlSetting)
        {
            switch (xmlSetting.Type.ToLower())
            {
                case "filepath":
                    string fileName = Globals.RalveRixIniFile.Read(xmlSetting.IniSection, xmlSetting.IniName);                    
                    CheckFileExists(xmlSetting.Name, fileName);
                    break;
                case "mamefolder":
                case "folder":
                    // Mamefolder and folder get the same two checks: the folder must exist and
                    // must contain at least one file.
                    string folderPath = Globals.RalveRixIniFile.Read(xmlSetting.IniSection, xmlSetting.IniName);                    
                    CheckPathExists(xmlSetting.Name, folderPath);
                    CheckFileCount(xmlSetting.Name, folderPath, "*.*");
                    break;
                case "multifolder":
                    string multiFolderPath = Globals.RalveRixIniFile.Read(xmlSetting.IniSection, xmlSetting.IniName);
                    CheckMultiPathExists(xmlSetting.Name, multiFolderPath);
                    CheckMultiFileCount(xmlSetting.Name, multiFolderPath, "*.*");
                    break;
                case "logos":
                    string logoName = Globals.RalveRixIniFile.Read(xmlSetting.IniSection, xmlSetting.IniName);
                    CheckLogoExists(xmlSetting.Name, logoName);
                    break;
            }
        }

        /// <summary>
        /// Repeats the section's settings once for each enabled emulator slot. Slot index i maps to
        /// INI section Emulator_{i+1}, so i = 0 reads Emulator_1. FixSectionNames is given the
        /// index before each setting is processed.
        /// </summary>
        private void CheckEmulators(XmlSection xmlSection)
        {
            for (int i = 0; i < RalveRix.NumberOfEmulators; i++)
            {
                string sectionName = string.Format("Emulator_{0}", i + 1);
                IniKeyNodeList iniKeyList = null;
                Globals.RalveRixIniFile.TryGetKeyList(sectionName, out iniKeyList);
                // Disabled slots produce no heading and no checks.
                bool enable = Globals.RalveRixIniFile.Read<bool>(sectionName, "Enabled");
                string startPageName = Globals.RalveRixIniFile.Read(sectionName, "STARTPAGENAME");
                if (enable) 
                {
                    m_rtbVerify.Invoke(new MethodInvoker(() => { m_rtbVerify.SelectionColor = Color.Blue; }));
                    m_rtbVerify.Invoke(new Action(() => { m_rtbVerify.AppendText(string.Format("Verifying Emulator {0}: {1}...", i + 1, startPageName) + m_newLine); }));

                    foreach (XmlSetting xmlSetting in xmlSection.XmlSettingList)
                    {
                        RalveRix.FixSectionNames(xmlSetting, i);
                        ProcessSetting(xmlSetting);
                    }
                }
            }
        }

        /// <summary>
        /// Does the same as CheckEmulators for the EmulatorGroup_{i+1} sections, with a heading
        /// that shows only the group number.
        /// </summary>
        private void CheckEmulatorGroups(XmlSection xmlSection)
        {
            for (int i = 0; i < RalveRix.NumberOfGroups; i++)
            {
                string sectionName = string.Format("EmulatorGroup_{0}", i + 1);
                IniKeyNodeList iniKeyList = null;
                Globals.RalveRixIniFile.TryGetKeyList(sectionName, out iniKeyList);
                bool enable = Globals.RalveRixIniFile.Read<bool>(sectionName, "Enabled");
                if (enable) 
                {
                    m_rtbVerify.Invoke(new MethodInvoker(() => { m_rtbVerify.SelectionColor = Color.Blue; }));
                    m_rtbVerify.Invoke(new Action(() => { m_rtbVerify.AppendText(string.Format("Verifying Emulator Group {0}...", i + 1) + m_newLine); }));

                    foreach (XmlSetting xmlSetting in xmlSection.XmlSettingList)
                    {
                        RalveRix.FixSectionNames(xmlSetting, i);
                        ProcessSetting(xmlSetting);
                    }
                }
            }
        }

        /// <summary>
        /// Checks six fixed slots, read from keys Enabled_1 to Enabled_6 in the HTMLApplications
        /// INI section. Only enabled slots are reported, each under a heading with its Name_n
        /// value.
        /// </summary>
        private void CheckHTMLApps(XmlSection xmlSection)
        {
            for (int i = 0; i < 6; i++)
            {
                if (Globals.RalveRixIniFile.Read<bool>("HTMLApplications", "Enabled_" + (i + 1)))
                {                    
                    string name = Globals.RalveRixIniFile.Read("HTMLApplications", "Name_" + (i + 1));

                    m_rtbVerify.Invoke(new MethodInvoker(() => { m_rtbVerify.SelectionColor = Color.Blue; }));
                    m_rtbVerify.Invoke(new Action(() => { m_rtbVerify.AppendText(string.Format("Verifying HTML Application {0}: {1}...", i + 1, name) + m_newLine); }));

                    foreach (XmlSetting xmlSetting in xmlSection.XmlSettingList)
                    {
                        RalveRix.FixSectionNames(xmlSetting, i);
                        ProcessSetting(xmlSetting);
                    }
                }
            }
        }

        private void CheckDaphne(XmlSection xmlSection)
        {
            foreach (XmlSetting xmlSetting in xmlSection.XmlSettingList)
            {
                ProcessSetting(xmlSetting);
            }
        }

        /// <summary>
        /// Follows the same pattern as CheckHTMLApps, over 50 slots in the ExternalApplications INI
        /// section.
        /// </summary>
        private void CheckExternalApps(XmlSection xmlSection)
        {
            for (int i = 0; i < 50; i++)
            {
                if (Globals.RalveRixIniFile.Read<bool>("ExternalApplications", "Enabled_" + (i + 1)))
                {
                    string name = Globals.RalveRixIniFile.Read("ExternalApplications", "Name_" + (i + 1));

                    m_rtbVerify.Invoke(new MethodInvoker(() => { m_rtbVerify.SelectionColor = Color.Blue; }));
                    m_rtbVerify.Invoke(new Action(() => { m_rtbVerify.AppendText(string.Format("Verifying External Application {0}: {1}...", i + 1, name) + m_newLine); }));

                    foreach (XmlSetting xmlSetting in xmlSection.XmlSettingList)
                    {
                        RalveRix.FixSectionNames(xmlSetting, i);
                        ProcessSetting(xmlSetting);                        
                    }
                }
            }
        }

        private void CheckRadioStations(XmlSection xmlSection)
        {
        }

        private void CheckNewsFeeds(XmlSection xmlSection)
        {
        }

        /// <summary>
        /// Checks the eight sections MappedDrives_1 to MappedDrives_8. A slot whose UncPath is null
        /// or empty is skipped with no heading.
        /// </summary>
        private void CheckMappedDrives(XmlSection xmlSection)
        {
            for (int i = 0; i < 8; i++)
            {
                string unc = Globals.RalveRixIniFile.Read(string.Format("MappedDrives_{0}", i + 1), "UncPath");
                if (!string.IsNullOrEmpty(unc))
                {
                    m_rtbVerify.Invoke(new MethodInvoker(() => { m_rtbVerify.SelectionColor = Color.Blue; }));
                    m_rtbVerify.Invoke(new Action(() => { m_rtbVerify.AppendText(string.Format("Verifying Mapped Drive {0}...", i + 1) + m_newLine); }));

                    // IsUnc is true for a share path such as \\server\share and false for a drive
                    // path such as C:\games; a path that is not absolute, such as games, is not
                    // valid either.
                    Uri uncSharePath;
                    if (!Uri.TryCreate(unc, UriKind.Absolute, out uncSharePath) || !uncSharePath.IsUnc)
                    {
                        m_rtbVerify.Invoke(new MethodInvoker(() => { m_rtbVerify.SelectionColor = Color.Red; }));
                        m_rtbVerify.Invoke(new Action(() => { m_rtbVerify.AppendText(string.Format("         {0} is not valid.", unc) + m_newLine); }));
                    }
                }
            }
        }

        /// <summary>
        /// A null or empty logo name is reported as a problem rather than skipped, unlike the
        /// empty-path cases in the file and folder checks.
        /// </summary>
        private void CheckLogoExists(string name, string logoName)
        {
            if (string.IsNullOrEmpty(logoName))
            {
                m_rtbVerify.Invoke(new MethodInvoker(() => { m_rtbVerify.SelectionColor = Color.Red; }));
                m_rtbVerify.Invoke(new Action(() => { m_rtbVerify.AppendText(string.Format("         {0}: no logo specified.", name) + m_newLine); }));                
                return;
            }

            string[] logoList = RalveRix.GetLogoArray();

            bool found = false;
            for (int i = 0; i < logoList.Length; i++)
            {
                // Compares only the bare file names, ignoring case, directory and extension. For
                // example, "C:\logos\Mame.PNG" matches "mame.jpg" because both reduce to "mame".
                if (Path.GetFileNameWithoutExtension(logoList[i].ToLower()) == Path.GetFileNameWithoutExtension(logoName.ToLower()))
                {
                    found = true;
                    break;
                }
            }

            if (!found)
            {
                m_rtbVerify.Invoke(new MethodInvoker(() => { m_rtbVerify.SelectionColor = Color.Red; }));
                m_rtbVerify.Invoke(new Action(() => { m_rtbVerify.AppendText(string.Format("         {0}: \"{1}\" does not exist.", name, logoName) + m_newLine); }));
            }
        }

        /// <summary>
        /// Returns true when the string has a directory part. For example, "C:\a\b.exe" yields
        /// "b.exe" as its file name, which differs from the input, while "b.exe" alone returns
        /// false.
        /// </summary>
        private bool ContainsPath(string path)
        {
            if (Path.GetFileName(path) != path) return true;
            return false;
        }

        /// <summary>
        /// An empty path is skipped silently; otherwise the path is passed through FixFileName
        /// before counting. A null or empty pattern defaults to "*.*". A count of zero writes a red
        /// line that shows the pattern and the adjusted path.
        /// </summary>
        private void CheckFileCount(string name, string path, string searchPattern)
        {
            if (string.IsNullOrEmpty(path)) return;

            path = RalveRix.FixFileName(path);

            if (string.IsNullOrEmpty(searchPattern)) searchPattern = "*.*";
            if (FileIO.GetFileCount(path, searchPattern, true) == 0)
            {
                m_rtbVerify.Invoke(new MethodInvoker(() => { m_rtbVerify.SelectionColor = Color.Red; }));
                m_rtbVerify.Invoke(new Action(() => { m_rtbVerify.AppendText(string.Format("         {0} ({1}): No files found in \"{2}\".", name, searchPattern, path) + m_newLine); }));                
            }
        }

        /// <summary>
        /// Tests the path as given, without FixFileName, unlike CheckFileExists and CheckFileCount.
        /// </summary>
        private void CheckPathExists(string name, string path)
        {            
            if (string.IsNullOrEmpty(path)) return;

            if (!Directory.Exists(path))
            {
                m_rtbVerify.Invoke(new MethodInvoker(() => { m_rtbVerify.SelectionColor = Color.Red; }));
                m_rtbVerify.Invoke(new Action(() => { m_rtbVerify.AppendText(string.Format("         {0}: \"{1}\" does not exist.", name, path) + m_newLine); }));                
            }
        }

        /// <summary>
        /// A null or empty value means nothing is configured and produces no output. The reported
        /// path is the one after FixFileName.
        /// </summary>
        private void CheckFileExists(string name, string path)
        {
            if (string.IsNullOrEmpty(path)) return;

            path = RalveRix.FixFileName(path);

            if (!File.Exists(path))
            {
                m_rtbVerify.Invoke(new MethodInvoker(() => { m_rtbVerify.SelectionColor = Color.Red; }));
                m_rtbVerify.Invoke(new Action(() => { m_rtbVerify.AppendText(string.Format("         {0}: \"{1}\" does not exist.", name, path) + m_newLine); }));                
            }
        }

        /// <summary>
        /// FixFileName is applied to the whole semicolon-separated string before it is split. Empty
        /// parts, as in "a;;b" or a trailing ";", reach CheckPathExists as empty strings and are
        /// skipped silently.
        /// </summary>
        private void CheckMultiPathExists(string name, string path)
        {            
            if (string.IsNullOrEmpty(path)) return;

            path = RalveRix.FixFileName(path);

            if (path.IndexOf(";") == -1)
            {
                CheckPathExists(name, path);
                return;
            }
            string[] pathList = path.Split(';');
            foreach (string s in pathList)
            {          
                CheckPathExists(name, s);
            }
        }

        /// <summary>
        /// Unlike CheckMultiPathExists, the whole string is not adjusted here. Each part is
        /// adjusted separately inside CheckFileCount.
        /// </summary>
        private void CheckMultiFileCount(string name, string path, string wildcard)
        {            
            if (string.IsNullOrEmpty(path)) return;

            if (path.IndexOf(";") == -1)
            {
                CheckFileCount(name, path, wildcard);
                return;
            }
            string[] pathList = path.Split(';');
            foreach (string s in pathList)
            {
                CheckFileCount(name, s, wildcard);
            }
        }

        /// <summary>
        /// Splits the wildcard list instead of the path: "*.zip;*.7z" becomes two counts on the
        /// same path. A null or empty wildcard goes straight to CheckFileCount, which then uses
        /// "*.*".
        /// </summary>
        private void CheckFileCountMultiWildcard(string name, string path, string wildcard)
        {
            if (string.IsNullOrEmpty(path)) return;

            if (string.IsNullOrEmpty(wildcard) || wildcard.IndexOf(";") == -1)
            {
                CheckFileCount(name, path, wildcard);
                return;
            }
            string[] wildcardList = wildcard.Split(';');
            foreach (string s in wildcardList)
            {                
                CheckFileCount(name, path, s);
            }
        }

        // Implement IDisposable.
		// Do not make this method virtual.
		// A derived class should not be able to override this method.
		public void Dispose()
		{
			Dispose(true);
			// This object will be cleaned up by the Dispose method.
			// Therefore, you should call GC.SupressFinalize to
			// take this object off the finalization queue 
			// and prevent finalization code for this object
			// from executing a second time.
			GC.SuppressFinalize(this);
		}

		// Dispose(bool disposing) executes in two distinct scenarios.
		// If disposing equals true, the method has been called directly
		// or indirectly by a user's code. Managed and unmanaged resources
		// can be disposed.
		// If disposing equals false, the method has been called by the 
		// runtime from inside the finalizer and you should not reference 
		// other objects. Only unmanaged resources can be disposed.
		private void Dispose(bool disposing)
		{
			// Check to see if Dispose has already been called.
			if(!this.m_disposed)
			{
			}			
			// Only the flag changes here. The text box and buttons remain in
			// Globals.MainPanel.Controls after this call.
			m_disposed = true;
		}

        /// <summary>
        /// These delegate types are nested in the class, so inside it the name Func refers to them
        /// rather than to System.Func.
        /// </summary>
        private delegate void Func();
        private delegate T Func<T>();
    }
}
