/*
 * Tests the queued Image loader: PNG, JPEG and BMP files are decoded into 32-bit BGRA buffers and
 * a callback reports width, height, stride and one pixel per image id. Missing files raise no
 * callback, and KillAll drops loads queued before Init. Each test has its own temporary folder;
 * Dispose shuts the loader down before deleting it.
 */
using System;
using System.Collections.Concurrent;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using Xunit;

namespace Dorsarix.Tests
{
    public class ImageTests : IDisposable
    {
        readonly string dir = Path.Combine(Path.GetTempPath(), "dorsarix-image-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Keyed by image id, as callbacks may come from other threads; holds width, height, stride
        /// and the pixel at (5, 10).
        /// </summary>
        readonly ConcurrentDictionary<long, (int w, int h, int s, int px)> loaded = new ConcurrentDictionary<long, (int, int, int, int)>();

        public ImageTests() => Directory.CreateDirectory(dir);

        public void Dispose()
        {
            Image.Shutdown();
            Directory.Delete(dir, true);
        }

        string MakeImage(string name, ImageFormat format)
        {
            string path = Path.Combine(dir, name);
            // 37 pixels at 4 bytes give a stride of 148, the value the loads must report.
            using (var b = new Bitmap(37, 21))
            {
                for (int y = 0; y < 21; y++)
                    for (int x = 0; x < 37; x++)
                        b.SetPixel(x, y, Color.FromArgb(255, 30 + x, 120, 100 + y * 5));
                b.Save(path, format);
            }
            return path;
        }

        Image Load(long id, string path) =>
            new Image(id, path, (i, p, w, h, s) => loaded[i] = (w, h, s, Marshal.ReadInt32(p, 10 * s + 5 * 4)));

        [Fact]
        public void LoadsPngJpegAndBmpIntoBgraBuffers()
        {
            string[] files = { MakeImage("a.png", ImageFormat.Png), MakeImage("b.jpg", ImageFormat.Jpeg), MakeImage("c.bmp", ImageFormat.Bmp) };
            Image.Init(2);
            var images = new Image[3];
            for (int i = 0; i < 3; i++)
                images[i] = Load(i, files[i]);
            Image.WaitAll();
            for (int i = 0; i < 3; i++)
            {
                using (var b = new Bitmap(files[i]))
                    Assert.Equal((37, 21, 148, b.GetPixel(5, 10).ToArgb()), loaded[i]);
                // The size reaches only the callback; Width is expected to stay 0.
                Assert.Equal(0, images[i].Width);
                images[i].Dispose();
            }
        }

        [Fact]
        public void MissingFileRaisesNoEvent()
        {
            Image.Init(1);
            var image = Load(7, Path.Combine(dir, "missing.png"));
            Image.WaitAll();
            Assert.Empty(loaded);
            Assert.False(image.IsLoaded);
            image.Dispose();
            Assert.True(image.IsDisposed);
        }

        [Fact]
        public void KillAllEndsQueuedLoadsWithoutLoading()
        {
            string path = MakeImage("a.png", ImageFormat.Png);
            var first = Load(1, path);
            var second = Load(2, path);
            // Both loads are queued before Init; KillAll must end them, so after Init there is
            // nothing to load.
            Image.KillAll();
            Image.Init(1);
            Image.WaitAll();
            Assert.Empty(loaded);
            first.Dispose();
            second.Dispose();
        }
    }
}
