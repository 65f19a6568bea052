using System;
using System.Windows.Forms;
using System.Drawing;
using System.Diagnostics;
using System.IO;
using Dorsarix.FrontEnd;
using Dorsarix.Tools;

namespace SetupWizard
{
    /// <summary>
    /// Shows a warning and an install button only while the karaoke plugin is not found in the
    /// registry, and hides both once the bundled installer exits with the plugin installed.
    /// </summary>
    public class CheckKaraoke : IDisposable
    {
        private bool m_disposed;
        private Label m_karaokeLabel;
        private Button m_karaokeButton;
        private EventHandler Button_EventHandler;

        #region Construction and Destruction
        /// <summary>
        /// Initializes a new instance of the CheckKaraoke class and adds its controls to the main panel.
        /// </summary>
        public CheckKaraoke(XmlSetting xmlSetting, int top)
        {
            Button_EventHandler = new System.EventHandler(this.Button_Click);

            // Leaves a 16 pixel gap below the position passed in.
            top += 16;

            int width = Globals.MainPanel.Width;
            int height = Globals.MainPanel.Height;

            // The button is sized to fit this caption at the wizard font size, and the same width
            // is used to centre it.
            Size buttonSize = FormControls.GetDefaultTextSize(Dorsarix.FrontEnd.Globals.MainForm, "Install DX Karaoke Plugin", Settings.SetupWizard.FontSize);

            // The controls are created only when the plugin is missing; otherwise both fields stay
            // null.
            if (!RegistryTools.IsKaraokeInstalled())
            {

                m_karaokeLabel = FormControls.AddLabel("Warning", xmlSetting.GetXmlOption("Warning").Description, "", 0,
                      8, top, width - 41, 16, MySettings.SetupWizard.TextColor, ContentAlignment.TopLeft, Settings.SetupWizard.FontSize, FontStyle.Regular, false);
                top += m_karaokeLabel.Height + 16;

                // Centred on the panel: with a panel 600 wide and a button 180 wide, x = 300 - 90
                // = 210.
                m_karaokeButton = FormControls.AddButton(xmlSetting, Button_EventHandler, "Install DXKaraoke", "Install DXKaraoke Plugin", "Install DX Karaoke Plugin", 0,
                    (width / 2) - buttonSize.Width / 2, top, buttonSize.Width, buttonSize.Height, Settings.SetupWizard.FontSize);

                Globals.MainPanel.Controls.Add(m_karaokeLabel);
                Globals.MainPanel.Controls.Add(m_karaokeButton);
            }
        }
        #endregion

        #region Event handlers

        /// <summary>
        /// Handles the Exited event of the process control.
        /// It hides the warning label and the install button if the karaoke plugin has been found.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        internal void ProcessExited(object sender, EventArgs e)
        {
            ((Process)sender).Close();
            // If the plugin is still not found, for example because the installer was cancelled,
            // the warning and button stay visible so the user can run it again.
            if (RegistryTools.IsKaraokeInstalled())
            {
                // The fields are null when the plugin was already present at construction.
                if (m_karaokeLabel != null)
                {
                    m_karaokeLabel.Visible = false;
                }
                if(m_karaokeButton != null)
                {
                    m_karaokeButton.Visible = false;
                }
            }
        }

        /// <summary>
        /// Appears when button is clicked
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The e.</param>
        private void Button_Click(object sender, EventArgs e)
        {
            // The installer is expected next to the application executable; if it is absent, the
            // click does nothing.
            string path = Path.Combine(Application.StartupPath, "karaokesetup.exe");

            try
            {
                if (File.Exists(path))
                {
                    Process process = new Process();
                    process.StartInfo.FileName = path;
                    // Exited is raised only when EnableRaisingEvents is true.
                    process.EnableRaisingEvents = true;
                    process.Exited += new EventHandler(this.ProcessExited);
                    // Exited is raised on the UI thread, which owns the label and the button.
                    process.SynchronizingObject = Dorsarix.FrontEnd.Globals.MainForm;
                    process.Start();
                }
            }
            catch (Exception exception)
            {
                MessageBox.Show(Dorsarix.FrontEnd.Globals.MainForm, exception.Message, "Install DX Karaoke Plugin");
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
