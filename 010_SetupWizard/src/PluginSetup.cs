/*
 * Builds a checkbox list of the installed plugins on the shared main panel. It restores each row's
 * enabled state from numbered Plugin_N sections of the ini file and writes those states back when
 * disposed. The constructor loads repository data, fills one row per installed node, then reads
 * the config, so the rows exist before their names are matched. Each row's Tag holds its RepoNode,
 * which the config readers and writers and the Configure button use to reach the node's file name
 * and category. Header clicks swap in a new sorter, and Configure loads the selected plugin's
 * assembly and calls its Configure method.
 */
namespace SetupWizard
{
    using Dorsarix.FrontEnd;
    using Dorsarix.Tools;
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Windows.Forms;

    public class PluginSetup
    {
        private bool m_disposed;
        /// <summary>
        /// Installed plugin nodes in the order returned by the repository API; AddControls pairs
        /// row i of the column values with entry i of this list.
        /// </summary>
        private List<RepoNode> m_repoList;
        private Dictionary<string, RepoNode> m_repoDictionary;
        private ListView m_pluginList;
        private Button m_configureButton;

        public PluginSetup(int top)
        {
            // One string array per row; the first cell stays empty because the Enabled column is
            // shown by the row's checkbox, not by text.
            List<string[]> columns = new List<string[]>();

            m_repoDictionary = new Dictionary<string, RepoNode>();
            GXRepoAPI.ReadRepoDictionary();
            GXRepoAPI.GetRepositoryList();

            m_repoList = GXRepoAPI.GetInstalledList("Plugins");
            foreach (RepoNode node in m_repoList)
            {
                columns.Add(new string[] { "", node.Name, node.OldVersion, node.Author, node.Category, node.Description });
            }

            AddControls(new string[] { "Enabled", "Name", "Version", "Author", "Category", "Description" }, columns.ToArray(), top, false);

            // Must run after AddControls, since it sets Checked on the rows that method created.
            ReadConfig();
        }

        ~PluginSetup()
        {
        }

        /// <summary>
        /// columnValues must have no more entries than m_repoList, because each row takes its Tag
        /// from the node at the same index.
        /// </summary>
        private void AddControls(string[] columnNames, string[][] columnValues, int top, bool showConfigureButton)
        {
            ColumnHeader[] headers = new ColumnHeader[columnNames.Length];
            for (int i = 0; i < headers.Length; i++)
            {
                headers[i] = new ColumnHeader();
                headers[i].Text = columnNames[i];
                // A width of -2 makes WinForms size each column to its header text, with the last
                // column filling the remaining width.
                headers[i].Width = -2;
            }

            int width = Globals.MainPanel.Width;
            int height = Globals.MainPanel.Height;
            Size buttonSize = FormControls.GetDefaultTextSize(Dorsarix.FrontEnd.Globals.MainForm, "Configure", Settings.SetupWizard.FontSize);

            m_pluginList = new ListView();
            m_pluginList.SuspendLayout();
            m_pluginList.Columns.AddRange(headers);
            m_pluginList.Font = new Font("Verdana", 8f * Settings.SetupWizard.FontSize, FontStyle.Regular, GraphicsUnit.Point);
            m_pluginList.Activation = ItemActivation.OneClick;
            m_pluginList.AutoArrange = false;
            m_pluginList.CheckBoxes = true;
            m_pluginList.FullRowSelect = true;
            m_pluginList.GridLines = true;
            m_pluginList.HeaderStyle = ColumnHeaderStyle.Clickable;
            m_pluginList.HideSelection = false;
            m_pluginList.Location = new Point(8, top + 16);
            m_pluginList.MultiSelect = false;
            m_pluginList.Name = "PluginList";
            m_pluginList.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            // Leaves two button heights plus margins below the list: with a 600 by 400 panel, top
            // 40 and a 24-pixel button, the list sits at y 56, is 583 wide and 400 - 40 - 24 - 24
            // - 8 = 304 high.
            m_pluginList.Size = new Size(width - 2 - 15, height - top - buttonSize.Height - buttonSize.Height - 8);
            m_pluginList.View = View.Details;
            m_pluginList.ColumnClick += new ColumnClickEventHandler(pluginList_ColumnClick);

            List<ListViewItem> items = new List<ListViewItem>();
            for (int i = 0; i < columnValues.Length; i++)
            {
                RepoNode node = m_repoList[i];
                ListViewItem item = new ListViewItem(columnValues[i], -1);
                item.Tag = node;
                items.Add(item);
            }
            // All rows go in with one AddRange while layout is suspended, so the list lays out
            // once rather than once per row.
            m_pluginList.Items.AddRange(items.ToArray());

            m_pluginList.ResumeLayout();

            // Set after the rows are added; assigning a sorter makes the list sort itself, here
            // given column index 1, the Name column.
            m_pluginList.ListViewItemSorter = new ListViewItemComparer(1);

            m_configureButton = new Button();
            m_configureButton.SuspendLayout();
            m_configureButton.Font = new Font("Verdana", 8f * Settings.SetupWizard.FontSize, FontStyle.Regular, GraphicsUnit.Point);
            m_configureButton.FlatStyle = FlatStyle.System;
            // Right-aligned 8 pixels from the panel edge and 8 pixels below the list; in the
            // example above its top lands at 56 + 304 + 8 = 368.
            m_configureButton.Location = new Point(width - buttonSize.Width - 8, m_pluginList.Top + m_pluginList.Height + 8);
            m_configureButton.Name = "ConfigureButton";
            m_configureButton.Size = new Size(buttonSize.Width, buttonSize.Height);
            m_configureButton.TabIndex = 4;
            m_configureButton.Text = "Configure";
            m_configureButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            m_configureButton.Click += new EventHandler(configureButton_Click);
            m_configureButton.ResumeLayout();

            Globals.MainPanel.Controls.Add(m_pluginList);
            Globals.MainPanel.Controls.Add(m_configureButton);
        }

