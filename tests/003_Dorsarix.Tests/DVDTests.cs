/*
 * Builds one real PAL DVD folder per test class with ffmpeg and dvdauthor, then drives the DVD
 * player through it: opening, play, pause and stop states, chapter stepping and its bounds, the
 * periodic time event, the empty decoder list, and a folder that holds no disc.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using Dorsarix.DVD;
using Xunit;

namespace Dorsarix.DVD.Tests
{
    /// <summary>Makes a real one-title, three-chapter VIDEO_TS with ffmpeg and dvdauthor.</summary>
    public class DvdFolder : IDisposable
    {
        /// <summary>
        /// A unique temporary root lets runs happen side by side; Dispose deletes it with
        /// everything beneath.
        /// </summary>
        public readonly string Root = Path.Combine(Path.GetTempPath(), "dvdtest-" + Guid.NewGuid().ToString("N"));

        public string VideoTs => Path.Combine(Root, "dvd", "VIDEO_TS");

        public DvdFolder()
        {
            Directory.CreateDirectory(Root);
            // Three seconds of a 25 fps test pattern with silent audio (-shortest ends at the
            // video's end), encoded to DVD-ready MPEG as t.mpg.
            Run("ffmpeg", "-loglevel error -y -f lavfi -i testsrc=d=3:s=720x576:r=25 -f lavfi -i anullsrc -shortest -target pal-dvd t.mpg");
            // -c 0,1,2 marks chapters at 0, 1 and 2 seconds, so the single title has three
            // chapters; -T below must come after the title is added, as it writes the table of
            // contents.
            Run("dvdauthor", "-o dvd -t -c 0,1,2 t.mpg");
            Run("dvdauthor", "-o dvd -T");
        }

        private void Run(string program, string arguments)
        {
            var start = new ProcessStartInfo(program, arguments) { WorkingDirectory = Root, UseShellExecute = false, RedirectStandardError = true };
            // Sets dvdauthor's video standard to PAL, matching the pal-dvd stream.
            start.EnvironmentVariables["VIDEO_FORMAT"] = "PAL";
            using (Process process = Process.Start(start))
            {
                // Draining stderr before waiting keeps the child from blocking on a full pipe.
                process.StandardError.ReadToEnd();
                process.WaitForExit();
                // A failing tool fails the fixture and so every test in the class.
                Assert.Equal(0, process.ExitCode);
            }
        }

        public void Dispose() => Directory.Delete(Root, true);
    }

    /// <summary>
    /// xUnit builds one DvdFolder before the first test here and disposes it after the last, so the
    /// encoding runs once.
    /// </summary>
    public class DVDTests : IClassFixture<DvdFolder>
    {
        private readonly DvdFolder m_folder;

        public DVDTests(DvdFolder folder) => m_folder = folder;

        [Fact]
        public void OpensPlaysAndStepsThroughTheChapters()
        {
            using (var dvd = new DVD(0))
            {
                // SetDirectory and Play report success as 1 and failure as 0, not as bool.
                Assert.Equal(1, dvd.SetDirectory(m_folder.VideoTs));
                Assert.Equal(GRAPH_STATE.Stopped, dvd.GetState());
                Assert.Equal(1, dvd.Play());
                Assert.Equal((1u, 1u, GRAPH_STATE.Playing), (dvd.GetTitle(), dvd.GetChapter(), dvd.GetState()));
                Assert.True(dvd.NextChapter());
                Assert.True(dvd.NextChapter());
                // From chapter 3 of 3 there is no next chapter, so the call fails and the chapter
                // stays 3.
                Assert.False(dvd.NextChapter());
                Assert.Equal(3u, dvd.GetChapter());
                Assert.True(dvd.PrevChapter());
                Assert.Equal(2u, dvd.GetChapter());
                Assert.True(dvd.PlayChapter(1));
                // PlayChapter(1) moved back to the first chapter, so there is nothing before it.
                Assert.False(dvd.PrevChapter());
                // Chapter 4 and title 2 do not exist on this disc; title 1 chapter 3 does.
                Assert.False(dvd.PlayChapter(4));
                Assert.False(dvd.PlayChapterInTitle(2, 1));
                Assert.True(dvd.PlayChapterInTitle(1, 3));
                Assert.Equal(3u, dvd.GetChapter());
                Assert.True(dvd.Pause());
                Assert.Equal(GRAPH_STATE.Paused, dvd.GetState());
                Assert.True(dvd.FrameStep());
                // Nothing authored here has menus, so there is no title menu to show.
                Assert.False(dvd.TitleMenu());
                Assert.True(dvd.Stop());
                // After Stop, title and chapter read 0.
                Assert.Equal((0u, 0u, GRAPH_STATE.Stopped), (dvd.GetTitle(), dvd.GetChapter(), dvd.GetState()));
            }
        }

        [Fact]
        public void RaisesTheTimeEventWhilePlaying()
        {
            using (var dvd = new DVD(0))
            using (var ticked = new ManualResetEventSlim())
            {
                DVD.TimeCode last = null;
                // The handler keeps the latest time and signals the test.
                dvd.OnDvdTime += time => { last = time; ticked.Set(); };
                dvd.SetDirectory(m_folder.VideoTs);
                dvd.Play();
                // Allows up to three seconds for the first event.
                Assert.True(ticked.Wait(3000));
                Assert.Equal(0, last.Hours);
                // The clip is three seconds long, so the reported second lies between 1 and 3.
                Assert.InRange(last.Seconds, 1, 3);
            }
        }

        [Fact]
        public void ListsNoDecoders()
        {
            using (var dvd = new DVD(0))
            {
                // GetVideoSPDecoderCount is a property; with none listed, asking for name 0 must
                // throw, of any type.
                Assert.Equal(0, dvd.GetVideoSPDecoderCount);
                Assert.ThrowsAny<Exception>(() => dvd.GetVideoSPDecoderName(0));
            }
        }

        [Fact]
        public void AFolderWithoutADiscLeavesThePlayerEmpty()
        {
            using (var dvd = new DVD(0))
            {
                // Root holds only dvd/ and t.mpg, not the VIDEO_TS files, so opening fails, Play
                // fails too and the state stays Uninitialized.
                Assert.Equal(0, dvd.SetDirectory(m_folder.Root));
                Assert.Equal(0, dvd.Play());
                Assert.False(dvd.NextChapter());
                Assert.Equal(GRAPH_STATE.Uninitialized, dvd.GetState());
            }
        }
    }
}
