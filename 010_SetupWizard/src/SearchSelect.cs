/*
 * Shows the XML sections matching the words of a saved search text as a checkbox list, with a
 * search box and button below it on the main panel. The text is split on spaces into
 * m_searchNameArray, which the section manager turns into m_searchSectionList, and that list
 * matches the list view rows by index. Checking a row adds its section to the manager's shared
 * SearchXmlSectionList and unchecking removes it. A new search clears that shared list and
 * rebuilds the rows, and each key release in the text box runs a new search.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Dorsarix.FrontEnd;

namespace SetupWizard
{
	public class SearchSelect : IDisposable
	{		
		private bool m_disposed;

        private ListView m_sectionListView;

        private TextBox m_searchTextBox;
        private Button m_searchButton;

        /// <summary>
        /// Search words from the last split; refreshed before every section lookup.
        /// </summary>
        private string[] m_searchNameArray;
        /// <summary>
        /// Sections for the current search, index-aligned with the list view rows.
        /// </summary>
        private List<XmlSection> m_searchSectionList;

		#region Constructor

        public SearchSelect(int top)
        {
            GetSearchNameArray();
            m_searchSectionList = Globals.XmlSectionManager.GetSearchXmlSectionList(m_searchNameArray);

            int panelWidth = Globals.MainPanel.Width;
            int panelHeight = Globals.MainPanel.Height;
            System.Drawing.Size buttonSize = FormControls.GetDefaultTextSize(Dorsarix.FrontEnd.Globals.MainForm, "Search", Settings.SetupWizard.FontSize);

            m_sectionListView = new ListView();
            m_sectionListView.SuspendLayout();
            m_sectionListView.Columns.Add("Section");
            m_sectionListView.Font = new System.Drawing.Font("Verdana", 8f * Settings.SetupWizard.FontSize, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
            m_sectionListView.Activation = ItemActivation.OneClick;
            m_sectionListView.AutoArrange = false;
            m_sectionListView.CheckBoxes = true;
            m_sectionListView.FullRowSelect = true;
            m_sectionListView.GridLines = false;
            m_sectionListView.HeaderStyle = ColumnHeaderStyle.Nonclickable;
            m_sectionListView.HideSelection = true;
            m_sectionListView.Location = new System.Drawing.Point(16, top);
            m_sectionListView.MultiSelect = false;
            m_sectionListView.Name = "m_sectionListView";
            // Leaves two button heights below the list for the search row.
            m_sectionListView.Size = new System.Drawing.Size(panelWidth - 32, panelHeight - top - buttonSize.Height - buttonSize.Height);
            m_sectionListView.View = System.Windows.Forms.View.Details;

            CreateSectionList();

            // Text box and button share one row 8 pixels under the list: with a 600-wide panel and
            // an 80-wide button the box spans x 16 to 496 and the button x 504 to 584, leaving an
            // 8-pixel gap.
            m_searchTextBox = FormControls.AddTextBoxKeyUp(null, TextBox_KeyUp, "Search", MySettings.SetupWizard.SearchText, "Search", 3, 16, m_sectionListView.Top + m_sectionListView.Height + 8, panelWidth - buttonSize.Width - 40, 20, Settings.SetupWizard.FontSize, false);
            m_searchButton = FormControls.AddButton(null, Button_Click, "Search", "Search", "Search", 4, panelWidth - buttonSize.Width - 16, m_sectionListView.Top + m_sectionListView.Height + 8, buttonSize.Width, buttonSize.Height, Settings.SetupWizard.FontSize);

			Globals.MainPanel.Controls.Add(m_searchTextBox);
            Globals.MainPanel.Controls.Add(m_searchButton);
            Globals.MainPanel.Controls.Add(m_sectionListView);

            // Attached only after CreateSectionList has set the first check states, so that first
            // fill does not pass through the handler and add sections to the shared list.
            m_sectionListView.ItemChecked += new ItemCheckedEventHandler(SectionListView_ItemChecked);
        }

        #endregion

        #region Private Support Methods

        /// <summary>
        /// Saves the text to settings first, since GetSearchNameArray splits the saved value rather
        /// than the box. Clearing the shared list drops every earlier selection before the rows are
        /// rebuilt and re-checked.
        /// </summary>
        private void Button_Click(object sender, EventArgs e)
        {
            MySettings.SetupWizard.SearchText = m_searchTextBox.Text;
            Globals.XmlSectionManager.SearchXmlSectionList.Clear();
            GetSearchNameArray();
            m_searchSectionList = Globals.XmlSectionManager.GetSearchXmlSectionList(m_searchNameArray);
            CreateSectionList();
        }

        private void TextBox_KeyUp(object sender, KeyEventArgs e)
        {
            // Runs a full search on every key release, whichever key it was.
            Button_Click(sender, EventArgs.Empty);
        }

        /// <summary>
        /// Linear scan by exact, case-sensitive name comparison; returns true at the first match
        /// and false when the shared list is empty.
        /// </summary>
        private bool IsInSearchList(string searchName)
        {
            foreach (XmlSection xmlSection in Globals.XmlSectionManager.SearchXmlSectionList)
            {
                if (xmlSection.Name.Equals(searchName))
                    return true;
            }
            return false;
        }

        private void SectionListView_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            // Ignores rows with no matching entry in m_searchSectionList.
            if (e.Item.Index >= m_searchSectionList.Count) return;

            XmlSection xmlSection = m_searchSectionList[e.Item.Index];
            if (e.Item.Checked)
                Globals.XmlSectionManager.SearchXmlSectionList.Add(xmlSection);
            else
                Globals.XmlSectionManager.SearchXmlSectionList.Remove(xmlSection);
        }

        /// <summary>
        /// The section manager fills the rows, and then each row is checked by index. This needs at
        /// least as many entries in m_searchSectionList as there are rows.
        /// </summary>
        private void CreateSectionList()
        {
            Globals.XmlSectionManager.CreateSectionListView(m_sectionListView, m_searchSectionList);
            for (int i = 0; i < m_sectionListView.Items.Count; i++)
            {
                m_sectionListView.Items[i].Checked = Globals.XmlSectionManager.IsInSearchXmlSectionList(m_searchSectionList[i]);
            }
        }

        private void GetSearchNameArray()
        {
            // Splits on single spaces and drops empties: "xml  data " gives ["xml", "data"], and
            // blank text gives an empty array.
            m_searchNameArray = MySettings.SetupWizard.SearchText.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
        }

        #endregion

        #region Dispose Methods

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Only records disposal; nothing is released or written here.
        /// </summary>
        private void Dispose(bool disposing)
        {
            m_disposed = true;
        }

        #endregion
	}
}
