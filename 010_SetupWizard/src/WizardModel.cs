using System;
using System.Collections.Generic;

namespace SetupWizard
{
    /// <summary>
    /// The folder layout the wizard configures: the classic one beside the program, or the
    /// Evolution one under the user's application data.
    /// </summary>
    public enum WizardType { RalveRix, RalveRixEvo }

    /// <summary>
    /// Which pages the wizard walks through. The order is the order of the options of a
    /// "wizardmode" setting, which are picked by index.
    /// </summary>
    public enum WizardMode { Basic, Advanced, Custom, Search }

    /// <summary>
    /// One page of the wizard XML (a section element).
    /// </summary>
    public class XmlSection
    {
        public string Name, Translation, Type, Mode, Description;
        public List<XmlSetting> XmlSettingList = new List<XmlSetting>();

        /// <summary>
        /// An English file carries no translations, so the translation falls back to the name.
        /// </summary>
        public XmlSection(string name, string translation, string type, string mode, string description)
        {
            Name = name;
            Translation = translation ?? name;
            Type = type;
            Mode = mode;
            Description = description;
        }
    }

    /// <summary>
    /// One setting of a page: where it lives in the ini files (IniSection / IniName), its XML
    /// default, and, while the page is shown, the value read from the ini (IniDefault) and the
    /// value being edited (IniValue).
    /// </summary>
    public class XmlSetting
    {
        public string Name, Translation, Default, Type, Filter, IniSection, IniName, Description;
        public bool RegOnly;
        public string IniDefault, IniValue;
        public List<XmlOption> XmlOptionList = new List<XmlOption>();

        public XmlSetting(string name, string translation, string defaultValue, string type, string filter, string iniSection, string iniName, string regOnly, string description)
        {
            Name = name;
            Translation = translation ?? name;
            Default = defaultValue;
            Type = type;
            Filter = filter;
            IniSection = iniSection;
            IniName = iniName;
            RegOnly = String.Equals(regOnly, "true", StringComparison.OrdinalIgnoreCase);
            Description = description;
        }

        public void AddXmlOption(XmlOption xmlOption)
        {
            XmlOptionList.Add(xmlOption);
        }

        public bool IniValueChanged()
        {
            return IniValue != IniDefault;
        }

        /// <summary>
        /// The ini names of the checked options, joined with commas.
        /// </summary>
        public string CheckedItemsString
        {
            get
            {
                List<string> names = new List<string>();
                foreach (XmlOption xmlOption in XmlOptionList)
                {
                    if (xmlOption.IsChecked)
                    {
                        names.Add(xmlOption.IniName);
                    }
                }
                return String.Join(",", names.ToArray());
            }
        }

        public XmlOption GetXmlOption(string name)
        {
            return XmlOptionList.Find(xmlOption => xmlOption.Name == name);
        }
    }

    /// <summary>
    /// One choice of a setting. Jump names the section a question answer leads to; the defaults
    /// preset other settings of the page when the option is picked.
    /// </summary>
    public class XmlOption
    {
        public XmlSetting XmlSetting;
        public string Name, Translation, IniName, Url, Description, Jump;
        public bool IsChecked;
        public List<XmlDefault> XmlDefaultList = new List<XmlDefault>();

        public XmlOption(XmlSetting xmlSetting, string name, string translation, string iniName, string url, string description, string jump)
        {
            XmlSetting = xmlSetting;
            Name = name;
            Translation = translation ?? name;
            IniName = iniName;
            Url = url;
            Description = description;
            Jump = jump;
        }

        public void AddDefault(XmlDefault xmlDefault)
        {
            XmlDefaultList.Add(xmlDefault);
        }
    }

    /// <summary>
    /// A value that an option sets on another setting of the page, named by Name.
    /// </summary>
    public class XmlDefault
    {
        public string Name, Translation, Value;

        public XmlDefault(string name, string translation, string value)
        {
            Name = name;
            Translation = translation ?? name;
            Value = value;
        }
    }
}