        /// <summary>
        /// Reads sections Plugin_1 to Plugin_20; a section whose Name is present sets Checked on
        /// every row whose node file name equals it exactly, case-sensitively. Rows with no
        /// matching section keep the default unchecked state.
        /// </summary>
        private void ReadConfig()
        {
            for (int i = 0; i < 20; i++)
            {
                string section = string.Format("Plugin_{0}", i + 1);
                string name = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(section, "Name");
                if (name != null)
                {
                    bool enabled = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read<bool>(section, "Enabled");
                    for (int j = 0; j < m_pluginList.Items.Count; j++)
                    {
                        ListViewItem item = m_pluginList.Items[j];
                        RepoNode node = (RepoNode)item.Tag;
                        if (name.Equals(node.FileName))
                        {
                            item.Checked = enabled;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Overwrites Enabled and Name with null in all twenty Plugin_N sections before WriteConfig
        /// renumbers them, so a section that is not rewritten does not keep earlier values.
        /// </summary>
        private void ClearConfig()
        {
            for (int i = 0; i < 20; i++)
            {
                string section = string.Format("Plugin_{0}", i + 1);
                Dorsarix.FrontEnd.Globals.RalveRixIniFile.Write(section, "Enabled", (string)null);
                Dorsarix.FrontEnd.Globals.RalveRixIniFile.Write(section, "Name", (string)null);
            }
        }

        /// <summary>
        /// Writes one section per row in current display order, so after a column sort the Plugin_N
        /// numbering follows that sort. ReadConfig matches by file name, so the numbering does not
        /// change which row gets which state.
        /// </summary>
        private void WriteConfig()
        {
            ClearConfig();
            for (int i = 0; i < m_pluginList.Items.Count; i++)
            {
                ListViewItem item = m_pluginList.Items[i];
                bool enabled = item.Checked;
                RepoNode node = (RepoNode)item.Tag;
                string section = string.Format("Plugin_{0}", i + 1);
                Dorsarix.FrontEnd.Globals.RalveRixIniFile.Write<bool>(section, "Enabled", enabled);
                Dorsarix.FrontEnd.Globals.RalveRixIniFile.Write(section, "Name", node.FileName);
            }
        }

        /// <summary>
        /// Does nothing without a selection; MultiSelect is off, so SelectedItems[0] is the only
        /// selected row.
        /// </summary>
        private void configureButton_Click(object sender, EventArgs e)
        {
            if (m_pluginList.SelectedIndices.Count == 0) return;

            ListViewItem item = m_pluginList.SelectedItems[0];
            RepoNode node = (RepoNode)item.Tag;

            // Only the Plugins category acts; AddOns, Scripts and any other category leave the
            // click with no effect.
            switch (node.Category)
            {
                case "Plugins":
                    Extension extension = null;
                    string assembly = System.IO.Path.Combine(Settings.Folders.Plugins, node.FileName);
                    // The assembly path is the plugins folder joined with the node's file name;
                    // Configure is invoked only when TryLoad reports success, and the extension is
                    // disposed right after.
                    if (Extension.TryLoad("RalveRix.Plugin", assembly, ref extension))
                    {
                        extension.InvokeMethod("Configure");
                        extension.Dispose();
                    }
                    break;

                case "AddOns":
                    break;

                case "Scripts":
                    break;
            }
        }
        private void pluginList_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            // Each header click replaces the sorter with one for the clicked column index, which
            // re-sorts the rows.
            m_pluginList.ListViewItemSorter = new ListViewItemComparer(e.Column);
        }

        /// <summary>
        /// Dispose is the only caller of WriteConfig, so the check states reach the ini file only
        /// when it is called.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing)
        {
            // The flag makes repeated Dispose calls write the config just once.
            if (m_disposed) return;

            WriteConfig();
            m_disposed = true;
        }
    }
}
