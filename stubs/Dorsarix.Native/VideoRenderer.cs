// Stand-in for the native video player behind 005_Dorsarix's Video (CVideo: a DirectShow graph
// with a VMR9/sample-grabber renderer, Direct3D 9 and a player window on a pool thread). It shows
// no picture and plays no sound: duration and size come from Debian's ffprobe, the position from
// a clock times the rate, a frame for BufferToDC from ffmpeg. The player window is a number in a
// table; SendMessageW hands the window's messages 2024-2039 to its player.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;

/// <summary>
/// The player's block. Module1 reads it at fixed offsets through 32-bit int pointers, so it is
/// mapped below 2 GB: 1648 window, 1664 open, 1668 closing, 1756/1760 video size, 1768/1772
/// texture size, 1788/1792 texture u/v.
/// </summary>
internal struct CVideo { }

internal partial class Module1
{
    sealed class VideoPlayer
    {
        internal string fileName;
        internal double duration, basePosition;
        internal int width, height, state = 1, rate = 1, volume, mute, loop;
        internal readonly Stopwatch clock = new Stopwatch();
        internal IntPtr onPlayStateChange, onThreadEnded;

        internal double Position => Math.Min(duration, basePosition + (state == 0 ? clock.Elapsed.TotalSeconds * rate : 0));

        internal unsafe void SetState(int newState)
        {
            state = newState;
            if (onPlayStateChange != IntPtr.Zero)
                ((delegate* unmanaged[Cdecl]<int, void>)onPlayStateChange)(newState);
        }

        void MoveTo(double position)
        {
            basePosition = Math.Max(0, Math.Min(duration, position));
            clock.Restart();
        }

        internal int Message(uint msg, int lParam)
        {
            switch (msg)
            {
                case 2024: MoveTo(state == 3 ? 0 : Position); SetState(0); return 1;
                case 2025: MoveTo(Position); SetState(2); return 1;
                case 2026: MoveTo(0); SetState(1); return 1;
                case 2027: MoveTo(0); return 1;
                case 2028: if (state == 2) { MoveTo(Position); SetState(0); } return 1;
                case 2029: MoveTo(lParam); return 1;
                case 2030: return (int)duration;
                case 2031: return (int)Position;
                case 2032: return rate;
                case 2033: MoveTo(Position); rate = lParam; return 1;
                case 2034: return volume;
                case 2035: volume = lParam; return 1;
                case 2036: return mute;
                case 2037: mute = lParam; return 1;
                case 2038: return state;
                case 2039: return state == 0 ? 1 : 0;
            }
            return 0;
        }

        /// <summary>Called by the player's thread: ends or restarts the clip at its end.</summary>
        internal void Tick()
        {
            if (state != 0 || Position < duration)
                return;
            if (loop != 0)
                MoveTo(0);
            else
            {
                MoveTo(duration);
                SetState(3);
            }
        }
    }

    static readonly Dictionary<int, VideoPlayer> videoWindows = new Dictionary<int, VideoPlayer>();
    static int lastVideoWindow = 0x2000;
    static long nextBlockHint = 0x20000000;

    [DllImport("libc")]
    static extern IntPtr mmap(IntPtr address, UIntPtr length, int protection, int flags, int fd, IntPtr offset);

    [DllImport("libc")]
    static extern int munmap(IntPtr address, UIntPtr length);

    /// <summary>A zeroed 4 KB block below 2 GB (read/write, private, anonymous), on x86-64 and Arm.</summary>
    static unsafe byte* AllocateLowBlock()
    {
        lock (videoWindows)
            for (; nextBlockHint < 0x7FF00000; nextBlockHint += 0x1000)
            {
                IntPtr block = mmap((IntPtr)nextBlockHint, (UIntPtr)4096, 3, 0x22, -1, IntPtr.Zero);
                if ((long)block > 0 && (long)block < 0x7FF00000)
                {
                    nextBlockHint = (long)block + 0x1000;
                    return (byte*)block;
                }
                if ((long)block != -1)
                    munmap(block, (UIntPtr)4096);
            }
        throw new OutOfMemoryException("no address below 2 GB for the video block");
    }

    static unsafe VideoPlayer PlayerOf(CVideo* h)
    {
        lock (videoWindows)
            return h != null && videoWindows.TryGetValue(*(int*)((byte*)h + 1648), out VideoPlayer player) ? player : null;
    }

    static string Run(string program, string arguments, Stream output)
    {
        var start = new ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
        using (Process process = Process.Start(start))
        {
            process.StandardError.ReadToEndAsync();
            string text = null;
            if (output != null)
                process.StandardOutput.BaseStream.CopyTo(output);
            else
                text = process.StandardOutput.ReadToEnd();
            process.WaitForExit();
            return process.ExitCode == 0 ? text ?? "" : null;
        }
    }

