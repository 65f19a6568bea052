/*
 * Drives XmlSectionManager through the wizard's pages. The wizard XML sits in a temporary CONFIG
 * folder, and a real shown Form, Panel and ListView are stored in the static Globals so each page
 * is drawn as it would be in the window. The constructor resets the shared static settings to
 * Basic mode, index 0 and no search text, then reads the XML. Each test moves between pages with
 * GoToNextSection, GoToSection, a section-list selection or GoToNextSectionMode, then checks the
 * current section, the page's controls, the toolbar buttons or the INI files. The tests share
 * those statics, so they belong to the "010 statics" xUnit collection, whose tests never run in
 * parallel.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Dorsarix.Tools;
using SetupWizard;
using Xunit;
using FrontEndGlobals = Dorsarix.FrontEnd.Globals;
using FrontEndSettings = Dorsarix.FrontEnd.Settings;

namespace SetupWizard.Tests
{
    /// <summary>
    /// The wizard's pages as the window drives them: the XML is read from a CONFIG folder made
    /// here, the page is drawn into a panel, and the toolbar moves go through XmlSectionManager.
    /// </summary>
    [Collection("010 statics")]
    public class WizardPageTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for every test, so the GUID gives each test its own folder
        /// and INI files.
        /// </summary>
        readonly string m_folder = Path.Combine(Path.GetTempPath(), "010-pages-" + Guid.NewGuid().ToString("N"));
        readonly Form m_form = new Form();
        readonly Panel m_panel = new Panel { Width = 600, Height = 400 };

        /// <summary>
        /// Section indexes the tests rely on: 0 Welcome, 1 Display, 2 Sound, 3 Remote?, 4 Remote
        /// Keys, 5 Network, 6 Custom Sections, 7 Search Sections, 8 Finished. Only Welcome and
        /// Finished use mode All.
        /// </summary>
        const string Xml = @"<?xml version=""1.0"" encoding=""utf-8""?>
<config version=""3.1.5"">
  <section name=""Welcome"" mode=""All"" description=""start"" />
  <section name=""Display"" mode=""Basic"" description=""screen"">
    <setting name=""Title Text"" type=""textbox"" inisection=""General"" ininame=""TitleText"" description=""d"" />
    <setting name=""Screen Mode"" default=""Window"" type=""combobox"" inisection=""General"" ininame=""ScreenMode"" description=""d"">
      <option name=""Full Screen"" ininame=""FullScreen"" />
      <option name=""Window"" ininame=""Window"" />
    </setting>
    <setting name=""Show"" type=""flags"" inisection=""General"" ininame=""ShowItems"" description=""d"">
      <option name=""Clock"" ininame=""CLOCK"" />
      <option name=""Weather"" ininame=""WEATHER"" />
    </setting>
    <setting name=""Up Key"" type=""textbox"" inisection=""Keyboard"" ininame=""Up"" description=""d"" />
  </section>
  <section name=""Sound"" mode=""Advanced"" description=""a"" />
  <section name=""Remote?"" mode=""Basic"" description=""q"">
    <setting name=""Remote"" default=""No"" type=""question"" description=""d"">
      <option name=""Yes"" ininame=""True"" jump=""Remote Keys"" />
      <option name=""No"" ininame=""False"" jump=""Finished"" />
    </setting>
  </section>
  <section name=""Remote Keys"" mode=""Basic"" description=""r"" />
  <section name=""Network"" mode=""Advanced"" description=""n"">
    <setting name=""Server Name"" type=""textbox"" inisection=""Network"" ininame=""Server"" description=""d"" />
  </section>
  <section name=""Custom Sections"" type=""custom"" mode=""Custom"" description=""c"" />
  <section name=""Search Sections"" type=""search"" mode=""Search"" description=""s"" />
  <section name=""Finished"" mode=""All"" description=""f"" />
</config>";

        public WizardPageTests()
        {
            Directory.CreateDirectory(m_folder);
            // The INI names English as the language, matching the _en suffix that the
            // argument-free TryReadXmlFile at the end must find.
            File.WriteAllText(Path.Combine(m_folder, "SetupWizard_en.xml"), Xml);
            File.WriteAllText(Path.Combine(m_folder, "RalveRix.ini"), "[General]\r\nLanguage=English\r\n");
            FrontEndSettings.Folders.Config = m_folder;
            FrontEndGlobals.RalveRixIniFile = new IniFile(Path.Combine(m_folder, "RalveRix.ini"));
            // CustomInput.ini is only given a path here. The first test expects the Keyboard
            // setting to be written there.
            FrontEndGlobals.CustomInputIniFile = new IniFile(Path.Combine(m_folder, "CustomInput.ini"));
            Globals.MainPanel = m_panel;
            Globals.LeftPanel = new Panel();
            // Details view with one column, so each section can be listed as a row. The tests
            // select rows 4 and 8 by index.
            Globals.SectionListView = new ListView { View = View.Details };
            Globals.SectionListView.Columns.Add("Section");
            m_form.Controls.Add(m_panel);
            m_form.Controls.Add(Globals.SectionListView);
            // Showing the form gives the panel and list window handles, as they have in the
            // running window.
            m_form.Show();
            // These statics outlive each test, so they are reset here before the manager is built.
            FrontEndSettings.SetupWizard.NeedsRefresh = true;
            MySettings.SetupWizard.WizardMode = WizardMode.Basic;
            MySettings.SetupWizard.SectionIndex = 0;
            MySettings.SetupWizard.SearchText = string.Empty;
            Globals.XmlSectionManager = new XmlSectionManager();
            // Fails setup early if the XML cannot be read, so test failures point at page logic
            // rather than file loading.
            Assert.True(Globals.XmlSectionManager.TryReadXmlFile());
        }

        public void Dispose()
        {
            // Main is released before the form and INI handles. The folder is deleted last.
            Main.Dispose();
            m_form.Dispose();
            FrontEndGlobals.RalveRixIniFile.Dispose();
            FrontEndGlobals.CustomInputIniFile.Dispose();
            Directory.Delete(m_folder, true);
        }

        /// <summary>
        /// Looks a setting's control up by its setting name on the current page. The name is the
        /// assert message, so a missing control reports which one.
        /// </summary>
        static T Find<T>(string settingName) where T : Control
        {
            T control = null;
            Assert.True(Dorsarix.FrontEnd.FormControls.TryGetControl(Globals.MainPanel, settingName, ref control), settingName);
            return control;
        }

        [Fact]
        public void PageValuesLandInTheIniFilesWhenTheUserMovesOn()
        {
            XmlSectionManager manager = Globals.XmlSectionManager;
            // From Welcome (index 0), Basic mode skips nothing before Display (index 1).
            manager.GoToNextSection();
            Assert.Equal("Display", manager.CurrentXmlSection.Name);

            Find<TextBox>("Title Text").Text = "My Arcade";
            // Index 0 is the "Full Screen" option, whose ininame is FullScreen.
            Find<ComboBox>("Screen Mode").SelectedIndex = 0;
            // Item 1 is Weather, so ShowItems is expected to hold only WEATHER.
            Find<CheckedListBox>("Show").SetItemChecked(1, true);
            // Processes queued window messages before the next control is edited.
            Application.DoEvents();
            Find<TextBox>("Up Key").Text = "200";
            // Snapshot taken before leaving, because the page's controls are expected to be
            // disposed once the next page is drawn.
            Control[] displayControls = m_panel.Controls.Cast<Control>().ToArray();

            manager.GoToNextSection();
            Assert.All(displayControls, control => Assert.True(control.IsDisposed, control.Name));

            IniFile ralveRix = new IniFile(Path.Combine(m_folder, "RalveRix.ini"));
            IniFile customInput = new IniFile(Path.Combine(m_folder, "CustomInput.ini"));
            Assert.Equal("My Arcade", ralveRix.Read("General", "TitleText"));
            Assert.Equal("FullScreen", ralveRix.Read("General", "ScreenMode"));
            Assert.Equal("WEATHER", ralveRix.Read("General", "ShowItems"));
            // The Keyboard key goes to CustomInput.ini rather than RalveRix.ini, so it must be
            // absent here and present in the next assert.
            Assert.Null(ralveRix.Read("Keyboard", "Up"));
            Assert.Equal("200", customInput.Read("Keyboard", "Up"));
            ralveRix.Dispose();
            customInput.Dispose();

            // Coming back shows the stored values.
            manager.GoToPreviousSection();
            Assert.Equal("Display", manager.CurrentXmlSection.Name);
            Assert.Equal("My Arcade", Find<TextBox>("Title Text").Text);
            // The combo box shows the option name "Full Screen", not the stored ininame
            // FullScreen.
            Assert.Equal("Full Screen", Find<ComboBox>("Screen Mode").Text);
            Assert.True(Find<CheckedListBox>("Show").GetItemChecked(1));
        }

        /// <summary>
        /// Back, Default and Next as the window hands them to XmlSectionManager after a move.
        /// </summary>
        [Fact]
        public void BackDefaultAndNextFollowThePage()
        {
            XmlSectionManager manager = Globals.XmlSectionManager;
            ToolStripButton back = new ToolStripButton(), def = new ToolStripButton(), next = new ToolStripButton();
            // Encodes the three buttons as one string; for example "B-N" means Back and Next are
            // enabled and Default is disabled.
            Func<string> state = () => (back.Enabled ? "B" : "-") + (def.Enabled ? "D" : "-") + (next.Enabled ? "N" : "-");

            manager.ShowSection();
            manager.ShowButtons(back, def, next);
            // On the first page there is nowhere to go back to, and Welcome has no settings to
            // reset.
            Assert.Equal("--N", state());

            manager.GoToNextSection();
            manager.ShowButtons(back, def, next);
            // Display has settings, so Default is enabled along with Back and Next.
            Assert.Equal("BDN", state());

            // A click in the section list moves too.
            Globals.SectionListView.Items[1].Selected = false;
            // No ShowButtons call follows, yet the state changes, so the manager must act on the
            // buttons it was handed earlier. Remote Keys has no settings, so Default is disabled.
            Globals.SectionListView.Items[4].Selected = true;
            Assert.Equal("Remote Keys", manager.CurrentXmlSection.Name);
            Assert.Equal("B-N", state());

            Globals.SectionListView.Items[4].Selected = false;
            Globals.SectionListView.Items[8].Selected = true;
            Assert.Equal("Finished", manager.CurrentXmlSection.Name);
            // Finished is the last section (index 8), so Next is disabled.
            Assert.Equal("B--", state());
        }

        [Fact]
        public void TheAnswerPickedOnAQuestionPageChoosesTheNextPage()
        {
            XmlSectionManager manager = Globals.XmlSectionManager;
            manager.GoToSection(3);
            Assert.Equal("Remote?", manager.CurrentXmlSection.Name);
            RadioButton yes = null;
            // Finds the radio button belonging to the "Yes" option of the page's only setting.
            Assert.True(Dorsarix.FrontEnd.FormControls.TryGetControl(m_panel, manager.CurrentXmlSection.XmlSettingList[0].GetXmlOption("Yes"), ref yes));

            // Yes carries jump="Remote Keys", so the next move is expected to land there.
            yes.PerformClick();
            manager.GoToNextSection();

            Assert.Equal("Remote Keys", manager.CurrentXmlSection.Name);
        }

        /// <summary>
        /// Resets to index 0 and records each page that GoToNextSectionMode reaches until the last
        /// section is current.
        /// </summary>
        static List<string> Walk(XmlSectionManager manager)
        {
            List<string> names = new List<string>();
            MySettings.SetupWizard.SectionIndex = 0;
            names.Add(manager.CurrentXmlSection.Name);
            while (MySettings.SetupWizard.SectionIndex < manager.XmlSectionList.Count - 1)
            {
                manager.GoToNextSectionMode();
                // Clearing the jump after each move keeps the walk to the mode's file order rather
                // than a question's answer.
                manager.SectionJump = null;
                names.Add(manager.CurrentXmlSection.Name);
            }
            return names;
        }

        [Fact]
        public void BasicAndAdvancedModesShowTheirOwnPagesAndFollowTheQuestionsJump()
        {
            XmlSectionManager manager = Globals.XmlSectionManager;
            // Basic mode shows the All pages plus the Basic ones (Display, Remote?, Remote Keys),
            // in file order.
            Assert.Equal(new[] { "Welcome", "Display", "Remote?", "Remote Keys", "Finished" }, Walk(manager));

            MySettings.SetupWizard.WizardMode = WizardMode.Advanced;
            // Advanced mode keeps only the All pages plus Sound and Network.
            Assert.Equal(new[] { "Welcome", "Sound", "Network", "Finished" }, Walk(manager));

            MySettings.SetupWizard.WizardMode = WizardMode.Basic;
            MySettings.SetupWizard.SectionIndex = 3;
            // From Remote? (index 3), an explicit jump skips Remote Keys and goes straight to
            // index 8.
            manager.SectionJump = "Finished";
            manager.GoToNextSectionMode();
            Assert.Equal("Finished", manager.CurrentXmlSection.Name);
        }

        [Fact]
        public void CustomAndSearchModesLimitThePagesToTheChosenSections()
        {
            XmlSectionManager manager = Globals.XmlSectionManager;
            MySettings.SetupWizard.WizardMode = WizardMode.Custom;
            // "Gone" names no section in the file and adds nothing to the walk.
            manager.AddCustomArray(new[] { "Network", "Display", "Gone" });
            // Only pages of no fixed mode can be picked: Display is a Basic page.
            Assert.Equal(new[] { "Welcome", "Network", "Custom Sections", "Finished" }, Walk(manager));

            MySettings.SetupWizard.WizardMode = WizardMode.Search;
            MySettings.SetupWizard.SearchText = "server sound";
            manager.AddSearchArray(new[] { "Network", "Sound" });
            // Sound comes before Network even though the array lists them the other way, because
            // pages follow file order. The mode's own Search Sections page is included.
            Assert.Equal(new[] { "Welcome", "Sound", "Network", "Search Sections", "Finished" }, Walk(manager));

            // A second call replaces the earlier list: Sound no longer appears in the walk.
            manager.AddSearchArray(new[] { "Network" });
            Assert.Equal(new[] { "Welcome", "Network", "Search Sections", "Finished" }, Walk(manager));
        }
    }
}
