/*
 * Supplies the low-level container plumbing, geometry tests and drawing helpers that the rest of
 * Module1 calls. Vectors of doubles and of 16-byte points are raw blocks: 32-bit first, last and
 * end pointers sit at offsets 4, 8 and 12, and the allocator sits at offset 16. The count,
 * capacity, growth, push-back and reset helpers read those words directly. Element teardown runs
 * through Destroy…At, Destroy…Value and Release… chains, and iterator tags pick the ranged helper.
 * The rest compares iterators by their word at offset 8, sends OpenGL vertices, draws connected
 * pen lines and tests integer segment intersection.
 */
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using System;
using System.Drawing;
using System.Runtime.CompilerServices;
using Microsoft.VisualC;
using System.Windows.Forms;
using System.Reflection.Emit;
using System.Runtime.InteropServices;
using System.Security;
using std;

internal partial class Module1
{
    /// <summary>
    /// Native free routine behind the Delete… and Deallocate… helpers below; the one-argument call
    /// releases the block, while the two-argument overload further down does nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged), DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true), SuppressUnmanagedCodeSecurity]
    internal extern unsafe static void delete(void* memory);

    [MethodImpl(MethodImplOptions.Unmanaged), DllImport("", CallingConvention = CallingConvention.Cdecl, SetLastError = true), SuppressUnmanagedCodeSecurity]
    internal extern static int abs(int value);

    /// <summary>
    /// Returns a fresh non-scalar tag without reading the pointers; the tag type is what
    /// ConstructPoint2dRange takes to run its per-element loop.
    /// </summary>
    internal unsafe static _Nonscalar_ptr_iterator_tag CreatePoint2dIteratorTag(Wind.Point2d* first, Wind.Point2d* last)
	{
        return new _Nonscalar_ptr_iterator_tag();
    }

	/// <summary>
	/// Walks the half-open range [_First, _Last) in 16-byte steps and calls DestroyPoint2dAt on
	/// each element, so it tears elements down rather than building them. The distance must be a
	/// multiple of 16, or _First never equals _Last. Equal pointers do nothing; pointers 48 bytes
	/// apart give three calls.
	/// </summary>
	internal unsafe static void ConstructPoint2dRange(Wind.Point2d* _First, Wind.Point2d* _Last, Point2dAllocator* allocator, _Nonscalar_ptr_iterator_tag tag)
	{
		while (_First != _Last)
		{
			DestroyPoint2dAt(allocator, _First);
            _First = (Wind.Point2d*)((byte*)_First + 16);
		}
	}

	internal unsafe static _Nonscalar_ptr_iterator_tag CreatePointListIteratorTag(Polygon2d.PointList* first, Polygon2d.PointList* last)
	{
        return new _Nonscalar_ptr_iterator_tag();
    }

	/// <summary>
	/// Same per-element destroy loop with a 20-byte stride for PointList elements; the range length
	/// must be a multiple of 20, and each element ends up in ReleasePointList.
	/// </summary>
	internal unsafe static void ConstructPointListRange(Polygon2d.PointList* _First, Polygon2d.PointList* _Last, PointListAllocator* allocator, _Nonscalar_ptr_iterator_tag tag)
	{
		while (_First != _Last)
		{
			DestroyPointListAt(allocator, _First);
            _First = (Polygon2d.PointList*)((byte*)_First + 20);
		}
	}

	internal unsafe static _Nonscalar_ptr_iterator_tag CreatePoint2ListIteratorTag(ZANG.Point2List* first, ZANG.Point2List* last)
	{
        return new _Nonscalar_ptr_iterator_tag();
    }

	/// <summary>
	/// Destroy loop over Point2List elements with a 20-byte stride; each element reaches
	/// DeletePoint2List with flags 0, so its memory is not freed here.
	/// </summary>
	internal unsafe static void ConstructPoint2ListRange(ZANG.Point2List* _First, ZANG.Point2List* _Last, Point2ListAllocator* allocator, _Nonscalar_ptr_iterator_tag tag)
	{
		while (_First != _Last)
		{
			DestroyPoint2ListAt(allocator, _First);
            _First = (ZANG.Point2List*)((byte*)_First + 20);
		}
	}

	internal unsafe static _Nonscalar_ptr_iterator_tag CreatePPointIteratorTag(PPointIterator* iterator, Polygon2d.pPoint** point)
	{
        return new _Nonscalar_ptr_iterator_tag();
    }

	internal unsafe static _Nonscalar_ptr_iterator_tag CreatePoint2IteratorTag(NativeCopyable* iterator, ZANG.Point2** point)
	{
        return new _Nonscalar_ptr_iterator_tag();
    }

	internal unsafe static _Nonscalar_ptr_iterator_tag CreatePolyPointIteratorTag(PolyPointIterator* iterator, Polygon2d.polyPoint*** point)
	{
        return new _Nonscalar_ptr_iterator_tag();
    }

	/// <summary>
	/// Entry of the At, Value, Release destroy chain: each level forwards the pointer, and none of
	/// them reads the allocator.
	/// </summary>
	internal unsafe static void DestroyPPointAt(PPointAllocator* allocator, Polygon2d.pPoint* point)
	{
		DestroyPPointValue(allocator, point);
	}

	internal unsafe static void DestroyPoint2At(NativeMovable* allocator, ZANG.Point2* point)
	{
		DestroyPoint2Value(allocator, point);
	}

