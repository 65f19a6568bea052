using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using Dorsarix.FrontEnd;
using System.IO;

namespace SetupWizard
{
    /// <summary>
    /// Setup wizard page that lists the folders under THEMES and previews the chosen folder's
    /// snap.png. The choice is written to the ini file only when the page is disposed.
    /// </summary>
    public class ThemeSelector : IDisposable
    {
        private bool m_disposed;
        private Label m_themeLabel = new Label();
        private ComboBox m_themeComboBox = new ComboBox();
        private PictureBox m_themePic = new PictureBox();
        private Bitmap m_themeImage;
        private EventHandler Control_EventHandler;

        public ThemeSelector(int top)
        {
            Control_EventHandler = new EventHandler(Control_SelectedItemChanged);
            // Folder names are compared with this value ignoring case, so the combo box starts on
            // the installed folder's own spelling. With no match, matchItem stays null.
            string currentTheme = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read("General", "Theme");
            List<string> propertyList = new List<string>();
            string matchItem = null;

            DirectoryInfo themesFolder = new DirectoryInfo(Path.Combine(Application.StartupPath, "THEMES"));
            // Any failure while listing, such as a missing THEMES folder, is ignored. The list
            // keeps the folders added so far and may be empty.
            try
            {
                foreach (DirectoryInfo di in themesFolder.GetDirectories("*"))
                {
                    // The CONTROLPANEL folder is never offered as a theme.
                    if (di.Name.ToUpper() != "CONTROLPANEL")
                    {
                        propertyList.Add(di.Name);
                        if (di.Name.ToUpper() == currentTheme.ToUpper())
                        {
                            matchItem = di.Name;
                        }
                    }
                }
            }
            catch
            {
            }
            int width = Globals.MainPanel.Width;
            int height = Globals.MainPanel.Height;

            Size txtSize = FormControls.GetDefaultTextSize(Dorsarix.FrontEnd.Globals.MainForm, 'X', 24, Settings.SetupWizard.FontSize);
            top += 4;
            //Label - Theme Name
            m_themeLabel = FormControls.AddLabel("Theme Name", "Theme Name :", "Select the theme", 2, 8, top, txtSize.Width, 16, MySettings.SetupWizard.TextColor, ContentAlignment.TopRight, Settings.SetupWizard.FontSize, FontStyle.Regular, true);

            //Combobox - Theme Name
            m_themeComboBox = FormControls.AddComboBox(null, Control_EventHandler, "Theme Name", propertyList.ToArray(), "Select Theme", matchItem, 3, txtSize.Width + 8, top - 2, width - txtSize.Width - 24, 20, Settings.SetupWizard.FontSize);
            // The next row starts 8 pixels below the label.
            top += m_themeLabel.Height + 8;
            //Picturebox - Theme Snap
            m_themePic = FormControls.AddPictureBox(null, null, "Theme Snap", "Theme Snapshot", 4, (width / 2) - (width - 113) / 2, top + 4, width - 113, height - top - 16, AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            string imagePath = Path.Combine(Path.Combine(Path.Combine(Application.StartupPath, "THEMES"), m_themeComboBox.Text), "snap.png");
            // With no snap.png for the shown name, the preview starts empty.
            if (File.Exists(imagePath))
            {
                m_themeImage = new Bitmap(imagePath);
                m_themePic.Image = m_themeImage;
            }

            // Finish off
            Globals.MainPanel.Controls.Add(m_themeLabel);
            Globals.MainPanel.Controls.Add(m_themeComboBox);
            Globals.MainPanel.Controls.Add(m_themePic);
        }

        /// <summary>
        /// Reloads the preview for the newly selected folder. Old bitmaps are disposed first. With
        /// no snap.png the picture is cleared rather than left showing the previous theme.
        /// </summary>
        void Control_SelectedItemChanged(object sender, EventArgs e)
        {
            string imagePath = Path.Combine(Path.Combine(Path.Combine(Application.StartupPath, "THEMES"), ((ComboBox)(sender)).Text), "snap.png");

            if (File.Exists(imagePath))
            {
                DisposeImage();
                m_themeImage = new Bitmap(imagePath);
                m_themePic.Image = new Bitmap(imagePath);
            }
            else
            {
                DisposeImage();
            }
        }

        /// <summary>
        /// Nulls both references after disposing, so a later call does nothing.
        /// </summary>
        private void DisposeImage()
        {
            if (m_themePic.Image != null)
            {
                m_themePic.Image.Dispose();
            }

            if (m_themeImage != null)
            {
                m_themeImage.Dispose();
            }

            m_themePic.Image = null;
            m_themeImage = null;
        }

        #region IDisposable Members
        /// <summary>
        /// Implements IDisposable.
        /// Do not make this method virtual.
        /// A derived class should not be able to override this method.
        /// </summary>
        public void Dispose()
        {

            Dispose(true);
            // This object will be cleaned up by the Dispose method.
            // Therefore, you should call GC.SupressFinalize to
            // take this object off the finalization queue
            // and prevent finalization code for this object
            // from executing a second time.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Dispose(bool disposing) executes in two distinct scenarios.
        /// If disposing equals true, the method has been called directly
        /// or indirectly by a user's code. Managed and unmanaged resources
        /// can be disposed.
        /// If disposing equals false, the method has been called by the
        /// runtime from inside the finalizer and you should not reference
        /// other objects. Only unmanaged resources can be disposed.
        /// </summary>
        /// <param name="disposing">if disposing is false, its been called from the finaliser</param>
        private void Dispose(bool disposing)
        {
            // Check to see if Dispose has already been called.
            if (!m_disposed)
            {
                // The theme is saved only on an explicit Dispose, never from a finalizer. It is
                // written before the images are released.
                if (disposing)
                {
                    //Save the theme
                    Dorsarix.FrontEnd.Globals.RalveRixIniFile.Write("General", "Theme", m_themeComboBox.Text);
                    DisposeImage();
                }

            }
            // Set after the first pass, so a second Dispose does not write the ini file again.
            m_disposed = true;
        }

        #endregion
    }
}
