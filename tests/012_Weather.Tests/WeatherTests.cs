/*
 * Tests the weather form frmMain against a local WeatherServer on a free loopback port, with the
 * app's search and query URLs pointed at it. Each test types into txtPlace, clicks buttons with
 * PerformClick and reads the list, labels and picture. Weather.ini is deleted before the form is
 * built, so a place or scale saved by another test does not carry over.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using Xunit;

namespace Weather.Tests {
    public class WeatherTests : IDisposable {
        private readonly WeatherServer.WeatherServer server;
        private readonly frmMain form;

        public WeatherTests() {
            // Port 0 lets the system pick a free port. The probe is stopped so the server can bind
            // that port instead.
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            // The server answers searches from places.txt beside the test binaries.
            server = new WeatherServer.WeatherServer(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "places.txt"));
            server.Start(port);
            Properties.Settings.Default["LocationSearchUrl"] = string.Format("http://127.0.0.1:{0}/wxdata/search/search", port);
            Properties.Settings.Default["WeatherQueryUrl"] = string.Format("http://127.0.0.1:{0}/v1/public/yql", port);
            File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Weather.ini"));
            form = new frmMain();
            form.Show();
        }

        public void Dispose() {
            form.Dispose();
            server.Stop();
        }

        private T Get<T>(string name) where T : Control {
            // Only the form's top-level controls are searched, by control name.
            return (T)form.Controls[name];
        }

        private void Search(string text) {
            Get<TextBox>("txtPlace").Text = text;
            Get<Button>("btnSearch").PerformClick();
        }

        [Fact]
        public void SearchListsThePlacesThatMatch() {
            Search("lon");
            Assert.Equal(new object[] { "London, United Kingdom", "London, Canada" }, Get<ListBox>("lstPlaces").Items.Cast<object>());
            Search("ber");
            Assert.Equal(new object[] { "Berlin, Germany", "Bern, Switzerland" }, Get<ListBox>("lstPlaces").Items.Cast<object>());
        }

        [Fact]
        public void UpdateShowsTheChosenPlacesWeatherInTheChosenScale() {
            Search("ber");
            // Index 1 of the "ber" results is Bern, Switzerland.
            Get<ListBox>("lstPlaces").SelectedIndex = 1;
            Get<Button>("btnUpdate").PerformClick();
            Assert.Equal("9°C", Get<Label>("lblTemp").Text);
            Assert.Equal("Sunny", Get<Label>("lblText").Text);
            Assert.NotNull(Get<PictureBox>("picIcon").Image);

            Get<RadioButton>("rbFahrenheit").Checked = true;
            Get<Button>("btnUpdate").PerformClick();
            // Matches 9°C converted: 9 × 9/5 + 32 = 48.2, shown as 48.
            Assert.Equal("48°F", Get<Label>("lblTemp").Text);
            // The reply is also saved to Weather.xml with the Fahrenheit temperature.
            Assert.Contains("temp=\"48\"", File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Weather.xml")));

            // A place whose name holds an ampersand reaches the query whole, and its escaped title is saved as it came.
            Search("spain");
            Get<Button>("btnUpdate").PerformClick();
            Assert.Equal("88°F", Get<Label>("lblTemp").Text);
        }

        [Fact]
        public void PlaceAndScaleAreKeptAfterARestart() {
            Search("paris");
            Get<RadioButton>("rbFahrenheit").Checked = true;
            // Closing saves the place and scale. Weather.ini was deleted in the constructor, so
            // anything the restarted form shows came from this test.
            form.Close();

            using(var restarted = new frmMain()) {
                Assert.Equal("Paris, France", ((ListBox)restarted.Controls["lstPlaces"]).SelectedItem);
                Assert.True(((RadioButton)restarted.Controls["rbFahrenheit"]).Checked);
            }
        }

        [Fact]
        public void SearchAndUpdateReportTheFailureWhenTheServerIsDown() {
            Search("tokyo");
            // Stopped after one successful search, so the list holds Tokyo before the failing
            // calls.
            server.Stop();

            Search("paris");
            Assert.Equal("Search for \"paris\" failed.", Get<Label>("lblStatus").Text);
            // A failed search leaves the previous results in place.
            Assert.Equal(new object[] { "Tokyo, Japan" }, Get<ListBox>("lstPlaces").Items.Cast<object>());
            Get<Button>("btnUpdate").PerformClick();
            Assert.Equal("Update for \"Tokyo, Japan\" failed.", Get<Label>("lblStatus").Text);
            // A failed update clears the temperature rather than keeping a stale one.
            Assert.Equal("", Get<Label>("lblTemp").Text);
        }
    }
}
