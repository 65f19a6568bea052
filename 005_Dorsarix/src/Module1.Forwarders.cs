/// <summary>
/// Calls whose form differs from the member that exists: each hands on to that member.
/// </summary>
internal partial class Module1
{
	internal unsafe static void delete(void* h) => delete(h, null);

	internal unsafe static void DestroyThreadElements(Thread** _First, Thread** _Last, std.ThreadAllocator* _Al) => DestroyThreadElements(_First, _Last, _Al, default);

	internal unsafe static void DestroyNodeElements(ThreadNode** _First, ThreadNode** _Last, std.ThreadNodeAllocator* _Al) => DestroyNodeElements(_First, _Last, _Al, default);

	internal unsafe static void DestroyRange(ATL.SurfacePtr* _First, ATL.SurfacePtr* _Last, std.SurfacePtrAllocator* _Al) => DestroyRange(_First, _Last, _Al, default(std._Nonscalar_ptr_iterator_tag));

	internal unsafe static int SendMessage(int hWnd, uint Msg, uint wParam, int lParam) => SendMessage((HWND__*)hWnd, Msg, wParam, lParam);

	internal unsafe static char* SysAllocStringByteLen(int psz, uint len) => SysAllocStringByteLen((sbyte*)psz, len);

	/// <summary>Video.Lock/Unlock reach the allocator lock through these int forms.</summary>
	internal unsafe static void LockAllocator(int allocator) => LockAllocator((CVMR9Allocator*)allocator);

	internal unsafe static void UnlockAllocator(int allocator) => UnlockAllocator((CVMR9Allocator*)allocator);
}
