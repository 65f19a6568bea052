using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using Dorsarix.FrontEnd;


namespace SetupWizard
{
    /// <summary>
    /// Lists the custom configuration sections with checkboxes; each check or uncheck adds the
    /// row's section to, or removes it from, the section manager's CustomXmlSectionList.
    /// </summary>
    public class CustomSelect : IDisposable
    {
        #region Field decleration

        // disposed indicator
        private bool m_disposed;

        private ListView m_lvwSection;
        private Button m_butClearAll;
        private Button m_butSelectAll;

        private List<XmlSection> m_customSectionList;
        #endregion

        #region Construction and Destruction
        /// <summary>
        /// Initializes a new instance of the CustomSelect class and adds its controls to the main panel.
        /// </summary>
        public CustomSelect(int top)
        {
            // List view rows are matched to this list by index, both when the initial check states
            // are set and in SectionListView_ItemChecked.
            m_customSectionList = Globals.XmlSectionManager.GetCustomXmlSectionList();

            int width = Globals.MainPanel.Width;
            int height = Globals.MainPanel.Height;

            Size selectSize = FormControls.GetDefaultTextSize(Dorsarix.FrontEnd.Globals.MainForm, "Select All", Settings.SetupWizard.FontSize);
            Size clearSize = FormControls.GetDefaultTextSize(Dorsarix.FrontEnd.Globals.MainForm, "Clear All", Settings.SetupWizard.FontSize);

            // 
            // lvwSection
            // 
            m_lvwSection = new ListView();
            m_lvwSection.SuspendLayout();
            m_lvwSection.Columns.Add("Section");
            // The font is scaled from 8 points, so a FontSize of 1.25 gives 10 points.
            m_lvwSection.Font = new System.Drawing.Font("Verdana", 8F * Settings.SetupWizard.FontSize, FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
            m_lvwSection.Activation = ItemActivation.OneClick;
            m_lvwSection.AutoArrange = false;
            m_lvwSection.CheckBoxes = true;
            m_lvwSection.FullRowSelect = true;
            m_lvwSection.GridLines = false;
            m_lvwSection.HeaderStyle = ColumnHeaderStyle.Nonclickable;
            m_lvwSection.HideSelection = true;
            m_lvwSection.Location = new System.Drawing.Point(16, top);
            m_lvwSection.MultiSelect = false;
            m_lvwSection.Name = "lvwSection"; //Static name
            // Keeps a 16 pixel margin on each side and leaves room below for the button row plus 8
            // pixels: with a panel height of 400, top 60 and buttons 23 high, the list is 400 - 60
            // - 23 - 8 = 309 high.
            m_lvwSection.Size = new Size(width - 32, height - top - selectSize.Height - 8);
            m_lvwSection.View = View.Details;


            Globals.XmlSectionManager.CreateSectionListView(m_lvwSection, m_customSectionList);


            // The initial check states are set before the ItemChecked handler is attached, so they
            // do not change the custom section list.
            for (int index = 0; index < m_lvwSection.Items.Count; index++)
            {
                m_lvwSection.Items[index].Checked = Globals.XmlSectionManager.IsInCustomXmlSectionList(m_customSectionList[index]);
            }


            m_butSelectAll = new Button();
            m_butSelectAll.Font = new System.Drawing.Font("Verdana", 8F * Settings.SetupWizard.FontSize, FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
            m_butSelectAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
            // Both buttons sit directly under the bottom edge of the list view.
            m_butSelectAll.Location = new System.Drawing.Point(16, m_lvwSection.Top + m_lvwSection.Height);
            m_butSelectAll.Name = "butSelectAll"; //Static name
            m_butSelectAll.Size = new Size(selectSize.Width, selectSize.Height);
            m_butSelectAll.Text = "Select All";
            m_butSelectAll.Click += new System.EventHandler(this.butSelectAll_Click);

            // 
            // butClearAll
            // 
            m_butClearAll = new Button();
            m_butClearAll.Font = new System.Drawing.Font("Verdana", 8F * Settings.SetupWizard.FontSize, FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
            m_butClearAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
            // Placed 8 pixels to the right of Select All: x = 16 + Select All width + 8.
            m_butClearAll.Location = new System.Drawing.Point(16 + m_butSelectAll.Width + 8, m_lvwSection.Top + m_lvwSection.Height);
            m_butClearAll.Name = "butClearAll"; //Static name
            m_butClearAll.Size = new Size(clearSize.Width, clearSize.Height);
            m_butClearAll.Text = "Clear All";
            m_butClearAll.Click += new System.EventHandler(this.butClearAll_Click);


            Globals.MainPanel.Controls.Add(m_lvwSection);
            Globals.MainPanel.Controls.Add(m_butClearAll);
            Globals.MainPanel.Controls.Add(m_butSelectAll);



            // Attached last, so building and adding the list view does not add or remove sections.
            m_lvwSection.ItemChecked += new ItemCheckedEventHandler(SectionListView_ItemChecked);
        }
        #endregion

        #region Event handlers

        /// <summary>
        /// Handles the Click event of the butClearAll control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void butClearAll_Click(object sender, EventArgs e)
        {
            // Each unchecked item raises ItemChecked, which removes its section from the custom
            // list.
            for (int index = 0; index < m_lvwSection.Items.Count; index++)
            {
                m_lvwSection.Items[index].Checked = false;
            }
        }

        /// <summary>
        /// Handles the Click event of the butSelectAll control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void butSelectAll_Click(object sender, EventArgs e)
        {
            // Each checked item raises ItemChecked, which adds its section to the custom list.
            for (int index = 0; index < m_lvwSection.Items.Count; index++)
            {
                m_lvwSection.Items[index].Checked = true;
            }
        }

        /// <summary>
        /// Handles the ItemChecked event of the section list view.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.ItemCheckedEventArgs"/> instance containing the event data.</param>
        private void SectionListView_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            // Rows with no matching entry in the section list are ignored.
            if (e.Item.Index >= m_customSectionList.Count)
            {
                return;
            }

            XmlSection section = m_customSectionList[e.Item.Index];

            if (e.Item.Checked)
            {
                Globals.XmlSectionManager.CustomXmlSectionList.Add(section);
            }
            else
            {
                Globals.XmlSectionManager.CustomXmlSectionList.Remove(section);
            }
        }

        #endregion

        #region Dispose
        /// <summary>
        /// Releases the unmanaged resources used by this instance
        /// and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        private void Dispose(bool disposing)
        {
            if (!m_disposed)
            {
                
            }
            m_disposed = true;
        }

        /// <summary>
        /// Disposes this instance.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion

    }
}
