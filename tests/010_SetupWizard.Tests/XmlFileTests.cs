/*
 * Reads a small wizard XML with XmlSectionManager and writes it back. The test checks a few parsed
 * fields, then checks that the written text equals the input once line endings are normalized. The
 * constructor points the config folder at a new temporary folder, and Dispose deletes it.
 */
using System;
using System.IO;
using Dorsarix.FrontEnd;
using Xunit;

namespace SetupWizard.Tests
{
    [Collection("010 statics")]
    public class XmlFileTests : IDisposable
    {
        /// <summary>
        /// A GUID per instance keeps each test's folder separate.
        /// </summary>
        private readonly string m_folder = Path.Combine(Path.GetTempPath(), "010-xml-" + Guid.NewGuid().ToString("N"));

        /// <summary>
        /// The expected output as well as the input, so tabs, attribute order and the empty
        /// description must match exactly. It covers a folder setting, a filepath with a filter and
        /// regonly, a question with a jump, and an option with a nested default.
        /// </summary>
        private const string Xml = "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n" +
            "<config version=\"3.1.5\" language=\"English\">\n" +
            "\t<section name=\"Paths\" mode=\"All\" description=\"Where things are.\">\n" +
            "\t\t<setting name=\"Emulator Folder\" default=\"C:\\Emulation\\Emulators\" type=\"folder\" inisection=\"SetupWizard\" ininame=\"EmuPath1\" description=\"One folder per emulator.\" />\n" +
            "\t\t<setting name=\"Start Program\" type=\"filepath\" filter=\"Programs (*.exe)|*.exe\" inisection=\"General\" ininame=\"StartProgram\" regonly=\"true\" description=\"Run at start.\" />\n" +
            "\t</section>\n" +
            "\t<section name=\"Remote?\" type=\"question\" mode=\"Basic\" description=\"Do you use a remote?\">\n" +
            "\t\t<setting name=\"Remote\" default=\"No\" type=\"question\" description=\"\">\n" +
            "\t\t\t<option name=\"Yes\" ininame=\"True\" jump=\"Remote Keys\" />\n" +
            "\t\t\t<option name=\"Help\" url=\"http://127.0.0.1/help\" description=\"More about remotes.\">\n" +
            "\t\t\t\t<default name=\"Up\" value=\"38\" />\n" +
            "\t\t\t</option>\n" +
            "\t\t</setting>\n" +
            "\t</section>\n" +
            "</config>";

        public XmlFileTests()
        {
            Directory.CreateDirectory(m_folder);
            // Set before the manager is created, so the read looks in this folder.
            Settings.Folders.Config = m_folder;
        }

        public void Dispose() => Directory.Delete(m_folder, true);

        /// <summary>
        /// The language import and export read the wizard's XML and write it back: an English file
        /// comes out as it went in.
        /// </summary>
        [Fact]
        public void TheWizardXmlRoundTrips()
        {
            File.WriteAllText(Path.Combine(m_folder, "SetupWizard_en.xml"), Xml);
            XmlSectionManager manager = new XmlSectionManager();

            Assert.True(manager.TryReadXmlFile("en"));
            Assert.Equal("Paths", manager.XmlSectionList[0].Translation);
            // Setting 1 of Paths is Start Program, the one marked regonly="true".
            Assert.True(manager.XmlSectionList[0].XmlSettingList[1].RegOnly);
            // Section 1, setting 0, option 1 (Help), default 0 (Up) holds value 38.
            Assert.Equal("38", manager.XmlSectionList[1].XmlSettingList[0].XmlOptionList[1].XmlDefaultList[0].Value);

            string copy = Path.Combine(m_folder, "copy.xml");
            Assert.True(manager.TryWriteXmlFile(copy, "en"));
            // CRLF is mapped to "\n" so the comparison ignores the line endings the writer
            // chooses.
            Assert.Equal(Xml, File.ReadAllText(copy).Replace("\r\n", "\n"));
        }
    }
}
