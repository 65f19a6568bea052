/*
 * Builds one page of a settings wizard from an XmlSection and keeps each setting's value in step
 * with two INI files or the registry. ShowSettings stores the section in a static field and calls
 * LoadIniValues to fill IniDefault and IniValue. It then draws one control per setting, chosen by
 * its Type, and wires each to a handler in this class. A second pass on the section's own Type
 * either creates a whole-page custom control or restores a saved selector index. Handlers write
 * edits into XmlSetting.IniValue, and SaveIniValues later writes the changed ones back, sending
 * input sections to the custom input INI file and the rest to the RalveRix INI file. Selector
 * combo boxes go through ProcessIndexedSetting, which saves the previous entry's settings and
 * reloads every other setting for the new entry; since all state is static, the fields describe
 * one page at a time.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.Globalization;

using Dorsarix.FrontEnd;
using Dorsarix.Tools;

namespace SetupWizard
{
   /// <summary>
   /// Holds the current page's state in static fields and static members only; no instance of the
   /// class is used.
   /// </summary>
   public class Main
   {
      /// <summary>
      /// Section drawn by the last ShowSettings call. ProcessIndexedSetting, TryGetSettingByType
      /// and SetMAMEPaths walk its settings, so they only work after ShowSettings has run.
      /// </summary>
      private static XmlSection m_xmlSection;
      /// <summary>
      /// One flag per selector combo box, each passed by ref to ProcessIndexedSetting. While it is
      /// false, a selection change skips saving the previous entry's values. ProcessIndexedSetting
      /// sets it true at its end, and nothing in this class resets it.
      /// </summary>
      private static bool m_emulatorLoaded;
      private static bool m_systemLoaded;
      private static bool m_emulatorGroupLoaded;
      private static bool m_daphneLoaded;
      private static bool m_htmlAppsLoaded;
      private static bool m_externalAppsLoaded;
      private static bool m_radioStationsLoaded;
      private static bool m_newsFeedsLoaded;
      private static bool m_mappedDrivesLoaded;
      /// <summary>
      /// Whole-page custom controls, created by ShowSettings from the section's Type or from a
      /// setting Type. They are kept so that RefreshDownloads can refresh the download lists and
      /// Dispose can release them.
      /// </summary>
      private static SystemProfileSelection m_emuSelection;
      private static SystemProfileSelection m_mameSelection;
      private static DownloadControl m_emuDownload;
      private static DownloadControl m_themeDownload;
      /// <summary>
      /// Shared by the plugin download list and the repository update list; whichever of those two
      /// settings is drawn last is the one held here.
      /// </summary>
      private static DownloadControl m_pluginDownload;
      private static PluginSetup m_pluginSetup;
      private static ThemeSelector m_themeSelect;
      private static Thankyou m_thankYou;
      private static CheckKaraoke m_checkKaraoke;      
      private static CustomSelect m_customSelect;
      private static SearchSelect m_searchSelect;
      private static VerifySetup m_verifySetup;
      /// <summary>
      /// Emulator config combo box found by the last EditConfig_Click. It is kept so the list can
      /// be rebuilt when the external editor exits.
      /// </summary>
      private static ComboBox m_configComboBox;

      /// <summary>
      /// Subscribes once, before the class is first used, so a successful repository login
      /// refreshes whichever download lists exist at that time.
      /// </summary>
      static Main()
      {
         GXRepoAPI.LoginSuccess += OnLoginSuccess;         
      }

      #region INITIAL STARTUP
      /// <summary>
      /// Lays controls out top to bottom, starting 8 pixels down. Each Draw call takes tabIndex and
      /// yPosition by ref and advances them past what it drew, so the order of settings in the
      /// section is their order on screen. The return value is the y position below the last
      /// control, which lets the caller size or scroll the page. Layout is suspended while the
      /// controls are added and resumed once at the end.
      /// </summary>
      public static int ShowSettings(Control control, XmlSection xmlSection, float fontSize, Color textColor, Color linkColor)
      {
         m_xmlSection = xmlSection;
         int yPosition = 8;
         int tabIndex = 0;

         control.SuspendLayout();

         // The title block reports its bottom edge through the out parameter, which overwrites the
         // starting yPosition of 8.
         List<Control> title = FormControls.AddTitle(control, 
            8, 
            yPosition, 
            m_xmlSection.Translation, 
            m_xmlSection.Description,
            false,
            Settings.SetupWizard.FontSize,
            MySettings.SetupWizard.TextColor,
            out yPosition);

         control.Controls.AddRange(title.ToArray());
         // Leaves a 20 pixel gap between the title block and the first setting.
         yPosition += 20;

         // Must come before drawing, because the Draw calls and helpers such as GetComboBoxSelect
         // and the key converters read IniValue, which this call fills.
         LoadIniValues(xmlSection);

         foreach (XmlSetting xmlSetting in m_xmlSection.XmlSettingList)
         {
            // The Type is lower-cased before matching, so the XML may spell types in any case. A
            // type with no case here draws nothing and uses no vertical space.
            switch (xmlSetting.Type.ToLower())
            {
               case "title":
                  FormControls.DrawTitle(control, xmlSetting, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "label":
                  FormControls.DrawLabel(control, xmlSetting, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               // The four folder-like types share DrawFolder and differ only in their open and
               // browse handlers; all of them write typed text into IniValue through
               // TextBox_TextChanged.
               case "file":
                  FormControls.DrawFolder(control, new EventHandler(TextBox_TextChanged),
                     new EventHandler(FileHandler.FileOpen_Click),
                     new EventHandler(FileHandler.FileBrowse_Click),
                     new EventHandler(Help_Click), xmlSetting, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "filepath":
                  FormControls.DrawFolder(control, new EventHandler(TextBox_TextChanged),
                     new EventHandler(FileHandler.FilePathOpen_Click),
                     new EventHandler(FileHandler.FilePathBrowse_Click),
                     new EventHandler(Help_Click), xmlSetting, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "folder":
                  FormControls.DrawFolder(control, new EventHandler(TextBox_TextChanged),
                     new EventHandler(FileHandler.FolderOpen_Click),
                     new EventHandler(FileHandler.FolderBrowse_Click),
                     new EventHandler(Help_Click), xmlSetting, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "multifolder":
                  FormControls.DrawFolder(control, new EventHandler(TextBox_TextChanged),
                     new EventHandler(FileHandler.MultiFolderOpen_Click),
                     new EventHandler(FileHandler.MultiFolderBrowse_Click),
                     new EventHandler(Help_Click), xmlSetting, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "textbox":
                  FormControls.DrawTextBox(control,
                     new EventHandler(TextBox_TextChanged),
                     new EventHandler(Help_Click), xmlSetting, fontSize, textColor, ref tabIndex, ref yPosition, false, false, false, false);
                  break;
               case "password":
                  FormControls.DrawTextBox(control,
                     new EventHandler(TextBox_TextChanged),
                     new EventHandler(Help_Click), xmlSetting, fontSize, textColor, ref tabIndex, ref yPosition, false, true, false, false);
                  break;
               // Key and button settings show the stored code converted to a readable name and are
               // edited through a click handler that captures input. No TextChanged handler is
               // attached, so the text box itself never writes IniValue.
               case "dikey":
                  FormControls.DrawKeyboard(control,
                     new EventHandler(DIKey_Click),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetDIKString(xmlSetting.IniValue), fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "vkkey":
                  FormControls.DrawKeyboard(control,
                     new EventHandler(VKKey_Click),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetKeyString(xmlSetting.IniValue), fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "joybutton":
                  FormControls.DrawKeyboard(control,
                     new EventHandler(JoyButton_Click),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetJoyString(xmlSetting.IniValue), fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "multidikey":
                  FormControls.DrawKeyboard(control,
                     new EventHandler(MultiDIKey_Click),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetDIKString(xmlSetting.IniValue), fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "multivkkey":
                  FormControls.DrawKeyboard(control,
                     new EventHandler(MultiVKKey_Click),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetKeyString(xmlSetting.IniValue), fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "multijoybutton":
                  FormControls.DrawKeyboard(control,
                     new EventHandler(MultiJoyButton_Click),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetJoyString(xmlSetting.IniValue), fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               // MCE buttons show the raw stored value with no conversion.
               case "mcebutton":
                  FormControls.DrawKeyboard(control,
                     new EventHandler(MCEButton_Click),
                     new EventHandler(Help_Click), xmlSetting, xmlSetting.IniValue, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               // Options are listed by Translation. GetComboBoxSelect preselects the entry whose
               // IniName matches the stored value, or the Default's entry when the setting has no
               // INI section or value.
               case "combobox":
                  FormControls.DrawComboBox(control,
                     new EventHandler(ComboBox_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, GetOptionArray(xmlSetting.XmlOptionList), GetComboBoxSelect(xmlSetting), fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               // Flags keep several options in one value; GetCheckedListBoxChecked ticks each row
               // whose option is found inside that value.
               case "flags":
                  FormControls.DrawCheckedListBox(control,
                     new EventHandler(CheckedListBox_Clicked),
                     new EventHandler(Help_Click), xmlSetting, GetOptionArray(xmlSetting.XmlOptionList), GetCheckedListBoxChecked(xmlSetting), fontSize, textColor, ref tabIndex, ref yPosition);
                  break;                  
               case "radiobutton":
                  FormControls.DrawRadioButton(control,
                     new EventHandler(RadioButton_CheckedChanged), xmlSetting, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "links":
                  FormControls.DrawLinks(control,
                     new EventHandler(Link_Click), xmlSetting, fontSize, textColor, linkColor, ref tabIndex, ref yPosition);
                  break;
               case "mamefolder":
                  FormControls.DrawFolder(control, new EventHandler(MAMEFolder_TextChanged),
                     new EventHandler(FileHandler.FolderOpen_Click),
                     new EventHandler(FileHandler.FolderBrowse_Click),
                     new EventHandler(Help_Click), xmlSetting, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               // The option list order must match the WizardMode enum. The current mode is used as
               // an index, so mode value 1 makes the second option the default, and
               // WizardMode_CheckedChanged maps a checked option back to the enum by its position.
               case "wizardmode":
                  xmlSetting.Default = xmlSetting.XmlOptionList[(int)MySettings.SetupWizard.WizardMode].Name;

                  FormControls.DrawRadioButton(control,
                     new EventHandler(WizardMode_CheckedChanged), xmlSetting, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;               
               case "language":
                  FormControls.DrawRadioButton(control,
                     new EventHandler(Language_CheckedChanged), xmlSetting, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               // Sets the section jump from the default answer before drawing, so moving on
               // without touching the question follows the Jump of the default option.
               case "question":
                  SetJumpDefault(xmlSetting);

                  FormControls.DrawRadioButton(control,
                     new EventHandler(Question_CheckedChanged), xmlSetting, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               // The codec list is positional. The stored value is an item index, and
               // DVDCodec_SelectedIndexChanged writes the new index back as a string.
               case "dvdcodec":
                  FormControls.DrawComboBox(control,
                     new EventHandler(DVDCodec_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetDVDCodecArray(), RalveRix.GetComboBoxIndex(xmlSetting.IniSection, xmlSetting.IniName), fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "joy":
                  // A missing stored value is shown as the placeholder entry.
                  // Joy_SelectedIndexChanged turns that entry back into an empty string when it is
                  // selected.
                  string joy = RalveRix.GetComboBoxValue(xmlSetting.IniSection, xmlSetting.IniName);
                  if (joy == null)
                  {
                     joy = "-all attached devices-";
                  }
                  FormControls.DrawComboBox(control,
                     new EventHandler(Joy_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetJoystickArray(), joy, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               // These list-based combo boxes store the selected text itself as the value, through
               // EmuConfig_SelectedIndexChanged.
               case "database":
                  FormControls.DrawComboBox(control,
                     new EventHandler(EmuConfig_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetDatabaseArray(), RalveRix.GetComboBoxValue(xmlSetting.IniSection, xmlSetting.IniName), fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "customback":
                  FormControls.DrawComboBox(control,
                     new EventHandler(EmuConfig_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetCustomBackArray(), RalveRix.GetComboBoxValue(xmlSetting.IniSection, xmlSetting.IniName), fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "logos":
                  FormControls.DrawComboBox(control,
                     new EventHandler(EmuConfig_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetLogoArray(), RalveRix.GetComboBoxValue(xmlSetting.IniSection, xmlSetting.IniName), fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "ip":
                  FormControls.DrawComboBox(control,
                     new EventHandler(IPAddress_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetIPAddressArray(), RalveRix.GetComboBoxValue(xmlSetting.IniSection, xmlSetting.IniName), fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               // Adds an edit button beside the list; EditConfig_Click opens the selected config
               // in the external editor.
               case "emuconfig":
                  FormControls.DrawComboBoxButton(control,
                     new EventHandler(EmuConfig_SelectedIndexChanged),
                     new EventHandler(EditConfig_Click),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetEmuConfigArray(), RalveRix.GetComboBoxValue(xmlSetting.IniSection, xmlSetting.IniName), fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "font":
                  FormControls.DrawComboBox(control,
                     new EventHandler(EmuConfig_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetFontArray(), RalveRix.GetComboBoxValue(xmlSetting.IniSection, xmlSetting.IniName), fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "255":
                  FormControls.DrawComboBox(control,
                     new EventHandler(EmuConfig_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.Get255Array(), RalveRix.GetComboBoxValue(xmlSetting.IniSection, xmlSetting.IniName), fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               // The extra button beside this text box is handled by
               // Main_LaunchFile.LaunchFile_Click.
               case "launchfile":
                  FormControls.DrawTextBoxButton(control,
                     new EventHandler(TextBox_TextChanged),
                     new EventHandler(Main_LaunchFile.LaunchFile_Click),
                     new EventHandler(Help_Click), xmlSetting, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               // GetRepoDownloadList fills the row data and the matching node list for the given
               // category, and the header array sets the columns, headed by a Select column. The
               // control is placed at the current yPosition, which this case does not advance.
               case "themedownload":
                  string[][] themeArrayData;
                  List<RepoNode> themeNodeList;
                  
                  RalveRix.GetRepoDownloadList("Themes", out themeArrayData, out themeNodeList);

                  m_themeDownload = new DownloadControl(new string[] { "Select", "Name", "Version", "Author", "Description" }, themeArrayData, themeNodeList, Settings.Folders.Themes, yPosition, "Download", false);
                  break;               
               case "plugindownload":
                  string[][] pluginArrayData;
                  List<RepoNode> pluginNodeList;

                  RalveRix.GetRepoDownloadList("Plugins", out pluginArrayData, out pluginNodeList);

                  m_pluginDownload = new DownloadControl(new string[] { "Select", "Name", "Version", "Author", "Description" }, pluginArrayData, pluginNodeList, Settings.Folders.Plugins, yPosition, "Download", true);
                  break;
               // The update list covers all categories, adds a Category column and uses an Update
               // action. It is stored in the same field as the plugin download list.
               case "repoupdates":
                  string[][] updateArrayData;
                  List<RepoNode> updateNodeList;

                  RalveRix.GetRepoUpdateList("All", out updateArrayData, out updateNodeList);

                  m_pluginDownload = new DownloadControl(new string[] { "Select", "Name", "Version", "Author", "Category", "Description" }, updateArrayData, updateNodeList, Settings.Folders.Plugins, yPosition, "Update", true);
                  break;
               case "pluginsetup":
                  m_pluginSetup = new PluginSetup(yPosition);
                  break;
               case "karaokecheck":
                  m_checkKaraoke = new CheckKaraoke(xmlSetting, yPosition);
                  break;
               case "thankyou":
                  m_thankYou = new Thankyou(xmlSetting, yPosition);
                  break;
               // Selector combo boxes like this one start with no selection (-1). The section-type
               // switch below selects the saved entry afterwards, which raises the change handler
               // and loads that entry's settings.
               case "emusetup":
                  FormControls.DrawComboBox(control,
                     new EventHandler(EmulatorSetup_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetSystemArray(), -1, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               // System profile controls are drawn only when the profile for the saved emulator
               // index loads; otherwise this setting adds nothing to the page.
               case "systemprofile":
                  if (RalveRixEvo.TryLoadSystemProfile(MySettings.SetupWizard.EmulatorIndex))
                  {
                     RalveRixEvo.DrawSystemProfile(control, new EventHandler(RalveRixEvo.XmlSettingEventHandler),
                     new EventHandler(Help_Click), fontSize, textColor, linkColor, ref tabIndex, ref yPosition);
                  }
                  break;
               // The filter and asset groups are drawn by RalveRixEvo with its own change handler,
               // not with the handlers in this class.
               case "mamefilter":
                  RalveRixEvo.DrawMAMEFilter(control, new EventHandler(RalveRixEvo.MAMEFilterEventHandler),
                     new EventHandler(Help_Click), fontSize, textColor, linkColor, ref tabIndex, ref yPosition);
                  break;
               case "systemassets":
                  RalveRixEvo.DrawObject(control, Dorsarix.FrontEnd.Globals.Assets, new EventHandler(RalveRixEvo.XmlSettingEventHandler),
                     new EventHandler(Help_Click), fontSize, textColor, linkColor, ref tabIndex, ref yPosition);
                  break;
               case "systemassets_mame":
                  RalveRixEvo.DrawObject(control, Dorsarix.FrontEnd.Globals.Assets_MAME,
                     new EventHandler(RalveRixEvo.XmlSettingEventHandler),
                     new EventHandler(Help_Click), fontSize, textColor, linkColor, ref tabIndex, ref yPosition);
                  break;
               case "systemassets_mame_sl":
                  RalveRixEvo.DrawObject(control, Dorsarix.FrontEnd.Globals.Assets_MAME_SL, 
                     new EventHandler(RalveRixEvo.XmlSettingEventHandler),
                     new EventHandler(Help_Click), fontSize, textColor, linkColor, ref tabIndex, ref yPosition);
                  break;
               case "systemassets_mame_nsl":
                  RalveRixEvo.DrawObject(control, Dorsarix.FrontEnd.Globals.Assets_MAME_NSL, 
                     new EventHandler(RalveRixEvo.XmlSettingEventHandler),
                     new EventHandler(Help_Click), fontSize, textColor, linkColor, ref tabIndex, ref yPosition);
                  break;
               case "emugroups":
                  FormControls.DrawComboBox(control,
                     new EventHandler(EmulatorGroups_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetEmulatorGroups(), -1, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "htmlapps":
                  FormControls.DrawComboBox(control,
                     new EventHandler(HTMLApps_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetHTMLApps(), -1, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "daphne":
                  FormControls.DrawComboBox(control,
                     new EventHandler(Daphne_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetDaphneGames(), -1, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "extapps":
                  FormControls.DrawComboBox(control,
                     new EventHandler(ExternalApps_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetExternalApps(), -1, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "radiostations":
                  FormControls.DrawComboBox(control,
                     new EventHandler(RadioStations_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetRadioStations(), -1, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "newsfeeds":
                  FormControls.DrawComboBox(control,
                     new EventHandler(NewsFeeds_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetNewsFeeds(), -1, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "mappeddrives":
                  FormControls.DrawComboBox(control,
                     new EventHandler(MappedDrives_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, RalveRix.GetMappedDrives(), -1, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               // The system list comes from a different source than the other selectors, but it
               // follows the same selection and reload path.
               case "systemsetup":
                  FormControls.DrawComboBox(control,
                     new EventHandler(SystemSetup_SelectedIndexChanged),
                     new EventHandler(Help_Click), xmlSetting, PinballX.GetSystems(), -1, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               case "color":
                  FormControls.DrawColorButton(control,
                     new EventHandler(Color_Click),
                     new EventHandler(Help_Click), xmlSetting, fontSize, textColor, ref tabIndex, ref yPosition);
                  break;
               // Registry-backed settings read their value at draw time by passing Type,
               // IniSection and IniName to RegistryTools. A value name that starts with "pass", in
               // any case, is drawn masked. LoadIniValues and the save methods skip these
               // settings, because Registry_TextChanged writes every edit at once.
               case "classesroot":
               case "currentconfig":
               case "currentuser":
               case "dyndata":
               case "localmachine":
               case "performancedata":
               case "users":
                  xmlSetting.IniValue = RegistryTools.ReadRegistryValue(xmlSetting.Type, xmlSetting.IniSection, xmlSetting.IniName);

                  FormControls.DrawTextBox(control,
                     new EventHandler(Registry_TextChanged),
                     new EventHandler(Help_Click), xmlSetting, fontSize, textColor, ref tabIndex, ref yPosition, false, xmlSetting.IniName.ToLower().StartsWith("pass"), false, false);
                  break;               
               // The action a button performs is chosen by its setting Name in Button_Click.
               case "button":
                  FormControls.DrawButton(control,
                     new EventHandler(Button_Click),
                     new EventHandler(Help_Click), xmlSetting, xmlSetting.Name, fontSize, ref tabIndex, ref yPosition);
                  break;
            }
         }

         // custom controls
         if (m_xmlSection.Type != null)
         {
            // This second pass is keyed on the section's own Type and is skipped when the section
            // has none. It either creates a whole-page custom control, or, on selector pages,
            // finds the selector drawn above by its setting Type and restores the saved index.
            ComboBox comboBox = null;

            switch (m_xmlSection.Type.ToLower())
            {
               case "themeselect":
                  m_themeSelect = new ThemeSelector(yPosition);
                  break;
               case "emudownload":
                  // Emulator downloads list the system profiles found in the profiles folder and
                  // use the current emulator path. OnDownloadFolder updates that path when the
                  // user chooses a destination, and OnDownloadComplete offers an import when
                  // downloads finish.
                  List<SystemProfile> systemProfileList = SystemProfileManager.GetSystemProfileList(Settings.Folders.SystemProfiles);
                  m_emuDownload = new DownloadControl(yPosition, systemProfileList, Settings.SetupWizard.EmuPath1);
                  m_emuDownload.OnDownloadFolder += OnDownloadFolder;
                  m_emuDownload.OnDownloadComplete += OnDownloadComplete;
                  break;
               case "emuselect":
                  m_emuSelection = new SystemProfileSelection(yPosition, false);
                  break;
               case "mameselect":
                  m_mameSelection = new SystemProfileSelection(yPosition, true);
                  break;
               case "custom":
                  m_customSelect = new CustomSelect(yPosition);
                  break;
               case "search":
                  m_searchSelect = new SearchSelect(yPosition);
                  break;
               case "verifysetup":
                  m_verifySetup = new VerifySetup(yPosition);
                  break;
               case "emusetup":
                  if (TryGetControlByType(control, "EmuSetup", out comboBox))
                  {
                     // The clamp keeps a stale saved index inside the list. For example, a saved
                     // index of 7 with 5 systems selects index 4.
                     comboBox.SelectedIndex = MathTools.Clamp(MySettings.SetupWizard.EmulatorIndex, 0, comboBox.Items.Count - 1);

                     if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
                     {
                        // In RalveRixEvo mode the system is switched directly. Otherwise the handler
                        // is called by hand, so the dependent settings load even when setting
                        // SelectedIndex did not raise the change event, for example when the value
                        // was unchanged.
                        RalveRixEvo.ChangeSystem();
                     }
                     else
                     {
                        EmulatorSetup_SelectedIndexChanged(comboBox, EventArgs.Empty);
                     }                    
                  }
                  break;
               case "emugroups":
                  if (TryGetControlByType(control, "EmuGroups", out comboBox))
                  {
                     // These pages restore the saved index without clamping, so the saved value
                     // must still lie between -1 and Count-1, the range ComboBox.SelectedIndex
                     // accepts.
                     comboBox.SelectedIndex = MySettings.SetupWizard.EmulatorGroupIndex;
                  }
                  break;
               case "htmlapps":
                  if (TryGetControlByType(control, "HtmlApps", out comboBox))
                  {
                     comboBox.SelectedIndex = MySettings.SetupWizard.HTMLAppsIndex;
                  }
                  break;
               case "daphne":
                  if (TryGetControlByType(control, "Daphne", out comboBox))
                  {
                     comboBox.SelectedIndex = MySettings.SetupWizard.DaphneIndex;
                  }
                  break;
               case "extapps":
                  if (TryGetControlByType(control, "ExtApps", out comboBox))
                  {
                     comboBox.SelectedIndex = MySettings.SetupWizard.ExternalAppsIndex;
                  }
                  break;
               case "radiostations":
                  if (TryGetControlByType(control, "RadioStations", out comboBox))
                  {
                     comboBox.SelectedIndex = MySettings.SetupWizard.RadioStationsIndex;
                  }
                  break;
               case "newsfeeds":
                  if (TryGetControlByType(control, "NewsFeeds", out comboBox))
                  {
                     comboBox.SelectedIndex = MySettings.SetupWizard.NewsFeedsIndex;
                  }                  
                  break;
               case "mappeddrives":
                  if (TryGetControlByType(control, "MappedDrives", out comboBox))
                  {
                     comboBox.SelectedIndex = MySettings.SetupWizard.MappedDrivesIndex;
                  }
                  break;
               case "systemsetup":
                  if (TryGetControlByType(control, "SystemSetup", out comboBox))
                  {
                     comboBox.SelectedIndex = MySettings.SetupWizard.SystemIndex;
                  }
                  break;
            }
         }

         control.ResumeLayout();

         return yPosition;
      }

      /// <summary>
      /// Writes each setting's XML Default into its INI file, turning an option Name into that
      /// option's IniName; when no option matches, the Default is written as it stands. Settings
      /// with no Default, no IniSection, or a registry Type are left untouched. For example,
      /// Default "On" with an option named "on" whose IniName is "1" writes "1".
      /// </summary>
      public static void SaveIniDefaults(XmlSection xmlSection)
      {
         foreach (XmlSetting xmlSetting in xmlSection.XmlSettingList)
         {
            if (IsRegistryKey(xmlSetting))
            {
               continue;
            }

            string iniValue = null;
            if (xmlSetting.Default != null)
            {
               iniValue = xmlSetting.Default;
            }

            if (iniValue != null)
            {
               // Names are compared case-insensitively and the loop does not stop at a match, so
               // if several options match, the IniName of the last one wins.
               foreach (XmlOption xmlOption in xmlSetting.XmlOptionList)
               {
                  if (xmlSetting.Default.ToLower() == xmlOption.Name.ToLower())
                  {
                     iniValue = xmlOption.IniName;
                  }
               }

               if (xmlSetting.IniSection != null)
               {
                  // Section names are adjusted for this section's index first, because
                  // IsKeyboardInput then reads the section name to choose the file.
                  RalveRix.FixSectionNames(xmlSetting, RalveRix.GetSectionIndex(xmlSection));
                  // Keyboard and controller sections are stored in the custom input INI file, and
                  // everything else in the RalveRix INI file; LoadIniValues and SaveIniValues route
                  // them the same way.
                  if (IsKeyboardInput(xmlSetting))
                  {
                     // save ini value to input ini file
                     Dorsarix.FrontEnd.Globals.CustomInputIniFile.Write(xmlSetting.IniSection, xmlSetting.IniName, iniValue);
                  }
                  else
                  {
                     // save ini value to RalveRix ini file
                     Dorsarix.FrontEnd.Globals.RalveRixIniFile.Write(xmlSetting.IniSection, xmlSetting.IniName, iniValue);
                  }
               }
            }
         }
      }

      /// <summary>
      /// Fills IniDefault and IniValue for every setting that is not registry-backed. With an INI
      /// section, the value is read after FixSectionNames has been applied for this section's
      /// index; without one, the XML Default is used. IniDefault keeps the loaded value, while the
      /// controls edit IniValue.
      /// </summary>
      public static void LoadIniValues(XmlSection xmlSection)
      {
         foreach (XmlSetting xmlSetting in xmlSection.XmlSettingList)
         {
            if (IsRegistryKey(xmlSetting))
            {
               continue;
            }

            if (xmlSetting.IniSection != null)
            {
               RalveRix.FixSectionNames(xmlSetting, RalveRix.GetSectionIndex(xmlSection));
               if (IsKeyboardInput(xmlSetting))
               {
                  // load ini value from input ini file
                  xmlSetting.IniDefault = Dorsarix.FrontEnd.Globals.CustomInputIniFile.Read(xmlSetting.IniSection, xmlSetting.IniName);
                  xmlSetting.IniValue = xmlSetting.IniDefault;
               }
               else
               {
                  // load ini value from RalveRix ini file
                  xmlSetting.IniDefault = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(xmlSetting.IniSection, xmlSetting.IniName);
                  xmlSetting.IniValue = xmlSetting.IniDefault;
               }
            }
            else
            {
               xmlSetting.IniDefault = xmlSetting.Default;
               xmlSetting.IniValue = xmlSetting.IniDefault;
            }
         }
      }

      /// <summary>
      /// Writes back only the settings whose IniValue has changed, routing them to the same two
      /// files as LoadIniValues. It does not call FixSectionNames, so it writes to whatever
      /// IniSection holds, which LoadIniValues or ProcessIndexedSetting has already adjusted.
      /// </summary>
      public static void SaveIniValues(XmlSection xmlSection)
      {
         foreach (XmlSetting xmlSetting in xmlSection.XmlSettingList)
         {
            if (IsRegistryKey(xmlSetting))
            {
               continue;
            }

            if (xmlSetting.IniSection != null)
            {
               if (IsKeyboardInput(xmlSetting))
               {
                  if (xmlSetting.IniValueChanged())
                  {
                     // save ini value to input ini file
                     Dorsarix.FrontEnd.Globals.CustomInputIniFile.Write(xmlSetting.IniSection, xmlSetting.IniName, xmlSetting.IniValue);
                  }
               }
               else if (xmlSetting.IniValueChanged())
               {
                  // save ini value to RalveRix ini file
                  Dorsarix.FrontEnd.Globals.RalveRixIniFile.Write(xmlSetting.IniSection, xmlSetting.IniName, xmlSetting.IniValue);
               }
            }
         }
      }

      /// <summary>
      /// Names the input-related sections that are kept in the custom input INI file. Matching is
      /// case-insensitive, and a null section does not count as input.
      /// </summary>
      private static bool IsKeyboardInput(XmlSetting xmlSetting)
      {
         if (xmlSetting.IniSection != null)
         {
            switch (xmlSetting.IniSection.ToLower())
            {
               case "keyboard":
               case "joystick":
               case "advkeyboard":
               case "ingamekeyboardcombo":
               case "ingamejoystickcombo":
               case "xboxcontrollerguidemode":
               case "globalescapekeycombo":
               case "joystickexit":
               case "keyboardshutdown":
                  return true;
            }
         }

         return false;
      }

      /// <summary>
      /// Lists the Types that ShowSettings draws as registry text boxes; any other Type, or a null
      /// one, is not registry-backed. The load and save methods use this to skip registry settings.
      /// </summary>
      private static bool IsRegistryKey(XmlSetting xmlSetting)
      {
         if (xmlSetting.Type != null)
         {
            switch (xmlSetting.Type.ToLower())
            {
               case "classesroot":
               case "currentconfig":
               case "currentuser":
               case "dyndata":
               case "localmachine":
               case "performancedata":
               case "users":
                  return true;
            }
         }

         return false;
      }

      /// <summary>
      /// Points the section manager's jump at the Jump of the option named by Default, matched
      /// case-insensitively. With no Default, or no matching option, the current jump is left as it
      /// is.
      /// </summary>
      private static void SetJumpDefault(XmlSetting xmlSetting)
      {
         foreach (XmlOption xmlOption in xmlSetting.XmlOptionList)
         {
            if (xmlSetting.Default != null && xmlSetting.Default.ToLower() == xmlOption.Name.ToLower())
            {
               Globals.XmlSectionManager.SectionJump = xmlOption.Jump;
            }
         }
      }

      /// <summary>
      /// Returns the Translation to preselect, or null when nothing matches. If the setting has
      /// both an INI section and a value, the stored value is matched against option IniNames;
      /// otherwise the XML Default is matched against option Names. Both comparisons ignore case,
      /// and a later match overrides an earlier one. For example, IniValue "hd" with an option
      /// whose IniName is "HD" and Translation is "High" returns "High".
      /// </summary>
      private static string GetComboBoxSelect(XmlSetting xmlSetting)
      {
         string value = null;
         foreach (XmlOption xmlOption in xmlSetting.XmlOptionList)
         {
            if (xmlSetting.IniSection != null && xmlSetting.IniValue != null)
            {
               if (xmlOption.IniName.ToLower() == xmlSetting.IniValue.ToLower())
               {
                  value = xmlOption.Translation;
               }
            }
            else if (xmlSetting.Default != null && xmlSetting.Default.ToLower() == xmlOption.Name.ToLower())
            {
               value = xmlOption.Translation;
            }
         }

         return value;
      }

      /// <summary>
      /// Builds one flag per option, in option order, to match the rows of the list box. The test
      /// is a case-insensitive substring check: with IniValue "A,B", the options whose IniNames are
      /// "A" and "B" are both ticked. Without a stored value, the Default is searched for option
      /// Names instead.
      /// </summary>
      private static bool[] GetCheckedListBoxChecked(XmlSetting xmlSetting)
      {
         bool[] checkList = new bool[xmlSetting.XmlOptionList.Count];

         for (int index = 0; index < xmlSetting.XmlOptionList.Count; index++)
         {         
            XmlOption xmlOption = xmlSetting.XmlOptionList[index];

            if (xmlSetting.IniSection != null && xmlSetting.IniValue != null)
            {
               if (xmlSetting.IniValue.ToLower().Contains(xmlOption.IniName.ToLower()))
               {
                  checkList[index] = true;
               }
            }
            else if (xmlSetting.Default != null && xmlSetting.Default.ToLower().Contains(xmlOption.Name.ToLower()))
            {
               checkList[index] = true;
            }
         }

         return checkList;
      }
      #endregion

      #region FORM MANIPULATION
      /// <summary>
      /// The button's Tag holds its XmlSetting, which is used to find the combo box beside it. The
      /// file path is the selected text plus ".ini" inside the advanced config folder, and it is
      /// quoted so a path with spaces stays one argument. If the editor fails to start, the handler
      /// returns without a message.
      /// </summary>
      private static void EditConfig_Click(object sender, EventArgs e)
      {
         Control control = (Control)sender;
         XmlSetting xmlSetting = (XmlSetting)control.Tag;

         if (!FormControls.TryGetControl(control.Parent, xmlSetting, ref m_configComboBox))
         {
            return;
         }

         string value = m_configComboBox.Text;
         string path = Path.Combine(Settings.Folders.AdvancedEmulatorConfig, value + ".ini");

         try
         {
            Process process = new Process();
            process.StartInfo.FileName = Settings.Files.AdvancedConfigEditorExe;
            process.StartInfo.Arguments = string.Format("\"{0}\"", path);
            // Required for Exited to be raised, so the list is rebuilt from the folder once the
            // editor closes.
            process.EnableRaisingEvents = true;
            process.Exited += AdvancedConfigEditor_Exited;
            process.Start();
         }
         catch
         {
            return;
         }
      }

      /// <summary>
      /// Rebuilds the config list while keeping the current text, which clearing the items would
      /// otherwise lose. It does nothing until EditConfig_Click has found a combo box.
      /// </summary>
      private static void UpdateEmuConfigComboBox()
      {
         if (m_configComboBox != null)
         {
            string text = m_configComboBox.Text;
            m_configComboBox.Items.Clear();
            m_configComboBox.Items.AddRange(RalveRix.GetEmuConfigArray());
            m_configComboBox.Text = text;
         }
      }

      /// <summary>
      /// Process.Exited is raised on a worker thread, so the refresh is posted to the main form's
      /// UI thread before the combo box is touched.
      /// </summary>
      private static void AdvancedConfigEditor_Exited(object sender, EventArgs e)
      {
         Dorsarix.FrontEnd.Globals.MainForm.BeginInvoke(new Func(() =>
         {
            UpdateEmuConfigComboBox();
         }));
      }
      #endregion

      #region EVENT HANDLERS

      /// <summary>
      /// Help buttons carry their XmlSetting in Tag. A modal info box, owned by the page, shows the
      /// setting's Description under its Translation; a setting with no description shows nothing.
      /// </summary>
      private static void Help_Click(object sender, EventArgs e)
      {
         Control control = (Control)sender;
         XmlSetting xmlSetting = (XmlSetting)control.Tag;

         if (xmlSetting == null)
         {
            return;
         }

         if (!String.IsNullOrEmpty(xmlSetting.Description))
         {
            using (frmInfo info = new frmInfo(xmlSetting.Translation, xmlSetting.Description, Settings.SetupWizard.FontSize, true))
            {
               info.ShowDialog(control.Parent);
            }
         }
      }

      /// <summary>
      /// Each link's Tag is its XmlOption. A non-empty Url is passed to Process.Start to open it;
      /// otherwise nothing happens.
      /// </summary>
      private static void Link_Click(object sender, EventArgs e)
      {
         Control control = (Control)sender;
         XmlOption xmlOption = (XmlOption)control.Tag;

         if (!String.IsNullOrEmpty(xmlOption.Url))
         {
            Process.Start(xmlOption.Url);
         }
      }
       
      /// <summary>
      /// Copies the text into IniValue on every change. Nothing is written to disk here; that
      /// happens later in SaveIniValues or ProcessIndexedSetting.
      /// </summary>
      private static void TextBox_TextChanged(object sender, EventArgs e)
      {
         TextBox textBox = (TextBox)sender;
         XmlSetting xmlSetting = (XmlSetting)textBox.Tag;

         xmlSetting.IniValue = textBox.Text;

         // Path settings also update the wizard-wide path fields; in RalveRixEvo mode, changing the
         // emulator or ROM path restarts the front end and reloads its data. This runs on every
         // keystroke.
         switch (xmlSetting.IniName.ToUpper())
         {
            // Either key name for the emulator path updates EmuPath1, the same field that the
            // emulator download list starts from and that OnDownloadFolder sets.
            case "EMUPATH1":
            case "PATH_EMULATORS":
               Settings.SetupWizard.EmuPath1 = xmlSetting.IniValue;
               if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
               {
                  RalveRixEvo.RestartFrontEnd();
                  FrontEnd.LoadData(); 
               }
               break;
            case "ASSETPATH1":
            case "PATH_ASSETS":
               Settings.SetupWizard.AssetPath1 = xmlSetting.IniValue;
               break;
            case "ROMPATH1":
            case "PATH_ROMS":
               Settings.SetupWizard.ROMPath1 = xmlSetting.IniValue;
               if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
               {
                  RalveRixEvo.RestartFrontEnd();
                  FrontEnd.LoadData();
               }
               break;
         }         
      }

      /// <summary>
      /// Writes each edit to the registry as well as to IniValue, so registry settings need no save
      /// step and are skipped by SaveIniValues.
      /// </summary>
      private static void Registry_TextChanged(object sender, EventArgs e)
      {
         TextBox textBox = (TextBox)sender;
         XmlSetting xmlSetting = (XmlSetting)textBox.Tag;

         xmlSetting.IniValue = textBox.Text;

         RegistryTools.WriteRegistryValue(xmlSetting.Type, xmlSetting.IniSection, xmlSetting.IniName, textBox.Text);
      }

      /// <summary>
      /// The booleans choose DirectInput against virtual-key codes, and single against multiple
      /// keys. The last argument is whether the wizard is in RalveRixEvo mode.
      /// </summary>
      private static void DIKey_Click(object sender, EventArgs e)
      {
         GetInput.GetKey(sender as Control, true, false, MySettings.Options.WizardType == WizardType.RalveRixEvo);
      }

      private static void VKKey_Click(object sender, EventArgs e)
      {
         GetInput.GetKey(sender as Control, false, false, MySettings.Options.WizardType == WizardType.RalveRixEvo);
      }

      /// <summary>
      /// Joystick capture takes one mode flag fewer than key capture, choosing only between a
      /// single button and multiple buttons.
      /// </summary>
      private static void JoyButton_Click(object sender, EventArgs e)
      {
         GetInput.GetJoy(sender as Control, false, MySettings.Options.WizardType == WizardType.RalveRixEvo);
      }

      private static void MultiDIKey_Click(object sender, EventArgs e)
      {
         GetInput.GetKey(sender as Control, true, true, MySettings.Options.WizardType == WizardType.RalveRixEvo);
      }

      private static void MultiVKKey_Click(object sender, EventArgs e)
      {
         GetInput.GetKey(sender as Control, false, true, MySettings.Options.WizardType == WizardType.RalveRixEvo);
      }

      private static void MultiJoyButton_Click(object sender, EventArgs e)
      {
         GetInput.GetJoy(sender as Control, true, MySettings.Options.WizardType == WizardType.RalveRixEvo);
      }
      
      /// <summary>
      /// MCE capture takes no mode flag apart from the RalveRixEvo one.
      /// </summary>
      private static void MCEButton_Click(object sender, EventArgs e)
      {
         GetInput.GetMCE(sender as Control, MySettings.Options.WizardType == WizardType.RalveRixEvo);
      }

      /// <summary>
      /// Looks the combo box up again from the sender's parent by its setting, then maps the
      /// displayed Translation back to the option's IniName, ignoring case. Text that matches no
      /// option leaves IniValue unchanged.
      /// </summary>
      private static void ComboBox_SelectedIndexChanged(object sender, EventArgs e)
      {         
         Control control = (Control)sender;
         XmlSetting xmlSetting = (XmlSetting)control.Tag;
         ComboBox comboBox = null;

         if (!FormControls.TryGetControl(control.Parent, xmlSetting, ref comboBox))
         {
            return;
         }

         foreach (XmlOption xmlOption in xmlSetting.XmlOptionList)
         {
            if (xmlOption.Translation.ToLower() == comboBox.Text.ToLower())
            {
               xmlSetting.IniValue = xmlOption.IniName;
            }
         }         
      }

      /// <summary>
      /// Copies each row's checked state into its option by position, then stores the setting's
      /// combined CheckedItemsString as the value, so the rows must stay in option order.
      /// </summary>
      private static void CheckedListBox_Clicked(object sender, EventArgs e)
      {
         Control control = (Control)sender;
         XmlSetting xmlSetting = (XmlSetting)control.Tag;
         CheckedListBox checkedListBox = null;

         if (!FormControls.TryGetControl(control.Parent, xmlSetting, ref checkedListBox))
         {
            return;
         }

         for (int index = 0; index < xmlSetting.XmlOptionList.Count; index++)
         {
            XmlOption xmlOption = xmlSetting.XmlOptionList[index];
            xmlOption.IsChecked = checkedListBox.GetItemChecked(index);
         }

         xmlSetting.IniValue = xmlSetting.CheckedItemsString;
      }

      /// <summary>
      /// Opens a color dialog seeded with the button's current color. The chosen color is stored as
      /// its ARGB value in lower-case hex; for example, opaque red gives "ffff0000".
      /// ProcessCustomSetting parses this back with NumberStyles.HexNumber. Cancelling changes
      /// nothing.
      /// </summary>
      private static void Color_Click(object sender, EventArgs e)
      {
         Control control = (Control)sender;
         XmlSetting xmlSetting = (XmlSetting)control.Tag;
         Button button = null;

         if (!FormControls.TryGetControl(control.Parent, xmlSetting, ref button))
         {
            return;
         }

         using (ColorDialog colorDialog = new ColorDialog())
         {
            colorDialog.Color = button.BackColor;

            if (colorDialog.ShowDialog() == DialogResult.OK)
            {
               button.BackColor = colorDialog.Color;

               xmlSetting.IniValue = colorDialog.Color.ToArgb().ToString("x");
            }
         }
      }

      /// <summary>
      /// Runs the action named by the button setting's Name. Names are matched exactly, including
      /// case, and a name with no case here does nothing.
      /// </summary>
      private static void Button_Click(object sender, EventArgs e)
      {
         Control control = (Control)sender;
         XmlSetting xmlSetting = (XmlSetting)control.Tag;
         Button button = null;

         if (!FormControls.TryGetControl(control.Parent, xmlSetting, ref button))
         {
            return;
         }

         switch (xmlSetting.Name)
         {
            case "Clear All Cache":
               // Each cache button clears one cache group through its CacheFlags value; this first
               // one passes CacheFlags.All.
               PathTools.ClearCache(CacheFlags.All);
               break;
            case "Clear Assets Cache":
               PathTools.ClearCache(CacheFlags.Assets);
               break;
            case "Clear Data Cache":
               PathTools.ClearCache(CacheFlags.Data);
               break;
            case "Clear Files Cache":
               PathTools.ClearCache(CacheFlags.Files);
               break;
            case "Clear Fonts Cache":
               PathTools.ClearCache(CacheFlags.Fonts);
               break;
            case "Clear Hyperspin Cache":
               PathTools.ClearCache(CacheFlags.Hyperspin);
               break;
            case "Clear LastRunOutput Cache":
               PathTools.ClearCache(CacheFlags.LastRunOutput);
               break;
            case "Clear Pdf Cache":
               PathTools.ClearCache(CacheFlags.Pdf);
               break;
            case "Clear Textures Cache":
               PathTools.ClearCache(CacheFlags.Textures);
               break;
            case "Clear Themes Cache":
               PathTools.ClearCache(CacheFlags.Themes);
               break;
            // A restart is followed by reloading the front end data, the same pair of calls that
            // path changes make in TextBox_TextChanged.
            case "Restart Dorsarix.FrontEnd":
               RalveRixEvo.RestartFrontEnd();
               FrontEnd.LoadData();
               break;
            case "Zip Logs to Desktop":
               RalveRixEvo.ZipLogsToDesktop();
               break;
            case "Zip Last Run Output to Desktop":
               RalveRixEvo.ZipLastRunOutputToDesktop();
               break;
            // The log viewers open the named log, owned by the main form and shown in the wizard
            // font size.
            case "View [DORSARIX.ENGINE].log":
               RalveRixEvo.ViewLogFile(Dorsarix.FrontEnd.Globals.MainForm, "[DORSARIX.ENGINE].log", Settings.SetupWizard.FontSize);
               break;
            case "View [DORSARIX.FRONTEND].log":
               RalveRixEvo.ViewLogFile(Dorsarix.FrontEnd.Globals.MainForm, "[DORSARIX.FRONTEND].log", Settings.SetupWizard.FontSize);
               break;
            case "View [GAMEEXEVO].log":
               RalveRixEvo.ViewLogFile(Dorsarix.FrontEnd.Globals.MainForm, "[GAMEEXEVO].log", Settings.SetupWizard.FontSize);
               break;
            case "View [SETUPWIZARD].log":
               RalveRixEvo.ViewLogFile(Dorsarix.FrontEnd.Globals.MainForm, "[SETUPWIZARD].log", Settings.SetupWizard.FontSize);
               break;
         }
      }

      /// <summary>
      /// Each selector handler below calls ProcessIndexedSetting, passing its own loaded flag and
      /// the MySettings index field it keeps in step.
      /// </summary>
      private static void Daphne_SelectedIndexChanged(object sender, EventArgs e)
      {
         ProcessIndexedSetting(sender, ref m_daphneLoaded, ref MySettings.SetupWizard.DaphneIndex);
      }

      private static void HTMLApps_SelectedIndexChanged(object sender, EventArgs e)
      {
         ProcessIndexedSetting(sender, ref m_htmlAppsLoaded, ref MySettings.SetupWizard.HTMLAppsIndex);
      }

      private static void ExternalApps_SelectedIndexChanged(object sender, EventArgs e)
      {
         ProcessIndexedSetting(sender, ref m_externalAppsLoaded, ref MySettings.SetupWizard.ExternalAppsIndex);
      }

      private static void RadioStations_SelectedIndexChanged(object sender, EventArgs e)
      {
         ProcessIndexedSetting(sender, ref m_radioStationsLoaded, ref MySettings.SetupWizard.RadioStationsIndex);
      }

      private static void NewsFeeds_SelectedIndexChanged(object sender, EventArgs e)
      {
         ProcessIndexedSetting(sender, ref m_newsFeedsLoaded, ref MySettings.SetupWizard.NewsFeedsIndex);
      }

      private static void MappedDrives_SelectedIndexChanged(object sender, EventArgs e)
      {
         ProcessIndexedSetting(sender, ref m_mappedDrivesLoaded, ref MySettings.SetupWizard.MappedDrivesIndex);
      }

      /// <summary>
      /// After the shared reload, RalveRixEvo mode also calls ChangeSystem for the newly stored
      /// index.
      /// </summary>
      private static void EmulatorSetup_SelectedIndexChanged(object sender, EventArgs e)
      {
         ProcessIndexedSetting(sender, ref m_emulatorLoaded, ref MySettings.SetupWizard.EmulatorIndex);

         if(MySettings.Options.WizardType == WizardType.RalveRixEvo)
         {
            RalveRixEvo.ChangeSystem();
         }
      }

      private static void EmulatorGroups_SelectedIndexChanged(object sender, EventArgs e)
      {
         ProcessIndexedSetting(sender, ref m_emulatorGroupLoaded, ref MySettings.SetupWizard.EmulatorGroupIndex);
      }

      private static void SystemSetup_SelectedIndexChanged(object sender, EventArgs e)
      {
         ProcessIndexedSetting(sender, ref m_systemLoaded, ref MySettings.SetupWizard.SystemIndex);
      }

      /// <summary>
      /// Switches the page from one selector entry to another. On later calls it first writes every
      /// changed setting of the previous entry. It then stores the new index, adjusts each other
      /// setting's section names for that index, rereads its value from the RalveRix INI file and
      /// pushes the value into its control. For example, moving from index 2 to index 3 saves the
      /// edits made under entry 2 and shows entry 3's stored values.
      /// </summary>
      private static void ProcessIndexedSetting(object sender, ref bool loaded, ref int index)
      {
         ComboBox comboBox = (ComboBox)sender;

         // Taken before index is overwritten; it decides whether RalveRixEvo controls need
         // rebuilding.
         bool reloadControls = index != comboBox.SelectedIndex;

         // Skipped on the first call for this selector, such as the call raised when ShowSettings
         // restores the saved index, because no earlier entry has been loaded that could be saved.
         if (loaded)
         {
            // save all changed values of the previous selection
            foreach (XmlSetting xmlSetting in m_xmlSection.XmlSettingList)
            {
               // A reference comparison with the sender's Tag excludes the selector's own setting.
               if (xmlSetting != comboBox.Tag && xmlSetting.IniValueChanged())
               {
                  // Every changed value goes to the RalveRix INI file here, even for input sections,
                  // unlike SaveIniValues.
                  Dorsarix.FrontEnd.Globals.RalveRixIniFile.Write(xmlSetting.IniSection, xmlSetting.IniName, xmlSetting.IniValue);
               }
            }
         }

         // Assigned through the ref, so the matching MySettings field holds the new index the next
         // time the page is built.
         index = comboBox.SelectedIndex;


         foreach (XmlSetting xmlSetting in m_xmlSection.XmlSettingList)
         {
            if (xmlSetting != comboBox.Tag)
            {
               if (xmlSetting.IniSection != null && xmlSetting.IniName != null)
               {
                  // Must run before the read, so the value comes from the section that belongs to
                  // the new entry.
                  RalveRix.FixSectionNames(xmlSetting, index);
                  xmlSetting.IniDefault = Dorsarix.FrontEnd.Globals.RalveRixIniFile.Read(xmlSetting.IniSection, xmlSetting.IniName);
                  xmlSetting.IniValue = xmlSetting.IniDefault;
               }

               // Runs even for settings without an INI section or name, so their controls are
               // refreshed as well.
               ProcessCustomSetting(comboBox.Parent, xmlSetting);
            }
         }

         // Only a real change of entry rebuilds the RalveRixEvo controls. The restore during
         // ShowSettings sets the same index that was saved, so it skips the rebuild.
         if (reloadControls && MySettings.Options.WizardType == WizardType.RalveRixEvo)
         {
            Globals.XmlSectionManager.RefreshControls();
         }

         loaded = true;
      }

      /// <summary>
      /// Pushes a setting's newly loaded value into its control after a selector change. For text,
      /// list and color types it also copies the loaded value into Default, so SetDefaults then
      /// works from that value. Types with no case here, and settings whose control is not found,
      /// are left alone.
      /// </summary>
      private static void ProcessCustomSetting(Control control, XmlSetting xmlSetting)
      {
         TextBox textBox = null;
         ComboBox comboBox = null;
         CheckedListBox checkedListBox = null;
         Button button = null;

         switch (xmlSetting.Type.ToLower())
         {
            case "file":
            case "filepath":
            case "folder":
            case "mapfile":
            case "multifolder":
            case "oldatzip":
               if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
               {
                  textBox.Text = xmlSetting.IniDefault;
                  xmlSetting.Default = xmlSetting.IniDefault;
               }
               break;
            case "textbox":
               if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
               {
                  textBox.Text = xmlSetting.IniDefault;
                  xmlSetting.Default = xmlSetting.IniDefault;                  
               }
               break;
            // Key and button types convert the stored code into a display name and leave Default
            // unchanged.
            case "dikey":
            case "multidikey":
               if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
               {
                  textBox.Text = RalveRix.GetDIKString(xmlSetting.IniValue);
               }
               break;
            case "vkkey":
            case "multivkkey":
               if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
               {
                  textBox.Text = RalveRix.GetKeyString(xmlSetting.IniValue);
               }
               break;
            case "joybutton":
            case "multijoybutton":
               if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
               {
                  textBox.Text = RalveRix.GetJoyString(xmlSetting.IniValue);
               }
               break;
            case "label":
               break;            
            case "logos":
               if (FormControls.TryGetControl(control, xmlSetting, ref comboBox))
               {
                  FormControls.SelectComboBoxItem(comboBox, RalveRix.GetComboBoxValue(xmlSetting.IniSection, xmlSetting.IniName));
               }
               break;
            // Selects the option whose IniName matches the loaded value and records its Name as
            // Default. With no loaded value, the box is cleared and Default is set to null.
            case "combobox":
               if (FormControls.TryGetControl(control, xmlSetting, ref comboBox))
               {
                  foreach (XmlOption xmlOption in xmlSetting.XmlOptionList)
                  {
                     if (xmlSetting.IniDefault != null && xmlOption.IniName.ToLower() == xmlSetting.IniDefault.ToLower())
                     {
                        FormControls.SelectComboBoxItem(comboBox, xmlOption.Translation);
                        xmlSetting.Default = xmlOption.Name;
                     }
                  }
                  if (xmlSetting.IniDefault == null)
                  {
                     comboBox.SelectedIndex = -1;
                     xmlSetting.Default = null;
                  }
               }
               break;
            // Sets the rows from each option's IsChecked flag, not from the loaded value string.
            case "flags":
               if (FormControls.TryGetControl(control, xmlSetting, ref checkedListBox))
               {
                  for (int index = 0; index < xmlSetting.XmlOptionList.Count; index++)
                  {
                     XmlOption xmlOption = xmlSetting.XmlOptionList[index];
                     checkedListBox.SetItemChecked(index, xmlOption.IsChecked);
                  }

                  if (xmlSetting.IniDefault == null)
                  {
                     xmlSetting.Default = null;
                  }
               }
               break;
            case "database":
            case "customback":
            case "emuconfig":
               if (FormControls.TryGetControl(control, xmlSetting, ref comboBox))
               {
                  FormControls.SelectComboBoxItem(comboBox, xmlSetting.IniDefault);
                  xmlSetting.Default = xmlSetting.IniDefault;
               }
               break;
            // The loaded value must be a hex ARGB string, in the form Color_Click writes.
            case "color":
               if (FormControls.TryGetControl(control, xmlSetting, ref button))
               {
                  button.BackColor = Color.FromArgb(Int32.Parse(xmlSetting.IniDefault, NumberStyles.HexNumber));
                  xmlSetting.Default = xmlSetting.IniDefault;
               }
               break;
         }
      }

      /// <summary>
      /// Stores the selected position, not the text, as a string; for example, the third codec
      /// stores "2". SetDefaults reads the Default of this type in the same positional way.
      /// </summary>
      private static void DVDCodec_SelectedIndexChanged(object sender, EventArgs e)
      {
         ComboBox comboBox = (ComboBox)sender;
         XmlSetting xmlSetting = (XmlSetting)comboBox.Tag;

         xmlSetting.IniValue = comboBox.SelectedIndex.ToString();
      }

      /// <summary>
      /// Shared by every list-based combo box that stores its text directly: the database,
      /// customback, logos, emuconfig, font and 255 types.
      /// </summary>
      private static void EmuConfig_SelectedIndexChanged(object sender, EventArgs e)
      {
         ComboBox comboBox = (ComboBox)sender;
         XmlSetting xmlSetting = (XmlSetting)comboBox.Tag;

         xmlSetting.IniValue = comboBox.Text;
      }

      private static void IPAddress_SelectedIndexChanged(object sender, EventArgs e)
      {
         ComboBox comboBox = (ComboBox)sender;
         XmlSetting xmlSetting = (XmlSetting)comboBox.Tag;

         xmlSetting.IniValue = comboBox.Text;
      }

      /// <summary>
      /// Selecting the placeholder entry stores an empty string, the counterpart of the null check
      /// in ShowSettings.
      /// </summary>
      private static void Joy_SelectedIndexChanged(object sender, EventArgs e)
      {
         ComboBox comboBox = (ComboBox)sender;
         XmlSetting xmlSetting = (XmlSetting)comboBox.Tag;

         if (comboBox.Text == "-all attached devices-")
         {
            xmlSetting.IniValue = "";
         } 
         else
         {
            xmlSetting.IniValue = comboBox.Text;
         }       
      }

      /// <summary>
      /// The option's position becomes the WizardMode enum value; for example, the first option
      /// gives mode 0. The event for the button that is being unchecked is ignored.
      /// </summary>
      private static void WizardMode_CheckedChanged(object sender, EventArgs e)
      {
         RadioButton radioButton = (RadioButton)sender;
         XmlOption xmlOption = (XmlOption)radioButton.Tag;
         XmlSetting xmlSetting = xmlOption.XmlSetting;

         if (radioButton.Checked)
         {
            int selectedIndex = xmlSetting.XmlOptionList.IndexOf(xmlOption);
            MySettings.SetupWizard.WizardMode = (WizardMode)selectedIndex;
            xmlSetting.Default = xmlOption.Name;
         }
      }      

      /// <summary>
      /// Only the newly checked option switches the main form's language, which is passed the
      /// option Name.
      /// </summary>
      private static void Language_CheckedChanged(object sender, EventArgs e)
      {
         RadioButton radioButton = (RadioButton)sender;
         XmlOption xmlOption = (XmlOption)radioButton.Tag;
         XmlSetting xmlSetting = xmlOption.XmlSetting;

         if (radioButton.Checked)
         {
            ((frmMain)Dorsarix.FrontEnd.Globals.MainForm).UpdateLanguage(xmlOption.Name);
         }
      }

      /// <summary>
      /// Runs the generic radio handler first, so IniValue and any dependent defaults are set. It
      /// then records the chosen answer as Default and sets the section manager's jump to that
      /// option's Jump.
      /// </summary>
      private static void Question_CheckedChanged(object sender, EventArgs e)
      {
         RadioButton_CheckedChanged(sender, e);

         Control control = (Control)sender;
         XmlOption xmlOption = (XmlOption)control.Tag;
         XmlSetting xmlSetting = xmlOption.XmlSetting;
         xmlSetting.Default = xmlOption.Name;
         Globals.XmlSectionManager.SectionJump = xmlOption.Jump;
      }

      /// <summary>
      /// CheckedChanged fires both for the button losing its check and for the one gaining it; only
      /// the newly checked button is handled. Its text is mapped back to the option's IniName by
      /// comparing against Translation, ignoring case.
      /// </summary>
      private static void RadioButton_CheckedChanged(object sender, EventArgs e)
      {
         RadioButton radioButton = (RadioButton)sender;
         XmlOption xmlOption = (XmlOption)radioButton.Tag;
         XmlSetting xmlSetting = xmlOption.XmlSetting;

         if (!radioButton.Checked)
         {
            return;
         }

         foreach (XmlOption xmlOptionVal in xmlSetting.XmlOptionList)
         {
            if (xmlOptionVal.Translation.ToLower() == radioButton.Text.ToLower())
            {
               xmlSetting.IniValue = xmlOptionVal.IniName;
            }
         }

         // An option may carry defaults for other settings. For each one, the combo box named by
         // XmlDefault.Name is found and set to the Translation of the option whose Name equals
         // XmlDefault.Value, compared case-sensitively.
         foreach (XmlDefault xmlDefault in xmlOption.XmlDefaultList)
         {
            ComboBox comboBox = null;
            if (FormControls.TryGetControl(radioButton.Parent, xmlDefault.Name, ref comboBox))
            {
               XmlSetting xmlSettingDefault = (XmlSetting)comboBox.Tag;

               foreach (XmlOption xmlOptionDefault in xmlSettingDefault.XmlOptionList)
               {
                  if (xmlOptionDefault.Name == xmlDefault.Value)
                  {
                     comboBox.Text = xmlOptionDefault.Translation;
                  }
               }
            }
         }
      }

      /// <summary>
      /// Stores the folder, then derives related settings from it. If a "MAME EXE" text box is on
      /// the page, it receives the last entry that GetFileByDateList returns for "mame*.exe" in the
      /// folder; the third argument is whether that setting's Type is exactly "FilePath". With no
      /// match, the executable box keeps its text. SetMAMEPaths then fills in the subfolder paths.
      /// </summary>
      public static void MAMEFolder_TextChanged(object sender, EventArgs e)
      {
         Control control = (Control)sender;
         XmlSetting xmlSetting = (XmlSetting)control.Tag;

         xmlSetting.IniValue = ((TextBox)sender).Text;

         TextBox textBoxMameExe = null;

         if (!FormControls.TryGetControl(control.Parent, "MAME EXE", ref textBoxMameExe))
         {
            return;
         }

         XmlSetting xmlSettingMameExe = (XmlSetting)textBoxMameExe.Tag;

         List<string> mameList = FileIO.GetFileByDateList(xmlSetting.IniValue, "mame*.exe", xmlSettingMameExe.Type.Equals("FilePath"));

         if (mameList.Count > 0)
         {
            textBoxMameExe.Text = mameList[mameList.Count - 1].ToString();
         }

         SetMAMEPaths(control.Parent, xmlSetting);
      }
      #endregion

      #region HELPERS
      /// <summary>
      /// Finds the first setting in the current section with the given Type, then the control named
      /// after that setting. The Type comparison is exact and case-sensitive, unlike the
      /// lower-cased switches in ShowSettings, so the XML must spell the type as it is passed, for
      /// example "EmuSetup".
      /// </summary>
      private static bool TryGetControlByType<T>(Control control, string type, out T controlFound) where T : Control
      {
         controlFound = default(T);
         XmlSetting xmlSetting = null;

         if (!TryGetSettingByType(type, out xmlSetting))
         {
            return false;
         }

         return FormControls.TryGetControl<T>(control, xmlSetting.Name, ref controlFound);
      }

      /// <summary>
      /// Stops at the first match. When no setting matches, it returns false and leaves the out
      /// value null.
      /// </summary>
      private static bool TryGetSettingByType(string type, out XmlSetting xmlSettingByType)
      {
         xmlSettingByType = null;

         foreach (XmlSetting xmlSetting in m_xmlSection.XmlSettingList)
         {
            if(xmlSetting.Type == type)
            {
               xmlSettingByType = xmlSetting;
               return true;
            }
         }

         return false;
      }

      /// <summary>
      /// Builds the display strings for list controls, one per option in option order, so a row
      /// index equals an option index.
      /// </summary>
      private static string[] GetOptionArray(List<XmlOption> optionList)
      {
         List<string> stringList = new List<string>();

         foreach (XmlOption xmlOption in optionList)
         {
            stringList.Add(xmlOption.Translation);
         }

         return stringList.ToArray();
      }

      /// <summary>
      /// Maps the Default Name to its Translation using an exact, case-sensitive match. With no
      /// match the Default itself is returned, so a Default that is already display text still
      /// works.
      /// </summary>
      private static string GetTranslatedDefault(XmlSetting xmlSetting)
      {
         foreach (XmlOption xmlOption in xmlSetting.XmlOptionList)
         {
            if (xmlOption.Name == xmlSetting.Default)
            {
               return xmlOption.Translation;
            }
         }

         return xmlSetting.Default;
      }
      #endregion

      #region DOWNLOAD COMPLETE
      /// <summary>
      /// Called by the emulator download control with the chosen destination, which becomes the
      /// emulator path. In RalveRixEvo mode the front end is restarted and reloaded, as after a
      /// typed path change.
      /// </summary>
      public static void OnDownloadFolder(string destinationFolder)
      {
         Settings.SetupWizard.EmuPath1 = destinationFolder;

         if (MySettings.Options.WizardType == WizardType.RalveRixEvo)
         {
            RalveRixEvo.RestartFrontEnd();
            FrontEnd.LoadData();
         }
      }

      /// <summary>
      /// Asks before importing. On Yes, the default path dialog is shown first, and then the
      /// profiles are imported with systemProfileList and checkList passed along unchanged.
      /// </summary>
      public static void OnDownloadComplete(List<SystemProfile> systemProfileList, bool[] checkList)
      {
         if (MessageBox.Show("Do You Want to Import And Create Default Emulator Profile(s) for the Download(s)?", "Import", MessageBoxButtons.YesNo) != DialogResult.Yes)
         {
            return;
         }

         SystemProfileDialog.ShowDefaultPathDialog();

         Main_ImportProfiles.ImportSystemProfile(systemProfileList, checkList);
      }
      #endregion

      #region PATH DERIVATION

      /// <summary>
      /// For each setting whose IniName is one of the known path keys, checks for the matching
      /// subfolder under the given setting's folder. If that subfolder exists and the setting's
      /// text box is found, its path is written into the box; missing subfolders leave the box
      /// unchanged. For example, folder "C:\Emu" with a "snap" subfolder sets the snappath box to
      /// "C:\Emu\snap".
      /// </summary>
      public static void SetMAMEPaths(Control control, XmlSetting setting)
      {
         TextBox textBox = null;

         foreach (XmlSetting xmlSetting in m_xmlSection.XmlSettingList)
         {
            if (xmlSetting.IniName != null)
            {
               switch (xmlSetting.IniName.ToLower())
               {
                  case "rompath":
                     if (Directory.Exists(Path.Combine(setting.IniValue, "roms")))
                     {
                        if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
                        {
                           textBox.Text = Path.Combine(setting.IniValue, "roms");
                        }
                     }
                     break;
                  case "snappath":
                     if (Directory.Exists(Path.Combine(setting.IniValue, "snap")))
                     {
                        if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
                        {
                           textBox.Text = Path.Combine(setting.IniValue, "snap");
                        }
                     }
                     break;
                  case "avisnappath":
                     if (Directory.Exists(Path.Combine(setting.IniValue, "avisnap")))
                     {
                        if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
                        {
                           textBox.Text = Path.Combine(setting.IniValue, "avisnap");
                        }
                     }
                     break;
                  case "flyerpath":
                     if (Directory.Exists(Path.Combine(setting.IniValue, "flyers")))
                     {
                        if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
                        {
                           textBox.Text = Path.Combine(setting.IniValue, "flyers");
                        }
                     }
                     break;
                  case "cabinetpath":
                     if (Directory.Exists(Path.Combine(setting.IniValue, "cabinets")))
                     {
                        if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
                        {
                           textBox.Text = Path.Combine(setting.IniValue, "cabinets");
                        }
                     }
                     break;
                  case "marqueepath":
                     if (Directory.Exists(Path.Combine(setting.IniValue, "marquees")))
                     {
                        if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
                        {
                           textBox.Text = Path.Combine(setting.IniValue, "marquees");
                        }
                     }
                     break;
                  // The panel path maps to the "cpanel" subfolder.
                  case "panelpath":
                     if (Directory.Exists(Path.Combine(setting.IniValue, "cpanel")))
                     {
                        if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
                        {
                           textBox.Text = Path.Combine(setting.IniValue, "cpanel");
                        }
                     }
                     break;
                  case "titlepath":
                     if (Directory.Exists(Path.Combine(setting.IniValue, "titles")))
                     {
                        if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
                        {
                           textBox.Text = Path.Combine(setting.IniValue, "titles");
                        }
                     }
                     break;
                  case "iconpath":
                     if (Directory.Exists(Path.Combine(setting.IniValue, "icons")))
                     {
                        if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
                        {
                           textBox.Text = Path.Combine(setting.IniValue, "icons");
                        }
                     }
                     break;
                  case "manualpath":
                     if (Directory.Exists(Path.Combine(setting.IniValue, "manuals")))
                     {
                        if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
                        {
                           textBox.Text = Path.Combine(setting.IniValue, "manuals");
                        }
                     }
                     break;
               }
            }
         }
      }

      /// <summary>
      /// After a Yes confirmation, puts each setting's XML Default back into its control. Settings
      /// without a Default, label and link settings, and types with no case here are skipped. Most
      /// types rely on the control's change handler to update IniValue, but key and button types
      /// set it here directly.
      /// </summary>
      public static void SetDefaults(Control control, XmlSection xmlSection)
      {
         if (MessageBox.Show("Are You Sure?", "Set Defaults", MessageBoxButtons.YesNo) != DialogResult.Yes)
         {
            return;
         }

         TextBox textBox = null;
         ComboBox comboBox = null;
         RadioButton radioButton = null;

         foreach (XmlSetting xmlSetting in xmlSection.XmlSettingList)
         {
            if (xmlSetting.Default == null)
            {
               continue;
            }

            switch (xmlSetting.Type.ToLower())
            {
               case "label":
               case "links":
                  continue;
               case "file":
               case "filepath":
               case "folder":
               case "multifolder":
               case "mamefolder":
                  if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
                  {
                     textBox.Text = xmlSetting.Default;
                  }
                  break;
               case "textbox":
                  if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
                  {
                     textBox.Text = xmlSetting.Default;
                  }
                  break;
               // ShowSettings gives key text boxes no TextChanged handler, and they show a
               // converted name, so IniValue has to be set here directly.
               case "dikey":
               case "multidikey":
                  if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
                  {
                     textBox.Text = RalveRix.GetDIKString(xmlSetting.Default);
                     xmlSetting.IniValue = xmlSetting.Default;
                  }
                  break;
               case "vkkey":
               case "multivkkey":
                  if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
                  {
                     textBox.Text = RalveRix.GetKeyString(xmlSetting.Default);
                     xmlSetting.IniValue = xmlSetting.Default;
                  }
                  break;
               case "joybutton":
               case "multijoybutton":
                  if (FormControls.TryGetControl(control, xmlSetting, ref textBox))
                  {
                     textBox.Text = RalveRix.GetJoyString(xmlSetting.Default);
                     xmlSetting.IniValue = xmlSetting.Default;
                  }
                  break;
               case "combobox":
               case "ip":
                  if (FormControls.TryGetControl(control, xmlSetting, ref comboBox))
                  {
                     FormControls.SelectComboBoxItem(comboBox, GetTranslatedDefault(xmlSetting));
                  }
                  break;
               // Checks the option button whose text equals the translated Default, ignoring case.
               // If the button was not already checked, this raises its CheckedChanged handler,
               // which stores the value.
               case "radiobutton":
                  foreach (XmlOption xmlOption in xmlSetting.XmlOptionList)
                  {
                     if (FormControls.TryGetControl(control, xmlOption, ref radioButton))
                     {
                        if (radioButton.Text.ToLower() == GetTranslatedDefault(xmlSetting).ToLower())
                        {
                           radioButton.Checked = true;
                        }
                     }
                  }
                  break;
               // For these types the Default is an item index. It is applied only when it is an
               // integer below the item count; for example, Default "3" with 5 items selects the
               // fourth entry.
               case "dvdcodec":
               case "joy":
                  if (FormControls.TryGetControl(control, xmlSetting, ref comboBox))
                  {
                     if (StringTools.IsInteger(xmlSetting.Default) && Convert.ToInt32(xmlSetting.Default) < comboBox.Items.Count)
                     {
                        comboBox.SelectedIndex = Convert.ToInt32(xmlSetting.Default);
                     }
                  }
                  break;
            }
         }
      }
      #endregion

      #region INI FILES
      /// <summary>
      /// Reloads both INI file objects. Values already loaded into settings are not changed here;
      /// they change only when LoadIniValues or ProcessIndexedSetting runs again.
      /// </summary>
      public static void RefreshIniFiles()
      {
         Dorsarix.FrontEnd.Globals.RalveRixIniFile.Reload();
         Dorsarix.FrontEnd.Globals.CustomInputIniFile.Reload();
      }
      #endregion

      #region DOWNLOADS

      /// <summary>
      /// Posts the refresh to the main form's UI thread with BeginInvoke, because the download
      /// lists are UI controls.
      /// </summary>
      private static void OnLoginSuccess(object sender, EventArgs e)
      {
         Dorsarix.FrontEnd.Globals.MainForm.BeginInvoke(new Func(() =>
         {
            RefreshDownloads();
         }));
      }

      /// <summary>
      /// Refreshes whichever download lists exist. Each field is null until its page has been
      /// drawn, and again after Dispose.
      /// </summary>
      public static void RefreshDownloads()
      {
         if(m_emuDownload != null)
         {
            m_emuDownload.Refresh();
         }
         if (m_themeDownload != null)
         {
            m_themeDownload.Refresh();
         }
         if (m_pluginDownload != null)
         {
            m_pluginDownload.Refresh();
         }
      }

      #endregion

      #region DISPOSE
      /// <summary>
      /// Releases every custom page control and clears its field, so a later ShowSettings builds
      /// new ones and RefreshDownloads skips the released ones. The loaded flags, m_xmlSection and
      /// m_configComboBox are not cleared here.
      /// </summary>
      public static void Dispose()
      {
         if (m_emuSelection != null)
         {
            m_emuSelection.Dispose();
            m_emuSelection = null;
         }
         if (m_mameSelection != null)
         {
            m_mameSelection.Dispose();
            m_mameSelection = null;
         }
         if (m_emuDownload != null)
         {
            m_emuDownload.Dispose();
            m_emuDownload = null;
         }
         if (m_themeDownload != null)
         {
            m_themeDownload.Dispose();
            m_themeDownload = null;
         }
         if (m_pluginDownload != null)
         {
            m_pluginDownload.Dispose();
            m_pluginDownload = null;
         }
         if (m_pluginSetup != null)
         {
            m_pluginSetup.Dispose();
            m_pluginSetup = null;
         }
         if (m_themeSelect != null)
         {
            m_themeSelect.Dispose();
            m_themeSelect = null;
         }
         if (m_checkKaraoke != null)
         {
            m_checkKaraoke.Dispose();
            m_checkKaraoke = null;
         }
         if (m_thankYou != null)
         {
            m_thankYou.Dispose();
            m_thankYou = null;
         }
         if (m_customSelect != null)
         {
            m_customSelect.Dispose();
            m_customSelect = null;
         }
         if (m_searchSelect != null)
         {
            m_searchSelect.Dispose();
            m_searchSelect = null;
         }
         if (m_verifySetup != null)
         {
            m_verifySetup.Dispose();
            m_verifySetup = null;
         }
      }
      #endregion

      #region DELEGATES
      /// <summary>
      /// Parameterless delegate types for the BeginInvoke calls, since a lambda must have a
      /// concrete delegate type to be passed as a Delegate. Inside this class, Func&lt;T&gt; hides
      /// System.Func&lt;TResult&gt;.
      /// </summary>
      private delegate void Func();
      private delegate T Func<T>();
      #endregion
   }
}
