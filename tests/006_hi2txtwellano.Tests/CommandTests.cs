/*
 * Runs the hi2txt command-line entry point in-process against hiscore.dat files written into a
 * temporary folder created for each test. run swaps Console.Out for a StringWriter and restores it
 * in a finally block, so a command that throws still leaves the console as it was. Carriage
 * returns are stripped from the captured text, so the expected strings use only \n.
 */
using System;
using System.IO;
using hi2txt.wellano.hi2txt;
using Xunit;

namespace hi2txt.Tests {
    public class CommandTests : IDisposable {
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

        private static string run(params string[] args) {
            TextWriter output = Console.Out;
            StringWriter captured = new StringWriter();
            Console.SetOut(captured);
            try {
                CmdManager.Main(args);
            } finally {
                Console.SetOut(output);
            }
            return captured.ToString().Replace("\r", "");
        }

        [Fact]
        public void CheckWarnsOfDuplicatedGameAndBadLocation() {
            // The second pacman block repeats an earlier name and has a non-hex address, giving
            // one duplicate warning and one location-syntax warning; the @: line for galaga passes
            // without a warning.
            string hs = write("hs.dat", "pacman:\n00:4e88:04:00:00\ngalaga:\n@:maincpu,program,8a20,3c,01,01\npacman:\n00:zz88:04:00:00\n");

            Assert.Equal("Reading hiscore.dat...\n"
                + "WARNING: hiscore.dat: duplicated entry = 'pacman'\n"
                + "WARNING: hiscore.dat: wrong location syntax = '00:zz88:04:00:00'\n"
                + "Reading hiscore.dat: done\n", run("check", "-hiscoredat", hs));
        }

        [Fact]
        public void DiffListsRemovedClonedAddedAndModifiedGames() {
            string old = write("old.dat", "pacman:\n00:4e88:04:00:00\ngalaga:\n00:8a20:3c:01:01\nmspacman:\n00:1111:04:00:00\n");
            // From old to new: mspacman disappears, galaga's address moves from 8a20 to 8a30,
            // digdug's location matches pacman's apart from letter case, and xevious is new.
            string now = write("new.dat", "pacman:\n00:4e88:04:00:00\ngalaga:\n00:8a30:3c:01:01\ndigdug:\n00:4E88:04:00:00\nxevious:\n00:1000:04:00:00\n");
            write("descr/pacman.xml", "<hi2txt/>");
            // Only pacman and galaga have descriptions, which decides the "parent supported" and
            // "previously supported" notes in the report.
            write("descr/galaga.xml", "<hi2txt/>");

            Assert.Equal("game 'mspacman' removed (1/1)\n"
                + "game 'digdug' cloned (1/1) and parent supported (pacman)\n"
                + "game 'xevious' added (1/1)\n"
                + "game 'galaga' modified (1/1) and previously supported\n",
                run("diff", "-hiscoredat", old, "-hiscoredat2", now, "-descr", Path.Combine(mDir, "descr")));
        }
    }
}
