/*
 * Generates the system icon, image and logo caches on a BackgroundWorker while a modal processing
 * form shows progress. GenerateSystemImages puts the main form, the shared progress message, the
 * form and the caller's completion handler into one dictionary and passes it to the worker. The
 * generators write [TEXT_MESSAGE] into that dictionary and send it back as the progress UserState,
 * which the progress handler reads on the UI thread. The completion handler closes the form,
 * restores the cursor and hands the event to the caller.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

using Dorsarix.Tools;
using Dorsarix.FrontEnd;

namespace SetupWizard
{
    public class Main_GenerateSystemImages
    {
        public static void GenerateSystemImages(RunWorkerCompletedEventHandler runWorkerCompletedEventHandler)
        {
            Globals.MainForm.Cursor = Cursors.WaitCursor;
            frmProcessing frmProcessing = new frmProcessing();

            // Build the variable dictionary
            Dictionary<string, object> variableDictionary = new Dictionary<string, object>();
            variableDictionary["[CONTROL]"] = Globals.MainForm;
            variableDictionary["[TEXT_MESSAGE]"] = "";
            variableDictionary["[FORM_PROCESSING]"] = frmProcessing;
            variableDictionary["[EVENT_RUN_WORKER_COMPLETED]"] = runWorkerCompletedEventHandler;

            // Call the cache generator
            BackgroundWorker backgroundWorker = new BackgroundWorker();
            // Without these two flags, CancelAsync and ReportProgress on this worker throw
            // InvalidOperationException.
            backgroundWorker.WorkerSupportsCancellation = true;
            backgroundWorker.WorkerReportsProgress = true;
            backgroundWorker.ProgressChanged += new ProgressChangedEventHandler(OnGenerateSystemImagesProgressChanged);
            backgroundWorker.DoWork += new DoWorkEventHandler(OnGenerateSystemImagesDoWork);
            // The dictionary is handed over here, since a failed worker has no result to carry it.
            backgroundWorker.RunWorkerCompleted += (sender, e) => OnGenerateSystemImagesRunWorkerCompleted(sender, e, variableDictionary);
            // The worker starts before ShowDialog. Its progress and completion events arrive
            // through the UI message loop that the modal dialog runs, and ShowDialog returns only
            // once the completion handler closes the form.
            backgroundWorker.RunWorkerAsync(variableDictionary);

            frmProcessing.ShowDialog(Globals.MainForm);
        }

        static void OnGenerateSystemImagesProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            Dictionary<string, object> variableDictionary = (Dictionary<string, object>)e.UserState;
            Control control = (Control)variableDictionary["[CONTROL]"];
            string messageText = (string)variableDictionary["[TEXT_MESSAGE]"];
            frmProcessing frmProcessing = (frmProcessing)variableDictionary["[FORM_PROCESSING]"];

            // The message is read from the shared dictionary at the moment this handler runs. It
            // therefore shows whatever text the worker last stored there, not a value fixed when
            // the progress was reported.
            frmProcessing.UpdateProgressBar(e.ProgressPercentage, messageText);
        }

        static void OnGenerateSystemImagesDoWork(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker backgroundWorker = null;

            // Ge the variable dictionary
            Dictionary<string, object> variableDictionary = (Dictionary<string, object>)e.Argument;
            Control control = (Control)variableDictionary["[CONTROL]"];
            string messageText = (string)variableDictionary["[TEXT_MESSAGE]"];
            frmProcessing frmProcessing = (frmProcessing)variableDictionary["[FORM_PROCESSING]"];

            // Pass the variable dictionary to the worker event
            e.Result = variableDictionary;

            // Get the background worker
            if (sender is BackgroundWorker)
            {
                backgroundWorker = (BackgroundWorker)sender;
            }

            // The three generators run one after another on this thread with the same worker and
            // dictionary. An exception in one stops the ones after it and reaches the completion
            // handler as e.Error.
            CacheTools.GenerateSystemIcons(backgroundWorker, variableDictionary);
            CacheTools.GenerateSystemImages(backgroundWorker, variableDictionary);
            CacheTools.GenerateSystemLogos(backgroundWorker, variableDictionary);
        }

        /// <summary>
        /// Closes the form and restores the cursor before calling the caller's handler, also when
        /// the worker failed.
        /// </summary>
        static void OnGenerateSystemImagesRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e, Dictionary<string, object> variableDictionary)
        {
            frmProcessing frmProcessing = (frmProcessing)variableDictionary["[FORM_PROCESSING]"];
            RunWorkerCompletedEventHandler runWorkerCompletedEventHandler = (RunWorkerCompletedEventHandler)variableDictionary["[EVENT_RUN_WORKER_COMPLETED]"];
            
            frmProcessing.Close();
            Globals.MainForm.Cursor = Cursors.Default;

            // Fire the event handler
            if (runWorkerCompletedEventHandler != null)
            {
                // The caller receives the worker's own sender and event args, so it must check
                // e.Error before reading e.Result, which throws when an error is set.
                runWorkerCompletedEventHandler(sender, e);
            }
        }
    }
}