	internal unsafe static void DestroyPEdgeAt(NativeSwappable* allocator, ZANG.pEdge* edge)
	{
		DestroyPEdgeValue(allocator, edge);
	}

	/// <summary>
	/// Returns a null pointer whatever the argument holds.
	/// </summary>
	internal unsafe static Polygon2d.polyPoint** NullPolyPointPointer(Polygon2d.polyPoint** point)
	{
        return default(Polygon2d.polyPoint**);
    }

	internal unsafe static void DestroyPoint2dAt(Point2dAllocator* allocator, Wind.Point2d* point)
	{
		DestroyPoint2dValue(allocator, point);
	}

	internal unsafe static void DestroyPointListAt(PointListAllocator* allocator, Polygon2d.PointList* pointList)
	{
		DestroyPointListValue(allocator, pointList);
	}

	internal unsafe static void DestroyPoint2ListAt(Point2ListAllocator* allocator, ZANG.Point2List* point2List)
	{
		DestroyPoint2ListValue(allocator, point2List);
	}

	internal unsafe static void DestroyPPointValue(PPointAllocator* allocator, Polygon2d.pPoint* _Ptr)
	{
		ReleasePPoint(_Ptr);
	}

	internal unsafe static bool PPointIteratorNotEqual(PPointIterator* left, PPointIterator* right)
	{
		return !PPointIteratorEqual(left, right);
	}

	internal unsafe static void DestroyPoint2Value(NativeMovable* allocator, ZANG.Point2* _Ptr)
	{
		ReleasePoint2(_Ptr);
	}

	internal unsafe static bool Point2IteratorNotEqual(NativeCopyable* left, NativeCopyable* right)
	{
		return !Point2IteratorEqual(left, right);
	}

	internal unsafe static void DestroyPEdgeValue(NativeSwappable* allocator, ZANG.pEdge* _Ptr)
	{
		ReleasePEdge(_Ptr);
	}

	internal unsafe static void DestroyPoint2dValue(Point2dAllocator* allocator, Wind.Point2d* _Ptr)
	{
		ReleasePoint2d(_Ptr);
	}

	internal unsafe static void DestroyPointListValue(PointListAllocator* allocator, Polygon2d.PointList* _Ptr)
	{
		ReleasePointList(_Ptr);
	}

	internal unsafe static void DestroyPoint2ListValue(Point2ListAllocator* allocator, ZANG.Point2List* _Ptr)
	{
		ReleasePoint2List(_Ptr);
	}

	internal unsafe static bool PolyPointIteratorNotEqual(PolyPointIterator* left, PolyPointIterator* right)
	{
		return !PolyPointIteratorEqual(left, right);
	}

	/// <summary>
	/// Two iterators are equal when their 32-bit words at offset 8 match; ajq runs on both first.
	/// PPointIteratorNotEqual is defined as the negation of this.
	/// </summary>
	internal unsafe static bool PPointIteratorEqual(PPointIterator* left, PPointIterator* right)
	{
		ajq(left, right);
		return *(int*)((byte*)left + 8) == *(int*)((byte*)right + 8);
	}

	internal unsafe static bool Point2IteratorEqual(NativeCopyable* left, NativeCopyable* right)
	{
		aft(left, right);
		return *(int*)((byte*)left + 8) == *(int*)((byte*)right + 8);
	}

	internal unsafe static bool PolyPointIteratorEqual(PolyPointIterator* left, PolyPointIterator* right)
	{
		ajr(left, right);
		return *(int*)((byte*)left + 8) == *(int*)((byte*)right + 8);
	}

	internal unsafe static void CopyConstructPPointAt(PPointAllocator* allocator, Polygon2d.pPoint* _Ptr, Polygon2d.pPoint* _Val)
	{
		CopyConstructPPointValue(allocator, _Ptr, ForwardPPointArg(_Val));
	}

	internal unsafe static void CopyConstructPolyPointAt(PolyPointAllocator* allocator, Polygon2d.polyPoint** _Ptr, Polygon2d.polyPoint** _Val)
	{
		CopyConstructPolyPointValue(allocator, _Ptr, ForwardPolyPointArg(_Val));
	}

	internal unsafe static void DestroyPolyPointAt(PolyPointAllocator* allocator, Polygon2d.polyPoint** point)
	{
		DestroyPolyPointValue(allocator, point);
	}

	/// <summary>
	/// Release for these plain value types has no work, so destroying a pPoint, Point2, pEdge or
	/// Point2d ends here.
	/// </summary>
	internal unsafe static void ReleasePPoint(Polygon2d.pPoint* _Ptr)
	{
	}

	internal unsafe static void ReleasePoint2(ZANG.Point2* _Ptr)
	{
	}

	internal unsafe static void ReleasePEdge(ZANG.pEdge* _Ptr)
	{
	}

	internal unsafe static void ReleasePoint2d(Wind.Point2d* _Ptr)
	{
	}

	/// <summary>
	/// Flags 0 runs the acc step of DeletePointList without freeing the block with delete.
	/// </summary>
	internal unsafe static void ReleasePointList(Polygon2d.PointList* _Ptr)
	{
		DeletePointList(_Ptr, 0U);
	}

	internal unsafe static void ReleasePoint2List(ZANG.Point2List* _Ptr)
	{
		DeletePoint2List(_Ptr, 0U);
	}

