/*
 * Provides the low-level helpers behind geometry and string handling, all working on raw struct
 * pointers at fixed byte offsets. Byte and wide strings store their text inline until capacity
 * reaches 16 bytes, then on the heap. Point and polygon vectors grow by half their capacity, and
 * must save an index before growing when the value being added lives inside the vector. Managed
 * objects such as GeometryPick and PrintingGeometry are held as GCHandles in a 32-bit slot, which
 * each Free call must release and zero. PointInTriangle is a standalone integer crossing test that
 * counts boundary points as inside.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using ang;
using aut;
using Flower;
using Snow;
using std;
using Point = System.Drawing.Point;

internal partial class Module1
{
	/// <summary>
	/// Crossing-number test over edges p1→p2, p2→p3, p3→p1 that flips `inside` for each edge
	/// crossing the horizontal ray to the right of pt. A vertex hit, a horizontal edge through pt,
	/// or a zero cross product returns true at once, so boundary points count as inside. Example:
	/// triangle (0,0),(10,0),(0,10) with pt (2,2): only edge (10,0)→(0,10) crosses, cross = 8*8 -
	/// (-2)*(-2) = 60 &gt; 0 while Y rises, so `inside` becomes 1 and the result is true.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool PointInTriangle(Point p1, Point p2, Point p3, Point pt)
	{
		int inside = 0;
		Point previous = p1;
		// i = 1, 2, 3 selects p2, p3, then p1 as the edge end, while `previous` holds the edge
		// start.
		for (int i = 1; i < 4; i++)
		{
			Point vertex;
			if (i == 3)
			{
				vertex = p1;
			}
			else
			{
				Point other;
				if (i != 1)
				{
					Point candidate = p3;
					other = candidate;
				}
				else
				{
					Point candidate = p2;
					other = candidate;
				}
				vertex = other;
			}
			Point current = vertex;
			if (current.Y == pt.Y)
			{
				if (current.X == pt.X)
				{
					return true;
				}
				// Both ends lie on pt's row and pt.X falls between their X values, so pt is on
				// this horizontal edge.
				if (previous.Y == pt.Y && (current.X > pt.X) == (previous.X < pt.X))
				{
					return true;
				}
			}
			// Edges whose ends are on the same side of pt.Y cannot cross the ray, so they are
			// skipped but still become the next edge start.
			if ((previous.Y >= pt.Y) == (current.Y >= pt.Y))
			{
				previous = current;
				continue;
			}
			// Both ends right of pt always cross. A straddling edge needs the cross-product sign
			// to tell which side of the edge pt lies on.
			if (previous.X >= pt.X)
			{
				if (current.X > pt.X)
				{
					inside = 1 - inside;
				}
				else
				{
					// Zero means pt is collinear with this straddling edge, which places it on the
					// edge.
					int cross = (previous.X - pt.X) * (current.Y - pt.Y) - (current.X - pt.X) * (previous.Y - pt.Y);
					if (cross == 0)
					{
						return true;
					}
					if ((cross > 0) == (current.Y > previous.Y))
					{
						inside = 1 - inside;
					}
				}
			}
			else if (current.X > pt.X)
			{
				int cross = (previous.X - pt.X) * (current.Y - pt.Y) - (current.X - pt.X) * (previous.Y - pt.Y);
				if (cross == 0)
				{
					return true;
				}
				if ((cross > 0) == (current.Y > previous.Y))
				{
					inside = 1 - inside;
				}
			}
			previous = current;
		}
		return inside != 0;
	}

	/// <summary>
	/// Bit 0 of _Flags decides whether the memory is also released with delete. bdt runs first
	/// either way, and the pointer is returned in both cases.
	/// </summary>
	internal static unsafe void* DeleteSplitData(SplitData* _This, uint _Flags)
	{
		bdt(_This);
		if ((_Flags & 1) != 0)
		{
			delete((void*)_This);
		}
		return _This;
	}

	/// <summary>
	/// The GCHandle is stored as an int in the struct's first slot, so the GeometryPick stays
	/// reachable until FreeDrawingCanvas runs.
	/// </summary>
	internal static unsafe DrawingCanvas* InitDrawingCanvas(DrawingCanvas* _This, GeometryPick r)
	{
		IntPtr intPtr = (IntPtr)GCHandle.Alloc(r);
		*(int*)_This = (int)intPtr;
		return _This;
	}

	[SpecialName]
	internal static unsafe DrawingCanvas* AssignDrawingCanvas(DrawingCanvas* _This, DrawingCanvas* _Right)
	{
		// The new handle is allocated before the old one is freed, so assigning a canvas to itself
		// keeps its target alive.
		GCHandle handle = (GCHandle)new IntPtr(*(int*)_Right);
		IntPtr ptr = (IntPtr)GCHandle.Alloc(handle.Target);
		if (*(int*)_This != 0)
		{
			((GCHandle)new IntPtr(*(int*)_This)).Free();
		}
		*(int*)_This = (int)ptr;
		return _This;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeDrawingCanvas(DrawingCanvas* _This)
	{
		// Zeroing the slot after Free lets a later assignment see 0 and skip freeing a released
		// handle.
		GCHandle handle = (GCHandle)new IntPtr(*(int*)_This);
		handle.Free();
		*(int*)_This = 0;
	}

	[SecuritySafeCritical]
	internal static unsafe GeometryPick GetCanvasPick(DrawingCanvas* _This)
	{
		GCHandle handle = (GCHandle)new IntPtr(*(int*)_This);
		return (GeometryPick)handle.Target;
	}

	/// <summary>
	/// The pen keeps its current position as doubles at byte offsets 8 (x) and 16 (y). The geometry
	/// handle sits at offset 4.
	/// </summary>
	internal static unsafe void PenMoveTo(PrintingShxPen* _This, double x, double y)
	{
		*(double*)((byte*)_This + 8) = x;
		*(double*)((byte*)_This + 16) = y;
	}

	/// <summary>
	/// Draws from the stored position to (x, y) and then moves there, so a run of PenLineTo calls
	/// after one PenMoveTo gives a connected polyline.
	/// </summary>
	internal static unsafe void PenLineTo(PrintingShxPen* _This, double x, double y)
	{
		GetGeometry((PlotGeometryHandle*)((byte*)_This + 4)).DrawLine(*(double*)((byte*)_This + 8), *(double*)((byte*)_This + 16), x, y);
		*(double*)((byte*)_This + 8) = x;
		*(double*)((byte*)_This + 16) = y;
	}

	internal static unsafe void PenFlush(PrintingShxPen* _This)
	{
	}

	/// <summary>
	/// Frees the geometry handle. The pen must not draw again until a new handle is stored.
	/// </summary>
	internal static unsafe void ReleasePen(PrintingShxPen* _This)
	{
		FreeGeometryHandle((PlotGeometryHandle*)((byte*)_This + 4));
	}

	internal static unsafe PlotGeometryHandle* InitGeometryHandle(PlotGeometryHandle* _This, PrintingGeometry r)
	{
		IntPtr intPtr = (IntPtr)GCHandle.Alloc(r);
		*(int*)_This = (int)intPtr;
		return _This;
	}

	[SpecialName]
	internal static unsafe PlotGeometryHandle* AssignGeometryHandle(PlotGeometryHandle* _This, PlotGeometryHandle* _Right)
	{
		GCHandle handle = (GCHandle)new IntPtr(*(int*)_Right);
		IntPtr ptr = (IntPtr)GCHandle.Alloc(handle.Target);
		if (*(int*)_This != 0)
		{
			((GCHandle)new IntPtr(*(int*)_This)).Free();
		}
		*(int*)_This = (int)ptr;
		return _This;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeGeometryHandle(PlotGeometryHandle* _This)
	{
		GCHandle handle = (GCHandle)new IntPtr(*(int*)_This);
		handle.Free();
		*(int*)_This = 0;
	}

	[SecuritySafeCritical]
	internal static unsafe PrintingGeometry GetGeometry(PlotGeometryHandle* _This)
	{
		GCHandle handle = (GCHandle)new IntPtr(*(int*)_This);
		return (PrintingGeometry)handle.Target;
	}

	internal static unsafe void DestroyNodeIterator(std.jt* _This)
	{
		DestroyNodeConstIterator((std.ju*)_This);
	}

	internal static unsafe void DestroyNodeConstIterator(std.ju* _This)
	{
		abf((std._Iterator_base12*)_This);
	}

	[SpecialName]
	internal static unsafe std.ju* AssignNodeConstIterator(std.ju* _This, std.ju* _Right)
	{
		ResetIteratorBase((std._Iterator_base12*)_This, (std._Iterator_base12*)_Right);
		return _This;
	}

	[SpecialName]
	internal static unsafe std.js* AssignNodeIterator(std.js* _This, std.js* _Right)
	{
		aqp((std.jt*)_This, (std.jt*)_Right);
		return _This;
	}

	internal static unsafe void DestroyRuntimeError(std.runtime_error* _This)
	{
		bbn((std.exception*)_This);
	}

	/// <summary>
	/// Copies the 32-bit field and then passes the copied value to bea.
	/// </summary>
	[SpecialName]
	internal static unsafe std.locale* AssignLocale(std.locale* _This, std.locale* _Right)
	{
		*(int*)_This = *(int*)_Right;
		bea(*(int*)_This);
		return _This;
	}

	[SpecialName]
	internal static unsafe std.jv* AssignItemIterator(std.jv* _This, std.jv* _Right)
	{
		aqy((std.jw*)_This, (std.jw*)_Right);
		return _This;
	}

	[SpecialName]
	internal static unsafe std.jx* AssignItemConstIterator(std.jx* _This, std.jx* _Right)
	{
		ResetIteratorBase((std._Iterator_base12*)_This, (std._Iterator_base12*)_Right);
		return _This;
	}

	internal static unsafe void DestroyItemConstIterator(std.jx* _This)
	{
		abf((std._Iterator_base12*)_This);
	}

	internal static unsafe void DestroyItemIterator(std.jw* _This)
	{
		DestroyItemConstIterator((std.jx*)_This);
	}

	/// <summary>
	/// Byte-string layout: int[1] is the heap pointer or the start of the 16-byte inline buffer at
	/// byte 4, int[5] is the size, int[6] is the capacity, and the allocator sits at byte 28.
	/// </summary>
	internal static unsafe uint StringSize(std.hr* _This)
	{
		return (uint)((int*)_This)[5];
	}

	/// <summary>
	/// memmove is used because erase shifts text within one buffer, where source and destination
	/// overlap.
	/// </summary>
	internal static unsafe sbyte* CharMove(sbyte* _First1, sbyte* _First2, uint _Count)
	{
		return (sbyte*)memmove(_First1, _First2, _Count);
	}

	/// <summary>
	/// Clamps _Count to the chars left after _Off, shifts the tail down, and then sets the new
	/// size. Example: size 10, _Off 3, _Count 100 clamps to 7, no tail is moved, and the size
	/// becomes 3. With _Count 4, chars 7..9 move to 3 and the size becomes 6.
	/// </summary>
	internal static unsafe std.hr* EraseString(std.hr* _This, uint _Off, uint _Count)
	{
		if ((uint)((int*)_This)[5] < _Off)
		{
			ard(_This);
		}
		if ((uint)(((int*)_This)[5] - (int)_Off) < _Count)
		{
			_Count = (uint)((int*)_This)[5] - _Off;
		}
		if (0 < _Count)
		{
			CharMove(GetStringPtr(_This) + (int)_Off, GetStringPtr(_This) + (int)_Off + (int)_Count, (uint)((int*)_This)[5] - _Off - _Count);
			arv(_This, (uint)((int*)_This)[5] - _Count);
		}
		return _This;
	}

	internal static unsafe sbyte* GetStringPtrConst(std.hr* _This)
	{
		// A capacity of 16 or more means the text is on the heap. Below 16 it lives inline from
		// byte 4.
		void* ptr = ((uint)((int*)_This)[6] >= 16) ? (void*)((int*)_This)[1] : (void*)((byte*)_This + 4);
		return (sbyte*)ptr;
	}

	/// <summary>
	/// Copies at most _Count chars from _Right starting at _Roff, never past _Right's end.
	/// </summary>
	internal static unsafe std.hr* AssignString(std.hr* _This, std.hr* _Right, uint _Roff, uint _Count)
	{
		if (StringSize(_Right) < _Roff)
		{
			ard(_This);
		}
		uint length = StringSize(_Right) - _Roff;
		if (_Count < length)
		{
			length = _Count;
		}
		// Self-assignment trims past the kept range before dropping the prefix. Erasing the prefix
		// first would shift the text and make _Roff + length point at the wrong place.
		if (_This == _Right)
		{
			EraseString(_This, _Roff + length, ui);
			EraseString(_This, 0u, _Roff);
		}
		else if (GrowString(_This, length, false))
		{
			CharCopy(GetStringPtr(_This), GetStringPtrConst(_Right) + (int)_Roff, length);
			arv(_This, length);
		}
		return _This;
	}

	internal static unsafe uint StringMaxAlloc(StringStorage* _This)
	{
		uint num = uint.MaxValue;
		uint result;
		// The positive check always holds, so this always returns uint.MaxValue.
		if (0 < num)
		{
			result = num;
		}
		else
		{
			result = 1u;
		}
		return result;
	}

	internal static unsafe uint StringMaxSize(std.hr* _This)
	{
		// The maximum size is one below the allocation maximum, with 1 as the floor.
		uint num = StringMaxAlloc((StringStorage*)((byte*)_This + 28));
		uint result;
		if (num <= 1)
		{
			result = 1u;
		}
		else
		{
			result = num - 1;
		}
		return result;
	}

	internal static unsafe sbyte* AllocateChars(StringStorage* _This, uint _Count)
	{
		return arl(_Count, 0);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool GrowString(std.hr* _This, uint _Newsize, [MarshalAs(UnmanagedType.U1)] bool _Trim)
	{
		// Past the maximum size, ari runs before any growth.
		if (StringMaxSize(_This) < _Newsize)
		{
			ari(_This);
		}
		if ((uint)((int*)_This)[6] < _Newsize)
		{
			// Capacity is too small, so arn receives the new size together with the current size.
			arn(_This, _Newsize, (uint)((int*)_This)[5]);
		}
		else if (_Trim && _Newsize < 16)
		{
			// When trimming a short string, TidyString moves the text back inline and keeps
			// min(_Newsize, size) chars.
			TidyString(_This, _Built: true, (_Newsize < (uint)((int*)_This)[5]) ? _Newsize : ((uint)((int*)_This)[5]));
		}
		else if (_Newsize == 0)
		{
			arv(_This, 0u);
		}
		// true means there are chars to copy, and callers skip copying on false.
		return 0 < _Newsize;
	}

	internal static unsafe ContainerAllocator* InitContainerAllocator(ContainerAllocator* _This, StringStorage* _Exarg)
	{
		return _This;
	}

	internal static unsafe sbyte* CharCopy(sbyte* _First1, sbyte* _First2, uint _Count)
	{
		return (sbyte*)memcpy(_First1, _First2, _Count);
	}

	internal static unsafe void DeallocateChars(StringStorage* _This, sbyte* _Ptr, uint __unnamed001)
	{
		delete((void*)_Ptr);
	}

	internal static unsafe void AssignChar(sbyte* _Left, sbyte* _Right)
	{
		*_Left = *_Right;
	}

	internal static unsafe sbyte* GetStringPtr(std.hr* _This)
	{
		void* ptr = ((uint)((int*)_This)[6] >= 16) ? (void*)((int*)_This)[1] : (void*)((byte*)_This + 4);
		return (sbyte*)ptr;
	}

	internal static unsafe void TidyString(std.hr* _This, [MarshalAs(UnmanagedType.U1)] bool _Built, uint _Newsize)
	{
		if (_Built && (uint)((int*)_This)[6] >= 16)
		{
			// The heap pointer is read first because int[1] overlaps the inline buffer, which the
			// copy below overwrites.
			sbyte* ptr = (sbyte*)((int*)_This)[1];
			if (0 < _Newsize)
			{
				CharCopy((sbyte*)((byte*)_This + 4), ptr, _Newsize);
			}
			// The block is released with capacity + 1, which counts the terminator slot.
			DeallocateChars((StringStorage*)((byte*)_This + 28), ptr, (uint)(((int*)_This)[6] + 1));
		}
		((int*)_This)[6] = 15;
		arv(_This, _Newsize);
	}

	internal static unsafe char* WideStringCStr(std.jb* _This)
	{
		return GetWideStringPtrConst(_This);
	}

	[SpecialName]
	internal static unsafe std.kn* AssignWideAllocator(std.kn* _This, std.kn* _Right)
	{
		return _This;
	}

	internal static unsafe std.kn* InitWideAllocator(std.kn* _This)
	{
		return _This;
	}

	internal static unsafe ContainerAllocator* InitContainerAllocator(ContainerAllocator* _This, std.kn* _Exarg)
	{
		return _This;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsInsideWideString(std.jb* _This, char* _Ptr)
	{
		// true only for a non-null pointer inside [start, start + size chars). The end is measured
		// in bytes, at 2 per char.
		if (_Ptr == null || (byte*)_Ptr < (byte*)GetWideStringPtr(_This) || (byte*)GetWideStringPtr(_This) + ((int*)_This)[5] * 2 <= (byte*)_Ptr)
		{
			return false;
		}
		return true;
	}

	internal static unsafe uint WideStringSize(std.jb* _This)
	{
		return (uint)((int*)_This)[5];
	}

	internal static unsafe char* wmemmove(char* _S1, char* _S2, uint _N)
	{
		// _N counts wide chars, so it is doubled to get bytes.
		return (char*)memmove(_S1, _S2, _N * 2u);
	}

	internal static unsafe char* WideCharMove(char* _First1, char* _First2, uint _Count)
	{
		return wmemmove(_First1, _First2, _Count);
	}

	/// <summary>
	/// Wide version of EraseString: same clamping and tail shift in 2-byte chars.
	/// </summary>
	internal static unsafe std.jb* EraseWideString(std.jb* _This, uint _Off, uint _Count)
	{
		if ((uint)((int*)_This)[5] < _Off)
		{
			ash(_This);
		}
		if ((uint)(((int*)_This)[5] - (int)_Off) < _Count)
		{
			_Count = (uint)((int*)_This)[5] - _Off;
		}
		if (0 < _Count)
		{
			WideCharMove(GetWideStringPtr(_This) + (int)_Off, GetWideStringPtr(_This) + (int)_Off + (int)_Count, (uint)((int*)_This)[5] - _Off - _Count);
			asx(_This, (uint)((int*)_This)[5] - _Count);
		}
		return _This;
	}

	internal static unsafe char* GetWideStringPtrConst(std.jb* _This)
	{
		// Wide strings go to the heap once capacity reaches 8 chars, the same 16 inline bytes.
		void* ptr = ((uint)((int*)_This)[6] >= 8) ? (void*)((int*)_This)[1] : (void*)((byte*)_This + 4);
		return (char*)ptr;
	}

	internal static unsafe std.jb* AssignWideString(std.jb* _This, std.jb* _Right, uint _Roff, uint _Count)
	{
		if (WideStringSize(_Right) < _Roff)
		{
			ash(_This);
		}
		uint length = WideStringSize(_Right) - _Roff;
		if (_Count < length)
		{
			length = _Count;
		}
		// Trims past the kept range first, then the prefix, as in AssignString.
		if (_This == _Right)
		{
			EraseWideString(_This, _Roff + length, uk);
			EraseWideString(_This, 0u, _Roff);
		}
		else if (GrowWideString(_This, length, false))
		{
			WideCharCopy(GetWideStringPtr(_This), GetWideStringPtrConst(_Right) + (int)_Roff, length);
			asx(_This, length);
		}
		return _This;
	}

	internal static unsafe uint WideMaxAlloc(std.kn* _This)
	{
		// Always returns 2147483647, because the positive check holds.
		uint num = 2147483647u;
		uint result;
		if (0 < num)
		{
			result = num;
		}
		else
		{
			result = 1u;
		}
		return result;
	}

	internal static unsafe uint WideStringMaxSize(std.jb* _This)
	{
		uint num = WideMaxAlloc((std.kn*)((byte*)_This + 28));
		uint result;
		if (num <= 1)
		{
			result = 1u;
		}
		else
		{
			result = num - 1;
		}
		return result;
	}

	internal static unsafe char* AllocateWideChars(std.kn* _This, uint _Count)
	{
		return asp(_Count, 0);
	}

	internal static unsafe void DeallocateWideChars(std.kn* _This, char* _Ptr, uint __unnamed001)
	{
		delete((void*)_Ptr);
	}

	internal static unsafe void TidyWideString(std.jb* _This, [MarshalAs(UnmanagedType.U1)] bool _Built, uint _Newsize)
	{
		if (_Built && (uint)((int*)_This)[6] >= 8)
		{
			// Saved before the inline copy overwrites the pointer slot at byte 4.
			char* ptr = (char*)((int*)_This)[1];
			if (0 < _Newsize)
			{
				WideCharCopy((char*)((byte*)_This + 4), ptr, _Newsize);
			}
			DeallocateWideChars((std.kn*)((byte*)_This + 28), ptr, (uint)(((int*)_This)[6] + 1));
		}
		((int*)_This)[6] = 7;
		asx(_This, _Newsize);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool GrowWideString(std.jb* _This, uint _Newsize, [MarshalAs(UnmanagedType.U1)] bool _Trim)
	{
		if (WideStringMaxSize(_This) < _Newsize)
		{
			asm(_This);
		}
		if ((uint)((int*)_This)[6] < _Newsize)
		{
			asr(_This, _Newsize, (uint)((int*)_This)[5]);
		}
		else if (_Trim && _Newsize < 8)
		{
			TidyWideString(_This, _Built: true, (_Newsize < (uint)((int*)_This)[5]) ? _Newsize : ((uint)((int*)_This)[5]));
		}
		else if (_Newsize == 0)
		{
			asx(_This, 0u);
		}
		return 0 < _Newsize;
	}

	internal static unsafe char* wmemcpy(char* _S1, char* _S2, uint _N)
	{
		return (char*)memcpy(_S1, _S2, _N * 2u);
	}

	internal static unsafe char* WideCharCopy(char* _First1, char* _First2, uint _Count)
	{
		return wmemcpy(_First1, _First2, _Count);
	}

	internal static unsafe void AssignWideChar(char* _Left, char* _Right)
	{
		*(ushort*)_Left = *(ushort*)_Right;
	}

	internal static unsafe char* GetWideStringPtr(std.jb* _This)
	{
		void* ptr = ((uint)((int*)_This)[6] >= 8) ? (void*)((int*)_This)[1] : (void*)((byte*)_This + 4);
		return (char*)ptr;
	}

	internal static unsafe uint WideStringLength(char* _First)
	{
		return wcslen(_First);
	}

	internal static unsafe int GetCircleKind(aut.Circle2d* _This)
	{
		// Always returns 3, whatever the circle.
		return 3;
	}

	/// <summary>
	/// Layout: x double at byte 0, y double at byte 8.
	/// </summary>
	internal static unsafe ang.Vector2d* InitVector2d(ang.Vector2d* _This, double x, double y)
	{
		*(double*)_This = x;
		*(double*)((byte*)_This + 8) = y;
		return _This;
	}

	internal static unsafe ang.Point2d* InitPoint2d(ang.Point2d* _This)
	{
		return InitPoint2d(_This, 0.0, 0.0);
	}

	internal static unsafe ang.Point2d* InitPoint2d(ang.Point2d* _This, double x, double y)
	{
		*(double*)_This = x;
		*(double*)((byte*)_This + 8) = y;
		return _This;
	}

	/// <summary>
	/// Clears the buffer, then deletes the object itself only when bit 0 of _Flags is set.
	/// </summary>
	internal static unsafe void* DeletePointBuffer(PointBuffer* _This, uint _Flags)
	{
		ClearPointBuffer(_This);
		if ((_Flags & 1) != 0)
		{
			delete((void*)_This);
		}
		return _This;
	}

	/// <summary>
	/// Values within 0.01 of zero count as zero. Example: 0.005 gives 0, 0.5 gives 1, and -0.02
	/// gives -1.
	/// </summary>
	internal static int GetSign(double u)
	{
		if (u > -0.01 && u < 0.01)
		{
			return 0;
		}
		// After the dead-zone test fails, u > -0.01 can only mean u >= 0.01.
		if (u > -0.01)
		{
			return 1;
		}
		return -1;
	}

	internal static unsafe void ClearPointBuffer(PointBuffer* _This)
	{
		// The storage pointer is zeroed after free, so a second clear does not free it again. The
		// count at byte 4 is reset either way.
		if (*(int*)_This != 0)
		{
			free((void*)(*(int*)_This));
			*(int*)_This = 0;
		}
		*(int*)((byte*)_This + 4) = 0;
	}

	internal static unsafe int GetPointBufferCount(PointBuffer* _This)
	{
		return *(int*)((byte*)_This + 4);
	}

	/// <summary>
	/// Items are 16 bytes each, so index 3 is base + 48. The caller must keep index below
	/// GetPointBufferCount.
	/// </summary>
	internal static unsafe aut.Point2d* GetPointBufferItem(PointBuffer* _This, int index)
	{
		return (aut.Point2d*)(*(int*)_This + index * 16);
	}

	internal static unsafe Flower.Point* InitPoint(Flower.Point* _This, double x, double y)
	{
		*(double*)_This = x;
		*(double*)((byte*)_This + 8) = y;
		return _This;
	}

	/// <summary>
	/// Returns poly so calls can be chained.
	/// </summary>
	internal static unsafe PointVector* AppendPoint(PointVector* poly, Flower.Point* p)
	{
		PushBackPoint(poly, p);
		return poly;
	}

	/// <summary>
	/// Each point is shifted by (x, y). Example: (1, 2) with x = 10, y = -1 gives (11, 1). An empty
	/// vector gives an empty array.
	/// </summary>
	internal static unsafe Snow.Point2d[] ToPoint2dArray(PointVector* ps, double x, double y)
	{
		Snow.Point2d[] array = null;
		int count = (int)GetPointCount(ps);
		array = new Snow.Point2d[count];
		int index = 0;
		while (index < count)
		{
			Snow.Point2d point = new Snow.Point2d(*(double*)atq(ps, (uint)index) + x, *(double*)((byte*)atq(ps, (uint)index) + 8) + y);
			array[index] = point;
			index++;
		}
		return array;
	}

	internal static unsafe void DestroyClipper(Clipper* _This)
	{
		// Both calls work on the sub-object at byte offset 108.
		atn((Clipper*)((byte*)_This + 108));
		bfe((ClipperBase*)((byte*)_This + 108));
	}

	/// <summary>
	/// Pairs the index-th element of ps with pts[index], passing the shared offset (x, y).
	/// </summary>
	internal static unsafe void FillPolygons(std.gk* ps, PolygonList pts, double x, double y)
	{
		int index = 0;
		while (index < pts.Count)
		{
			aci(atv(ps, (uint)index), pts[index], x, y);
			index++;
		}
	}

	/// <summary>
	/// Vector layout: int[1] is the first element, int[2] the end of the used range, int[3] the end
	/// of capacity, and the allocator is at byte 16. Elements are 16 bytes.
	/// </summary>
	internal static unsafe void PushBackPoint(PointVector* _This, Flower.Point* _Val)
	{
		if (IsInsidePointVector(_This, awd(_Val)))
		{
			// When the value lives inside this vector, its index is taken before reserving,
			// because growth can move the storage. The copy is then read from the new storage by
			// index. Example: first + 32 gives index 2.
			uint index = (uint)(((byte*)awd(_Val) - (byte*)((int*)_This)[1]) >> 4);
			if (((int*)_This)[2] == ((int*)_This)[3])
			{
				ReservePointVector(_This, 1u);
			}
			aub(_This, (Flower.Point*)((int*)_This)[2], (Flower.Point*)((int*)_This)[2]);
			awe((PointAllocator*)((byte*)_This + 16), (Flower.Point*)((int*)_This)[2], (Flower.Point*)(((int*)_This)[1] + (int)(index * 16)));
			((int*)_This)[2] = ((int*)_This)[2] + 16;
		}
		else
		{
			if (((int*)_This)[2] == ((int*)_This)[3])
			{
				ReservePointVector(_This, 1u);
			}
			aub(_This, (Flower.Point*)((int*)_This)[2], (Flower.Point*)((int*)_This)[2]);
			ConstructPointAt((PointAllocator*)((byte*)_This + 16), (Flower.Point*)((int*)_This)[2], _Val);
			((int*)_This)[2] = ((int*)_This)[2] + 16;
		}
	}

	internal static unsafe uint PolygonVectorSize(std.gk* _This)
	{
		// Polygon elements are 20 bytes, so the count is the byte span divided by 20.
		return (uint)((((int*)_This)[2] - ((int*)_This)[1]) / 20);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsInsidePointVector(PointVector* _This, Flower.Point* _Ptr)
	{
		byte* ptr = (byte*)_Ptr;
		if (ptr < (byte*)((int*)_This)[2])
		{
			byte* first = (byte*)((int*)_This)[1];
			if (first <= ptr)
			{
				return true;
			}
		}
		return false;
	}

	internal static unsafe void ReservePointVector(PointVector* _This, uint _Count)
	{
		uint num = GetPointCount(_This);
		// Comparing size against max minus _Count avoids adding _Count to a size that would pass
		// the maximum.
		if (GetPointMaxSize(_This) - _Count < num)
		{
			amu(_This);
		}
		else
		{
			num += _Count;
			if (num > PointVectorCapacity(_This))
			{
				auv(_This, GrowPointCapacity(_This, num));
			}
		}
	}

	internal static unsafe PointAllocator* InitPointAllocator(PointAllocator* _This)
	{
		return _This;
	}

	internal static unsafe void ReservePolygonVector(std.gk* _This, uint _Count)
	{
		uint num = PolygonVectorSize(_This);
		if (PolygonVectorMaxSize(_This) - _Count < num)
		{
			avg(_This);
		}
		else
		{
			num += _Count;
			if (num > PolygonVectorCapacity(_This))
			{
				auy(_This, GrowPolygonCapacity(_This, num));
			}
		}
	}

	internal static unsafe void TidyPolygonVector(std.gk* _This)
	{
		// Only a vector with storage runs bca, destroys its elements, and frees capacity / 20
		// elements. All three pointers are then zeroed, so tidying twice does nothing.
		if (((int*)_This)[1] != 0)
		{
			bca((std._Container_base12*)_This);
			DestroyPolygonRange(_This, (PointVector*)((int*)_This)[1], (PointVector*)((int*)_This)[2]);
			DeallocatePolygons((std.hd*)((byte*)_This + 16), (PointVector*)((int*)_This)[1], (uint)((((int*)_This)[3] - ((int*)_This)[1]) / 20));
		}
		((int*)_This)[1] = 0;
		((int*)_This)[2] = 0;
		((int*)_This)[3] = 0;
	}

	internal static unsafe std.hd* InitPolygonAllocator(std.hd* _This)
	{
		return _This;
	}

	[SpecialName]
	internal static unsafe std.hd* AssignPolygonAllocator(std.hd* _This, std.hd* _Right)
	{
		return _This;
	}

	internal static unsafe void TidyJoinVector(std.li* _This)
	{
		if (((int*)_This)[1] != 0)
		{
			bca((std._Container_base12*)_This);
			DestroyJoinRange(_This, (Join**)((int*)_This)[1], (Join**)((int*)_This)[2]);
			// Join elements are 4-byte pointers, hence the shift by 2.
			DeallocateJoins((std.lt*)((byte*)_This + 16), (Join**)((int*)_This)[1], (uint)((((int*)_This)[3] - ((int*)_This)[1]) >> 2));
		}
		((int*)_This)[1] = 0;
		((int*)_This)[2] = 0;
		((int*)_This)[3] = 0;
	}

	internal static unsafe void TidyIntersectVector(std.lj* _This)
	{
		if (((int*)_This)[1] != 0)
		{
			bca((std._Container_base12*)_This);
			DestroyIntersectRange(_This, (IntersectNode**)((int*)_This)[1], (IntersectNode**)((int*)_This)[2]);
			DeallocateIntersects((std.lw*)((byte*)_This + 16), (IntersectNode**)((int*)_This)[1], (uint)((((int*)_This)[3] - ((int*)_This)[1]) >> 2));
		}
		((int*)_This)[1] = 0;
		((int*)_This)[2] = 0;
		((int*)_This)[3] = 0;
	}

	internal static unsafe void DestroyList(std.lk* _This)
	{
		ClearList(_This);
	}

	internal static unsafe void DestroyPolygonIterator(std.lq* _This)
	{
		DestroyPolygonConstIterator((std.hm*)_This);
	}

	internal static unsafe void DestroyPolygonConstIterator(std.hm* _This)
	{
		DestroyPolygonIteratorBase((std.lr*)_This);
	}

	[SpecialName]
	internal static unsafe std.lr* AssignPolygonIteratorBase(std.lr* _This, std.lr* _Right)
	{
		ResetIteratorBase((std._Iterator_base12*)_This, (std._Iterator_base12*)_Right);
		return _This;
	}

	internal static unsafe void DestroyPolygonIteratorBase(std.lr* _This)
	{
		abf((std._Iterator_base12*)_This);
	}

	internal static unsafe uint PointVectorCapacity(PointVector* _This)
	{
		return (uint)((((int*)_This)[3] - ((int*)_This)[1]) >> 4);
	}

	/// <summary>
	/// Grows by half the current capacity, or to _Count if that is larger. Example: capacity 4
	/// gives 6, but a request for 7 gives 7. If growth would pass the maximum, num2 is 0 and _Count
	/// is used instead.
	/// </summary>
	internal static unsafe uint GrowPointCapacity(PointVector* _This, uint _Count)
	{
		uint num = PointVectorCapacity(_This);
		uint num2 = (GetPointMaxSize(_This) - num / 2 >= num) ? (num + num / 2) : 0u;
		num = num2;
		if (num < _Count)
		{
			num = _Count;
		}
		return num;
	}

	internal static unsafe uint PolygonVectorCapacity(std.gk* _This)
	{
		return (uint)((((int*)_This)[3] - ((int*)_This)[1]) / 20);
	}

	internal static unsafe uint PolygonVectorMaxSize(std.gk* _This)
	{
		return PolygonMaxAlloc((std.hd*)((byte*)_This + 16));
	}

	internal static unsafe void DestroyPolygonRange(std.gk* _This, PointVector* _First, PointVector* _Last)
	{
		awm(_First, _Last, (std.hd*)((byte*)_This + 16));
	}

	internal static unsafe uint GrowPolygonCapacity(std.gk* _This, uint _Count)
	{
		uint num = PolygonVectorCapacity(_This);
		uint num2 = (PolygonVectorMaxSize(_This) - num / 2 >= num) ? (num + num / 2) : 0u;
		num = num2;
		if (num < _Count)
		{
			num = _Count;
		}
		return num;
	}

	internal static unsafe void DeallocatePolygons(std.hd* _This, PointVector* _Ptr, uint __unnamed001)
	{
		delete((void*)_Ptr);
	}

	internal static unsafe void DestroyJoinRange(std.li* _This, Join** _First, Join** _Last)
	{
		awn(_First, _Last, (std.lt*)((byte*)_This + 16));
	}

	internal static unsafe void DeallocateJoins(std.lt* _This, Join** _Ptr, uint __unnamed001)
	{
		delete((void*)_Ptr);
	}

	internal static unsafe void DestroyIntersectRange(std.lj* _This, IntersectNode** _First, IntersectNode** _Last)
	{
		awo(_First, _Last, (std.lw*)((byte*)_This + 16));
	}

	internal static unsafe void DeallocateIntersects(std.lw* _This, IntersectNode** _Ptr, uint __unnamed001)
	{
		delete((void*)_Ptr);
	}

	internal static unsafe void ClearList(std.lk* _This)
	{
		// Sentinel list: int[1] is the head node, int[2] the size, and the node allocator is at
		// byte 12.
		avu(_This, _This, 0);
		std.ma._Node* head = (std.ma._Node*)((int*)_This)[1];
		// The head is first pointed at itself and the size zeroed, detaching the chain. The saved
		// chain is then walked and freed until it returns to the head.
		std.ma._Node* node = *NextNodeRef(head);
		*NextNodeRef(head) = head;
		*PrevNodeRef(head) = head;
		((int*)_This)[2] = 0;
		while (node != head)
		{
			std.ma._Node* next = *NextNodeRef(node);
			awp((std.mb*)((byte*)_This + 12), node);
			DeallocateNode((std.mb*)((byte*)_This + 12), node, 1u);
			node = next;
		}
	}

	internal static unsafe void DeallocateNode(std.mb* _This, std.ma._Node* _Ptr, uint __unnamed001)
	{
		delete((void*)_Ptr);
	}

	[SpecialName]
	internal static unsafe std.lq* AssignPolygonIterator(std.lq* _This, std.lq* _Right)
	{
		auq((std.hm*)_This, (std.hm*)_Right);
		return _This;
	}

	internal static unsafe PointVector* AllocatePolygons(std.hd* _This, uint _Count)
	{
		return awr(_Count, 0);
	}

	internal static unsafe uint PolygonMaxAlloc(std.hd* _This)
	{
		// Always returns 214748364, because the positive check holds.
		uint num = 214748364u;
		uint result;
		if (0 < num)
		{
			result = num;
		}
		else
		{
			result = 1u;
		}
		return result;
	}

	/// <summary>
	/// Node layout: the next pointer is at byte 0 and the previous pointer at byte 4.
	/// </summary>
	internal static unsafe std.ma._Node** NextNodeRef(std.ma._Node* _Pnode)
	{
		std.ma._Node** result = (std.ma._Node**)_Pnode;
		return result;
	}

	internal static unsafe std.ma._Node** PrevNodeRef(std.ma._Node* _Pnode)
	{
		std.ma._Node** result = (std.ma._Node**)((byte*)_Pnode + 4);
		return result;
	}

	internal static unsafe std.lq* InitPolygonIterator(std.lq* _This, PointVector* _Parg, std._Container_base12* _Pvector)
	{
		auq((std.hm*)_This, _Parg, _Pvector);
		return _This;
	}

	internal static unsafe std.lq* AdvancePolygonIterator(std.lq* _This, int _Off)
	{
		awa((std.hm*)_This, _Off);
		return _This;
	}
}
