using System;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using Dorsarix.FrontEnd;

namespace SetupWizard
{
    /// <summary>
    /// Setup wizard page. Registered users see a thank-you picture; everyone else sees a clickable
    /// donation picture that opens the link from the "PayPal Link" setting.
    /// </summary>
    public class Thankyou : IDisposable
    {
        private bool m_disposed;
        private Label m_thankyouLabel;
        private PictureBox m_thankyouPic;
        private string m_paypalLink;
        private EventHandler Control_EventHandler;

        public Thankyou(XmlSetting xmlSetting, int top)
        {
            m_paypalLink = xmlSetting.GetXmlOption("PayPal Link").Url;
            Control_EventHandler = new EventHandler(Control_Click);

            System.Resources.ResourceManager rm = new System.Resources.ResourceManager("SetupWizard.SetupWizard", System.Reflection.Assembly.GetExecutingAssembly());
            int width = Globals.MainPanel.Width;

            // Registered users get a label and a picture with no click handler. Others get only
            // the clickable picture, placed at top + 47.
            if (Dorsarix.Tools.RegistryTools.IsRegistered())
            {
                m_thankyouLabel = FormControls.AddLabel("Register", xmlSetting.GetXmlOption("Register").Description, "", 0, 8, top + 16, width - 41, 16, MySettings.SetupWizard.TextColor, ContentAlignment.TopLeft, Settings.SetupWizard.FontSize, FontStyle.Regular, false);
                m_thankyouPic = FormControls.AddPictureBox(xmlSetting, null, "Thankyou", "Thankyou!", 4, (width / 2) - 64, m_thankyouLabel.Top + m_thankyouLabel.Height + 8, 100, 97, AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
                m_thankyouPic.Image = (Image)rm.GetObject("thanks");
                Globals.MainPanel.Controls.Add(m_thankyouLabel);
            }
            else
            {

                m_thankyouPic = FormControls.AddPictureBox(xmlSetting, Control_EventHandler, "Donate", "Donate via PayPal", 4, (width / 2) - 98, top + 47, 197, 78, AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
                m_thankyouPic.Image = (Image)rm.GetObject("paypal");
            }
            // Finish off
            Globals.MainPanel.Controls.Add(m_thankyouPic);
        }

        /// <summary>
        /// Hands the link to the shell, so it opens in whatever program handles that kind of link.
        /// </summary>
        void Control_Click(object sender, EventArgs e)
        {
            System.Diagnostics.Process.Start(m_paypalLink);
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
            }
            // Nothing is released here. The label and picture were added to the main panel, which
            // owns and disposes its child controls.
            m_disposed = true;
        }
        #endregion
    }
}
