/*
 * Exercises the Video player class against short clips that ffmpeg's lavfi test source generates
 * into a temporary folder created for each test instance. Each instance calls Video.Init before
 * any Video is built, and calls Video.Shutdown in Dispose before the folder is removed, so every
 * test runs between those two calls. Open attaches a handler that records each play-state change
 * into a shared list and sets an event on Finished. Tests use that event to wait for playback to
 * end, and the list to check the whole sequence of states.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Threading;
using Xunit;

namespace Dorsarix.Tests
{
    public class VideoTests : IDisposable
    {
        /// <summary>
        /// A fresh GUID per test instance keeps repeated or parallel runs from sharing clips;
        /// Dispose deletes the folder recursively.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), "dorsarix-video-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Guarded by a lock on the list itself, both where the handler adds to it and where a test
        /// reads it.
        /// </summary>
        readonly List<Video.PlayState> states = new List<Video.PlayState>();
        readonly ManualResetEventSlim finished = new ManualResetEventSlim();

        public VideoTests()
        {
            Directory.CreateDirectory(dir);
            Video.Init(1);
        }

        public void Dispose()
        {
            Video.Shutdown();
            Directory.Delete(dir, true);
        }

        string MakeClip(int seconds)
        {
            // Every call writes the same clip.avi, so a second call in one test overwrites the
            // first clip.
            string path = Path.Combine(dir, "clip.avi");
            // Builds a 64x48 clip at 10 frames per second lasting the requested seconds, which is
            // where the tests' expected size and duration come from; Process.Start throws if
            // ffmpeg cannot be found, and the exit code is not checked.
            using (var ffmpeg = Process.Start(new ProcessStartInfo("ffmpeg", $"-v error -f lavfi -i testsrc=d={seconds}:s=64x48:r=10 \"{path}\"") { UseShellExecute = false }))
                ffmpeg.WaitForExit();
            return path;
        }

        Video Open(string path)
        {
            var video = new Video(1, path);
            video.OnPlayStateChange += s =>
            {
                lock (states) states.Add(s);
                if (s == Video.PlayState.Finished) finished.Set();
            };
            return video;
        }

        [Fact]
        public void ReportsDurationAndSizeOfTheClip()
        {
            using (var video = Open(MakeClip(2)))
            {
                Assert.Equal(2, video.Duration);
                // For this clip the texture size is expected to equal the video size, with Tu at
                // 1f.
                Assert.Equal((64, 48, 64, 48, 1f), (video.VideoWidth, video.VideoHeight, video.TextureWidth, video.TextureHeight, video.Tu));
                Assert.Equal(Video.RenderModeType.SampleGrabber_Buffer, video.RenderMode);
            }
        }

        [Fact]
        public void PlayPauseStopAndFinished()
        {
            using (var video = Open(MakeClip(1)))
            {
                Assert.Equal(1, video.Play());
                Assert.True(video.IsPlaying);
                video.Pause();
                Assert.Equal((int)Video.PlayState.Paused, video.State);
                Assert.False(video.IsPlaying);
                video.Resume();
                video.Stop();
                Assert.Equal(0, video.Position);
                video.Play();
                // A 1-second clip should reach Finished well inside the 5-second wait; the handler
                // in Open sets the event.
                Assert.True(finished.Wait(5000));
                Assert.Equal((int)Video.PlayState.Finished, video.State);
                // After finishing, Position reports the clip's full length of 1 rather than going
                // back to 0.
                Assert.Equal(1, video.Position);
                // Resume and Stop each add a state, giving six entries in order; the lock matches
                // the one the handler takes.
                lock (states)
                    Assert.Equal("Playing Paused Playing Stopped Playing Finished", string.Join(" ", states));
            }
        }

        [Fact]
        public void LoopingRestartsInsteadOfFinishing()
        {
            using (var video = Open(MakeClip(1)))
            {
                video.IsLoop = true;
                Assert.True(video.IsLoop);
                video.Play();
                // 1.6 seconds is longer than the 1-second clip, so a non-looping video would have
                // finished by then; looping must leave the event unset and the video still
                // playing.
                Assert.False(finished.Wait(1600));
                Assert.True(video.IsPlaying);
            }
        }

        [Fact]
        public void DrawsTheFrameIntoADeviceContext()
        {
            using (var video = Open(MakeClip(1)))
            using (var bitmap = new Bitmap(64, 48))
            {
                using (var graphics = Graphics.FromImage(bitmap))
                {
                    IntPtr dc = graphics.GetHdc();
                    Assert.Equal(1, video.BufferToDC(dc));
                    graphics.ReleaseHdc(dc);
                }
                // A new Bitmap starts as transparent black, so channels summing above 200 at (10,
                // 24) show that BufferToDC painted the frame.
                Color pixel = bitmap.GetPixel(10, 24);
                Assert.True(pixel.R + pixel.G + pixel.B > 200, pixel.ToString());
            }
        }

        [Fact]
        public void MissingFileAnswersNothing()
        {
            using (var video = Open(Path.Combine(dir, "missing.avi")))
            {
                // A path that cannot be opened gives 0 from Play and BufferToDC, zeros for
                // duration and size, and raises no state events at all.
                Assert.Equal(0, video.Play());
                Assert.Equal((0d, 0, 0), (video.Duration, video.VideoWidth, video.VideoHeight));
                Assert.False(video.IsPlaying);
                Assert.Equal(0, video.BufferToDC(IntPtr.Zero));
                Assert.Empty(states);
            }
        }
    }
}
