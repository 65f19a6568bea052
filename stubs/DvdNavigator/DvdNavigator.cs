// Stand-in for the native DVD player object (CDVD) behind Dorsarix.DVD: the DirectShow DVD graph,
// its decoders, the renderer and the drive can't be had here. It reads the title and chapter table
// of a real VIDEO_TS folder, keeps title, chapter and state in the native block where DVD.cs reads
// them, and raises the time event through the callback DVD hands it while playing. It plays no
// picture and finds no decoders.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Threading;

/// <summary>The native player's 728-byte block; only its fields at 16, 20, 72 and 640 are used.</summary>
public struct CDVD { }

public enum GRAPH_STATE
{
    Uninitialized,
    Stopped,
    Paused,
    Playing
}

internal sealed unsafe class DvdNavigator
{
    private const int TimeCallback = 2;

    private static readonly Dictionary<IntPtr, DvdNavigator> s_players = new Dictionary<IntPtr, DvdNavigator>();

    /// <summary>There are no DirectShow video or subpicture decoders on this machine.</summary>
    public static readonly string[] VideoSPDecoders = new string[0];

    private readonly byte* m_block;

    private readonly Timer m_timer;

    private bool m_closed;

    private string m_folder;

    private int[] m_chapters = new int[0];

    private int[] m_titleSets = new int[0];

    private bool m_hasTitleMenu;

    private int m_seconds;

    private uint m_parentalLevel;

    private int[] m_bookmark;

    /// <summary>The event callbacks in DVD's order: inserted, ejected, time, over button, error, texture, display.</summary>
    public IntPtr[] Callbacks = new IntPtr[7];

    private DvdNavigator(CDVD* block)
    {
        m_block = (byte*)block;
        m_timer = new Timer(Tick, null, 1000, 1000);
    }

    private int Chapter { get => *(int*)(m_block + 16); set => *(int*)(m_block + 16) = value; }

    private int Title { get => *(int*)(m_block + 20); set => *(int*)(m_block + 20) = value; }

    private GRAPH_STATE State { get => *(GRAPH_STATE*)(m_block + 640); set => *(GRAPH_STATE*)(m_block + 640) = value; }

    private bool Loaded => m_folder != null;

    public static void Create(CDVD* block)
    {
        lock (s_players) s_players[(IntPtr)block] = new DvdNavigator(block);
    }

    public static DvdNavigator Of(CDVD* block)
    {
        lock (s_players) return s_players[(IntPtr)block];
    }

    /// <summary>Stops the timer and forgets the block; no callback runs after this returns.</summary>
    public void Close()
    {
        lock (s_players) s_players.Remove((IntPtr)m_block);
        lock (this)
        {
            m_closed = true;
            m_timer.Dispose();
        }
    }

    /// <summary>Reads the title table of folder\VIDEO_TS.IFO; a folder without one leaves the player as it was.</summary>
    public bool SetDirectory(string folder)
    {
        string ifo = Path.Combine(folder, "VIDEO_TS.IFO");
        if (!File.Exists(ifo)) return false;
        byte[] vmg = File.ReadAllBytes(ifo);
        if (Encoding.ASCII.GetString(vmg, 0, 12) != "DVDVIDEO-VMG") return false;
        int table = BigEndian(vmg, 0xC4, 4) * 2048;
        int titles = BigEndian(vmg, table, 2);
        m_chapters = new int[titles];
        m_titleSets = new int[titles];
        for (int i = 0; i < titles; i++)
        {
            m_chapters[i] = BigEndian(vmg, table + 8 + 12 * i + 2, 2);
            m_titleSets[i] = vmg[table + 8 + 12 * i + 6];
        }
        m_hasTitleMenu = BigEndian(vmg, 0xC8, 4) != 0;
        m_folder = folder;
        GoTo(0, 0, GRAPH_STATE.Stopped);
        return true;
    }

    public int Play()
    {
        if (!Loaded || m_chapters.Length == 0) return 0;
        if (Title == 0) GoTo(1, 1, GRAPH_STATE.Playing);
        State = GRAPH_STATE.Playing;
        return 1;
    }

