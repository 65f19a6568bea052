/*
 * Implements pointer vectors, checked iterators and helpers for native DirectShow and Direct3D 9
 * code, all by reading and writing fixed byte offsets. Two kinds of vector are handled: one holds
 * thread-node pointers and one holds Direct3D surface smart pointers. Both use the same layout: an
 * allocator at byte 8, then three 4-byte pointers at 12, 16 and 20 for buffer start, end of used
 * elements and end of capacity. Sizes are byte differences shifted right by 2. Iterators keep a
 * container link at offset 0 and an element address at offset 4, and dereferencing or moving one
 * is checked against the container's start and used end. The file also wraps critical-section
 * locking, bounded wide-string measuring and formatting, media-type format blocks and letterbox
 * arithmetic.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualC;
using Microsoft.Win32;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Data.Common;
using System.Data.SqlTypes;
using ATL;
using std;

internal partial class Module1
{
	/// <summary>
	/// Sets up an empty thread-node vector with room for _Capacity pointers. Returns false, leaving
	/// start, used end and capacity end all null, when _Capacity is zero. Otherwise returns true.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool ReserveStorage(std.ThreadNodeVector* h, uint _Capacity)
	{
		*(int*)((byte*)h + 12) = 0;
		*(int*)((byte*)h + 16) = 0;
		*(int*)((byte*)h + 20) = 0;
		bool result;
		if (_Capacity == 0u)
		{
			result = false;
		}
		else
		{
			// GetCapacityLimit yields 1073741823 elements, the largest count whose 4-byte slots
			// fit in 32-bit address arithmetic. Larger requests go to the length-error path
			// instead of being allocated.
			if (GetCapacityLimit(h) < _Capacity)
			{
				ThrowNodeLengthError();
			}
			else
			{
				*(int*)((byte*)h + 12) = (int)AllocateNodeBuffer((std.ThreadNodeAllocator*)((byte*)h + 8), _Capacity);
				*(int*)((byte*)h + 16) = *(int*)((byte*)h + 12);
				*(int*)((byte*)h + 20) = *(int*)((byte*)h + 12) + (int)_Capacity * 4;
			}
			// After allocation, start and used end are equal and capacity end is start plus
			// _Capacity*4. For example, capacity 3 at address 1000 gives start 1000, used end 1000
			// and capacity end 1012: an empty vector with three free slots.
			result = true;
		}
		return result;
	}

	/// <summary>
	/// Destroys the live elements in [start, used end) before freeing the buffer. Then it nulls all
	/// three pointers, so a second call finds start null and does nothing.
	/// </summary>
	internal unsafe static void ReleaseStorage(std.ThreadNodeVector* h)
	{
		if (*(int*)((byte*)h + 12) != 0)
		{
			// Destruction must run before FreeNodeBuffer, because the element range points into
			// the buffer being freed.
			DestroyNodeRange(h, (ThreadNode**)(*(int*)((byte*)h + 12)), (ThreadNode**)(*(int*)((byte*)h + 16)));
			// The count passed is the full capacity, (capacity end − start) >> 2, not the number
			// of used elements.
			FreeNodeBuffer((std.ThreadNodeAllocator*)((byte*)h + 8), (ThreadNode**)(*(int*)((byte*)h + 12)), (uint)(*(int*)((byte*)h + 20) - *(int*)((byte*)h + 12) >> 2));
		}
		*(int*)((byte*)h + 12) = 0;
		*(int*)((byte*)h + 16) = 0;
		*(int*)((byte*)h + 20) = 0;
	}

	/// <summary>
	/// The allocator keeps no state of its own, so getting or assigning it returns the same pointer
	/// unchanged.
	/// </summary>
	internal unsafe static std.ThreadNodeAllocator* GetAllocator(std.ThreadNodeAllocator* h)
	{
		return h;
	}

	[SpecialName]
	internal unsafe static std.ThreadNodeAllocator* AssignAllocator(std.ThreadNodeAllocator* h, std.ThreadNodeAllocator* s)
	{
		return h;
	}

	/// <summary>
	/// Each Initialize*Slot helper zeroes the single pointer-sized field at offset 0, so the holder
	/// starts out owning nothing. The int argument is not read.
	/// </summary>
	internal unsafe static ATL.CounterSlot* InitializeCounterSlot(ATL.CounterSlot* h, int nNull)
	{
		*(int*)h = 0;
		return h;
	}

	internal unsafe static ATL.FilterHolder* InitializeFilterHolder(ATL.FilterHolder* h, int nNull)
	{
		*(int*)h = 0;
		return h;
	}

	/// <summary>
	/// Negation of FilterMatches, the raw comparison of the held pointer with pT.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool FilterDiffers(ATL.FilterHolder* h, IBaseFilter* pT)
	{
		bool result;
		if (FilterMatches(h, pT))
		{
			result = false;
		}
		else
		{
			result = true;
		}
		return result;
	}

	internal unsafe static ATL.ListSlot* InitializeListSlot(ATL.ListSlot* h, int nNull)
	{
		*(int*)h = 0;
		return h;
	}

	internal unsafe static ATL.FlagSlot* InitializeFlagSlot(ATL.FlagSlot* h)
	{
		*(int*)h = 0;
		return h;
	}

	internal unsafe static ATL.HandleSlot* InitializeHandleSlot(ATL.HandleSlot* h, int nNull)
	{
		*(int*)h = 0;
		return h;
	}

	/// <summary>
	/// The element count is ignored, because delete frees the whole block through _Ptr.
	/// </summary>
	internal unsafe static void ReleaseContainerBuffer(std.AuxContainerAllocator* h, std._Aux_cont* _Ptr, uint __unnamed001)
	{
		delete(_Ptr);
	}

	/// <summary>
	/// Returns the limit from the allocator stored at byte 8 of the vector.
	/// </summary>
	internal unsafe static uint GetMaxThreadCount(std.ThreadVector* h)
	{
		return GetThreadMaxCount((std.ThreadAllocator*)((byte*)h + 8));
	}

	internal unsafe static void DestroyThreadRange(std.ThreadVector* h, Thread** _First, Thread** _Last)
	{
		DestroyThreadElements(_First, _Last, (std.ThreadAllocator*)((byte*)h + 8));
	}

	internal unsafe static void FreeThreadBuffer(std.ThreadAllocator* h, Thread** _Ptr, uint __unnamed001)
	{
		delete(_Ptr);
	}

	/// <summary>
	/// The null second argument means the buffer comes from fresh allocation rather than a
	/// placement address.
	/// </summary>
	internal unsafe static Thread** AllocateThreadBuffer(std.ThreadAllocator* h, uint _Count)
	{
		return AllocateThreadPointers(_Count, null);
	}

	/// <summary>
	/// This limit is the bound that ReserveStorage checks before it allocates.
	/// </summary>
	internal unsafe static uint GetCapacityLimit(std.ThreadNodeVector* h)
	{
		return GetNodeMaxCount((std.ThreadNodeAllocator*)((byte*)h + 8));
	}

	/// <summary>
	/// Forwards to DestroyNodeElements with the vector's allocator at byte 8.
	/// </summary>
	internal unsafe static void DestroyNodeRange(std.ThreadNodeVector* h, ThreadNode** _First, ThreadNode** _Last)
	{
		DestroyNodeElements(_First, _Last, (std.ThreadNodeAllocator*)((byte*)h + 8));
	}

	internal unsafe static void FreeNodeBuffer(std.ThreadNodeAllocator* h, ThreadNode** _Ptr, uint __unnamed001)
	{
		delete(_Ptr);
	}

	internal unsafe static ThreadNode** AllocateNodeBuffer(std.ThreadNodeAllocator* h, uint _Count)
	{
		return AllocateNodePointers(_Count, null);
	}

	/// <summary>
	/// True only when the pointer stored at offset 0 is the same address as pT. No COM identity
	/// query is made.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool FilterMatches(ATL.FilterHolder* h, IBaseFilter* pT)
	{
		bool result;
		if ((nint)(uint)(*(int*)h) == (nint)pT)
		{
			result = true;
		}
		else
		{
			result = false;
		}
		return result;
	}

	internal unsafe static std._Aux_cont* AllocateContainerBuffer(std.AuxContainerAllocator* h, uint _Count)
	{
		return AllocateAuxContainers(_Count, null);
	}

	internal unsafe static uint GetThreadMaxCount(std.ThreadAllocator* h)
	{
		// 4294967295 / 4 = 1073741823, the largest number of 4-byte elements whose byte size still
		// fits in a uint. The comparison with 1 sets a minimum result of 1.
		uint num = unchecked(4294967295u/4u);
		return (num <= 1u) ? 1u : num;
	}

	internal unsafe static uint GetNodeMaxCount(std.ThreadNodeAllocator* h)
	{
		uint num = unchecked(4294967295u/4u);
		return (num <= 1u) ? 1u : num;
	}

	/// <summary>
	/// The destination is treated as a buffer of 260 wide characters. wcscpy_s reports an error
	/// rather than writing past that size.
	/// </summary>
	internal unsafe static int CopyWideStringSafe(a.PathBuffer* _Dest, char* _Source)
	{
		return wcscpy_s((char*)_Dest, 260u, _Source);
	}

	internal unsafe static std.AuxContainerAllocator* AssignThreadAllocator(std.AuxContainerAllocator* h, std.ThreadAllocator* s)
	{
		return h;
	}

	internal unsafe static std.AuxContainerAllocator* AssignNodeAllocator(std.AuxContainerAllocator* h, std.ThreadNodeAllocator* s)
	{
		return h;
	}

	/// <summary>
	/// Returns an empty tag value, used only to select the overload for scalar pointer elements.
	/// </summary>
	internal unsafe static std._Scalar_ptr_iterator_tag GetThreadPtrIteratorTag(Thread*** h, Thread*** s)
	{
		return default(std._Scalar_ptr_iterator_tag);
	}

	internal unsafe static void DestroyThreadElements(Thread** _First, Thread** _Last, std.ThreadAllocator* _Al, std._Scalar_ptr_iterator_tag __unnamed003)
	{
	}

	internal unsafe static std._Scalar_ptr_iterator_tag GetNodePtrIteratorTag(ThreadNode*** h, ThreadNode*** s)
	{
		return default(std._Scalar_ptr_iterator_tag);
	}

	internal unsafe static void DestroyNodeElements(ThreadNode** _First, ThreadNode** _Last, std.ThreadNodeAllocator* _Al, std._Scalar_ptr_iterator_tag __unnamed003)
	{
	}

	/// <summary>
	/// Records which container this auxiliary object belongs to, by storing _Pcont at offset 0.
	/// GetBoundContainer reads it back.
	/// </summary>
	internal unsafe static std._Aux_cont* BindContainerAux(std._Aux_cont* h, std._Container_base_aux* _Pcont)
	{
		*(int*)h = (int)_Pcont;
		return h;
	}

	/// <summary>
	/// Deletion paired with placement construction: the memory belongs to the caller, so nothing is
	/// freed.
	/// </summary>
	internal unsafe static void delete(void* h, void* s)
	{
	}

	/// <summary>
	/// Placement form: returns _Where unchanged, so ConstructElementValue builds the element in the
	/// vector slot it was given.
	/// </summary>
	internal unsafe static void* PlacementAllocate(uint __unnamed000, void* _Where)
	{
		return _Where;
	}

	internal unsafe static std._Container_base_aux* GetContainerAux(std._Container_base_aux* h)
	{
		return h;
	}

	internal unsafe static void DestroyContainerAux(std._Container_base_aux* h)
	{
	}

	/// <summary>
	/// Wraps the C runtime labs for an int argument.
	/// </summary>
	internal static int AbsoluteValue(int _X)
	{
		return labs(_X);
	}

	/// <summary>
	/// An identity cast used to turn an interface pointer into IUnknown*. No reference count
	/// changes.
	/// </summary>
	internal unsafe static IUnknown* CastToUnknown(IUnknown* h)
	{
		return h;
	}

	internal unsafe static int DispatchMessage(tagMSG* lpMsg)
	{
		return DispatchMessageW(lpMsg);
	}

	internal unsafe static int SendMessage(HWND__* hWnd, uint Msg, uint wParam, int lParam)
	{
		return SendMessageW(hWnd, Msg, wParam, lParam);
	}

	/// <summary>
	/// The CastToUnknown call's result is discarded; the same interface pointer comes back
	/// unchanged.
	/// </summary>
	internal unsafe static IVMRSurfaceAllocator9* GetSurfaceAllocatorRef(IVMRSurfaceAllocator9* h)
	{
		CastToUnknown((IUnknown*)h);
		return h;
	}

	internal unsafe static IVMRImagePresenter9* GetImagePresenterRef(IVMRImagePresenter9* h)
	{
		CastToUnknown((IUnknown*)h);
		return h;
	}

	/// <summary>
	/// Releasing the allocator for any dwID deletes all surfaces this allocator owns, then reports
	/// success with 0.
	/// </summary>
	internal unsafe static int NotifyAllocatorRelease(CVMR9Allocator* h, uint dwID)
	{
		DeleteSurfaces(h);
		return 0;
	}

	internal unsafe static int NotifyAllocatorUser(CVMR9Allocator* h, uint dwUserID)
	{
		return 0;
	}

	internal unsafe static void DestroySurfacePtr(ATL.SurfacePtr* h)
	{
		ReleaseSurfacePointer((ATL.SurfacePtrBase*)h);
	}

	/// <summary>
	/// Atomically bumps the reference count at byte 96 of the allocator object and returns the new
	/// value.
	/// </summary>
	internal unsafe static uint IncrementRefCount(CVMR9Allocator* h)
	{
		return (uint)InterlockedIncrement((int*)((byte*)h + 96));
	}

	/// <summary>
	/// The allocator's critical section sits at byte 72. Every LockAllocator must be matched by
	/// UnlockAllocator on the same thread.
	/// </summary>
	internal unsafe static void LockAllocator(CVMR9Allocator* h)
	{
		EnterSection((CCritSec*)((byte*)h + 72));
	}

	internal unsafe static void UnlockAllocator(CVMR9Allocator* h)
	{
		LeaveSection((CCritSec*)((byte*)h + 72));
	}

	/// <summary>
	/// Number of used elements: (used end − start) &gt;&gt; 2. For example, 12 bytes of used range
	/// gives 3.
	/// </summary>
	internal unsafe static uint GetVectorSize(std.SurfaceVector* h)
	{
		return (uint)(*(int*)((byte*)h + 16) - *(int*)((byte*)h + 12) >> 2);
	}

	internal unsafe static ATL.SurfacePtr* GetVectorItemAt(std.SurfaceVector* h, uint _Pos)
	{
		// Indexes at or past the used size, not the capacity, go to _invalid_parameter_noinfo.
		if (_Pos >= GetVectorSize(h))
		{
			_invalid_parameter_noinfo();
		}
		// Element address is start + pos*4. For example, pos 2 with start 1000 gives 1008.
		return (ATL.SurfacePtr*)(*(int*)((byte*)h + 12) + (int)(_Pos * 4u));
	}

	internal unsafe static ATL.SurfacePtr* InitializeSurfacePtr(ATL.SurfacePtr* h)
	{
		ClearSurfacePointer((ATL.SurfacePtrBase*)h);
		return h;
	}

	/// <summary>
	/// Stores lp into the smart pointer only when it differs from the pointer already held.
	/// Assigning the same pointer again just returns it, without calling AssignComPointer.
	/// </summary>
	internal unsafe static IDirect3DSurface9* ConstructSurfaceAt(ATL.SurfacePtr* h, IDirect3DSurface9* lp)
	{
		IDirect3DSurface9* result;
		if (SurfaceDiffers((ATL.SurfacePtrBase*)h, lp))
		{
			result = (IDirect3DSurface9*)AssignComPointer((IUnknown**)h, (IUnknown*)lp);
		}
		else
		{
			result = GetSurfacePointer((ATL.SurfacePtrBase*)h);
		}
		return result;
	}

	/// <summary>
	/// Reads the raw interface pointer held at offset 0 of the smart pointer.
	/// </summary>
	internal unsafe static IDirect3DSurface9* GetSurfacePointer(ATL.SurfacePtrBase* h)
	{
		return (IDirect3DSurface9*)(*(int*)h);
	}

	internal unsafe static IDirect3DSurface9** GetSurfacePointerRef(ATL.SurfacePtrBase* h)
	{
		return (IDirect3DSurface9**)h;
	}

	internal unsafe static void ReleaseSurfaceStorage(std.SurfaceVectorStorage* h)
	{
		ReleaseSurfaceStorageBase((std.SurfaceVectorStorageBase*)h);
	}

	/// <summary>
	/// Makes s point at the first element. For an empty vector it equals the end iterator, because
	/// start and used end are then the same.
	/// </summary>
	internal unsafe static std.SurfaceIterator* BeginVectorIterator(std.SurfaceVector* h, std.SurfaceIterator* s)
	{
		InitIteratorAt(s, (ATL.SurfacePtr*)(*(int*)((byte*)h + 12)), (std._Container_base_aux*)h);
		return s;
	}

	/// <summary>
	/// Same reserve steps as ReserveStorage, for the surface-pointer vector. A zero capacity
	/// returns false with all three pointers null, and the buffer spans _Capacity*4 bytes.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool ReserveVectorCapacity(std.SurfaceVector* h, uint _Capacity)
	{
		*(int*)((byte*)h + 12) = 0;
		*(int*)((byte*)h + 16) = 0;
		*(int*)((byte*)h + 20) = 0;
		bool result;
		if (_Capacity == 0u)
		{
			result = false;
		}
		else
		{
			if (GetVectorCapacity(h) < _Capacity)
			{
				ThrowVectorLengthError();
			}
			else
			{
				*(int*)((byte*)h + 12) = (int)AllocateVectorBuffer((std.SurfacePtrAllocator*)((byte*)h + 8), _Capacity);
				*(int*)((byte*)h + 16) = *(int*)((byte*)h + 12);
				*(int*)((byte*)h + 20) = *(int*)((byte*)h + 12) + (int)_Capacity * 4;
			}
			result = true;
		}
		return result;
	}

	/// <summary>
	/// Calls DestroyVectorRange on the used elements before the buffer is freed. After release all
	/// three pointers are null, so calling it again is harmless.
	/// </summary>
	internal unsafe static void ReleaseVectorStorage(std.SurfaceVector* h)
	{
		if (*(int*)((byte*)h + 12) != 0)
		{
			DestroyVectorRange(h, (ATL.SurfacePtr*)(*(int*)((byte*)h + 12)), (ATL.SurfacePtr*)(*(int*)((byte*)h + 16)));
			FreeVectorBuffer((std.SurfacePtrAllocator*)((byte*)h + 8), (ATL.SurfacePtr*)(*(int*)((byte*)h + 12)), (uint)(*(int*)((byte*)h + 20) - *(int*)((byte*)h + 12) >> 2));
		}
		*(int*)((byte*)h + 12) = 0;
		*(int*)((byte*)h + 16) = 0;
		*(int*)((byte*)h + 20) = 0;
	}

	internal unsafe static std.SurfacePtrAllocator* GetVectorAllocator(std.SurfacePtrAllocator* h)
	{
		return h;
	}

	[SpecialName]
	internal unsafe static std.SurfacePtrAllocator* AssignVectorAllocator(std.SurfacePtrAllocator* h, std.SurfacePtrAllocator* s)
	{
		return h;
	}

	/// <summary>
	/// Copies lp's raw pointer into h through ConstructSurfacePointer, then returns h for chaining.
	/// </summary>
	[SpecialName]
	internal unsafe static ATL.SurfacePtr* AssignSurfacePtr(ATL.SurfacePtr* h, ATL.SurfacePtr* lp)
	{
		ConstructSurfacePointer((ATL.SurfacePtrBase*)h, (IDirect3DSurface9*)(*(int*)lp));
		return h;
	}

	internal unsafe static ATL.SurfacePtrBase* ClearSurfacePointer(ATL.SurfacePtrBase* h)
	{
		*(int*)h = 0;
		return h;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool SurfaceDiffers(ATL.SurfacePtrBase* h, IDirect3DSurface9* pT)
	{
		bool result;
		if (SurfaceMatches(h, pT))
		{
			result = false;
		}
		else
		{
			result = true;
		}
		return result;
	}

	internal unsafe static ATL.SurfacePtr* GetIteratorElement(std.SurfaceIterator* h)
	{
		return DereferenceIterator((std.SurfaceConstIterator*)h);
	}

	/// <summary>
	/// The end iterator sits at the used end (byte 16), one past the last element, so it may be
	/// compared but not dereferenced.
	/// </summary>
	internal unsafe static std.SurfaceIterator* EndVectorIterator(std.SurfaceVector* h, std.SurfaceIterator* s)
	{
		InitIteratorAt(s, (ATL.SurfacePtr*)(*(int*)((byte*)h + 16)), (std._Container_base_aux*)h);
		return s;
	}

	internal unsafe static uint GetVectorCapacity(std.SurfaceVector* h)
	{
		return GetVectorMaxSize((std.SurfacePtrAllocator*)((byte*)h + 8));
	}

	internal unsafe static void DestroyVectorRange(std.SurfaceVector* h, ATL.SurfacePtr* _First, ATL.SurfacePtr* _Last)
	{
		DestroyRange(_First, _Last, (std.SurfacePtrAllocator*)((byte*)h + 8));
	}

	internal unsafe static void FreeVectorBuffer(std.SurfacePtrAllocator* h, ATL.SurfacePtr* _Ptr, uint __unnamed001)
	{
		delete(_Ptr);
	}

	internal unsafe static ATL.SurfacePtr* AllocateVectorBuffer(std.SurfacePtrAllocator* h, uint _Count)
	{
		return AllocateSurfacePointers(_Count, null);
	}

	/// <summary>
	/// Pointer equality only: the value at offset 0 is widened from its 32-bit form and compared
	/// with pT's address.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool SurfaceMatches(ATL.SurfacePtrBase* h, IDirect3DSurface9* pT)
	{
		bool result;
		if ((nint)(uint)(*(int*)h) == (nint)pT)
		{
			result = true;
		}
		else
		{
			result = false;
		}
		return result;
	}

	internal unsafe static std.SurfaceIterator* InitIteratorAt(std.SurfaceIterator* h, ATL.SurfacePtr* _Ptr, std._Container_base_aux* _Pvector)
	{
		SetIteratorPosition((std.SurfaceConstIterator*)h, _Ptr, _Pvector);
		return h;
	}

	internal unsafe static std.SurfaceIterator* AdvanceIterator(std.SurfaceIterator* h, int _Off)
	{
		OffsetIterator((std.SurfaceConstIterator*)h, _Off);
		return h;
	}

	/// <summary>
	/// Fails through _invalid_parameter_noinfo if the iterator has no container link. It also fails
	/// if its address is at or past the container's used end, which rules out dereferencing end().
	/// </summary>
	internal unsafe static ATL.SurfacePtr* DereferenceIterator(std.SurfaceConstIterator* h)
	{
		if (!IsIteratorValid((std._Iterator_base_aux*)h))
		{
			_invalid_parameter_noinfo();
		}
		if ((uint)(*(int*)((byte*)h + 4)) >= (uint)(*(int*)((byte*)GetIteratorContainer((std._Iterator_base_aux*)h) + 16)))
		{
			_invalid_parameter_noinfo();
		}
		return (ATL.SurfacePtr*)(*(int*)((byte*)h + 4));
	}

	/// <summary>
	/// Returns the allocated capacity in elements, (capacity end − start) &gt;&gt; 2, and 0 when no
	/// buffer exists. It does not return the number of elements in use.
	/// </summary>
	internal unsafe static uint GetVectorCount(std.SurfaceVector* h)
	{
		uint result;
		if (*(int*)((byte*)h + 12) == 0)
		{
			result = 0u;
		}
		else
		{
			result = (uint)(*(int*)((byte*)h + 20) - *(int*)((byte*)h + 12) >> 2);
		}
		return result;
	}

	/// <summary>
	/// Returns the address just past the last filled slot. For example, _Ptr 1000 with count 3
	/// returns 1012.
	/// </summary>
	internal unsafe static ATL.SurfacePtr* UninitializedFillVector(std.SurfaceVector* h, ATL.SurfacePtr* _Ptr, uint _Count, ATL.SurfacePtr* _Val)
	{
		FillUninitialized(_Ptr, _Count, _Val, (std.SurfacePtrAllocator*)((byte*)h + 8));
		return (ATL.SurfacePtr*)((byte*)_Ptr + (int)(_Count * 4u));
	}

	internal unsafe static uint GetVectorMaxSize(std.SurfacePtrAllocator* h)
	{
		uint num = unchecked(4294967295u/4u);
		return (num <= 1u) ? 1u : num;
	}

	/// <summary>
	/// The target address must lie within [start, used end] of the container, end position
	/// included. It must be validated before the iterator is bound to the container and given its
	/// address.
	/// </summary>
	internal unsafe static std.SurfaceConstIterator* SetIteratorPosition(std.SurfaceConstIterator* h, ATL.SurfacePtr* _Ptr, std._Container_base_aux* _Pvector)
	{
		ResetIteratorBase((std.SurfaceIteratorBase*)h);
		// A null container also goes to _invalid_parameter_noinfo, so an iterator can only be
		// positioned inside a real vector.
		if (_Pvector == null || (uint)(*(int*)((byte*)_Pvector + 12)) > (uint)_Ptr || (uint)_Ptr > (uint)(*(int*)((byte*)_Pvector + 16)))
		{
			_invalid_parameter_noinfo();
		}
		BindIteratorToContainer((std._Iterator_base_aux*)h, _Pvector);
		*(int*)((byte*)h + 4) = (int)_Ptr;
		return h;
	}

	/// <summary>
	/// Moves by _Off elements, 4 bytes each, after checking that the new address stays within
	/// [start, used end]. For example, an iterator at start moved by −1 is below start and is
	/// rejected. An iterator on the last element moved by +1 lands on end, which is allowed.
	/// </summary>
	internal unsafe static std.SurfaceConstIterator* OffsetIterator(std.SurfaceConstIterator* h, int _Off)
	{
		if (!IsIteratorValid((std._Iterator_base_aux*)h))
		{
			_invalid_parameter_noinfo();
		}
		if ((uint)(*(int*)((byte*)h + 4) + _Off * 4) > (uint)(*(int*)((byte*)GetIteratorContainer((std._Iterator_base_aux*)h) + 16)) || (uint)(*(int*)((byte*)h + 4) + _Off * 4) < (uint)(*(int*)((byte*)GetIteratorContainer((std._Iterator_base_aux*)h) + 12)))
		{
			_invalid_parameter_noinfo();
		}
		*(int*)((byte*)h + 4) = *(int*)((byte*)h + 4) + _Off * 4;
		return h;
	}

	/// <summary>
	/// Negation of IteratorEquals, which carries the same validity checks.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IteratorNotEqual(std.SurfaceConstIterator* h, std.SurfaceConstIterator* _Right)
	{
		bool result;
		if (!IteratorEquals(h, _Right))
		{
			result = true;
		}
		else
		{
			result = false;
		}
		return result;
	}

	internal unsafe static std.SurfaceIteratorBase* ResetIteratorBase(std.SurfaceIteratorBase* h)
	{
		ResetIteratorAux((std.SurfaceIteratorAuxBase*)h);
		return h;
	}

	internal unsafe static std.SurfaceIteratorAuxBase* ResetIteratorAux(std.SurfaceIteratorAuxBase* h)
	{
		ResetIteratorBaseAux((std._Iterator_base_aux*)h);
		return h;
	}

	/// <summary>
	/// Both iterators must be bound and carry the same container link at offset 0. Only then are
	/// their element addresses at offset 4 compared.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IteratorEquals(std.SurfaceConstIterator* h, std.SurfaceConstIterator* _Right)
	{
		if (!IsIteratorValid((std._Iterator_base_aux*)h) || !IteratorBaseEquals((std._Iterator_base_aux*)h, (std._Iterator_base_aux*)_Right))
		{
			_invalid_parameter_noinfo();
		}
		bool result;
		if (*(int*)((byte*)h + 4) == *(int*)((byte*)_Right + 4))
		{
			result = true;
		}
		else
		{
			result = false;
		}
		return result;
	}

	/// <summary>
	/// Copies [_First, _Last) into raw storage at _Ptr, using the vector's allocator at byte 8.
	/// </summary>
	internal unsafe static ATL.SurfacePtr* UninitializedCopyVector(std.SurfaceVector* h, ATL.SurfacePtr* _First, ATL.SurfacePtr* _Last, ATL.SurfacePtr* _Ptr)
	{
		return CopyUninitialized(_First, _Last, _Ptr, (std.SurfacePtrAllocator*)((byte*)h + 8));
	}

	internal unsafe static std.AuxContainerAllocator* AssignContainerAllocator(std.AuxContainerAllocator* h, std.SurfacePtrAllocator* s)
	{
		return h;
	}

	/// <summary>
	/// The unchanged-base-type tag means the checked iterator is the raw pointer itself, so
	/// unwrapping just dereferences _It.
	/// </summary>
	internal unsafe static ATL.SurfacePtr* UnwrapIterator(ATL.SurfacePtr** _It)
	{
		return UnwrapIteratorChecked(_It, default(std._Unchanged_checked_iterator_base_type_tag));
	}

	internal unsafe static std.random_access_iterator_tag* GetRandomAccessTag(std.random_access_iterator_tag* h, ATL.SurfacePtr** s, ATL.SurfacePtr** t)
	{
		return h;
	}

	internal unsafe static std._Nonscalar_ptr_iterator_tag GetNonscalarIteratorTag(ATL.SurfacePtr** h, ATL.SurfacePtr** s)
	{
		return default(std._Nonscalar_ptr_iterator_tag);
	}

	/// <summary>
	/// Calls DestroyElementAt on each 4-byte element from _First up to _Last, excluding _Last. An
	/// empty range does nothing.
	/// </summary>
	internal unsafe static void DestroyRange(ATL.SurfacePtr* _First, ATL.SurfacePtr* _Last, std.SurfacePtrAllocator* _Al, std._Nonscalar_ptr_iterator_tag __unnamed003)
	{
		while (_First != _Last)
		{
			DestroyElementAt(_Al, _First);
			_First = (ATL.SurfacePtr*)((byte*)_First + 4);
		}
	}

	/// <summary>
	/// Assigns _Val into each slot of [_First, _Last) through ConstructSurfaceFrom.
	/// </summary>
	internal unsafe static void FillRange(ATL.SurfacePtr* _First, ATL.SurfacePtr* _Last, ATL.SurfacePtr* _Val)
	{
		while (_First != _Last)
		{
			ConstructSurfaceFrom(_First, _Val);
			_First = (ATL.SurfacePtr*)((byte*)_First + 4);
		}
	}

	internal unsafe static std._Undefined_move_tag GetUndefinedMoveTag(ATL.SurfacePtr** h)
	{
		return default(std._Undefined_move_tag);
	}

	internal unsafe static void ConstructElementAt(std.SurfacePtrAllocator* h, ATL.SurfacePtr* _Ptr, ATL.SurfacePtr* _Val)
	{
		ConstructElementValue(_Ptr, _Val);
	}

	internal unsafe static void DestroyElementAt(std.SurfacePtrAllocator* h, ATL.SurfacePtr* _Ptr)
	{
		DestroyElement(_Ptr);
	}

	/// <summary>
	/// Copies the pointer held by lp into h, skipping the assignment when both already hold the
	/// same pointer.
	/// </summary>
	internal unsafe static IDirect3DSurface9* ConstructSurfaceFrom(ATL.SurfacePtr* h, ATL.SurfacePtr* lp)
	{
		IDirect3DSurface9* result;
		if (SurfaceDiffers((ATL.SurfacePtrBase*)h, GetSurfacePointer((ATL.SurfacePtrBase*)lp)))
		{
			result = (IDirect3DSurface9*)AssignComPointer((IUnknown**)h, (IUnknown*)GetSurfacePointer((ATL.SurfacePtrBase*)lp));
		}
		else
		{
			result = GetSurfacePointer((ATL.SurfacePtrBase*)h);
		}
		return result;
	}

	internal unsafe static ATL.SurfacePtr* UnwrapIteratorChecked(ATL.SurfacePtr** _It, std._Unchanged_checked_iterator_base_type_tag __unnamed001)
	{
		return *_It;
	}

	/// <summary>
	/// Copies front to back and returns the address just past the last slot written. Use it when
	/// the destination does not overlap ahead of the source.
	/// </summary>
	internal unsafe static ATL.SurfacePtr* CopyRangeForward(ATL.SurfacePtr* _First, ATL.SurfacePtr* _Last, ATL.SurfacePtr* _Dest, std.forward_iterator_tag __unnamed003, std._Nonscalar_ptr_iterator_tag __unnamed004, std._Range_checked_iterator_tag __unnamed005)
	{
		while (_First != _Last)
		{
			ConstructSurfaceFrom(_Dest, _First);
			_Dest = (ATL.SurfacePtr*)((byte*)_Dest + 4);
			_First = (ATL.SurfacePtr*)((byte*)_First + 4);
		}
		return _Dest;
	}

	internal unsafe static ATL.SurfacePtr* MoveRangeUninitialized(ATL.SurfacePtr* _First, ATL.SurfacePtr* _Last, ATL.SurfacePtr* _Dest, std.SurfacePtrAllocator* _Al, std._Undefined_move_tag __unnamed004, std._Range_checked_iterator_tag __unnamed005)
	{
		return CopyUninitializedElements(_First, _Last, _Dest, _Al);
	}

	/// <summary>
	/// PlacementAllocate hands back _Ptr itself, so the null check only guards a null slot address.
	/// </summary>
	internal unsafe static void ConstructElementValue(ATL.SurfacePtr* _Ptr, ATL.SurfacePtr* _Val)
	{
		ATL.SurfacePtr* ptr = (ATL.SurfacePtr*)PlacementAllocate(4u, (void*)_Ptr);
		if (ptr != null)
		{
			AssignSurfacePtr(ptr, _Val);
		}
	}

	/// <summary>
	/// Passes flag 0 so the element is destroyed in place and its memory, part of the vector
	/// buffer, is not deleted.
	/// </summary>
	internal unsafe static void DestroyElement(ATL.SurfacePtr* _Ptr)
	{
		ReleaseElementStorage(_Ptr, 0u);
	}

	/// <summary>
	/// Bit 0 of s decides whether the memory at h is also deleted after the smart pointer is
	/// released.
	/// </summary>
	internal unsafe static void* ReleaseElementStorage(ATL.SurfacePtr* h, uint s)
	{
		DestroySurfacePtr(h);
		if ((s & 1u) != 0u)
		{
			delete(h);
		}
		return h;
	}

	/// <summary>
	/// Walks from the end, stepping both pointers back before each copy, so a range can be shifted
	/// toward higher addresses within one buffer without overwriting unread elements. Returns the
	/// lowest destination address written.
	/// </summary>
	internal unsafe static ATL.SurfacePtr* CopyRangeBackward(ATL.SurfacePtr* _First, ATL.SurfacePtr* _Last, ATL.SurfacePtr* _Dest, std.forward_iterator_tag __unnamed003, std._Nonscalar_ptr_iterator_tag __unnamed004, std._Range_checked_iterator_tag __unnamed005)
	{
		while (_First != _Last)
		{
			_Last = (ATL.SurfacePtr*)((byte*)_Last - 4);
			_Dest = (ATL.SurfacePtr*)((byte*)_Dest - 4);
			ConstructSurfaceFrom(_Dest, _Last);
		}
		return _Dest;
	}

	/// <summary>
	/// Compares only the container links stored at offset 0.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IteratorBaseEquals(std._Iterator_base_aux* h, std._Iterator_base_aux* _Other)
	{
		bool result;
		if (*(int*)h == *(int*)_Other)
		{
			result = true;
		}
		else
		{
			result = false;
		}
		return result;
	}

	internal unsafe static std._Iterator_base_aux* ResetIteratorBaseAux(std._Iterator_base_aux* h)
	{
		*(int*)h = 0;
		return h;
	}

	/// <summary>
	/// Stores the first word of the container, not the container's own address, as the iterator's
	/// link.
	/// </summary>
	internal unsafe static void BindIteratorToContainer(std._Iterator_base_aux* h, std._Container_base_aux* _Pcont)
	{
		*(int*)h = *(int*)_Pcont;
	}

	internal unsafe static std._Container_base_aux* GetBoundContainer(std._Aux_cont* h)
	{
		return (std._Container_base_aux*)(*(int*)h);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsIteratorValid(std._Iterator_base_aux* h)
	{
		bool result;
		if (*(int*)h != 0)
		{
			result = true;
		}
		else
		{
			result = false;
		}
		return result;
	}

	internal unsafe static void LeaveSection(CCritSec* h)
	{
		LeaveCriticalSection((_RTL_CRITICAL_SECTION*)h);
	}

	/// <summary>
	/// Leaves the section whose pointer AcquireAutoLock stored at offset 0.
	/// </summary>
	internal unsafe static void ReleaseAutoLock(CAutoLock* h)
	{
		LeaveSection((CCritSec*)(*(int*)h));
	}

	internal unsafe static void EnterSection(CCritSec* h)
	{
		EnterCriticalSection((_RTL_CRITICAL_SECTION*)h);
	}

	/// <summary>
	/// Saves the lock pointer before entering it, so ReleaseAutoLock can leave the same section
	/// later.
	/// </summary>
	internal unsafe static CAutoLock* AcquireAutoLock(CAutoLock* h, CCritSec* plock)
	{
		*(int*)h = (int)plock;
		EnterSection((CCritSec*)(*(int*)h));
		return h;
	}

	internal unsafe static void DeleteSection(CCritSec* h)
	{
		DeleteCriticalSection((_RTL_CRITICAL_SECTION*)h);
	}

	/// <summary>
	/// The section must be initialized before any EnterSection call and deleted only after the last
	/// LeaveSection.
	/// </summary>
	internal unsafe static CCritSec* InitializeSection(CCritSec* h)
	{
		InitializeCriticalSection((_RTL_CRITICAL_SECTION*)h);
		return h;
	}

	internal unsafe static int StringCchLengthW(char* psz, uint cchMax, uint* pcchLength)
	{
		int num;
		// A null string or a cchMax above 2147483647 is rejected before any character is read.
		if (psz == null || cchMax > 2147483647u)
		{
			num = -2147024809;
		}
		else
		{
			num = MeasureStringLength(psz, cchMax, pcchLength);
		}
		// On failure the reported length is forced to 0, so callers never see a stale value.
		if (num < 0 && pcchLength != null)
		{
			*(int*)pcchLength = 0;
		}
		return num;
	}

	internal unsafe static int MeasureStringLength(char* psz, uint cchMax, uint* pcchLength)
	{
		int num = 0;
		uint num2 = cchMax;
		// Counts characters until a terminator or until cchMax runs out. For example, "abc" with
		// cchMax 10 stops with 7 left, giving length 10 − 7 = 3.
		while (cchMax != 0u && *(ushort*)psz != 0)
		{
			psz += 2 / 2;
			cchMax -= 1u;
		}
		// Running out of count before a terminator is found is an error. For example, "abc" with
		// cchMax 3 ends with 0 left and returns failure with length 0.
		if (cchMax == 0u)
		{
			num = -2147024809;
		}
		if (pcchLength != null)
		{
			if (num >= 0)
			{
				*(int*)pcchLength = (int)(num2 - cchMax);
			}
			else
			{
				*(int*)pcchLength = 0;
			}
		}
		return num;
	}

	internal unsafe static int ValidateStringBuffer(char* pszDest, uint cchDest, uint* pcchDestLength, uint cchMax)
	{
		int num = 0;
		// cchDest must be from 1 to cchMax. The string is measured only when the caller asked for
		// its length.
		if (cchDest == 0u || cchDest > cchMax)
		{
			num = -2147024809;
		}
		if (pcchDestLength != null)
		{
			if (num >= 0)
			{
				num = MeasureStringLength(pszDest, cchDest, pcchDestLength);
			}
			else
			{
				*(int*)pcchDestLength = 0;
			}
		}
		return num;
	}

	internal unsafe static int FormatStringSafe(char* pszDest, uint cchDest, uint* pcchNewDestLength, char* pszFormat, sbyte* argList)
	{
		int num2 = 0;
		uint num = 0u;
		// One character is held back for the terminator. For example, cchDest 8 leaves room for 7
		// characters.
		uint num3 = cchDest - 1u;
		int num4 = _vsnwprintf(pszDest, num3, pszFormat, argList);
		// A negative result or a count above the room means the output was cut short. The buffer
		// is terminated at its last slot and a separate failing code is returned.
		if (num4 < 0 || (uint)num4 > num3)
		{
			pszDest += num3;
			*(short*)pszDest = 0;
			num = num3;
			num2 = -2147024774;
		}
		else if (num4 == (int)num3)
		{
			pszDest += num3;
			*(short*)pszDest = 0;
			num = num3;
		}
		else
		{
			num = (uint)num4;
		}
		if (pcchNewDestLength != null)
		{
			*(int*)pcchNewDestLength = (int)num;
		}
		return num2;
	}

	/// <summary>
	/// Converts frames per second to one frame's length in 100-nanosecond units, truncating. For
	/// example, 25 fps gives 400000, and 29.97 fps gives 333667.
	/// </summary>
	internal static long FramesPerSecToFrameLength(double fps)
	{
		return (long)(10000000L / fps);
	}

	/// <summary>
	/// Stores the name pointer at offset 0. The string itself is not copied, so it must outlive the
	/// matcher.
	/// </summary>
	internal unsafe static MatchPinName* SetPinNameMatch(MatchPinName* h, char* wszName)
	{
		*(int*)h = (int)wszName;
		return h;
	}

	/// <summary>
	/// The connection flag goes at offset 0 and the pin direction at offset 4.
	/// </summary>
	internal unsafe static MatchPinDirectionAndConnection* SetDirectionConnectionMatch(MatchPinDirectionAndConnection* h, _PinDirection direction, int bShouldBeConnected)
	{
		*(int*)h = bShouldBeConnected;
		*(int*)((byte*)h + 4) = (int)direction;
		return h;
	}

	/// <summary>
	/// The category GUID is kept by pointer at offset 0 and the direction at offset 4.
	/// </summary>
	internal unsafe static MatchPinDirectionAndCategory* SetDirectionCategoryMatch(MatchPinDirectionAndCategory* h, _PinDirection direction, _GUID* guidCategory)
	{
		*(int*)h = (int)guidCategory;
		*(int*)((byte*)h + 4) = (int)direction;
		return h;
	}

	internal unsafe static void ReleaseEnumMonikerPtr(ATL.EnumMonikerPtr* h)
	{
		ReleaseEnumMonikerHolder((ATL.EnumMonikerHolder*)h);
	}

	internal unsafe static void ReleaseEnumPtr(ATL.EnumPtr* h)
	{
		ReleaseEnumHolder((ATL.EnumHolder*)h);
	}

	internal unsafe static void ReleaseMonikerPtr(ATL.MonikerPtr* h)
	{
		ReleaseMonikerHolder((ATL.MonikerHolder*)h);
	}

	internal unsafe static void ReleasePropertyBagPtr(ATL.PropertyBagPtr* h)
	{
		ReleasePropertyBagHolder((ATL.PropertyBagHolder*)h);
	}

	/// <summary>
	/// The format pointer is at byte 68 of the media type and its size at byte 64. A zero cbSize
	/// frees the media type's contents through FreeMediaType instead of copying.
	/// </summary>
	internal unsafe static int CopyFormatBlock(_AMMediaType* pmt, byte* pFormat, uint cbSize)
	{
		int result;
		if (pmt == null)
		{
			result = -2147467261;
		}
		else if (cbSize == 0u)
		{
			FreeMediaType(pmt);
			result = 0;
		}
		else if (pFormat == null)
		{
			result = -2147024809;
		}
		else
		{
			*(int*)((byte*)pmt + 68) = (int)CoTaskMemRealloc((void*)(*(int*)((byte*)pmt + 68)), cbSize);
			// When CoTaskMemRealloc returns null, the function returns a failing code and leaves
			// the size field unchanged.
			if (*(int*)((byte*)pmt + 68) == 0)
			{
				result = -2147024882;
			}
			else
			{
				*(int*)((byte*)pmt + 64) = (int)cbSize;
				memcpy((void*)(*(int*)((byte*)pmt + 68)), pFormat, cbSize);
				result = 0;
			}
		}
		return result;
	}

	internal unsafe static void ReleaseEnumFiltersPtr(ATL.EnumFiltersPtr* h)
	{
		ReleaseEnumFiltersHolder((ATL.EnumFiltersHolder*)h);
	}

	internal unsafe static void ReleaseEnumPinsPtr(ATL.EnumPinsPtr* h)
	{
		ReleaseEnumPinsHolder((ATL.EnumPinsHolder*)h);
	}

	internal unsafe static void ReleasePinPtr(ATL.PinPtr* h)
	{
		ReleasePinHolder((ATL.PinHolder*)h);
	}

	internal unsafe static void ReleaseEnumMediaTypesPtr(ATL.EnumMediaTypesPtr* h)
	{
		ReleaseEnumMediaTypesHolder((ATL.EnumMediaTypesHolder*)h);
	}

	/// <summary>
	/// On success the flag from IsPinConnected is inverted: 0 becomes 1 and non-zero becomes 0. On
	/// failure pResult is left as IsPinConnected set it.
	/// </summary>
	internal unsafe static int IsPinUnconnected(IPin* pPin, int* pResult)
	{
		int num = IsPinConnected(pPin, pResult);
		if (num >= 0)
		{
			if (*(int*)pResult == 0)
			{
				*(int*)pResult = 1;
			}
			else
			{
				*(int*)pResult = 0;
			}
		}
		return num;
	}

	/// <summary>
	/// Fits the largest rectangle with the given aspect ratio inside rcDest and centers it. A zero
	/// aspect width or height is rejected before any division.
	/// </summary>
	internal unsafe static int LetterBoxRect(tagSIZE* aspectRatio, tagRECT* rcDest, tagRECT* prcResult)
	{
		int num3;
		int num2;
		int result;
		if (prcResult == null)
		{
			result = -2147467261;
		}
		else if (*(int*)aspectRatio == 0 || *(int*)((byte*)aspectRatio + 4) == 0)
		{
			result = -2147024809;
		}
		else
		{
			int num4 = *(int*)aspectRatio;
			int num5 = *(int*)((byte*)aspectRatio + 4);
			int num6 = *(int*)((byte*)rcDest + 8) - *(int*)rcDest;
			int num7 = *(int*)((byte*)rcDest + 12) - *(int*)((byte*)rcDest + 4);
			// If scaling to the full height keeps the width within bounds, height is kept.
			// Otherwise width is kept. For example, aspect 16x9 in an 800x600 rectangle gives
			// 16*600/9 = 1066 > 800, so the result is width 800 and height 800*9/16 = 450.
			if (MulDiv(num4, num7, num5) <= num6)
			{
				num3 = MulDiv(num7, num4, num5);
				num2 = num7;
			}
			else
			{
				num3 = num6;
				num2 = MulDiv(num6, num5, num4);
			}
			// MulDiv returns −1 on overflow or division by zero, so either dimension equal to −1
			// ends the call with failure.
			if (num3 == -1 || num2 == -1)
			{
				result = -2147467259;
			}
			else
			{
				*(int*)prcResult = *(int*)rcDest + (num6 - num3) / 2;
				*(int*)((byte*)prcResult + 8) = *(int*)prcResult + num3;
				*(int*)((byte*)prcResult + 4) = *(int*)((byte*)rcDest + 4) + (num7 - num2) / 2;
				*(int*)((byte*)prcResult + 12) = *(int*)((byte*)prcResult + 4) + num2;
				// Offsets are half the leftover space. In the 800x600 example top is (600 − 450)/2
				// = 75, giving left 0, top 75, right 800, bottom 525.
				result = 0;
			}
		}
		return result;
	}

	/// <summary>
	/// Unlike CopyFormatBlock, a zero-length buffer is accepted, even with a null pointer. The
	/// reallocation then runs with size 0 and nothing is copied.
	/// </summary>
	internal unsafe static int SetMediaTypeFormatBlock(_AMMediaType* pmt, byte* pBuffer, uint cbBuffer)
	{
		int result;
		if (pmt == null)
		{
			result = -2147467261;
		}
		else if (pBuffer == null && cbBuffer > 0u)
		{
			result = -2147024809;
		}
		else
		{
			int num = 0;
			*(int*)((byte*)pmt + 68) = (int)CoTaskMemRealloc((void*)(*(int*)((byte*)pmt + 68)), cbBuffer);
			*(int*)((byte*)pmt + 64) = (int)cbBuffer;
			// The size is written before the copy and set back to 0 when a non-empty reallocation
			// fails, so size and pointer stay consistent.
			if (cbBuffer > 0u)
			{
				if (*(int*)((byte*)pmt + 68) != 0)
				{
					memcpy((void*)(*(int*)((byte*)pmt + 68)), pBuffer, cbBuffer);
				}
				else
				{
					*(int*)((byte*)pmt + 64) = 0;
					num = -2147024882;
				}
			}
			result = num;
		}
		return result;
	}

	internal unsafe static void ReleaseDmoWrapperPtr(ATL.DmoWrapperPtr* h)
	{
		ReleaseDmoWrapperHolder((ATL.DmoWrapperHolder*)h);
	}
}
