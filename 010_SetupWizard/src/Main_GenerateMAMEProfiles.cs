using System;
using System.Collections.Generic;
using System.IO;
using System.ComponentModel;
using System.Windows.Forms;

using Dorsarix.Tools;
using Dorsarix.FrontEnd;

namespace SetupWizard
{
    public class Main_GenerateMAMEProfiles
    {
        /// <summary>
        /// Rebuilds arcade emulator profiles into destFolder on a background worker, behind a modal
        /// processing form.
        /// </summary>
        public static void GenerateMAMEProfiles(string destFolder, RunWorkerCompletedEventHandler runWorkerCompletedEventHandler)
        {
            Globals.MainForm.Cursor = Cursors.WaitCursor;
            frmProcessing frmProcessing = new frmProcessing();

            // Build the variable dictionary
            Dictionary<string, object> variableDictionary = new Dictionary<string, object>();
            variableDictionary["[CONTROL]"] = Globals.MainForm;
            variableDictionary["[TEXT_MESSAGE]"] = "";
            variableDictionary["[FORM_PROCESSING]"] = frmProcessing;
            // Carries the destination folder to the worker thread through the shared dictionary.
            variableDictionary["[PATH_DEST]"] = destFolder;
            variableDictionary["[EVENT_RUN_WORKER_COMPLETED]"] = runWorkerCompletedEventHandler;

            // Call the profile generator
            BackgroundWorker backgroundWorker = new BackgroundWorker();
            backgroundWorker.WorkerSupportsCancellation = true;
            backgroundWorker.WorkerReportsProgress = true;
            backgroundWorker.ProgressChanged += new ProgressChangedEventHandler(OnGenerateMAMEProfilesProgressChanged);
            backgroundWorker.DoWork += new DoWorkEventHandler(OnGenerateMAMEProfilesDoWork);
            // The dictionary is handed over here, since a failed worker has no result to carry it.
            backgroundWorker.RunWorkerCompleted += (sender, e) => OnGenerateMAMEProfilesRunWorkerCompleted(sender, e, variableDictionary);
            backgroundWorker.RunWorkerAsync(variableDictionary);

            frmProcessing.ShowDialog(Globals.MainForm);
        }

        static void OnGenerateMAMEProfilesProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            Dictionary<string, object> variableDictionary = (Dictionary<string, object>)e.UserState;
            Control control = (Control)variableDictionary["[CONTROL]"];
            string messageText = (string)variableDictionary["[TEXT_MESSAGE]"];
            frmProcessing frmProcessing = (frmProcessing)variableDictionary["[FORM_PROCESSING]"];

            frmProcessing.UpdateProgressBar(e.ProgressPercentage, messageText);
        }

        static void OnGenerateMAMEProfilesDoWork(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker backgroundWorker = null;

            // Ge the variable dictionary
            Dictionary<string, object> variableDictionary = (Dictionary<string, object>)e.Argument;
            Control control = (Control)variableDictionary["[CONTROL]"];
            string messageText = (string)variableDictionary["[TEXT_MESSAGE]"];
            frmProcessing frmProcessing = (frmProcessing)variableDictionary["[FORM_PROCESSING]"];
            string destFolder = (string)variableDictionary["[PATH_DEST]"];

            // Pass the variable dictionary to the worker event
            e.Result = variableDictionary;

            // Get the background worker
            if (sender is BackgroundWorker)
            {
                backgroundWorker = (BackgroundWorker)sender;
            }

            // Get the MAME version to process with
            string mameVersion = null;
            if (!MAMEXml.TryGetMAMEVersion(Settings.Files.MAME.MAMEExe, ref mameVersion))
            {
                // Without a version read from the configured emulator executable nothing is
                // generated, so the folder is left as it is and the caller gets the error.
                throw new InvalidOperationException(string.Format("The MAME version could not be read from \"{0}\".", Settings.Files.MAME.MAMEExe));
            }

            // Create or clear the folder
            if (Directory.Exists(destFolder))
            {
                FileIO.ClearDirectory(destFolder);
            }
            else
            {
                Directory.CreateDirectory(destFolder);
            }

            // Create the full MAME profiles
            SystemProfile.GenerateMAMEProfiles(backgroundWorker, variableDictionary, mameVersion, destFolder, true);

            // Create the light MAME profiles
            SystemProfile.GenerateMAMEProfiles(backgroundWorker, variableDictionary, mameVersion, destFolder, false);
        }

        /// <summary>
        /// Closes the form and restores the cursor, then passes the worker result on to the
        /// caller's handler, also when the worker failed.
        /// </summary>
        static void OnGenerateMAMEProfilesRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e, Dictionary<string, object> variableDictionary)
        {
            frmProcessing frmProcessing = (frmProcessing)variableDictionary["[FORM_PROCESSING]"];
            RunWorkerCompletedEventHandler runWorkerCompletedEventHandler = (RunWorkerCompletedEventHandler)variableDictionary["[EVENT_RUN_WORKER_COMPLETED]"];

            frmProcessing.Close();
            Globals.MainForm.Cursor = Cursors.Default;

            // Fire the event handler
            if (runWorkerCompletedEventHandler != null)
            {
                runWorkerCompletedEventHandler(sender, e);
            }
        }
    }
}
