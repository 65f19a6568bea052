internal partial class Module1 {
    /// <summary>
    /// FixedAddressValueType keeps each of these static fields at one address for as long as the
    /// field exists. Native code that was given a field's address therefore keeps reading and
    /// writing the same storage. Several of these values are put back to their starting values by
    /// the Reset methods further down.
    /// </summary>
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static CrtImplementationDetails.Progress.State vtablesInitState;
    /// <summary>
    /// ResetIsDefaultDomain clears this flag.
    /// </summary>
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static bool isDefaultDomain;
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static CrtImplementationDetails.Progress.State perAppDomainInitState;
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static CrtImplementationDetails.Progress.State nativeInitState;
    /// <summary>
    /// The first DomainUnload call that sees moduleInitialized non-zero sets this to 1 through
    /// Interlocked.Exchange. The unload work therefore runs at most once, until ResetUninitialized
    /// puts the value back to 0.
    /// </summary>
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static int moduleUninitialized;
    /// <summary>
    /// DomainUnload does nothing while this is 0, and ResetInitialized returns it to 0.
    /// </summary>
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static int moduleInitialized;
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static CrtImplementationDetails.Progress.State perProcessInitState;
    /// <summary>
    /// _initatexit_app_domain sets this to 32, the number of 8-byte entries that fit in its
    /// 256-byte block.
    /// </summary>
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static ulong __exit_list_size_app_domain;
    /// <summary>
    /// Holds the start of the per-domain exit list in the encoded form produced by _encode_pointer,
    /// not as a raw address. It must go through _decode_pointer before it is dereferenced.
    /// </summary>
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static unsafe delegate*<void>* __onexitbegin_app_domain;
    /// <summary>
    /// Starts equal to __onexitbegin_app_domain, with both values encoded, which marks the list as
    /// empty.
    /// </summary>
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static unsafe delegate*<void>* __onexitend_app_domain;
    /// <summary>
    /// Counts AddLockRef calls not yet matched by RemoveLockRef or ReleaseLockRef. AddLockRef
    /// resets it to 0 whenever it has to create a new lock object. DestroyLockObject runs when a
    /// decrement brings it to 0.
    /// </summary>
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static int lockRefCount;
    /// <summary>
    /// Null means no GCHandle is stored, and GetLockHandle then returns null instead of converting
    /// a zero pointer. SetLockObject and AddLockRef both clear it before a new lock object is
    /// stored.
    /// </summary>
    [System.Runtime.CompilerServices.FixedAddressValueType]
    internal static unsafe void* lockHandle;

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* _getFiberPtrId();

    /// <summary>
    /// Each DllImport declaration here uses the Cdecl convention with SetLastError.
    /// Marshal.GetLastWin32Error read right after one of these calls reports the error that call
    /// left behind.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "_amsg_exit", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern void _amsg_exit(int p0);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern void __security_init_cookie();

    [System.Runtime.InteropServices.DllImport("kernel32", EntryPoint = "Sleep", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern void Sleep(uint p0);

    /// <summary>
    /// This declaration and the next one bind the same ThrowModuleLoadException export, with and
    /// without an inner exception. Initialize uses this two-argument form with a null second
    /// argument when the caught object is not a System.Exception.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcm90", EntryPoint = "ThrowModuleLoadException", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern void ThrowModuleLoadException(string p0, System.Exception p1);

    [System.Runtime.InteropServices.DllImport("msvcm90", EntryPoint = "ThrowModuleLoadException", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern void ThrowModuleLoadException(string p0);

    [System.Runtime.InteropServices.DllImport("msvcm90", EntryPoint = "NativeRoutine", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern void NativeRoutine();

    /// <summary>
    /// Receives the original load failure and the failure raised during Cleanup. Cleanup passes
    /// null as the second argument when the cleanup threw something that is not a System.Exception.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcm90", EntryPoint = "ThrowNestedModuleLoadException", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern void ThrowNestedModuleLoadException(System.Exception p0, System.Exception p1);

    /// <summary>
    /// InitializeUninitializer hands DomainUnload to this call, wrapped in an EventHandler.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcm90", EntryPoint = "RegisterModuleUninitializer", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern void RegisterModuleUninitializer(System.EventHandler p0);

    /// <summary>
    /// UninitializeDefaultDomain calls this only while initializedNativeFromCctor is set, and
    /// clears that flag right afterwards, so it runs once per native start.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "_cexit", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern void _cexit();

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "terminate", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern void terminate();

    /// <summary>
    /// _encode_pointer and _decode_pointer form a pair. The exit-list pointers built in
    /// _initatexit_m and _initatexit_app_domain are stored encoded and can only be used after
    /// decoding.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "_encode_pointer", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* _encode_pointer(void* p0);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "_decode_pointer", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* _decode_pointer(void* p0);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "_encoded_null", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* _encoded_null();

    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "LocaleFacetCopy", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe std.locale.facet* LocaleFacetCopy(std.locale.facet* p0);

    /// <summary>
    /// This declaration and the later overload taking sbyte* bind the same StringConstruct export.
    /// The overload is chosen by whether the source is another std.String or a C string.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "StringConstruct", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe std.String* StringConstruct(std.String* p0, std.String* p1);

    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "StringDestroy", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void StringDestroy(std.String* p0);

    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "StringCStr", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe sbyte* StringCStr(std.String* p0);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "new", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* @new(ulong p0);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "delete", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void delete(void* p0);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "DeleteArray", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void DeleteArray(void* p0);

    /// <summary>
    /// _Fac_tidy_m takes and releases the native lock through this pair with the same argument, 0.
    /// Each lock has to be matched by one unlock with that argument.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "LockitLock", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern void LockitLock(int p0);

    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "LockitUnlock", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern void LockitUnlock(int p0);

    /// <summary>
    /// Three declarations share the ExceptionConstruct export: copying another exception, default
    /// construction, and construction from a pointer to a C-string pointer.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "ExceptionConstruct", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe std.exception* ExceptionConstruct(std.exception* p0, std.exception* p1);

    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "ExceptionDestroy", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void ExceptionDestroy(std.exception* p0);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "abort", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern void abort();

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "__FrameUnwindFilter", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int __FrameUnwindFilter(_EXCEPTION_POINTERS* p0);

    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "StringConstruct", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe std.String* StringConstruct(std.String* p0, sbyte* p1);

    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "ExceptionWhat", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe sbyte* ExceptionWhat(std.exception* p0);

    /// <summary>
    /// CopyPath wraps this with a fixed capacity of 260 wide characters. wcscpy_s returns 0 on
    /// success. A source that does not fit together with its terminator is treated as an error, not
    /// truncated.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "wcscpy_s", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int wcscpy_s(char* p0, ulong p1, char* p2);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "_CxxThrowException", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void _CxxThrowException(void* p0, _s__ThrowInfo* p1);

    [System.Runtime.InteropServices.DllImport("kernel32", EntryPoint = "CreateEventW", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* CreateEventW(_SECURITY_ATTRIBUTES* p0, int p1, int p2, char* p3);

    [System.Runtime.InteropServices.DllImport("kernel32", EntryPoint = "CloseHandle", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int CloseHandle(void* p0);

    /// <summary>
    /// PngFree and image_free release memory through this. Blocks they receive must come from
    /// malloc or realloc, never from new or GdipAlloc.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "free", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void free(void* p0);

    [System.Runtime.InteropServices.DllImport("kernel32", EntryPoint = "DeleteCriticalSection", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void DeleteCriticalSection(_RTL_CRITICAL_SECTION* p0);

    [System.Runtime.InteropServices.DllImport("kernel32", EntryPoint = "InitializeCriticalSection", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void InitializeCriticalSection(_RTL_CRITICAL_SECTION* p0);

    [System.Runtime.InteropServices.DllImport("kernel32", EntryPoint = "WaitForSingleObject", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe uint WaitForSingleObject(void* p0, uint p1);

    [System.Runtime.InteropServices.DllImport("kernel32", EntryPoint = "SetEvent", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int SetEvent(void* p0);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "__CxxUnregisterExceptionObject", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void __CxxUnregisterExceptionObject(void* p0, int p1);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "__CxxQueryExceptionSize", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern int __CxxQueryExceptionSize();

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "__CxxDetectRethrow", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int __CxxDetectRethrow(void* p0);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "__CxxRegisterExceptionObject", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int __CxxRegisterExceptionObject(void* p0, void* p1);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "__CxxExceptionFilter", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int __CxxExceptionFilter(void* p0, void* p1, int p2, void* p3);

    [System.Runtime.InteropServices.DllImport("gdiplus", EntryPoint = "GdipBitmapUnlockBits", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe Gdiplus.Status GdipBitmapUnlockBits(Gdiplus.GpBitmap* p0, Gdiplus.BitmapData* p1);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "memcpy", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* memcpy(void* p0, void* p1, ulong p2);

    /// <summary>
    /// PngMalloc forwards here. Under the C standard a request for 0 bytes may return null, and
    /// lodepng_load_file allows for that.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "malloc", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* malloc(ulong p0);

    [System.Runtime.InteropServices.DllImport("gdiplus", EntryPoint = "GdipBitmapLockBits", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe Gdiplus.Status GdipBitmapLockBits(Gdiplus.GpBitmap* p0, Gdiplus.Rect* p1, uint p2, int p3, Gdiplus.BitmapData* p4);

    [System.Runtime.InteropServices.DllImport("gdiplus", EntryPoint = "GdipGetImageHeight", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe Gdiplus.Status GdipGetImageHeight(Gdiplus.GpImage* p0, uint* p1);

    [System.Runtime.InteropServices.DllImport("gdiplus", EntryPoint = "GdipGetImageWidth", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe Gdiplus.Status GdipGetImageWidth(Gdiplus.GpImage* p0, uint* p1);

    [System.Runtime.InteropServices.DllImport("gdiplus", EntryPoint = "GdipCloneImage", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe Gdiplus.Status GdipCloneImage(Gdiplus.GpImage* p0, Gdiplus.GpImage** p1);

    /// <summary>
    /// GdiplusBaseNew takes memory from here. Only GdipFree, reached through GdiplusBaseDelete or
    /// GdiplusBaseDeleteArray, may release it.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("gdiplus", EntryPoint = "GdipAlloc", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* GdipAlloc(ulong p0);

    [System.Runtime.InteropServices.DllImport("gdiplus", EntryPoint = "GdipDisposeImage", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe Gdiplus.Status GdipDisposeImage(Gdiplus.GpImage* p0);

    [System.Runtime.InteropServices.DllImport("gdiplus", EntryPoint = "GdipFree", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void GdipFree(void* p0);

    [System.Runtime.InteropServices.DllImport("gdiplus", EntryPoint = "GdipCreateBitmapFromFileICM", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe Gdiplus.Status GdipCreateBitmapFromFileICM(char* p0, Gdiplus.GpBitmap** p1);

    [System.Runtime.InteropServices.DllImport("gdiplus", EntryPoint = "GdipCreateBitmapFromFile", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe Gdiplus.Status GdipCreateBitmapFromFile(char* p0, Gdiplus.GpBitmap** p1);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "wcscmp", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int wcscmp(char* p0, char* p1);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "_wsplitpath_s", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int _wsplitpath_s(char* p0, char* p1, ulong p2, char* p3, ulong p4, char* p5, ulong p6, char* p7, ulong p8);

    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "ExceptionConstruct", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe std.exception* ExceptionConstruct(std.exception* p0);

    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "ExceptionConstruct", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe std.exception* ExceptionConstruct(std.exception* p0, sbyte** p1);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "memset", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* memset(void* p0, int p1, ulong p2);

    [System.Runtime.InteropServices.DllImport("kernel32", EntryPoint = "LeaveCriticalSection", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void LeaveCriticalSection(_RTL_CRITICAL_SECTION* p0);

    [System.Runtime.InteropServices.DllImport("kernel32", EntryPoint = "EnterCriticalSection", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void EnterCriticalSection(_RTL_CRITICAL_SECTION* p0);

    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "WStringCStr", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe char* WStringCStr(std.WString* p0);

    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "WStringDestroy", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void WStringDestroy(std.WString* p0);

    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "WStringAssign", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe std.WString* WStringAssign(std.WString* p0, std.WString* p1);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "_invalid_parameter_noinfo", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern void _invalid_parameter_noinfo();

    /// <summary>
    /// ShutdownGdiplus calls this with gdiplusToken, the token that GdiplusStartup writes through
    /// its first argument.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("gdiplus", EntryPoint = "GdiplusShutdown", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern void GdiplusShutdown(ulong p0);

    [System.Runtime.InteropServices.DllImport("gdiplus", EntryPoint = "GdiplusStartup", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe Gdiplus.Status GdiplusStartup(ulong* p0, Gdiplus.GdiplusStartupInput* p1, Gdiplus.GdiplusStartupOutput* p2);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int jpegread(char* p0, int* p1, int* p2, int* p3, byte** p4);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe byte jpeg_finish_decompress(jpeg_decompress_struct* p0);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe uint jpeg_read_scanlines(jpeg_decompress_struct* p0, byte** p1, uint p2);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe byte jpeg_start_decompress(jpeg_decompress_struct* p0);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int jpeg_read_header(jpeg_decompress_struct* p0, byte p1);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void jpeg_stdio_src(jpeg_decompress_struct* p0, _iobuf* p1);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void jpeg_CreateDecompress(jpeg_decompress_struct* p0, int p1, ulong p2);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "fclose", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int fclose(_iobuf* p0);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void jpeg_destroy_decompress(jpeg_decompress_struct* p0);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe jpeg_error_mgr* jpeg_std_error(jpeg_error_mgr* p0);

    /// <summary>
    /// _wfopen_s returns 0 on success and writes the opened stream through its first argument. A
    /// non-zero result is the error code.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "_wfopen_s", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int _wfopen_s(_iobuf** p0, char* p1, char* p2);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "longjmp", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void longjmp(_SETJMP_FLOAT128* p0, int p1);

    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "CopyConstruct", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe std.eu* CopyConstruct(std.eu* p0, std.eu* p1);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "strcmp", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int strcmp(sbyte* p0, sbyte* p1);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "abs", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern int abs(int p0);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "fwrite", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe ulong fwrite(void* p0, ulong p1, ulong p2, _iobuf* p3);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "fread", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe ulong fread(void* p0, ulong p1, ulong p2, _iobuf* p3);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "ftell", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int ftell(_iobuf* p0);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "fseek", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int fseek(_iobuf* p0, int p1, int p2);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "fopen", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe _iobuf* fopen(sbyte* p0, sbyte* p1);

    /// <summary>
    /// PngRealloc forwards here. A failed realloc returns null and leaves the old block allocated,
    /// so the old pointer has to be kept until the result is checked.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "realloc", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* realloc(void* p0, ulong p1);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "strlen", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe ulong strlen(sbyte* p0);

    /// <summary>
    /// memmove_s returns 0 on success. It reports an error instead of copying when the count is
    /// larger than the destination size given in its second argument.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "memmove_s", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int memmove_s(void* p0, ulong p1, void* p2, ulong p3);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int image_read_png(_iobuf* p0, int* p1, int* p2, int* p3, byte** p4);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_write_end(png_struct_def* p0, png_info_def* p1);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_write_png(png_struct_def* p0, png_info_def* p1, int p2, void* p3);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_set_rows(png_struct_def* p0, png_info_def* p1, byte** p2);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_set_IHDR(png_struct_def* p0, png_info_def* p1, uint p2, uint p3, int p4, int p5, int p6, int p7, int p8);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_set_compression_level(png_struct_def* p0, int p1);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_destroy_write_struct(png_struct_def** p0, png_info_def** p1);

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "fflush", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int fflush(_iobuf* p0);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_read_end(png_struct_def* p0, png_info_def* p1);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_read_image(png_struct_def* p0, byte** p1);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* png_malloc(png_struct_def* p0, ulong p1);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_set_tRNS_to_alpha(png_struct_def* p0);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe uint png_get_valid(png_struct_def* p0, png_info_def* p1, uint p2);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_set_palette_to_rgb(png_struct_def* p0);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_set_gray_to_rgb(png_struct_def* p0);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_set_expand_gray_1_2_4_to_8(png_struct_def* p0);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_set_filler(png_struct_def* p0, uint p1, int p2);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_set_bgr(png_struct_def* p0);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_set_strip_16(png_struct_def* p0);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe uint png_get_IHDR(png_struct_def* p0, png_info_def* p1, uint* p2, uint* p3, int* p4, int* p5, int* p6, int* p7, int* p8);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_read_info(png_struct_def* p0, png_info_def* p1);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_set_sig_bytes(png_struct_def* p0, int p1);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_free(png_struct_def* p0, void* p1);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_destroy_read_struct(png_struct_def** p0, png_info_def** p1, png_info_def** p2);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe png_info_def* png_create_info_struct(png_struct_def* p0);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int png_sig_cmp(byte* p0, ulong p1, ulong p2);

    /// <summary>
    /// Returns the address of the calling thread's errno value.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "_errno", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int* _errno();

    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "feof", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int feof(_iobuf* p0);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void png_error(png_struct_def* p0, sbyte* p1);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* png_get_io_ptr(png_struct_def* p0);

    [System.Runtime.InteropServices.DllImport("kernel32", EntryPoint = "GetCurrentThreadId", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern uint GetCurrentThreadId();

    [System.Runtime.InteropServices.DllImport("user32", EntryPoint = "wvsprintfW", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int wvsprintfW(char* p0, char* p1, sbyte* p2);

    /// <summary>
    /// AppendText wraps this with a capacity of 1024 wide characters. The existing text, the
    /// appended text and the terminator must fit together, or wcscat_s reports an error.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcrt", EntryPoint = "wcscat_s", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int wcscat_s(char* p0, ulong p1, char* p2);

    /// <summary>
    /// CopyBstr measures a BSTR with this byte length instead of scanning for a terminator.
    /// Embedded zero characters and odd byte counts are therefore copied as well.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("oleaut32", EntryPoint = "SysStringByteLen", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe uint SysStringByteLen(char* p0);

    [System.Runtime.InteropServices.DllImport("kernel32", EntryPoint = "lstrlenW", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int lstrlenW(char* p0);

    /// <summary>
    /// Allocates the given number of bytes plus a terminator and copies that many bytes from the
    /// source. A null source yields an uninitialized string of that length.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("oleaut32", EntryPoint = "SysAllocStringByteLen", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe char* SysAllocStringByteLen(sbyte* p0, uint p1);

    [System.Runtime.InteropServices.DllImport("kernel32", EntryPoint = "OutputDebugStringW", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void OutputDebugStringW(char* p0);

    /// <summary>
    /// CopyVariant returns the HRESULT from this call unchanged, which is 0 on success.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("oleaut32", EntryPoint = "VariantCopy", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int VariantCopy(tagVARIANT* p0, tagVARIANT* p1);

    [System.Runtime.InteropServices.DllImport("gdiplus", EntryPoint = "GdipCloneStringFormat", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe Gdiplus.Status GdipCloneStringFormat(Gdiplus.GpStringFormat* p0, Gdiplus.GpStringFormat** p1);

    [System.Runtime.InteropServices.DllImport("gdiplus", EntryPoint = "GdipClonePath", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe Gdiplus.Status GdipClonePath(Gdiplus.GpPath* p0, Gdiplus.GpPath** p1);

    /// <summary>
    /// Three overloads bind WStringConstruct: from a wide C string, as a copy of another WString,
    /// and as an empty string.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "WStringConstruct", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe std.WString* WStringConstruct(std.WString* p0, char* p1);

    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "WStringConstruct", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe std.WString* WStringConstruct(std.WString* p0, std.WString* p1);

    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "WStringConstruct", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe std.WString* WStringConstruct(std.WString* p0);

    /// <summary>
    /// SwapValues for std.WString goes through this export.
    /// </summary>
    [System.Runtime.InteropServices.DllImport("msvcp90", EntryPoint = "WStringSwap", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void WStringSwap(std.WString* p0, std.WString* p1);

    [System.Runtime.InteropServices.DllImport("kernel32", EntryPoint = "ResetEvent", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe int ResetEvent(void* p0);

    [System.Runtime.InteropServices.DllImport("kernel32", EntryPoint = "RaiseException", SetLastError = true, CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged), System.Security.SuppressUnmanagedCodeSecurity]
    public static extern unsafe void RaiseException(uint p0, uint p1, uint p2, ulong* p3);

    /// <summary>
    /// __native_dllmain_reason holds uint.MaxValue when no DllMain call is in progress. Any other
    /// value means one is running.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool IsInDllMain() => __native_dllmain_reason != uint.MaxValue;

    /// <summary>
    /// 1 and 0 are the Windows reason codes for process attach and process detach, which these two
    /// checks test.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool IsInProcessAttach() => __native_dllmain_reason == 1;

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool IsInProcessDetach() => __native_dllmain_reason == 0;

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool IsInVcclrit() => __native_vcclrit_reason != uint.MaxValue;

    /// <summary>
    /// True outside DllMain, when __native_vcclrit_reason is set, or during a DllMain call for any
    /// reason other than process attach or detach. Example: reason 2 with vcclrit at uint.MaxValue
    /// gives true, and reason 1 with vcclrit at uint.MaxValue gives false.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool IsSafeForManagedCode() => __native_dllmain_reason == uint.MaxValue || __native_vcclrit_reason != uint.MaxValue || __native_dllmain_reason != 1 && __native_dllmain_reason != 0;

    /// <summary>
    /// Returns 0 whatever cookie holds. The KeepAlive call only keeps a boxed int reachable up to
    /// that point.
    /// </summary>
    internal static unsafe int KeepAliveCallback(void* cookie)
    {
        System.GC.KeepAlive(int.MaxValue);
        return 0;
    }

    /// <summary>
    /// True when HasPerProcess() holds and initializedPerProcess is false, or when HasNative() holds, initializedNative is false and native startup
    /// is still __uninitialized.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool NeedsInitialization() => (HasPerProcess() && !initializedPerProcess || HasNative() && !initializedNative && __native_startup_state == __enative_startup_state.__uninitialized) ? true : false;

    /// <summary>
    /// Reports the entered flag unchanged.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool NeedsUninitialization() => entered != false;

    /// <summary>
    /// Each of these Reset methods puts a single state value back to its starting value: 0, false
    /// or __uninitialized. A later initialization pass then treats that stage as never run. None of
    /// them takes the lock or touches the other values.
    /// </summary>
    internal static void ResetInitialized() => moduleInitialized = 0;

    internal static void ResetUninitialized() => moduleUninitialized = 0;

    internal static void ResetIsDefaultDomain() => isDefaultDomain = false;

    internal static void ResetVtablesState() => vtablesInitState = CrtImplementationDetails.Progress.State.__uninitialized;

    internal static void ResetNativeState() => nativeInitState = CrtImplementationDetails.Progress.State.__uninitialized;

    internal static void ResetPerProcessState() => perProcessInitState = CrtImplementationDetails.Progress.State.__uninitialized;

    internal static void ResetPerAppDomainState() => perAppDomainInitState = CrtImplementationDetails.Progress.State.__uninitialized;

    /// <summary>
    /// Stores the message for this stage before InitializeDefaultAppDomainCore() runs, so GetGcRoot returns it if the stage
    /// fails.
    /// </summary>
    internal static unsafe void InitializeDefaultAppDomain(CrtImplementationDetails.LanguageSupport* self)
    {
        AssignGcRoot((GcRoot*)self, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
        InitializeDefaultAppDomainCore();
    }

    /// <summary>
    /// The registration message is stored before RegisterModuleUninitializer runs. If registration
    /// throws, GetGcRoot returns this text and not an earlier stage's text.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void InitializeUninitializer(CrtImplementationDetails.LanguageSupport* self)
    {
        AssignGcRoot((GcRoot*)self, "The C++ module failed to load during registration for the unload events.\n");
        // DomainUnload matches the (object, EventArgs) signature of EventHandler, so it can be
        // wrapped directly.
        RegisterModuleUninitializer(new System.EventHandler(DomainUnload));
    }

    /// <summary>
    /// Runs _app_exit_callback, the same per-domain exit step that DomainUnload runs. Cleanup calls
    /// it before UninitializeInDefaultDomain.
    /// </summary>
    internal static void UninitializeAppDomain() => _app_exit_callback();

    /// <summary>
    /// Runs the exit callbacks and clears initializedPerProcess and initializedNative so a later start finds the module
    /// uninitialized. Returns 0 on every path.
    /// </summary>
    internal static unsafe int UninitializeDefaultDomain(void* cookie)
    {
        // The exit callbacks run first, while initializedPerProcess and initializedNative still
        // read true. The flags are cleared only once those callbacks have returned.
        _exit_callback();
        initializedPerProcess = false;
        // initializedNativeFromCctor guards _cexit, so the C runtime exit work runs at most once. The native startup state
        // goes back to __uninitialized only together with that call.
        if (initializedNativeFromCctor)
        {
            _cexit();
            __native_startup_state = __enative_startup_state.__uninitialized;
            initializedNativeFromCctor = false;
        }
        // Cleared on both paths, whether or not _cexit ran. The native clause of
        // NeedsInitialization can therefore hold again once __native_startup_state is
        // __uninitialized.
        initializedNative = false;
        return 0;
    }

    /// <summary>
    /// ReliabilityContract and PrePrepareMethod have the runtime prepare this method ahead of time.
    /// It can then run during unload without being compiled at that moment.
    /// </summary>
    [System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)]
    [System.Runtime.ConstrainedExecution.PrePrepareMethod]
    internal static void DomainUnload(object source, System.EventArgs arguments)
    {
        // The && short-circuits, so nothing happens while moduleInitialized is 0.
        // Interlocked.Exchange returns the old value, so only the call that swaps 0 to 1 goes on.
        // A repeated call finds 1 and returns at once.
        if (moduleInitialized != 0 && System.Threading.Interlocked.Exchange(ref moduleUninitialized, 1) == 0)
        {
            // The result of the decrement is captured before _app_exit_callback, but UninitializeInDefaultDomain runs
            // after it. The last domain to leave still runs its own exit callbacks before UninitializeInDefaultDomain.
            bool flag = System.Threading.Interlocked.Decrement(ref allDomainsCount) == 0;
            _app_exit_callback();
            if (flag)
                UninitializeInDefaultDomain();
        }
    }

    [System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void Cleanup(CrtImplementationDetails.LanguageSupport* self, System.Exception innerException)
    {
        // Runs inside the catch handlers of Initialize. Any exception raised here becomes a nested
        // load exception, so the original failure is not lost.
        try
        {
            // Whichever caller brings allDomainsCount down to zero calls UninitializeInDefaultDomain, and only after
            // UninitializeAppDomain has run. The per-domain exit callbacks therefore always finish
            // before UninitializeInDefaultDomain.
            bool flag = System.Threading.Interlocked.Decrement(ref allDomainsCount) == 0;
            UninitializeAppDomain();
            if (flag)
                UninitializeInDefaultDomain();
        }
        catch (System.Exception ex1)
        {
            // The nested exception carries both the original load failure and the cleanup failure.
            // innerException is null when Initialize caught an object that is not a
            // System.Exception.
            ThrowNestedModuleLoadException(innerException, ex1);
        }
        catch
        {
            // Cleanup threw an object that is not a System.Exception, so only the original failure
            // can be passed on.
            ThrowNestedModuleLoadException(innerException, null);
        }
    }

    [System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void Initialize(CrtImplementationDetails.LanguageSupport* self)
    {
        // Stays false until the allDomainsCount increment has happened. A failure before that
        // point therefore skips Cleanup.
        bool flag = false;
        // The outer constrained region has the runtime prepare the catch handlers below ahead of
        // time, so a failure in InitializeCore can still be reported and undone while memory is short.
        System.Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            // Later stages such as InitializeDefaultAppDomain and InitializeUninitializer
            // overwrite this text through AssignGcRoot. A load exception therefore names the last
            // stage that stored its text before failing. This generic text remains only if no
            // later stage stored any.
            AssignGcRoot((GcRoot*)self, "The C++ module failed to load.\n");
            System.Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions();
            // The increment of allDomainsCount and the setting of flag sit together in the finally block of a
            // constrained region, where a thread abort cannot split them. flag is true exactly
            // when allDomainsCount was raised, so Cleanup lowers allDomainsCount only to match an increment that really
            // happened.
            try
            { }
            finally
            {
                System.Threading.Interlocked.Increment(ref allDomainsCount);
                flag = true;
            }
            // InitializeCore runs only after allDomainsCount has been counted, so any exception from it reaches a handler
            // that knows Cleanup is owed.
            InitializeCore(self);
        }
        catch (System.Exception ex1)
        {
            // Cleanup undoes the allDomainsCount increment first, and only then is the load failure raised with
            // the stored message and the original exception.
            if (flag)
                Cleanup(self, ex1);
            // ThrowModuleLoadException receives the stored stage text together with the caught
            // exception as its inner exception.
            ThrowModuleLoadException(GetGcRoot((GcRoot*)self), ex1);
        }
        catch
        {
            // A thrown object that is not a System.Exception follows the same order: Cleanup with
            // null first, then the load exception with a null inner exception.
            if (flag)
                Cleanup(self, null);
            ThrowModuleLoadException(GetGcRoot((GcRoot*)self), null);
        }
    }

    /// <summary>
    /// The LanguageSupport is handled as a GcRoot at its start. Construct, Destroy, AssignGcRoot
    /// and GetGcRoot therefore all work on its first pointer-sized field.
    /// </summary>
    internal static unsafe CrtImplementationDetails.LanguageSupport* Construct(CrtImplementationDetails.LanguageSupport* self)
    {
        Construct((GcRoot*)self);
        return self;
    }

    internal static unsafe void Destroy(CrtImplementationDetails.LanguageSupport* self) => Destroy((GcRoot*)self);

    /// <summary>
    /// Construct must run before AssignGcRoot or GetGcRoot, and Destroy must run last. Each of them
    /// reads the handle from the first 8 bytes of self.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe GcRoot* Construct(GcRoot* self)
    {
        // GCHandle.Alloc(null) creates a Normal handle with no target, and its IntPtr value is
        // written into the first 8 bytes of self. AssignGcRoot fills in the target later.
        System.IntPtr handle = (System.IntPtr)System.Runtime.InteropServices.GCHandle.Alloc(null);
        *(void**)self = handle.ToPointer();
        return self;
    }

    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void Destroy(GcRoot* self)
    {
        // The slot is read as 8 bytes, the same width Construct wrote.
        System.IntPtr ptr = new System.IntPtr(*(long*)self);
        System.Runtime.InteropServices.GCHandle gcHandle = (System.Runtime.InteropServices.GCHandle)ptr;
        // Free releases the handle, so the string it held can be collected. The slot is then
        // zeroed. A later AssignGcRoot or GetGcRoot would cast a zero IntPtr to GCHandle, and that
        // cast throws InvalidOperationException.
        gcHandle.Free();
        *(long*)self = 0L;
    }

    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe GcRoot* AssignGcRoot(GcRoot* self, string t)
    {
        System.IntPtr ptr = new System.IntPtr(*(long*)self);
        System.Runtime.InteropServices.GCHandle gcHandle = (System.Runtime.InteropServices.GCHandle)ptr;
        // A Normal handle keeps its target reachable, so the message survives collections until it
        // is replaced or the handle is freed. Each call replaces the previous string.
        gcHandle.Target = t;
        return self;
    }

    internal static unsafe string GetGcRoot(GcRoot* self)
    {
        System.IntPtr ptr = new System.IntPtr(*(long*)self);
        System.Runtime.InteropServices.GCHandle gcHandle = (System.Runtime.InteropServices.GCHandle)ptr;
        // The cast expects a string, which is all AssignGcRoot stores. A handle that has no target
        // yet returns null.
        return (string)gcHandle.Target;
    }

    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe System.ValueType GetLockHandle()
    {
        // GCHandle.FromIntPtr throws InvalidOperationException for a zero pointer, so the null
        // case returns before any conversion.
        if (lockHandle != null)
        {
            System.IntPtr ptr = new System.IntPtr(lockHandle);
            // The GCHandle is returned boxed as a System.ValueType. The method returns null when
            // no handle is stored.
            return (System.ValueType)System.Runtime.InteropServices.GCHandle.FromIntPtr(ptr);
        }
        return null;
    }

    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void SetLockObject(object value)
    {
        // lockHandle is cleared before StoreLockObject runs, so no earlier pointer remains next to the new
        // lock object.
        lockHandle = null;
        StoreLockObject(value);
    }

    /// <summary>
    /// Depends only on GetLockObject returning non-null; lockRefCount plays no part.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool IsLockInitialized() => GetLockObject() != null;

    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void AddLockRef()
    {
        // When no lock object exists, a new one is created and stored, and the count restarts
        // before the increment, so the first reference leaves lockRefCount at 1. Example: starting
        // with no lock, two AddLockRef calls give 1, then 2.
        if (!IsLockInitialized())
        {
            object value = new object();
            lockHandle = null;
            StoreLockObject(value);
            // Any count left over from an earlier lock object is dropped here, so the new object's
            // count starts fresh.
            lockRefCount = 0;
        }
        ++lockRefCount;
    }

    [System.Diagnostics.DebuggerStepThrough]
    internal static void RemoveLockRef()
    {
        // DestroyLockObject runs when the count reaches 0. Every AddLockRef needs one RemoveLockRef or
        // ReleaseLockRef, and those two behave the same.
        --lockRefCount;
        // Example: after two AddLockRef calls the count is 2. The first RemoveLockRef leaves 1 and
        // keeps the lock; the second reaches 0 and destroys it.
        if (lockRefCount == 0)
            DestroyLockObject();
    }

    /// <summary>
    /// EnterLock and ExitLock hand GetLockObject() straight to Monitor, and Monitor throws
    /// ArgumentNullException for a null object. Call them only while IsLockInitialized is true.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    internal static void EnterLock() => System.Threading.Monitor.Enter(GetLockObject());

    /// <summary>
    /// Monitor.Exit throws SynchronizationLockException when the calling thread does not hold the
    /// lock. ExitLock must therefore follow a matching EnterLock on the same thread.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    internal static void ExitLock() => System.Threading.Monitor.Exit(GetLockObject());

    /// <summary>
    /// Returns true only when it actually entered the monitor. False means no lock object existed
    /// and there is nothing to exit.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool TryEnterLock()
    {
        bool flag = false;
        if (IsLockInitialized())
        {
            System.Threading.Monitor.Enter(GetLockObject());
            flag = true;
        }
        return flag;
    }

    /// <summary>
    /// Mirrors TryEnterLock. True means Monitor.Exit ran on the current lock object, and that call
    /// throws if this thread does not hold it.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool TryExitLock()
    {
        bool flag = false;
        if (IsLockInitialized())
        {
            System.Threading.Monitor.Exit(GetLockObject());
            flag = true;
        }
        return flag;
    }

    /// <summary>
    /// Both _initatexit methods use this. It always adds a reference, then reports whether a lock
    /// object exists afterwards.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool AddLockRefAndCheck()
    {
        AddLockRef();
        return IsLockInitialized();
    }

    [System.Diagnostics.DebuggerStepThrough]
    internal static void ReleaseLockRef()
    {
        --lockRefCount;
        if (lockRefCount == 0)
            DestroyLockObject();
    }

    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe int _initatexit_m()
    {
        bool flag = true;
        int num = 0;
        // flag is true, so the exit list is built only when a lock object exists; otherwise num
        // stays 0. The reference added by AddLockRefAndCheck stays counted in both cases.
        if (AddLockRefAndCheck() == flag)
        {
            // 256 bytes hold 32 function pointers of 8 bytes each, which is why __exit_list_size is set to 32.
            // The list starts empty, with __onexitbegin_m and __onexitend_m equal.
            System.IntPtr hglobal = System.Runtime.InteropServices.Marshal.AllocHGlobal(256);
            __onexitbegin_m = (delegate*<void>*)_encode_pointer(hglobal.ToPointer());
            __onexitend_m = __onexitbegin_m;
            __exit_list_size = 32UL;
            // 1 tells the caller that the list was created. 0 means the lock check failed and no
            // memory was allocated.
            num = 1;
        }
        return num;
    }

    /// <summary>
    /// Builds the per-domain exit list the same way as _initatexit_m. It returns 1 even when the
    /// lock check fails and no list is allocated.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe int _initatexit_app_domain()
    {
        bool flag = true;
        if (AddLockRefAndCheck() == flag)
        {
            System.IntPtr hglobal = System.Runtime.InteropServices.Marshal.AllocHGlobal(256);
            // The encoded pointer is also copied into __onexitend_app_domain, so both ends hold
            // the same encoded value and the list reads as empty. 256 bytes divided by 8 gives the
            // 32 entries stored in __exit_list_size_app_domain.
            __onexitbegin_app_domain = (delegate*<void>*)_encode_pointer(hglobal.ToPointer());
            __onexitend_app_domain = __onexitbegin_app_domain;
            __exit_list_size_app_domain = 32UL;
        }
        return 1;
    }

    /// <summary>
    /// Copies nothing; the type has no state to move, so self is returned as is.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe std._Container_base_aux* Assign(std._Container_base_aux* self, std._Container_base_aux* other) => self;

    /// <summary>
    /// Any non-zero status from _atexit_m_appdomain ends the process through abort instead of
    /// returning an error to the caller.
    /// </summary>
    internal static unsafe void _AtModuleExit_m(delegate*<void> pf)
    {
        if (!(_atexit_m_appdomain(pf) == 0))
            abort();
    }

    /// <summary>
    /// Frees every node on the facet list while holding the native lock taken with LockitLock(0).
    /// The lock is released even if a destroy throws.
    /// </summary>
    internal static unsafe void _Fac_tidy_m()
    {
        bool locked = false;
        int eh_state = 0;
        System.Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            System.Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions();
            try
            { }
            finally
            {
                // Taking the lock and setting locked happen together in the finally block of a
                // constrained region. A thread abort therefore cannot leave the lock held while
                // locked is still false. The outer finally unlocks only when locked is true.
                LockitLock(eh_state);
                locked = true;
            }
            while (facetListHead != null)
            {
                std._Fac_node* node = facetListHead;
                // The next pointer is read from the node's first field before the node is
                // destroyed, because DeletingDestroy frees it. Swapping these two steps would read
                // freed memory.
                facetListHead = *(std._Fac_node**)facetListHead;
                // Flag 1 both destroys and frees each node. The loop ends with facetListHead null.
                DeletingDestroy(node, 1U);
            }
        }
        finally
        {
            if (locked)
                LockitUnlock(eh_state);
        }
    }

    /// <summary>
    /// Bit 0 of flags chooses between destroying in place (0) and destroying and then freeing with
    /// delete (1). The pointer is returned either way, so after a freeing call it must not be
    /// dereferenced.
    /// </summary>
    internal static unsafe void* DeletingDestroy(std._Fac_node* self, uint flags)
    {
        Destroy(self);
        if ((flags & 1U) != 0U)
            delete(self);
        return self;
    }

    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe std.bl* Assign(std.bl* self, std.bl* other) => self;

    /// <summary>
    /// The handle belongs to the module that defines CrtImplementationDetails.ThisModule. Tokens
    /// resolved through it must come from that module.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    internal static System.ModuleHandle GetThisModuleHandle() => typeof(CrtImplementationDetails.ThisModule).Module.ModuleHandle;

    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe delegate*<void*> ResolveFunctionPointer(delegate*<void*> methodToken)
    {
        System.ModuleHandle moduleHandle = GetThisModuleHandle();
        // methodToken carries a metadata token, not a code address. It is narrowed to int and
        // resolved against the module of CrtImplementationDetails.ThisModule, so only methods defined in that module can
        // be resolved.
        System.RuntimeMethodHandle methodHandle = moduleHandle.ResolveMethodHandle((int)(nint)methodToken);
        // GetFunctionPointer gives the entry address of the resolved method. That address is cast
        // back to the same function-pointer type the token arrived in.
        System.IntPtr functionPointer = methodHandle.GetFunctionPointer();
        return (delegate*<void*>)functionPointer.ToPointer();
    }

    /// <summary>
    /// The container pointer is stored in the first field, and GetContainer reads it back from
    /// there.
    /// </summary>
    internal static unsafe std._Aux_cont* Construct(std._Aux_cont* self, std._Container_base_aux* _Pcont)
    {
        *(std._Container_base_aux**)self = _Pcont;
        return self;
    }

    internal static unsafe std._Container_base_aux* Construct(std._Container_base_aux* self) => self;

    internal static unsafe void Destroy(std._Container_base_aux* self)
    { }

    /// <summary>
    /// Runs buy on self, then frees the object with delete when bit 0 of flags is set. With flags 0
    /// the memory stays with the caller.
    /// </summary>
    internal static unsafe void* DeletingDestroy(CImage* self, uint flags)
    {
        buy(self);
        if ((flags & 1U) != 0U)
            delete(self);
        return self;
    }

    internal static unsafe void Destroy(CImage* self)
    { }

    internal static unsafe void Destroy(std.dy* self) => Destroy((std.ed*)self);

    internal static unsafe void Destroy(std.ec* self) => Destroy((std.ee*)self);

    /// <summary>
    /// These allocators hold no state. Construct and Assign return self unchanged, so any two
    /// instances are interchangeable.
    /// </summary>
    internal static unsafe std.ThreadAllocator* Construct(std.ThreadAllocator* self) => self;

    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe std.ThreadAllocator* Assign(std.ThreadAllocator* self, std.ThreadAllocator* other) => self;

    internal static unsafe std.ThreadNodeAllocator* Construct(std.ThreadNodeAllocator* self) => self;

    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe std.ThreadNodeAllocator* Assign(std.ThreadNodeAllocator* self, std.ThreadNodeAllocator* other) => self;

    /// <summary>
    /// count is not used: delete frees the whole block that Allocate returned, whatever its length.
    /// </summary>
    internal static unsafe void Deallocate(std.ThreadAllocator* self, Thread** _Ptr, ulong count)
    {
        delete(_Ptr);
    }

    /// <summary>
    /// Forwards _Count to AllocateThreadPointers. The matching release is the Deallocate method
    /// above.
    /// </summary>
    internal static unsafe Thread** Allocate(std.ThreadAllocator* self, ulong _Count) => AllocateThreadPointers(_Count, 0);

    internal static unsafe void Deallocate(std.AuxContainerAllocator* self, std._Aux_cont* _Ptr, ulong count)
    {
        delete(_Ptr);
    }

    internal static unsafe void Deallocate(std.ThreadNodeAllocator* self, ThreadNode** _Ptr, ulong count)
    {
        delete(_Ptr);
    }

    internal static unsafe ThreadNode** Allocate(std.ThreadNodeAllocator* self, ulong _Count) => AllocateNodePointers(_Count, 0);

    /// <summary>
    /// 2305843009213693951 is ulong.MaxValue / 8, the largest count of 8-byte pointers whose total
    /// size fits in 64 bits. The comparison with 1 could only matter for a quotient of zero, so
    /// this constant is returned.
    /// </summary>
    internal static unsafe ulong MaxSize(std.ThreadAllocator* self) => 2305843009213693951UL < 1UL ? 1UL : 2305843009213693951UL;

    internal static unsafe std._Aux_cont* Allocate(std.AuxContainerAllocator* self, ulong _Count) => AllocateAuxContainers(_Count, 0);

    internal static unsafe ulong MaxSize(std.ThreadNodeAllocator* self) => 2305843009213693951UL < 1UL ? 1UL : 2305843009213693951UL;

    /// <summary>
    /// The destination is treated as having room for 260 wide characters. A source of 260 or more
    /// characters leaves no space for the terminator, and wcscpy_s reports an error instead of
    /// truncating.
    /// </summary>
    internal static unsafe int CopyPath(a.PathBuffer* _Dest, char* _Source) => wcscpy_s((char*)_Dest, 260UL, _Source);

    /// <summary>
    /// Converting from another allocator type carries nothing over, because these allocators have
    /// no state.
    /// </summary>
    internal static unsafe std.AuxContainerAllocator* Construct(std.AuxContainerAllocator* self, std.ThreadAllocator* other) => self;

    internal static unsafe std.AuxContainerAllocator* Construct(std.AuxContainerAllocator* self, std.ThreadNodeAllocator* other) => self;

    /// <summary>
    /// The returned tag has no content; its type alone selects the DestroyRange and
    /// UninitializedFill overloads for plain pointer elements.
    /// </summary>
    internal static unsafe std._Scalar_ptr_iterator_tag PtrCategory(Thread*** first, Thread*** last)
    {
        return default;
    }

    /// <summary>
    /// Pointer elements need no destruction, so destroying a range of them does nothing.
    /// </summary>
    internal static unsafe void DestroyRange(Thread** _First, Thread** _Last, std.ThreadAllocator* _Al, std._Scalar_ptr_iterator_tag category)
    { }

    internal static unsafe std._Scalar_ptr_iterator_tag PtrCategory(ThreadNode*** first, ThreadNode*** last)
    {
        return default;
    }

    internal static unsafe void DestroyRange(ThreadNode** _First, ThreadNode** _Last, std.ThreadNodeAllocator* _Al, std._Scalar_ptr_iterator_tag category)
    { }

    /// <summary>
    /// Placement delete: the memory belongs to whoever supplied place, so nothing is freed.
    /// </summary>
    internal static unsafe void delete(void* pointer, void* place)
    { }

    /// <summary>
    /// Placement new: size is ignored and the caller's address is returned, so construction happens
    /// in memory the caller already owns.
    /// </summary>
    internal static unsafe void* @new(ulong size, void* _Where) => _Where;

    /// <summary>
    /// The Bitmap begins with its Image part, so destroying a Bitmap runs the Image destruction on
    /// the same address.
    /// </summary>
    internal static unsafe void Destroy(Gdiplus.Bitmap* self) => Destroy((Gdiplus.Image*)self);

    /// <summary>
    /// GDI+ objects are allocated and freed only through GdipAlloc and GdipFree. Scalar delete and
    /// array delete both map to GdipFree, so there is no separate array form to match.
    /// </summary>
    internal static unsafe void* GdiplusBaseNew(ulong in_size) => GdipAlloc(in_size);

    internal static unsafe void GdiplusBaseDelete(void* in_pVoid) => GdipFree(in_pVoid);

    internal static unsafe void GdiplusBaseDeleteArray(void* in_pVoid) => GdipFree(in_pVoid);

    /// <summary>
    /// The first 8 bytes of an iterator base hold its container link. 0 means the iterator belongs
    /// to no container, which HasContainer reports.
    /// </summary>
    internal static unsafe std._Iterator_base_aux* Construct(std._Iterator_base_aux* self)
    {
        *(long*)self = 0L;
        return self;
    }

    /// <summary>
    /// Copies the first 8 bytes of the container, not the container's address. SameContainer
    /// therefore treats two iterators as belonging together when they copied the same value.
    /// </summary>
    internal static unsafe void Adopt(std._Iterator_base_aux* self, std._Container_base_aux* _Pcont)
    {
        *(long*)self = *(long*)_Pcont;
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool SameContainer(std._Iterator_base_aux* self, std._Iterator_base_aux* _Other) => *(long*)self == *(long*)_Other;

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool HasContainer(std._Iterator_base_aux* self) => *(long*)self != 0L;

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool ShutdownGdiplus()
    {
        // gdiplusToken is passed to GdiplusShutdown as the startup token. A zero value skips the call and
        // returns false.
        if (gdiplusToken == 0UL)
            return false;
        // gdiplusToken keeps its value after this call.
        GdiplusShutdown(gdiplusToken);
        return true;
    }

    internal static unsafe void Destroy(std.ep* self) => Destroy((std.er*)self);

    internal static unsafe std.WStringAllocator* Construct(std.WStringAllocator* self) => self;

    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe std.WStringAllocator* Assign(std.WStringAllocator* self, std.WStringAllocator* other) => self;

    /// <summary>
    /// As with the other Deallocate methods, count is ignored and delete frees the whole block.
    /// </summary>
    internal static unsafe void Deallocate(std.WStringAllocator* self, std.WString* _Ptr, ulong count)
    {
        delete(_Ptr);
    }

    internal static unsafe std.WString* Allocate(std.WStringAllocator* self, ulong _Count) => AllocateWStrings(_Count, 0);

    internal static unsafe std.WStringIterator* Construct(std.WStringIterator* self, std.WString* _Ptr, std._Container_base_aux* _Pvector)
    {
        Construct((std.WStringIteratorBase*)self, _Ptr, _Pvector);
        return self;
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool NotEqual(std.WStringIteratorBase* self, std.WStringIteratorBase* _Right) => !Equal(self, _Right);

    /// <summary>
    /// 461168601842738790 is ulong.MaxValue / 40 rounded down: the largest count of 40-byte
    /// elements whose total size fits in 64 bits.
    /// </summary>
    internal static unsafe ulong MaxSize(std.WStringAllocator* self) => 461168601842738790UL < 1UL ? 1UL : 461168601842738790UL;

    internal static unsafe std.es* Construct(std.es* self)
    {
        Construct((std.et*)self);
        return self;
    }

    internal static unsafe std.et* Construct(std.et* self)
    {
        Construct((std._Iterator_base_aux*)self);
        return self;
    }

    internal static unsafe std.AuxContainerAllocator* Construct(std.AuxContainerAllocator* self, std.WStringAllocator* other) => self;

    /// <summary>
    /// Passing a default unchanged-type tag selects the overload below, which simply dereferences
    /// the iterator.
    /// </summary>
    internal static unsafe std.WString* CheckedBase(std.WString** _It)
    {
        return CheckedBase(_It, default);
    }

    internal static unsafe std.random_access_iterator_tag* IterCategory(std.random_access_iterator_tag* self, std.WString** first, std.WString** last)
    {
        return self;
    }

    /// <summary>
    /// The non-scalar tag marks std.WString as needing real destruction. The byte, uint and pointer
    /// element types take a scalar tag, which leads to an empty DestroyRange.
    /// </summary>
    internal static unsafe std._Nonscalar_ptr_iterator_tag PtrCategory(std.WString** first, std.WString** last)
    {
        return default;
    }

    /// <summary>
    /// Destroys the string in place without freeing its memory. The storage itself goes back
    /// through Deallocate.
    /// </summary>
    internal static unsafe void Destroy(std.WStringAllocator* self, std.WString* _Ptr) => DestroyObject(_Ptr);

    internal static unsafe std.WString* CheckedBase(std.WString** _It, std._Unchanged_checked_iterator_base_type_tag tag)
    {
        return *_It;
    }

    /// <summary>
    /// Flags 0 means destroy only; the element's memory is not released here.
    /// </summary>
    internal static unsafe void DestroyObject(std.WString* _Ptr)
    {
        DeletingDestroy(_Ptr, 0);
    }

    internal static unsafe void* DeletingDestroy(std.WString* self, uint flags)
    {
        WStringDestroy(self);
        if ((flags & 1U) != 0U)
            delete(self);
        return self;
    }

    internal static unsafe std._Container_base_aux* GetContainer(std._Aux_cont* self)
    {
        return *(std._Container_base_aux**)self;
    }

    /// <summary>
    /// These three keep all png-side memory on the C heap. Any block from PngMalloc or PngRealloc
    /// must be released with PngFree.
    /// </summary>
    internal static unsafe void* PngMalloc(ulong size) => malloc(size);

    internal static unsafe void* PngRealloc(void* ptr, ulong new_size) => realloc(ptr, new_size);

    internal static unsafe void PngFree(void* ptr) => free(ptr);

    /// <summary>
    /// out is set to null before string_resize(out, 0) runs on it.
    /// </summary>
    internal static unsafe void StringInit(sbyte** @out)
    {
        *(long*)@out = 0L;
        string_resize(@out, 0UL);
    }

    /// <summary>
    /// The pointer is reset to null after freeing. Calling StringCleanup again therefore passes
    /// null to free, which the C standard defines as doing nothing.
    /// </summary>
    internal static unsafe void StringCleanup(sbyte** @out)
    {
        PngFree(*@out);
        *(long*)@out = 0L;
    }

    internal static unsafe uint lodepng_load_file(byte** @out, ulong* outsize, sbyte* filename)
    {
        int num = lodepng_filesize(filename);
        uint result;
        // A negative size from lodepng_filesize yields 78 and leaves *out and *outsize untouched.
        if (num < 0)
        {
            result = 78U;
        }
        else
        {
            *outsize = (ulong)num;
            *@out = (byte*)PngMalloc((ulong)num);
            // malloc may return null for a zero-byte request, so null counts as a failure only
            // when num is positive. *outsize is already set at this point, so it holds the file
            // size even when 83 is returned.
            if (*@out == null && num > 0)
                result = 83U;
            else
                result = lodepng_buffer_file(*@out, (ulong)num, filename);
        }
        return result;
    }

    internal static unsafe void CleanupTrees(HuffmanTree* tree_ll, HuffmanTree* tree_d)
    {
        // Runs cbl on tree_ll and then cbm on tree_d; each tree goes to only one of them.
        cbl(tree_ll);
        cbm(tree_d);
    }

    internal static unsafe void AddHuffmanSymbol(ulong* bp, ucvector* compressed, uint code, uint bitlen)
    {
        // Forwards code and bitlen unchanged to addBitsToStreamReversed, along with the same bp
        // and compressed.
        addBitsToStreamReversed(bp, compressed, code, bitlen);
    }

    /// <summary>
    /// Adler-32 starts from the value 1, so this begins a fresh checksum over len bytes instead of
    /// continuing an earlier one.
    /// </summary>
    internal static unsafe uint Adler32(byte* data, uint len) => update_adler32(1U, data, len);

    internal static unsafe uint ReadBitsMsbFirst(ulong* bitpointer, byte* bitstream, ulong nbits)
    {
        uint num = 0U;
        // Each new bit enters at the bottom after a left shift, so the first bit read ends up most
        // significant. Example: bits 1, 1, 0 with nbits 3 give 0b110 = 6. With nbits above 32, the
        // earliest bits are shifted out.
        for (ulong index = 0; index < nbits; ++index)
        {
            num <<= 1;
            num |= readBitFromReversedStream(bitpointer, bitstream);
        }
        return num;
    }

    /// <summary>
    /// The length is the chunk's first four bytes, decoded by lodepng_read32bitInt.
    /// </summary>
    internal static unsafe uint lodepng_chunk_length(byte* chunk) => lodepng_read32bitInt(chunk);

    /// <summary>
    /// Returns 0 for an allowed pair, 37 for a known color type with a bit depth it does not allow,
    /// and 31 for an unknown type. Example: LCT_RGB with depth 4 gives 37, LCT_PALETTE with 8 gives
    /// 0, and LCT_GREY with 16 gives 0.
    /// </summary>
    internal static uint CheckColorValidity(LodePNGColorType colortype, uint bd)
    {
        uint result;
        switch (colortype)
        {
            case LodePNGColorType.LCT_GREY:
                // Grey is the only type here that accepts every power of two from 1 to 16.
                bool valid = bd == 1U || bd == 2U || bd == 4U || bd == 8U || bd == 16U;
                result = valid ? 0U : 37U;
                break;
            case LodePNGColorType.LCT_RGB:
                switch (bd)
                {
                    case 8U:
                    case 16U:
                        result = 0U;
                        break;
                    default:
                        result = 37U;
                        break;
                }
                break;
            case LodePNGColorType.LCT_PALETTE:
                switch (bd)
                {
                    case 1U:
                    case 2U:
                    case 4U:
                    case 8U:
                        result = 0U;
                        break;
                    default:
                        result = 37U;
                        break;
                }
                break;
            case LodePNGColorType.LCT_GREY_ALPHA:
                switch (bd)
                {
                    case 8U:
                    case 16U:
                        result = 0U;
                        break;
                    default:
                        result = 37U;
                        break;
                }
                break;
            case LodePNGColorType.LCT_RGBA:
                switch (bd)
                {
                    case 8U:
                    case 16U:
                        result = 0U;
                        break;
                    default:
                        result = 37U;
                        break;
                }
                break;
            default:
                result = 31U;
                break;
        }
        return result;
    }

    /// <summary>
    /// A palette image counts one channel, the index. An unknown type counts 0, which makes
    /// GetBitsPerPixel 0 for it.
    /// </summary>
    internal static uint GetNumColorChannels(LodePNGColorType colortype)
    {
        uint result;
        switch (colortype)
        {
            case LodePNGColorType.LCT_GREY:
                result = 1U;
                break;
            case LodePNGColorType.LCT_RGB:
                result = 3U;
                break;
            case LodePNGColorType.LCT_PALETTE:
                result = 1U;
                break;
            case LodePNGColorType.LCT_GREY_ALPHA:
                result = 2U;
                break;
            case LodePNGColorType.LCT_RGBA:
                result = 4U;
                break;
            default:
                result = 0U;
                break;
        }
        return result;
    }

    /// <summary>
    /// Example: LCT_RGBA at 8 bits gives 4 * 8 = 32 bits per pixel, and LCT_PALETTE at 4 bits gives
    /// 4.
    /// </summary>
    internal static uint GetBitsPerPixel(LodePNGColorType colortype, uint bitdepth) => GetNumColorChannels(colortype) * bitdepth;

    internal static unsafe void lodepng_color_mode_cleanup(LodePNGColorMode* info) => lodepng_palette_clear(info);

    /// <summary>
    /// Reads the first int of the color mode as its color type.
    /// </summary>
    internal static unsafe uint lodepng_get_channels(LodePNGColorMode* info) => GetNumColorChannels((LodePNGColorType)(*(int*)info));

    /// <summary>
    /// Code 0 is grey and code 4 is grey with alpha, the same raw codes that the PNG* overload of
    /// CheckColorValidity accepts.
    /// </summary>
    internal static unsafe uint lodepng_is_greyscale_type(LodePNGColorMode* info)
    {
        return *(int*)info == 0 || *(int*)info == 4 ? 1U : 0U;
    }

    /// <summary>
    /// Among the codes that overload accepts (0, 2, 3, 4, 6), only 4 and 6 have the bit of value 4
    /// set. Grey with alpha and RGBA therefore count as alpha types.
    /// </summary>
    internal static unsafe uint lodepng_is_alpha_type(LodePNGColorMode* info) => (*(int*)info & 4) != 0 ? 1U : 0U;

    internal static unsafe uint lodepng_is_palette_type(LodePNGColorMode* info) => *(int*)info == 3 ? 1U : 0U;

    internal static unsafe ulong lodepng_get_raw_size(uint w, uint h, LodePNGColorMode* color)
    {
        ulong bpp = lodepng_get_bpp(color);
        ulong result;
        result = w * h;
        // The pixel count is split into whole groups of 8 plus a remainder, and the remainder is
        // rounded up to whole bytes. Example: 9 pixels at 1 bpp give 1 + (1 + 7) / 8 = 2 bytes. 10
        // pixels at 24 bpp give 24 + (48 + 7) / 8 = 30 bytes.
        return result / 8UL * bpp + ((result & 7UL) * bpp + 7UL) / 8UL;
    }

    internal static ulong lodepng_get_raw_size_lct(uint w, uint h, LodePNGColorType colortype, uint bitdepth)
    {
        ulong lct = GetBitsPerPixel(colortype, bitdepth);
        ulong result;
        result = w * h;
        // Same rounding as lodepng_get_raw_size. The bit count comes from the color type and depth
        // instead of from a color mode.
        return result / 8UL * lct + ((result & 7UL) * lct + 7UL) / 8UL;
    }

    internal static unsafe ulong GetRawSizeLineBased(uint w, uint h, LodePNGColorMode* color)
    {
        ulong bpp = lodepng_get_bpp(color);
        ulong result;
        // Each row is rounded up to whole bytes on its own before multiplying by h, so this can
        // exceed the whole-image size. Example: w 3, h 3 at 1 bpp gives 1 byte per row and 3 in
        // all, against 2 from lodepng_get_raw_size.
        ulong num = w / 8U * bpp + ((w & 7U) * bpp + 7UL) / 8UL;
        result = h * num;
        return result;
    }

    internal static unsafe void lodepng_clear_text(LodePNGInfo* info) => LodePNGText_cleanup(info);

    internal static unsafe void lodepng_clear_itext(LodePNGInfo* info) => LodePNGIText_cleanup(info);

    /// <summary>
    /// color_tree_get returns a negative value for a color that is not present, so any index of 0
    /// or more counts as present.
    /// </summary>
    internal static unsafe int ColorTreeHas(ColorTree* tree, byte r, byte g, byte b, byte a) => color_tree_get(tree, r, g, b, a) >= 0 ? 1 : 0;

    internal static uint GetValueRequiredBits(byte value)
    {
        uint result;
        // 0 and 255 need one bit. Multiples of 85 are exactly the 2-bit levels scaled by 85, since
        // 255 / 3 = 85. Multiples of 17 are the 4-bit levels scaled by 17, since 255 / 15 = 17.
        // Examples: 170 gives 2, 34 gives 4, and 100 gives 8.
        if (value == 0 || value == byte.MaxValue)
            result = 1U;
        else if (value % 17 == 0)
            result = value % 85 == 0 ? 2U : 4U;
        else
            result = 8U;
        return result;
    }

    internal static byte PaethPredictor(short a, short b, short c)
    {
        byte result;
        // num is |p - c| for p = a + b - c, num1 is |p - a| = |b - c|, and num2 is |p - b| = |a -
        // c|. c is chosen only when it is strictly closest. Otherwise b wins only when strictly
        // closer than a, so ties go to a, then to b. Example: a 10, b 20, c 15 gives distances 5,
        // 5, 0 and returns 15.
        short num = (short)abs(a + b - c - c);
        short num1 = (short)abs(b - c);
        short num2 = (short)abs(a - c);
        result = num >= num1 || num >= num2 ? (num2 < num1 ? (byte)b : (byte)a) : (byte)c;
        return result;
    }

    /// <summary>
    /// Decodes to 8-bit RGBA. The next wrapper decodes to 8-bit RGB, and the _file variants do the
    /// same from a named file.
    /// </summary>
    internal static unsafe uint lodepng_decode32(byte** @out, uint* w, uint* h, byte* @in, ulong insize) => lodepng_decode_memory(@out, w, h, @in, insize, LodePNGColorType.LCT_RGBA, 8U);

    internal static unsafe uint lodepng_decode24(byte** @out, uint* w, uint* h, byte* @in, ulong insize) => lodepng_decode_memory(@out, w, h, @in, insize, LodePNGColorType.LCT_RGB, 8U);

    internal static unsafe uint lodepng_decode32_file(byte** @out, uint* w, uint* h, sbyte* filename) => lodepng_decode_file(@out, w, h, filename, LodePNGColorType.LCT_RGBA, 8U);

    internal static unsafe uint lodepng_decode24_file(byte** @out, uint* w, uint* h, sbyte* filename) => lodepng_decode_file(@out, w, h, filename, LodePNGColorType.LCT_RGB, 8U);

    /// <summary>
    /// The eight bytes are appended in this fixed order at the current end of out, ahead of
    /// anything appended later.
    /// </summary>
    internal static unsafe void WriteSignature(ucvector* @out)
    {
        ucvector_push_back(@out, 137);
        ucvector_push_back(@out, 80);
        ucvector_push_back(@out, 78);
        ucvector_push_back(@out, 71);
        ucvector_push_back(@out, 13);
        ucvector_push_back(@out, 10);
        ucvector_push_back(@out, 26);
        ucvector_push_back(@out, 10);
    }

    internal static float Log2Approx(float f)
    {
        float num1 = 0.0f;
        // Each division by 16 adds 4 to the result and each division by 2 adds 1. For inputs above
        // 1, this leaves f between 1 and 2.
        while ((double)f > 32.0)
        {
            num1 += 4f;
            f /= 16f;
        }
        while ((double)f > 2.0)
        {
            ++num1;
            f /= 2f;
        }
        // The cubic is the three-term series for ln(f) around 1, (f-1) - (f-1)^2/2 + (f-1)^3/3,
        // multiplied out. 1.4426950216293335 is 1/ln 2, which turns it into log2. Example: 100
        // becomes 6 plus f = 1.5625, and the series adds about 0.669, giving about 6.67 against an
        // exact 6.64.
        return (float)((double)num1 + 1.4426950216293335 * ((double)f * (double)f * (double)f / 3.0 - 3.0 * (double)f * (double)f / 2.0 + 3.0 * (double)f - 1.8333300352096558));
    }

    /// <summary>
    /// Encodes 8-bit RGBA pixels. The 24 variant takes 8-bit RGB, and the _file variants write the
    /// result to a named file.
    /// </summary>
    internal static unsafe uint lodepng_encode32(byte** @out, ulong* outsize, byte* image, uint w, uint h) => lodepng_encode_memory(@out, outsize, image, w, h, LodePNGColorType.LCT_RGBA, 8U);

    internal static unsafe uint lodepng_encode24(byte** @out, ulong* outsize, byte* image, uint w, uint h) => lodepng_encode_memory(@out, outsize, image, w, h, LodePNGColorType.LCT_RGB, 8U);

    internal static unsafe uint lodepng_encode32_file(sbyte* filename, byte* image, uint w, uint h) => lodepng_encode_file(filename, image, w, h, LodePNGColorType.LCT_RGBA, 8U);

    internal static unsafe uint lodepng_encode24_file(sbyte* filename, byte* image, uint w, uint h) => lodepng_encode_file(filename, image, w, h, LodePNGColorType.LCT_RGB, 8U);

    /// <summary>
    /// A negative size from lodepng_filesize gives 78. An empty file resizes buffer to 0 and returns 0 without
    /// reading, because element 0 of an empty vector cannot be taken.
    /// </summary>
    internal static unsafe uint LoadFile(std.ByteVector* buffer, std.String* filename)
    {
        int num = lodepng_filesize(StringCStr(filename));
        uint result;
        if (num < 0)
        {
            result = 78U;
        }
        else
        {
            // The buffer is sized before reading, so element 0 points at num bytes of room when
            // lodepng_buffer_file fills it.
            Resize(buffer, (ulong)num);
            result = num == 0 ? 0U : lodepng_buffer_file(ElementAt(buffer, 0UL), (ulong)num, StringCStr(filename));
        }
        return result;
    }

    internal static unsafe uint Decompress(std.ByteVector* @out, std.ByteVector* @in, LodePNGDecompressSettings* settings)
    {
        byte* pointer;
        // An empty vector has no element 0 whose address could be taken, so null is passed with
        // size 0. Compress, both Decode overloads and both Encode overloads use the same pattern.
        if (IsEmpty(@in))
            pointer = null;
        else
            pointer = ConstElementAt(@in, 0UL);
        return Decompress(@out, pointer, Size(@in), settings);
    }

    internal static unsafe uint Compress(std.ByteVector* @out, std.ByteVector* @in, LodePNGCompressSettings* settings)
    {
        byte* pointer;
        if (IsEmpty(@in))
            pointer = null;
        else
            pointer = ConstElementAt(@in, 0UL);
        return Compress(@out, pointer, Size(@in), settings);
    }

    internal static unsafe lodepng.State* CopyState(lodepng.State* self, lodepng.State* other)
    {
        lodepng_state_copy((LodePNGState*)self, (LodePNGState*)other);
        return self;
    }

    internal static unsafe uint Decode(std.ByteVector* @out, uint* w, uint* h, std.ByteVector* @in, LodePNGColorType colortype, uint bitdepth)
    {
        byte* pointer;
        if (IsEmpty(@in))
            pointer = null;
        else
            pointer = ConstElementAt(@in, 0UL);
        return Decode(@out, w, h, pointer, (ulong)(uint)Size(@in), colortype, bitdepth);
    }

    /// <summary>
    /// Forwards with the caller's decoder state, unlike the overload above, which names the color
    /// type and bit depth directly.
    /// </summary>
    internal static unsafe uint Decode(std.ByteVector* @out, uint* w, uint* h, lodepng.State* state, std.ByteVector* @in)
    {
        byte* pointer;
        if (IsEmpty(@in))
            pointer = null;
        else
            pointer = ConstElementAt(@in, 0UL);
        return Decode(@out, w, h, state, pointer, Size(@in));
    }

    internal static unsafe uint Encode(std.ByteVector* @out, std.ByteVector* @in, uint w, uint h, LodePNGColorType colortype, uint bitdepth)
    {
        uint result;
        // The input must hold at least the raw size for the given dimensions and format, or 84 is
        // returned before any encoding. Example: 2 x 2 RGBA at 8 bits needs (4 * 32 + 7) / 8 = 16
        // bytes. A 15-byte vector gets 84, and any longer vector passes.
        if (lodepng_get_raw_size_lct(w, h, colortype, bitdepth) > Size(@in))
        {
            result = 84U;
        }
        else
        {
            byte* pointer;
            if (IsEmpty(@in))
                pointer = null;
            else
                pointer = ConstElementAt(@in, 0UL);
            result = Encode(@out, pointer, w, h, colortype, bitdepth);
        }
        return result;
    }

    internal static unsafe uint Encode(std.String* filename, std.ByteVector* @in, uint w, uint h, LodePNGColorType colortype, uint bitdepth)
    {
        uint result;
        // Same size check as the in-memory Encode, made before the file overload of Encode is
        // called.
        if (lodepng_get_raw_size_lct(w, h, colortype, bitdepth) > Size(@in))
        {
            result = 84U;
        }
        else
        {
            byte* pointer;
            if (IsEmpty(@in))
                pointer = null;
            else
                pointer = ConstElementAt(@in, 0UL);
            result = Encode(filename, pointer, w, h, colortype, bitdepth);
        }
        return result;
    }

    internal static unsafe void Resize(std.ByteVector* self, ulong _Newsize)
    {
        Resize(self, _Newsize, 0);
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool IsEmpty(std.ByteVector* self) => Size(self) == 0UL;

    internal static unsafe void Destroy(std.hl* self) => Destroy((std.ho*)self);

    internal static unsafe std.ByteAllocator* Construct(std.ByteAllocator* self) => self;

    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe std.ByteAllocator* Assign(std.ByteAllocator* self, std.ByteAllocator* other) => self;

    internal static unsafe std.ByteIterator* Construct(std.ByteIterator* self, byte* _Ptr, std._Container_base_aux* _Pvector)
    {
        Construct((std.ByteIteratorBase*)self, _Ptr, _Pvector);
        return self;
    }

    internal static unsafe void Deallocate(std.ByteAllocator* self, byte* _Ptr, ulong count)
    {
        delete(_Ptr);
    }

    internal static unsafe byte* Allocate(std.ByteAllocator* self, ulong _Count) => AllocateBytes(_Count, 0);

    internal static unsafe std.hq* Construct(std.hq* self)
    {
        Construct((std.hs*)self);
        return self;
    }

    internal static unsafe std.hs* Construct(std.hs* self)
    {
        Construct((std._Iterator_base_aux*)self);
        return self;
    }

    /// <summary>
    /// ulong.MaxValue / 1 for one-byte elements; the check against 0 never triggers for this
    /// constant.
    /// </summary>
    internal static unsafe ulong MaxSize(std.ByteAllocator* self)
    {
        ulong maxItemsPerBlock = 18446744073709551615UL;
        if (0UL >= maxItemsPerBlock)
            maxItemsPerBlock = 1UL;
        return maxItemsPerBlock;
    }

    /// <summary>
    /// Returns self after moving, so offsets can be chained on the same iterator.
    /// </summary>
    internal static unsafe std.ByteIterator* AddOffset(std.ByteIterator* self, long _Off)
    {
        AddOffset((std.ByteIteratorBase*)self, _Off);
        return self;
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool NotEqual(std.ByteIteratorBase* self, std.ByteIteratorBase* _Right) => !Equal(self, _Right);

    internal static unsafe std.AuxContainerAllocator* Construct(std.AuxContainerAllocator* self, std.ByteAllocator* other) => self;

    internal static unsafe std.random_access_iterator_tag* IterCategory(std.random_access_iterator_tag* self, byte** iterator)
    {
        return self;
    }

    /// <summary>
    /// The default unchanged-type tag selects the overload further down, which just dereferences
    /// the byte iterator.
    /// </summary>
    internal static unsafe byte* CheckedBase(byte** _It)
    {
        return CheckedBase(_It, default);
    }

    internal static unsafe std.random_access_iterator_tag* IterCategory(std.random_access_iterator_tag* self, byte** first, byte** last)
    {
        return self;
    }

    internal static unsafe std._Scalar_ptr_iterator_tag PtrCategory(byte** first, byte** last)
    {
        return default;
    }

    internal static unsafe void DestroyRange(byte* _First, byte* _Last, std.ByteAllocator* _Al, std._Scalar_ptr_iterator_tag category)
    { }

    /// <summary>
    /// The undefined-move tag routes UninitializedMove to a plain copy through CopyUninitialized.
    /// </summary>
    internal static unsafe std._Undefined_move_tag MoveCategory(byte** iterator) => default;

    /// <summary>
    /// Bytes need no construction, so filling the raw memory with FillN is enough.
    /// </summary>
    internal static unsafe void UninitializedFill(byte* _First, ulong _Count, byte* _Val, std.ByteAllocator* allocator, std._Scalar_ptr_iterator_tag category, std._Range_checked_iterator_tag check)
    {
        FillN(_First, _Count, _Val);
    }

    internal static unsafe byte* CheckedBase(byte** _It, std._Unchanged_checked_iterator_base_type_tag tag) => *_It;

    internal static unsafe byte* UninitializedMove(byte* _First, byte* _Last, byte* _Dest, std.ByteAllocator* _Al, std._Undefined_move_tag moveCategory, std._Range_checked_iterator_tag check)
    {
        return CopyUninitialized(_First, _Last, _Dest, _Al);
    }

    internal static unsafe void Swap(byte* _Left, byte* _Right)
    {
        SwapValues(_Left, _Right);
    }

    internal static unsafe void SwapValues(byte* _Left, byte* _Right)
    {
        // When both pointers are the same address, the writes are skipped; swapping through the
        // temporary would leave the value unchanged anyway.
        if (_Left != _Right)
        {
            byte num = *_Left;
            *_Left = *_Right;
            *_Right = num;
        }
    }

    internal static unsafe uint ReadBitsLsbFirst(ulong* bitp, byte* bits, ulong nbits)
    {
        uint num1 = 0U;
        // The bit read at step index lands at bit position index, so the first bit read is least
        // significant. Example: bits 1, 1, 0 give 1 + 2 + 0 = 3, where ReadBitsMsbFirst gives 6.
        // C# masks uint shift counts to 5 bits, so nbits must stay at or below 32.
        for (ulong index = 0; index < nbits; ++index)
        {
            uint num2 = readBitFromStream(bitp, bits);
            num1 += num2 << (int)index;
        }
        return num1;
    }

    /// <summary>
    /// One step of a walk through a table read in pairs, at entry treepos*2 + bit, so bit has to be
    /// 0 or 1. The limit is half the value returned by Size.
    /// </summary>
    internal static unsafe int DecodeSymbolStep(j.__l2.Zlib.HuffmanTree* self, bool* decoded, uint* result, ulong* treepos, uint bit)
    {
        // The tree is a flat uint vector read in pairs, one pair per node. Size / 2 is therefore
        // both the node count and the threshold that separates symbol values from links to other
        // nodes.
        uint treeBitCount = (uint)Size((std.UIntVector*)self) / 2U;
        int num;
        if (*treepos >= treeBitCount)
        {
            // An out-of-range position gives 11 and leaves result, decoded and treepos untouched.
            num = 11;
        }
        else
        {
            *(int*)result = *(int*)ElementAt((std.UIntVector*)self, *treepos * 2UL + bit);
            *(sbyte*)decoded = *result < treeBitCount ? (sbyte)1 : (sbyte)0;
            uint position = *(byte*)decoded != 0 ? 0U : *result - treeBitCount;
            *treepos = position;
            num = 0;
        }
        return num;
    }

    internal static unsafe uint ReadBitsReversed(ulong* bitp, byte* bits, uint nbits)
    {
        uint num1 = 0U;
        // The index counts down from nbits - 1; when it wraps past 0 to a huge value, the loop
        // test fails and the loop ends. With nbits 0 the start value is already 4294967295, which
        // is not below 0, so the result is 0. The first bit read is most significant: bits 1, 0, 0
        // with nbits 3 give 4.
        for (ulong index = nbits - 1U; index < nbits; --index)
        {
            uint num2 = cis(bitp, bits);
            num1 += num2 << (int)index;
        }
        return num1;
    }

    /// <summary>
    /// Takes the raw color codes 0, 2, 3, 4 and 6. It returns 0 when the depth fits the code, 37
    /// when it does not, and 31 for any other code. Example: code 3 with depth 16 gives 37, and
    /// code 5 gives 31.
    /// </summary>
    internal static unsafe int CheckColorValidity(j.__l5.PNG* self, uint colorType, uint bd)
    {
        int result;
        switch (colorType)
        {
            case 0U:
                switch (bd)
                {
                    case 1U:
                    case 2U:
                    case 4U:
                    case 8U:
                    case 16U:
                        result = 0;
                        break;
                    default:
                        result = 37;
                        break;
                }
                break;
            case 2U:
            case 4U:
            case 6U:
                switch (bd)
                {
                    case 8U:
                    case 16U:
                        result = 0;
                        break;
                    default:
                        result = 37;
                        break;
                }
                break;
            case 3U:
                switch (bd)
                {
                    case 1U:
                    case 2U:
                    case 4U:
                    case 8U:
                        result = 0;
                        break;
                    default:
                        result = 37;
                        break;
                }
                break;
            default:
                result = 31;
                break;
        }
        return result;
    }

    internal static unsafe byte PaethPredictor(j.__l5.PNG* png, short a, short b, short c)
    {
        // pa, pb and pc are the distances from p to a, b and c, and ties go to a, then to b.
        // Example: a 100, b 50, c 60 gives p 90 and distances 10, 40, 30, so 100 is returned. The
        // chosen value is truncated to a byte.
        short p = (short)(a + b - c);
        short pa = (short)(p > a ? p - a : a - p);
        short pb = (short)(p > b ? p - b : b - p);
        short pc = (short)(p > c ? p - c : c - p);
        short predictor = pa <= pb && pa <= pc ? a : (pb <= pc ? b : c);
        return (byte)predictor;
    }

    internal static unsafe j.__l5.PNG* Construct(j.__l5.PNG* self)
    {
        // The PNG object begins with its Info part, so constructing and destroying a PNG act on
        // that part.
        Construct((j.__l5.PNG.Info*)self);
        return self;
    }

    internal static unsafe void Destroy(j.__l5.PNG* self) => Destroy((j.__l5.PNG.Info*)self);

    internal static unsafe j.__l2.Zlib.HuffmanTree* Construct(j.__l2.Zlib.HuffmanTree* self)
    {
        // The tree is a uint vector at its start, which is what DecodeSymbolStep reads through
        // Size and ElementAt.
        Construct((std.UIntVector*)self);
        return self;
    }

    internal static unsafe void Destroy(j.__l2.Zlib.HuffmanTree* self) => Destroy((std.UIntVector*)self);

    internal static unsafe void Destroy(std.iw* self) => Destroy((std.iy*)self);

    internal static unsafe std.UIntAllocator* Construct(std.UIntAllocator* self) => self;

    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe std.UIntAllocator* Assign(std.UIntAllocator* self, std.UIntAllocator* other) => self;

    internal static unsafe void Deallocate(std.UIntAllocator* self, uint* _Ptr, ulong count)
    {
        delete(_Ptr);
    }

    internal static unsafe uint* Allocate(std.UIntAllocator* self, ulong _Count) => AllocateUInts(_Count, 0);

    internal static unsafe std.UIntIterator* Construct(std.UIntIterator* self, uint* _Ptr, std._Container_base_aux* _Pvector)
    {
        Construct((std.UIntIteratorBase*)self, _Ptr, _Pvector);
        return self;
    }

    internal static unsafe std.UIntIterator* AddOffset(std.UIntIterator* self, long _Off)
    {
        AddOffset((std.UIntIteratorBase*)self, _Off);
        return self;
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool NotEqual(std.UIntIteratorBase* self, std.UIntIteratorBase* _Right) => !Equal(self, _Right);

    internal static unsafe ulong MaxSize(std.UIntAllocator* self)
    {
        // ulong.MaxValue / 4, the largest count of 4-byte elements whose total size fits in 64
        // bits. The zero check never triggers.
        ulong maxItemsPerBlock = 4611686018427387903UL;
        if (0UL >= maxItemsPerBlock)
            maxItemsPerBlock = 1UL;
        return maxItemsPerBlock;
    }

    internal static unsafe std.iz* Construct(std.iz* self)
    {
        Construct((std.ja*)self);
        return self;
    }

    internal static unsafe std.ja* Construct(std.ja* self)
    {
        Construct((std._Iterator_base_aux*)self);
        return self;
    }

    internal static unsafe std.AuxContainerAllocator* Construct(std.AuxContainerAllocator* self, std.UIntAllocator* other) => self;

    internal static unsafe std._Int_iterator_tag IntIteratorCategory(int* value)
    {
        return default;
    }

    internal static unsafe std.random_access_iterator_tag* IterCategoryAlt(std.random_access_iterator_tag* self, byte** iterator)
    {
        return self;
    }

    /// <summary>
    /// The default unchanged-type tag selects the dereferencing overload for uint iterators.
    /// </summary>
    internal static unsafe uint* CheckedBase(uint** _It)
    {
        return CheckedBase(_It, default);
    }

    internal static unsafe std.random_access_iterator_tag* IterCategory(std.random_access_iterator_tag* self, uint** first, uint** last)
    {
        return self;
    }

    internal static unsafe std._Scalar_ptr_iterator_tag PtrCategory(uint** first, uint** last)
    {
        return default;
    }

    internal static unsafe std._Undefined_move_tag MoveCategory(uint** iterator) => default;

    internal static unsafe void DestroyRange(uint* _First, uint* _Last, std.UIntAllocator* _Al, std._Scalar_ptr_iterator_tag category)
    { }

    /// <summary>
    /// uint elements need no construction, so FillN writes the value count times into the raw
    /// memory.
    /// </summary>
    internal static unsafe void UninitializedFill(uint* _First, ulong _Count, uint* _Val, std.UIntAllocator* allocator, std._Scalar_ptr_iterator_tag category, std._Range_checked_iterator_tag check)
    {
        FillN(_First, _Count, _Val);
    }

    /// <summary>
    /// The different-type tag selects the overload below, which hands the iterator to cmg instead
    /// of simply dereferencing it.
    /// </summary>
    internal static unsafe byte* CheckedBase(std.ByteIteratorBase* _It)
    {
        return CheckedBase(_It, default(std._Different_checked_iterator_base_type_tag));
    }

    internal static unsafe std._Scalar_ptr_iterator_tag PtrCategory(std.ByteIteratorBase* first, byte** last)
    {
        return default;
    }

    internal static unsafe uint* CheckedBase(uint** _It, std._Unchanged_checked_iterator_base_type_tag tag) => *_It;

    /// <summary>
    /// With the undefined-move tag, the elements are copied into the destination with
    /// CopyUninitialized.
    /// </summary>
    internal static unsafe uint* UninitializedMove(uint* _First, uint* _Last, uint* _Dest, std.UIntAllocator* _Al, std._Undefined_move_tag moveCategory, std._Range_checked_iterator_tag check)
    {
        return CopyUninitialized(_First, _Last, _Dest, _Al);
    }

    internal static unsafe byte* CheckedBase(std.ByteIteratorBase* _It, std._Different_checked_iterator_base_type_tag tag)
    {
        return cmg(_It);
    }

    internal static unsafe std.random_access_iterator_tag* IterCategory(std.random_access_iterator_tag* self, uint** iterator)
    {
        return self;
    }

    internal static unsafe byte* UncheckedBase(byte** _It)
    {
        return UncheckedBase(_It, default);
    }

    internal static unsafe std._Scalar_ptr_iterator_tag PtrCategoryAlt(byte** first, byte** last)
    {
        return default;
    }

    internal static unsafe byte* UncheckedBase(byte** _It, std._Unchanged_checked_iterator_base_type_tag tag) => *_It;

    /// <summary>
    /// The image buffer must come from malloc or realloc, because it is released with free.
    /// </summary>
    internal static unsafe void image_free(byte* _img) => free(_img);

    /// <summary>
    /// The png io pointer is cast straight to a C stream. This only makes sense for a png struct
    /// whose io pointer is an _iobuf*.
    /// </summary>
    internal static unsafe void FlushPngStream(png_struct_def* _png) => fflush((_iobuf*)png_get_io_ptr(_png));

    /// <summary>
    /// Stores the native path pointer in the first field without cloning it.
    /// </summary>
    internal static unsafe void Construct(Gdiplus.GraphicsPath* self, Gdiplus.GpPath* nativePath) => *(Gdiplus.GpPath**)self = nativePath;

    /// <summary>
    /// The HRESULT is kept as the object's first int.
    /// </summary>
    internal static unsafe ATL.CAtlException* Construct(ATL.CAtlException* self, int hr)
    {
        *(int*)self = hr;
        return self;
    }

    internal static unsafe int TermCriticalSection(ATL.CComCriticalSection* self)
    {
        // Always returns 0. No thread may own the critical section when it is deleted.
        DeleteCriticalSection((_RTL_CRITICAL_SECTION*)self);
        return 0;
    }

    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe ATL.BstrHolder* Construct(ATL.BstrHolder* self, ATL.BstrHolder* lp)
    {
        // The first 8 bytes of lp are passed to the base Construct, which decides how that value
        // is taken over.
        Construct((ATL.BstrBase*)self, *(long*)lp);
        return self;
    }

    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe ATL.UnknownPtr* Construct(ATL.UnknownPtr* self, ATL.UnknownPtr* lp)
    {
        // The IUnknown pointer stored in lp's first field is handed to the UnknownHolder
        // constructor.
        Construct((ATL.UnknownHolder*)self, *(IUnknown**)lp);
        return self;
    }

    internal static unsafe void Destroy(ATL.UnknownHolder* self) => Destroy((ATL.UnknownBase*)self);

    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe ATL.CComBSTR* Construct(ATL.CComBSTR* self, ATL.CComBSTR* src)
    {
        *(char**)self = CopyBstr(src);
        // AtlThrow runs only when the source held a string and the copy came back null. A null source
        // gives a null copy without error.
        if (!IsNull(src) && IsNull(self))
            AtlThrow(-2147024882);
        return self;
    }

    internal static unsafe char* CopyBstr(ATL.CComBSTR* self)
    {
        char* result;
        // A holder with no string returns null. Otherwise the copy takes the source's byte length
        // from SysStringByteLen, so embedded zero characters survive. The caller owns the new
        // BSTR.
        if (IsNull(self))
            result = null;
        else
            result = *(char**)self == null ? SysAllocStringByteLen(null, 0U) : SysAllocStringByteLen((sbyte*)*(char**)self, SysStringByteLen(*(char**)self));
        return result;
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool IsNull(ATL.CComBSTR* self) => *(long*)self == 0L;

    /// <summary>
    /// The first 16-bit field, the variant type, is set to 0 (VT_EMPTY) before InternalCopy copies into
    /// self. VariantCopy clears its destination first, so leftover bytes must not look like a live
    /// value.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe ATL.CComVariant* Construct(ATL.CComVariant* self, ATL.CComVariant* varSrc)
    {
        *(short*)self = 0;
        InternalCopy(self, (tagVARIANT*)varSrc);
        return self;
    }

    internal static unsafe int CopyVariant(ATL.CComVariant* self, tagVARIANT* pSrc)
    {
        // Returns the HRESULT from VariantCopy unchanged, which is 0 on success.
        return VariantCopy((tagVARIANT*)self, pSrc);
    }

    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe ATL.CHandle* Construct(ATL.CHandle* self, ATL.CHandle* h)
    {
        *(long*)self = 0L;
        // Detach empties h before Attach stores its handle in self. Ownership therefore moves, and
        // afterwards exactly one of the two objects holds the handle.
        Attach(self, Detach(h));
        return self;
    }

    /// <summary>
    /// Attach overwrites the stored handle without closing the old one, so self must be empty
    /// first, as the copy constructor above ensures.
    /// </summary>
    internal static unsafe void Attach(ATL.CHandle* self, void* h) => *(void**)self = h;

    internal static unsafe void* Detach(ATL.CHandle* self)
    {
        // Returns the handle and leaves self at 0; closing the handle becomes the caller's
        // responsibility.
        void* handle = *(void**)self;
        *(long*)self = 0L;
        return handle;
    }

    internal static unsafe ATL.CAtlReleaseManagedClassFactories* Construct(ATL.CAtlReleaseManagedClassFactories* self) => self;

    internal static unsafe ATL.UnknownHolder* Construct(ATL.UnknownHolder* self, IUnknown* lp)
    {
        Construct((ATL.UnknownBase*)self, lp);
        return self;
    }

    internal static unsafe int AppendText(a.FileNameBuffer* _Dest, char* _Source) => wcscat_s((char*)_Dest, 1024UL, _Source);

    /// <summary>
    /// There is nothing to tear down, so DeletingDestroy on a ThreadNode only frees memory when bit
    /// 0 of flags is set.
    /// </summary>
    internal static unsafe void Destroy(ThreadNode* self)
    { }

    /// <summary>
    /// Same flag rule as the other DeletingDestroy methods: bit 0 set frees with delete, and the
    /// returned pointer must not be used afterwards.
    /// </summary>
    internal static unsafe void* DeletingDestroy(Thread* self, uint flags)
    {
        Destroy(self);
        if ((flags & 1U) > 0U)
            delete(self);
        return self;
    }

    internal static unsafe void* DeletingDestroy(ThreadNode* self, uint flags)
    {
        Destroy(self);
        if ((flags & 1U) > 0U)
            delete(self);
        return self;
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool IsEmpty(std.du* self) => Size(self) == 0UL;

    internal static unsafe ThreadNode** Dereference(std.ThreadNodeIterator* self) => Dereference((std.ThreadNodeIteratorBase*)self);

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool NotEqual(std.ThreadNodeIteratorBase* self, std.ThreadNodeIteratorBase* _Right) => !Equal(self, _Right);

    internal static unsafe std.ThreadNodeIterator* Construct(std.ThreadNodeIterator* self, ThreadNode** _Ptr, std._Container_base_aux* _Pvector)
    {
        Construct((std.ThreadNodeIteratorBase*)self, _Ptr, _Pvector);
        return self;
    }

    /// <summary>
    /// Returns the same iterator after advancing it, so calls can be chained.
    /// </summary>
    internal static unsafe std.ThreadNodeIterator* Increment(std.ThreadNodeIterator* self)
    {
        Increment((std.ThreadNodeIteratorBase*)self);
        return self;
    }

    /// <summary>
    /// Moves back by negating the offset. Example: an offset of 3 becomes AddOffset(self, -3).
    /// </summary>
    internal static unsafe std.ThreadNodeIterator* SubtractOffset(std.ThreadNodeIterator* self, long _Off)
    {
        return AddOffset(self, -_Off);
    }

    internal static unsafe std.ThreadIterator* Construct(std.ThreadIterator* self, Thread** _Ptr, std._Container_base_aux* _Pvector)
    {
        Construct((std.ThreadIteratorBase*)self, _Ptr, _Pvector);
        return self;
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool NotEqual(std.ThreadIteratorBase* self, std.ThreadIteratorBase* _Right) => !Equal(self, _Right);

    internal static unsafe std.pu* Construct(std.pu* self)
    {
        Construct((std.pv*)self);
        return self;
    }

    internal static unsafe std.pv* Construct(std.pv* self)
    {
        Construct((std._Iterator_base_aux*)self);
        return self;
    }

    internal static unsafe std.ThreadNodeIterator* AddOffset(std.ThreadNodeIterator* self, long _Off)
    {
        AddOffset((std.ThreadNodeIteratorBase*)self, _Off);
        return self;
    }

    internal static unsafe std.ThreadIterator* AddOffset(std.ThreadIterator* self, long _Off)
    {
        AddOffset((std.ThreadIteratorBase*)self, _Off);
        return self;
    }

    internal static unsafe std.WStringIterator* AddOffset(std.WStringIterator* self, long _Off)
    {
        AddOffset((std.WStringIteratorBase*)self, _Off);
        return self;
    }

    internal static unsafe std.pw* Construct(std.pw* self)
    {
        Construct((std.px*)self);
        return self;
    }

    internal static unsafe std.px* Construct(std.px* self)
    {
        Construct((std._Iterator_base_aux*)self);
        return self;
    }

    internal static unsafe Thread** CheckedBase(Thread*** _It)
    {
        return CheckedBase(_It, default);
    }

    internal static unsafe std.random_access_iterator_tag* IterCategory(std.random_access_iterator_tag* self, Thread*** first, Thread*** last)
    {
        return self;
    }

    /// <summary>
    /// Pointer elements need no construction, so the fill is a plain FillN of the value.
    /// </summary>
    internal static unsafe void UninitializedFill(Thread** _First, ulong _Count, Thread** _Val, std.ThreadAllocator* allocator, std._Scalar_ptr_iterator_tag category, std._Range_checked_iterator_tag check)
    {
        FillN(_First, _Count, _Val);
    }

    internal static unsafe ThreadNode** CheckedBase(ThreadNode*** _It)
    {
        return CheckedBase(_It, default);
    }

    internal static unsafe std.random_access_iterator_tag* IterCategory(std.random_access_iterator_tag* self, ThreadNode*** first, ThreadNode*** last)
    {
        return self;
    }

    internal static unsafe void UninitializedFill(ThreadNode** _First, ulong _Count, ThreadNode** _Val, std.ThreadNodeAllocator* allocator, std._Scalar_ptr_iterator_tag category, std._Range_checked_iterator_tag check)
    {
        FillN(_First, _Count, _Val);
    }

    /// <summary>
    /// Thread and ThreadNode pointers take the undefined-move tag, which sends UninitializedMove to
    /// CopyUninitialized below.
    /// </summary>
    internal static unsafe std._Undefined_move_tag MoveCategory(Thread*** iterator) => default;

    internal static unsafe std._Undefined_move_tag MoveCategory(ThreadNode*** iterator) => default;

    /// <summary>
    /// std.WString takes the swap-move tag, a different tag from the undefined-move tag of the
    /// pointer, byte and uint element types.
    /// </summary>
    internal static unsafe std._Swap_move_tag MoveCategory(std.WString** iterator) => default;

    /// <summary>
    /// Builds the element in place at _Ptr from _Val through ConstructElementValue. The memory must
    /// already be allocated.
    /// </summary>
    internal static unsafe void ConstructElement(std.WStringAllocator* self, std.WString* _Ptr, std.WString* _Val)
    {
        ConstructElementValue(_Ptr, _Val);
    }

    internal static unsafe Thread** CheckedBase(Thread*** _It, std._Unchanged_checked_iterator_base_type_tag tag) => *_It;

    internal static unsafe ThreadNode** CheckedBase(ThreadNode*** _It, std._Unchanged_checked_iterator_base_type_tag tag) => *_It;

    internal static unsafe Thread** UninitializedMove(Thread** _First, Thread** _Last, Thread** _Dest, std.ThreadAllocator* _Al, std._Undefined_move_tag moveCategory, std._Range_checked_iterator_tag check)
    {
        return CopyUninitialized(_First, _Last, _Dest, _Al);
    }

    internal static unsafe ThreadNode** UninitializedMove(ThreadNode** _First, ThreadNode** _Last, ThreadNode** _Dest, std.ThreadNodeAllocator* _Al, std._Undefined_move_tag moveCategory, std._Range_checked_iterator_tag check)
    {
        return CopyUninitialized(_First, _Last, _Dest, _Al);
    }

    internal static unsafe std.random_access_iterator_tag* IterCategory(std.random_access_iterator_tag* self, Thread*** iterator)
    {
        return self;
    }

    internal static unsafe std.random_access_iterator_tag* IterCategory(std.random_access_iterator_tag* self, ThreadNode*** iterator)
    {
        return self;
    }

    internal static unsafe void Swap(std.WString* _Left, std.WString* _Right)
    {
        SwapValues(_Left, _Right);
    }

    internal static unsafe void SwapValues(std.WString* _Left, std.WString* _Right)
    {
        // Exchanges the two strings through the native WStringSwap export. Unlike the byte
        // SwapValues, this method does not check for equal pointers.
        WStringSwap(_Left, _Right);
    }
}