	/// <summary>
	/// Bit 0 of flags decides whether the block is freed: flags 1 runs acc and then delete, while
	/// flags 0 runs acc only. The same pointer is returned either way, so after a flags-1 call it
	/// must not be dereferenced.
	/// </summary>
	internal unsafe static void* DeletePointList(Polygon2d.PointList* pointList, uint flags)
	{
		acc(pointList);
		if ((flags & 1U) != 0U)
		{
			delete(pointList);
		}
		return pointList;
	}

	/// <summary>
	/// Same flag rule as DeletePointList, with acf in place of acc.
	/// </summary>
	internal unsafe static void* DeletePoint2List(ZANG.Point2List* point2List, uint flags)
	{
		acf(point2List);
		if ((flags & 1U) != 0U)
		{
			delete(point2List);
		}
		return point2List;
	}

	internal unsafe static void CopyConstructPPointValue(PPointAllocator* allocator, Polygon2d.pPoint* _Ptr, Polygon2d.pPoint* _Val)
	{
		akw(_Ptr, _Val);
	}

	internal unsafe static void CopyConstructPolyPointValue(PolyPointAllocator* allocator, Polygon2d.polyPoint** _Ptr, Polygon2d.polyPoint** _Val)
	{
		akx(_Ptr, _Val);
	}

	internal unsafe static void DestroyPolyPointValue(PolyPointAllocator* allocator, Polygon2d.polyPoint** _Ptr)
	{
		ReleasePolyPoint(_Ptr);
	}

	internal unsafe static Polygon2d.pPoint* ForwardPPointArg(Polygon2d.pPoint* _Arg)
	{
        return _Arg;
    }

	internal unsafe static Polygon2d.polyPoint** ForwardPolyPointArg(Polygon2d.polyPoint** _Arg)
	{
        return _Arg;
    }

	internal unsafe static void ReleasePolyPoint(Polygon2d.polyPoint** _Ptr)
	{
	}

	/// <summary>
	/// Ordering compares the offset-8 words as unsigned, so a word with the top bit set sorts after
	/// every word without it; Point2IteratorLess and PolyPointIteratorLess use the same rule.
	/// </summary>
	internal unsafe static bool PPointIteratorLess(PPointIterator* left, PPointIterator* right)
	{
		ajq(left, right);
		return *(uint*)((byte*)left + 8) < *(uint*)((byte*)right + 8);
	}

	internal unsafe static bool Point2IteratorLess(NativeCopyable* left, NativeCopyable* right)
	{
		aft(left, right);
		return *(uint*)((byte*)left + 8) < *(uint*)((byte*)right + 8);
	}

	internal unsafe static bool PolyPointIteratorLess(PolyPointIterator* left, PolyPointIterator* right)
	{
		ajr(left, right);
		return *(uint*)((byte*)left + 8) < *(uint*)((byte*)right + 8);
	}

	internal unsafe static void ReservePPointChars(PPointIterator* iterator, char* text, uint count)
	{
	}

	internal unsafe static void ReservePoint2Chars(NativeCopyable* iterator, char* text, uint count)
	{
	}

	internal unsafe static void ReservePolyPointChars(PolyPointIterator* iterator, char* text, uint count)
	{
	}

	/// <summary>
	/// Zeroes the 32-bit words at offsets 0 and 4 and returns the same pointer, so
	/// InitializeIteratorNode can use it in a chain.
	/// </summary>
	internal unsafe static _Iterator_base12* ResetIteratorBase(_Iterator_base12* _This)
	{
		*(int*)_This = 0;
		*(int*)((byte*)_This + 4) = 0;
		return _This;
	}

	/// <summary>
	/// Frees the proxy through delete; count is not passed on.
	/// </summary>
	internal unsafe static void DeallocateContainerProxy(ContainerAllocator* allocator, _Container_proxy* _Ptr, uint count)
	{
		delete(_Ptr);
	}

	internal unsafe static void ReleaseContainerProxy(_Container_proxy* _Ptr)
	{
	}

	internal unsafe static void DestroyContainerProxy(ContainerAllocator* allocator, _Container_proxy* _Ptr)
	{
		ReleaseContainerProxy(_Ptr);
	}

	internal unsafe static void DestroyContainerProxyAt(ContainerAllocator* _Alval, _Container_proxy* _Pdest)
	{
		DestroyContainerProxy(_Alval, _Pdest);
	}

	/// <summary>
	/// Clears both words of a proxy the same way ResetIteratorBase clears an iterator base.
	/// </summary>
	internal unsafe static _Container_proxy* ResetContainerProxy(_Container_proxy* _This)
	{
		*(int*)_This = 0;
		*(int*)((byte*)_This + 4) = 0;
		return _This;
	}

	/// <summary>
	/// Placement form: no memory is obtained, and the caller's address is returned so construction
	/// happens in place. The matching delete overload below has nothing to free.
	/// </summary>
	internal unsafe static void* PlacementNew(uint size, void* where)
	{
        return where;
    }

	internal unsafe static void delete(void* memory, void* place)
	{
	}

	internal unsafe static _Container_proxy* ForwardContainerProxyArg(_Container_proxy* _Arg)
	{
        return _Arg;
    }

	internal unsafe static void CopyConstructProxyAt(ContainerAllocator* _Alval, _Container_proxy* _Pdest, _Container_proxy* _Src)
	{
		alk(_Alval, _Pdest, ForwardContainerProxyArg(_Src));
	}

