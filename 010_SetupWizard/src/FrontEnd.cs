/*
 * Sets up the front end, then loads the MAME list in the background while a modal processing form
 * shows its progress. LoadData builds one argument dictionary holding the main form, a message
 * text and the processing form, and passes it to the load. The progress handler reads it back from
 * UserState, and the completion handler gets it through a lambda. The completion handler closes
 * the processing form, which ends the ShowDialog call in LoadData so the form can be disposed,
 * then restores the cursor and logs any error.
 */
using Dorsarix.FrontEnd;
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Windows.Forms;

namespace SetupWizard
{
	public class FrontEnd
	{
		public static void LoadData()
		{
			Console.WriteLine("FrontEnd_LoadData");

			Dorsarix.FrontEnd.RalveRixEvo.SetPaths();

			Globals.FrontEnd = new Dorsarix.FrontEnd.FrontEnd(Globals.MainForm, Settings.Files.LogFile);
			Globals.FrontEnd.Initialize();

			// show processing form
			Globals.MainForm.Cursor = Cursors.WaitCursor;

			frmProcessing frmProcessing = new frmProcessing();

			Dictionary<string, object> args = new Dictionary<string, object>();
			args["[CONTROL]"] = Globals.MainForm;
			args["[TEXT_MESSAGE]"] = "";
			args["[FORM_PROCESSING]"] = frmProcessing;

			// load MAME list
			MAMEData.LoadMAMEDataStarted += new EventHandler<DoWorkEventArgs>(OnLoadMAMEDataStarted);
			MAMEData.LoadMAMEDataProgressChanged += new EventHandler<ProgressChangedEventArgs>(OnLoadMAMEDataProgressChanged);
			// The arguments are handed over here, since a failed or cancelled load has no result.
			MAMEData.LoadMAMEDataCompleted += (sender, e) => OnLoadMAMEDataCompleted(sender, e, args);
			// Handlers are added on every call, so calling this twice fires the handlers twice per
			// event.
			MAMEData.LoadMAMEData(Globals.MainForm, true, args);

			// ShowDialog blocks here until the completion handler closes the form, so the load
			// must end with a completion event or the dialog stays open.
			frmProcessing.ShowDialog(Globals.MainForm);
			frmProcessing.Dispose();
		}


		private static void OnLoadMAMEDataStarted(object sender, DoWorkEventArgs e)
		{
		}

		private static void OnLoadMAMEDataProgressChanged(object sender, ProgressChangedEventArgs e)
		{
			Dictionary<string, object> variableDictionary = (Dictionary<string, object>)e.UserState;
			Control control = (Control)variableDictionary["[CONTROL]"];
			string textMessage = (string)variableDictionary["[TEXT_MESSAGE]"];
			frmProcessing frmProcessing = (frmProcessing)variableDictionary["[FORM_PROCESSING]"];
			// The message shown is the dictionary's text entry, which LoadData sets to an empty
			// string.
			frmProcessing.UpdateProgressBar(e.ProgressPercentage, textMessage);
		}

		private static void OnLoadMAMEDataCompleted(object sender, RunWorkerCompletedEventArgs e, Dictionary<string, object> variableDictionary)
		{
			Control control = (Control)variableDictionary["[CONTROL]"];
			frmProcessing frmProcessing = (frmProcessing)variableDictionary["[FORM_PROCESSING]"];
			frmProcessing.Close();
			// The cursor is restored on success and on failure alike; an error is only logged, not
			// shown to the user.
			Globals.MainForm.Cursor = Cursors.Default;
			if (e.Error != null)
			{
				Dorsarix.Tools.LogFile.WriteLine("FrontEnd", "OnLoadMAMEDataCompleted", e.Error.Message, e.Error.StackTrace);
			}

		}
	}
}
