// Stand-in declarations for the native code that 005_Dorsarix's Module1 calls and that is not in
// this source: Win32/OLE/CRT functions, STL/ATL container internals, DirectShow media-type and pin
// helpers, the VMR9 surfaces. Bodiless externs: no job reaches them, and a call would fail.
internal partial class Module1
{
    /// <summary>
    /// Each extern here has no DllImport, so none is bound to the Win32, OLE or CRT function it is
    /// named after. Handles and the BSTR are passed as int, where windows.h uses the pointer-sized
    /// HANDLE and BSTR types.
    /// </summary>
    internal static extern int CloseHandle(int handle);
    internal static extern unsafe void* CoTaskMemRealloc(void* pv, uint cb);
    internal static extern unsafe void InitializeCriticalSection(_RTL_CRITICAL_SECTION* section);
    internal static extern unsafe void EnterCriticalSection(_RTL_CRITICAL_SECTION* section);
    internal static extern unsafe void LeaveCriticalSection(_RTL_CRITICAL_SECTION* section);
    internal static extern unsafe void DeleteCriticalSection(_RTL_CRITICAL_SECTION* section);
    /// <summary>
    /// Returns int here, where the Win32 DispatchMessageW returns the pointer-sized LRESULT.
    /// </summary>
    internal static extern unsafe int DispatchMessageW(tagMSG* msg);
    internal static extern unsafe int InterlockedIncrement(int* addend);
    internal static extern unsafe int IsRectEmpty(tagRECT* rect);
    internal static extern int ResetEvent(int handle);
    internal static extern int SetEvent(int handle);
    internal static extern uint WaitForSingleObject(int handle, uint milliseconds);
    internal static extern unsafe char* SysAllocString(char* source);
    internal static extern unsafe char* SysAllocStringByteLen(sbyte* source, uint length);
    internal static extern uint SysStringByteLen(int bstr);
    internal static extern unsafe int VarCmp(tagVARIANT* left, tagVARIANT* right, uint lcid, uint flags);
    internal static extern unsafe int VariantClear(tagVARIANT* variant);
    internal static extern unsafe int VariantCopy(tagVARIANT* dest, tagVARIANT* source);
    internal static extern unsafe void VariantInit(tagVARIANT* variant);
    internal static extern void _invalid_parameter_noinfo();
    internal static extern unsafe int _vsnwprintf(char* dest, uint count, char* format, sbyte* args);
    internal static extern int abs(int value);
    internal static extern int labs(int value);
    internal static extern unsafe void* memcpy(void* dest, byte* source, uint count);
    internal static extern unsafe int wcscat_s(char* dest, uint size, char* source);
    internal static extern unsafe int wcscpy_s(char* dest, uint size, char* source);

