// Stand-in for the place search and forecast query web services that 012_Weather calls:
// a loopback HTTP server that answers both from the places in places.txt.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Security;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace WeatherServer {
    public class WeatherServer {
        private readonly string[][] places;
        private readonly HttpListener listener = new HttpListener();

        public WeatherServer(string placesPath) {
            places = File.ReadAllLines(placesPath).Where(l => l != "" && !l.StartsWith("#")).Select(l => l.Split('|')).ToArray();
        }

        public void Start(int port) {
            listener.Prefixes.Add(string.Format("http://127.0.0.1:{0}/", port));
            listener.Start();
            new Thread(() => {
                while(listener.IsListening) {
                    HttpListenerContext context;
                    try { context = listener.GetContext(); } catch(Exception) { return; }
                    byte[] body = Encoding.UTF8.GetBytes(Answer(context.Request) ?? "");
                    context.Response.StatusCode = body.Length == 0 ? 404 : 200;
                    context.Response.ContentType = "text/xml; charset=utf-8";
                    context.Response.OutputStream.Write(body, 0, body.Length);
                    context.Response.Close();
                }
            }) { IsBackground = true }.Start();
        }

        public void Stop() {
            listener.Close();
        }

        private string Answer(HttpListenerRequest request) {
            string where = request.QueryString["where"], q = request.QueryString["q"];
            if(where != null) {
                // Place search: every place whose name holds the text.
                var found = places.Where(p => p[1].IndexOf(where, StringComparison.OrdinalIgnoreCase) >= 0);
                return "<search ver=\"3.0\">" + string.Concat(found.Select(p =>
                    string.Format("<loc id=\"{0}\" type=\"1\">{1}</loc>", SecurityElement.Escape(p[0]), SecurityElement.Escape(p[1])))) + "</search>";
            }
            if(q != null) {
                // Forecast query: the first place matching text='...', temperature in the unit u='c' or u='f'.
                Match text = Regex.Match(q, @"text='((?:\\.|[^'\\])*)'"), unit = Regex.Match(q, "u='([cf])'");
                if(!text.Success || !unit.Success)
                    return null;
                string[] place = places.FirstOrDefault(p => p[1].IndexOf(text.Groups[1].Value.Replace("\\'", "'"), StringComparison.OrdinalIgnoreCase) >= 0);
                string condition = "";
                if(place != null) {
                    double celsius = double.Parse(place[3], System.Globalization.CultureInfo.InvariantCulture);
                    double temp = unit.Groups[1].Value == "f" ? Math.Round(celsius * 9 / 5 + 32) : celsius;
                    condition = string.Format("<channel><title>Weather - {3}</title><item><yweather:condition xmlns:yweather=\"http://xml.weather.yahoo.com/ns/rss/1.0\" code=\"{0}\" temp=\"{1}\" text=\"{2}\"/></item></channel>",
                        place[2], temp, SecurityElement.Escape(place[4]), SecurityElement.Escape(place[1]));
                }
                return string.Format("<?xml version=\"1.0\" encoding=\"UTF-8\"?><query xmlns:yahoo=\"http://www.yahooapis.com/v1/base.rng\" yahoo:count=\"{0}\"><results>{1}</results></query>",
                    place != null ? 1 : 0, condition);
            }
            return null;
        }

        static void Main(string[] args) {
            int port = args.Length > 0 ? int.Parse(args[0]) : 8012;
            new WeatherServer(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "places.txt")).Start(port);
            Console.WriteLine("Weather stand-in server on http://127.0.0.1:{0}/ (Ctrl+C stops it)", port);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