	/// <summary>
	/// Obtains proxy storage from aln with the requested count and a zero second argument; it is
	/// released through DeallocateContainerProxy.
	/// </summary>
	internal unsafe static _Container_proxy* AllocateContainerProxy(ContainerAllocator* allocator, uint count)
	{
		return aln(count, 0);
	}

	/// <summary>
	/// Clears only the word at offset 0 and leaves the word at offset 4 that IteratorSecondSlot
	/// exposes.
	/// </summary>
	internal unsafe static void ResetIteratorCount(_Iterator_base12* _This)
	{
		*(int*)_This = 0;
	}

	/// <summary>
	/// Returns the address of the second 32-bit word, so the caller can read or overwrite that link
	/// in place.
	/// </summary>
	internal unsafe static _Iterator_base12** IteratorSecondSlot(_Iterator_base12* _This)
	{
        return (_Iterator_base12**)((byte*)_This + 4);
    }

	/// <summary>
	/// Copies the doubles at offsets 0, 8 and 16 one by one and returns the target so assignments
	/// can chain; copying a vector onto itself changes nothing.
	/// </summary>
	[SpecialName]
	internal unsafe static Rain.Vector* AssignVector(Rain.Vector* vector, Rain.Vector* v)
	{
		*(double*)vector = *(double*)v;
		*(double*)((byte*)vector + 8) = *(double*)((byte*)v + 8);
		*(double*)((byte*)vector + 16) = *(double*)((byte*)v + 16);
		return vector;
	}

	/// <summary>
	/// Writes x, y and z into the same 24-byte layout that AssignVector copies.
	/// </summary>
	internal unsafe static Rain.Vector* SetVector(Rain.Vector* vector, double xv, double yv, double zv)
	{
		*(double*)vector = xv;
		*(double*)((byte*)vector + 8) = yv;
		*(double*)((byte*)vector + 16) = zv;
		return vector;
	}

	internal static double AbsoluteValue(double _X)
	{
		return fabs(_X);
	}

	/// <summary>
	/// Stores the result of alt in the shared static sv; code reading sv sees that value only after
	/// this has run.
	/// </summary>
	internal unsafe static void InitializeSharedState()
	{
        sv = alt();
	}

	/// <summary>
	/// Truncates toward zero, then adds one when the remaining fraction is at least 0.5. Example:
	/// 2.5 gives whole 2 and fraction 0.5, so 3; 2.4 gives 2.
	/// </summary>
	internal static int RoundToInt(double v)
	{
        double whole = Math.Truncate(v);
        v -= whole;
		// For negative input the fraction is negative, so this never fires: -2.5 gives -2 and -2.7
		// also gives -2.
		if (v >= 0.5)
		{
            whole += 1.0;
		}
		// The cast is unchecked, so a value outside the int range raises no exception.
		return unchecked((int)whole);
	}

	/// <summary>
	/// Reads three consecutive doubles from data and sends them as one vertex, so data must point
	/// at 24 readable bytes. OpenGL requires the call to fall between BeginPrimitive and
	/// EndPrimitive.
	/// </summary>
	internal unsafe static void DrawVertex3d(void* data)
	{
        double* coords = (double*)data;
		glVertex3d(*coords, coords[1], coords[2]);
	}

	internal static void ShowError(uint errnum)
	{
		MessageBox.Show("AA");
	}

	/// <summary>
	/// Two-coordinate variant: reads 16 bytes and places the vertex at z = 0.
	/// </summary>
	internal unsafe static void DrawVertex2d(void* data)
	{
        double* coords = (double*)data;
		glVertex3d(*coords, coords[1], 0.0);
	}

	/// <summary>
	/// Opens an OpenGL primitive of the given mode; each call needs a matching EndPrimitive after
	/// its vertices.
	/// </summary>
	internal static void BeginPrimitive(uint which)
	{
		glBegin(which);
	}

	internal static void EndPrimitive()
	{
		glEnd();
	}

	/// <summary>
	/// Same flags rule as DeletePointList: bdh always runs, and bit 0 adds a delete of the block.
	/// </summary>
	internal unsafe static void* DeleteSplitDraw(SplitDraw* splitDraw, uint flags)
	{
		bdh(splitDraw);
		if ((flags & 1U) != 0U)
		{
			delete(splitDraw);
		}
		return splitDraw;
	}

	/// <summary>
	/// Counts elements from the first and last words at offsets 4 and 8, divided by the 8-byte
	/// double size. Example: first 1000 and last 1024 give 24 &gt;&gt; 3 = 3.
	/// </summary>
	internal unsafe static uint GetDoubleCount(DoubleVector* vector)
	{
        return (uint)((*(int*)((byte*)vector + 8) - *(int*)((byte*)vector + 4)) >> 3);
	}

