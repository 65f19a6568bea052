/*
 * Holds three static settings objects, created when the class is first used: theme frame delays,
 * wizard list positions and general options. ThemeSettings works out its designer delay once, in
 * its constructor. It uses the main theme's name and, for any theme other than "000 Default", that
 * theme's own ini file. The delay properties carry XmlSetting display names, and Delay_Off is
 * marked not visible.
 */
using System.Text;
using System.ComponentModel;
using Dorsarix.FrontEnd;
using SetupWizard;

namespace Dorsarix.FrontEnd
{
    public static class MySettings
    {
        public static ThemeSettings Theme = new ThemeSettings();
        public static SetupWizardSettings SetupWizard = new SetupWizardSettings();
        public static OptionsSettings Options = new OptionsSettings();
        public class ThemeSettings
        {
            /// <summary>
            /// Starts at -1, the same value Delay_Off returns, and stays there unless the
            /// constructor assigns it.
            /// </summary>
            private int m_delay = -1;                
            public ThemeSettings()
            {
                string themeName = Dorsarix.Tools.PathTools.GetFileName(Settings.Themes.Default.Main);

                // The default theme gets a fixed 5000 and reads no file. Other themes look up
                // Customizer/FrameDelay in "<main theme directory>\<theme name>.ini", read as
                // Unicode.
                if (themeName == @"000 Default")
                {
                    m_delay = 5000;
                }
                else
                {
                    string iniFile = Dorsarix.Tools.PathTools.GetPath("[THEME_DIRECTORY_MAIN]") + @"\" + themeName + ".ini";
                    using (Dorsarix.Tools.IniFile ini = new Dorsarix.Tools.IniFile(iniFile, Encoding.Unicode))
                    {
                        // Get Frame Delay
                        Reader.TryRead<int>(ref m_delay, ini, @"Customizer", "FrameDelay");
                    }
                }
            }

            [XmlSetting(Name = "25 Fps")] 
            public int Delay_25FPS
            {
                // Milliseconds per frame by integer division: 25 gives 40, 30 gives 33 (33.3
                // truncated), 50 gives 20 and 60 gives 16.
                get { return 1000 / 25; }
            }
            [XmlSetting(Name = "30 Fps")]
            public int Delay_30FPS
            {
                get { return 1000 / 30; }
            }
            [XmlSetting(Name = "50 Fps")]
            public int Delay_50FPS
            {
                get { return 1000 / 50; }
            }
            [XmlSetting(Name = "60 Fps")]
            public int Delay_60FPS
            {
                get { return 1000 / 60; }
            }
            [XmlSetting(Name = "Theme Designer")]
            public int Delay_Theme
            {
                get { return m_delay; }
            }
            [XmlSetting(Visible = false)]
            public int Delay_Off
            {
                get { return -1; }
            }
        }
        public class SetupWizardSettings
        {
            private int m_frameIndex = -1;
            private int m_emuIndex = 0;
            public int FrameIndex
            {
                get { return m_frameIndex; }
                set { m_frameIndex = value; }
            }
            public int EmulatorIndex
            {
                get { return m_emuIndex; }
                set { m_emuIndex = value; }
            }        
        }
        public class OptionsSettings
        {
            public WizardType WizardType;
            public bool Checksum32x;
            public int Checksum32xLength;
            public bool MoveSettings;
            public string Password;
            public OptionsSettings()
            {
                WizardType = WizardType.RalveRixEvo;
                Checksum32x = false;
                // 1024 * 1024 = 1,048,576. MoveSettings is not set here and keeps its default
                // false.
                Checksum32xLength = 1024 * 1024;
                Password = null;
            }
        }
    }
}
