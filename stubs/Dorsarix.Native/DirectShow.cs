// Stand-in declarations for the DirectShow, VMR9 and Direct3D 9 types (strmif.h, vmr9.h, d3d9.h,
// the DirectShow base classes) and the STL/ATL helpers that the native half of 005_Dorsarix names.
// Opaque: only code that no job reaches uses them.
internal struct IBaseFilter { }
internal struct IPin { }
internal struct IEnumPins { }
internal struct IEnumFilters { }
internal struct IEnumMediaTypes { }
internal struct IMoniker { }
internal struct IEnumMoniker { }
internal struct IPropertyBag { }
internal struct IDMOWrapperFilter { }
internal struct IVMRSurfaceAllocator9 { }
internal struct IVMRImagePresenter9 { }
/// <summary>
/// Empty in this stub, unlike the AM_MEDIA_TYPE of strmif.h, which holds the major type, subtype,
/// format type, sample size and a pointer to the format block.
/// </summary>
internal struct _AMMediaType { }
internal struct tagVIDEOINFOHEADER { }
/// <summary>
/// Has no members here, unlike the PIN_DIRECTION of strmif.h, which defines PINDIR_INPUT and
/// PINDIR_OUTPUT.
/// </summary>
internal enum _PinDirection { }
internal struct _GUID { }
public struct IDirect3DDevice9 { }
public struct IDirect3DTexture9 { }
internal struct IDirect3DSurface9 { }
internal struct D3DXFLOAT16 { }
internal struct CVMR9Allocator { }
internal struct CCritSec { }
internal struct CAutoLock { }
internal struct Event { }
internal struct MatchPinName { }
internal struct MatchPinDirectionAndConnection { }
internal struct MatchPinDirectionAndCategory { }

namespace std
{
    internal struct ContainerBase { }
    internal struct ContainerHolder { }
    internal struct ElementPointer { }
    internal struct IteratorBaseWrapper { }
    internal struct IteratorResult { }
    internal struct IteratorWrapper { }
    internal struct SurfaceConstIterator { }
    internal struct SurfaceIterator { }
    internal struct SurfaceIteratorAuxBase { }
    internal struct SurfaceIteratorBase { }
    internal struct SurfacePtrAllocator { }
    internal struct SurfaceVector { }
    internal struct SurfaceVectorStorage { }
    internal struct SurfaceVectorStorageBase { }
    internal struct ThreadNodeVector { }
    internal struct ThreadVector { }
    internal struct VectorBase { }
    internal struct VectorIterator { }
    internal struct fg { }
    internal struct forward_iterator_tag { }
}

namespace ATL
{
    internal struct CRegKey { }
    internal struct ComBstr { }
    internal struct CounterSlot { }
    internal struct DmoWrapperHolder { }
    internal struct DmoWrapperRef { }
    internal struct EnumFiltersHolder { }
    internal struct EnumFiltersRef { }
    internal struct EnumHolder { }
    internal struct EnumMediaTypesHolder { }
    internal struct EnumMediaTypesRef { }
    internal struct EnumMonikerHolder { }
    internal struct EnumMonikerRef { }
    internal struct EnumPinsHolder { }
    internal struct EnumPinsRef { }
    internal struct EnumRef { }
    internal struct FlagSlot { }
    internal struct HandleSlot { }
    internal struct ListSlot { }
    internal struct MonikerHolder { }
    internal struct MonikerRef { }
    internal struct PinHolder { }
    internal struct PinRef { }
    internal struct PropertyBagHolder { }
    internal struct PropertyBagRef { }
    internal struct FilterPtr { }
    internal struct FilterHolder { }
    internal struct EnumMonikerPtr { }
    internal struct EnumPtr { }
    internal struct MonikerPtr { }
    internal struct PropertyBagPtr { }
    internal struct EnumFiltersPtr { }
    internal struct EnumPinsPtr { }
    internal struct PinPtr { }
    internal struct EnumMediaTypesPtr { }
    internal struct DmoWrapperPtr { }
    internal struct SurfacePtr { }
    internal struct SurfacePtrBase { }
}