    /// <summary>Creates the player for a file. An unreadable file leaves the player closed: every message answers 0.</summary>
    internal static unsafe CVideo* CreateVideo(long id, string fileName)
    {
        byte* h = AllocateLowBlock();
        string probe = File.Exists(fileName) ? Run("ffprobe", "-v error -select_streams v:0 -show_entries stream=width,height:format=duration -of default=noprint_wrappers=1 \"" + fileName + "\"", null) : null;
        if (probe == null)
            return (CVideo*)h;
        var player = new VideoPlayer { fileName = fileName };
        foreach (string line in probe.Split('\n'))
        {
            string[] pair = line.Trim().Split('=');
            if (pair.Length != 2 || !double.TryParse(pair[1], NumberStyles.Float, CultureInfo.InvariantCulture, out double value))
                continue;
            if (pair[0] == "width") player.width = (int)value;
            else if (pair[0] == "height") player.height = (int)value;
            else if (pair[0] == "duration") player.duration = value;
        }
        lock (videoWindows)
            videoWindows[*(int*)(h + 1648) = ++lastVideoWindow] = player;
        *(int*)(h + 1756) = *(int*)(h + 1768) = player.width;
        *(int*)(h + 1760) = *(int*)(h + 1772) = player.height;
        *(float*)(h + 1788) = *(float*)(h + 1792) = 1f;
        *(int*)(h + 1664) = 1;
        return (CVideo*)h;
    }

    /// <summary>Starts the player's thread on the pool; it runs until the node is posted or the pool quits.</summary>
    internal static unsafe ThreadNode* StartVideo(CVideo* h) => QueueThreadNode(job =>
    {
        VideoPlayer player = PlayerOf(h);
        while (!job.Quit)
        {
            if (player != null)
                lock (player)
                    player.Tick();
            System.Threading.Thread.Sleep(20);
        }
        *(int*)((byte*)h + 1668) = 1;
        lock (videoWindows)
            videoWindows.Remove(*(int*)((byte*)h + 1648));
        EndJob(job, () =>
        {
            if (player != null && player.onThreadEnded != IntPtr.Zero)
                ((delegate* unmanaged[Cdecl]<void>)player.onThreadEnded)();
        });
    });

    /// <summary>
    /// Only windows kept in videoWindows get an answer, and any other handle gives 0. wParam is
    /// ignored and the player's Message gets only Msg and lParam. This differs from the Win32
    /// SendMessageW, which hands both parameters to the window's procedure and returns the LRESULT
    /// that procedure gives.
    /// </summary>
    internal static unsafe int SendMessageW(HWND__* hWnd, uint Msg, uint wParam, int lParam)
    {
        VideoPlayer player;
        lock (videoWindows)
            videoWindows.TryGetValue((int)(long)hWnd, out player);
        if (player == null)
            return 0;
        lock (player)
            return player.Message(Msg, lParam);
    }

    internal static int MulDiv(int number, int numerator, int denominator)
    {
        if (denominator == 0)
            return -1;
        long result = (long)Math.Round((double)number * numerator / denominator, MidpointRounding.AwayFromZero);
        return result > int.MaxValue || result < int.MinValue ? -1 : (int)result;
    }

    internal static unsafe void SetVideoCallback(CVideo* h, void* callback)
    {
        VideoPlayer player = PlayerOf(h);
        if (player != null)
            player.onPlayStateChange = (IntPtr)callback;
    }

    internal static unsafe void SetVideoThreadEndedCallback(CVideo* h, void* callback)
    {
        VideoPlayer player = PlayerOf(h);
        if (player != null)
            player.onThreadEnded = (IntPtr)callback;
    }

    /// <summary>No Direct3D here: no texture or display is ever reported.</summary>
    internal static unsafe void SetVideoValueChangeCallback(CVideo* h, void* callback) { }

    internal static unsafe void SetVideoDisplayChangeCallback(CVideo* h, void* callback) { }

    internal static unsafe int VideoResourceLoad(CVideo* h, IDirect3DDevice9* device) => unchecked((int)0x80004001);

    internal static unsafe void VideoResourceUnload(CVideo* h) { }

    internal static unsafe int GetVideoLoop(CVideo* h) => PlayerOf(h)?.loop ?? 0;

    internal static unsafe void SetVideoLoop(CVideo* h, int loop)
    {
        VideoPlayer player = PlayerOf(h);
        if (player != null)
            player.loop = loop;
    }

    /// <summary>The frames come as a buffer: SampleGrabber_Buffer.</summary>
    internal static unsafe int GetVideoRenderMode(CVideo* h) => 1;

    /// <summary>Draws the frame at the current position, letter-boxed into the device context.</summary>
    internal static unsafe int VideoBufferToDC(CVideo* h, HDC__* hdc)
    {
        VideoPlayer player = PlayerOf(h);
        if (player == null)
            return 0;
        double position;
        lock (player)
            position = Math.Min(player.Position, Math.Max(0, player.duration - 0.1));
        var frame = new MemoryStream();
        string seek = position.ToString("0.000", CultureInfo.InvariantCulture);
        if (Run("ffmpeg", "-v error -ss " + seek + " -i \"" + player.fileName + "\" -frames:v 1 -f rawvideo -pix_fmt bgra -", frame) == null || frame.Length < player.width * player.height * 4)
            return 0;
        fixed (byte* pixels = frame.GetBuffer())
        using (var bitmap = new Bitmap(player.width, player.height, player.width * 4, PixelFormat.Format32bppRgb, (IntPtr)pixels))
        using (Graphics graphics = Graphics.FromHdc((IntPtr)hdc))
        {
            RectangleF bounds = graphics.VisibleClipBounds;
            tagSIZE aspect = new tagSIZE { cx = player.width, cy = player.height };
            tagRECT dest = new tagRECT { left = (int)bounds.Left, top = (int)bounds.Top, right = (int)bounds.Right, bottom = (int)bounds.Bottom };
            tagRECT result;
            if (LetterBoxRect(&aspect, &dest, &result) != 0)
                return 0;
            graphics.DrawImage(bitmap, result.left, result.top, result.right - result.left, result.bottom - result.top);
        }
        return 1;
    }
}