    internal static extern unsafe std._Aux_cont* AllocateAuxContainers(uint count, void* hint);
    internal static extern unsafe ThreadNode** AllocateNodePointers(uint count, void* hint);
    internal static extern unsafe ATL.SurfacePtr* AllocateSurfacePointers(uint count, void* hint);
    internal static extern unsafe Thread** AllocateThreadPointers(uint count, void* hint);
    internal static extern unsafe IUnknown* AssignComPointer(IUnknown** pp, IUnknown* lp);
    internal static extern unsafe void ConstructSurfacePointer(ATL.SurfacePtrBase* self, IDirect3DSurface9* surface);
    internal static extern unsafe void CopyNativeBuffer(std.NativeBuffer* target, std.NativeBuffer* source);
    internal static extern unsafe void CopyNativeStream(std.NativeStream* target, std.NativeStream* source);
    internal static extern unsafe ATL.SurfacePtr* CopyUninitialized(ATL.SurfacePtr* first, ATL.SurfacePtr* last, ATL.SurfacePtr* dest, std.SurfacePtrAllocator* allocator);
    internal static extern unsafe ATL.SurfacePtr* CopyUninitializedElements(ATL.SurfacePtr* first, ATL.SurfacePtr* last, ATL.SurfacePtr* dest, std.SurfacePtrAllocator* allocator);
    internal static extern unsafe void DeleteSurfaces(CVMR9Allocator* self);
    internal static extern unsafe void FillUninitialized(ATL.SurfacePtr* first, uint count, ATL.SurfacePtr* value, std.SurfacePtrAllocator* allocator);
    internal static extern unsafe void FreeMediaType(_AMMediaType* mediaType);
    internal static extern unsafe std._Container_base_aux* GetIteratorContainer(std._Iterator_base_aux* self);
    internal static extern unsafe int IsPinConnected(IPin* pin, int* result);
    internal static extern unsafe void ReleaseDmoWrapperHolder(ATL.DmoWrapperHolder* self);
    internal static extern unsafe void ReleaseEnumFiltersHolder(ATL.EnumFiltersHolder* self);
    internal static extern unsafe void ReleaseEnumHolder(ATL.EnumHolder* self);
    internal static extern unsafe void ReleaseEnumMediaTypesHolder(ATL.EnumMediaTypesHolder* self);
    internal static extern unsafe void ReleaseEnumMonikerHolder(ATL.EnumMonikerHolder* self);
    internal static extern unsafe void ReleaseEnumPinsHolder(ATL.EnumPinsHolder* self);
    internal static extern unsafe void ReleaseMonikerHolder(ATL.MonikerHolder* self);
    internal static extern unsafe void ReleasePinHolder(ATL.PinHolder* self);
    internal static extern unsafe void ReleasePropertyBagHolder(ATL.PropertyBagHolder* self);
    internal static extern unsafe void ReleaseSurfacePointer(ATL.SurfacePtrBase* self);
    internal static extern unsafe void ReleaseSurfaceStorageBase(std.SurfaceVectorStorageBase* self);
    internal static extern void ThrowNodeLengthError();
    internal static extern void ThrowVectorLengthError();

    internal static extern unsafe void DestroyNodeRange(std.ThreadNodeVector* self, int first, int last);
    internal static extern unsafe bool axg(std._Iterator_base_aux* self, std._Iterator_base_aux* right);
    internal static extern unsafe void axh(std._Iterator_base_aux* self);
    internal static extern unsafe void axi(std._Iterator_base_aux* self, std._Container_base_aux* container);
    internal static extern unsafe bool axl(std._Iterator_base_aux* self);
    internal static extern void AtlThrow(int hr);
    internal static extern unsafe void ReleaseContainerBase(std.ContainerBase* self);
    internal static extern void ThrowElementVectorLengthError();
    internal static extern unsafe void DestroyElements(std.ElementPointer* first, std.ElementPointer* last, std.NativeBuffer* allocator);
    internal static extern unsafe std.ElementPointer* AllocateElements(uint count, int unused);
    internal static extern unsafe void AssignBstr(ATL.BstrBase* self, int value);
    internal static extern unsafe void ReleaseUnknown(ATL.UnknownBase* self);
    internal static extern unsafe void SetUnknown(ATL.UnknownBase* self, IUnknown* value);
    internal static extern unsafe void DestroyThread(Thread* self);
    internal static extern unsafe void InitializeThreadNodeIterator(std.ThreadNodeIterator* self, int ptr, std._Container_base_aux* container);
    internal static extern unsafe ThreadNode** DereferenceThreadNodeIterator(std.ThreadNodeIteratorBase* self);
    internal static extern unsafe bool ThreadNodeIteratorEqual(std.ThreadNodeIteratorBase* self, std.ThreadNodeIteratorBase* right);
    internal static extern unsafe void InitializeThreadIterator(std.ThreadIterator* self, int ptr, std._Container_base_aux* container);
    internal static extern unsafe void FillUninitialized(Thread** first, uint count, Thread** value, std.ThreadAllocator* allocator);
    internal static extern unsafe void DestroyElementValue(std.ElementPointer* self);
    internal static extern unsafe void AssignElement(std.ElementPointer* dest, std.ElementPointer* source);
}