	/// <summary>
	/// Appends *_Val: capacity is ensured first, then the slot at last is constructed, and last
	/// moves on by 8 bytes.
	/// </summary>
	internal unsafe static void PushBackDouble(DoubleVector* vector, double* _Val)
	{
		// When _Val points into this vector's own storage, the value is located by index rather
		// than by its old address, because the reserve step may move the storage.
		if (IsInDoubleRange(vector, ForwardDoublePointer(_Val)))
		{
            // Takes the index before ReserveDoubles runs; the source address is rebuilt afterwards
            // from the current first pointer. Example: first 1000 and _Val 1016 give index 2.
            uint index = (uint)((int)ForwardDoublePointer(_Val) - *(int*)((byte*)vector + 4) >> 3);
			// Last equal to end means no free slot, so one more element is reserved.
			if (*(int*)((byte*)vector + 8) == *(int*)((byte*)vector + 12))
			{
				ReserveDoubles(vector, 1U);
			}
			amn(vector, (double*)*(int*)((byte*)vector + 8), (double*)*(int*)((byte*)vector + 8));
			// The source is first + index * 8, read after the reserve: with index 2 and a new
			// first of 5000, the value comes from 5016.
			ConstructDoubleAt((DoubleAllocator*)((byte*)vector + 16), (double*)*(int*)((byte*)vector + 8), (double*)(*(int*)((byte*)vector + 4) + (int)(index << 3)));
            *(int*)((byte*)vector + 8) += 8;
            return;
		}
		// A value outside the vector is not touched by the reserve, so _Val is used directly
		// afterwards.
		if (*(int*)((byte*)vector + 8) == *(int*)((byte*)vector + 12))
		{
			ReserveDoubles(vector, 1U);
		}
		amn(vector, (double*)*(int*)((byte*)vector + 8), (double*)*(int*)((byte*)vector + 8));
		ConstructDoubleFromValue((DoubleAllocator*)((byte*)vector + 16), (double*)*(int*)((byte*)vector + 8), _Val);
        *(int*)((byte*)vector + 8) += 8;
	}

	/// <summary>
	/// Destroys and frees any storage, then zeroes first, last and end so the vector reads as
	/// empty, with count and capacity 0.
	/// </summary>
	internal unsafe static void ResetPointVector(PointVector* points)
	{
		// A zero first pointer means no block is held, so only the zeroing below runs.
		if (*(int*)((byte*)points + 4) != 0)
		{
			bca((_Container_base12*)points);
			DestroyPointRange(points, (Flower.Point*)*(int*)((byte*)points + 4), (Flower.Point*)*(int*)((byte*)points + 8));
			// Frees with the capacity in 16-byte points, (end - first) >> 4, not with the element
			// count.
			DeallocatePoints((PointAllocator*)((byte*)points + 16), (Flower.Point*)*(int*)((byte*)points + 4), (uint)((*(int*)((byte*)points + 12) - *(int*)((byte*)points + 4)) >> 4));
		}
        *(int*)((byte*)points + 4) = 0;
        *(int*)((byte*)points + 8) = 0;
        *(int*)((byte*)points + 12) = 0;
    }

	/// <summary>
	/// True only when first &lt;= _Ptr &lt; last under unsigned comparison; an empty vector has
	/// first equal to last, so the result is false.
	/// </summary>
	internal unsafe static bool IsInDoubleRange(DoubleVector* vector, double* _Ptr)
	{
        return (uint)_Ptr < *(uint*)((byte*)vector + 8) && *(uint*)((byte*)vector + 4) <= (uint)_Ptr;
	}

	/// <summary>
	/// Makes room for _Count more elements. When count + _Count would pass the maximum, anb is
	/// called instead and nothing grows.
	/// </summary>
	internal unsafe static void ReserveDoubles(DoubleVector* vector, uint _Count)
	{
        uint count = GetDoubleCount(vector);
		// Tested as max - _Count < count so the sum is never formed. Example: with max 536870911
		// and count 10, any _Count above 536870901 takes this branch.
		if (GetDoubleMaxSize(vector) - _Count < count)
		{
			anb(vector);
			return;
		}
        count += _Count;
		// Grows only when the new count passes the current capacity; otherwise the buffer stays as
		// it is.
		if (count > GetDoubleCapacity(vector))
		{
			amw(vector, CalculateGrowth(vector, count));
		}
	}

	/// <summary>
	/// Same teardown as ResetPointVector for 8-byte doubles: elements are destroyed, the block is
	/// freed with capacity (end - first) &gt;&gt; 3, and the three pointers are zeroed.
	/// </summary>
	internal unsafe static void ResetDoubleVector(DoubleVector* vector)
	{
		if (*(int*)((byte*)vector + 4) != 0)
		{
			bca((_Container_base12*)vector);
			DestroyDoubleRange(vector, (double*)*(int*)((byte*)vector + 4), (double*)*(int*)((byte*)vector + 8));
			DeallocateDoubles((DoubleAllocator*)((byte*)vector + 16), (double*)*(int*)((byte*)vector + 4), (uint)((*(int*)((byte*)vector + 12) - *(int*)((byte*)vector + 4)) >> 3));
		}
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
        *(int*)((byte*)vector + 12) = 0;
    }

    internal unsafe static DoubleAllocator* GetDoubleAllocator(DoubleAllocator* _Arg)
	{
        return _Arg;
    }

    [SpecialName]
    internal unsafe static DoubleAllocator* AssignDoubleAllocator(DoubleAllocator* left, DoubleAllocator* right)
    {
        return left;
    }

    /// <summary>
    /// Point elements are 16 bytes, so 48 bytes between first and last gives 3.
    /// </summary>
    internal unsafe static uint GetPointCount(PointVector* points)
	{
        return (uint)((*(int*)((byte*)points + 8) - *(int*)((byte*)points + 4)) >> 4);
	}

	internal unsafe static uint GetPointMaxSize(PointVector* points)
	{
        return GetMaxPointCount((PointAllocator*)((byte*)points + 16));
	}

	internal unsafe static void DestroyPointRange(PointVector* points, Flower.Point* _First, Flower.Point* _Last)
	{
		DestroyPoints(_First, _Last, (PointAllocator*)((byte*)points + 16));
	}

