/*
 * Builds a two-list editor on the shared main panel: installed profiles with checkboxes on the
 * left, profiles that can be added on the right, and a column of buttons between them.
 * MySettings.Options.WizardType picks the mode. In Evo mode each profile is an XML file in a
 * directory, and the controls are built only after system icons are generated. Otherwise each
 * profile is an Emulator_N section of the shared RalveRix ini, which moving, sorting and clearing
 * rewrite on a BackgroundWorker behind a modal progress form. Whenever emulator numbers change,
 * ReplaceSystemProfile renumbers references in the database, the custom menu and every
 * EmulatorGroup_N list.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using Dorsarix.FrontEnd;
using Dorsarix.Tools;
using ListView = System.Windows.Forms.ListView;

namespace SetupWizard
{
    /// <summary>
    /// Places its controls on Globals.MainPanel and keeps the loaded profile lists so that row i of
    /// a list view matches item i of its list. Dispose releases the custom menu and icon bitmaps.
    /// </summary>
    public class SystemProfileSelection : IDisposable
    {
        private bool m_disposed;
        /// <summary>
        /// Created in CreateControls, so it is null until the controls exist; in Evo mode that is
        /// after icon generation.
        /// </summary>
        private Database m_dataBase;
        private CustomMenu m_customMenu;
        /// <summary>
        /// Source is the right-hand list of profiles to add, single-select and without checkboxes.
        /// </summary>
        private ListView m_lvwSourceSystemProfiles = new ListView();
        /// <summary>
        /// Destination is the left-hand, multi-select, checkable list of installed profiles. In
        /// classic mode row i stands for section Emulator_{i+1}.
        /// </summary>
        private ListView m_lvwDestSystemProfiles = new ListView();
        private Button m_butAdd = new Button();
        private Button m_butUp = new Button();
        private Button m_butDown = new Button();
        private Button m_butClear = new Button();
        private Button m_butSort = new Button();
        private Button m_butExport = new Button();
        private Button m_butGenerate = new Button();

        /// <summary>
        /// Depends on isMAME: the user's separate profile folder when set, the shared profile
        /// folder otherwise.
        /// </summary>
        private string m_sourceSystemProfileDirectory;
        private string m_destSystemProfileDirectory;
        /// <summary>
        /// Reloaded by GetSourceSystemProfileList; AddSystemProfile indexes it by the selected
        /// source row.
        /// </summary>
        private List<SystemProfile> m_sourceSystemProfileList;
        /// <summary>
        /// Filled only in Evo mode. ItemCheck and ClearSystemProfile index it by destination row.
        /// </summary>
        private List<SystemProfile> m_destSystemProfileList;
        /// <summary>
        /// Chosen in the sort dialog and read by the sort worker.
        /// </summary>
        private SystemProfileSortType m_systemProfileSortType;
        private ImageList m_systemImageList;
        private List<Bitmap> m_systemBitmapList;
        /// <summary>
        /// Maps an icon file name without extension to its position in m_systemBitmapList. Both
        /// lists are filled in the same order, so that position is also the image index.
        /// </summary>
        private Dictionary<string, int> m_systemBitmapDictionary;

        /// <summary>
        /// Static, so every instance shares one ToolTip.
        /// </summary>
        private static ToolTip ControlToolTip = new ToolTip();
        /// <summary>
        /// Delegates for Control.Invoke, which runs list updates from worker threads on the UI
        /// thread.
        /// </summary>
        private delegate void Func();
        private delegate T Func<T>();

        /// <summary>
        /// Kept so the deferred Evo build can call CreateControls later with the same arguments.
        /// </summary>
        private int m_top;
        private bool m_isMAME;
        /// <summary>
        /// In classic mode the controls are built at once. In Evo mode nothing is placed on the
        /// panel until OnGenerateSystemImagesRunWorkerCompleted runs.
        /// </summary>
        public SystemProfileSelection(int top, bool isMAME)
        {
            m_top = top;
            m_isMAME = isMAME;
            m_sourceSystemProfileDirectory = isMAME ? Settings.Folders.AppData.Users.Default.DataFiles.MAMESystemProfiles : Settings.Folders.SystemProfiles;
            m_destSystemProfileDirectory = Settings.Folders.AppData.Users.Default.DataFiles.SystemProfiles;
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
            {
                Main_GenerateSystemImages.GenerateSystemImages(OnGenerateSystemImagesRunWorkerCompleted);
            }
            else
            {
                CreateControls(top, isMAME);
            }
        }
        /// <summary>
        /// Lays both lists out side by side with buttons between them. Each list is width/2 - 36
        /// wide and the buttons sit at width/2 - 20, 40 px wide. For a panel 800 px wide, the
        /// destination list spans 8 to 372, the buttons 380 to 420 and the source list 428 to 792.
        /// Both lists are height - top - 8 tall.
        /// </summary>
        private void CreateControls(int top, bool isMAME)
        {
            // Leaves a 16 px gap below the caller's top.
            top += 16;
            int width = Globals.MainPanel.Width;
            int height = Globals.MainPanel.Height;
            // Button images are read by name from this assembly's SetupWizard.SetupWizard
            // resources.
            System.Resources.ResourceManager rm = new System.Resources.ResourceManager("SetupWizard.SetupWizard", this.GetType().Assembly);

            m_dataBase = new Database(@"Data Source=" + Settings.Files.DataMdb + @";Pooling=true;FailIfMissing=true", @"Data");
            m_customMenu = new CustomMenu();           

            // 
            // m_lvwDestSystemProfiles
            // 
            string[] colTextArray = new string[] { "Enabled", "Name", "Platform", "Category", "Emulator", "Version", "Rating", "Required Files", "Website", "Info" };
            // A ColumnHeader width of -2 makes WinForms size the column to fit its header text and
            // content.
            ColumnHeader[] colHeaderArray = new ColumnHeader[colTextArray.Length];
            for (int i = 0; i < colHeaderArray.Length; i++)
            {
                colHeaderArray[i] = new ColumnHeader();
                colHeaderArray[i].Text = colTextArray[i];
                colHeaderArray[i].Width = -2;
            }

            // Layout stays suspended while columns and rows are filled, and resumes after
            // GetDestSystemProfileList.
            m_lvwDestSystemProfiles.SuspendLayout();
            m_lvwDestSystemProfiles.Columns.AddRange(colHeaderArray);
            // The base size of 8 pt is scaled by the user's FontSize, so a factor of 1.25 gives 10
            // pt.
            m_lvwDestSystemProfiles.Font = new System.Drawing.Font("Verdana", 8F * Settings.SetupWizard.FontSize, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
            m_lvwDestSystemProfiles.Activation = System.Windows.Forms.ItemActivation.Standard;
            m_lvwDestSystemProfiles.AutoArrange = false;
            m_lvwDestSystemProfiles.CheckBoxes = true;
            m_lvwDestSystemProfiles.FullRowSelect = true;
            m_lvwDestSystemProfiles.GridLines = true;
            m_lvwDestSystemProfiles.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            m_lvwDestSystemProfiles.HideSelection = false;
            m_lvwDestSystemProfiles.Location = new System.Drawing.Point(8, top);
            m_lvwDestSystemProfiles.MultiSelect = true;
            m_lvwDestSystemProfiles.Name = "lvwInstalledSystemProfiles";
            m_lvwDestSystemProfiles.Size = new System.Drawing.Size((width / 2) - 36, height - top - 8);
            m_lvwDestSystemProfiles.View = System.Windows.Forms.View.Details;
            // Records the selected row in MySettings.SetupWizard.EmulatorIndex so the next build
            // can select it again.
            m_lvwDestSystemProfiles.SelectedIndexChanged += new EventHandler(lvwDestSystemProfiles_SelectedIndexChanged);

            // Add Dest ImageList
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
            {
                // In Evo mode CreateControls runs only after CreateSystemImageList, so the image
                // list already exists at this point.
                m_lvwDestSystemProfiles.SmallImageList = m_systemImageList;
            }

            // 
            // m_lvwDestSystemProfiles items
            // 
            GetDestSystemProfileList();
            m_lvwDestSystemProfiles.ResumeLayout();

            // A saved index past the last row selects nothing. For example, 12 when Evo finds only
            // 5 profiles. Select() focuses the list so the restored selection shows.
            if (MySettings.SetupWizard.EmulatorIndex < m_lvwDestSystemProfiles.Items.Count)
            {
                // Focus Item
                m_lvwDestSystemProfiles.Items[MySettings.SetupWizard.EmulatorIndex].Selected = true;
                m_lvwDestSystemProfiles.Select();
            }

            // 
            // m_lvwSourceSystemProfiles
            // 
            colTextArray = new string[] { "Name", "Platform", "Category", "Emulator", "Version", "Rating", "Required Files", "Website", "Info" };
            colHeaderArray = new ColumnHeader[colTextArray.Length];
            for (int i = 0; i < colHeaderArray.Length; i++)
            {
                colHeaderArray[i] = new ColumnHeader();
                colHeaderArray[i].Text = colTextArray[i];
                colHeaderArray[i].Width = -2;
            }

            m_lvwSourceSystemProfiles.SuspendLayout();
            m_lvwSourceSystemProfiles.Columns.AddRange(colHeaderArray);
            m_lvwSourceSystemProfiles.Font = new System.Drawing.Font("Verdana", 8F * Settings.SetupWizard.FontSize, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
            m_lvwSourceSystemProfiles.Activation = System.Windows.Forms.ItemActivation.Standard;
            m_lvwSourceSystemProfiles.AutoArrange = false;
            // The source list is single-select because AddSystemProfile only takes
            // SelectedItems[0].
            m_lvwSourceSystemProfiles.CheckBoxes = false;
            m_lvwSourceSystemProfiles.FullRowSelect = true;
            m_lvwSourceSystemProfiles.GridLines = true;
            m_lvwSourceSystemProfiles.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            m_lvwSourceSystemProfiles.HideSelection = false;
            m_lvwSourceSystemProfiles.Location = new System.Drawing.Point((width / 2) + 28, top);
            m_lvwSourceSystemProfiles.MultiSelect = false;
            m_lvwSourceSystemProfiles.Name = "lvwSystemProfiles";
            m_lvwSourceSystemProfiles.Size = new System.Drawing.Size((width / 2) - 36, height - top - 8);
            m_lvwSourceSystemProfiles.View = System.Windows.Forms.View.Details;

            // Add Source ImageList
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
            {
                m_lvwSourceSystemProfiles.SmallImageList = m_systemImageList;
            }

            // 
            // m_lvwSourceSystemProfiles items
            // 
            GetSourceSystemProfileList();
            m_lvwSourceSystemProfiles.ResumeLayout();

            //
            // butAdd
            //
            m_butAdd.SuspendLayout();
            m_butAdd.BackgroundImage = (System.Drawing.Image)(rm.GetObject("add"));
            // Buttons are stacked 40 px apart around the list's vertical middle, from -120 (Add)
            // down to +120 (Generate).
            m_butAdd.Location = new System.Drawing.Point((width / 2) - 20, top + (m_lvwDestSystemProfiles.Height / 2) - 120);
            m_butAdd.Name = "butAdd";
            m_butAdd.Size = new System.Drawing.Size(40, 40);
            m_butAdd.TabIndex = 0;
            m_butAdd.UseVisualStyleBackColor = true;
            m_butAdd.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            m_butAdd.Click += new EventHandler(butAdd_Click);
            m_butAdd.ResumeLayout();
            ControlToolTip.SetToolTip(m_butAdd, @"Add Emulator");

            //
            // butUp
            //
            m_butUp.SuspendLayout();
            m_butUp.BackgroundImage = (System.Drawing.Image)(rm.GetObject("up"));
            m_butUp.Location = new System.Drawing.Point((width / 2) - 20, top + (m_lvwDestSystemProfiles.Height / 2) - 80);
            m_butUp.Name = "butUp";
            m_butUp.Size = new System.Drawing.Size(40, 40);
            m_butUp.TabIndex = 0;
            m_butUp.UseVisualStyleBackColor = true;
            m_butUp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            m_butUp.Click += new EventHandler(butUp_Click);
            m_butUp.ResumeLayout();
            ControlToolTip.SetToolTip(m_butUp, @"Move Emulator(s) Up");

            //
            // butDown
            //
            m_butDown.SuspendLayout();
            m_butDown.BackgroundImage = (System.Drawing.Image)(rm.GetObject("down"));
            m_butDown.Location = new System.Drawing.Point((width / 2) - 20, top + (m_lvwDestSystemProfiles.Height / 2) - 40);
            m_butDown.Name = "butDown";
            m_butDown.Size = new System.Drawing.Size(40, 40);
            m_butDown.TabIndex = 0;
            m_butDown.UseVisualStyleBackColor = true;
            m_butDown.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            m_butDown.Click += new EventHandler(butDown_Click);
            m_butDown.ResumeLayout();
            ControlToolTip.SetToolTip(m_butDown, @"Move Emulator(s) Down");

            //
            // butClear
            //
            m_butClear.SuspendLayout();
            m_butClear.BackgroundImage = (System.Drawing.Image)(rm.GetObject("clear"));
            m_butClear.Location = new System.Drawing.Point((width / 2) - 20, top + (m_lvwDestSystemProfiles.Height / 2));
            m_butClear.Name = "butClear";
            m_butClear.Size = new System.Drawing.Size(40, 40);
            m_butClear.TabIndex = 0;
            m_butClear.UseVisualStyleBackColor = true;
            m_butClear.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            m_butClear.Click += new EventHandler(butClear_Click);
            m_butClear.ResumeLayout();
            ControlToolTip.SetToolTip(m_butClear, @"Clear Emulator(s)");

            //
            // butSort
            //
            m_butSort.SuspendLayout();
            m_butSort.BackgroundImage = (System.Drawing.Image)(rm.GetObject("sort"));
            m_butSort.Location = new System.Drawing.Point((width / 2) - 20, top + (m_lvwDestSystemProfiles.Height / 2) + 40);
            m_butSort.Name = "butSort";
            m_butSort.Size = new System.Drawing.Size(40, 40);
            m_butSort.TabIndex = 0;
            m_butSort.UseVisualStyleBackColor = true;
            m_butSort.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            m_butSort.Click += new EventHandler(butSort_Click);
            m_butSort.ResumeLayout();
            ControlToolTip.SetToolTip(m_butSort, @"Sort Emulator(s)");

            //
            // butExport
            //
            m_butExport.SuspendLayout();
            m_butExport.BackgroundImage = (System.Drawing.Image)(rm.GetObject("export"));
            m_butExport.Location = new System.Drawing.Point((width / 2) - 20, top + (m_lvwDestSystemProfiles.Height / 2) + 80);
            m_butExport.Name = "butExport";
            m_butExport.Size = new System.Drawing.Size(40, 40);
            m_butExport.TabIndex = 0;
            m_butExport.UseVisualStyleBackColor = true;
            m_butExport.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            m_butExport.Click += new EventHandler(butExport_Click);
            m_butExport.ResumeLayout();
            ControlToolTip.SetToolTip(m_butExport, @"Export Emulator(s)");

            //
            // butGenerate                    
            //
            m_butGenerate.SuspendLayout();                     
            m_butGenerate.BackgroundImage = (System.Drawing.Image)(rm.GetObject("refresh"));                     
            m_butGenerate.Location = new System.Drawing.Point((width / 2) - 20, top + (m_lvwDestSystemProfiles.Height / 2) + 120);                     
            m_butGenerate.Name = "butGenerate";                     
            m_butGenerate.Size = new System.Drawing.Size(40, 40);                     
            m_butGenerate.TabIndex = 0;                     
            m_butGenerate.UseVisualStyleBackColor = true; 
            m_butGenerate.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch; 
            m_butGenerate.Click += new EventHandler(butGenerate_Click);                     
            // The generate button is only visible when the isMAME flag is set, the case whose
            // source folder it fills.
            m_butGenerate.Visible = isMAME;
            m_butGenerate.ResumeLayout();
            ControlToolTip.SetToolTip(m_butGenerate, @"Generate MAME Profiles");

            Globals.MainPanel.Controls.Add(m_lvwDestSystemProfiles);
            Globals.MainPanel.Controls.Add(m_lvwSourceSystemProfiles);
            Globals.MainPanel.Controls.Add(m_butAdd);
            Globals.MainPanel.Controls.Add(m_butUp);
            Globals.MainPanel.Controls.Add(m_butDown);
            Globals.MainPanel.Controls.Add(m_butClear);
            Globals.MainPanel.Controls.Add(m_butSort);
            Globals.MainPanel.Controls.Add(m_butExport);
            Globals.MainPanel.Controls.Add(m_butGenerate);

            // These four actions return at once in Evo mode, so their buttons are hidden there.
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
            {
                m_butUp.Visible = false;
                m_butDown.Visible = false;
                m_butSort.Visible = false;
                m_butExport.Visible = false;
            }

            // Attached last, after GetDestSystemProfileList has set Checked on every row, so the
            // first fill writes nothing back. Later row refreshes still raise ItemCheck, but they
            // write back the value just read.
            m_lvwDestSystemProfiles.ItemCheck += new ItemCheckEventHandler(lvwDestSystemProfiles_ItemCheck);
        }

        /// <summary>
        /// Order matters: the bitmaps must exist before the image list copies them, and both must
        /// exist before CreateControls assigns SmallImageList and looks icons up in
        /// m_systemBitmapDictionary.
        /// </summary>
        private void OnGenerateSystemImagesRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            CreateSystemBitmapList();
            CreateSystemImageList();
            CreateControls(m_top, m_isMAME);
        }
        /// <summary>
        /// Rebuilds the icon set from the cached theme's system icons. If the folder is missing,
        /// the list and dictionary stay empty and every row gets image index -1. Image.FromFile
        /// keeps each file open until its bitmap is disposed.
        /// </summary>
        private void CreateSystemBitmapList()
        {
            DestroySystemBitmapList();
            m_systemBitmapList = new List<Bitmap>();
            m_systemBitmapDictionary = new Dictionary<string, int>();
            string directory = PathTools.GetPath(@"[PATH_CACHE_THEMES_CURRENT_SYSTEMS_ICONS]");
            if (!Directory.Exists(directory)) return;
            string[] fileArray = Directory.GetFiles(directory, @"*.png");
            for (int i = 0; i < fileArray.Length; i++)
            {
                string file = fileArray[i];
                string fileName = Path.GetFileNameWithoutExtension(file);
                Bitmap bitmap = (Bitmap)Image.FromFile(file);
                m_systemBitmapList.Add(bitmap);
                m_systemBitmapDictionary.Add(fileName, i);
            }
        }
        /// <summary>
        /// Disposes each bitmap before clearing the list. It does nothing before the first build.
        /// </summary>
        private void DestroySystemBitmapList()
        {
            if (m_systemBitmapList == null) return;
            foreach (Bitmap bitmap in m_systemBitmapList)
            {
                bitmap.Dispose();
            }
            m_systemBitmapList.Clear();
        }
        /// <summary>
        /// Disposes any earlier list, then makes a 32-bit list sized 14 px times FontSize: 14x14 at
        /// 1.0, 21x21 at 1.5. The ImageList scales each bitmap to that size.
        /// </summary>
        private void CreateSystemImageList()
        {
            if (m_systemImageList != null)
            {
                m_systemImageList.Dispose();
                m_systemImageList = null;
            }
            m_systemImageList = new ImageList();
            m_systemImageList.ColorDepth = ColorDepth.Depth32Bit;
            m_systemImageList.ImageSize = new Size((int)(Dorsarix.FrontEnd.Settings.SetupWizard.FontSize * 14f), (int)(Dorsarix.FrontEnd.Settings.SetupWizard.FontSize * 14f));
            m_systemImageList.Images.AddRange(m_systemBitmapList.ToArray());
        }
        #region Get/Update Methods
        /// <summary>
        /// Evo mode makes one row per profile file. Classic mode always makes
        /// RalveRix.NumberOfEmulators rows, one per emulator slot, filled or not. Rows are added
        /// blank and then filled one by one by UpdateDestSystemProfile.
        /// </summary>
        private void GetDestSystemProfileList()
        {
            ListViewItem[] itemArray = null;
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
            {
                m_destSystemProfileList = SystemProfileManager.GetSystemProfileList(m_destSystemProfileDirectory);
                itemArray = new ListViewItem[m_destSystemProfileList.Count];
            }
            else
            {
                itemArray = new ListViewItem[RalveRix.NumberOfEmulators]; 
            }
            m_lvwDestSystemProfiles.Items.Clear();
            for (int i = 0; i < itemArray.Length; i++)
            {
                int imageIndex = -1;
                if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
                {
                    // The icon is the first variable name under ICONS_SYSTEMS that has a cached
                    // icon file; without a match it stays -1, which means no image.
                    string[] variableArray = m_destSystemProfileList[i].GetVariableNameArray(@"ICONS_SYSTEMS");
                    foreach (string variable in variableArray)
                    {
                        int index = -1;
                        if (m_systemBitmapDictionary.TryGetValue(variable, out index))
                        {
                            imageIndex = index;
                            break;
                        }
                    }
                }
                itemArray[i] = new ListViewItem(string.Empty, imageIndex);
            }
            m_lvwDestSystemProfiles.Items.AddRange(itemArray);            
            for (int i = 0; i < itemArray.Length; i++)
            {
                UpdateDestSystemProfile(i);
            }
        }
        /// <summary>
        /// Fills one destination row. In Evo mode it takes the loaded profile, or a blank profile
        /// when the index is past the list. In classic mode it reads each field from that row's ini
        /// section. Checked mirrors Enabled, and the row text, shown in the Enabled column, is the
        /// 1-based slot number in classic mode, so row 4 shows "5". In Evo mode that text is empty.
        /// </summary>
        private void UpdateDestSystemProfile(int emuIndex)
        {
            SystemProfile systemProfile = new SystemProfile();
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
            {
                if (emuIndex < m_destSystemProfileList.Count)
                {
                    systemProfile = m_destSystemProfileList[emuIndex];
                }
            }
            else
            {
                string emuSection = SystemProfileManager.GetSystemProfileSection(emuIndex);

                // Evo fields come from the loaded profile; classic fields are read fresh from the
                // ini on each refresh.
                systemProfile.Enabled = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read<bool>(emuSection, @"Enabled");
                systemProfile.Name = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuSection, @"StartPageName");
                string system = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuSection, @"System");
                systemProfile.Platform = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuSection, @"Platform");
                systemProfile.Category = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuSection, @"Category");
                systemProfile.Emulator = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuSection, @"Emulator");
                systemProfile.Version = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuSection, @"Version");
                systemProfile.Rating = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuSection, @"Rating");
                systemProfile.RequiredFiles = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuSection, @"RequiredFiles");
                systemProfile.Website = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuSection, @"Website");
                systemProfile.Info = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuSection, @"Info");

                // Set Platform to System for Classic Wizard
                if (systemProfile.Platform == null) systemProfile.Platform = system;
            }
            m_lvwDestSystemProfiles.Items[emuIndex].Checked = systemProfile.Enabled;
            m_lvwDestSystemProfiles.Items[emuIndex].SubItems.Clear();
            m_lvwDestSystemProfiles.Items[emuIndex].SubItems.AddRange(new string[] {
                systemProfile.Name,                
                systemProfile.Platform,
                systemProfile.Category,
                systemProfile.Emulator,
                systemProfile.Version,
                systemProfile.Rating,
                systemProfile.RequiredFiles,
                systemProfile.Website,
                systemProfile.Info
            });
            m_lvwDestSystemProfiles.Items[emuIndex].Text = MySettings.Options.WizardType == WizardType.RalveRixEvo ? "" : (emuIndex+1).ToString();                   
        }
        /// <summary>
        /// Refresh after an add. Evo mode reloads the whole list because the number of profile
        /// files can change. Classic mode refreshes only the selected row, so it needs a selection,
        /// which AddSystemProfile checks. Columns are then re-fitted to the new text.
        /// </summary>
        private void UpdateDestSystemProfile()
        {
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
            {
                GetDestSystemProfileList();
            }
            else
            {
                int emuIndex = m_lvwDestSystemProfiles.SelectedItems[0].Index;
                UpdateDestSystemProfile(emuIndex);
            }
            for (int i = 0; i < m_lvwDestSystemProfiles.Columns.Count; i++)
            {
                m_lvwDestSystemProfiles.Columns[i].Width = -2;
            }
        }
        /// <summary>
        /// Reloads the source profiles from their directory and replaces every row. Rows are in
        /// list order, which AddSystemProfile relies on. Also called after profile generation
        /// finishes.
        /// </summary>
        private void GetSourceSystemProfileList()
        {
            m_sourceSystemProfileList = SystemProfileManager.GetSystemProfileList(m_sourceSystemProfileDirectory);
            m_lvwSourceSystemProfiles.Items.Clear();
            ListViewItem[] itemArray = new ListViewItem[m_sourceSystemProfileList.Count];
            for (int i = 0; i < m_sourceSystemProfileList.Count; i++)
            {
                SystemProfile systemProfile = m_sourceSystemProfileList[i];
                int imageIndex = -1;
                if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
                {
                    string[] variableArray = m_sourceSystemProfileList[i].GetVariableNameArray(@"ICONS_SYSTEMS");
                    foreach (string variable in variableArray)
                    {
                        int index = -1;
                        if (m_systemBitmapDictionary.TryGetValue(variable, out index))
                        {
                            imageIndex = index;
                            break;
                        }
                    }
                }
                itemArray[i] = new ListViewItem(new string[] {
                    systemProfile.Name,    
                    systemProfile.Platform,
                    systemProfile.Category,
                    systemProfile.Emulator,
                    systemProfile.Version,
                    systemProfile.Rating,
                    systemProfile.RequiredFiles,
                    systemProfile.Website,
                    systemProfile.Info 
                }, imageIndex);
            }
            m_lvwSourceSystemProfiles.Items.AddRange(itemArray);            
            for (int i = 0; i < m_lvwSourceSystemProfiles.Columns.Count; i++)
            {
                m_lvwSourceSystemProfiles.Columns[i].Width = -2;
            }
        }
        #endregion
        #region Clear Methods
        /// <summary>
        /// Deletes every key in the given section. When the key list cannot be read, nothing is
        /// deleted.
        /// </summary>
        private void ClearDestSystemProfile(string emuSection)
        {
            List<string> keyList = null;
            if (Dorsarix.FrontEnd.Globals.RalveRixIniFile.TryGetKeyList(emuSection, ref keyList))
            {
                foreach (string key in keyList)
                {
                    Dorsarix.FrontEnd.Globals.RalveRixIniFile.TryDeleteKey(emuSection, key);
                }
            }
        }
        /// <summary>
        /// Same as the overload above, for the section of the first selected destination row, so a
        /// selection is required.
        /// </summary>
        private void ClearDestSystemProfile()
        {
            List<string> keyList = null;
            string emuSection = GetDestEmuSection();
            if (Dorsarix.FrontEnd.Globals.RalveRixIniFile.TryGetKeyList(emuSection, ref keyList))
            {
                foreach (string key in keyList)
                {
                    Dorsarix.FrontEnd.Globals.RalveRixIniFile.TryDeleteKey(emuSection, key);
                }
            }
        }
        #endregion
        #region Helper Methods
        /// <summary>
        /// Throws if no destination row is selected, so callers must check the selection first.
        /// </summary>
        private string GetDestEmuSection()
        {
            int emuIndex = m_lvwDestSystemProfiles.SelectedItems[0].Index;
            return SystemProfileManager.GetSystemProfileSection(emuIndex);
        }
        /// <summary>
        /// The source file is the selected row's text (its Name column) plus ".ini" in the source
        /// directory. A row named Foo gives "&lt;source dir&gt;\Foo.ini".
        /// </summary>
        private string GetSourceSystemProfileIniFileName()
        {
            int sourceIndex = m_lvwSourceSystemProfiles.SelectedItems[0].Index;
            string emuTxt = m_lvwSourceSystemProfiles.Items[sourceIndex].Text;
            return Path.Combine(m_sourceSystemProfileDirectory, emuTxt + @".ini");
        }
        /// <summary>
        /// Returns the first section in the selected source file, or null when the file has no
        /// sections.
        /// </summary>
        private string GetSourceProfileEmuSection()
        {
            string emuFile = GetSourceSystemProfileIniFileName();
            using (IniFile ini = new IniFile(emuFile))
            {
                List<string> sectionList = ini.GetSectionList();
                if (sectionList.Count > 0)
                {
                    return sectionList[0];
                }
            }
            return null;
        }
        /// <summary>
        /// Reads StartPageName from the first section of the selected source file.
        /// </summary>
        private string GetSourceProfileEmuName()
        {
            string emuFile = GetSourceSystemProfileIniFileName();
            using (IniFile ini = new IniFile(emuFile))
            {
                return ini.Read(GetSourceProfileEmuSection(), @"StartPageName");
            }
        }
        private string GetDestEmuName()
        {
            return Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(GetDestEmuSection(), @"StartPageName");
        }
        #endregion

        /// <summary>
        /// Selection changes also fire while the selection is cleared, so an empty selection is
        /// ignored and the last saved index is kept.
        /// </summary>
        private void lvwDestSystemProfiles_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (((ListView)sender).SelectedItems.Count > 0)
            {
                MySettings.SetupWizard.EmulatorIndex = ((ListView)sender).SelectedItems[0].Index;
            }
        }
        /// <summary>
        /// Holding exactly Ctrl or exactly Shift cancels the toggle, so extending a multi-row
        /// selection does not flip checkboxes. Ctrl+Shift together matches neither test. Evo mode
        /// saves the profile's XML file only when Enabled really changes. Classic mode writes
        /// "True" or "False" to Emulator_{row+1}, so row 0 writes Emulator_1.
        /// </summary>
        private void lvwDestSystemProfiles_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            if (Control.ModifierKeys == Keys.Control || Control.ModifierKeys == Keys.Shift)
            {
                e.NewValue = e.CurrentValue;
                return;
            }
            bool enabled = e.NewValue == CheckState.Checked;
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
            {
                if (e.Index >= m_destSystemProfileList.Count) return;
                SystemProfile systemProfile = m_destSystemProfileList[e.Index];
                if (systemProfile.Enabled != enabled)
                {
                    systemProfile.Enabled = enabled;
                    string file = Path.Combine(m_destSystemProfileDirectory, systemProfile.FileName + @".xml");
                    SystemProfile.TrySaveXml(file, systemProfile);
                }
            }
            else
            {
                string emuSection = string.Format(@"Emulator_{0}", e.Index + 1);
                Dorsarix.FrontEnd.Globals.RalveRixIniFile.Write(emuSection, @"Enabled", enabled ? @"True" : @"False");
            }
        }
        #region Button Event Handers
        private void butAdd_Click(object sender, EventArgs e)
        {
            AddSystemProfile();
        }
        /// <summary>
        /// Move, clear and sort pass the main form as owner of their modal progress forms.
        /// </summary>
        private void butUp_Click(object sender, EventArgs e)
        {
            MoveSystemProfileUp(Dorsarix.FrontEnd.Globals.MainForm);
        }
        private void butDown_Click(object sender, EventArgs e)
        {
            MoveSystemProfileDown(Dorsarix.FrontEnd.Globals.MainForm);
        }
        private void butClear_Click(object sender, EventArgs e)
        {
            ClearSystemProfile(Dorsarix.FrontEnd.Globals.MainForm);
        }
        private void butSort_Click(object sender, EventArgs e)
        {
            SortSystemProfiles(Dorsarix.FrontEnd.Globals.MainForm);
        }
        private void butExport_Click(object sender, EventArgs e)
        {
            ExportSystemProfile();
        }

        /// <summary>
        /// Generation writes profiles into the source directory; its completion callback reloads
        /// the source list so they appear.
        /// </summary>
        private void butGenerate_Click(object sender, EventArgs e)
        {
            Main_GenerateMAMEProfiles.GenerateMAMEProfiles(
                m_sourceSystemProfileDirectory,
                OnImportProfilesRunWorkerCompleted
                );
        }

        private void OnImportProfilesRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            GetSourceSystemProfileList();
        }
        #endregion
        #region System Profile Methods
        /// <summary>
        /// Evo mode needs only a source selection and passes the profile object. Classic mode also
        /// needs a destination row, the slot to fill, and passes the source ini file. Either way
        /// the destination list is refreshed afterwards.
        /// </summary>
        private void AddSystemProfile()
        {
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
            {
                if (m_lvwSourceSystemProfiles.SelectedItems.Count == 0)
                {
                    return;
                }
                SystemProfile systemProfile = m_sourceSystemProfileList[m_lvwSourceSystemProfiles.SelectedItems[0].Index];
                SystemProfileDialog.AddSystemProfile(systemProfile, true, true, true);
            }
            else
            {
                if (m_lvwDestSystemProfiles.SelectedItems.Count == 0 || m_lvwSourceSystemProfiles.SelectedItems.Count == 0)
                {
                    return;
                }
                SystemProfileDialog.AddSystemProfile(Dorsarix.FrontEnd.Globals.RalveRixIniFile, m_lvwDestSystemProfiles.SelectedItems[0].Index, GetSourceSystemProfileIniFileName(), true, true, true);
            }
            UpdateDestSystemProfile();
        }

        /// <summary>
        /// Classic only. Each selected row, in ascending order, gets its own save dialog and is
        /// written as an "[Emulator]" header followed by key=value lines. The suggested file name
        /// is the StartPageName value, matched without regard to case, plus ".ini"; a section
        /// without one suggests ".ini".
        /// </summary>
        private void ExportSystemProfile()
        {
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo) return;
            List<int> destIndexArray = GetDestIndexArray();
            foreach (int destIndex in destIndexArray)
            {
                string startpageName = String.Empty;
                string destEmuSection = string.Format(@"Emulator_{0}", destIndex + 1);
                List<IniKeyNode> keyList = null;
                Dorsarix.FrontEnd.Globals.RalveRixIniFile.TryGetKeyList(destEmuSection, ref keyList);
                List<string> textList = new List<string>();
                textList.Add(@"[Emulator]");
                foreach (IniKeyNode node in keyList)
                {
                    if (node.Key.ToLower() == "startpagename") startpageName = node.Value;
                    textList.Add(string.Format(@"{0}={1}", node.Key, node.Value));
                }
                SaveFileDialog dialog = new SaveFileDialog();
                dialog.Filter = @"Ini files (*.ini)|*.ini|All files (*.*)|*.*";
                dialog.FilterIndex = 1;
                dialog.FileName = startpageName + @".ini";
                dialog.RestoreDirectory = true;
                if (dialog.ShowDialog() == DialogResult.OK)
                {
                    File.WriteAllLines(dialog.FileName, textList.ToArray());
                }
            }
        }

        /// <summary>
        /// Pairs a profile's sort text with its 0-based row before sorting, so the worker knows
        /// which section's keys go to each new position.
        /// </summary>
        public class SystemProfileSortIndex
        {
            private string m_text;
            public List<IniKeyNode> IniKeyNodeList;
            private int m_oldIndex = -1;
            public SystemProfileSortIndex(string text, int oldIndex)
            {
                m_text = text;
                m_oldIndex = oldIndex;
            }
            public string Text
            {
                get { return m_text; }
                set { m_text = value; }
            }
            public int OldIndex
            {
                get { return m_oldIndex; }
                set { m_oldIndex = value; }
            }
        }
        /// <summary>
        /// Nulls sort first. Otherwise Text is compared with string.CompareTo, which is
        /// culture-sensitive. List.Sort is not stable, so profiles with equal text keep no fixed
        /// order among themselves.
        /// </summary>
        public class EmuSortComparer : IComparer<SystemProfileSortIndex>
        {
            int IComparer<SystemProfileSortIndex>.Compare(SystemProfileSortIndex systemProfileX, SystemProfileSortIndex systemProfileY)
            {
                if (systemProfileX == null && systemProfileY == null) return 0;
                if (systemProfileX == null && systemProfileY != null) return -1;
                if (systemProfileX != null && systemProfileY == null) return 1;
                return systemProfileX.Text.CompareTo(systemProfileY.Text);
            }
        }

        /// <summary>
        /// Member order matches the XmlOption values 0 to 3 on SystemProfileSort.SortType.
        /// </summary>
        public enum SystemProfileSortType
        {
            Name,
            Platform,
            Category,
            Emulator
        }

        /// <summary>
        /// Edited by frmObject in the sort dialog; the attributes list the four choices shown.
        /// </summary>
        public class SystemProfileSort
        {
            [XmlOption(0, "Name", "Name")]
            [XmlOption(1, "Platform", "Platform")]
            [XmlOption(2, "Category", "Category")]
            [XmlOption(3, "Emulator", "Emulator")]
            [XmlSetting(Name = @"Sort Type")]
            public SystemProfileSortType SortType;
        }

        /// <summary>
        /// The sort dialog runs first, on the UI thread, and work starts only on OK. The worker
        /// reads each slot's sort key, keeps its keys in memory and empties it, then writes the
        /// sorted profiles back from Emulator_1 upwards. Sorting by Name with Emulator_1 "Zed",
        /// Emulator_2 empty and Emulator_3 "Abe": Emulator_1 gets old slot 3 and Emulator_2 gets
        /// old slot 1. srcArray then begins {3, 1} and destArray {1, 2}.
        /// </summary>
        private void SortSystemProfiles(Control control)
        {
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo) return;
            Dorsarix.FrontEnd.frmProcessing frmProcessing = new Dorsarix.FrontEnd.frmProcessing();
            BackgroundWorker backgroundWorker = new BackgroundWorker();
            backgroundWorker.WorkerReportsProgress = true;
            backgroundWorker.ProgressChanged += new ProgressChangedEventHandler(
            delegate(object sender, ProgressChangedEventArgs e)
            {
                frmProcessing.UpdateProgressBar(e.ProgressPercentage, (string)e.UserState);
            });
            backgroundWorker.DoWork += new DoWorkEventHandler(
            delegate(object sender, DoWorkEventArgs e)
            {
                // Sized for every slot. Entries past the number of sorted profiles stay 0 and are
                // still passed to ReplaceSystemProfile.
                int[] srcArray = new int[RalveRix.NumberOfEmulators];
                int[] destArray = new int[RalveRix.NumberOfEmulators];
                List<SystemProfileSortIndex> systemProfileSortIndexList = new List<SystemProfileSortIndex>(RalveRix.NumberOfEmulators);
                List<IniKeyNode>[] keyValueArray = new List<IniKeyNode>[RalveRix.NumberOfEmulators];
                for (int i = 0; i < RalveRix.NumberOfEmulators; i++)
                {
                    string emuSection = string.Format(@"Emulator_{0}", i + 1);
                    string text = null;
                    backgroundWorker.ReportProgress((int)(i / (float)RalveRix.NumberOfEmulators * 100.0f), string.Format(@"Processing '{0}'...", emuSection));
                    switch (m_systemProfileSortType)
                    {
                        case SystemProfileSortType.Name:
                            text = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuSection, @"StartPageName");
                            break;
                        case SystemProfileSortType.Platform:
                            string system = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuSection, @"System");
                            text = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuSection, @"Platform");
                            if (text == null) text = system;
                            break;
                        case SystemProfileSortType.Category:
                            text = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuSection, @"Category");
                            break;
                        case SystemProfileSortType.Emulator:
                            text = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuSection, @"Emulator");
                            break;
                    }
                    // Only sections that hold a profile (a StartPageName) take part in the sort; one
                    // without a value for the chosen field sorts as empty text, before the others.
                    // Platform falls back to the older System key, as in the list view.
                    if (text == null && Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuSection, @"StartPageName") == null) continue;
                    if (text == null) text = string.Empty;
                    SystemProfileSortIndex systemProfileSortIndex = new SystemProfileSortIndex(text, i);
                    systemProfileSortIndexList.Add(systemProfileSortIndex);
                    // The section's keys are captured before ClearDestSystemProfile empties it.
                    Dorsarix.FrontEnd.Globals.RalveRixIniFile.TryGetKeyList(emuSection, ref keyValueArray[i]);
                    ClearDestSystemProfile(emuSection);
                }
                systemProfileSortIndexList.Sort(new EmuSortComparer());
                // Positions go out in sorted order as Emulator_{i+1}, so empty slots collect at
                // the end.
                for (int i = 0; i < systemProfileSortIndexList.Count; i++)
                {
                    string emuSection = string.Format(@"Emulator_{0}", i + 1);
                    backgroundWorker.ReportProgress((int)(i / (float)RalveRix.NumberOfEmulators * 100.0f), string.Format(@"Processing '{0}'...", emuSection));
                    int oldIndex = systemProfileSortIndexList[i].OldIndex;
                    // Both arrays hold 1-based emulator numbers, matching the Emulator_N naming.
                    srcArray[i] = oldIndex + 1;
                    destArray[i] = i + 1;
                    ClearDestSystemProfile(emuSection);
                    foreach (IniKeyNode node in keyValueArray[oldIndex])
                    {
                        Dorsarix.FrontEnd.Globals.RalveRixIniFile.Write(emuSection, node.Key, node.Value);
                    }
                    // The copied keys are cleared once written.
                    keyValueArray[oldIndex].Clear();
                }                
                // Runs on the worker thread and updates the database, menu and group lists, not
                // the list view.
                ReplaceSystemProfile(srcArray, destArray);
            });
            backgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(
            delegate(object sender, RunWorkerCompletedEventArgs e)
            {
                // RunWorkerCompleted runs on the thread that started the worker, so it can close
                // the form and reload every row, since all of them may have changed.
                backgroundWorker.Dispose();
                frmProcessing.Close();
                GetDestSystemProfileList();
            });

            // SortType starts at its default, Name, until the dialog changes it.
            SystemProfileSort systemProfileSort = new SystemProfileSort();
            using (Dorsarix.FrontEnd.frmObject frm = new Dorsarix.FrontEnd.frmObject(systemProfileSort, @"System Profile Sort", string.Empty))
            {
                if (frm.ShowDialog(Dorsarix.FrontEnd.Globals.MainForm) != DialogResult.OK)
                {
                    return;
                }
                m_systemProfileSortType = systemProfileSort.SortType;
            }

            backgroundWorker.RunWorkerAsync();
            // The modal form blocks here until RunWorkerCompleted closes it.
            frmProcessing.ShowDialog(control);
        }
        /// <summary>
        /// Swaps each selected classic row with the row above, taking indexes in ascending order so
        /// a selected block moves together. Rows 2 and 3 first swap 2 with 1, then 3 with 2,
        /// leaving the selection on rows 1 and 2. Row 0 cannot move up and is skipped, while the
        /// rest of the selection still moves.
        /// </summary>
        private void MoveSystemProfileUp(Control control)
        {
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo) return;
            Dorsarix.FrontEnd.frmProcessing frmProcessing = new Dorsarix.FrontEnd.frmProcessing();
            // Reused for every swap; TryGetKeyList refills them through ref.
            List<IniKeyNode> sourceIniKeyNodeList = new List<IniKeyNode>();
            List<IniKeyNode> destIniKeyNodeList = new List<IniKeyNode>();

            List<int> indexList = GetDestIndexArray();
            BackgroundWorker backgroundWorker = new BackgroundWorker();
            backgroundWorker.WorkerReportsProgress = true;
            backgroundWorker.ProgressChanged += new ProgressChangedEventHandler(
            delegate(object sender, ProgressChangedEventArgs e)
            {
                frmProcessing.UpdateProgressBar(e.ProgressPercentage, (string)e.UserState);
            });
            backgroundWorker.DoWork += new DoWorkEventHandler(
            delegate(object sender, DoWorkEventArgs e)
            {
                if (indexList.Count == 0) return;
                for (int i = 0; i < indexList.Count; i++)
                {
                    if (indexList[i] > 0)
                    {
                        int sourceIndex = indexList[i];
                        int destIndex = indexList[i] - 1;
                        string sourceEmuSection = string.Format(@"Emulator_{0}", sourceIndex + 1);
                        string destEmuSection = string.Format(@"Emulator_{0}", destIndex + 1);
                        // Both sections are read before either is cleared, so neither key set is
                        // lost in the swap.
                        Dorsarix.FrontEnd.Globals.RalveRixIniFile.TryGetKeyList(sourceEmuSection, ref sourceIniKeyNodeList);
                        Dorsarix.FrontEnd.Globals.RalveRixIniFile.TryGetKeyList(destEmuSection, ref destIniKeyNodeList);
                        ClearDestSystemProfile(sourceEmuSection);
                        ClearDestSystemProfile(destEmuSection);
                        foreach (IniKeyNode node in sourceIniKeyNodeList)
                            Dorsarix.FrontEnd.Globals.RalveRixIniFile.Write(destEmuSection, node.Key, node.Value);
                        foreach (IniKeyNode node in destIniKeyNodeList)
                            Dorsarix.FrontEnd.Globals.RalveRixIniFile.Write(sourceEmuSection, node.Key, node.Value);
                        // Invoke runs the refresh on the UI thread and waits for it to finish
                        // before the worker goes on.
                        control.Invoke(new Func(delegate()
                        {
                            UpdateDestSystemProfile(sourceIndex);
                        }));
                        control.Invoke(new Func(delegate()
                        {
                            UpdateDestSystemProfile(destIndex);
                        }));
                        // Swaps the two 1-based numbers in every reference. Rows 2 and 1 mean
                        // numbers 3 and 2.
                        ReplaceSystemProfile(
                            new int[] { sourceIndex + 1, destIndex + 1 },
                            new int[] { destIndex + 1, sourceIndex + 1 }
                            );
                        // The selection follows the moved profile, so clicking again moves it
                        // further. The selection change also updates the saved EmulatorIndex.
                        m_lvwDestSystemProfiles.Invoke(new MethodInvoker(
                        delegate()
                        {
                            m_lvwDestSystemProfiles.Items[sourceIndex].Selected = false;
                        }));
                        m_lvwDestSystemProfiles.Invoke(new MethodInvoker(
                        delegate()
                        {
                            m_lvwDestSystemProfiles.Items[destIndex].Selected = true;
                        }));
                        // Taken before the step counts, so the first swap reports 0%.
                        int percent = (int)((float)i / indexList.Count * 100.0f);
                        backgroundWorker.ReportProgress(percent, string.Format(@"Processing '{0}'", sourceEmuSection));
                    }
                }
            });
            backgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(
            delegate(object sender, RunWorkerCompletedEventArgs e)
            {
                backgroundWorker.Dispose();
                frmProcessing.Close();
            });
            backgroundWorker.RunWorkerAsync();
            frmProcessing.ShowDialog(control);
        }
        /// <summary>
        /// Mirrors MoveSystemProfileUp, swapping each selected classic row with the row below it.
        /// </summary>
        private void MoveSystemProfileDown(Control control)
        {
            if (MySettings.Options.WizardType == WizardType.RalveRixEvo) return;
            Dorsarix.FrontEnd.frmProcessing frmProcessing = new Dorsarix.FrontEnd.frmProcessing();
            List<IniKeyNode> sourceIniKeyNodeList = new List<IniKeyNode>();
            List<IniKeyNode> destIniKeyNodeList = new List<IniKeyNode>();

            List<int> indexList = GetDestIndexArray();
            BackgroundWorker backgroundWorker = new BackgroundWorker();
            backgroundWorker.WorkerReportsProgress = true;
            backgroundWorker.ProgressChanged += new ProgressChangedEventHandler(
            delegate(object sender, ProgressChangedEventArgs e)
            {
                frmProcessing.UpdateProgressBar(e.ProgressPercentage, (string)e.UserState);
            });
            backgroundWorker.DoWork += new DoWorkEventHandler(
            delegate(object sender, DoWorkEventArgs e)
            {
                // Indexes are walked from the bottom up, so a selected block moves down together.
                // Rows 2 and 3 first swap 3 with 4, then swap 2 with 3, leaving the selection on
                // rows 3 and 4.
                if (indexList.Count == 0) return;
                indexList.Reverse();
                for (int i = 0; i < indexList.Count; i++)
                {
                    // The last row cannot move down. A selection that holds it is not moved.
                    if (indexList[i] >= m_lvwDestSystemProfiles.Items.Count - 1) return;
                    int sourceIndex = indexList[i];
                    int destIndex = indexList[i] + 1;
                    string sourceEmuSection = string.Format(@"Emulator_{0}", sourceIndex + 1);
                    string destEmuSection = string.Format(@"Emulator_{0}", destIndex + 1);
                    Dorsarix.FrontEnd.Globals.RalveRixIniFile.TryGetKeyList(sourceEmuSection, ref sourceIniKeyNodeList);
                    Dorsarix.FrontEnd.Globals.RalveRixIniFile.TryGetKeyList(destEmuSection, ref destIniKeyNodeList);
                    ClearDestSystemProfile(sourceEmuSection);
                    ClearDestSystemProfile(destEmuSection);
                    foreach (IniKeyNode node in sourceIniKeyNodeList)
                        Dorsarix.FrontEnd.Globals.RalveRixIniFile.Write(destEmuSection, node.Key, node.Value);
                    foreach (IniKeyNode node in destIniKeyNodeList)
                        Dorsarix.FrontEnd.Globals.RalveRixIniFile.Write(sourceEmuSection, node.Key, node.Value);
                    control.Invoke(new Func(delegate()
                    {
                        UpdateDestSystemProfile(sourceIndex);
                    }));
                    control.Invoke(new Func(delegate()
                    {
                        UpdateDestSystemProfile(destIndex);
                    }));
                    ReplaceSystemProfile(
                        new int[] { sourceIndex + 1, destIndex + 1 },
                        new int[] { destIndex + 1, sourceIndex + 1 }
                        );
                    m_lvwDestSystemProfiles.Invoke(new MethodInvoker(
                    delegate()
                    {
                        m_lvwDestSystemProfiles.Items[sourceIndex].Selected = false;
                    }));
                    m_lvwDestSystemProfiles.Invoke(new MethodInvoker(
                    delegate()
                    {
                        m_lvwDestSystemProfiles.Items[destIndex].Selected = true;
                    }));
                    int percent = (int)((float)i / indexList.Count * 100.0f);
                    backgroundWorker.ReportProgress(percent, string.Format(@"Processing '{0}'", sourceEmuSection));
                }
            });
            backgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(
            delegate(object sender, RunWorkerCompletedEventArgs e)
            {
                backgroundWorker.Dispose();
                frmProcessing.Close();
            });
            backgroundWorker.RunWorkerAsync();
            frmProcessing.ShowDialog(control);
        }
        /// <summary>
        /// Asks for confirmation on the UI thread before the worker starts. Evo mode deletes each
        /// profile's XML file and, recursively, the user's Systems directory named after the
        /// profile. Classic mode empties each slot's ini section and refreshes its row. Evo indexes
        /// still match m_destSystemProfileList during the loop because that list is reloaded only
        /// in RunWorkerCompleted.
        /// </summary>
        private void ClearSystemProfile(Control control)
        {
            List<int> indexList = GetDestIndexArray();
            if (indexList.Count == 0) return;
            if (MessageBox.Show(string.Format(@"Clear {0} Selected Emulators?", indexList.Count), @"Clear", MessageBoxButtons.YesNo) != DialogResult.Yes)
                return;

            Dorsarix.FrontEnd.frmProcessing frmProcessing = new Dorsarix.FrontEnd.frmProcessing();
            BackgroundWorker backgroundWorker = new BackgroundWorker();
            backgroundWorker.WorkerReportsProgress = true;
            backgroundWorker.ProgressChanged += new ProgressChangedEventHandler(
            delegate(object sender, ProgressChangedEventArgs e)
            {
                frmProcessing.UpdateProgressBar(e.ProgressPercentage, (string)e.UserState);
            });
            backgroundWorker.DoWork += new DoWorkEventHandler(
            delegate(object sender, DoWorkEventArgs e)
            {
                if (indexList.Count == 0) return;
                for (int i = 0; i < indexList.Count; i++)
                {
                    if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
                    {
                        int destIndex = indexList[i];
                        if (destIndex >= m_destSystemProfileList.Count) return;
                        SystemProfile systemProfile = m_destSystemProfileList[destIndex];
                        string destProfileFile = Path.Combine(m_destSystemProfileDirectory, systemProfile.FileName + @".xml");
                        string destSystemDirectory = Path.Combine(Dorsarix.FrontEnd.Settings.Folders.AppData.Users.Default.Systems, systemProfile.Name);
                        File.Delete(destProfileFile);
                        if (Directory.Exists(destSystemDirectory))
                        {
                            Directory.Delete(destSystemDirectory, true);
                        }
                        int percent = (int)((float)i / indexList.Count * 100.0f);
                        backgroundWorker.ReportProgress(percent, string.Format(@"Processing '{0}'", systemProfile.Name));
                    }
                    else
                    {
                        int emuIndex = indexList[i];
                        string emuSection = string.Format(@"Emulator_{0}", emuIndex + 1);
                        ClearDestSystemProfile(emuSection);
                        control.Invoke(new Func(delegate()
                        {
                            UpdateDestSystemProfile(emuIndex);
                        }));
                        int percent = (int)((float)i / indexList.Count * 100.0f);
                        backgroundWorker.ReportProgress(percent, string.Format(@"Processing '{0}'", emuSection));
                    }
                }
            });
            backgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(
            delegate(object sender, RunWorkerCompletedEventArgs e)
            {
                backgroundWorker.Dispose();
                frmProcessing.Close();
                // Evo rows vanish with their files, so the list is reloaded; classic rows were
                // refreshed one by one during the work.
                if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
                {
                    GetDestSystemProfileList();
                }
            });
            backgroundWorker.RunWorkerAsync();
            frmProcessing.ShowDialog(control);
        }

        /// <summary>
        /// Returns the selected destination rows in ascending order; the list is empty when nothing
        /// is selected. MoveSystemProfileUp relies on the ascending order, and
        /// MoveSystemProfileDown reverses it.
        /// </summary>
        private List<int> GetDestIndexArray()
        {
            List<int> indexList = new List<int>(m_lvwDestSystemProfiles.SelectedItems.Count);
            for (int i = 0; i < m_lvwDestSystemProfiles.SelectedItems.Count; i++)
            {
                indexList.Add(m_lvwDestSystemProfiles.SelectedItems[i].Index);
            }
            indexList.Sort();
            return indexList;
        }

        /// <summary>
        /// Returns the position of the first entry equal to value after trimming and lower-casing
        /// both, or -1 when none matches.
        /// </summary>
        private int GetIndexOfString(string[] stringArray, string value)
        {
            int index = 0;
            foreach (string itemValue in stringArray)
            {
                if (itemValue.Trim().ToLower() == value.Trim().ToLower())
                {
                    return index;
                }
                index++;
            }
            return -1;
        }
        /// <summary>
        /// Renumbers in two passes through a 10000 offset so swapped numbers cannot clash. Swapping
        /// 3 and 4, the first pass turns 3 into 10003 and 4 into 10004, and the second turns 10003
        /// into 4 and 10004 into 3. In a single pass, 3 would become 4 and then be changed again to
        /// 3. The database and custom menu get the arrays directly.
        /// </summary>
        private void ReplaceSystemProfile(int[] srcArray, int[] destArray)
        {
            m_dataBase.ReplaceEmulator(srcArray, destArray);
            m_customMenu.ReplaceEmulator(srcArray, destArray);
            for (int i = 0; i < srcArray.Length; i++)
            {
                ReplaceSystemProfile(srcArray[i], srcArray[i] + 10000);
            }
            for (int i = 0; i < srcArray.Length; i++)
            {
                ReplaceSystemProfile(srcArray[i] + 10000, destArray[i]);
            }
        }
        /// <summary>
        /// Replaces srcNumber with destNumber in the semicolon list of every EmulatorGroup_1 to
        /// EmulatorGroup_{NumberOfGroups}. With source 3 and target 10003, "2;3;7" becomes
        /// "2;10003;7". Any group that has a list is written back, even when nothing in it matched.
        /// </summary>
        private void ReplaceSystemProfile(int srcNumber, int destNumber)
        {
            for (int i = 0; i < RalveRix.NumberOfGroups; i++)
            {
                string emuGroupSection = string.Format(@"EmulatorGroup_{0}", i + 1);
                string emulators = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(emuGroupSection, @"Emulators");
                if (emulators != null)
                {
                    string[] emuArray = emulators.Split(new char[] { ';' });
                    for (int j = 0; j < emuArray.Length; j++)
                    {
                        int emuNumber = StringTools.FromString<int>(emuArray[j]);
                        if (emuNumber == srcNumber)
                        {
                            emuArray[j] = destNumber.ToString();
                        }
                    }
                    emulators = string.Join(";", emuArray);
                    Dorsarix.FrontEnd.Globals.RalveRixIniFile.Write(emuGroupSection, @"Emulators", emulators);
                }
            }
        }
        #endregion
        #region IDisposable Members
        /// <summary>
        /// Standard dispose pattern: release resources, then tell the GC no finalizer call is
        /// needed.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// m_disposed makes later calls do nothing, so disposing twice does not release the menu
        /// and bitmaps again.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (!m_disposed)
            {
                if (disposing)
                {
                    // Dispose all managed resources.
                    // The menu is made with the controls, which Evo mode creates only once the
                    // icons are built.
                    if (m_customMenu != null) m_customMenu.Dispose();
                    DestroySystemBitmapList();
                }
            }
            m_disposed = true;
        }
        #endregion
    }
}
