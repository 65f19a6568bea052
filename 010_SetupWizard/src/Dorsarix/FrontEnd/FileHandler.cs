using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using Dorsarix.Tools;
using SetupWizard;

namespace Dorsarix.FrontEnd
{
    /// <summary>
    /// Click handlers of the Open and browse buttons beside a path setting. The button's Tag is
    /// the setting; the path lives in the setting's text box, whose TextChanged handler stores it.
    /// A "File" setting keeps the file name only, a "FilePath" setting the full path, a
    /// "MultiFolder" setting a list of folders split by ';'.
    /// </summary>
    public static class FileHandler
    {
        static bool TryGetTextBox(object sender, out TextBox textBox, out XmlSetting xmlSetting)
        {
            Control control = (Control)sender;
            xmlSetting = (XmlSetting)control.Tag;
            textBox = null;
            return FormControls.TryGetControl(control.Parent, xmlSetting, ref textBox);
        }

        static void Open(string path)
        {
            if (String.IsNullOrEmpty(path))
            {
                return;
            }
            if (!Path.IsPathRooted(path))
            {
                path = Path.Combine(Settings.Folders.App, path);
            }
            try
            {
                Process.Start(path);
            }
            catch (Exception exception)
            {
                LogFile.WriteLine("FileHandler", "Open", exception.Message, exception.StackTrace);
            }
        }

        static void BrowseFile(object sender, bool fullPath)
        {
            TextBox textBox;
            XmlSetting xmlSetting;
            if (!TryGetTextBox(sender, out textBox, out xmlSetting))
            {
                return;
            }
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                dialog.Filter = String.IsNullOrEmpty(xmlSetting.Filter) ? "All files (*.*)|*.*" : xmlSetting.Filter;
                string folder = String.IsNullOrEmpty(textBox.Text) || !Path.IsPathRooted(textBox.Text) ? Settings.Folders.App : Path.GetDirectoryName(textBox.Text);
                if (Directory.Exists(folder))
                {
                    dialog.InitialDirectory = folder;
                }
                if (dialog.ShowDialog(textBox.FindForm()) == DialogResult.OK)
                {
                    textBox.Text = fullPath ? dialog.FileName : Path.GetFileName(dialog.FileName);
                }
            }
        }

        static void BrowseFolder(object sender, bool multi)
        {
            TextBox textBox;
            XmlSetting xmlSetting;
            string folder;
            if (!TryGetTextBox(sender, out textBox, out xmlSetting))
            {
                return;
            }
            string[] folders = textBox.Text.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            if (!FileIO.TrySelectFolder(textBox.FindForm(), folders.Length > 0 ? folders[folders.Length - 1] : Settings.Folders.App, out folder))
            {
                return;
            }
            if (!multi || folders.Length == 0)
            {
                textBox.Text = folder;
            }
            else if (Array.IndexOf(folders, folder) < 0)
            {
                textBox.Text = String.Join(";", folders) + ";" + folder;
            }
        }

        static void OpenFirst(object sender)
        {
            TextBox textBox;
            XmlSetting xmlSetting;
            if (TryGetTextBox(sender, out textBox, out xmlSetting))
            {
                Open(textBox.Text.Split(';')[0]);
            }
        }

        public static void FileOpen_Click(object sender, EventArgs e) { OpenFirst(sender); }
        public static void FilePathOpen_Click(object sender, EventArgs e) { OpenFirst(sender); }
        public static void FolderOpen_Click(object sender, EventArgs e) { OpenFirst(sender); }
        public static void MultiFolderOpen_Click(object sender, EventArgs e) { OpenFirst(sender); }
        public static void FileBrowse_Click(object sender, EventArgs e) { BrowseFile(sender, false); }
        public static void FilePathBrowse_Click(object sender, EventArgs e) { BrowseFile(sender, true); }
        public static void FolderBrowse_Click(object sender, EventArgs e) { BrowseFolder(sender, false); }
        public static void MultiFolderBrowse_Click(object sender, EventArgs e) { BrowseFolder(sender, true); }
    }
}
