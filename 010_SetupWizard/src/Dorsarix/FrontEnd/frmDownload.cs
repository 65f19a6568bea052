/*
 * Runs a list of downloads through one WebClient, one file at a time. NextFile starts the file at
 * m_index. DownloadFileCompleted runs when that file ends in any way, reports the outcome and
 * calls NextFile again, so the chain moves on from each file's completion. m_index and m_stopped
 * are the shared state: m_index tells the single button whether to start, cancel or close, and
 * m_stopped ends the chain at its next step. A downloaded file is unpacked only when it names an
 * extraction folder. A failure while starting a download goes through the same completion path as
 * an asynchronous one.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Net;
using System.Windows.Forms;
using Dorsarix.Tools;

namespace Dorsarix.FrontEnd
{
    /// <summary>
    /// Downloads the files of a list one after the other into their destination folders and
    /// unpacks each into its extraction folder (the post-processing step), reporting the status
    /// and each file's outcome through events. Cancel stops the download that runs and the rest.
    /// </summary>
    public class frmDownload : Form
    {
        /// <summary>
        /// Signature shared by the five per-file events; the node passed is the list entry the
        /// event is about.
        /// </summary>
        public delegate void FileEventHandler(object sender, DownloadFileNode fileNode);

        public event EventHandler<DownloadStatusChangedEventArgs> DownloadStatusChanged;
        /// <summary>
        /// A successful download raises FileDownloadSucceeded first, then one of the two
        /// post-process events. A stopped or failed file raises only its own event.
        /// </summary>
        public event FileEventHandler FileDownloadSucceeded, FileDownloadFailed, FileDownloadStopped, PostProcessSucceeded, PostProcessFailed;

        readonly List<DownloadFileNode> m_fileList;
        readonly bool m_autoStart, m_autoClose;
        /// <summary>
        /// Owned by the form and disposed with it; one client serves every file, so only one
        /// download runs at a time.
        /// </summary>
        readonly WebClient m_webClient = new WebClient();
        /// <summary>
        /// Is -1 before the first start, then the position of the file in progress, and Count once
        /// the chain has ended; Button_Click picks its action from this value.
        /// </summary>
        int m_index = -1;
        /// <summary>
        /// Set by Cancel or by closing. NextFile checks it before starting another file, so the
        /// cancelled download's completion ends the chain instead of moving on.
        /// </summary>
        bool m_stopped;
        Label m_status;
        ProgressBar m_progressBar;
        Button m_button;

        public frmDownload(List<DownloadFileNode> fileList, bool autoStart, bool autoClose)
        {
            m_fileList = fileList;
            m_autoStart = autoStart;
            m_autoClose = autoClose;
            Text = "Downloads";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            ShowInTaskbar = false;
            MinimizeBox = MaximizeBox = false;
            ClientSize = new Size(420, 100);
            m_status = new Label { Location = new Point(12, 10), Size = new Size(396, 20), AutoEllipsis = true };
            m_progressBar = new ProgressBar { Location = new Point(12, 36), Size = new Size(396, 22) };
            // Without autoStart the button reads Start, and the first click begins the list.
            m_button = new Button { Text = autoStart ? "Cancel" : "Start", Location = new Point(333, 66), Size = new Size(75, 25) };
            m_button.Click += Button_Click;
            Controls.AddRange(new Control[] { m_status, m_progressBar, m_button });
            m_webClient.DownloadProgressChanged += (sender, e) => m_progressBar.Value = e.ProgressPercentage;
            m_webClient.DownloadFileCompleted += DownloadFileCompleted;
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            // With autoStart the first file begins only once the form is shown.
            if (m_autoStart)
            {
                NextFile();
            }
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            // Set before cancelling because the completion handler still runs for the cancelled
            // file; this keeps it from starting the next one.
            m_stopped = true;
            if (m_webClient.IsBusy)
            {
                m_webClient.CancelAsync();
            }
            base.OnFormClosing(e);
        }

        void Button_Click(object sender, EventArgs e)
        {
            // Before the start a click begins the list, while a file is in progress it cancels,
            // and after the chain has ended it closes the form.
            if (m_index < 0)
            {
                m_button.Text = "Cancel";
                NextFile();
            }
            else if (m_index < m_fileList.Count)
            {
                m_stopped = true;
                m_webClient.CancelAsync();
            }
            else
            {
                Close();
            }
        }

        void SetStatus(string message, bool isError)
        {
            m_status.Text = message;
            if (DownloadStatusChanged != null)
            {
                DownloadStatusChanged(this, new DownloadStatusChangedEventArgs(message, isError));
            }
        }

        static void Raise(FileEventHandler handler, object sender, DownloadFileNode fileNode)
        {
            if (handler != null)
            {
                handler(sender, fileNode);
            }
        }

        static string GetFilePath(DownloadFileNode fileNode)
        {
            return Path.Combine(fileNode.DestinationFolder, fileNode.FileName);
        }

        void NextFile()
        {
            m_index++;
            // Ends the chain when the list is used up or a stop was asked for. Clamping m_index to
            // Count makes the button act as Close. With two files the indexes go 0, 1, then 2 ends
            // the chain.
            if (m_index >= m_fileList.Count || m_stopped)
            {
                m_index = m_fileList.Count;
                SetStatus("Idle.", false);
                m_button.Text = "Close";
                if (m_autoClose)
                {
                    Close();
                }
                return;
            }
            DownloadFileNode fileNode = m_fileList[m_index];
            m_progressBar.Value = 0;
            SetStatus(String.Format("Downloading {0} ({1} of {2})...", fileNode.FileName, m_index + 1, m_fileList.Count), false);
            try
            {
                // Creates the destination folder if needed before WebClient writes the file there.
                Directory.CreateDirectory(Path.GetDirectoryName(GetFilePath(fileNode)));
                // The node travels as the user state and is read back from e.UserState in
                // DownloadFileCompleted.
                m_webClient.DownloadFileAsync(new Uri(fileNode.Url), GetFilePath(fileNode), fileNode);
            }
            catch (Exception exception)
            {
                // An exception thrown while starting, such as from the Uri constructor or
                // CreateDirectory, is reported as a failed download for this file, and the list
                // moves on.
                DownloadFileCompleted(this, new AsyncCompletedEventArgs(exception, false, fileNode));
            }
        }

        void DownloadFileCompleted(object sender, AsyncCompletedEventArgs e)
        {
            DownloadFileNode fileNode = (DownloadFileNode)e.UserState;
            // Cancellation is checked before Error, so a stopped download is reported as stopped.
            if (e.Cancelled)
            {
                SetStatus(String.Format("Download of {0} stopped.", fileNode.FileName), true);
                Raise(FileDownloadStopped, this, fileNode);
            }
            else if (e.Error != null)
            {
                SetStatus(String.Format("Download of {0} failed: {1}", fileNode.FileName, e.Error.Message), true);
                Raise(FileDownloadFailed, this, fileNode);
            }
            else
            {
                SetStatus(String.Format("Downloaded {0}.", fileNode.FileName), false);
                Raise(FileDownloadSucceeded, this, fileNode);
                PostProcess(fileNode);
            }
            // Runs for every outcome; NextFile itself decides whether the chain stops.
            NextFile();
        }

        void PostProcess(DownloadFileNode fileNode)
        {
            // A node with no extraction folder counts as post-processed without any extraction.
            if (String.IsNullOrEmpty(fileNode.ExtractionFolder))
            {
                Raise(PostProcessSucceeded, this, fileNode);
                return;
            }
            SetStatus(String.Format("Extracting {0} to {1}...", fileNode.FileName, fileNode.ExtractionFolder), false);
            // The bool from Zip.Extract picks the event: true raises PostProcessSucceeded, false
            // raises PostProcessFailed.
            if (Zip.Extract(GetFilePath(fileNode), fileNode.ExtractionFolder))
            {
                SetStatus(String.Format("Extracted {0}.", fileNode.FileName), false);
                Raise(PostProcessSucceeded, this, fileNode);
            }
            else
            {
                SetStatus(String.Format("Extraction of {0} failed.", fileNode.FileName), true);
                Raise(PostProcessFailed, this, fileNode);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Frees the WebClient created with the form.
                m_webClient.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
