/*
 * Exercises the emulator-selection page SystemProfileSelection in a shown form. The constructor
 * writes three profile inis, a RalveRix.ini with two slots and two groups, a CustomMenu.ini and a
 * Data.db3 whose rows carry emulator numbers. It then points the front-end statics at these files
 * and opens the "emuselect" page. Tests reach the page's private lists and buttons by reflection,
 * select rows and press buttons through Press while a timer answers or closes modal dialogs. They
 * then check that slot numbers moved together across RalveRix.ini, the groups, the menu items and
 * the database. The import tests call Main_ImportProfiles directly.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Dorsarix.Tools;
using Xunit;
using FrontEndGlobals = Dorsarix.FrontEnd.Globals;
using FrontEndSettings = Dorsarix.FrontEnd.Settings;

namespace SetupWizard.Tests
{
    /// <summary>
    /// The emulator-selection page (SystemProfileSelection) in a shown window, its buttons pressed
    /// as a user does, with three profile files, RalveRix.ini, CustomMenu.ini and Data.db3 made here.
    /// </summary>
    [Collection("010 statics")]
    public class SystemProfileTests : IDisposable
    {
        readonly string m_folder = Path.Combine(Path.GetTempPath(), "010-profiles-" + Guid.NewGuid().ToString("N"));
        readonly Form m_form = new Form();
        readonly Panel m_panel = new Panel { Width = 800, Height = 400 };
        /// <summary>
        /// Taken from Main's static field by Open, and replaced when a test opens the other page
        /// type.
        /// </summary>
        SystemProfileSelection m_page;

        string Config => Path.Combine(m_folder, "CONFIG");
        string Profiles => Path.Combine(m_folder, "CONFIG", "EMULATORS", "IMPORT-EXPORT");
        string DataDb3 => Path.Combine(m_folder, "Data.db3");

        public SystemProfileTests()
        {
            Directory.CreateDirectory(Profiles);
            File.WriteAllText(Path.Combine(Profiles, "Arcade.ini"), "[Emulator]\r\nStartPageName=Arcade\r\nSystem=Arcade\r\nEmulator=MAME\r\n");
            File.WriteAllText(Path.Combine(Profiles, "Genesis.ini"), "[Emulator]\r\nStartPageName=Genesis\r\nPlatform=Sega Genesis\r\nEmulator=Fusion\r\n");
            File.WriteAllText(Path.Combine(Profiles, "NES.ini"), "[Emulator]\r\nStartPageName=NES\r\nPlatform=Nintendo NES\r\nEmulator=Nestopia\r\n");
            // Slot 1 is NES and enabled, slot 2 Arcade and disabled; group 1 lists both and group
            // 2 only slot 2, so any renumbering must rewrite these lists.
            File.WriteAllText(Path.Combine(Config, "RalveRix.ini"),
                "[Emulator_1]\r\nStartPageName=NES\r\nEnabled=True\r\n\r\n[Emulator_2]\r\nStartPageName=Arcade\r\nEnabled=False\r\n\r\n" +
                "[EmulatorGroup_1]\r\nEmulators=1;2\r\n\r\n[EmulatorGroup_2]\r\nEmulators=2\r\n");
            // Item1 and Item2 refer to slots 1 and 2 in their third field; Item3, with 2 in its
            // first field, is expected to stay unchanged after a move.
            File.WriteAllText(Path.Combine(Config, "CustomMenu.ini"), "[MainMenu]\r\nItem1=1,NES Games,1,nes.png\r\nItem2=1,Arcade Games,2\r\nItem3=2,Music,2\r\n");
            using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + DataDb3))
            {
                connection.Open();
                // EmuNumber ties each game to a slot: Mario to 1, Pacman to 2 and Sonic to 3,
                // which is empty, so moves and sorts must rewrite the numbers.
                new SQLiteCommand("CREATE TABLE DATA(EmuNumber INTEGER, Name TEXT); INSERT INTO DATA VALUES (1,'Mario'),(2,'Pacman'),(3,'Sonic');", connection).ExecuteNonQuery();
            }

            FrontEndSettings.Folders.Config = Config;
            FrontEndSettings.Folders.SystemProfiles = Profiles;
            FrontEndSettings.Files.DataMdb = DataDb3;
            FrontEndSettings.SetupWizard.DefaultPathPrompt = false;
            FrontEndGlobals.RalveRixIniFile = new IniFile(Path.Combine(Config, "RalveRix.ini"));
            FrontEndGlobals.MainForm = m_form;
            MySettings.SetupWizard.EmulatorIndex = 0;
            Globals.MainPanel = m_panel;
            Globals.XmlSectionManager = new XmlSectionManager();
            m_form.ClientSize = m_panel.Size;
            m_form.Controls.Add(m_panel);
            // Shown before the page opens because PerformClick only acts on a button that can be
            // selected, which needs a visible window.
            m_form.Show();
            Open("emuselect");
        }

        /// <summary>
        /// Draws a page of that section type as the window does, and takes its SystemProfileSelection.
        /// </summary>
        void Open(string type)
        {
            Main.Dispose();
            m_panel.Controls.Clear();
            Main.ShowSettings(m_panel, new XmlSection("Profiles", null, type, "Advanced", "d"), 1f, System.Drawing.Color.Black, System.Drawing.Color.Blue);
            // Main keeps the two page kinds in separate static fields, so the field to read is
            // chosen by the type.
            string field = type == "emuselect" ? "m_emuSelection" : "m_mameSelection";
            m_page = (SystemProfileSelection)typeof(Main).GetField(field, BindingFlags.Static | BindingFlags.NonPublic).GetValue(null);
        }

        public void Dispose()
        {
            // Main.Dispose comes before the ini is disposed, because leaving the page writes
            // CustomMenu.ini (the move test reads it afterwards).
            Main.Dispose();
            m_form.Dispose();
            FrontEndGlobals.RalveRixIniFile.Dispose();
            // Releases pooled SQLite connections, which could otherwise keep Data.db3 open and
            // make the folder delete fail.
            SQLiteConnection.ClearAllPools();
            Directory.Delete(m_folder, true);
        }

        /// <summary>
        /// Reads a private instance field of the current page, such as a list view or a button.
        /// </summary>
        T Field<T>(string name) => (T)typeof(SystemProfileSelection).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(m_page);

        void Select(string listView, params int[] rows)
        {
            ListView list = Field<ListView>(listView);
            // Clearing first leaves only the given rows selected; passing 0 and 1 selects both, as
            // the move-down test needs.
            list.SelectedItems.Clear();
            foreach (int row in rows) list.Items[row].Selected = true;
        }

        /// <summary>
        /// Presses the button; answer (if given) acts on the modal dialog the button opens. Any other
        /// dialog is closed, so a test fails instead of waiting for input; so is a processing form
        /// still open after 30 s.
        /// </summary>
        void Press(string button, Action<Form> answer = null) => Press(Field<Button>(button).PerformClick, answer);

        void Press(Action press, Action<Form> answer)
        {
            // Ticks every 50 ms, so 600 ticks make the 30 s after which a processing form is
            // closed too.
            Timer timer = new Timer { Interval = 50 };
            int ticks = 0;
            timer.Tick += delegate
            {
                bool late = ++ticks > 600;
                // A copy of OpenForms is iterated because closing a form changes the collection.
                foreach (Form form in new List<Form>(Application.OpenForms.Cast<Form>()))
                {
                    // Skips the main form, non-modal or hidden forms, and a processing form until
                    // 30 s have passed.
                    if (form == m_form || !form.Modal || !form.Visible || (form is Dorsarix.FrontEnd.frmProcessing && !late)) continue;
                    // The answer is used on the first dialog only; it is then set to null, so any
                    // later dialog is just closed.
                    Action<Form> act = answer ?? (dialog => dialog.Close());
                    answer = null;
                    // If the answer throws, for example when Click finds no such button and calls
                    // PerformClick on null, the form is closed so press can return.
                    try { act(form); }
                    catch { form.Close(); }
                }
            };
            timer.Start();
            // press blocks until its dialogs close; DoEvents then runs pending messages so the
            // page's updates land before the assertions.
            press();
            timer.Dispose();
            Application.DoEvents();
        }

        /// <summary>
        /// Depth-first search through nested controls; returns the first match or null.
        /// </summary>
        static T FindControl<T>(Control parent, Predicate<T> match) where T : Control
        {
            foreach (Control control in parent.Controls)
            {
                if (control is T && match((T)control)) return (T)control;
                T found = FindControl(control, match);
                if (found != null) return found;
            }
            return null;
        }

        /// <summary>
        /// Ampersands are removed so a mnemonic caption such as "&amp;Yes" matches "Yes".
        /// </summary>
        static void Click(Form form, string text) => FindControl<Button>(form, b => b.Text.Replace("&", "") == text).PerformClick();

        /// <summary>
        /// Opens the file afresh for each read, so the assertions see what was written to disk.
        /// </summary>
        string Ini(string section, string key)
        {
            using (IniFile ini = new IniFile(Path.Combine(Config, "RalveRix.ini"))) return ini.Read(section, key);
        }

        string Menu(string key)
        {
            using (IniFile ini = new IniFile(Path.Combine(Config, "CustomMenu.ini"))) return ini.Read("MainMenu", key);
        }

        /// <summary>
        /// Rows come back ordered by name as "Name=EmuNumber", so they compare directly with
        /// expected arrays.
        /// </summary>
        List<string> Games()
        {
            List<string> rows = new List<string>();
            using (SQLiteConnection connection = new SQLiteConnection("Data Source=" + DataDb3))
            using (SQLiteCommand command = new SQLiteCommand("SELECT Name, EmuNumber FROM DATA ORDER BY Name", connection))
            {
                connection.Open();
                using (SQLiteDataReader reader = command.ExecuteReader())
                    while (reader.Read()) rows.Add(reader.GetString(0) + "=" + reader.GetInt64(1));
            }
            return rows;
        }

        [Fact]
        public void AddCopiesTheChosenProfileIntoTheSelectedSlot()
        {
            // The destination list has 255 rows whatever the number of filled slots, and the
            // source list is sorted by name.
            Assert.Equal(255, Field<ListView>("m_lvwDestSystemProfiles").Items.Count);
            ListView source = Field<ListView>("m_lvwSourceSystemProfiles");
            Assert.Equal(new[] { "Arcade", "Genesis", "NES" }, new[] { source.Items[0].Text, source.Items[1].Text, source.Items[2].Text });

            // Row 2 is slot 3, which is empty, and source row 1 is Genesis.
            Select("m_lvwDestSystemProfiles", 2);
            Select("m_lvwSourceSystemProfiles", 1);
            Press("m_butAdd");

            Assert.Equal("Genesis", Ini("Emulator_3", "StartPageName"));
            Assert.Equal("Sega Genesis", Ini("Emulator_3", "Platform"));
            Assert.Equal("Genesis", Field<ListView>("m_lvwDestSystemProfiles").Items[2].SubItems[1].Text);
        }

        [Fact]
        public void MovingASlotUpRenumbersTheIniGroupsMenuAndDatabase()
        {
            // Row 1 is slot 2 (Arcade). Moving it up swaps slots 1 and 2: NES keeps its
            // Enabled=True, group "1;2" becomes "2;1", group "2" becomes "1", and Mario and Pacman
            // trade numbers.
            Open("mameselect");
            Select("m_lvwDestSystemProfiles", 1);
            Press("m_butUp");

            Assert.Equal("Arcade", Ini("Emulator_1", "StartPageName"));
            Assert.Equal("NES", Ini("Emulator_2", "StartPageName"));
            Assert.Equal("True", Ini("Emulator_2", "Enabled"));
            Assert.Equal("2;1", Ini("EmulatorGroup_1", "Emulators"));
            Assert.Equal("1", Ini("EmulatorGroup_2", "Emulators"));
            Assert.Equal(new[] { "Mario=2", "Pacman=1", "Sonic=3" }, Games());
            // The selection follows the moved row to index 0.
            Assert.True(Field<ListView>("m_lvwDestSystemProfiles").Items[0].Selected);

            // The menu is written when the page is left.
            Main.Dispose();
            Assert.Equal("1,NES Games,2,nes.png", Menu("Item1"));
            Assert.Equal("1,Arcade Games,1", Menu("Item2"));
            Assert.Equal("2,Music,2", Menu("Item3"));
        }

        [Fact]
        public void MovingTwoSlotsDownMovesThemTogether()
        {
            // Rows 0 and 1 move down together: slots 1 and 2 become 2 and 3, and the empty slot 3
            // ends in slot 1, taking Sonic with it.
            Select("m_lvwDestSystemProfiles", 0, 1);
            Press("m_butDown");

            Assert.Null(Ini("Emulator_1", "StartPageName"));
            Assert.Equal("NES", Ini("Emulator_2", "StartPageName"));
            Assert.Equal("Arcade", Ini("Emulator_3", "StartPageName"));
            Assert.Equal("2;3", Ini("EmulatorGroup_1", "Emulators"));
            Assert.Equal(new[] { "Mario=2", "Pacman=3", "Sonic=1" }, Games());
            Assert.Equal(new[] { 1, 2 }, Field<ListView>("m_lvwDestSystemProfiles").SelectedIndices.Cast<int>().OrderBy(i => i));
        }

        [Fact]
        public void GenerateSitsBelowExportOnTheMamePage()
        {
            Open("mameselect");
            Assert.True(Field<Button>("m_butGenerate").Visible);
            // On the mame page Generate is visible and must not overlap Export.
            Assert.False(Field<Button>("m_butGenerate").Bounds.IntersectsWith(Field<Button>("m_butExport").Bounds));
        }

        [Fact]
        public void SortOrdersTheSlotsByNameAndRenumbersTheRest()
        {
            // OK accepts the sort dialog as it opens; ordering by name puts Arcade first, so slots
            // 1 and 2 swap everywhere.
            Press("m_butSort", form => Click(form, "OK"));

            Assert.Equal("Arcade", Ini("Emulator_1", "StartPageName"));
            Assert.Equal("NES", Ini("Emulator_2", "StartPageName"));
            Assert.Equal("2;1", Ini("EmulatorGroup_1", "Emulators"));
            Assert.Equal(new[] { "Mario=2", "Pacman=1", "Sonic=3" }, Games());
        }

        [Fact]
        public void SortByCategoryKeepsAProfileWithoutOne()
        {
            // Only slot 2 gets a Category; picking the third sort entry keeps NES, which has none,
            // in slot 1 and changes no numbers.
            FrontEndGlobals.RalveRixIniFile.Write("Emulator_2", "Category", "Arcades");
            Press("m_butSort", form =>
            {
                FindControl<ComboBox>(form, c => true).SelectedIndex = 2;
                Click(form, "OK");
            });

            Assert.Equal("NES", Ini("Emulator_1", "StartPageName"));
            Assert.Equal("Arcade", Ini("Emulator_2", "StartPageName"));
            Assert.Equal("1;2", Ini("EmulatorGroup_1", "Emulators"));
            Assert.Equal(new[] { "Mario=1", "Pacman=2", "Sonic=3" }, Games());
        }

        [Fact]
        public void ClearEmptiesTheSlotAndEnabledWritesItsFlag()
        {
            Select("m_lvwDestSystemProfiles", 0);
            // No leaves slot 1 untouched; Yes then removes its section and reduces the row to its
            // first subitem.
            Press("m_butClear", form => Click(form, "No"));
            Assert.Equal("NES", Ini("Emulator_1", "StartPageName"));

            Press("m_butClear", form => Click(form, "Yes"));
            Assert.Null(Ini("Emulator_1", "StartPageName"));
            Assert.Single(Field<ListView>("m_lvwDestSystemProfiles").Items[0].SubItems);

            // Checking row 1 writes Enabled=True for slot 2 at once, where it was False.
            Field<ListView>("m_lvwDestSystemProfiles").Items[1].Checked = true;
            Assert.Equal("True", Ini("Emulator_2", "Enabled"));
        }

        [Fact]
        public void ExportWritesTheSlotAsAProfileIni()
        {
            string file = Path.Combine(m_folder, "exported.ini");
            Select("m_lvwDestSystemProfiles", 1);
            Press("m_butExport", form =>
            {
                // The file dialog may open on a folder that does not exist (its Desktop): go to Personal first.
                Control personal = FindControl<Control>(form, c => c.Text == "Personal" && c.GetType().Name == "PopupButton");
                typeof(Control).GetMethod("OnClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(personal, new object[] { EventArgs.Empty });
                // The file-name box starts with Arcade.ini, the slot's name; replacing it with a
                // full path makes Save write to the test folder.
                FindControl<ComboBox>(form, c => c.Text == "Arcade.ini").Text = file;
                Click(form, "Save");
            });

            // Only the slot's own keys are written, under an [Emulator] section.
            Assert.Equal(new[] { "[Emulator]", "StartPageName=Arcade", "Enabled=False" }, File.ReadAllLines(file));
        }

        [Fact]
        public void ImportSkipsAnUncheckedProfileAndGoesOn()
        {
            // The list comes back as Arcade, Genesis, NES, the order the flags follow.
            List<Dorsarix.FrontEnd.SystemProfile> profiles = Dorsarix.FrontEnd.SystemProfileManager.GetSystemProfileList(Profiles);

            // Called without Press, since importing only Genesis is expected to raise no dialog;
            // it goes to the first empty slot, 3.
            Main_ImportProfiles.ImportSystemProfile(profiles, new[] { false, true, false });

            Assert.Equal("Genesis", Ini("Emulator_3", "StartPageName"));
            Assert.Equal("Arcade", Ini("Emulator_2", "StartPageName"));
            Assert.Null(Ini("Emulator_4", "StartPageName"));
        }

        [Fact]
        public void ImportGoesOnAfterAnOverwriteIsDeclined()
        {
            List<Dorsarix.FrontEnd.SystemProfile> profiles = Dorsarix.FrontEnd.SystemProfileManager.GetSystemProfileList(Profiles);

            // Arcade already fills slot 2; No declines overwriting it, so Enabled stays False, and
            // the import still goes on to put Genesis in slot 3.
            Press(() => Main_ImportProfiles.ImportSystemProfile(profiles, new[] { true, true, false }), form => Click(form, "No"));

            Assert.Equal("False", Ini("Emulator_2", "Enabled"));
            Assert.Equal("Genesis", Ini("Emulator_3", "StartPageName"));
        }

        [Fact]
        public void ImportThatFailsClosesItsProgressAndSaysWhy()
        {
            List<Dorsarix.FrontEnd.SystemProfile> profiles = Dorsarix.FrontEnd.SystemProfileManager.GetSystemProfileList(Profiles);
            // The ini's folder is gone (e.g. a removed drive), so writing the profile throws.
            FrontEndGlobals.RalveRixIniFile = new IniFile(Path.Combine(m_folder, "gone", "RalveRix.ini"));
            string message = null;

            // The first dialog that is not the processing form is the error message; its title is
            // kept and the form closed.
            Press(() => Main_ImportProfiles.ImportSystemProfile(profiles, new[] { false, true, false }), form =>
            {
                message = form.Text;
                form.Close();
            });

            Assert.Equal("Import", message);
            // The failed import must still put the main form's cursor back to the default.
            Assert.Equal(Cursors.Default, m_form.Cursor);
        }

        [Fact]
        public void ImportOverAnExistingProfileAsksOverwrite()
        {
            List<Dorsarix.FrontEnd.SystemProfile> profiles = Dorsarix.FrontEnd.SystemProfileManager.GetSystemProfileList(Profiles);
            // Only NES is imported, and NES already fills slot 1.
            bool[] nes = { false, false, true };

            // No keeps slot 1 as it was, with Enabled and no Emulator key. Yes then replaces the
            // section with the profile, so Emulator appears, Enabled is gone and no slot 3 is
            // filled.
            Press(() => Main_ImportProfiles.ImportSystemProfile(profiles, nes), form => Click(form, "No"));
            Assert.Equal("True", Ini("Emulator_1", "Enabled"));
            Assert.Null(Ini("Emulator_1", "Emulator"));

            Press(() => Main_ImportProfiles.ImportSystemProfile(profiles, nes), form => Click(form, "Yes"));
            Assert.Equal("Nestopia", Ini("Emulator_1", "Emulator"));
            Assert.Null(Ini("Emulator_1", "Enabled"));
            Assert.Null(Ini("Emulator_3", "StartPageName"));
        }
    }
}
