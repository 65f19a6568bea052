// Stand-in for the front-end engine (the "RalveRix Evolution" layout, WizardType.RalveRixEvo):
// its host program, MAME data loader, icon renderer, MAME version reader, system profile
// generator and game launcher cannot be had here. These plain replacements only let the
// wizard's Evo code compile and run; nothing in the classic layout reaches them.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Dorsarix.FrontEnd
{
    public static class RalveRixEvo
    {
        public static void LoadFrontEnd() { }
        public static void SetPaths() { }
        public static void RestartFrontEnd() { }
        public static void ChangeSystem() { }
        public static void ZipLogsToDesktop() { }
        public static void ZipLastRunOutputToDesktop() { }
        public static void ViewLogFile(Form owner, string logName, float fontSize) { }

        /// <summary>
        /// No engine, so no system profile can be loaded.
        /// </summary>
        public static bool TryLoadSystemProfile(int index)
        {
            return false;
        }

        public static void XmlSettingEventHandler(object sender, EventArgs e) { }
        public static void MAMEFilterEventHandler(object sender, EventArgs e) { }
        public static void DrawSystemProfile(Control control, EventHandler changed, EventHandler help, float fontSize, Color textColor, Color linkColor, ref int tabIndex, ref int y) { }
        public static void DrawMAMEFilter(Control control, EventHandler changed, EventHandler help, float fontSize, Color textColor, Color linkColor, ref int tabIndex, ref int y) { }
        public static void DrawObject(Control control, object target, EventHandler changed, EventHandler help, float fontSize, Color textColor, Color linkColor, ref int tabIndex, ref int y) { }
    }

    /// <summary>
    /// The engine's host object.
    /// </summary>
    public class FrontEnd
    {
        public FrontEnd(Form form, string logFile) { }
        public void Initialize() { }
    }

    /// <summary>
    /// Loads no MAME data: the worker finishes at once and hands the arguments back as its
    /// progress state and result, as the callers expect.
    /// </summary>
    public static class MAMEData
    {
        public static event EventHandler<DoWorkEventArgs> LoadMAMEDataStarted;
        public static event EventHandler<ProgressChangedEventArgs> LoadMAMEDataProgressChanged;
        public static event EventHandler<RunWorkerCompletedEventArgs> LoadMAMEDataCompleted;

        public static void LoadMAMEData(Control control, bool showProgress, Dictionary<string, object> args)
        {
            BackgroundWorker worker = new BackgroundWorker { WorkerReportsProgress = true };
            worker.DoWork += (sender, e) =>
            {
                if (LoadMAMEDataStarted != null) LoadMAMEDataStarted(sender, e);
                worker.ReportProgress(100, args);
                e.Result = args;
            };
            worker.ProgressChanged += (sender, e) => { if (LoadMAMEDataProgressChanged != null) LoadMAMEDataProgressChanged(sender, e); };
            worker.RunWorkerCompleted += (sender, e) => { if (LoadMAMEDataCompleted != null) LoadMAMEDataCompleted(sender, e); };
            worker.RunWorkerAsync();
        }
    }

    public static class CacheTools
    {
        public static void GenerateSystemIcons(BackgroundWorker worker, Dictionary<string, object> args) { }
        public static void GenerateSystemImages(BackgroundWorker worker, Dictionary<string, object> args) { }
        public static void GenerateSystemLogos(BackgroundWorker worker, Dictionary<string, object> args) { }
    }

    public static class MAMEXml
    {
        /// <summary>
        /// No emulator is run here, so no version is read.
        /// </summary>
        public static bool TryGetMAMEVersion(string exe, ref string version)
        {
            return false;
        }
    }

    public partial class SystemProfile
    {
        public string[] GetVariableNameArray(string name)
        {
            return new string[0];
        }

        public static bool TrySaveXml(string fileName, SystemProfile systemProfile)
        {
            return false;
        }

        public static void GenerateMAMEProfiles(BackgroundWorker worker, Dictionary<string, object> args, string version, string destinationFolder, bool full) { }
    }

    public delegate string ReplaceVariablesDelegate(string text);

    public static class Variables
    {
        public static string OnReplaceVariables(string text)
        {
            return text;
        }
    }

    public class LogNode
    {
        public string Text;

        public override string ToString()
        {
            return Text;
        }
    }

    public class WriteLastRunOutputEventArgs : EventArgs
    {
        public SystemProfile SystemProfile;
        public List<LogNode> LogList = new List<LogNode>();
    }

    /// <summary>
    /// Launches nothing.
    /// </summary>
    public static class SystemLaunch
    {
        public delegate void VariableEventDelegate(object sender, object tag);

        public static void LaunchGame(Control control, SystemProfile systemProfile, object systemInfo, object game, EventHandler fadeOut, EventHandler fadeIn,
            EventHandler standby, EventHandler resume, EventHandler cancel, EventHandler<WriteLastRunOutputEventArgs> writeLastRunOutput,
            ReplaceVariablesDelegate replaceVariables, VariableEventDelegate exit, object tag) { }

        public static void CancelLaunchGame() { }
    }
}
