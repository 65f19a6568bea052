/*
 * A weather window: it finds places, downloads and shows the weather for the selected one, and
 * keeps the selected place and temperature scale in Weather.ini beside the program. The
 * constructor restores both through ReadIni, and closing writes them back through IniSectionNode.
 * Search fills the list from Weather.TryGetLocationList. Update downloads Weather.xml for the
 * selected place and scale, reads the code, temperature and text from it, and shows them with a
 * resource icon.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace Weather {
    public partial class frmMain : Form {
        private string iniPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Weather.ini");
        private string weatherXmlPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Weather.xml");

        public frmMain() {
            InitializeComponent();

            IniSectionNode section = ReadIni();
            IniKeyNode keyNode;
            // An empty saved location adds nothing, so Update reports failure until a search is
            // run.
            if(section.KeyDictionary.TryGetValue("Location", out keyNode) && keyNode.Value != "") {
                lstPlaces.Items.Add(keyNode.Value);
                lstPlaces.SelectedIndex = 0;
            }
            // A missing scale, or any other value, leaves Celsius checked, as the designer sets
            // it.
            rbFahrenheit.Checked = section.KeyDictionary.TryGetValue("TempScale", out keyNode) && keyNode.Value == TempScaleType.Fahrenheit.ToString();
        }

        private TempScaleType TempScale {
            get { return rbFahrenheit.Checked ? TempScaleType.Fahrenheit : TempScaleType.Celsius; }
        }

        private IniSectionNode ReadIni() {
            IniSectionNode section = new IniSectionNode("Weather");
            if(File.Exists(iniPath)) {
                foreach(string line in File.ReadAllLines(iniPath)) {
                    // i > 0 skips lines without "=", and lines whose key would be empty. Only the
                    // first "=" splits, so values may contain "=", and a repeated key keeps its
                    // last value.
                    int i = line.IndexOf('=');
                    if(i > 0)
                        section.KeyDictionary[line.Substring(0, i)] = new IniKeyNode(null, line.Substring(0, i), line.Substring(i + 1));
                }
            }
            return section;
        }

        private void frmMain_FormClosing(object sender, FormClosingEventArgs e) {
            IniSectionNode section = new IniSectionNode("Weather");
            // The file is rewritten with only these two keys.
            section.KeyDictionary["Location"] = new IniKeyNode(null, "Location", (string)lstPlaces.SelectedItem ?? "");
            section.KeyDictionary["TempScale"] = new IniKeyNode(null, "TempScale", TempScale.ToString());
            File.WriteAllText(iniPath, section.ToString());
        }

        private void btnSearch_Click(object sender, EventArgs e) {
            List<LocationNode> locationList;
            // On failure the earlier list stays as it was.
            if(!Weather.TryGetLocationList(txtPlace.Text, out locationList) || locationList.Count == 0) {
                lblStatus.Text = string.Format("Search for \"{0}\" failed.", txtPlace.Text);
                return;
            }

            lstPlaces.Items.Clear();
            foreach(LocationNode locationNode in locationList)
                lstPlaces.Items.Add(locationNode.Name);
            lstPlaces.SelectedIndex = 0;
            lblStatus.Text = string.Format("{0} place(s) found.", locationList.Count);
        }

        private void btnUpdate_Click(object sender, EventArgs e) {
            string place = (string)lstPlaces.SelectedItem, codeString, tempString, textString;
            if(place == null || !Weather.TryDownloadWeatherXml(place, TempScale, weatherXmlPath)
                || !Weather.TryReadWeatherXml(weatherXmlPath, out codeString, out tempString, out textString)) {
                lblStatus.Text = string.Format("Update for \"{0}\" failed.", place);
                return;
            }

            // The resource name is ICONS_WEATHER_ plus the code padded to two digits, so code "5"
            // gives ICONS_WEATHER_05. A null code selects ICONS_WEATHER_NA, which is also the
            // fallback for a name with no image.
            picIcon.Image = Properties.Resources.ResourceManager.GetObject("ICONS_WEATHER_" + (codeString ?? "NA").PadLeft(2, '0'), Properties.Resources.Culture) as Image
                ?? Properties.Resources.ICONS_WEATHER_NA;
            lblTemp.Text = string.Format("{0}°{1}", tempString, TempScale == TempScaleType.Celsius ? "C" : "F");
            lblText.Text = textString;
            lblStatus.Text = string.Format("Weather for \"{0}\" updated.", place);
        }
    }
}
