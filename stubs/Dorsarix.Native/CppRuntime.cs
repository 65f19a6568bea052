// Stand-in declarations for the Microsoft C/C++ runtime and C++/CLI support types (msvcrt, msvcp,
// msvcm: std containers and iterators, exceptions, locale, module start-up) that the native halves
// of 004_Dorsarix and 005_Dorsarix name. All are opaque: only code that no job reaches uses them.
internal struct GcRoot { }
internal struct _iobuf { }
internal struct _s__ThrowInfo { }
internal struct _SETJMP_FLOAT128 { }
internal enum __enative_startup_state { __uninitialized }

namespace CrtImplementationDetails
{
    internal struct LanguageSupport { }
    internal struct ThisModule { }
    internal static class Progress { internal enum State { __uninitialized } }
}

namespace a
{
    internal struct FileNameBuffer { }
    internal struct PathBuffer { }
}

namespace std
{
    internal struct _Aux_cont { }
    internal struct _Container_base_aux { }
    internal struct _Different_checked_iterator_base_type_tag { }
    internal struct _Fac_node { }
    internal struct _Int_iterator_tag { }
    internal struct _Iterator_base_aux { }
    internal struct _Nonscalar_ptr_iterator_tag { }
    internal struct _Range_checked_iterator_tag { }
    internal struct _Scalar_ptr_iterator_tag { }
    internal struct _Swap_move_tag { }
    internal struct _Unchanged_checked_iterator_base_type_tag { }
    internal struct _Undefined_move_tag { }
    internal struct random_access_iterator_tag { }
    /// <summary>
    /// Empty here, unlike the C++ std::exception, which has a virtual what() that returns a
    /// message.
    /// </summary>
    internal struct exception { }
    internal struct locale { internal struct facet { } }
    internal struct String { }
    internal struct bl { }
    internal struct du { }
    internal struct ThreadAllocator { }
    internal struct dy { }
    internal struct ThreadNodeAllocator { }
    internal struct ec { }
    internal struct ed { }
    internal struct ee { }
    internal struct AuxContainerAllocator { }
    internal struct WStringIteratorBase { }
    internal struct WString { }
    internal struct WStringAllocator { }
    internal struct ep { }
    internal struct WStringIterator { }
    internal struct er { }
    internal struct es { }
    internal struct et { }
    internal struct eu { }
    internal struct ByteIteratorBase { }
    internal struct ByteVector { }
    internal struct ByteIterator { }
    internal struct ByteAllocator { }
    internal struct hl { }
    internal struct ho { }
    internal struct hq { }
    internal struct hs { }
    internal struct UIntIteratorBase { }
    internal struct UIntVector { }
    internal struct UIntAllocator { }
    internal struct iw { }
    internal struct UIntIterator { }
    internal struct iy { }
    internal struct iz { }
    internal struct ja { }
    internal struct ThreadIteratorBase { }
    internal struct ThreadNodeIteratorBase { }
    internal struct ThreadNodeIterator { }
    internal struct ThreadIterator { }
    internal struct pu { }
    internal struct pv { }
    internal struct pw { }
    internal struct px { }
}

namespace ATL
{
    internal struct CAtlException { }
    internal struct CAtlReleaseManagedClassFactories { }
    /// <summary>
    /// Empty here, unlike ATL's CComBSTR, which holds a BSTR and frees it when destroyed.
    /// </summary>
    internal struct CComBSTR { }
    internal struct CComCriticalSection { }
    internal struct CComVariant { }
    internal struct CHandle { }
    internal struct BstrHolder { }
    internal struct UnknownPtr { }
    internal struct UnknownHolder { }
    internal struct BstrBase { }
    internal struct UnknownBase { }
}
