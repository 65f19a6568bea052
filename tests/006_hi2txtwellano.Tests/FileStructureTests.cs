/*
 * Covers how FileStructure finds a game's description XML and how Hiscoredat parses hiscore.dat,
 * using files written into a temporary folder created for each test. The description test builds a
 * folder that holds plain files, an ongoing subfolder, a zip archive and sameas redirections. It
 * then points FileStructure at that folder together with a hiscore.dat whose single entry groups
 * puckman, pacman and galaga. A last test checks that XMLFactory releases a file once it has
 * loaded it.
 */
using System;
using System.IO;
using System.IO.Compression;
using hi2txt.wellano.common.xml;
using hi2txt.wellano.hi2txt.model;
using Xunit;

namespace hi2txt.Tests {
    public class FileStructureTests : IDisposable {
        /// <summary>
        /// Points at hi2txt.dtd, so descriptions carrying this header are checked against the DTD
        /// written in the test.
        /// </summary>
        private const string DOCTYPE = "<?xml version=\"1.0\"?>\n<!DOCTYPE hi2txt SYSTEM \"hi2txt.dtd\">\n";

        private readonly string mDir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "hi2txt-" + Guid.NewGuid())).FullName;

        public void Dispose() {
            Directory.Delete(mDir, true);
        }

        private string write(string name, string content) {
            string path = Path.Combine(mDir, name);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, content);
            return path;
        }

        [Fact]
        public void DescriptionIsFoundInFolderZipOngoingSameasAndClones() {
            write("descr/hi2txt.dtd", "<!ELEMENT hi2txt (sameas|text)*><!ELEMENT sameas EMPTY><!ATTLIST sameas id CDATA #REQUIRED><!ELEMENT text (#PCDATA)>");
            write("descr/galaga.xml", "<hi2txt>galaga</hi2txt>");
            write("descr/ongoing/xevious.xml", "<hi2txt>xevious</hi2txt>");
            write("descr/mspacman.xml", DOCTYPE + "<hi2txt><sameas id=\"digdug\"/></hi2txt>");
            write("descr/invalid.xml", DOCTYPE + "<hi2txt><sameas id=\"galaga\"/><unknown/></hi2txt>");
            using (ZipArchive zip = ZipFile.Open(Path.Combine(mDir, "descr", "hi2txt.zip"), ZipArchiveMode.Create)) {
                // digdug exists only as an entry under d/ inside hi2txt.zip, so its lookup has to
                // search the archive.
                using (StreamWriter writer = new StreamWriter(zip.CreateEntry("d/digdug.xml").Open())) {
                    writer.Write("<hi2txt>digdug</hi2txt>");
                }
            }
            string hs = write("hiscore.dat", "puckman:\npacman:\ngalaga:\n00:4e88:04:00:00\n");
            FileStructure structure = new FileStructure().setDescriptionDB(Path.Combine(mDir, "descr")).setHiscoredat(hs);

            // Returned text carries a trailing newline that the file does not have.
            Assert.Equal("<hi2txt>galaga</hi2txt>\n", structure.getGameDescription("galaga"));
            Assert.Equal("<hi2txt>digdug</hi2txt>\n", structure.getGameDescription("digdug"));
            Assert.Equal("<hi2txt>xevious</hi2txt>\n", structure.getGameDescription("xevious"));
            // mspacman's sameas points to digdug, so it returns the zipped digdug text.
            Assert.Equal("<hi2txt>digdug</hi2txt>\n", structure.getGameDescription("mspacman"));
            // pacman has no file of its own but shares a hiscore.dat entry with galaga, so it gets
            // galaga's description.
            Assert.Equal("<hi2txt>galaga</hi2txt>\n", structure.getGameDescription("pacman"));
            // A description that fails its DTD is used as it is: its sameas is not followed.
            Assert.Contains("<unknown/>", structure.getGameDescription("invalid"));
            // A name with no file, no archive entry and no hiscore.dat group gives null.
            Assert.Null(structure.getGameDescription("bosconian"));
        }

        [Fact]
        public void HiscoredatGroupsClonesAndKeepsFirstDefinition() {
            // The comment line and the trailing "; trailing" text are ignored. Names listed before
            // a location share it, and the later pacman header is dropped because the first
            // definition wins, leaving three entries.
            FileInfo hs = new FileInfo(write("hiscore.dat", "; comment\npacman:\npuckman:\n00:4E88:04:00:00 ; trailing\n"
                + "galaga:\n@:maincpu,program,8A20,3c,01,01\npacman:\nmspacman:\n00:1111:01:00:00\n"));

            var entries = Hiscoredat.read(hs);

            Assert.Equal(3, entries.Count);
            Assert.Equal(new[] { "pacman", "puckman" }, Hiscoredat.getClones(entries, "puckman"));
            // Locations come back lower-cased, without the 00: or @:maincpu,program, prefix, and
            // with commas turned into colons.
            Assert.Equal("4e88:04:00:00", Hiscoredat.getLocation(entries, "pacman"));
            Assert.Equal("8a20:3c:01:01", Hiscoredat.getLocation(entries, "galaga"));
            Assert.Equal(new[] { "mspacman" }, Hiscoredat.getClones(entries, "mspacman"));
            // Passing a game name to read returns only the entry for that game.
            Assert.Equal(new[] { "galaga" }, Assert.Single(Hiscoredat.read(hs, "galaga")).getGames());
        }

        [Fact]
        public void DocumentFileIsClosedOnceLoaded() {
            string path = write("descr/galaga.xml", "<hi2txt>galaga</hi2txt>");

            Assert.Equal("galaga", XMLFactory.getDocument(new FileInfo(path), false, null).DocumentElement.InnerText);
            // This write is the check: it fails if getDocument still holds the file open.
            File.WriteAllText(path, "<hi2txt>galaga 2</hi2txt>");
        }
    }
}
