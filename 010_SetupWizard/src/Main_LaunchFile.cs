/*
 * Runs a file chosen by an XML setting when its control is clicked. When that process exits, it
 * reloads the ini files and refreshes the setting's text box on the UI thread.
 */
using System;
using System.Windows.Forms;

using Dorsarix.Tools;
using Dorsarix.FrontEnd;

namespace SetupWizard
{
    public class Main_LaunchFile
    {
        /// <summary>
        /// The sender's Tag must hold the XmlSetting. The Description of its FileName option is the
        /// path, which goes through RalveRix.FixFileName and is then started with no arguments.
        /// </summary>
        public static void LaunchFile_Click(object sender, EventArgs e)
        {
            // Get the control
            Control control = (Control)sender;

            // Get the XML setting
            XmlSetting xmlSetting = (XmlSetting)control.Tag;

            // Get the file name
            string fileName = xmlSetting.GetXmlOption("FileName").Description;

            fileName = RalveRix.FixFileName(fileName);

            // Launch the file
            ProcessEx processEx = new ProcessEx();
            try
            {
                processEx.Tag = control;
                processEx.StartInfo.FileName = fileName;
                processEx.StartInfo.Arguments = "";
                processEx.EnableRaisingEvents = true;
                processEx.Exited += new EventHandler(LaunchFile_Exited);
                processEx.Start();
            }
            catch
            {
                // If starting fails, the process is disposed and the error dropped, so Exited is
                // never raised and nothing is refreshed.
                processEx.Dispose();
            }
        }

        /// <summary>
        /// BeginInvoke takes a Delegate, so the method group needs this concrete delegate type.
        /// </summary>
        delegate void LaunchFileTextBoxDelegate(Control control, XmlSetting xmlSetting);

        static void UpdateLaunchFileTextBox(Control control, XmlSetting xmlSetting)
        {
            TextBox textBox = null;

            // Update the launch file text box
            if (FormControls.TryGetControl<TextBox>(control, xmlSetting, ref textBox))
            {
                textBox.Text = Globals.RalveRixIniFile.Read(xmlSetting.IniSection, xmlSetting.IniName);
            }
        }

        static void LaunchFile_Exited(object sender, EventArgs e)
        {
            // Get the process
            ProcessEx processEx = (ProcessEx)sender;
            Control control = (Control)processEx.Tag;
            XmlSetting xmlSetting = (XmlSetting)control.Tag;

            // Refresh the files
            LaunchFileTextBoxDelegate launchFileTextBoxDelegate = UpdateLaunchFileTextBox; 
            // The ini files are reloaded before the text box update is queued, so the update reads
            // the current ini value. BeginInvoke runs the update on the main form's thread,
            // searching for the text box from the clicked control's parent.
            Main.RefreshIniFiles();
            Globals.MainForm.BeginInvoke(launchFileTextBoxDelegate, control.Parent, xmlSetting);
            processEx.Dispose();
        }
    }
}