	internal unsafe static void DeallocatePoints(PointAllocator* allocator, Flower.Point* _Ptr, uint count)
	{
		delete(_Ptr);
	}

	internal unsafe static uint GetDoubleCapacity(DoubleVector* vector)
	{
        return (uint)((*(int*)((byte*)vector + 12) - *(int*)((byte*)vector + 4)) >> 3);
	}

	internal unsafe static uint GetDoubleMaxSize(DoubleVector* vector)
	{
        return GetMaxDoubleCount((DoubleAllocator*)((byte*)vector + 16));
	}

	internal unsafe static void DestroyDoubleRange(DoubleVector* vector, double* _First, double* _Last)
	{
		DestroyDoubles(_First, _Last, (DoubleAllocator*)((byte*)vector + 16));
	}

	/// <summary>
	/// Proposes capacity plus half, or exactly _Count if that is larger. Example: capacity 4 and
	/// _Count 5 give 4 + 2 = 6; capacity 0 proposes 0, so the result is _Count.
	/// </summary>
	internal unsafe static uint CalculateGrowth(DoubleVector* vector, uint _Count)
	{
        uint capacity = GetDoubleCapacity(vector);
        // Comparing max - capacity / 2 with capacity avoids forming the sum; when adding half
        // would pass the maximum, the proposal drops to 0.
        if (GetDoubleMaxSize(vector) - capacity / 2U >= capacity)
		{
            capacity += capacity / 2U;
		}
		else
		{
            // A zero proposal is always replaced by _Count below.
            capacity = 0U;
		}
		if (capacity < _Count)
		{
            capacity = _Count;
		}
		return capacity;
	}

	internal unsafe static void DeallocateDoubles(DoubleAllocator* allocator, double* _Ptr, uint count)
	{
		delete(_Ptr);
	}

	internal unsafe static Flower.Point* AllocatePoints(PointAllocator* allocator, uint _Count)
	{
		return ans(_Count, 0);
	}

	/// <summary>
	/// Returns the constant 268435455 because it is greater than zero; the branch returning 1
	/// applies only to a zero constant.
	/// </summary>
	internal unsafe static uint GetMaxPointCount(PointAllocator* allocator)
	{
        uint maxCount = 268435455U;
		uint result;
		if (0U < maxCount)
		{
            result = maxCount;
		}
		else
		{
            result = 1U;
		}
		return result;
	}

	internal unsafe static double* AllocateDoubles(DoubleAllocator* allocator, uint _Count)
	{
		return ant(_Count, 0);
	}

	internal unsafe static uint GetMaxDoubleCount(DoubleAllocator* allocator)
	{
        uint maxCount = 536870911U;
		uint result;
		if (0U < maxCount)
		{
            result = maxCount;
		}
		else
		{
            result = 1U;
		}
		return result;
	}

	internal unsafe static void ConstructPointAt(PointAllocator* _Alval, Flower.Point* _Pdest, Flower.Point* _Src)
	{
		ConstructPointValue(_Alval, _Pdest, ForwardPointArg(_Src));
	}

	internal unsafe static double* ForwardDoublePointer(double* _Val)
	{
        return _Val;
    }

	internal unsafe static void ConstructDoubleAt(DoubleAllocator* _Alval, double* _Pdest, double* _Src)
	{
		any(_Alval, _Pdest, ForwardDoubleArg(_Src));
	}

	internal unsafe static void ConstructDoubleFromValue(DoubleAllocator* _Alval, double* _Pdest, double* _Src)
	{
		ConstructDoubleValue(_Alval, _Pdest, ForwardConstDoubleArg(_Src));
	}

	internal unsafe static ContainerAllocator* PointAllocatorRef(ContainerAllocator* allocator, PointAllocator* _Right)
	{
        return allocator;
    }

	internal unsafe static ContainerAllocator* DoubleAllocatorRef(ContainerAllocator* allocator, DoubleAllocator* _Right)
	{
        return allocator;
    }

    /// <summary>
    /// The non-scalar tag sends the range to DestroyPointsWithTag, which visits each 16-byte point.
    /// </summary>
    internal unsafe static void DestroyPoints(Flower.Point* _First, Flower.Point* _Last, PointAllocator* _Al)
    {
        _Nonscalar_ptr_iterator_tag tag = CreatePointIteratorTag(_First, _Last);
        DestroyPointsWithTag(_First, _Last, _Al, tag);
    }

    internal unsafe static double* CopyDoubleRange(DoubleVector* vector, double* _First, double* _Last, double* _Ptr)
	{
		return CopyDoubleRangeWithAllocator(_First, _Last, _Ptr, (DoubleAllocator*)((byte*)vector + 16));
	}

    /// <summary>
    /// Doubles get a scalar tag, and DestroyDoublesWithTag has an empty body, so a range of doubles
    /// is destroyed without per-element work.
    /// </summary>
    internal unsafe static void DestroyDoubles(double* _First, double* _Last, DoubleAllocator* _Al)
    {
        _Scalar_ptr_iterator_tag tag = CreateDoubleIteratorTag(_First, _Last);
        DestroyDoublesWithTag(_First, _Last, _Al, tag);
    }

	internal unsafe static void ConstructPointValue(PointAllocator* allocator, Flower.Point* _Ptr, Flower.Point* _Val)
	{
		aod(_Ptr, _Val);
	}

	internal unsafe static void ConstructDoubleValue(DoubleAllocator* allocator, double* _Ptr, double* _Val)
	{
		aoe(_Ptr, _Val);
	}