    public bool Pause()
    {
        if (State != GRAPH_STATE.Playing && State != GRAPH_STATE.Paused) return false;
        State = GRAPH_STATE.Paused;
        return true;
    }

    public bool Stop()
    {
        if (!Loaded) return false;
        GoTo(0, 0, GRAPH_STATE.Stopped);
        return true;
    }

    public bool FrameStep() => State == GRAPH_STATE.Paused;

    /// <summary>Fast forward and rewind: the stand-in has no picture to scan, so playback goes on.</summary>
    public bool Scan()
    {
        if (Title == 0) return false;
        State = GRAPH_STATE.Playing;
        return true;
    }

    public bool NextChapter() => Title > 0 && PlayChapterInTitle((uint)Title, (uint)Chapter + 1);

    public bool PrevChapter() => Title > 0 && Chapter > 1 && PlayChapterInTitle((uint)Title, (uint)Chapter - 1);

    public bool PlayChapter(uint chapter) => Title > 0 && PlayChapterInTitle((uint)Title, chapter);

    public bool PlayChapterInTitle(uint title, uint chapter)
    {
        if (title < 1 || title > m_chapters.Length || chapter < 1 || chapter > m_chapters[title - 1]) return false;
        if (title != Title) m_seconds = 0;
        GoTo((int)title, (int)chapter, GRAPH_STATE.Playing);
        return true;
    }

    public bool PlayTime(tagDVD_HMSF_TIMECODE time)
    {
        if (Title == 0) return false;
        m_seconds = time.bHours * 3600 + time.bMinutes * 60 + time.bSeconds;
        State = GRAPH_STATE.Playing;
        return true;
    }

    /// <summary>The title menu lives in VIDEO_TS.IFO (VMGM), the root menu in the title set's IFO (VTSM).</summary>
    public bool Menu(bool root)
    {
        if (!Loaded || m_chapters.Length == 0) return false;
        bool exists = m_hasTitleMenu;
        if (root)
        {
            int titleSet = m_titleSets[Math.Max(Title, 1) - 1];
            byte[] vts = File.ReadAllBytes(Path.Combine(m_folder, $"VTS_{titleSet:00}_0.IFO"));
            exists = BigEndian(vts, 0xD0, 4) != 0;
        }
        if (exists) GoTo(0, 0, GRAPH_STATE.Playing);
        return exists;
    }

    public bool HasDisc() => Loaded;

    public bool SetParentalLevel(uint level)
    {
        if (!Loaded) return false;
        m_parentalLevel = level;
        return true;
    }

    public uint GetParentalLevel() => m_parentalLevel;

    public bool SaveBookmark()
    {
        if (Title == 0) return false;
        m_bookmark = new[] { Title, Chapter, m_seconds };
        return true;
    }

    public bool RestoreBookmark()
    {
        if (m_bookmark == null || !Loaded) return false;
        GoTo(m_bookmark[0], m_bookmark[1], GRAPH_STATE.Playing);
        m_seconds = m_bookmark[2];
        return true;
    }

    private void GoTo(int title, int chapter, GRAPH_STATE state)
    {
        if (title == 0) m_seconds = 0;
        Title = title;
        Chapter = chapter;
        State = state;
    }

    /// <summary>Once a second while playing: the title time moves on and goes to DVD's time callback.</summary>
    private void Tick(object unused)
    {
        lock (this)
        {
            if (m_closed || State != GRAPH_STATE.Playing || Callbacks[TimeCallback] == IntPtr.Zero) return;
            int seconds = ++m_seconds;
            tagDVD_HMSF_TIMECODE time = new tagDVD_HMSF_TIMECODE
            {
                bHours = (byte)(seconds / 3600),
                bMinutes = (byte)(seconds / 60 % 60),
                bSeconds = (byte)(seconds % 60)
            };
            ((delegate* unmanaged[Cdecl]<tagDVD_HMSF_TIMECODE*, void>)Callbacks[TimeCallback])(&time);
        }
    }

    private static int BigEndian(byte[] data, int offset, int length)
    {
        int value = 0;
        for (int i = 0; i < length; i++) value = value << 8 | data[offset + i];
        return value;
    }
}
