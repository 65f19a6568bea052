/*
 * Checks that madVR delivers its device, background-clear and OSD callbacks to handlers the caller
 * attaches, and that Shutdown stops further frames. Handlers record into lists under locks and
 * release wait events, and 5-second timeouts bound each wait.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using Xunit;

namespace PrivaRo.Tests
{
    public class madVRTests
    {
        [Fact]
        public unsafe void TheRenderersCallbacksReachTheCaller()
        {
            var devices = new List<IntPtr>();
            var cleared = new List<string>();
            var osd = new List<(string name, long frameStart, Rect full, Rect active)>();
            var twoFrames = new ManualResetEventSlim();
            var madVR = new madVR();
            madVR.OnSetDevice += device => { lock (devices) devices.Add(device); };
            madVR.OnClearBackground += (name, frameStart, full, active) => { lock (cleared) cleared.Add(name + " " + frameStart); };
            madVR.OnRenderOsd += (name, frameStart, full, active) =>
            {
                lock (osd) osd.Add((name, frameStart, full, active));
                // Fires once two OSD frames have arrived, enough to compare one frame's start with
                // the next.
                if (osd.Count >= 2) twoFrames.Set();
            };
            madVR.SetDevice(null);

            Assert.True(twoFrames.Wait(5000));
            madVR.Shutdown();
            madVR.Dispose();

            // The stand-in hands on its device with its first frame, unless that came before the handlers.
            Assert.Contains(IntPtr.Zero, devices);
            // A first frame starting at 0 must come with a non-zero device having been delivered;
            // a later first frame must come with none.
            Assert.Equal(osd[0].frameStart == 0, devices.Exists(device => device != IntPtr.Zero));
            Assert.Equal(0, osd[0].frameStart % 400000);
            // Consecutive OSD frames are 400000 apart and named madVR; the second frame's
            // background is also cleared with that same start.
            Assert.Equal(("madVR", osd[0].frameStart + 400000), (osd[1].name, osd[1].frameStart));
            Assert.Contains("madVR " + osd[1].frameStart, cleared);
            Assert.Equal(new Rect { Right = 1280, Bottom = 720 }, osd[1].full);
            Assert.Equal(new Rect { Left = 160, Right = 1120, Bottom = 720 }, osd[1].active);
        }

        [Fact]
        public void ShutdownStopsTheFramesAndDisposeRunsCleanly()
        {
            var madVR = new madVR();
            int frames = 0;
            var presenting = new ManualResetEventSlim();
            madVR.OnRenderOsd += (name, frameStart, full, active) => { Interlocked.Increment(ref frames); presenting.Set(); };
            Assert.True(presenting.Wait(5000));
            madVR.Shutdown();
            // Frames counted at Shutdown must still match after 100 ms, and the second Dispose
            // must not throw.
            int framesAtShutdown = frames;
            Thread.Sleep(100);
            madVR.Dispose();
            madVR.Dispose();

            Assert.Equal(framesAtShutdown, frames);
        }
    }
}