	internal unsafe static Flower.Point* ForwardPointArg(Flower.Point* _Arg)
	{
        return _Arg;
    }

	internal unsafe static double* ForwardDoubleArg(double* _Arg)
	{
        return _Arg;
    }

	internal unsafe static double* ForwardConstDoubleArg(double* _Arg)
	{
        return _Arg;
    }

	internal unsafe static _Nonscalar_ptr_iterator_tag CreatePointIteratorTag(Flower.Point* _First, Flower.Point* _Last)
	{
        return new _Nonscalar_ptr_iterator_tag();
    }

	/// <summary>
	/// Half-open loop with a 16-byte stride; each point passes through DestroyPointAt to
	/// ReleasePoint, which does nothing.
	/// </summary>
	internal unsafe static void DestroyPointsWithTag(Flower.Point* _First, Flower.Point* _Last, PointAllocator* _Al, _Nonscalar_ptr_iterator_tag tag)
	{
		while (_First != _Last)
		{
			DestroyPointAt(_Al, _First);
            _First = (Flower.Point*)((byte*)_First + 16);
		}
	}

	/// <summary>
	/// Hands the range, destination and allocator to aor, together with a null pointer and a scalar
	/// tag built from _First and _Dest.
	/// </summary>
	internal unsafe static double* CopyDoubleRangeWithAllocator(double* _First, double* _Last, double* _Dest, DoubleAllocator* _Al)
	{
        _Scalar_ptr_iterator_tag scalar_ptr_iterator_tag = CreateDoubleIteratorTag(_First, _Dest);
		return aor(_First, _Last, _Dest, _Al, NullDoublePointer(_First), scalar_ptr_iterator_tag);
	}

	internal unsafe static _Scalar_ptr_iterator_tag CreateDoubleIteratorTag(double* _First2, double* _Last2)
	{
        return new _Scalar_ptr_iterator_tag();
    }

	internal unsafe static void DestroyDoublesWithTag(double* _First, double* _Last, DoubleAllocator* _Al, _Scalar_ptr_iterator_tag tag)
	{
	}

	internal unsafe static void ResetHashIterator(PointIterator* iterator)
	{
		ResetIteratorBaseAt((IteratorNode*)iterator);
	}

	internal unsafe static void ResetIteratorBaseAt(IteratorNode* node)
	{
		abf((_Iterator_base12*)node);
	}

	[SpecialName]
	internal unsafe static IteratorNode* AssignIteratorNode(IteratorNode* left, IteratorNode* right)
	{
		abj((_Iterator_base12*)left, (_Iterator_base12*)right);
		return left;
	}

	/// <summary>
	/// Zeroes first, last and end before anything else, so any block the vector held is not freed
	/// here; ResetPointVector is the call that frees it.
	/// </summary>
	internal unsafe static bool ReservePoints(PointVector* points, uint _Capacity)
	{
        *(int*)((byte*)points + 4) = 0;
        *(int*)((byte*)points + 8) = 0;
        *(int*)((byte*)points + 12) = 0;
		bool result;
		// A zero capacity leaves the vector empty and returns false.
		if (_Capacity == 0U)
		{
            result = false;
		}
		else
		{
			// Above GetPointMaxSize, amu is called, no block is allocated and the result is still
			// true. Otherwise a block is allocated, last starts at first and end is first +
			// capacity * 16; capacity 3 at 2000 gives an end of 2048.
			if (GetPointMaxSize(points) < _Capacity)
			{
				amu(points);
			}
			else
			{
                *(int*)((byte*)points + 4) = (int)AllocatePoints((PointAllocator*)((byte*)points + 16), _Capacity);
                *(int*)((byte*)points + 8) = *(int*)((byte*)points + 4);
                *(int*)((byte*)points + 12) = *(int*)((byte*)points + 4) + (int)_Capacity * 16;
            }
            result = true;
		}
		return result;
	}

	[SpecialName]
	internal unsafe static PointAllocator* AssignPointAllocator(PointAllocator* left, PointAllocator* right)
	{
        return left;
    }

	/// <summary>
	/// Zeroes both words of the node and returns it.
	/// </summary>
	internal unsafe static IteratorNode* InitializeIteratorNode(IteratorNode* node)
	{
		ResetIteratorBase((_Iterator_base12*)node);
		return node;
	}

	internal unsafe static void DestroyPointAt(PointAllocator* _Alval, Flower.Point* _Pdest)
	{
		DestroyPointValue(_Alval, _Pdest);
	}

	internal unsafe static double* NullDoublePointer(double* value)
	{
        return default(double*);
    }

	internal unsafe static void DestroyPointValue(PointAllocator* allocator, Flower.Point* _Ptr)
	{
		ReleasePoint(_Ptr);
	}

	internal unsafe static void ReleasePoint(Flower.Point* _Ptr)
	{
	}

    internal unsafe static bool IteratorNotEqual(PointIterator* left, PointIterator* right)
    {
        return !IteratorEqual(left, right);
    }

	/// <summary>
	/// Uses the same offset-8 equality as the other iterator kinds, after apf runs on both.
	/// IteratorNotEqual negates it, and IteratorLess uses the unsigned form.
	/// </summary>
	internal unsafe static bool IteratorEqual(PointIterator* _This, PointIterator* _Right)
	{
		apf(_This, _Right);
		return *(int*)((byte*)_This + 8) == *(int*)((byte*)_Right + 8);
	}

