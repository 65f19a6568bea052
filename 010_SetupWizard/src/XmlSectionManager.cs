/*
 * Loads the wizard's tree of sections, settings, options and defaults from a configuration XML
 * file into XmlSectionList, writes it back out, and decides which section the main panel shows.
 * The shared MySettings.SetupWizard.SectionIndex selects CurrentXmlSection. Each move saves the
 * current section's values through Main, disposes its controls, changes the index and calls
 * ShowSection, which rebuilds the panel and resyncs the section list view. The wizard mode and an
 * optional section jump decide which sections the previous and next moves may stop on. Custom and
 * search sub-lists are derived from the full list and filtered by saved names, and an HTML export
 * renders every section to a snapshot image.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Dorsarix.FrontEnd;
using System.Windows.Forms;
using System.Drawing;
using System.Xml;
using System.IO;
using System.Text;
using Dorsarix.Tools;

namespace SetupWizard
{
	public class XmlSectionManager : IRefreshControls
	{
		#region Private Fields
		/// <summary>
		/// Kind of the start tag just read; element names not listed map to Nothing and build no
		/// object.
		/// </summary>
		enum XmlElement { Nothing, Section, Setting, Option, Default }

		/// <summary>
		/// Name of the section a forward move must land on in Basic or Advanced mode; null means no
		/// jump is pending.
		/// </summary>
		string m_sectionJump = null;
		// The toolbar buttons last handed to ShowButtons, so a move from the section list updates them too.
		ToolStripButton m_back, m_default, m_next;
		#endregion

		#region Constructor
		/// <summary>
		/// Creates the three lists empty and registers this instance with Settings.SetupWizard as
		/// its IRefreshControls target.
		/// </summary>
		public XmlSectionManager()
		{
			XmlSectionList			= new List<XmlSection>();
			CustomXmlSectionList	= new List<XmlSection>();
			SearchXmlSectionList	= new List<XmlSection>();

			Settings.SetupWizard.IRefreshControls = this;
		}
		#endregion

		#region Private Sections
		void ShowError(string error)
		{
			// The command-line switches run without a window: the error goes to the log.
			if (Globals.MainPanel == null)
			{
				LogFile.WriteLine(error);
				return;
			}
			// AddTitle places the title and message at 8,8 in the panel and returns the controls
			// without adding them; bottom is an out value this method does not use.
			int bottom;
			List<Control> controlList = FormControls.AddTitle(Globals.MainPanel, 8, 8, "An Error Has Occured!", error, false, Settings.SetupWizard.FontSize, MySettings.SetupWizard.TextColor, out bottom);

			Globals.MainPanel.Controls.AddRange(controlList.ToArray());
		}

		/// <summary>
		/// Disposes every control in the main panel, with layout suspended so the panel does not
		/// lay itself out again after each removal.
		/// </summary>
		void RemoveControls()
		{
			Globals.MainPanel.SuspendLayout();

			// Goes backwards because disposing a child control also removes it from its parent's
			// Controls collection, which would shift the indices of a forward loop; Clear then
			// empties anything left.
			for (int i = Globals.MainPanel.Controls.Count - 1; i >= 0; i--)
			{
				Globals.MainPanel.Controls[i].Dispose();
			}
			Globals.MainPanel.Controls.Clear();

			Globals.MainPanel.ResumeLayout();
		}

		/// <summary>
		/// Rebuilds the main panel for CurrentXmlSection. The navigation methods save the old
		/// section and call Main.Dispose before calling this; here the old controls are only
		/// removed and disposed.
		/// </summary>
		public void ShowSection()
		{
			RemoveControls();

			// Both ini files are flushed each time a section is shown, after any values the caller
			// has just saved.
			Dorsarix.FrontEnd.Globals.RalveRixIniFile.Flush();
			Dorsarix.FrontEnd.Globals.CustomInputIniFile.Flush();

			// Leaves a 4-pixel margin below the lowest control when the panel scrolls.
			Globals.MainPanel.SetAutoScrollMargin(0, 4);

			Main.ShowSettings(Globals.MainPanel, CurrentXmlSection, Settings.SetupWizard.FontSize, MySettings.SetupWizard.TextColor, MySettings.SetupWizard.LinkColor);

			// Keeps the list view's selection on the section now shown.
			UpdateSectionListView();
		}

		/// <summary>
		/// Rebuilds the custom candidate list from XmlSectionList, then keeps only the sections
		/// whose names appear in customSectionNameArray; an empty array leaves the list empty.
		/// </summary>
		public void AddCustomArray(string[] customSectionNameArray)
		{
			CustomXmlSectionList = GetCustomXmlSectionList();

			RemoveFromXmlSectionList(CustomXmlSectionList, customSectionNameArray);
		}

		/// <summary>
		/// Splits the saved search text on spaces, dropping empty pieces, rebuilds the search list
		/// through the global manager instance, then keeps only sections named in
		/// searchSectionNameArray. Example: the text "joy  pad" gives the terms joy and pad.
		/// </summary>
		public void AddSearchArray(string[] searchSectionNameArray)
		{
			string[] searchNameArray = MySettings.SetupWizard.SearchText.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);

			SearchXmlSectionList = Globals.XmlSectionManager.GetSearchXmlSectionList(searchNameArray);

			RemoveFromXmlSectionList(SearchXmlSectionList, searchSectionNameArray);
		}

		/// <summary>
		/// Keeps, rather than removes, the sections whose Name exactly equals (case-sensitive) an
		/// entry of sectionNameArray; all others are removed. Walking backwards lets RemoveAt run
		/// without skipping an entry. Example: Paths, Input, Audio with the names {Input} leaves
		/// only Input.
		/// </summary>
		void RemoveFromXmlSectionList(List<XmlSection> xmlSectionList, string[] sectionNameArray)
		{
			for (int i = xmlSectionList.Count - 1; i >= 0; i--)
			{
				bool found = false;

				foreach (string sectionName in sectionNameArray)
				{
					if (xmlSectionList[i].Name.Equals(sectionName))
					{
						found = true;
						break;
					}
				}
				
				if (found == false)
				{
					xmlSectionList.RemoveAt(i);
				}
			}
		}

		/// <summary>
		/// Maps a section's mode text, ignoring case, to a WizardMode. Null, empty, "all" and any
		/// unknown text return the wizard's current mode, so in Basic or Advanced mode such
		/// sections always match in IsValidSection.
		/// </summary>
		public WizardMode GetWizardMode(string mode)
		{
			if (String.IsNullOrEmpty(mode))
			{
				return MySettings.SetupWizard.WizardMode;
			}

			switch (mode.ToLower())
			{
				case "all":		return MySettings.SetupWizard.WizardMode;
				case "basic":	return WizardMode.Basic;
				case "advanced":return WizardMode.Advanced;
				case "custom":	return WizardMode.Custom;
				case "search":	return WizardMode.Search;
				default:		return MySettings.SetupWizard.WizardMode;
			}
		}

		/// <summary>
		/// Tests with Equals whether the section at sectionIndex in XmlSectionList is one of the
		/// custom sections; an index out of range makes the indexer throw.
		/// </summary>
		bool IsSectionInCustomList(int sectionIndex)
		{
			foreach (XmlSection xmlSection in CustomXmlSectionList)
			{
				if (XmlSectionList[sectionIndex].Equals(xmlSection))
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Same test against the search list.
		/// </summary>
		bool IsSectionInSearchList(int sectionIndex)
		{
			foreach (XmlSection xmlSection in SearchXmlSectionList)
			{
				if (XmlSectionList[sectionIndex].Equals(xmlSection))
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// These overloads test the section at the current SectionIndex.
		/// </summary>
		bool IsSectionInCustomList()
		{
			return IsSectionInCustomList(MySettings.SetupWizard.SectionIndex);
		}

		bool IsSectionInSearchList()
		{
			return IsSectionInSearchList(MySettings.SetupWizard.SectionIndex);
		}

		public bool IsInCustomXmlSectionList(XmlSection xmlSection)
		{
			return CustomXmlSectionList.Contains(xmlSection);
		}

		public bool IsInSearchXmlSectionList(XmlSection xmlSection)
		{
			return SearchXmlSectionList.Contains(xmlSection);
		}

		/// <summary>
		/// Decides whether the navigation loops may stop on CurrentXmlSection. Custom mode accepts
		/// sections whose Mode is exactly "All" or "Custom", or that are in the custom list; Search
		/// mode does the same with "Search" and the search list. Other modes accept a section whose
		/// mode maps to the current one, and while a jump is pending, only the section whose name
		/// matches the jump, ignoring case.
		/// </summary>
		bool IsValidSection()
		{
			if (MySettings.SetupWizard.WizardMode == WizardMode.Custom)
			{
				if (CurrentXmlSection.Mode == "All" || CurrentXmlSection.Mode == "Custom" || IsSectionInCustomList())
				{
					return true;
				}
			}
			else if (MySettings.SetupWizard.WizardMode == WizardMode.Search)
			{
				if (CurrentXmlSection.Mode == "All" || CurrentXmlSection.Mode == "Search" || IsSectionInSearchList())
				{
					return true;
				}
			}
			else
			{
				// Example: in Basic mode a section with Mode "advanced" maps to Advanced and is
				// skipped, while a section with no Mode maps to the current mode and is accepted.
				if (GetWizardMode(CurrentXmlSection.Mode) == MySettings.SetupWizard.WizardMode)
				{
					if (SectionJump == null)
					{
						return true;
					}

					if (SectionJump.ToLower() == CurrentXmlSection.Name.ToLower())
					{
						return true;
					}
				}
			}

			return false;
		}

		/// <summary>
		/// Steps back at least one section, then keeps stepping while the section is not valid; the
		/// loop ends at index 0 without testing that section. GoToPreviousSection calls this only
		/// when the index is above 0.
		/// </summary>
		public void GoToPreviousSectionMode()
		{
			MySettings.SetupWizard.SectionIndex--;

			while (MySettings.SetupWizard.SectionIndex > 0)
			{
				if (IsValidSection()) break;

				MySettings.SetupWizard.SectionIndex--;
			}
		}

		/// <summary>
		/// Steps forward at least one section and keeps going while the section is not valid,
		/// stopping at the last index whatever its mode. Example: at index 2 of 5, with sections 3
		/// and 4 both invalid, the move ends on 4.
		/// </summary>
		public void GoToNextSectionMode()
		{
			MySettings.SetupWizard.SectionIndex++;

			while (MySettings.SetupWizard.SectionIndex < XmlSectionList.Count - 1)
			{
				if (IsValidSection()) break;

				MySettings.SetupWizard.SectionIndex++;
			}
		}

		/// <summary>
		/// Goes straight to a list index and is used by the section list view. Selecting the
		/// section already shown does nothing, so that section is not saved and rebuilt again. The
		/// toolbar buttons are refreshed only after ShowButtons has stored them.
		/// </summary>
		public void GoToSection(int sectionIndex)
		{
			if (MySettings.SetupWizard.SectionIndex == sectionIndex)
				return;

			// The section is saved while it is still CurrentXmlSection, before the index changes.
			Main.SaveIniValues(CurrentXmlSection);
			
			Main.Dispose();

			MySettings.SetupWizard.SectionIndex = sectionIndex;

			m_sectionJump = null;

			ShowSection();

			if (m_back != null) ShowButtons(m_back, m_default, m_next);
		}

		/// <summary>
		/// Returns to index 0 whatever the mode, saving the current section first; the buttons are
		/// not refreshed here.
		/// </summary>
		public void GoToStartSection()
		{
			Main.SaveIniValues(CurrentXmlSection);

			Main.Dispose();

			MySettings.SetupWizard.SectionIndex = 0;

			m_sectionJump = null;

			ShowSection();
		}

		public void GoToPreviousSection()
		{
			// Values are saved even at index 0, where nothing else happens.
			Main.SaveIniValues(CurrentXmlSection);

			if (MySettings.SetupWizard.SectionIndex > 0)
			{
				Main.Dispose();

				// A question's jump leads forward only; going back ignores it.
				m_sectionJump = null;

				GoToPreviousSectionMode();

				ShowSection();
			}
		}

		/// <summary>
		/// Saves, then moves forward only when the current section is not the last one.
		/// </summary>
		public void GoToNextSection()
		{
			Main.SaveIniValues(CurrentXmlSection);

			if (MySettings.SetupWizard.SectionIndex < XmlSectionList.Count - 1)
			{
				Main.Dispose();

				GoToNextSectionMode();

				// The jump is cleared only after GoToNextSectionMode because IsValidSection reads
				// it to pick the target; clearing it first would stop the move at the next section
				// of the current mode.
				m_sectionJump = null;

				ShowSection();
			}
		}

		/// <summary>
		/// Follows a user selection in the list view. UpdateSectionListView detaches this handler
		/// while it selects items itself, so a selection made in code does not start another move.
		/// </summary>
		void SectionListView_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (Globals.SectionListView.SelectedIndices.Count > 0)
			{
				GoToSection(Globals.SectionListView.SelectedIndices[0]);
			}
		}

		/// <summary>
		/// Returns the index of the first BitmapNameArray entry found inside name, ignoring case,
		/// or 0 when none is found. Order matters: "section" is tested first, so any name
		/// containing it gets 0. Example: "Audio Settings" matches "audio" at index 1.
		/// </summary>
		int GetBitmapIndex(string name)
		{
			for (int i = 0; i < BitmapNameArray.Length; i++)
			{
				string bitmap = BitmapNameArray[i];

				if (name.IndexOf(bitmap, StringComparison.CurrentCultureIgnoreCase) >= 0)
				{
					return i;
				}
			}

			return 0;
		}

		/// <summary>
		/// Fills listView with one item per section, in list order, so item indices equal section
		/// indices when XmlSectionList is passed. Any previous image list is disposed and replaced.
		/// </summary>
		public void CreateSectionListView(ListView listView, List<XmlSection> xmlSectionList)
		{
			listView.SuspendLayout();

			if (listView.SmallImageList != null)
			{
				listView.SmallImageList.Dispose();
				listView.SmallImageList = null;
			}

			listView.SmallImageList = new ImageList();
			listView.SmallImageList.ColorDepth = ColorDepth.Depth32Bit;
			// The icon side is FontSize × 14, truncated: a FontSize of 1.0 gives 14 pixels and 1.5
			// gives 21.
			listView.SmallImageList.ImageSize = new Size((int)(Settings.SetupWizard.FontSize * 14), (int)(Settings.SetupWizard.FontSize * 14));
			listView.SmallImageList.Images.AddRange(BitmapArray);

			listView.Items.Clear();
			// Text is 8 points times FontSize, so it scales along with the icons.
			listView.Font = new Font("Verdana", 8 * Settings.SetupWizard.FontSize, FontStyle.Regular, GraphicsUnit.Point);
			foreach (XmlSection xmlSection in xmlSectionList)
			{
				listView.Items.Add(xmlSection.Translation, GetBitmapIndex(xmlSection.Name));
			}

			listView.ResumeLayout();

			// A width of -2 asks WinForms to auto-size the column.
			listView.Columns[0].Width = -2;
		}

		/// <summary>
		/// Rebuilds the list view only when Settings.SetupWizard.NeedsRefresh is set, resetting the
		/// flag first. It then selects SectionIndex and scrolls to it when the index is within the
		/// item count.
		/// </summary>
		public void UpdateSectionListView()
		{
			// Detached first so the selection changes below do not re-enter GoToSection. Removing
			// a handler that is not attached is harmless, so this pair leaves exactly one
			// subscription.
			Globals.SectionListView.SelectedIndexChanged -= SectionListView_SelectedIndexChanged;

			if (Settings.SetupWizard.NeedsRefresh)
			{
				Settings.SetupWizard.NeedsRefresh = false;

				CreateSectionListView(Globals.SectionListView, XmlSectionList);
			}

			if (Globals.SectionListView.Items.Count > 0 && MySettings.SetupWizard.SectionIndex < Globals.SectionListView.Items.Count)
			{
				// Clearing before Add leaves a single selected item, so SelectedItems[0] is the
				// current section.
				Globals.SectionListView.SelectedIndices.Clear();
				Globals.SectionListView.SelectedIndices.Add(MySettings.SetupWizard.SectionIndex);
				Globals.SectionListView.SelectedItems[0].EnsureVisible();
			}

			Globals.SectionListView.SelectedIndexChanged += SectionListView_SelectedIndexChanged;
		}

		/// <summary>
		/// Rebuilds the current section in place and keeps the scroll position. The left panel
		/// width follows FontSize at 160 per unit, so 1.5 gives 240. The old position is clamped to
		/// the rebuilt panel's scroll range.
		/// </summary>
		public void RefreshControls()
		{
			Globals.LeftPanel.Width = (int)(Settings.SetupWizard.FontSize * 160);

			int position = Globals.MainPanel.VerticalScroll.Value;
			
			Main.SaveIniValues(CurrentXmlSection);
			
			Main.Dispose();

			ShowSection();

			Globals.MainPanel.VerticalScroll.Value = MathTools.Clamp(position, Globals.MainPanel.VerticalScroll.Minimum, Globals.MainPanel.VerticalScroll.Maximum);
		}

		/// <summary>
		/// Enables back above index 0, next below the last index, and default when any setting of
		/// the current section has a Default.
		/// </summary>
		public void ShowButtons(ToolStripButton back, ToolStripButton def, ToolStripButton next)
		{
			m_back = back;
			m_default = def;
			m_next = next;
			back.Enabled = MySettings.SetupWizard.SectionIndex > 0;
			def.Enabled = CurrentXmlSection.XmlSettingList.Exists(xmlSetting => xmlSetting.Default != null);
			next.Enabled = MySettings.SetupWizard.SectionIndex < XmlSectionList.Count - 1;
		}

		/// <summary>
		/// Applies defaults to the current section's controls in the main panel.
		/// </summary>
		public void SetSectionDefaults()
		{
			Main.SetDefaults(Globals.MainPanel, CurrentXmlSection);
		}

		/// <summary>
		/// Writes defaults for every section through Main.SaveIniDefaults without touching the
		/// panel.
		/// </summary>
		public void SetAllSectionDefaults()
		{
			foreach (XmlSection xmlSection in XmlSectionList)
			{
				Main.SaveIniDefaults(xmlSection);
			}
		}

		/// <summary>
		/// Saves the main panel's contents as an image file: a white bitmap the size of its display
		/// rectangle, with each child control that is not disposed drawn at its own bounds.
		/// </summary>
		public static void TakeSnapshot(string fileName)
		{
			using (Bitmap bitmap = new Bitmap(Globals.MainPanel.DisplayRectangle.Width, Globals.MainPanel.DisplayRectangle.Height))
			{
                using (Graphics g = Graphics.FromImage(bitmap))
                {
                    g.Clear(Color.White);
                }
				foreach (Control control in Globals.MainPanel.Controls)
				{
					if (!control.IsDisposed)
					{
						control.DrawToBitmap(bitmap, control.Bounds);
					}
				}
				bitmap.Save(fileName);
			}
		}

		/// <summary>
		/// Exports every section to index.htm under path, with one snapshot per section in the
		/// images folder there. It moves SectionIndex through the list so that CurrentXmlSection
		/// and GetCurrentXmlSectionFileName follow each section, then restores the starting index
		/// and shows that section again.
		/// </summary>
		public void GenerateHTML(string path)
		{
			List<string> lines = new List<string>();

			string imagesPath = Path.Combine(path, "images");
			int startIndex = MySettings.SetupWizard.SectionIndex;

			if (!Directory.Exists(imagesPath))
			{
				Directory.CreateDirectory(imagesPath);
			}

			Dorsarix.FrontEnd.Globals.GetResource("SetupWizard.SetupWizard", "regonly").Save(Path.Combine(imagesPath, "regonly.png"), System.Drawing.Imaging.ImageFormat.Png);
			Dorsarix.FrontEnd.Globals.GetResource("SetupWizard.SetupWizard", "help").Save(Path.Combine(imagesPath, "help.png"), System.Drawing.Imaging.ImageFormat.Png);

			lines.Add("<html>");
			lines.Add("<head>");
			lines.Add("<meta http-equiv=\"Content-Type\" content=\"text/html; charset=utf-8\">");
			lines.Add("<title>SetupWizard</title>");
			lines.Add("</head>");
			lines.Add("<body>");
			lines.Add("<h1>Index</h1><hr>");
			lines.Add("<ul>");
			foreach (XmlSection xmlSection in XmlSectionList)
			{
				// The index is set only so GetCurrentXmlSectionFileName names this section; the
				// second loop uses the same name as the anchor.
				MySettings.SetupWizard.SectionIndex = XmlSectionList.IndexOf(xmlSection);

				string fileName = GetCurrentXmlSectionFileName();

				lines.Add(String.Format("   <li><a href=\"#{0}\">{1}</a></li>", fileName, xmlSection.Name));
			}
			lines.Add("</ul>");
			lines.Add("<table border=\"1\" width=\"100%\" cellpadding=\"4\" cellspacing=\"0\">");
			foreach (XmlSection xmlSection in XmlSectionList)
			{
				MySettings.SetupWizard.SectionIndex = XmlSectionList.IndexOf(xmlSection);

				string anchorName	= GetCurrentXmlSectionFileName();
				string imageName	= GetCurrentXmlSectionFileName() + ".png";

				// Save image
				ShowSection();
				// Invalidate plus DoEvents lets the new controls paint before TakeSnapshot draws
				// them.
				Globals.MainPanel.Invalidate();
				Application.DoEvents();
				TakeSnapshot(Path.Combine(imagesPath, imageName));

				// Save description
				lines.Add("   <tr>");
				// The image tag carries the panel's display size, which matches the bitmap that
				// TakeSnapshot made.
				lines.Add(String.Format("       <td valign=\"top\"><img border=\"0\" src=\"images/{0}\" width=\"{1}\" height=\"{2}\"></td>", imageName, Globals.MainPanel.DisplayRectangle.Width, Globals.MainPanel.DisplayRectangle.Height));
				lines.Add("       <td valign=\"top\">");
				lines.Add(String.Format("       <h1><a name=\"{0}\">{1}</a></h1>", anchorName, xmlSection.Name));
				// Carriage returns in descriptions become <br> line breaks; the rest of the text
				// is written unchanged.
				lines.Add(String.Format("       <p>{0}</p>", xmlSection.Description.Replace("\r", "<br>")));
				foreach (XmlSetting xmlSetting in xmlSection.XmlSettingList)
				{
					// Only settings that have a description are listed.
					if (!String.IsNullOrEmpty(xmlSetting.Description))
					{
						lines.Add(String.Format("       <h3><img border=\"0\" src=\"images/{0}\" width=\"16\" height=\"16\"> {1}</h3>", xmlSetting.RegOnly ? "regonly.png" : "help.png", xmlSetting.Name));
						lines.Add(String.Format("       <p>{0}</p>", xmlSetting.Description.Replace("\r", "<br>")));

						if (xmlSetting.XmlOptionList.Count > 0)
						{
							// Link-style types list each option's Url as a link; other types list
							// option names and mark the one equal to Default.
							switch (xmlSetting.Type.ToLower())
							{
								case "themedownload":
								case "links":
									lines.Add("       <ul>");
									foreach (XmlOption xmlOption in xmlSetting.XmlOptionList)
									{
										lines.Add(String.Format("          <li><a target=\"_blank\" href=\"{0}\">{1}</a></li>", xmlOption.Url, xmlOption.Name));
									}
									lines.Add("       </ul>");
									break;
								default:
									lines.Add("       <p><b>Options:</b></p>");
									lines.Add("       <ul>");
									foreach (XmlOption xmlOption in xmlSetting.XmlOptionList)
									{
										lines.Add(String.Format("          <li>{0}</li>", xmlOption.Name + (xmlSetting.Default == xmlOption.Name ? " <b>(Default)</b>" : "")));
									}
									lines.Add("       </ul>");
									break;
							}
						}
						else if (!String.IsNullOrEmpty(xmlSetting.Default))
						{
							lines.Add("       <p><b>Default:</b></p>");
							lines.Add("       <ul>");
							switch (xmlSetting.Type.ToLower())
							{
								// For the vkkey and dikey types the default is parsed as a uint
								// and shown through KeyCodes.
								case "vkkey":	lines.Add(String.Format("          <li>{0}</li>", KeyCodes.KeyToString(StringTools.FromString<uint>(xmlSetting.Default)))); break;
								case "dikey":	lines.Add(String.Format("          <li>{0}</li>", KeyCodes.DIKToString(StringTools.FromString<uint>(xmlSetting.Default)))); break;
								default:		lines.Add(String.Format("          <li>{0}</li>", xmlSetting.Default)); break;
							}
							lines.Add("       </ul>");
						}
					}
				}
				lines.Add("       </td>");
				lines.Add("   </tr>");

				// Each section's controls are disposed before the next one is shown, as the
				// navigation methods do.
				Main.Dispose();
			}
			lines.Add("</table>");
			lines.Add(String.Format("<center><p>Generated by {0} Setup Wizard {1} - Written By Alex Morgan (<a target=\"_blank\" href=\"http://frontend-tools.example/\">FrontEnd Tools</a>)</p></center>", MySettings.Options.AppName, MySettings.Options.Version));
			lines.Add("</body>");
			lines.Add("</html>");

			File.WriteAllLines(Path.Combine(path, "index.htm"), lines.ToArray());

			// Restores the section the user was on.
			MySettings.SetupWizard.SectionIndex = startIndex;
			ShowSection();
			Globals.MainPanel.Invalidate();
		}

		/// <summary>
		/// Builds a file and anchor name from the current section's name: slashes and spaces are
		/// removed, the text is lower-cased, then passed through FileIO.RemoveInvalidPathChars.
		/// Example: "Audio / Video" becomes "audiovideo". Names that differ only in these
		/// characters give the same result.
		/// </summary>
		public string GetCurrentXmlSectionFileName()
		{
			string fileName = CurrentXmlSection.Name;
			fileName = fileName.Replace("/", "");
			fileName = fileName.Replace(" ", "");
			fileName = fileName.ToLower();
			fileName = FileIO.RemoveInvalidPathChars(fileName);

			return fileName;
		}

		/// <summary>
		/// Builds the candidates for the custom list. A section qualifies when its Mode is none of
		/// "All", "Basic", "Custom" or "Search" (compared exactly, so a null Mode qualifies) and
		/// its name has no "?". A candidate that shares its name with the previous candidate is
		/// skipped. Example: Paths, Paths, Input gives Paths, Input.
		/// </summary>
		public List<XmlSection> GetCustomXmlSectionList()
		{
			List<XmlSection> customXmlSectionList = new List<XmlSection>();

			string previousName = null;

			foreach (XmlSection xmlSection in XmlSectionList)
			{
				if (xmlSection.Mode != "All" &&
					xmlSection.Mode != "Basic" &&
					xmlSection.Mode != "Custom" &&
					xmlSection.Mode != "Search" &&
					xmlSection.Name.LastIndexOf("?") == -1)
				{
					if (previousName != null)
					{
						if (xmlSection.Name != previousName)
						{
							customXmlSectionList.Add(xmlSection);
						}
					}
					else
					{
						customXmlSectionList.Add(xmlSection);
					}
					previousName = xmlSection.Name;
				}
			}

			return customXmlSectionList;
		}

		/// <summary>
		/// Uses the same candidate rules as GetCustomXmlSectionList. It then keeps a candidate when
		/// any term occurs, ignoring case, in its Name or Translation, or else in the Name or
		/// Translation of one of its settings. An empty term array keeps nothing. Example: the term
		/// "joy" keeps a section Input that has a setting Joystick.
		/// </summary>
		public List<XmlSection> GetSearchXmlSectionList(string[] searchNameArray)
		{
			List<XmlSection> searchXmlSectionList = new List<XmlSection>();

			bool add;
			string previousName = null;
			
			foreach (XmlSection xmlSection in XmlSectionList)
			{
				add = false;
				if (xmlSection.Mode != "All" &&
					xmlSection.Mode != "Basic" &&
					xmlSection.Mode != "Custom" &&
					xmlSection.Mode != "Search" &&
					xmlSection.Name.LastIndexOf("?") == -1)
				{
					if (previousName != null)
					{
						if (xmlSection.Name != previousName)
						{
							add = true;
						}
					}
					else
					{
						add = true;
					}

					if (add)
					{
						bool found = false;

						foreach (string search in searchNameArray)
						{
							if (xmlSection.Name.ToLower().Contains(search.ToLower()))
							{
								found = true;
								break;
							}
							if (xmlSection.Translation.ToLower().Contains(search.ToLower()))
							{
								found = true;
								break;
							}
						}

						if (!found)
						{
							foreach (XmlSetting xmlSetting in xmlSection.XmlSettingList)
							{
								foreach (string search in searchNameArray)
								{
									if (xmlSetting.Name.ToLower().Contains(search.ToLower()))
									{
										found = true;
										break;
									}
									if (xmlSetting.Translation.ToLower().Contains(search.ToLower()))
									{
										found = true;
										break;
									}
								}
							}
						}

						if (found)
						{
							searchXmlSectionList.Add(xmlSection);
						}
					}
					// previousName advances for every candidate, even one the search rejects, so a
					// rejected section still hides a same-named section right after it.
					previousName = xmlSection.Name;
				}
			}

			return searchXmlSectionList;
		}

		public void SaveSettings()
		{
			Main.SaveIniValues(CurrentXmlSection);
		}

		/// <summary>
		/// Picks the language code before loading. It is null when the app is not multilingual;
		/// otherwise it is the code for the General/Language value in the ini file, falling back to
		/// "en" when that name has no code.
		/// </summary>
		public bool TryReadXmlFile()
		{
			string languageCode = null;

			if (MySettings.Options.MultiLingual)
			{
				string languageName = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read("General", "Language");

				if (!Language.TryGetLanguageIniNameToCode(languageName, out languageCode))
				{
					languageCode = "en";
				}
			}

			return TryReadXmlFile(languageCode);
		}

		/// <summary>
		/// Parses the XML file and appends to XmlSectionList without clearing it first. A null
		/// languageCode uses XmlFileName; otherwise XmlFileName_MultiLingual is formatted with the
		/// code. Both names are resolved under the config folder.
		/// </summary>
		public bool TryReadXmlFile(string languageCode)
		{
			XmlReader xmlReader = null;
			XmlElement xmlElement = XmlElement.Nothing;

			XmlSection xmlSection = null;
			XmlSetting xmlSetting = null;
			XmlOption xmlOption = null;
			XmlDefault xmlDefault = null;

			// Attributes of the current element, keyed by lower-cased name; missing keys read as
			// null, so absent attributes reach the constructors as null.
			Hashtable hashTable = new Hashtable();

			try
			{
				string xmlFileName = (languageCode == null ? MySettings.Options.XmlFileName : String.Format(MySettings.Options.XmlFileName_MultiLingual, languageCode));
				XmlReaderSettings xmlReaderSettings = new XmlReaderSettings();
				// DTDs are parsed, but with XmlResolver null no external files or URLs are
				// fetched.
				xmlReaderSettings.DtdProcessing = DtdProcessing.Parse;
				xmlReaderSettings.XmlResolver = null;
				xmlReader = XmlReader.Create(Path.Combine(Dorsarix.FrontEnd.Settings.Folders.Config, xmlFileName), xmlReaderSettings);
				// This first Read moves onto the first node, and the loop's own Read then steps
				// past it unexamined.
				xmlReader.Read();
				while (xmlReader.Read())
				{
					switch (xmlReader.NodeType)
					{
						case XmlNodeType.Element:

							switch (xmlReader.LocalName.ToLower())
							{
								case "section":	xmlElement = XmlElement.Section;	break;
								case "setting":	xmlElement = XmlElement.Setting;	break;
								case "option":	xmlElement = XmlElement.Option;		break;
								case "default":	xmlElement = XmlElement.Default;	break;
								default:		xmlElement = XmlElement.Nothing;	break;
							}

							// The table is cleared only when the element has attributes; an
							// element without any leaves the previous element's values in place
							// for the switch below.
							if (xmlReader.HasAttributes)
							{
								hashTable.Clear();

								while (xmlReader.MoveToNextAttribute())
								{
									// Two attributes that differ only in case make Add throw,
									// which the catch reports as a load failure.
									hashTable.Add(xmlReader.Name.ToLower(), xmlReader.Value);
								}
							}

							// Nesting comes from order alone, since end tags are ignored: a
							// setting joins the last section read, an option the last setting, and
							// a default the last option. A child that appears before any parent
							// throws and fails the load.
							switch (xmlElement)
							{
								case XmlElement.Section:
									xmlSection = new XmlSection (
										(string)hashTable["name"],
										(string)hashTable["translation"],
										(string)hashTable["type"],
										(string)hashTable["mode"],
										(string)hashTable["description"]);
									XmlSectionList.Add(xmlSection);
									break;
								case XmlElement.Setting:
									xmlSetting = new XmlSetting(
										(string)hashTable["name"],
										(string)hashTable["translation"],
										(string)hashTable["default"],
										(string)hashTable["type"],
										(string)hashTable["filter"],
										(string)hashTable["inisection"],
										(string)hashTable["ininame"],
										(string)hashTable["regonly"],
										(string)hashTable["description"]);
									xmlSection.XmlSettingList.Add(xmlSetting);
									break;
								case XmlElement.Option:
									xmlOption = new XmlOption(
										xmlSetting,
										(string)hashTable["name"],
										(string)hashTable["translation"],
										(string)hashTable["ininame"],
										(string)hashTable["url"],
										(string)hashTable["description"],
										(string)hashTable["jump"]);
									xmlSetting.AddXmlOption(xmlOption);
									break;
								case XmlElement.Default:
									xmlDefault = new XmlDefault(
										(string)hashTable["name"],
										(string)hashTable["translation"],
										(string)hashTable["value"]);
									xmlOption.AddDefault(xmlDefault);
									break;
							}

							// Moves the reader back from the last attribute to the element so the
							// next Read continues from there.
							xmlReader.MoveToElement();

							break;
						case XmlNodeType.EndElement:

							break;
					}
				}
			}
			catch (Exception exception)
			{
				// Errors are reported through ShowError and false is returned; sections already
				// appended stay in XmlSectionList.
				ShowError(exception.Message);

				return false;
			}
			finally
			{
				// The reader is closed both on success and on failure.
				if (xmlReader != null)
				{
					xmlReader.Close();
					xmlReader = null;
				}
			}

			return true;
		}

		/// <summary>
		/// Writes XmlSectionList in the layout TryReadXmlFile parses, as UTF-8 with tab
		/// indentation, under a config root that carries the version and the language name for
		/// languageCode. Translation attributes are left out when languageCode is "en", and
		/// optional attributes are left out when null; regonly is written only when true.
		/// </summary>
		public bool TryWriteXmlFile(string fileName, string languageCode)
		{
			XmlTextWriter xmlTextWriter = null;
			string languageName = null;

			Language.TryGetLanguageCodeToName(languageCode, out languageName);

			try
			{
				xmlTextWriter = new XmlTextWriter(fileName, System.Text.Encoding.UTF8);
				xmlTextWriter.Formatting = Formatting.Indented;
				xmlTextWriter.IndentChar = '\t';
				xmlTextWriter.Indentation = 1;

				xmlTextWriter.WriteStartDocument();

				xmlTextWriter.WriteStartElement("config");
				xmlTextWriter.WriteAttributeString("version", MySettings.Options.Version);
				xmlTextWriter.WriteAttributeString("language", languageName);

				foreach (XmlSection xmlSection in XmlSectionList)
				{
					xmlTextWriter.WriteStartElement("section");
					xmlTextWriter.WriteAttributeString("name", xmlSection.Name);
					if (languageCode != "en")
					{
						xmlTextWriter.WriteAttributeString("translation", xmlSection.Translation);
					}
					if (xmlSection.Type != null)
					{
						xmlTextWriter.WriteAttributeString("type", xmlSection.Type);
					}
					if (xmlSection.Mode != null)
					{
						xmlTextWriter.WriteAttributeString("mode", xmlSection.Mode);
					}
					xmlTextWriter.WriteAttributeString("description", xmlSection.Description);

					foreach (XmlSetting xmlSetting in xmlSection.XmlSettingList)
					{
						xmlTextWriter.WriteStartElement("setting");
						xmlTextWriter.WriteAttributeString("name", xmlSetting.Name);
						if (languageCode != "en")
						{
							xmlTextWriter.WriteAttributeString("translation", xmlSetting.Translation);
						}
						if (xmlSetting.Default != null)
						{
							xmlTextWriter.WriteAttributeString("default", xmlSetting.Default);
						}
						xmlTextWriter.WriteAttributeString("type", xmlSetting.Type);
						if (xmlSetting.Filter != null)
						{
							xmlTextWriter.WriteAttributeString("filter", xmlSetting.Filter);
						}
						if (xmlSetting.IniSection != null)
						{
							xmlTextWriter.WriteAttributeString("inisection", xmlSetting.IniSection);
						}
						if (xmlSetting.IniName != null)
						{
							xmlTextWriter.WriteAttributeString("ininame", xmlSetting.IniName);
						}
						if (xmlSetting.RegOnly)
						{
							xmlTextWriter.WriteAttributeString("regonly", "true");
						}
						xmlTextWriter.WriteAttributeString("description", xmlSetting.Description);

						foreach (XmlOption xmlOption in xmlSetting.XmlOptionList)
						{
							xmlTextWriter.WriteStartElement("option");
							xmlTextWriter.WriteAttributeString("name", xmlOption.Name);
							if (languageCode != "en")
							{
								xmlTextWriter.WriteAttributeString("translation", xmlOption.Translation);
							}
							if (xmlOption.IniName != null)
							{
								xmlTextWriter.WriteAttributeString("ininame", xmlOption.IniName);
							}
							if (xmlOption.Url != null)
							{
								xmlTextWriter.WriteAttributeString("url", xmlOption.Url);
							}
							if (xmlOption.Description != null)
							{
								xmlTextWriter.WriteAttributeString("description", xmlOption.Description);
							}
							if (xmlOption.Jump != null)
							{
								xmlTextWriter.WriteAttributeString("jump", xmlOption.Jump);
							}

							foreach (XmlDefault xmlDefault in xmlOption.XmlDefaultList)
							{
								xmlTextWriter.WriteStartElement("default");
								xmlTextWriter.WriteAttributeString("name", xmlDefault.Name);
								if (languageCode != "en")
								{
									xmlTextWriter.WriteAttributeString("translation", xmlDefault.Translation);
								}
								xmlTextWriter.WriteAttributeString("value", xmlDefault.Value);
								xmlTextWriter.WriteEndElement();
							}

							xmlTextWriter.WriteEndElement();
						}

						xmlTextWriter.WriteEndElement();
					}

					xmlTextWriter.WriteEndElement();
				}

				xmlTextWriter.WriteEndElement();

				xmlTextWriter.WriteEndDocument();
			}
			catch (Exception exception)
			{
				ShowError(exception.Message);

				return false;
			}
			finally
			{
				if (xmlTextWriter != null)
				{
					// Close flushes the file and runs on both paths; on failure, false is returned
					// after ShowError.
					xmlTextWriter.Close();
					xmlTextWriter = null;
				}
			}

			return true;
		}
        #endregion

        #region Public Properties
		/// <summary>
		/// Read by IsValidSection while moving forward; the navigation methods clear the field
		/// behind it.
		/// </summary>
		public string SectionJump
		{
			get { return m_sectionJump; }
			set { m_sectionJump = value; }
		}
		#endregion

		#region Public Methods
		/// <summary>
		/// Disposes the section controls and stores the names from the custom and search lists in
		/// MySettings, in the form AddCustomArray and AddSearchArray take back. The arrays match
		/// the lists in length, so an empty list stores an empty array.
		/// </summary>
		public void Dispose()
		{
			Main.Dispose();

			MySettings.SetupWizard.CustomArray = new string[CustomXmlSectionList.Count];
			for (int i = 0; i < CustomXmlSectionList.Count; i++)
			{
				MySettings.SetupWizard.CustomArray[i] = CustomXmlSectionList[i].Name;
			}

			MySettings.SetupWizard.SearchArray = new string[SearchXmlSectionList.Count];
			for (int i = 0; i < SearchXmlSectionList.Count; i++)
			{
				MySettings.SetupWizard.SearchArray[i] = SearchXmlSectionList[i].Name;
			}
		}
		#endregion

		#region XmlSectionManager Members
		/// <summary>
		/// Every section in file order; SectionIndex indexes into this list.
		/// </summary>
		public List<XmlSection> XmlSectionList;
		/// <summary>
		/// Sections chosen by the custom and search rules; IsValidSection accepts their members in
		/// the matching mode.
		/// </summary>
		public List<XmlSection> CustomXmlSectionList;
		public List<XmlSection> SearchXmlSectionList;

		/// <summary>
		/// Icons for the section list, parallel to BitmapNameArray: both hold 28 entries in the
		/// same order, and entry 0 is the fallback for names with no match. Reordering one array
		/// without the other mismatches the icons.
		/// </summary>
		public Bitmap[] BitmapArray = new Bitmap[]
		{
			SetupWizard.section, SetupWizard.audio, SetupWizard.custom, SetupWizard.defaults, SetupWizard.display,
			SetupWizard.download, SetupWizard.emulator, SetupWizard.filter, SetupWizard.finished, SetupWizard.ralverix,
			SetupWizard.html, SetupWizard.input, SetupWizard.karaoke, SetupWizard.language, SetupWizard.mame,
			SetupWizard.multimedia, SetupWizard.news, SetupWizard.online, SetupWizard.paths, SetupWizard.plugin,
			SetupWizard.radio, SetupWizard.screensaver, SetupWizard.search, SetupWizard.tablet, SetupWizard.theme,
			SetupWizard.tools, SetupWizard.verify, SetupWizard.welcome
		};

		public string[] BitmapNameArray = new string[]
		{
			"section", "audio", "custom", "defaults", "display",
			"download", "emulator", "filter", "finished", "ralverix",
			"html", "input", "karaoke", "language", "mame",
			"multimedia", "news", "online", "paths", "plugin",
			"radio", "screensaver", "search", "tablet", "theme",
			"tools", "verify", "welcome"
		};

		/// <summary>
		/// The section at SectionIndex; an index outside the list throws
		/// ArgumentOutOfRangeException, so every method that uses this property depends on the
		/// index staying in range.
		/// </summary>
		public XmlSection CurrentXmlSection
		{
			get { return XmlSectionList[MySettings.SetupWizard.SectionIndex]; }
		}
		#endregion
	}
}
