/*
 * Converts a video format header into frame size, signed row stride and the address of the top
 * row. It also wraps the 32-bit memory layouts of COM interface holders, variants, BSTRs, handles,
 * registry keys, a CVideo object with an optional CVMR9Allocator, Win32 events, threads, and
 * vector-shaped containers. Each helper reads or writes fixed byte offsets through pointers cast
 * to int, so each depends on 32-bit pointers and on the exact layout of the structure it is given.
 * The CVideo accessors forward to the allocator when one is attached at offset 60 and otherwise
 * read CVideo's own fields. The vector helpers share one layout: allocator at offset 8, then
 * first, last and end-of-storage pointers at offsets 12, 16 and 20.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

internal partial class Module1
{
	/// <summary>
	/// Computes width, height and a signed stride from the header alone. The stride is positive for
	/// top-down frames or when bYuv is set, and negative for bottom-up RGB, so a caller that steps
	/// by it always moves from the top row downward.
	/// </summary>
	internal unsafe static void GetVideoInfoParameters(tagVIDEOINFOHEADER* pvih, uint* pdwWidth, uint* pdwHeight, int* plStrideInBytes, [MarshalAs(UnmanagedType.U1)] bool bYuv)
	{
		int num;
		// When the 16-bit bit count at offset 62 is a nonzero multiple of 8, the row size is width
		// times bytes per pixel, rounded up to a 4-byte boundary. For example, 641 pixels at 24
		// bits gives 1923, plus 3 is 1926, and masking with -4 gives 1924. Otherwise the width at
		// offset 52 is used unchanged as the stride.
		if (*(ushort*)((int)pvih + 62) != 0 && 0 == (*(ushort*)((int)pvih + 62) & 7))
		{
			num = ((*(int*)((int)pvih + 52) * (int)(*(ushort*)((int)pvih + 62) / 8) + 3) & -4);
		}
		else
		{
			num = ((*(int*)((int)pvih + 52)));
		}
		// The size comes from the rectangle at offset 16 (left, top, right, bottom) only when
		// IsRectEmpty says it is not empty. Otherwise the header width and absolute height are
		// used. The stride is computed from the full header width in both cases.
		if (IsRectEmpty((tagRECT*)((int)pvih + 16)) != 0)
		{
			*(int*)pdwWidth = *(int*)((int)pvih + 52);
			*(int*)pdwHeight = abs(*(int*)((int)pvih + 56));
			// A negative height at offset 56 marks top-down rows. YUV data is treated as top-down
			// whatever the sign.
			if (*(int*)((int)pvih + 56) < 0 || bYuv)
			{
				*plStrideInBytes = num;
			}
			else
			{
				*plStrideInBytes = 0 - num;
			}
		}
		else
		{
			*(int*)pdwWidth = *(int*)((int)pvih + 24) - *(int*)((int)pvih + 16);
			*(int*)pdwHeight = *(int*)((int)pvih + 28) - *(int*)((int)pvih + 20);
			if (*(int*)((int)pvih + 56) < 0 || bYuv)
			{
				*plStrideInBytes = num;
			}
			else
			{
				*plStrideInBytes = 0 - num;
			}
		}
	}

	/// <summary>
	/// Uses the same size and stride rules as the overload without pbData. It also sets ppbTop to
	/// the address of the top visible row inside pbData, so a caller can walk rows with the signed
	/// stride. Addresses go through int arithmetic.
	/// </summary>
	internal unsafe static void GetVideoInfoParameters(tagVIDEOINFOHEADER* pvih, byte* pbData, uint* pdwWidth, uint* pdwHeight, int* plStrideInBytes, byte** ppbTop, [MarshalAs(UnmanagedType.U1)] bool bYuv)
	{
		int num;
		if (*(ushort*)((int)pvih + 62) != 0 && 0 == (*(ushort*)((int)pvih + 62) & 7))
		{
			num = ((*(int*)((int)pvih + 52) * (int)(*(ushort*)((int)pvih + 62) / 8) + 3) & -4);
		}
		else
		{
			num = ((*(int*)((int)pvih + 52)));
		}
		if (IsRectEmpty((tagRECT*)((int)pvih + 16)) != 0)
		{
			*(int*)pdwWidth = *(int*)((int)pvih + 52);
			*(int*)pdwHeight = abs(*(int*)((int)pvih + 56));
			// For top-down or YUV frames the top row is pbData itself. For bottom-up frames it is
			// the last stored row: with 1920-byte rows and height 480, ppbTop is pbData plus 1920
			// × 479.
			if ((int)(*(int*)((int)pvih + 56)) < 0 || bYuv)
			{
				*plStrideInBytes = num;
				*(int*)ppbTop = (int)pbData;
			}
			else
			{
				*plStrideInBytes = 0 - num;
				*(int*)ppbTop = (int)(pbData + num * (*(int*)pdwHeight - 1));
			}
		}
		else
		{
			*(int*)pdwWidth = *(int*)((int)pvih + 24) - *(int*)((int)pvih + 16);
			*(int*)pdwHeight = *(int*)((int)pvih + 28) - *(int*)((int)pvih + 20);
			// With a non-empty rectangle, the top row is offset into the buffer by rows and by
			// left × bitcount / 8 bytes. For top-down data with left 8, top 4, 24 bits and stride
			// 1920, that is pbData + 7680 + 24. For bottom-up data the row is counted from the end
			// as header height minus top minus 1.
			if ((int)(*(int*)((int)pvih + 56)) < 0 || bYuv)
			{
				*plStrideInBytes = num;
				*(int*)ppbTop = (int)pbData + num * *(int*)((int)pvih + 20) + *(ushort*)((int)pvih + 62) * *(int*)((int)pvih + 16) / 8;
			}
			else
			{
				*plStrideInBytes = 0 - num;
				*(int*)ppbTop = (int)pbData + num * (*(int*)((int)pvih + 56) - *(int*)((int)pvih + 20) - 1) + *(ushort*)((int)pvih + 62) * *(int*)((int)pvih + 16) / 8;
			}
		}
	}

	/// <summary>
	/// Clears the holder's single pointer slot and returns the same address, so a holder can be
	/// reset in place before it is reused.
	/// </summary>
	internal unsafe static ATL.EnumMonikerPtr* ResetEnumMonikerPtr(ATL.EnumMonikerPtr* h)
	{
		ZeroEnumMonikerHolder((ATL.EnumMonikerHolder*)h);
		return h;
	}

	/// <summary>
	/// Returns the holder reinterpreted as the address of its 4-byte interface pointer slot. This
	/// is the shape COM creation and enumeration calls take as an out-parameter.
	/// </summary>
	internal unsafe static IEnumMoniker** GetEnumMonikerPointer(ATL.EnumMonikerHolder* h)
	{
		return (IEnumMoniker**)h;
	}

	/// <summary>
	/// Reads the interface pointer currently stored in the holder's first 4 bytes. It is null after
	/// a reset until something writes through the slot.
	/// </summary>
	internal unsafe static ATL.EnumMonikerRef* GetEnumMonikerValue(ATL.EnumMonikerHolder* h)
	{
		return (ATL.EnumMonikerRef*)*(int*)h;
	}

	/// <summary>
	/// Same reset-in-place pattern as the moniker enumerator holder.
	/// </summary>
	internal unsafe static ATL.EnumPtr* ResetEnumPtr(ATL.EnumPtr* h)
	{
		ZeroEnumHolder((ATL.EnumHolder*)h);
		return h;
	}

	internal unsafe static ATL.EnumRef* GetEnumValue(ATL.EnumHolder* h)
	{
		return (ATL.EnumRef*)*(int*)h;
	}

	/// <summary>
	/// Resets a moniker holder's slot to null. The slot is read back through GetMonikerValue.
	/// </summary>
	internal unsafe static ATL.MonikerPtr* ResetMonikerPtr(ATL.MonikerPtr* h)
	{
		ZeroMonikerHolder((ATL.MonikerHolder*)h);
		return h;
	}

	/// <summary>
	/// Exposes the moniker slot for calls that write an interface pointer into it.
	/// </summary>
	internal unsafe static IMoniker** GetMonikerPointer(ATL.MonikerHolder* h)
	{
		return (IMoniker**)h;
	}

	internal unsafe static ATL.MonikerRef* GetMonikerValue(ATL.MonikerHolder* h)
	{
		return (ATL.MonikerRef*)*(int*)h;
	}

	internal unsafe static ATL.PropertyBagPtr* ResetPropertyBagPtr(ATL.PropertyBagPtr* h)
	{
		ZeroPropertyBagHolder((ATL.PropertyBagHolder*)h);
		return h;
	}

	/// <summary>
	/// Exposes the property bag slot as an out-parameter, matching the other Get*Pointer helpers.
	/// </summary>
	internal unsafe static IPropertyBag** GetPropertyBagPointer(ATL.PropertyBagHolder* h)
	{
		return (IPropertyBag**)h;
	}

	internal unsafe static ATL.PropertyBagRef* GetPropertyBagValue(ATL.PropertyBagHolder* h)
	{
		return (ATL.PropertyBagRef*)*(int*)h;
	}

	/// <summary>
	/// Zeroes the enumerator slot and returns the holder for chaining.
	/// </summary>
	internal unsafe static ATL.EnumFiltersPtr* ResetEnumFiltersPtr(ATL.EnumFiltersPtr* h, int nNull)
	{
		ZeroEnumFiltersHolder((ATL.EnumFiltersHolder*)h, nNull);
		return h;
	}

	internal unsafe static IEnumFilters** GetEnumFiltersPointer(ATL.EnumFiltersHolder* h)
	{
		return (IEnumFilters**)h;
	}

	internal unsafe static ATL.EnumFiltersRef* GetEnumFiltersValue(ATL.EnumFiltersHolder* h)
	{
		return (ATL.EnumFiltersRef*)*(int*)h;
	}

	/// <summary>
	/// Two overloads reset the same slot. Both end by writing 0 to the first 4 bytes.
	/// </summary>
	internal unsafe static ATL.EnumPinsPtr* ResetEnumPinsPtr(ATL.EnumPinsPtr* h)
	{
		ZeroEnumPinsHolder((ATL.EnumPinsHolder*)h);
		return h;
	}

	internal unsafe static ATL.EnumPinsPtr* ResetEnumPinsPtr(ATL.EnumPinsPtr* h, int nNull)
	{
		ZeroEnumPinsHolder((ATL.EnumPinsHolder*)h, nNull);
		return h;
	}

	internal unsafe static IEnumPins** GetEnumPinsPointer(ATL.EnumPinsHolder* h)
	{
		return (IEnumPins**)h;
	}

	internal unsafe static ATL.EnumPinsRef* GetEnumPinsValue(ATL.EnumPinsHolder* h)
	{
		return (ATL.EnumPinsRef*)*(int*)h;
	}

	internal unsafe static ATL.PinPtr* ResetPinPtr(ATL.PinPtr* h)
	{
		ZeroPinHolder((ATL.PinHolder*)h);
		return h;
	}

	/// <summary>
	/// GetPinValue and GetPinRef read the same slot and differ only in the pointer type they
	/// return.
	/// </summary>
	internal unsafe static IPin* GetPinValue(ATL.PinHolder* h)
	{
		return (IPin*)*(int*)h;
	}

	internal unsafe static IPin** GetPinPointer(ATL.PinHolder* h)
	{
		return (IPin**)h;
	}

	internal unsafe static ATL.PinRef* GetPinRef(ATL.PinHolder* h)
	{
		return (ATL.PinRef*)*(int*)h;
	}

	/// <summary>
	/// Resets the media type enumerator slot in place.
	/// </summary>
	internal unsafe static ATL.EnumMediaTypesPtr* ResetEnumMediaTypesPtr(ATL.EnumMediaTypesPtr* h)
	{
		ZeroEnumMediaTypesHolder((ATL.EnumMediaTypesHolder*)h);
		return h;
	}

	internal unsafe static IEnumMediaTypes** GetEnumMediaTypesPointer(ATL.EnumMediaTypesHolder* h)
	{
		return (IEnumMediaTypes**)h;
	}

	internal unsafe static ATL.EnumMediaTypesRef* GetEnumMediaTypesValue(ATL.EnumMediaTypesHolder* h)
	{
		return (ATL.EnumMediaTypesRef*)*(int*)h;
	}

	internal unsafe static ATL.FilterPtr* ResetFilterPtr(ATL.FilterPtr* h)
	{
		ZeroFilterHolder((ATL.FilterHolder*)h);
		return h;
	}

	/// <summary>
	/// Resets the DMO wrapper slot. GetDmoWrapperPointer and GetDmoWrapperValue then write and read
	/// that slot.
	/// </summary>
	internal unsafe static ATL.DmoWrapperPtr* ResetDmoWrapperPtr(ATL.DmoWrapperPtr* h)
	{
		ZeroDmoWrapperHolder((ATL.DmoWrapperHolder*)h);
		return h;
	}

	internal unsafe static IDMOWrapperFilter** GetDmoWrapperPointer(ATL.DmoWrapperHolder* h)
	{
		return (IDMOWrapperFilter**)h;
	}

	internal unsafe static ATL.DmoWrapperRef* GetDmoWrapperValue(ATL.DmoWrapperHolder* h)
	{
		return (ATL.DmoWrapperRef*)*(int*)h;
	}

	/// <summary>
	/// Each Zero*Holder helper writes 0 to the first 4 bytes and does nothing else. Any reference
	/// still stored there is dropped without a Release call, so a held pointer has to be released
	/// beforehand.
	/// </summary>
	internal unsafe static ATL.EnumMonikerHolder* ZeroEnumMonikerHolder(ATL.EnumMonikerHolder* h)
	{
		*(int*)h = 0;
		return h;
	}

	internal unsafe static ATL.EnumHolder* ZeroEnumHolder(ATL.EnumHolder* h)
	{
		*(int*)h = 0;
		return h;
	}

	internal unsafe static ATL.MonikerHolder* ZeroMonikerHolder(ATL.MonikerHolder* h)
	{
		*(int*)h = 0;
		return h;
	}

	internal unsafe static ATL.PropertyBagHolder* ZeroPropertyBagHolder(ATL.PropertyBagHolder* h)
	{
		*(int*)h = 0;
		return h;
	}

	internal unsafe static ATL.EnumFiltersHolder* ZeroEnumFiltersHolder(ATL.EnumFiltersHolder* h, int nNull)
	{
		*(int*)h = 0;
		return h;
	}

	internal unsafe static ATL.EnumPinsHolder* ZeroEnumPinsHolder(ATL.EnumPinsHolder* h)
	{
		*(int*)h = 0;
		return h;
	}

	internal unsafe static ATL.EnumPinsHolder* ZeroEnumPinsHolder(ATL.EnumPinsHolder* h, int nNull)
	{
		*(int*)h = 0;
		return h;
	}

	internal unsafe static ATL.PinHolder* ZeroPinHolder(ATL.PinHolder* h)
	{
		*(int*)h = 0;
		return h;
	}

	internal unsafe static ATL.EnumMediaTypesHolder* ZeroEnumMediaTypesHolder(ATL.EnumMediaTypesHolder* h)
	{
		*(int*)h = 0;
		return h;
	}

	internal unsafe static ATL.FilterHolder* ZeroFilterHolder(ATL.FilterHolder* h)
	{
		*(int*)h = 0;
		return h;
	}

	internal unsafe static ATL.DmoWrapperHolder* ZeroDmoWrapperHolder(ATL.DmoWrapperHolder* h)
	{
		*(int*)h = 0;
		return h;
	}

	/// <summary>
	/// Values that are zero or have the top bit set (zero or negative as int) pass through
	/// unchanged, so success codes and existing HRESULTs are not wrapped again. Positive codes keep
	/// their low 16 bits and gain facility 7 and the failure bit. For example, x = 5 gives
	/// 0x80070005, and x = 0x12345 keeps only 0x2345, giving 0x80072345.
	/// </summary>
	internal static int HRESULT_FROM_WIN32(uint x)
	{
		uint result;
		if ((int)x <= 0)
		{
			result = x;
		}
		else
		{
			result = ((x & 65535) | 458752 | 2147483648u);
		}
		return (int)result;
	}

	/// <summary>
	/// If both type tags are 1 (VT_NULL), the result is equal without calling VarCmp, because
	/// VarCmp reports a null comparison rather than equality. Different tags are unequal with no
	/// conversion attempted. Otherwise only a VarCmp result of 1 (equal) counts.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool VariantEquals(ATL.CComVariant* h, tagVARIANT* varSrc)
	{
		bool result;
		if (*(ushort*)h == 1 && *(ushort*)varSrc == 1)
		{
			result = true;
		}
		else if (*(ushort*)h != *(ushort*)varSrc)
		{
			result = false;
		}
		else
		{
			int num;
			if (VarCmp((tagVARIANT*)h, varSrc, 1024u, 0u) == 1)
			{
				num = 1;
			}
			else
			{
				num = 0;
			}
			result = (num != 0);
		}
		return result;
	}

	/// <summary>
	/// Exact negation of VariantEquals, including its handling of tag 1 and of mismatched tags.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool VariantNotEquals(ATL.CComVariant* h, tagVARIANT* varSrc)
	{
		int num;
		if (!VariantEquals(h, varSrc))
		{
			num = 1;
		}
		else
		{
			num = 0;
		}
		return num != 0;
	}

	/// <summary>
	/// Stores the HRESULT in the exception object's first 4 bytes and returns the object.
	/// </summary>
	internal unsafe static ATL.CAtlException* SetAtlException(ATL.CAtlException* h, int hr)
	{
		*(int*)h = hr;
		return h;
	}

	/// <summary>
	/// Clears the current contents first so a previously held value is released. It then stores a
	/// fresh string copy as type 8, with the pointer at offset 8. If the copy fails for a non-null
	/// source, the variant becomes type 10 holding the error code before AtlThrow runs, so it never
	/// stays type 8 with a null pointer. A null source gives type 8 with a null pointer and no
	/// throw.
	/// </summary>
	internal unsafe static ATL.CComVariant* AssignWideString(ATL.CComVariant* h, char* lpszSrc)
	{
		ClearVariant(h);
		*(short*)h = 8;
		*(int*)((int)h + 8) = (int)SysAllocString(lpszSrc);
		if (*(int*)((int)h + 8) == 0 && lpszSrc != null)
		{
			*(short*)h = 10;
			*(int*)((int)h + 8) = -2147024882;
			AtlThrow(-2147024882);
		}
		return h;
	}

	/// <summary>
	/// The tag is set to 0 before AssignWideString because that method begins with VariantClear,
	/// which must see a valid type rather than uninitialized memory.
	/// </summary>
	internal unsafe static ATL.CComVariant* ConstructVariant(ATL.CComVariant* h, char* lpszSrc)
	{
		*(short*)h = 0;
		AssignWideString(h, lpszSrc);
		return h;
	}

	/// <summary>
	/// Returns VariantClear's HRESULT. ClearVariantVoid discards it.
	/// </summary>
	internal unsafe static int ClearVariant(ATL.CComVariant* h)
	{
		return VariantClear((tagVARIANT*)h);
	}

	internal unsafe static void ClearVariantVoid(ATL.CComVariant* h)
	{
		ClearVariant(h);
	}

	/// <summary>
	/// VariantInit only marks the variant empty and frees nothing, so this suits raw memory, not a
	/// variant that already holds a value.
	/// </summary>
	internal unsafe static ATL.CComVariant* ConstructVariant(ATL.CComVariant* h)
	{
		VariantInit((tagVARIANT*)h);
		return h;
	}

	/// <summary>
	/// Stores the device pointer at offset 12. When an allocator is attached at offset 60, it
	/// passes the same pointer on, so both objects refer to one device.
	/// </summary>
	internal unsafe static void SetVideoDevice(CVideo* h, IDirect3DDevice9* pDevice)
	{
		*(int*)((int)h + 12) = (int)pDevice;
		if (*(int*)((int)h + 60) != 0)
		{
			SetVideoDevice((CVMR9Allocator*)*(int*)((int)h + 60), pDevice);
		}
	}

	/// <summary>
	/// Each of the six size and texture getters has this shape. It returns the allocator's value
	/// when the pointer at offset 60 is non-null, and otherwise CVideo's own field, here offset
	/// 1756.
	/// </summary>
	internal unsafe static int GetVideoWidth(CVideo* h)
	{
		int result;
		if (*(int*)((int)h + 60) != 0)
		{
			result = (int)GetVideoWidth((CVMR9Allocator*)*(int*)((int)h + 60));
		}
		else
		{
			result = *(int*)((int)h + 1756);
		}
		return result;
	}

	internal unsafe static int GetVideoHeight(CVideo* h)
	{
		int result;
		if (*(int*)((int)h + 60) != 0)
		{
			result = (int)GetVideoHeight((CVMR9Allocator*)*(int*)((int)h + 60));
		}
		else
		{
			result = *(int*)((int)h + 1760);
		}
		return result;
	}

	internal unsafe static int GetTextureWidth(CVideo* h)
	{
		int result;
		if (*(int*)((int)h + 60) != 0)
		{
			result = (int)GetTextureWidth((CVMR9Allocator*)*(int*)((int)h + 60));
		}
		else
		{
			result = *(int*)((int)h + 1768);
		}
		return result;
	}

	internal unsafe static int GetTextureHeight(CVideo* h)
	{
		int result;
		if (*(int*)((int)h + 60) != 0)
		{
			result = (int)GetTextureHeight((CVMR9Allocator*)*(int*)((int)h + 60));
		}
		else
		{
			result = *(int*)((int)h + 1772);
		}
		return result;
	}

	/// <summary>
	/// Returned as the raw stored float. It comes from the allocator at offset 36 when attached,
	/// otherwise from offset 1788.
	/// </summary>
	internal unsafe static float GetTextureTu(CVideo* h)
	{
		float result;
		if (*(int*)((int)h + 60) != 0)
		{
			result = GetTextureTu((CVMR9Allocator*)*(int*)((int)h + 60));
		}
		else
		{
			result = *(float*)((int)h + 1788);
		}
		return result;
	}

	internal unsafe static float GetTextureTv(CVideo* h)
	{
		float result;
		if (*(int*)((int)h + 60) != 0)
		{
			result = GetTextureTv((CVMR9Allocator*)*(int*)((int)h + 60));
		}
		else
		{
			result = *(float*)((int)h + 1792);
		}
		return result;
	}

	/// <summary>
	/// Does nothing without an allocator. Because UnlockVideo makes the same check, a lock and
	/// unlock pair is balanced only if the allocator is not attached or detached between the two
	/// calls.
	/// </summary>
	internal unsafe static void LockVideo(CVideo* h)
	{
		if (*(int*)((int)h + 60) != 0)
		{
			LockAllocator(*(int*)((int)h + 60));
		}
	}

	internal unsafe static void UnlockVideo(CVideo* h)
	{
		if (*(int*)((int)h + 60) != 0)
		{
			UnlockAllocator(*(int*)((int)h + 60));
		}
	}

	/// <summary>
	/// Returns 0 without sending when the field at 1664 is zero or the field at 1668 is nonzero.
	/// Otherwise it sends the message synchronously to the window handle at 1648 and returns
	/// SendMessage's result.
	/// </summary>
	internal unsafe static int SendVideoMessage(CVideo* h, uint msg, uint wParam, int lParam)
	{
		int result;
		if (*(int*)((int)h + 1664) == 0 || *(int*)((int)h + 1668) != 0)
		{
			result = 0;
		}
		else
		{
			result = SendMessage(*(int*)((int)h + 1648), msg, wParam, lParam);
		}
		return result;
	}

	/// <summary>
	/// Element count from the first and last pointers at offsets 12 and 16, with 28-byte elements.
	/// A span of 84 bytes gives 3.
	/// </summary>
	internal unsafe static uint GetVectorSize(std.VectorBase* h)
	{
		return (uint)((*(int*)((int)h + 16) - *(int*)((int)h + 12)) / 28);
	}

	/// <summary>
	/// A position at or past the size goes to _invalid_parameter_noinfo before the address is
	/// formed. Position 2 lands 56 bytes past the first element.
	/// </summary>
	internal unsafe static std.ElementPointer* GetElementAt(std.VectorBase* h, uint _Pos)
	{
		if (_Pos >= GetVectorSize(h))
		{
			_invalid_parameter_noinfo();
		}
		return (std.ElementPointer*)((int)(*(int*)((int)h + 12)) + (int)(_Pos * 28));
	}

	internal unsafe static void ReleaseVector(std.ContainerHolder* h)
	{
		ReleaseContainerBase((std.ContainerBase*)h);
	}

	/// <summary>
	/// Begin and end iterators take the first (offset 12) or last (offset 16) pointer and are tied
	/// to the vector, which InitializeIterator uses for its range check.
	/// </summary>
	internal unsafe static std.IteratorResult* GetBeginIterator(std.VectorBase* h, std.IteratorResult* s)
	{
		SetIteratorRange(s, (std.ElementPointer*)*(int*)((int)h + 12), (std._Container_base_aux*)h);
		return s;
	}

	internal unsafe static std.IteratorResult* GetEndIterator(std.VectorBase* h, std.IteratorResult* s)
	{
		SetIteratorRange(s, (std.ElementPointer*)*(int*)((int)h + 16), (std._Container_base_aux*)h);
		return s;
	}

	/// <summary>
	/// Returns false for zero capacity and leaves all three pointers null; a capacity above the
	/// maximum goes to ThrowElementVectorLengthError instead of allocating.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool InitializeVector(std.VectorBase* h, uint _Capacity)
	{
		*(int*)((int)h + 12) = 0;
		*(int*)((int)h + 16) = 0;
		*(int*)((int)h + 20) = 0;
		bool result;
		if (_Capacity == 0u)
		{
			result = false;
		}
		else
		{
			// After a successful allocation, first and last both point at the new block, so the
			// vector is empty. End of storage sits _Capacity × 28 bytes further on: 10 elements
			// reserve 280 bytes.
			if (GetVectorCapacity(h) < _Capacity)
			{
				ThrowElementVectorLengthError();
			}
			else
			{
				*(int*)((int)h + 12) = (int)AllocateBlock((std.NativeBuffer*)((int)h + 8), _Capacity);
				*(int*)((int)h + 16) = *(int*)((int)h + 12);
				*(int*)((int)h + 20) = (int)(*(int*)((int)h + 12) + _Capacity * 28);
			}
			result = true;
		}
		return result;
	}

	/// <summary>
	/// Destroys the live elements from first to last, then returns the block using the capacity
	/// count, (end minus first) / 28. All three pointers are nulled even when nothing was
	/// allocated, so a second call does nothing.
	/// </summary>
	internal unsafe static void ClearVector(std.VectorBase* h)
	{
		if (*(int*)((int)h + 12) != 0)
		{
			DestroyRange(h, (std.ElementPointer*)*(int*)((int)h + 12), (std.ElementPointer*)*(int*)((int)h + 16));
			DeallocateBlock((std.NativeBuffer*)((int)h + 8), (std.ElementPointer*)*(int*)((int)h + 12), (uint)((*(int*)((int)h + 20) - *(int*)((int)h + 12)) / 28));
		}
		*(int*)((int)h + 12) = 0;
		*(int*)((int)h + 16) = 0;
		*(int*)((int)h + 20) = 0;
	}

	/// <summary>
	/// No allocator fields are set. The target is returned as is, as in the copying overload below.
	/// </summary>
	internal unsafe static std.NativeBuffer* ConstructAllocator(std.NativeBuffer* h)
	{
		return h;
	}

	[SpecialName]
	internal unsafe static std.NativeBuffer* ConstructAllocator(std.NativeBuffer* h, std.NativeBuffer* s)
	{
		return h;
	}

	/// <summary>
	/// This is the allocator's maximum element count, not the allocated storage. Real capacity is
	/// end of storage minus first.
	/// </summary>
	internal unsafe static uint GetVectorCapacity(std.VectorBase* h)
	{
		return GetMaxSize((std.NativeBuffer*)((int)h + 8));
	}

	internal unsafe static void DestroyRange(std.VectorBase* h, std.ElementPointer* _First, std.ElementPointer* _Last)
	{
		DestroyElements(_First, _Last, (std.NativeBuffer*)((int)h + 8));
	}

	internal unsafe static void DeallocateBlock(std.NativeBuffer* h, std.ElementPointer* _Ptr, uint count)
	{
		delete(_Ptr);
	}

	internal unsafe static std.ElementPointer* AllocateBlock(std.NativeBuffer* h, uint _Count)
	{
		return AllocateElements(_Count, 0);
	}

	/// <summary>
	/// Builds the iterator in the caller's buffer and returns that buffer, so begin and end helpers
	/// can return it directly.
	/// </summary>
	internal unsafe static std.IteratorResult* SetIteratorRange(std.IteratorResult* h, std.ElementPointer* _Ptr, std._Container_base_aux* _Pvector)
	{
		InitializeIterator((std.VectorIterator*)h, _Ptr, _Pvector);
		return h;
	}

	/// <summary>
	/// Negation of IteratorEqual, so it goes through the same checks first.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IteratorNotEqual(std.VectorIterator* h, std.VectorIterator* _Right)
	{
		int num;
		if (!IteratorEqual(h, _Right))
		{
			num = 1;
		}
		else
		{
			num = 0;
		}
		return num != 0;
	}

	/// <summary>
	/// The result is always 153391689, since the fallback to 1 only applies to a zero limit.
	/// 153391689 × 28 = 4294967292, the largest multiple of 28 that fits in 32 unsigned bits, so
	/// the byte size of a maximal block stays representable.
	/// </summary>
	internal unsafe static uint GetMaxSize(std.NativeBuffer* h)
	{
		uint num = 153391689u;
		uint num2;
		if (0u < num)
		{
			num2 = num;
		}
		else
		{
			num2 = 1u;
		}
		return num2;
	}

	/// <summary>
	/// Resets the iterator, then requires a non-null owner and a pointer between the owner's first
	/// and last pointers inclusive. Last itself is allowed so that end iterators pass. Anything
	/// else goes to _invalid_parameter_noinfo before the iterator is attached with axi and the
	/// pointer is stored at offset 4.
	/// </summary>
	internal unsafe static std.VectorIterator* InitializeIterator(std.VectorIterator* h, std.ElementPointer* _Ptr, std._Container_base_aux* _Pvector)
	{
		ResetIteratorWrapper((std.IteratorWrapper*)h);
		if (_Pvector == null || (uint)(*(int*)((int)_Pvector + 12)) > (uint)_Ptr || (uint)_Ptr > (uint)(*(int*)((int)_Pvector + 16)))
		{
			_invalid_parameter_noinfo();
		}
		axi((std._Iterator_base_aux*)h, _Pvector);
		*(int*)((int)h + 4) = (int)_Ptr;
		return h;
	}

	/// <summary>
	/// Both iterators must pass the axl and axg checks before the element pointers stored at offset
	/// 4 are compared.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IteratorEqual(std.VectorIterator* h, std.VectorIterator* _Right)
	{
		if (!axl((std._Iterator_base_aux*)h) || !axg((std._Iterator_base_aux*)h, (std._Iterator_base_aux*)_Right))
		{
			_invalid_parameter_noinfo();
		}
		int num;
		if (*(int*)((int)h + 4) == *(int*)((int)_Right + 4))
		{
			num = 1;
		}
		else
		{
			num = 0;
		}
		return num != 0;
	}

	internal unsafe static std.IteratorWrapper* ResetIteratorWrapper(std.IteratorWrapper* h)
	{
		ResetIteratorBase((std.IteratorBaseWrapper*)h);
		return h;
	}

	internal unsafe static std.IteratorBaseWrapper* ResetIteratorBase(std.IteratorBaseWrapper* h)
	{
		axh((std._Iterator_base_aux*)h);
		return h;
	}

	internal unsafe static std.fg* GetAllocator(std.fg* h, std.NativeBuffer* s)
	{
		return h;
	}

	/// <summary>
	/// Passes a default tag to the two-argument overload, which reads the raw element pointer out
	/// of the iterator slot.
	/// </summary>
	internal unsafe static std.ElementPointer* UncheckedPointer(std.ElementPointer** _It)
	{
		std._Unchanged_checked_iterator_base_type_tag _Ut = default(std._Unchanged_checked_iterator_base_type_tag);
		return UncheckedPointer(_It, _Ut);
	}

	internal unsafe static std.random_access_iterator_tag* GetIteratorCategory(std.random_access_iterator_tag* h, std.ElementPointer** s, std.ElementPointer** t)
	{
		return h;
	}

	internal unsafe static std._Nonscalar_ptr_iterator_tag GetPointerCategory(std.ElementPointer** h, std.ElementPointer** s)
	{
		std._Nonscalar_ptr_iterator_tag value = default(std._Nonscalar_ptr_iterator_tag);
		return value;
	}

	/// <summary>
	/// Walks in 28-byte steps until _First reaches _Last and leaves _Last itself untouched. Each
	/// element goes through DestroyElement, FreeElement and FreeBlock with flag 0, which runs its
	/// destructor but does not delete, because the memory belongs to the vector's block.
	/// </summary>
	internal unsafe static void DestroyElements(std.ElementPointer* _First, std.ElementPointer* _Last, std.NativeBuffer* _Al, std._Nonscalar_ptr_iterator_tag category)
	{
		while ((int)_First != (int)_Last)
		{
			DestroyElement(_Al, _First);
			_First = (std.ElementPointer*)((int)_First + 28);
		}
	}

	internal unsafe static void DestroyElement(std.NativeBuffer* h, std.ElementPointer* _Ptr)
	{
		FreeElement(_Ptr);
	}

	internal unsafe static std.ElementPointer* UncheckedPointer(std.ElementPointer** _It, std._Unchanged_checked_iterator_base_type_tag tag)
	{
		return (std.ElementPointer*)*(int*)_It;
	}

	/// <summary>
	/// Assigns element by element in 28-byte steps and returns the destination just past the last
	/// one written. Copying 3 elements returns _Dest + 84.
	/// </summary>
	internal unsafe static std.ElementPointer* CopyElements(std.ElementPointer* _First, std.ElementPointer* _Last, std.ElementPointer* _Dest, std.forward_iterator_tag iteratorCategory, std._Nonscalar_ptr_iterator_tag pointerCategory, std._Range_checked_iterator_tag rangeCategory)
	{
		while ((int)_First != (int)_Last)
		{
			AssignElement(_Dest, _First);
			_Dest = (std.ElementPointer*)((int)_Dest + 28);
			_First = (std.ElementPointer*)((int)_First + 28);
		}
		return _Dest;
	}

	internal unsafe static void FreeElement(std.ElementPointer* _Ptr)
	{
		FreeBlock(_Ptr, 0u);
	}

	/// <summary>
	/// Runs DestroyElementValue, then frees the memory only when bit 0 of s is set. The same
	/// address is returned either way.
	/// </summary>
	internal unsafe static void* FreeBlock(std.ElementPointer* h, uint s)
	{
		DestroyElementValue(h);
		if ((s & 1u) != 0u)
		{
			delete(h);
		}
		return h;
	}

	/// <summary>
	/// The allocator getters read raw fields at offsets 20 through 40. The CVideo getters forward
	/// here whenever an allocator is attached.
	/// </summary>
	internal unsafe static float GetTextureTv(CVMR9Allocator* h)
	{
		return *(float*)((int)h + 40);
	}

	internal unsafe static float GetTextureTu(CVMR9Allocator* h)
	{
		return *(float*)((int)h + 36);
	}

	internal unsafe static uint GetTextureHeight(CVMR9Allocator* h)
	{
		return (uint)(*(int*)((int)h + 32));
	}

	internal unsafe static uint GetTextureWidth(CVMR9Allocator* h)
	{
		return (uint)(*(int*)((int)h + 28));
	}

	internal unsafe static uint GetVideoHeight(CVMR9Allocator* h)
	{
		return (uint)(*(int*)((int)h + 24));
	}

	internal unsafe static uint GetVideoWidth(CVMR9Allocator* h)
	{
		return (uint)(*(int*)((int)h + 20));
	}

	/// <summary>
	/// Only stores the pointer at offset 100. No reference count is taken here.
	/// </summary>
	internal unsafe static void SetVideoDevice(CVMR9Allocator* h, IDirect3DDevice9* pDevice)
	{
		*(int*)((int)h + 100) = (int)pDevice;
	}

	/// <summary>
	/// Returns 0 regardless, after DeleteCriticalSection.
	/// </summary>
	internal unsafe static int DeleteCriticalSectionWrapper(ATL.CComCriticalSection* h)
	{
		DeleteCriticalSection((_RTL_CRITICAL_SECTION*)h);
		return 0;
	}

	[SpecialName]
	internal unsafe static ATL.BstrHolder* AssignBstrHolder(ATL.BstrHolder* h, ATL.BstrHolder* lp)
	{
		AssignBstr((ATL.BstrBase*)h, *(int*)lp);
		return h;
	}

	[SpecialName]
	internal unsafe static ATL.UnknownPtr* AssignUnknownPtr(ATL.UnknownPtr* h, ATL.UnknownPtr* lp)
	{
		// Hands the source's stored interface pointer to SetUnknown on the destination's holder.
		SetUnknown((ATL.UnknownHolder*)h, (IUnknown*)*(int*)lp);
		return h;
	}

	internal unsafe static void ReleaseUnknownHolder(ATL.UnknownHolder* h)
	{
		ReleaseUnknown((ATL.UnknownBase*)h);
	}

	/// <summary>
	/// Stores a copy of the source in the destination's slot. A failed copy of a non-empty source
	/// throws. A null source gives a null destination without throwing.
	/// </summary>
	[SpecialName]
	internal unsafe static ATL.ComBstr* AssignBstr(ATL.ComBstr* h, ATL.ComBstr* src)
	{
		*(int*)h = (int)CopyBstr(src);
		if (!IsBstrEmpty(src) && IsBstrEmpty(h))
		{
			AtlThrow(-2147024882);
		}
		return h;
	}

	/// <summary>
	/// Copies by byte length through SysStringByteLen and SysAllocStringByteLen, so embedded null
	/// characters and the exact length are preserved. A null source yields null.
	/// </summary>
	internal unsafe static char* CopyBstr(ATL.ComBstr* h)
	{
		char* result;
		if (IsBstrEmpty(h))
		{
			result = null;
		}
		else if (*(int*)h != 0)
		{
			result = SysAllocStringByteLen(*(int*)h, SysStringByteLen(*(int*)h));
		}
		else
		{
			result = SysAllocStringByteLen(null, 0u);
		}
		return result;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsBstrEmpty(ATL.ComBstr* h)
	{
		int num;
		if (*(int*)h == 0)
		{
			num = 1;
		}
		else
		{
			num = 0;
		}
		return num != 0;
	}

	/// <summary>
	/// The empty tag is written first because VariantCopy clears its destination before copying and
	/// needs a valid type there.
	/// </summary>
	[SpecialName]
	internal unsafe static ATL.CComVariant* ConstructVariant(ATL.CComVariant* h, ATL.CComVariant* varSrc)
	{
		*(short*)h = 0;
		AssignVariantChecked(h, (tagVARIANT*)varSrc);
		return h;
	}

	internal unsafe static int CopyVariant(ATL.CComVariant* h, tagVARIANT* pSrc)
	{
		return VariantCopy((tagVARIANT*)h, pSrc);
	}

	/// <summary>
	/// On a negative HRESULT from VariantCopy, the destination becomes type 10 carrying that
	/// HRESULT at offset 8 before AtlThrow. This gives it a defined value when the exception
	/// leaves.
	/// </summary>
	internal unsafe static void AssignVariantChecked(ATL.CComVariant* h, tagVARIANT* pSrc)
	{
		int num = CopyVariant(h, pSrc);
		if (num < 0)
		{
			*(short*)h = 10;
			*(int*)((int)h + 8) = num;
			AtlThrow(num);
		}
	}

	/// <summary>
	/// Moves ownership. The destination is zeroed, then takes the source's handle while
	/// DetachHandle sets the source to 0, so only one object holds it afterward.
	/// </summary>
	[SpecialName]
	internal unsafe static ATL.CHandle* AssignHandle(ATL.CHandle* s, ATL.CHandle* h)
	{
		*(int*)s = 0;
		SetHandleValue(s, DetachHandle(h));
		return s;
	}

	internal unsafe static void SetHandleValue(ATL.CHandle* s, void* h)
	{
		*(int*)s = (int)h;
	}

	/// <summary>
	/// Returns the stored handle and clears the slot, so the caller now owns the handle.
	/// </summary>
	internal unsafe static void* DetachHandle(ATL.CHandle* h)
	{
		void* result;
		void* value = (void*)*(int*)h;
		*(int*)h = 0;
		result = value;
		return result;
	}

	internal unsafe static ATL.CAtlReleaseManagedClassFactories* ReturnReleaseClassFactories(ATL.CAtlReleaseManagedClassFactories* h)
	{
		return h;
	}

	/// <summary>
	/// DetachRegKey returns the source's handle and zeroes both of the source's fields.
	/// SetRegKeyHandle then stores the handle in the destination with its second field set to 0.
	/// </summary>
	[SpecialName]
	internal unsafe static ATL.CRegKey* AssignRegKey(ATL.CRegKey* h, ATL.CRegKey* key)
	{
		*(int*)h = 0;
		*(int*)((int)h + 4) = *(int*)((int)key + 4);
		SetRegKeyHandle(h, DetachRegKey(key));
		return h;
	}

	internal unsafe static HKEY__* DetachRegKey(ATL.CRegKey* h)
	{
		HKEY__* result;
		HKEY__* value = (HKEY__*)*(int*)h;
		*(int*)h = 0;
		*(int*)((int)h + 4) = 0;
		result = value;
		return result;
	}

	internal unsafe static void SetRegKeyHandle(ATL.CRegKey* h, HKEY__* hKey)
	{
		*(int*)h = (int)hKey;
		*(int*)((int)h + 4) = 0;
	}

	[SpecialName]
	internal unsafe static D3DXFLOAT16* AssignFloat16(D3DXFLOAT16* h, D3DXFLOAT16* s)
	{
		*(ushort*)h = *(ushort*)s;
		return h;
	}

	internal unsafe static ATL.UnknownHolder* SetUnknown(ATL.UnknownHolder* h, IUnknown* lp)
	{
		SetUnknown((ATL.UnknownBase*)h, lp);
		return h;
	}

	/// <summary>
	/// Treats the destination as a 1024-wide-character buffer. wcscat_s returns a nonzero error
	/// instead of writing past the end when the result would not fit.
	/// </summary>
	internal unsafe static int AppendWideString(a.FileNameBuffer* _Dest, char* _Source)
	{
		return wcscat_s((char*)_Dest, 1024u, _Source);
	}

	internal unsafe static void ResetThreadNode(ThreadNode* h)
	{
	}

	/// <summary>
	/// The event helpers all use the Win32 handle stored at offset 4 of Event.
	/// </summary>
	internal unsafe static void CloseEventHandle(Event* h)
	{
		CloseHandle(*(int*)((int)h + 4));
	}

	internal unsafe static void SignalEvent(Event* h)
	{
		SetEvent(*(int*)((int)h + 4));
	}

	internal unsafe static void ResetEventHandle(Event* h)
	{
		ResetEvent(*(int*)((int)h + 4));
	}

	/// <summary>
	/// uint.MaxValue is the infinite timeout, so this blocks until the event is signaled. The wait
	/// result is discarded.
	/// </summary>
	internal unsafe static void WaitEvent(Event* h)
	{
		WaitForSingleObject(*(int*)((int)h + 4), uint.MaxValue);
	}

	/// <summary>
	/// Waiting and signaling use two different events inside Thread, at offsets 28 and 20. A wait
	/// here is therefore not satisfied by SignalThreadEvent on the same object.
	/// </summary>
	internal unsafe static void WaitThreadEvent(Thread* h)
	{
		WaitEvent((Event*)((int)h + 28));
	}

	internal unsafe static void SignalThreadEvent(Thread* h)
	{
		SignalEvent((Event*)((int)h + 20));
	}

	/// <summary>
	/// Destroys the thread, then frees its memory only when bit 0 of s is set. DeleteThreadNode
	/// follows the same rule with a reset step that is empty.
	/// </summary>
	internal unsafe static void* DeleteThread(Thread* h, uint s)
	{
		DestroyThread(h);
		if ((s & 1u) != 0u)
		{
			delete(h);
		}
		return h;
	}

	internal unsafe static void* DeleteThreadNode(ThreadNode* h, uint s)
	{
		ResetThreadNode(h);
		if ((s & 1u) != 0u)
		{
			delete(h);
		}
		return h;
	}

	/// <summary>
	/// Elements are 4-byte pointers, so the count is the byte span shifted right by 2. 12 bytes
	/// hold 3 threads.
	/// </summary>
	internal unsafe static uint GetThreadCount(std.ThreadVector* h)
	{
		return (uint)(*(int*)((int)h + 16) - *(int*)((int)h + 12) >> 2);
	}

	/// <summary>
	/// Bounds-checked like GetElementAt, but with 4-byte slots: position 2 is 8 bytes past first.
	/// </summary>
	internal unsafe static Thread** GetThreadAt(std.ThreadVector* h, uint _Pos)
	{
		if (_Pos >= GetThreadCount(h))
		{
			_invalid_parameter_noinfo();
		}
		return (Thread**)((int)(*(int*)((int)h + 12)) + (int)(_Pos * 4));
	}

	/// <summary>
	/// Node iterators take the first or last pointer and are tied to the node vector in the same
	/// way as the 28-byte vector's iterators.
	/// </summary>
	internal unsafe static std.ThreadNodeIterator* GetThreadNodeBegin(std.ThreadNodeVector* h, std.ThreadNodeIterator* s)
	{
		InitializeThreadNodeIterator(s, *(int*)((int)h + 12), (std._Container_base_aux*)h);
		return s;
	}

	internal unsafe static std.ThreadNodeIterator* GetThreadNodeEnd(std.ThreadNodeVector* h, std.ThreadNodeIterator* s)
	{
		InitializeThreadNodeIterator(s, *(int*)((int)h + 16), (std._Container_base_aux*)h);
		return s;
	}

	internal unsafe static uint GetThreadNodeCount(std.ThreadNodeVector* h)
	{
		return (uint)(*(int*)((int)h + 16) - *(int*)((int)h + 12) >> 2);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsThreadNodeEmpty(std.ThreadNodeVector* h)
	{
		int num;
		if (GetThreadNodeCount(h) == 0u)
		{
			num = 1;
		}
		else
		{
			num = 0;
		}
		return num != 0;
	}

	internal unsafe static ThreadNode** GetThreadNodeAt(std.ThreadNodeVector* h, uint _Pos)
	{
		if (_Pos >= GetThreadNodeCount(h))
		{
			_invalid_parameter_noinfo();
		}
		return (ThreadNode**)((int)(*(int*)((int)h + 12)) + (int)(_Pos * 4));
	}

	/// <summary>
	/// Does nothing on an empty vector. Otherwise it destroys the last 4-byte slot and moves the
	/// last pointer back by 4, keeping the storage.
	/// </summary>
	internal unsafe static void PopThreadNode(std.ThreadNodeVector* h)
	{
		if (!IsThreadNodeEmpty(h))
		{
			DestroyNodeRange(h, *(int*)((int)h + 16) - 4, *(int*)((int)h + 16));
			*(int*)((int)h + 16) = *(int*)((int)h + 16) - 4;
		}
	}

	internal unsafe static ThreadNode** GetThreadNodeIterator(std.ThreadNodeIterator* h)
	{
		return DereferenceThreadNodeIterator((std.ThreadNodeIteratorBase*)h);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool ThreadNodeIteratorNotEqual(std.ThreadNodeIteratorBase* h, std.ThreadNodeIteratorBase* _Right)
	{
		int num;
		if (!ThreadNodeIteratorEqual(h, _Right))
		{
			num = 1;
		}
		else
		{
			num = 0;
		}
		return num != 0;
	}

	/// <summary>
	/// Measures capacity, end of storage (offset 20) minus first, rather than the count. It returns
	/// 0 when no block exists: 40 reserved bytes give 10.
	/// </summary>
	internal unsafe static uint GetThreadVectorSize(std.ThreadVector* h)
	{
		int num;
		if (*(int*)((int)h + 12) == 0)
		{
			num = 0;
		}
		else
		{
			num = *(int*)((int)h + 20) - *(int*)((int)h + 12) >> 2;
		}
		return (uint)num;
	}

	internal unsafe static std.ThreadIterator* GetThreadIteratorBegin(std.ThreadVector* h, std.ThreadIterator* s)
	{
		InitializeThreadIterator(s, *(int*)((int)h + 12), (std._Container_base_aux*)h);
		return s;
	}

	internal unsafe static std.ThreadIterator* GetThreadIteratorEnd(std.ThreadVector* h, std.ThreadIterator* s)
	{
		InitializeThreadIterator(s, *(int*)((int)h + 16), (std._Container_base_aux*)h);
		return s;
	}

	/// <summary>
	/// Fills _Count slots from _Ptr with *_Val, then returns the address just past them, _Ptr +
	/// _Count × 4.
	/// </summary>
	internal unsafe static Thread** UninitializedFillThreads(std.ThreadVector* h, Thread** _Ptr, uint _Count, Thread** _Val)
	{
		FillUninitialized(_Ptr, _Count, _Val, (std.ThreadAllocator*)((int)h + 8));
		return (Thread**)((int)_Ptr + (int)(_Count * 4));
	}

	/// <summary>
	/// Same capacity measure for the node vector. It is 0 until a block exists.
	/// </summary>
	internal unsafe static uint GetThreadNodeVectorSize(std.ThreadNodeVector* h)
	{
		int num;
		if (*(int*)((int)h + 12) == 0)
		{
			num = 0;
		}
		else
		{
			num = *(int*)((int)h + 20) - *(int*)((int)h + 12) >> 2;
		}
		return (uint)num;
	}
}
