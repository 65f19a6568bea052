/*
 * Static defaults for the wizard, grouped in two nested classes whose fields are shared across the
 * process rather than held per instance. Options names the application and its ini and XML files,
 * and SetupWizard keeps display choices and the last position in each list.
 * SystemProfileSelection, in the same namespace, reads Options.WizardType and
 * SetupWizard.EmulatorIndex from here, so it starts in the RalveRix mode.
 */
using System;
using System.Drawing;

namespace SetupWizard
{
    public class MySettings
    {
        public class Options
        {
            public const string Version = "3.1.5";
            public const string AppName = "RalveRix";
            
            public static string IniFileName = "RalveRix.ini";
            /// <summary>
            /// {0} is a string.Format placeholder, and both XML names use the same pattern.
            /// </summary>
            public static string XmlFileName = "SetupWizard_{0}.xml";
            public static string XmlFileName_MultiLingual = "SetupWizard_{0}.xml";
            public static bool MultiLingual = true;
            public static WizardType WizardType = global::SetupWizard.WizardType.RalveRix;
        }

        public class SetupWizard
        {
            public static bool ShowPanel = true;
            public static bool ArcadeMode = false;
            public static bool EnableHTML = false;
            public static Color TextColor = Color.Black;
            public static Color LinkColor = Color.FromArgb(255, 202, 81, 00);
            public static WizardMode WizardMode = global::SetupWizard.WizardMode.Basic;
            public static string[] CustomArray = new string[0];
            public static string[] SearchArray = new string[0];
            public static bool SavePosition = false;
            public static int SectionIndex = -1;
            public static string SearchText = string.Empty;
            public static int EmulatorIndex = 0;
            public static int EmulatorGroupIndex = 0;
            public static int DaphneIndex = 0;
            public static int HTMLAppsIndex = 0;
            public static int ExternalAppsIndex = 0;
            public static int RadioStationsIndex = 0;
            public static int NewsFeedsIndex = 0;
            public static int MappedDrivesIndex = 0;
            public static int SystemIndex = 0;
        }
    }
}
