/*
 * Builds a wizard page on the shared main panel that lists downloadable repository entries in a
 * checkbox list, lets the user pick some, and downloads them through a modal download dialog. One
 * constructor turns system profiles into rows and repository nodes and adds a default-folder
 * picker, while the other takes prepared rows and nodes. Both lay out their controls through
 * AddControls, which fills the list from GetFileList by pairing each row with the repository node
 * at the same index. DownloadSelected turns checked rows into download jobs by category, and the
 * dialog's events uncheck finished rows and run post-processing. Listeners learn of folder changes
 * through OnDownloadFolder and of finished runs through OnDownloadComplete.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

using Dorsarix.DVD;
using Dorsarix.FrontEnd;
using Dorsarix.Tools;

namespace SetupWizard
{
    /// <summary>
    /// Creates no window of its own: every control it builds is added to Globals.MainPanel, and
    /// disposing releases only the download helper field.
    /// </summary>
    public class DownloadControl : IDisposable
    {
        private bool disposed = false;
        private ListView m_lvwFileList;
        private Button m_butClearAll;
        private Button m_butSelectAll;
        private Button m_butDownload;
        private DownloadFile m_downloadFile;
        private string m_destinationFolder;
        /// <summary>
        /// Set only by the profile-based constructor; the other constructor leaves it null, and it
        /// is passed unchanged to OnDownloadComplete.
        /// </summary>
        private List<SystemProfile> m_systemProfileList;
        /// <summary>
        /// Parallel to the rows of m_columnValues: GetFileList reads entry i for row i, so this
        /// list must hold at least as many entries as there are rows.
        /// </summary>
        private List<RepoNode> m_repoList;
        private Dictionary<string,RepoNode> m_repoDictionary;
        private EventHandler Button_EventHandler;
        private EventHandler TextBox_EventHandler;
        private Label m_lblPath;
        private TextBox m_txtPath;
        private Button m_btnPath;
        /// <summary>
        /// One flag per row, in the same order as m_repoList; DownloadSelected refills it with the
        /// entries that were checked when the download started.
        /// </summary>
        private bool[] m_checkList;
        /// <summary>
        /// Kept so that GetFileList can rebuild the rows on Refresh without the caller passing them
        /// again.
        /// </summary>
        private string[][] m_columnValues;

        public delegate void DownloadCompleteDelegate(List<SystemProfile> systemProfileList, bool[] checkList);
        public delegate void DownloadFolderDelegate(string destinationFolder);
        /// <summary>
        /// Raised after the download dialog closes, with the profile list and the flags from
        /// m_checkList; not raised when nothing was queued or a login check failed.
        /// </summary>
        public DownloadCompleteDelegate OnDownloadComplete;
        /// <summary>
        /// Raised with the new folder whenever it changes by browsing or typing; typing raises it
        /// on each edit, so listeners also see partial paths.
        /// </summary>
        public DownloadFolderDelegate OnDownloadFolder;

        public DownloadControl(int top, List<SystemProfile> systemProfileList, string destinationFolder)
        {
            List<string[]> lst = new List<string[]>();
            m_repoList = new List<RepoNode>();
            m_systemProfileList = systemProfileList;
            m_repoDictionary = new Dictionary<string, RepoNode>();
            Button_EventHandler = new EventHandler(Button_Click);
            TextBox_EventHandler = new EventHandler(TextBox_TextChanged);
            m_destinationFolder = destinationFolder;
            int width = Globals.MainPanel.Width;
            Size sizeMedium = FormControls.GetDefaultTextSize(Dorsarix.FrontEnd.Globals.MainForm, 'X', 24, Settings.SetupWizard.FontSize);
            Size sizeSmall = FormControls.GetDefaultTextSize(Dorsarix.FrontEnd.Globals.MainForm, "...", Settings.SetupWizard.FontSize);

            // The path label, text box and browse button exist only on pages built from profiles;
            // the text box sits between the label and the button, its width being the panel width
            // less both of their widths and 24 pixels of gaps.
            m_lblPath = FormControls.AddLabel("Default Emulator Path", "Default Emulator Path:", "Specify the default folder to download the emulators to.",
                2, 8, top + 7, sizeMedium.Width, 16, MySettings.SetupWizard.TextColor, ContentAlignment.TopRight, Settings.SetupWizard.FontSize, FontStyle.Regular, true);
            m_txtPath = FormControls.AddTextBox(null, TextBox_EventHandler, "Default Emulator Path", destinationFolder, "Destination Folder", 3, sizeMedium.Width + 8, top + 2, width - sizeMedium.Width - sizeSmall.Width - 24, 20, Settings.SetupWizard.FontSize, false, false, false, false);
            m_btnPath = FormControls.AddButton(null, Button_EventHandler, "Default Emulator Path", "...", "Browse Folder", 4, width - sizeSmall.Width - 8, top, sizeSmall.Width, sizeSmall.Height, Settings.SetupWizard.FontSize);

            // Each profile yields one row and one repository node at the same index, which
            // GetFileList relies on to pair them.
            foreach (SystemProfile systemProfile in systemProfileList)
            {
                if (MySettings.Options.WizardType == WizardType.RalveRixEvo)  // get latest profiles
                {
                    // The empty first value fills the Select column, where the list draws its
                    // checkbox.
                    lst.Add(new string[] { "", systemProfile.Platform, systemProfile.Category, systemProfile.Emulator, systemProfile.Version, systemProfile.Rating, systemProfile.RequiredFiles, systemProfile.Website, systemProfile.Info });
                }
                else  // use legacy profiles
                {
                    // On this branch every profile must be a LegacySystemProfile, or the cast
                    // throws.
                    lst.Add(new string[] { "", ((LegacySystemProfile)systemProfile).System, systemProfile.Category, systemProfile.Emulator, systemProfile.Version, systemProfile.Rating, systemProfile.RequiredFiles, systemProfile.Website, systemProfile.Info });
                }
                // The category is fixed to "Emulators" for every profile; for a non-legacy profile
                // the conditional cast yields null and Path.GetFileName returns null for null, so
                // no working-path name is passed.
                RepoNode repoNode = new RepoNode(systemProfile.DownloadId, systemProfile.Name, null, Path.GetFileName((systemProfile as LegacySystemProfile)?.WorkingPath), systemProfile.Version, null, "Emulators", null);
                m_repoList.Add(repoNode);
            }
            // The list starts below the path label, offset by the label's height.
            AddControls(new string[] { "Select", "Platform", "Category", "Emulator", "Version", "Rating", "Required Files", "Website", "Info" }, lst.ToArray(), top + m_lblPath.Height, "Download", false);
            // One flag per profile row built above.
            m_checkList = new bool[lst.Count];
            GXRepoAPI.ReadRepoDictionary();
        }

        /// <summary>
        /// For callers that supply ready-made columns, rows and repository nodes; no folder picker
        /// is created and no profile list is kept.
        /// </summary>
        public DownloadControl(string[] columnNames, string[][] columnValues, List<RepoNode> repoList, string destinationFolder, int top, string buttonText, bool showConfigureButton)
        {
            m_repoDictionary = new Dictionary<string, RepoNode>();
            m_destinationFolder = destinationFolder;
            m_repoList = repoList;
            AddControls(columnNames, columnValues, top, buttonText, showConfigureButton);
            m_checkList = new bool[columnValues.Length];
            GXRepoAPI.ReadRepoDictionary();
        }

        /// <summary>
        /// Lays out the page inside Globals.MainPanel from the panel's current size; when the
        /// repository list is empty it shows only a message and returns before creating the list or
        /// any button.
        /// </summary>
        private void AddControls(string[] columnNames, string[][] columnValues, int top, string buttonText, bool showConfigureButton)
        {
            m_columnValues = columnValues;
            int width, height;
            width = Globals.MainPanel.Width;
            height = Globals.MainPanel.Height;

            // The message uses the button text in lower case, e.g. "Download" gives "No downloads
            // available!".
            string text = string.Format("No {0}s available!", buttonText.ToLower());
            Size sizeSmall = FormControls.GetDefaultTextSize(Dorsarix.FrontEnd.Globals.MainForm, "Select All", Settings.SetupWizard.FontSize);
            Size sizeClearAll = FormControls.GetDefaultTextSize(Dorsarix.FrontEnd.Globals.MainForm, "Clear All", Settings.SetupWizard.FontSize);
            Size sizeMedium = FormControls.GetDefaultTextSize(Dorsarix.FrontEnd.Globals.MainForm, buttonText, Settings.SetupWizard.FontSize);
            Size sizeLarge = FormControls.GetDefaultTextSize(Dorsarix.FrontEnd.Globals.MainForm, text, Settings.SetupWizard.FontSize);

            // The early return leaves m_lvwFileList null, which Refresh checks for.
            if (m_repoList.Count == 0)
            {
                Label noDownloadsLabel = new Label();
                noDownloadsLabel.SuspendLayout();
                noDownloadsLabel.Font = new Font("Verdana", 8f * Settings.SetupWizard.FontSize, FontStyle.Regular, GraphicsUnit.Point);
                noDownloadsLabel.ForeColor = MySettings.SetupWizard.TextColor;
                noDownloadsLabel.Location = new Point(8, top + 16);
                noDownloadsLabel.Name = "NoDownloadsLabel";
                noDownloadsLabel.Size = new Size(width - 17, sizeLarge.Height);
                noDownloadsLabel.Text = text;
                noDownloadsLabel.TextAlign = ContentAlignment.TopLeft;
                noDownloadsLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Left);
                noDownloadsLabel.ResumeLayout();
                Globals.MainPanel.Controls.Add(noDownloadsLabel);
                return;
            }
            else
            {
                // Create FileList object control
                ColumnHeader[] newColumnHeaderList = new ColumnHeader[columnNames.Length];
                for (int index = 0; index < newColumnHeaderList.Length; index++)
                {
                    newColumnHeaderList[index] = new ColumnHeader();
                    newColumnHeaderList[index].Text = columnNames[index];
                    newColumnHeaderList[index].Width = -2; // specify that column width fit the column heading
                }

                this.m_lvwFileList = new ListView();
                this.m_lvwFileList.SuspendLayout();
                this.m_lvwFileList.Columns.AddRange(newColumnHeaderList);
                this.m_lvwFileList.Font = new Font("Verdana", 8f * Settings.SetupWizard.FontSize, FontStyle.Regular, GraphicsUnit.Point);
                this.m_lvwFileList.Activation = ItemActivation.OneClick;
                this.m_lvwFileList.AutoArrange = false;
                this.m_lvwFileList.CheckBoxes = true;
                this.m_lvwFileList.FullRowSelect = true;
                this.m_lvwFileList.GridLines = true;
                this.m_lvwFileList.HeaderStyle = ColumnHeaderStyle.Clickable;
                this.m_lvwFileList.HideSelection = false;
                this.m_lvwFileList.Location = new Point(8, top + 16);
                this.m_lvwFileList.MultiSelect = false;
                this.m_lvwFileList.Name = "lvwFileList";
                this.m_lvwFileList.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
                // The height leaves room under the list for the button row: panel height minus the
                // top offset, twice the button text height and an 8-pixel margin.
                this.m_lvwFileList.Size = new Size(width - 17, height - top - sizeMedium.Height - sizeMedium.Height - 8);
                this.m_lvwFileList.View = View.Details;
                this.m_lvwFileList.ColumnClick += new ColumnClickEventHandler(this.fileList_ColumnClick);
                this.m_lvwFileList.ResumeLayout();

                // Rows are filled before the sorter is set, and setting the sorter sorts them by
                // the second column at once.
                GetFileList();
                m_lvwFileList.ListViewItemSorter = new ListViewItemComparer(1);
                
                this.m_butSelectAll = new Button();
                this.m_butSelectAll.Font = new Font("Verdana", 8f * Settings.SetupWizard.FontSize, FontStyle.Regular, GraphicsUnit.Point);
                this.m_butSelectAll.FlatStyle = FlatStyle.System;
                // The button row sits 8 pixels below the list, with Select All and Clear All on
                // the left and the action button at the right edge.
                this.m_butSelectAll.Location = new Point(16, m_lvwFileList.Top + m_lvwFileList.Height + 8);
                this.m_butSelectAll.Name = "butSelectAll";
                this.m_butSelectAll.Size = new Size(sizeSmall.Width, sizeSmall.Height);
                this.m_butSelectAll.Text = "Select All";
                this.m_butSelectAll.Click += new EventHandler(this.butSelectAll_Click);

                this.m_butClearAll = new Button();
                this.m_butClearAll.Font = new Font("Verdana", 8f * Settings.SetupWizard.FontSize, FontStyle.Regular, GraphicsUnit.Point);
                this.m_butClearAll.FlatStyle = FlatStyle.System;
                this.m_butClearAll.Location = new Point(16 + m_butSelectAll.Width + 8, m_lvwFileList.Top + m_lvwFileList.Height + 8);
                this.m_butClearAll.Name = "butClearAll";
                this.m_butClearAll.Size = new Size(sizeClearAll.Width, sizeClearAll.Height);
                this.m_butClearAll.Text = "Clear All";
                this.m_butClearAll.Click += new EventHandler(this.butClearAll_Click);

                // Create the butDownload button
                this.m_butDownload = new Button();
                this.m_butDownload.SuspendLayout();
                this.m_butDownload.Font = new Font("Verdana", 8f * Settings.SetupWizard.FontSize, FontStyle.Regular, GraphicsUnit.Point);
                this.m_butDownload.FlatStyle = FlatStyle.System;
                // Anchored top-right so it stays at the right edge when the panel widens; its text
                // and size come from the caller's button text.
                this.m_butDownload.Location = new Point(width - sizeMedium.Width - 8, m_lvwFileList.Top + m_lvwFileList.Height + 8);
                this.m_butDownload.Name = "butButton";
                this.m_butDownload.Size = new Size(sizeMedium.Width, sizeMedium.Height);
                this.m_butDownload.TabIndex = 4;
                this.m_butDownload.Text = buttonText;
                this.m_butDownload.Anchor = (AnchorStyles.Top | AnchorStyles.Right);
                this.m_butDownload.Click += new EventHandler(this.butDownload_Click);
                this.m_butDownload.ResumeLayout();
            }
            // Also adds the picker controls, which are null on pages built without them.
            Globals.MainPanel.Controls.Add(m_lblPath);
            Globals.MainPanel.Controls.Add(m_txtPath);
            Globals.MainPanel.Controls.Add(m_btnPath);
            Globals.MainPanel.Controls.Add(this.m_lvwFileList);
            Globals.MainPanel.Controls.Add(this.m_butClearAll);
            Globals.MainPanel.Controls.Add(this.m_butSelectAll);
            Globals.MainPanel.Controls.Add(this.m_butDownload);
        }

        /// <summary>
        /// Rebuilds the list rows: each row of m_columnValues is paired with m_repoList at the same
        /// index, and only rows whose repository download is found and turned into a download file
        /// node are shown, so the list can hold fewer items than m_checkList has flags.
        /// </summary>
        private void GetFileList()
        {
            m_lvwFileList.SuspendLayout();

            List<ListViewItem> lvwItemList = new List<ListViewItem>();
            for (int i = 0; i < m_columnValues.Length; i++)
            {
                RepoNode repoNode = m_repoList[i];
                RepoDownloadNode repoDownloadNode = null;
                DownloadFileNode fileNode = null;
                ListViewItem lvi = new ListViewItem(m_columnValues[i], -1);
                bool wasFound = false;
                if (GXRepoAPI.TryGetRepoDownload(repoNode, out repoDownloadNode, out wasFound) && GXRepoAPI.TryCreateDownloadFileNode(repoDownloadNode, out fileNode))
                {
                    // Links the objects both ways: the row's Tag holds the clone made after the
                    // repository download node's Tag was set to the file node, and the file node's
                    // Tag points back at the row so download events can find it.
                    fileNode.Folder = repoNode.Folder;
                    repoDownloadNode.Tag = fileNode;
                    lvi.Tag = repoDownloadNode.Clone();
                    fileNode.Tag = lvi;
                    lvwItemList.Add(lvi);
                }
            }
            // Replacing all items drops every check mark, since the new items start unchecked.
            m_lvwFileList.Items.Clear();
            m_lvwFileList.Items.AddRange(lvwItemList.ToArray());
            m_lvwFileList.ResumeLayout();
        }

        /// <summary>
        /// Changes only the check marks, not m_checkList, which is refilled when a download starts.
        /// </summary>
        void butClearAll_Click(object sender, EventArgs e)
        {
            for (int i = 0; i < m_lvwFileList.Items.Count; i++)
            {
                m_lvwFileList.Items[i].Checked = false;
            }
        }

        void butSelectAll_Click(object sender, EventArgs e)
        {
            for (int i = 0; i < m_lvwFileList.Items.Count; i++)
            {
                m_lvwFileList.Items[i].Checked = true;
            }
        }

        private void butDownload_Click(object sender, EventArgs e)
        {
            DownloadSelected(m_lvwFileList);
        }

        /// <summary>
        /// Browse handler: cancelling the folder dialog leaves the folder, the text box and the
        /// listeners untouched; otherwise the new folder is stored, shown and announced.
        /// </summary>
        void Button_Click(object sender, EventArgs e)
        {
            string value;
            if (!FileIO.TrySelectFolder(Dorsarix.FrontEnd.Globals.MainForm, m_destinationFolder, out value))
            {
                return;
            }
            m_destinationFolder = value;
            m_txtPath.Text = m_destinationFolder;
            if (OnDownloadFolder != null)
            {
                OnDownloadFolder(m_destinationFolder);
            }
        }

        void TextBox_TextChanged(object sender, EventArgs e)
        {
            m_destinationFolder = ((TextBox)sender).Text;
            if (OnDownloadFolder != null)
            {
                OnDownloadFolder(m_destinationFolder);
            }
        }

        /// <summary>
        /// Returns the text after the last '/'; with no '/' LastIndexOf gives -1, so the whole
        /// string comes back, e.g. "a/b/c.zip" gives "c.zip" and "c.zip" stays "c.zip".
        /// </summary>
        private string GetFileNameFromURL(string url)
        {
            return url.Substring(url.LastIndexOf("/") + 1);
        }

        /// <summary>
        /// Logs every dialog status message except the exact text "Idle.", in red for errors and
        /// lime otherwise.
        /// </summary>
        private void OnDownloadStatusChanged(object sender, DownloadStatusChangedEventArgs e)
        {
            if (e.Message.Equals("Idle."))
            {
                return;
            }
            LogFile.WriteLine(e.Message, e.IsError ? Color.Red : Color.Lime);
        }

        /// <summary>
        /// Unchecks the row whose file arrived; a node whose Tag is missing or is not a list item
        /// is ignored.
        /// </summary>
        private void OnFileDownloadSucceeded(object sender, DownloadFileNode fileNode)
        {
            if (fileNode.Tag == null)
            {
                return;
            }
            if (!(fileNode.Tag is ListViewItem))
            {
                return;
            }
            ListViewItem lvi = (ListViewItem)fileNode.Tag;
            lvi.Checked = false;
        }

        private void OnFileDownloadFailed(object sender, DownloadFileNode fileNode)
        {
        }

        private void OnFileDownloadStopped(object sender, DownloadFileNode fileNode)
        {
        }

        private void OnPostProcessSucceeded(object sender, DownloadFileNode fileNode)
        {
            // Post processing has been completed
            frmDownload dialog = (frmDownload)sender;
            // Finds the repository download node either through the row held in the file node's
            // Tag or directly from that Tag, then hands both to the repository post-processing; a
            // Tag of any other type passes a null repository node.
            RepoDownloadNode repoDownloadNode = null;
            if (fileNode.Tag == null)
            {
                return;
            }
            if (fileNode.Tag is ListViewItem)
            {
                ListViewItem listViewItem = (ListViewItem)fileNode.Tag;
                repoDownloadNode = (RepoDownloadNode)listViewItem.Tag;
            }
            else if (fileNode.Tag is RepoDownloadNode)
            {
                repoDownloadNode = (RepoDownloadNode)fileNode.Tag;
            }
            GXRepoAPI.PostProcessRepoFile(fileNode, repoDownloadNode);
        }

        private void OnPostProcessFailed(object sender, DownloadFileNode fileNode)
        {
        }

        /// <summary>
        /// Turns checked rows into download jobs, shows the modal download dialog, then raises
        /// OnDownloadComplete; files are first downloaded to the system temp folder, and where they
        /// are extracted depends on their category.
        /// </summary>
        private void DownloadSelected(ListView listView)
        {
            List<DownloadFileNode> downloadFileNodeList = new List<DownloadFileNode>();
            string destinationFolder = FileIO.GetTempFolder();
            // A randomly named folder under temp is the extraction target for plugins and themes;
            // if that name already exists it is emptied first.
            string workingFolder = Path.Combine(destinationFolder, FileIO.GetRandomFolderName());
            if (Directory.Exists(workingFolder))
            {
                FileIO.DeleteAll(workingFolder);
            }
            // The rows are unchecked as their files arrive, so the checked ones are kept, by their
            // place in the repository list, for OnDownloadComplete.
            Array.Clear(m_checkList, 0, m_checkList.Length);
            foreach(ListViewItem lvi in listView.CheckedItems)
            {
                RepoDownloadNode repoDownloadNode = (RepoDownloadNode)lvi.Tag;
                for (int i = 0; i < m_checkList.Length; i++)
                {
                    // Flags every repository entry that has the row's Id, so duplicate Ids are all
                    // marked; e.g. Ids [7, 9, 7] and a checked row with Id 7 give [true, false,
                    // true].
                    m_checkList[i] |= m_repoList[i].Id == repoDownloadNode.Id;
                }
                // Update the values that are specific to a file type
                DownloadFileNode fileNode = (DownloadFileNode)repoDownloadNode.Tag;
                // Each listed category needs a login check; a failed check returns from the whole
                // method, so nothing is downloaded and OnDownloadComplete is not raised, although
                // m_checkList has already been partly filled.
                switch (fileNode.Category)
                {
                    case "Plugins":
                        if (!GXRepoAPI.TryCheckLogin())
                        {
                            return;
                        }
                        fileNode.DestinationFolder = destinationFolder;
                        fileNode.ExtractionFolder = workingFolder;
                        break;
                    case "AddOns":
                        if (!GXRepoAPI.TryCheckLogin())
                        {
                            return;
                        }
                        break;
                    case "Scripts":
                        if (!GXRepoAPI.TryCheckLogin())
                        {
                            return;
                        }
                        break;
                    case "Themes":
                        if (!GXRepoAPI.TryCheckLogin())
                        {
                            return;
                        }
                        fileNode.DestinationFolder = destinationFolder;
                        fileNode.ExtractionFolder = workingFolder;
                        break;
                    case "Emulators":
                        if (!GXRepoAPI.TryCheckLogin(false))
                        {
                            return;
                        }
                        // Emulators download to temp and extract into the chosen folder joined
                        // with the folder copied from the repository node, e.g. "D:\Emu" and "X"
                        // give "D:\Emu\X".
                        fileNode.DestinationFolder = destinationFolder;
                        fileNode.ExtractionFolder = Path.Combine(m_destinationFolder, fileNode.Folder);

                        DownloadFileNode databaseFileNode = null;
                        // When a matching database file exists it is queued ahead of the emulator;
                        // when none exists, break skips only that step and the emulator is still
                        // queued after the switch.
                        if (!GXRepoAPI.TryGetDatabaseDownloadFileNode(repoDownloadNode.Id, Settings.Folders.SystemProfiles, out databaseFileNode))
                        {
                            break;
                        }
                        downloadFileNodeList.Add(databaseFileNode);
                        break;
                    case "Databases":
                        if (!GXRepoAPI.TryCheckLogin(false))
                        {
                            return;
                        }
                        // Databases extract into the configured emulator-data folder and keep
                        // their node's download folder unless post-processing overrides it below.
                        fileNode.ExtractionFolder = Settings.Folders.EmulatorData;
                        break;
                    default:
                        break;
                }
                // Any file that needs post-processing downloads to temp whatever its category,
                // which also covers AddOns, Scripts and Databases that set no destination above.
                if (fileNode.NeedsPostProcessing)
                {
                    fileNode.DestinationFolder = destinationFolder;
                }
                downloadFileNodeList.Add(fileNode);
            }
            // Nothing queued means no dialog and no OnDownloadComplete.
            if (downloadFileNodeList.Count == 0)
            {
                return;
            }
            // ShowDialog blocks until the dialog closes, so OnDownloadComplete is raised only
            // after it is gone; the using block disposes the form.
            using (frmDownload frmDownloads = new frmDownload(downloadFileNodeList, true, true))
            {
                // Set status changed event handler
                frmDownloads.DownloadStatusChanged += new EventHandler<DownloadStatusChangedEventArgs>(OnDownloadStatusChanged);
                frmDownloads.FileDownloadSucceeded += new frmDownload.FileEventHandler(OnFileDownloadSucceeded);
                frmDownloads.FileDownloadFailed += new frmDownload.FileEventHandler(OnFileDownloadFailed);
                frmDownloads.FileDownloadStopped += new frmDownload.FileEventHandler(OnFileDownloadStopped);
                frmDownloads.PostProcessSucceeded += new frmDownload.FileEventHandler(OnPostProcessSucceeded);
                frmDownloads.PostProcessFailed += new frmDownload.FileEventHandler(OnPostProcessFailed);
                frmDownloads.ShowDialog(Dorsarix.FrontEnd.Globals.MainForm);
            }
            if (OnDownloadComplete != null)
            {
                OnDownloadComplete(m_systemProfileList, m_checkList);
            }
        }

        /// <summary>
        /// Setting a new sorter re-sorts the list at once by the clicked column.
        /// </summary>
        private void fileList_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            // Set the ListViewItemSorter property to a new ListViewItemComparer object.
            m_lvwFileList.ListViewItemSorter = new ListViewItemComparer(e.Column);
        }

        /// <summary>
        /// Rebuilds the rows from the repository, which clears all check marks. A page built with
        /// no entries has no list to rebuild.
        /// </summary>
        public void Refresh()
        {
            if (m_lvwFileList != null)
            {
                GetFileList();
            }
        }

        public void Dispose()
        {
            // Releases the download helper and tells the runtime not to finalize this object.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing)
        {
            // Only the download helper is released, and only on an explicit Dispose; the flag is
            // set on every call, so a second call releases nothing.
            if (!disposed)
            {
                if (disposing && m_downloadFile != null)
                {
                    m_downloadFile.Dispose();
                }
            }
            disposed = true;
        }
    }
}
