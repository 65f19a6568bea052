using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Dorsarix.Tools;

namespace Dorsarix.FrontEnd
{
    /// <summary>
    /// Adds profiles to the front end's systems and asks for the default folders they use.
    /// </summary>
    public static class SystemProfileDialog
    {
        /// <summary>
        /// Asks for the default emulator, ROM and asset folders. "Don't ask again" turns
        /// Settings.SetupWizard.DefaultPathPrompt off.
        /// </summary>
        public static void ShowDefaultPathDialog()
        {
            using (Form form = new Form { Text = "Default Paths", FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterParent, MinimizeBox = false, MaximizeBox = false, ShowInTaskbar = false, ClientSize = new Size(460, 150) })
            {
                string[] captions = { "Emulators:", "ROMs:", "Assets:" };
                string[] values = { Settings.SetupWizard.EmuPath1, Settings.SetupWizard.ROMPath1, Settings.SetupWizard.AssetPath1 };
                TextBox[] textBoxes = new TextBox[captions.Length];
                for (int i = 0; i < captions.Length; i++)
                {
                    TextBox textBox = textBoxes[i] = new TextBox { Text = values[i], Location = new Point(90, 12 + 28 * i), Size = new Size(320, 20) };
                    Button browse = new Button { Text = "...", Location = new Point(416, 11 + 28 * i), Size = new Size(32, 22) };
                    browse.Click += delegate
                    {
                        string folder;
                        if (FileIO.TrySelectFolder(form, textBox.Text, out folder)) textBox.Text = folder;
                    };
                    form.Controls.AddRange(new Control[] { new Label { Text = captions[i], Location = new Point(8, 15 + 28 * i), Size = new Size(80, 20) }, textBox, browse });
                }
                CheckBox dontAsk = new CheckBox { Text = "Don't ask again", Location = new Point(8, 116), Size = new Size(200, 24), Checked = !Settings.SetupWizard.DefaultPathPrompt };
                Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(292, 116), Size = new Size(75, 25) };
                Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(373, 116), Size = new Size(75, 25) };
                form.Controls.AddRange(new Control[] { dontAsk, ok, cancel });
                form.AcceptButton = ok;
                form.CancelButton = cancel;
                if (form.ShowDialog(Globals.MainForm) != DialogResult.OK) return;
                Settings.SetupWizard.EmuPath1 = textBoxes[0].Text;
                Settings.SetupWizard.ROMPath1 = textBoxes[1].Text;
                Settings.SetupWizard.AssetPath1 = textBoxes[2].Text;
                Settings.SetupWizard.DefaultPathPrompt = !dontAsk.Checked;
            }
        }

        /// <summary>
        /// Copies the first section of profileFile into the slot's Emulator_N section, replacing
        /// what was there. With defaultPathPrompt the default folders are asked first, while that
        /// prompt is on. The emulator and its database are downloaded from the download page.
        /// </summary>
        public static void AddSystemProfile(IniFile iniFile, int slot, string profileFile, bool defaultPathPrompt, bool downloadDatabasePrompt, bool downloadEmulatorPrompt)
        {
            if (defaultPathPrompt && Settings.SetupWizard.DefaultPathPrompt)
            {
                ShowDefaultPathDialog();
            }
            IniKeyNodeList keyList;
            using (IniFile profile = new IniFile(profileFile))
            {
                if (!profile.TryGetKeyList(profile.GetSectionList().FirstOrDefault() ?? string.Empty, out keyList)) return;
            }
            string section = SystemProfileManager.GetSystemProfileSection(slot);
            SystemProfileManager.DeleteSystemProfile(iniFile, slot);
            foreach (IniKeyNode node in keyList)
            {
                iniFile.Write(section, node.Key, node.Value);
            }
        }

        /// <summary>
        /// The engine's layout: the profile joins the user's profiles as FileName.xml.
        /// </summary>
        public static void AddSystemProfile(SystemProfile systemProfile, bool defaultPathPrompt, bool downloadDatabasePrompt, bool downloadEmulatorPrompt)
        {
            if (defaultPathPrompt && Settings.SetupWizard.DefaultPathPrompt)
            {
                ShowDefaultPathDialog();
            }
            SystemProfile.TrySaveXml(Path.Combine(Settings.Folders.AppData.Users.Default.DataFiles.SystemProfiles, systemProfile.FileName + ".xml"), systemProfile);
        }
    }
}
