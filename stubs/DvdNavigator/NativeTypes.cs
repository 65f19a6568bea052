// Stand-in for the Windows, DirectShow and Direct3D 9 types the native DVD player of Dorsarix.DVD
// uses. They can't be had here; the handles stay opaque because nothing here looks inside them.

/// <summary>One playback position as hours, minutes, seconds and frames (one byte each).</summary>
public struct tagDVD_HMSF_TIMECODE
{
    public byte bHours;
    public byte bMinutes;
    public byte bSeconds;
    public byte bFrames;
}

/// <summary>The navigator's error codes; DVD.Dvd_Error has the same values.</summary>
public enum _tagDVD_ERROR
{
    DVD_ERROR_Unexpected = 1,
    DVD_ERROR_CopyProtectFail = 2,
    DVD_ERROR_InvalidDVD1_0Disc = 3,
    DVD_ERROR_InvalidDiscRegion = 4,
    DVD_ERROR_LowParentalLevel = 5,
    DVD_ERROR_MacrovisionFail = 6,
    DVD_ERROR_IncompatibleSystemAndDecoderRegions = 7,
    DVD_ERROR_IncompatibleDiscAndDecoderRegions = 8
}

public struct IDirect3DDevice9 { }

public struct IDirect3DTexture9 { }

public struct HMONITOR__ { }

public struct HINSTANCE__ { }

public struct HWND__ { }
