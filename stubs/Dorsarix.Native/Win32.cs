// Stand-in declarations for Win32/COM structures (windows.h, objbase.h) that the native halves of
// the Dorsarix libraries name. Opaque unless the code reads their fields.
internal struct _RTL_CRITICAL_SECTION { }
internal struct _SECURITY_ATTRIBUTES { }
internal struct _EXCEPTION_POINTERS { }
internal struct tagVARIANT { }
internal struct IUnknown { }
internal struct tagRECT { internal int left, top, right, bottom; }
internal struct tagSIZE { internal int cx, cy; }
internal struct tagMSG { }
internal struct HWND__ { }
internal struct HDC__ { }
internal struct HKEY__ { }
public struct HMONITOR__ { }
