/*
 * Prints a string over as many pages as it needs, using one PrintDocument. The constructor and
 * SetPrinterSettings choose the PrinterSettings, and Print stores the text and starts PrintText.
 * The document then raises PrintPage repeatedly, and each call draws what fits and trims it from
 * the stored text until none remains. Printing consumes the stored text, so each job needs a fresh
 * call to Print.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Printing;
using Dorsarix.FrontEnd;

namespace SetupWizard
{
    /// <summary>
    /// Allow simple printing of a textbox.
    /// </summary>
    public class PrintTextBox
    {
        private string m_printerName;
        private PrinterSettings m_prtSetting = new PrinterSettings();
        private PrintDocument m_pDocument = new PrintDocument();
        private Font m_printFont = new Font("Arial", 12f);
        private string m_printText;

        public string PrinterName
        {
            get
            {
                return m_printerName;
            }
            set
            {
                m_printerName = value;
                m_prtSetting.PrinterName = value;
            }
        }

        public PrintTextBox()
        {
            // When the document's own settings point at the default printer, they are adopted.
            // Otherwise the fresh PrinterSettings from the field initializer is kept.
            if (m_pDocument.PrinterSettings.IsDefaultPrinter)
            {
                m_prtSetting = m_pDocument.PrinterSettings;
            }
            m_printerName = m_prtSetting.PrinterName;
        }

        public void Print(string text)
        {
            m_printText = text;
            // An empty string prints nothing and starts no job.
            if (m_printText.Length > 0)
            {
                PrintText();
            }
        }

        public bool SetPrinterSettings()
        {
            PrintDialog pd = new PrintDialog();
            // The dialog starts from the current settings. On cancel they stay unchanged and the
            // method returns false.
            pd.PrinterSettings = m_prtSetting;
            if (pd.ShowDialog(Dorsarix.FrontEnd.Globals.MainForm) == DialogResult.OK)
            {
                // Configure printer settings
                m_prtSetting = pd.PrinterSettings;
                m_printerName = m_prtSetting.PrinterName;
                return true;
            }
            return false;
        }

        void pd_PrintPage(object sender, PrintPageEventArgs e)
        {
            int charactersPrinted;
            int linesPrinted;

            // Print as much of the textbox as we can on a page...
            e.Graphics.MeasureString(m_printText,
                m_printFont,
                e.MarginBounds.Size,
                StringFormat.GenericTypographic,
                out charactersPrinted,
                out linesPrinted);
            e.Graphics.DrawString(m_printText,
                m_printFont,
                Brushes.Black,
                e.MarginBounds,
                StringFormat.GenericTypographic);

            // ...and update the string to remove that which is printed
            m_printText = m_printText.Substring(charactersPrinted);
            // For example, if 3200 of 5000 characters fit, 1800 remain, so HasMorePages asks for
            // another page that starts where this one stopped.
            e.HasMorePages = (m_printText.Length > 0);
        }

        /// <summary>
        /// To print a textbox, simply call this method
        /// </summary>
        void PrintText()
        {
            try
            {
                Dorsarix.FrontEnd.Globals.MainForm.Cursor = Cursors.WaitCursor;
                // Removing the handler before adding it keeps exactly one attached across repeated
                // prints, so pages are not drawn twice.
                m_pDocument.PrintPage -= new PrintPageEventHandler(pd_PrintPage);
                m_pDocument.PrintPage += new PrintPageEventHandler(pd_PrintPage);

                // Configure printer settings
                m_pDocument.PrinterSettings = m_prtSetting;

                // Check that the printer is correct before printing
                if (m_pDocument.PrinterSettings.IsValid)
                {
                    // If the settings are invalid, the job is skipped without any message.
                    m_pDocument.Print();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
            finally
            {
                // The finally block restores the cursor even when printing threw and the error was
                // shown.
                Dorsarix.FrontEnd.Globals.MainForm.Cursor = Cursors.Default;
            }
        }
    }
}
