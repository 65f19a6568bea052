/*
 * Fetches location search results and current weather over HTTP and pulls fields out of the
 * returned XML. TryGetLocationList requests the location search URL from settings and hands the
 * response to TryReadResultXml, which builds one LocationNode per loc element.
 * TryDownloadWeatherXml gets a response through TryGetWeatherString and saves it to a file.
 * TryReadWeatherXml later reads the condition element's code, temp and text attributes back from
 * that file. Each public method reports failure by returning false rather than throwing.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Xml;
using System.Web;

namespace Weather {
    public enum TempScaleType {
        Celsius,
        Fahrenheit
    }

    public class Weather
    {
        /// <summary>
        /// The file is written only after a successful download, so a failed request leaves any
        /// existing file as it was.
        /// </summary>
        public static bool TryDownloadWeatherXml(string locationString, TempScaleType tempScaleType, string weatherXmlPath) {

            string resultString = null;
            try {
                if(!TryGetWeatherString(locationString, tempScaleType, out resultString))
                    return false;

                //Write out the results to an xmil file.
                System.IO.File.WriteAllText(weatherXmlPath, resultString);
            }
            catch(Exception) {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Each output stays null when the condition element lacks that attribute, yet the method
        /// still returns true once the element is found.
        /// </summary>
        public static bool TryReadWeatherXml(string weatherXmlPath, out string codeString, out string tempString, out string textString) {
            codeString = null;
            tempString = null;
            textString = null;

            try {
                if(!System.IO.File.Exists(weatherXmlPath))
                    return false;

                XmlDocument document = new XmlDocument();
                // With no resolver, Load does not fetch external DTDs or entities the file refers
                // to.
                document.XmlResolver = null;
                document.Load(weatherXmlPath);

                XmlNamespaceManager namespaceManager = new XmlNamespaceManager(document.NameTable);
                // The prefix must be registered here or the XPath below cannot match the
                // namespaced condition element.
                namespaceManager.AddNamespace("yweather", "http://xml.weather.yahoo.com/ns/rss/1.0");

                // The path is absolute, so the root must be query, then results, channel and item;
                // only the first matching condition is read.
                var conditionNode = document.DocumentElement.SelectSingleNode("/query/results/channel/item/yweather:condition", namespaceManager);
                if(conditionNode == null)
                    return false;

                foreach(XmlAttribute attr in conditionNode.Attributes) {
                    switch(attr.Name) {
                        case "code":
                            codeString = conditionNode.Attributes["code"].InnerText;
                            break;
                        case "temp":
                            tempString = conditionNode.Attributes["temp"].InnerText;
                            break;
                        case "text":
                            textString = conditionNode.Attributes["text"].InnerText;
                            break;
                    }
                }
            } catch(Exception) {
                return false;
            }

            return true;
        }


        /// <summary>
        /// Builds a query that turns the location text into a place id and asks for the forecast in
        /// the chosen unit: Celsius maps to "c", any other value to "f". Single quotes are
        /// backslash-escaped before URL encoding so they cannot end the quoted text literal, e.g.
        /// St. John's becomes St. John\'s.
        /// </summary>
        private static bool TryGetWeatherString(string locationString, TempScaleType tempScaleType, out string downloadString) {
            downloadString = null;

            string queryString = string.Format("select * from weather.forecast where woeid in " +
                "(select woeid from geo.places(1) where text='{0}') and u='{1}' & format=xml",
                HttpUtility.UrlEncode(locationString.Replace("'", "\\'")), tempScaleType == TempScaleType.Celsius ? "c" : "f");
            string url = string.Format("{0}?q={1}",
                Properties.Settings.Default.WeatherQueryUrl, queryString);

            try {
                using(WebClient client = new WebClient()) {
                    client.Headers.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.2; .NET CLR 1.0.3705;)");
                    downloadString = client.DownloadString(url);
                }
            } catch(WebException webException) {
                using(StreamReader stream = new StreamReader(webException.Response.GetResponseStream())) {
                    stream.ReadToEnd();
                }
                return false;
            }

            return true;
        }


        /// <summary>
        /// Reads the XML as a fragment, so several top-level elements still parse. Each loc start
        /// element creates a node from its id and type attributes. Text read while that node is
        /// current becomes its Name, and the loc end element clears it. For example, a loc with id
        /// A, type 1 and text Paris yields one node named Paris. On failure the list keeps whatever
        /// nodes were added before the error.
        /// </summary>
        private static bool TryReadResultXml(string xmlString, out List<LocationNode> locationList) {
            locationList = new List<LocationNode>();

            LocationNode locationNode = null;

            try {
                using(StringReader xmlSR = new StringReader(xmlString)) {
                    XmlReaderSettings settings = new XmlReaderSettings();
                    settings.ConformanceLevel = ConformanceLevel.Fragment;

                    using(XmlReader xr = XmlReader.Create(xmlSR, settings)) {
                        while(xr.Read()) {
                            if(xr.IsStartElement()) {
                                switch(xr.Name) {
                                    case "loc":
                                        var id = xr["id"];
                                        var type = xr["type"];

                                        locationNode = new LocationNode(id, type);
                                        locationList.Add(locationNode);
                                        break;
                                }
                            } else {
                                switch(xr.NodeType) {
                                    case XmlNodeType.Text:
                                        // Text outside any loc element has no node to attach to
                                        // and is ignored.
                                        if(locationNode == null)
                                            break;

                                        locationNode.Name = xr.Value;
                                        break;
                                    case XmlNodeType.EndElement:
                                        switch(xr.Name) {
                                            case "loc":
                                                locationNode = null;
                                                break;
                                        }

                                        break;
                                }
                            }
                        }
                    }

                }
            } catch(Exception) {
                return false;
            }

            return true;
        }

        public static bool TryGetLocationList(string text, out List<LocationNode> locationList) {
            // locationList stays null if the download fails or returns nothing; once parsing
            // starts it is a list, possibly empty.
            locationList = null;
            try {
                string downloadString = null;

                try {
                    using(WebClient client = new WebClient()) {
                        // Only the search text is URL-encoded; the other query parameters are
                        // fixed.
                        downloadString = client.DownloadString(string.Format("{0}?where={1}&return=%2Fweather%2Frss%2Fsubscription&from=rss_index&x=25&y=10", Properties.Settings.Default.LocationSearchUrl, HttpUtility.UrlEncode(text)));
                    }
                } catch {
                    return false;
                }

                // An empty response counts as failure rather than as zero locations.
                if(string.IsNullOrEmpty(downloadString))
                    return false;

                return TryReadResultXml(downloadString, out locationList);
            } catch(Exception) {
                return false;
            }
        }

    }
}
