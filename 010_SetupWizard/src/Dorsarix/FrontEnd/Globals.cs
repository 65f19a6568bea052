using System;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using Dorsarix.Tools;

namespace Dorsarix.FrontEnd
{
    /// <summary>
    /// Objects shared by the whole program: the main window, the two ini files and the engine's
    /// assets (they stay null in the classic layout).
    /// </summary>
    public static class Globals
    {
        public static Form MainForm;
        public static IniFile RalveRixIniFile;
        public static IniFile CustomInputIniFile;
        public static Random Random = new Random();
        public static object Assets, Assets_MAME, Assets_MAME_SL, Assets_MAME_NSL;

        /// <summary>
        /// A bitmap from one of the program's resource files, e.g. ("SetupWizard.SetupWizard", "help").
        /// </summary>
        public static Bitmap GetResource(string baseName, string name)
        {
            return (Bitmap)new ResourceManager(baseName, typeof(Globals).Assembly).GetObject(name);
        }
    }

    /// <summary>
    /// A page that can rebuild its controls, e.g. after the font size changed.
    /// </summary>
    public interface IRefreshControls
    {
        void RefreshControls();
    }

    /// <summary>
    /// Marks a public member that frmObject lists; Name is its caption.
    /// </summary>
    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property)]
    public class XmlSettingAttribute : Attribute
    {
        public string Name;
        public bool Visible = true;
    }

    /// <summary>
    /// One choice offered for a member marked [XmlSetting]; index orders the choices.
    /// </summary>
    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property, AllowMultiple = true)]
    public class XmlOptionAttribute : Attribute
    {
        public int Index;
        public string Name;
        public string Translation;

        public XmlOptionAttribute(int index, string name) : this(index, name, name) { }

        public XmlOptionAttribute(int index, string name, string translation)
        {
            Index = index;
            Name = name;
            Translation = translation;
        }
    }

    public static class Reader
    {
        /// <summary>
        /// Sets value from the ini key when the key is there and converts; otherwise leaves it.
        /// </summary>
        public static bool TryRead<T>(ref T value, IniFile iniFile, string section, string key)
        {
            if (iniFile.Read(section, key) == null)
            {
                return false;
            }
            value = iniFile.Read<T>(section, key, value);
            return true;
        }
    }
}
