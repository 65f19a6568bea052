// Stand-in declarations for the Microsoft C/C++ runtime and C++/CLI support types (msvcrt, msvcp,
// msvcm: std containers and iterators, exceptions, locale, module start-up) that the native half
// of 004_Dorsarix names. All are opaque: only code that no job reaches uses them.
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

namespace d
{
    internal struct eg { }
    internal struct lb { }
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
    internal struct exception { }
    internal struct locale { internal struct facet { } }
    internal struct ap { }
    internal struct bl { }
    internal struct du { }
    internal struct dv { }
    internal struct dy { }
    internal struct dz { }
    internal struct ec { }
    internal struct ed { }
    internal struct ee { }
    internal struct ef { }
    internal struct ej { }
    internal struct ek { }
    internal struct em { }
    internal struct ep { }
    internal struct eq { }
    internal struct er { }
    internal struct es { }
    internal struct et { }
    internal struct eu { }
    internal struct gt { }
    internal struct gx { }
    internal struct hh { }
    internal struct hi { }
    internal struct hl { }
    internal struct ho { }
    internal struct hq { }
    internal struct hs { }
    internal struct iq { }
    internal struct ir { }
    internal struct it { }
    internal struct iw { }
    internal struct ix { }
    internal struct iy { }
    internal struct iz { }
    internal struct ja { }
    internal struct pq { }
    internal struct pr { }
    internal struct ps { }
    internal struct pt { }
    internal struct pu { }
    internal struct pv { }
    internal struct pw { }
    internal struct px { }
}

namespace ATL
{
    internal struct CAtlException { }
    internal struct CAtlReleaseManagedClassFactories { }
    internal struct CComBSTR { }
    internal struct CComCriticalSection { }
    internal struct CComVariant { }
    internal struct CHandle { }
    internal struct jl { }
    internal struct jq { }
    internal struct jr { }
    internal struct kc { }
    internal struct kd { }
}
