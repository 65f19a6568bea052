/*
 * Connects the setup wizard to the front end's launcher. LaunchGame passes the current system
 * profile, system info and game from Globals to SystemLaunch, along with this class's callbacks.
 * CancelLaunchGame forwards a cancel. Of the callbacks, only OnWriteLastOutput does any work: it
 * saves the launch log as a text file named after the system profile, in the folder that
 * TryGetLastRunOutputPath resolves.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Windows.Forms;

using Dorsarix.FrontEnd;

namespace SetupWizard
{
    public class LaunchProcess
    {
        /// <summary>
        /// Joins the text of every log node, one per line, and writes it to the last-run file,
        /// replacing any earlier file of that name. If the path cannot be resolved, nothing is
        /// written. Any exception is logged and not rethrown, so a failed write never reaches the
        /// launcher.
        /// </summary>
        static void WriteLastRunOutput(SystemProfile systemProfile, List<LogNode> logList)
        {
            try
            {
                string lastRunOutputPath = null;
                string fullPath = null;
                StringBuilder logEntries = new StringBuilder();

                // Add logs to the log list
                foreach (LogNode logNode in logList)
                {
                    logEntries.AppendLine(logNode.ToString());
                }

                // Get the last run output path and filename
                if (!TryGetLastRunOutputPath(systemProfile, ref lastRunOutputPath, ref fullPath))
                {
                    return;
                }

                // Create the last run output folder
                if (!Directory.Exists(lastRunOutputPath))
                {
                    Directory.CreateDirectory(lastRunOutputPath);
                }

                // Write the logs to a file
                File.WriteAllText(fullPath, logEntries.ToString());
            }
            catch (Exception exception)
            {
                Dorsarix.Tools.LogFile.WriteLine("WriteLastRunOutput", "LaunchProcess", exception.Message, exception.StackTrace);
            }
        }

        public static bool TryGetLastRunOutputPath(SystemProfile systemProfile, ref string lastRunOutputPath, ref string fullPath)
        {
            // Both outputs are cleared first, so a false result leaves them null whatever the
            // caller passed in.
            lastRunOutputPath = null;
            fullPath = null;

            // Get the last run output path
            if (!Dorsarix.Tools.PathTools.TryGetPath("[PATH_CACHE_LAST_RUN_OUTPUT]", ref lastRunOutputPath))
            {
                return false;
            }

            // Combine the last run output path and filename
            string fileName = String.Format("{0}.txt", systemProfile.FileName);
            // For example, a profile FileName of "snes" gives "snes.txt" inside the resolved
            // folder.
            fullPath = Path.Combine(lastRunOutputPath, fileName);

            return true;
        }

        /// <summary>
        /// The standby, resume, fade and cancel handlers do nothing when raised; SystemLaunch still
        /// receives one handler for each of these events.
        /// </summary>
        static void OnStandby(object sender, EventArgs e)
        {
        }

        static void OnResume(object sender, EventArgs e)
        {
        }

        static void OnFadeOut(object sender, EventArgs e)
        {
        }

        static void OnFadeIn(object sender, EventArgs e)
        {
        }

        static void OnCancelLaunch(object sender, EventArgs e)
        {
        }

        static void OnWriteLastOutput(object sender, WriteLastRunOutputEventArgs e)
        {
            WriteLastRunOutput(e.SystemProfile, e.LogList);
        }

        public static void LaunchGame(Control control, SystemLaunch.VariableEventDelegate exitEvent, object tag)
        {
            SystemLaunch.LaunchGame(control, Globals.CurrentSystemProfile, Globals.CurrentSystemInfo, Globals.CurrentGame, OnFadeOut, OnFadeIn, OnStandby, OnResume, OnCancelLaunch, OnWriteLastOutput, new ReplaceVariablesDelegate(Variables.OnReplaceVariables), exitEvent, tag);
        }

        public static void CancelLaunchGame()
        {
            SystemLaunch.CancelLaunchGame();
        }
    }
}
