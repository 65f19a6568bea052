/*
 * Imports the checked entries of a system profile list on a BackgroundWorker while a modal
 * processing form shows progress. ImportSystemProfile puts the main form, the shared progress
 * message, the form, the list and the parallel check array into one dictionary, which both the
 * worker and the progress handler read. For each checked profile, the RalveRixEvo wizard type adds
 * it directly. The other wizard types find or free a slot in the RalveRix ini file, asking on the
 * UI thread before overwriting an existing profile. The completion handler closes the form and
 * shows any worker error.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;

using Dorsarix.Tools;
using Dorsarix.FrontEnd;

namespace SetupWizard
{
    public class Main_ImportProfiles
    {
        public static void ImportSystemProfile(List<SystemProfile> systemProfileList, bool[] checkList)
        {
            Globals.MainForm.Cursor = Cursors.WaitCursor;
            frmProcessing frmProcessing = new frmProcessing();

            // Build the variable dictionary
            Dictionary<string, object> variableDictionary = new Dictionary<string, object>();
            variableDictionary["[CONTROL]"] = Globals.MainForm;
            variableDictionary["[TEXT_MESSAGE]"] = "";
            variableDictionary["[FORM_PROCESSING]"] = frmProcessing;
            variableDictionary["[SYSTEM_PROFILE_LIST]"] = systemProfileList;
            // checkList is read by the same index as systemProfileList, so it must be at least as
            // long as the list. A shorter array makes the worker throw at that index, ending the
            // import there.
            variableDictionary["[CHECK_LIST]"] = checkList;

            // Call the profile importer
            BackgroundWorker backgroundWorker = new BackgroundWorker();
            backgroundWorker.WorkerSupportsCancellation = true;
            backgroundWorker.WorkerReportsProgress = true;
            backgroundWorker.ProgressChanged += new ProgressChangedEventHandler(OnImportProfilesProgressChanged);
            backgroundWorker.DoWork += new DoWorkEventHandler(OnImportProfilesDoWork);
            // The dictionary is handed on here, as a failed worker has no result to read it from.
            backgroundWorker.RunWorkerCompleted += delegate(object sender, RunWorkerCompletedEventArgs e) { OnImportProfilesRunWorkerCompleted(variableDictionary, e); };
            backgroundWorker.RunWorkerAsync(variableDictionary);

            // ShowDialog blocks until the completion handler closes the form; the worker's
            // progress and completion events are delivered through the message loop it runs.
            frmProcessing.ShowDialog(Globals.MainForm);
        }

        static void OnImportProfilesProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            Dictionary<string, object> variableDictionary = (Dictionary<string, object>)e.UserState;
            Control control = (Control)variableDictionary["[CONTROL]"];
            string messageText = (string)variableDictionary["[TEXT_MESSAGE]"];
            frmProcessing frmProcessing = (frmProcessing)variableDictionary["[FORM_PROCESSING]"];

            frmProcessing.UpdateProgressBar(e.ProgressPercentage, messageText);
        }

        /// <summary>
        /// Stores the message where the progress handler will read it and reports the percentage.
        /// It then returns false only if cancellation was requested, telling the caller to stop.
        /// With no worker it reports nothing and returns true, so the import runs to its end.
        /// </summary>
        static bool TryUpdateProgress(BackgroundWorker backgroundWorker, Dictionary<string, object> variableDictionary, int percentProgress, string message)
        {
            if (backgroundWorker == null)
            {
                return true;
            }

            variableDictionary["[TEXT_MESSAGE]"] = message;
            backgroundWorker.ReportProgress(percentProgress, variableDictionary);

            if (backgroundWorker.CancellationPending)
            {
                return false;
            }

            return true;
        }

        static void OnImportProfilesDoWork(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker backgroundWorker = null;

            // Get the background worker
            if (sender is BackgroundWorker)
            {
                backgroundWorker = (BackgroundWorker)sender;
            }

            // Ge the variable dictionary
            Dictionary<string, object> variableDictionary = (Dictionary<string, object>)e.Argument;
            Control control = (Control)variableDictionary["[CONTROL]"];
            string messageText = (string)variableDictionary["[TEXT_MESSAGE]"];
            frmProcessing frmProcessing = (frmProcessing)variableDictionary["[FORM_PROCESSING]"];
            List<SystemProfile> systemProfileList = (List<SystemProfile>)variableDictionary["[SYSTEM_PROFILE_LIST]"];
            bool[] checkList = (bool[])variableDictionary["[CHECK_LIST]"];

            // Pass the variable dictionary to the worker event
            e.Result = variableDictionary;

            // Process the import profiles
            for (int i = 0; i < systemProfileList.Count; i++)
            {
                // Skip an unchecked profile and go on with the next
                if (!checkList[i])
                {
                    continue;
                }

                // Get a temporary system profile
                SystemProfile systemProfile = systemProfileList[i];
                int selectedIndex;

                // Check the wizard type
                if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
                {
                    // This path adds the profile without the existence check and slot lookup done
                    // in the other branch.
                    SystemProfileDialog.AddSystemProfile(systemProfile, false, false, false);
                }
                else
                {
                    // When SystemProfileExists finds a matching profile, selectedIndex receives
                    // its slot. The overwrite question goes through control.Invoke because this
                    // loop runs on a worker thread, and the worker waits for the answer before
                    // going on.
                    selectedIndex = 0;

                    // Does it exist?
                    if (SystemProfileManager.SystemProfileExists(Globals.RalveRixIniFile, systemProfile, ref selectedIndex))
                    {
                        // Ask to overwrite; No skips only this profile
                        if ((DialogResult)control.Invoke(new Func<DialogResult>(() => MessageBox.Show(frmProcessing, String.Format("The {0} Profile Already Exists\nOverwrite?", systemProfile.Name), "Overwrite", MessageBoxButtons.YesNo))) != DialogResult.Yes)
                        {
                            continue;
                        }

                        // Delete the existing system
                        SystemProfileManager.DeleteSystemProfile(Globals.RalveRixIniFile, selectedIndex);
                    }

                    // Add more profiles if needed and make the profile file
                    selectedIndex = SystemProfileManager.GetEmptySystemProfileSlot(Globals.RalveRixIniFile);
                    // The profile file path is built from the profile name; for example, "Arcade"
                    // gives Arcade.ini in the system profiles folder.
                    string profileFile = Path.Combine(Settings.Folders.SystemProfiles, systemProfile.Name + ".ini");
                    SystemProfileDialog.AddSystemProfile(Globals.RalveRixIniFile, selectedIndex, profileFile, false, false, false);
                }

                // Update the progress bar
                int progressValue = (int)((float)i / systemProfileList.Count * 100.0f);
                // Progress is computed before counting the current profile, so four checked
                // profiles report 0, 25, 50 and 75 percent. Unchecked profiles, and profiles the
                // user declines to overwrite, report nothing.
                if (!TryUpdateProgress(backgroundWorker, variableDictionary, progressValue, String.Format("Processing {0}", systemProfile.Name)))
                {
                    // On cancellation the remaining profiles are left unprocessed, while those
                    // already added stay added.
                    return;
                }
            }
        }

        /// <summary>
        /// Unlike the other generators, there is no caller handler to pass the result to; an error
        /// of the worker is shown once the form is closed.
        /// </summary>
        static void OnImportProfilesRunWorkerCompleted(Dictionary<string, object> variableDictionary, RunWorkerCompletedEventArgs e)
        {
            frmProcessing frmProcessing = (frmProcessing)variableDictionary["[FORM_PROCESSING]"];
            
            frmProcessing.Close();
            Globals.MainForm.Cursor = Cursors.Default;
            // Errors from the worker, such as one caused by a short checkList, are only shown here
            // after the form has closed; they are not rethrown.
            if (e.Error != null)
            {
                MessageBox.Show(Globals.MainForm, e.Error.Message, "Import");
            }
        }
    }
}