	[SpecialName]
	internal unsafe static IteratorPair* AssignIteratorPair(IteratorPair* left, IteratorPair* right)
	{
		aoi((PointIterator*)left, (PointIterator*)right);
		return left;
	}

	internal unsafe static bool IteratorLess(PointIterator* _This, PointIterator* _Right)
	{
		apf(_This, _Right);
		return *(uint*)((byte*)_This + 8) < *(uint*)((byte*)_Right + 8);
	}

	internal unsafe static _Nonscalar_ptr_iterator_tag CreatePointPointerIteratorTag(PointIterator* iterator, Flower.Point** point)
	{
        return new _Nonscalar_ptr_iterator_tag();
    }

	internal unsafe static void ReserveIteratorChars(PointIterator* iterator, char* text, uint count)
	{
	}

	[SpecialName]
	internal unsafe static StringStorage* AssignStringStorage(StringStorage* left, StringStorage* right)
	{
        return left;
    }

	/// <summary>
	/// Moves the current position without drawing; the x and y at offsets 8 and 16 are where the
	/// next DrawLineTo starts.
	/// </summary>
	internal unsafe static void SetPenPosition(Snow.PickShxPen* pen, double x, double y)
	{
        *(double*)((byte*)pen + 8) = x;
        *(double*)((byte*)pen + 16) = y;
    }

	/// <summary>
	/// Draws from the stored position to (x, y) on the canvas at offset 4, then stores (x, y), so
	/// consecutive calls form a connected polyline starting from the point SetPenPosition set.
	/// </summary>
	internal unsafe static void DrawLineTo(Snow.PickShxPen* pen, double x, double y)
	{
        aqc((DrawingCanvas*)((byte*)pen + 4)).DrawLine(*(double*)((byte*)pen + 8), *(double*)((byte*)pen + 16), x, y);
        *(double*)((byte*)pen + 8) = x;
        *(double*)((byte*)pen + 16) = y;
    }

	internal unsafe static void ReleasePenState(Snow.PickShxPen* pen)
	{
	}

	/// <summary>
	/// Sign of the cross product of (Pt - spt) and (ept - spt) in int arithmetic. Example: spt
	/// (0,0), ept (10,0) and Pt (5,5) give 5*0 - 10*5 = -50, so -1; Pt (5,-5) gives 1, and any Pt
	/// on the line gives 0.
	/// </summary>
	internal static int CrossProductSign(Point spt, Point ept, Point Pt)
	{
        int result;
		if ((Pt.X - spt.X) * (ept.Y - spt.Y) - (ept.X - spt.X) * (Pt.Y - spt.Y) > 0)
		{
            result = 1;
		}
		else if ((Pt.X - spt.X) * (ept.Y - spt.Y) - (ept.X - spt.X) * (Pt.Y - spt.Y) < 0)
		{
            result = -1;
		}
		else
		{
            result = 0;
		}
		return result;
	}

	/// <summary>
	/// Inclusive bounding-box test on both axes; it means "on the segment" only when pt is already
	/// known to be collinear, which is why SegmentsIntersect checks for a zero side first.
	/// </summary>
	internal static bool IsPointOnSegment(Point spt, Point ept, Point pt)
	{
        return ((spt.X < ept.X) ? (pt.X >= spt.X && pt.X <= ept.X) : (pt.X >= ept.X && pt.X <= spt.X)) && ((spt.Y < ept.Y) ? (pt.Y >= spt.Y && pt.Y <= ept.Y) : (pt.Y >= ept.Y && pt.Y <= spt.Y));
	}

	/// <summary>
	/// Segments meet when each one's endpoints lie strictly on opposite sides of the other's line.
	/// They also meet when an endpoint is collinear with the other segment and inside its box,
	/// which covers touching and overlapping cases.
	/// </summary>
	internal static bool SegmentsIntersect(Point sptA, Point eptA, Point sptB, Point eptB)
	{
        int startBSide = CrossProductSign(sptA, eptA, sptB);
        int endBSide = CrossProductSign(sptA, eptA, eptB);
        int startASide = CrossProductSign(sptB, eptB, sptA);
        int endASide = CrossProductSign(sptB, eptB, eptA);
        bool result;
		// Example: A (0,0)-(10,10) and B (0,10)-(10,0) give B sides -1 and 1 and A sides 1 and -1,
		// so this branch returns true.
		if ((startBSide > 0 && endBSide < 0 || (startBSide < 0 && endBSide > 0)) && (startASide > 0 && endASide < 0 || (startASide < 0 && endASide > 0)))
		{
            result = true;
		}
		else if (startBSide == 0 && IsPointOnSegment(sptA, eptA, sptB))
		{
            result = true;
		}
		else if (endBSide == 0 && IsPointOnSegment(sptA, eptA, eptB))
		{
            result = true;
		}
		else if (startASide == 0 && IsPointOnSegment(sptB, eptB, sptA))
		{
            result = true;
		}
		else
		{
			if (endASide != 0 || !IsPointOnSegment(sptB, eptB, eptA))
			{
                result = false;
			}
			else
			{
                result = true;
			}
		}
		return result;
	}

	/// <summary>
	/// Calls aqb on the same canvas at offset 4 that DrawLineTo draws on.
	/// </summary>
	internal unsafe static void EndPenDrawing(Snow.PickShxPen* pen)
	{
		aqb((DrawingCanvas*)((byte*)pen + 4));
	}
}
