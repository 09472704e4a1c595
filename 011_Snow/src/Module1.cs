/*
 * Declares the entry points through which managed code calls native code, and holds the static
 * fields that native code reaches by address. The native code covered includes Win32 window,
 * cursor, keyboard, IME and pixel-format routines; OpenGL and GLU drawing, matrix, display-list
 * and tessellation calls; C runtime memory, string and math functions; and C++ runtime exception,
 * lock and container helpers. It also covers native routines for text, regions, triangulation,
 * solids, polygon clipping and offsetting, expression parsing and drawing-file reading. Every
 * method is static extern with no managed body, so a call passes straight into native code under
 * the declared calling convention and marshalling. The fields at the end carry
 * FixedAddressValueType, which keeps their addresses stable so that native code can hold pointers
 * to them.
 */
using System;

/// <summary>
/// The class has no instance members, so callers use its members through the type name. It has no
/// access modifier, so it is internal to its assembly. Members marked internal are visible only
/// inside that assembly, while the three public kernel-level imports are visible wherever the class
/// is.
/// </summary>
class Module1
{
	/// <summary>
	/// Reverses EncodePointer within the same process, so a pointer kept in encoded form must pass
	/// through here before it is dereferenced or called. Using the encoded value directly would
	/// jump to an unrelated address. The ReliabilityContract states that the call will not corrupt
	/// state and will succeed, which lets it be called inside a constrained execution region.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("KERNEL32.dll", EntryPoint = "DecodePointer")]
	[System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)]
	[System.Security.SecurityCritical]
	public static extern unsafe void* DecodePointer(void* Ptr);

	/// <summary>
	/// Returns the encoded form of a null pointer. EncodePointer does not map null to zero, so an
	/// encoded slot that holds "nothing" has to be compared against this value rather than against
	/// null. Cdecl matches the convention of C runtime exports.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("MSVCR100D.dll", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl, EntryPoint = "_encoded_null")]
	[System.Security.SecurityCritical]
	[System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)]
	public static extern unsafe void* _encoded_null();

	/// <summary>
	/// Encodes a pointer with a per-process value, so the result means something only to
	/// DecodePointer in the same process. For example, DecodePointer(EncodePointer(p)) gives back
	/// p, but an encoded value saved and decoded in another process does not.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("KERNEL32.dll", EntryPoint = "EncodePointer")]
	[System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)]
	[System.Security.SecurityCritical]
	public static extern unsafe void* EncodePointer(void* Ptr);

	/// <summary>
	/// Closes the primitive opened by the matching glBegin; the vertices issued between the two are
	/// assembled using the mode given to glBegin. A glEnd without an open glBegin raises
	/// GL_INVALID_OPERATION. StdCall matches the OpenGL export convention on 32-bit Windows, and a
	/// mismatch would leave the stack unbalanced after each call.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glEnd();

	/// <summary>
	/// Emits a vertex with z set to 0 and w set to 1. The current color, normal and other
	/// attributes are captured at this moment, so a color meant for this vertex has to be set
	/// before the call, not after it.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glVertex2d(double p0, double p1);

	/// <summary>
	/// The uint is the primitive mode. Until the matching glEnd, only vertex, color, normal,
	/// material and a few similar calls are allowed; calls such as glEnable or glPushMatrix in
	/// between raise GL_INVALID_OPERATION. For example, in lines mode five vertices give two
	/// segments, and the fifth vertex is dropped.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glBegin(uint p0);

	/// <summary>
	/// Each byte is mapped linearly onto 0..1: 255 becomes 1.0 and 128 becomes 128/255, about
	/// 0.502. Alpha is set to 1.0. The parameters are bytes, so an int cast down in an unchecked
	/// context wraps modulo 256; 300 arrives as 44.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glColor3ub(byte p0, byte p1, byte p2);

	/// <summary>
	/// Has no DllImport. MethodImplOptions.Unmanaged marks the body as native, and PreserveSig
	/// keeps the signature exactly as written, with no HRESULT rewriting. The size is a uint, so a
	/// negative int cast to it becomes a very large request. Going by the names, the release
	/// counterpart is DeleteArray.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void* AllocateArray(uint p0);

	/// <summary>
	/// ThisCall passes the first argument as the object pointer, which travels in ECX on 32-bit
	/// x86. The std.exception pointer must therefore stay in first position; putting another
	/// parameter first would hand the callee the wrong object.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void DestroyException(std.exception* p0);

	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void delete(void* p0);

	/// <summary>
	/// This overload takes two std.exception pointers, the copy shape: the first is the object
	/// being built, passed as this, and the second is the source. It returns the same pointer type,
	/// so the result can be used directly as the constructed object.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe std.exception* ConstructException(std.exception* p0, std.exception* p1);

	/// <summary>
	/// Takes fourteen arguments. The bool is marshalled as U1, so native code reading a one-byte
	/// bool sees exactly 0 or 1 instead of the default four-byte BOOL. The double* and char* are
	/// read in place, so any managed array or string behind them must stay pinned with fixed until
	/// the call returns; otherwise the garbage collector may move it.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void ShxRenderText(ang.ShxFormat* p0, double* p1, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool p2, int p3, int p4, char* p5, uint p6, double p7, double p8, double p9, double p10, int p11, double p12, uint p13);

	/// <summary>
	/// Integer absolute value with the C convention: abs(-7) is 7, but int.MinValue has no positive
	/// counterpart, and C leaves abs(int.MinValue) undefined. Math.Abs throws OverflowException in
	/// that case instead.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern int abs(int p0);

	/// <summary>
	/// Returns an int and takes the text as a char* together with a uint. The two leading doubles
	/// are passed by value, while the double* lets native code read or write caller memory, so that
	/// buffer has to be large enough for whatever the callee touches. The bool is again marshalled
	/// as a single byte.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe int ShxLayoutText(ang.ShxFormat* p0, double p1, double p2, double* p3, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool p4, char* p5, uint p6, double p7, double p8, double p9, double p10, int p11, double p12);

	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void DeleteArray(void* p0);

	/// <summary>
	/// ThisCall, with the lock object first and an int choosing which lock to take. DestroyLockit
	/// on the same object is the counterpart, so every way out of the guarded code, including an
	/// exception, has to reach that call.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe std._Lockit* CreateLockit(std._Lockit* p0, int p1);

	/// <summary>
	/// Ends the lock taken by CreateLockit on this same object. Calling it on an object that was
	/// never created, or twice on the same object, does not match any acquisition.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void DestroyLockit(std._Lockit* p0);

	/// <summary>
	/// Cdecl with two UTF-16 string pointers and a uint. Both strings are read in place, so if they
	/// come from managed strings they must stay pinned until the call returns.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void DebugMessage(char* p0, char* p1, uint p2);

	/// <summary>
	/// Fills the ZANG.Tolerance storage at p0 from a single double and returns a pointer of the
	/// same type. The storage must be at least the size of that struct, for example a local struct
	/// whose address is taken.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe ZANG.Tolerance* CreateTolerance(ZANG.Tolerance* p0, double p1);

	/// <summary>
	/// Absolute value of a double: -0.0 becomes +0.0 and NaN stays NaN. Unlike abs on int, it
	/// cannot overflow.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern double fabs(double p0);

	/// <summary>
	/// Copies p2 bytes from p1 to p0 correctly even when the two ranges overlap, which memcpy does
	/// not promise, and returns p0. For example, shifting 8 doubles one slot right inside the same
	/// array copies 64 bytes between ranges 8 bytes apart, which needs this call.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void* memmove(void* p0, void* p1, uint p2);

	/// <summary>
	/// The message is an sbyte* narrow string, unlike the UTF-16 char* text used by most routines
	/// here. A managed string must first be turned into single-byte characters, for example with
	/// Encoding.ASCII, and the bytes kept pinned during the call.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void RaiseLengthError(sbyte* p0);

	/// <summary>
	/// This overload takes an sbyte** where the other takes an exception. The callee reads through
	/// p1 to reach the narrow text, so both the pointer variable and the bytes it points to must
	/// remain valid for the whole call.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe std.exception* ConstructException(std.exception* p0, sbyte** p1);

	/// <summary>
	/// This, CreateContainerBase, GetFirstIterator, DestroyContainerBase and SwapAll are all
	/// ThisCall with a std._Container_base12 pointer as the object. On x86 that pointer travels in
	/// ECX, so it must be the address of the container base itself, not the address of an enclosing
	/// object at a different offset.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void OrphanAll(std._Container_base12* p0);

	/// <summary>
	/// Returns the same pointer type it receives. The storage behind it has to outlive every use of
	/// that pointer, and DestroyContainerBase, declared below, is the teardown for the same type.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe std._Container_base12* CreateContainerBase(std._Container_base12* p0);

	/// <summary>
	/// Returns a pointer to a pointer: the outer address is a slot inside the container base that
	/// holds a std._Iterator_base12*. Writing through it therefore changes the container's own
	/// record, and two reads can differ if the container changes in between.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe std._Iterator_base12** GetFirstIterator(std._Container_base12* p0);

	/// <summary>
	/// After this returns, a slot address obtained from GetFirstIterator on the same object no
	/// longer refers to live data.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void DestroyContainerBase(std._Container_base12* p0);

	/// <summary>
	/// Cdecl runtime hook taking three UTF-16 strings, a line number and a reserved uint. The
	/// default runtime handling of an invalid parameter ends the process rather than returning to
	/// the caller.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void _invalid_parameter(char* p0, char* p1, char* p2, uint p3, uint p4);

	/// <summary>
	/// Raises a native C++ exception for the object at p0; the _s__ThrowInfo at p1 describes that
	/// object's type so that native catch clauses can match it. StdCall matches the runtime export,
	/// and the call does not return normally.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void _CxxThrowException(void* p0, _s__ThrowInfo* p1);

	/// <summary>
	/// This and the other __Cxx helpers that follow are Cdecl and take only void* and int values.
	/// These are blittable, so no marshalling happens and the arguments reach native code
	/// unchanged.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void __CxxUnregisterExceptionObject(void* p0, int p1);

	/// <summary>
	/// Takes no arguments and returns a signed int. If the result is converted to uint for malloc
	/// or AllocateArray, -1 would become 4294967295, so its sign matters at that conversion.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern int __CxxQueryExceptionSize();

	/// <summary>
	/// Returns an int rather than a marshalled bool, so the full 32-bit value arrives. A test on it
	/// should compare against zero rather than against 1.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe int __CxxDetectRethrow(void* p0);

	/// <summary>
	/// Both void* arguments pass as bare addresses. If either points into managed memory, that
	/// memory has to stay pinned for as long as native code keeps the address, which can be longer
	/// than this call.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe int __CxxRegisterExceptionObject(void* p0, void* p1);

	/// <summary>
	/// The int result follows the usual exception-filter convention: 1 runs the handler, 0
	/// continues the search and -1 resumes execution. The other int and three void* values pass
	/// through without marshalling.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe int __CxxExceptionFilter(void* p0, void* p1, int p2, void* p3);

	/// <summary>
	/// Takes an aut.Region pointer, an int and three double** arguments. A double** lets native
	/// code store a pointer into a caller's variable, so the caller passes the address of its own
	/// double* local for each one.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void GetRegionLoop(aut.Region* p0, int p1, double** p2, double** p3, double** p4);

	/// <summary>
	/// Returns an int for the region. Like the other routines without DllImport, it carries
	/// PreserveSig, so the int arrives as the plain return value rather than being turned into an
	/// exception.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe int GetRegionLoopCount(aut.Region* p0);

	/// <summary>
	/// Fills the aut.Region at p0 from a double array, an int and a double, and returns the same
	/// pointer type. The array is read through its pointer, so a managed double[] must be pinned
	/// with fixed for the call.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe aut.Region* CreateRegion(aut.Region* p0, double* p1, int p2, double p3);

	/// <summary>
	/// This overload takes two Wind.Region pointers: the storage being filled and an existing
	/// region, the copy shape. The one-pointer ConstructWindRegion further down fills the storage
	/// without a source.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe Wind.Region* ConstructWindRegion(Wind.Region* p0, Wind.Region* p1);

	/// <summary>
	/// The bool is marshalled as U1, so native code sees exactly 0 or 1. Without that attribute it
	/// would be passed as a four-byte Win32 BOOL.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void SetWindRegionFlag(Wind.Region* p0, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool p1);

	/// <summary>
	/// Takes two Wind.Region pointers and returns nothing, so any result is written into memory
	/// reached through those pointers rather than handed back as a new object.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void CombineWindRegion(Wind.Region* p0, Wind.Region* p1);

	/// <summary>
	/// The second argument is a raw std.eh pointer. Its layout must match what native code expects
	/// exactly, because no marshalling translates it.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void AddWindRegionPoints(Wind.Region* p0, std.eh* p1);

	/// <summary>
	/// This overload takes three ints; the other AddWindTriangle takes three Wind.Point2d values.
	/// C# overload resolution chooses by argument types, so passing ints selects this one.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void AddWindTriangle(Wind.Region* p0, int p1, int p2, int p3);

	/// <summary>
	/// Coordinates are passed as two doubles by value, so nothing needs pinning.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void AddWindPoint(Wind.Region* p0, double p1, double p2);

	/// <summary>
	/// The Wind.Region pointer is the only argument. Once this returns, the storage behind it
	/// should not be read as a region again, since a teardown routine leaves no valid object to
	/// read.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void DestroyWindRegion(Wind.Region* p0);

	/// <summary>
	/// Counterpart to CreateTriangulation, taking the same Polygon2d.ConstrainedDelaunay pointer.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void DestroyTriangulation(Polygon2d.ConstrainedDelaunay* p0);

	/// <summary>
	/// Returns results through an int* and an int**. Native code writes an int through the first
	/// and stores an int* through the second, so the caller passes addresses of its own int and
	/// int* locals.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void GetWindTriangles(Wind.Region* p0, int* p1, int** p2);

	/// <summary>
	/// Same shape as GetWindTriangles, but the second out slot receives a Wind.Point2d* instead of
	/// an int*. That struct's layout must match the native one for reads through the pointer to be
	/// correct.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void GetWindPoints(Wind.Region* p0, int* p1, Wind.Point2d** p2);

	/// <summary>
	/// The three Wind.Point2d arguments are copied by value onto the call stack. Native changes to
	/// them do not reach the caller, and their layout must match the native struct.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void AddWindTriangle(Wind.Region* p0, Wind.Point2d p1, Wind.Point2d p2, Wind.Point2d p3);

	/// <summary>
	/// One-pointer overload: it fills the storage at p0 without copying from another region, unlike
	/// the two-pointer form above.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe Wind.Region* ConstructWindRegion(Wind.Region* p0);

	/// <summary>
	/// Returns the same std.ee pointer type it receives as its second argument. Results are
	/// delivered through memory the caller supplies, so that storage has to exist before the call.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe std.ee* GetTriangles(Polygon2d.ConstrainedDelaunay* p0, std.ee* p1);

	/// <summary>
	/// Takes only the triangulation pointer and returns nothing, so its effect stays inside that
	/// object. GetTriangles is the declared way to read results out of the same type.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void Triangulate(Polygon2d.ConstrainedDelaunay* p0);

	/// <summary>
	/// Fills the Polygon2d.ConstrainedDelaunay storage at p0 from a std.eb pointer and returns the
	/// same pointer type. DestroyTriangulation takes that type for teardown.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe Polygon2d.ConstrainedDelaunay* CreateTriangulation(Polygon2d.ConstrainedDelaunay* p0, std.eb* p1);

	/// <summary>
	/// The @ prefix lets the C# keyword new be used as a method name. Going by the names, memory
	/// from here goes back through delete, not free or DeleteArray, because mixing allocation
	/// families is undefined in C++.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void* @new(uint p0);

	/// <summary>
	/// Returns the int length of a Rain.VectorSet. GetVectorSetItem takes an int position in the
	/// same set.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe int GetVectorSetLength(Rain.VectorSet* p0);

	/// <summary>
	/// Returns a Rain.Solid pointer read from the modeller. The result is a plain native pointer
	/// with no ownership expressed in the signature.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe Rain.Solid* GetBooleanResult(Rain.BooleanModeller* p0);

	/// <summary>
	/// Counterpart to CreateBooleanModeller for the same pointer type. A Rain.Solid pointer from
	/// GetBooleanResult that refers into the modeller would not outlive it.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void DestroyBooleanModeller(Rain.BooleanModeller* p0);

	/// <summary>
	/// Fills the modeller at p0 from two Rain.Solid pointers and returns the same pointer type.
	/// Both solids are passed as raw addresses, with no copying by the marshaller.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe Rain.BooleanModeller* CreateBooleanModeller(Rain.BooleanModeller* p0, Rain.Solid* p1, Rain.Solid* p2);

	/// <summary>
	/// Returns an int* rather than an int, so the caller reads the element through the pointer. A
	/// write through it would change the set's own storage.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe int* GetIntSetItem(Rain.IntSet* p0, int p1);

	/// <summary>
	/// Takes a Rain.Vector* as well as the set and an int, and returns a Rain.Vector*. The caller
	/// provides storage at p1 that the returned pointer may refer to.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe Rain.Vector* GetVectorSetItem(Rain.VectorSet* p0, Rain.Vector* p1, int p2);

	/// <summary>
	/// Returns the int length of a Rain.IntSet, for use alongside GetIntSetItem.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe int GetIntSetLength(Rain.IntSet* p0);

	/// <summary>
	/// Takes a Rain.Vector pointer and seven doubles, and returns a new Rain.Solid pointer. The
	/// doubles pass by value, so nothing but the vector needs pinning.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe Rain.Solid* CreateSolid(Rain.Vector* p0, double p1, double p2, double p3, double p4, double p5, double p6, double p7);

	/// <summary>
	/// Double color components are taken as given. Values outside 0..1 are clamped when used for
	/// fixed-function color, and alpha is set to 1.0.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glColor3d(double p0, double p1, double p2);

	/// <summary>
	/// The factor repeats each bit of the 16-bit pattern, and the pattern is read from its low bit.
	/// For example, pattern 0x00FF with factor 2 draws 16 pixels on and then 16 off. The stipple
	/// applies only after line stippling has been enabled with glEnable.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glLineStipple(int p0, ushort p1);

	/// <summary>
	/// Turns off the capability named by the uint. Like glEnable, it is not allowed between glBegin
	/// and glEnd.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glDisable(uint p0);

	/// <summary>
	/// The fourth component is alpha. It affects what is drawn only when blending is enabled and
	/// glBlendFunc uses source alpha.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glColor4d(double p0, double p1, double p2, double p3);

	/// <summary>
	/// Turns on the capability named by the uint. Effects such as blending, stippling or depth
	/// testing take hold only after this call.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glEnable(uint p0);

	/// <summary>
	/// Compares two ZANG.PolyLine2d objects with an int option. It writes into and returns the
	/// std.ej storage passed as the first argument.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe std.ej* IntersectPolyLines(std.ej* p0, ZANG.PolyLine2d* p1, ZANG.PolyLine2d* p2, int p3);

	/// <summary>
	/// The point is passed by pointer, not by value, so the ZANG.Point2 must remain valid for the
	/// duration of the call.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void AddPolyLinePoint(ZANG.PolyLine2d* p0, ZANG.Point2* p1);

	/// <summary>
	/// Fills the ZANG.Point2 at p0 from two doubles and returns the same pointer. This allows a
	/// point to be constructed in caller storage and passed straight to AddPolyLinePoint.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe ZANG.Point2* ConstructPoint2(ZANG.Point2* p0, double p1, double p2);

	/// <summary>
	/// Takes two Polygon2d.Polygon pointers and an int, and returns the std.ei storage given as the
	/// second argument, so the output goes into caller-provided memory.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe std.ei* ClipPolygon(Polygon2d.Polygon* p0, std.ei* p1, Polygon2d.Polygon* p2, int p3);

	/// <summary>
	/// The point is passed as a Polygon2d.pPoint value copy. The int result arrives unmarshalled,
	/// so the caller must interpret its exact values rather than treat it as a bool.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe int PolygonContains(Polygon2d.Polygon* p0, Polygon2d.pPoint p1);

	/// <summary>
	/// Counterpart to CreatePolygon for the same pointer type.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void DestroyPolygon(Polygon2d.Polygon* p0);

	/// <summary>
	/// Fills the polygon at p0 from a Polygon2d.PointList pointer. The points are therefore
	/// collected with AddPointListPoint before this call.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe Polygon2d.Polygon* CreatePolygon(Polygon2d.Polygon* p0, Polygon2d.PointList* p1);

	/// <summary>
	/// Appends a Polygon2d.pPoint passed by value to the list.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void AddPointListPoint(Polygon2d.PointList* p0, Polygon2d.pPoint p1);

	/// <summary>
	/// Defined only on [-1, 1], where the result lies in [0, π]. Rounding can push a computed
	/// cosine slightly past 1, for example 1.0000000000000002, and that input gives NaN.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern double acos(double p0);

	/// <summary>
	/// Takes radians. Near π/2 the result becomes very large, and its sign flips on either side of
	/// that point.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern double tan(double p0);

	/// <summary>
	/// Takes radians, not degrees. cos(Math.PI) returns -1.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern double cos(double p0);

	/// <summary>
	/// Takes radians. sin(Math.PI) returns about 1.22e-16 rather than exactly 0, because π is not
	/// exactly representable.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern double sin(double p0);

	/// <summary>
	/// One-argument overload: it fills the ZANG.Point2 at p0 without coordinates, unlike the
	/// overload that takes two doubles.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe ZANG.Point2* ConstructPoint2(ZANG.Point2* p0);

	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void free(void* p0);

	/// <summary>
	/// Binds the context to the calling thread only. OpenGL calls made afterwards on another thread
	/// have no current context there, and passing a null context releases the thread's current one.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe int wglMakeCurrent(HDC__* p0, HGLRC__* p1);

	/// <summary>
	/// Returns null on failure. Its pixel format comes from the device context, so SetPixelFormat
	/// has to succeed on that DC first.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe HGLRC__* wglCreateContext(HDC__* p0);

	/// <summary>
	/// Takes a single SplitDraw pointer and returns nothing, so its output is whatever the native
	/// code draws or writes.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void DrawSplit(SplitDraw* p0);

	/// <summary>
	/// Frees the tessellator from gluNewTess. The pointer is dangling afterwards.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void gluDeleteTess(GLUtesselator* p0);

	/// <summary>
	/// Tessellation happens here: the results are delivered through the tessellator's callbacks
	/// during this call. Contours begun with gluTessBeginContour must be closed with
	/// gluTessEndContour before it.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void gluTessEndPolygon(GLUtesselator* p0);

	/// <summary>
	/// Closes the contour opened by gluTessBeginContour. The required order is BeginPolygon, then
	/// for each contour BeginContour, one or more Vertex calls and EndContour, then EndPolygon.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void gluTessEndContour(GLUtesselator* p0);

	/// <summary>
	/// GLU keeps the coordinate pointer, which refers to three doubles, and reads it again when
	/// gluTessEndPolygon runs. The memory must stay valid and unmoved until then, so a reused or
	/// unpinned buffer gives wrong vertices.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void gluTessVertex(GLUtesselator* p0, double* p1, void* p2);

	/// <summary>
	/// Opens a contour inside an open polygon. Vertices added before this call have no contour to
	/// belong to.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void gluTessBeginContour(GLUtesselator* p0);

	/// <summary>
	/// The void* is polygon data handed back to the data-taking tessellator callbacks. It is passed
	/// through unchanged and is never read by GLU itself.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void gluTessBeginPolygon(GLUtesselator* p0, void* p1);

	/// <summary>
	/// Returns null when no tessellator can be allocated. Each one obtained here is released with
	/// gluDeleteTess.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe GLUtesselator* gluNewTess();

	/// <summary>
	/// Emits a vertex with w set to 1. As with glVertex2d, it counts only between glBegin and glEnd
	/// and takes the current color at the moment of the call.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glVertex3d(double p0, double p1, double p2);

	/// <summary>
	/// Text is a char* plus uint, with a double* read in place and a U1 bool. Pinned text and
	/// buffers must stay fixed until the call returns.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void ShxDrawText(ang.ShxFormat* p0, double* p1, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool p2, char* p3, uint p4, double p5, double p6, double p7, int p8, double p9);

	/// <summary>
	/// Returns null on allocation failure. The quadric is only a settings object that gluCylinder
	/// and similar calls read.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe GLUquadric* gluNewQuadric();

	/// <summary>
	/// Draws along +z from z = 0 to z = height, with the radius changing from base to top. A top
	/// radius of 0 gives a cone, and 16 slices with 1 stack give 16 side faces and no end caps.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void gluCylinder(GLUquadric* p0, double p1, double p2, double p3, int p4, int p5);

	/// <summary>
	/// This overload takes two double pointers and two doubles; the other TransformVector takes one
	/// double fewer. C# chooses between them by argument count.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void TransformVector(double* p0, double* p1, double p2, double p3);

	/// <summary>
	/// Three-argument overload of TransformVector. The two pointers are read or written in place,
	/// so both buffers must be pinned.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void TransformVector(double* p0, double* p1, double p2);

	/// <summary>
	/// Takes a double buffer, a uint and a U1 bool, and works on the buffer in place. The caller's
	/// array has to stay pinned for the whole call.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void MirrorPoints(double* p0, uint p1, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool p2);

	/// <summary>
	/// Same parameter shape as MirrorPoints. It works on the double buffer in place, and the bool
	/// is marshalled as one byte.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void ReversePoints(double* p0, uint p1, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool p2);

	/// <summary>
	/// Returns null on failure. malloc(0) may return either null or a unique pointer, so a null
	/// result alone does not show failure when the size is zero.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void* malloc(uint p0);

	/// <summary>
	/// The text arrives as a char* and uint, followed by five doubles and an int. Nothing is
	/// returned, so any output goes through the ShxFormat object or native drawing.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void ShxPlotText(ang.ShxFormat* p0, char* p1, uint p2, double p3, double p4, double p5, double p6, int p7, double p8);

	/// <summary>
	/// Same parameter shape as ShxPlotText. The text pointer must stay pinned until the call
	/// returns.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void ShxFillText(ang.ShxFormat* p0, char* p1, uint p2, double p3, double p4, double p5, double p6, int p7, double p8);

	/// <summary>
	/// Takes four double pointers. If they are 4x4 matrices, each needs 16 doubles of space, and
	/// aliasing an input with the output depends on how the native side reads them.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void MultiplyMatrices(double* p0, double* p1, double* p2, double* p3);

	/// <summary>
	/// Copies between two double buffers passed as raw pointers. The destination has to be at least
	/// as large as what is copied.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void CopyMatrix(double* p0, double* p1);

	/// <summary>
	/// Takes an input and an output buffer. A singular matrix has no inverse, and the void return
	/// gives no way to report that case.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void InvertMatrix(double* p0, double* p1);

	/// <summary>
	/// Multiplies the current matrix by a scale. A zero factor collapses geometry on that axis, and
	/// a negative factor mirrors it.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glScaled(double p0, double p1, double p2);

	/// <summary>
	/// The angle is in degrees, not radians. Rotating 90 degrees about (0, 0, 1) maps the x axis
	/// onto the y axis.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glRotated(double p0, double p1, double p2, double p3);

	/// <summary>
	/// Multiplies the current matrix by a translation, so it composes with earlier transforms
	/// rather than replacing them.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glTranslated(double p0, double p1, double p2);

	/// <summary>
	/// Restores the matrix saved by the matching glPushMatrix. Popping past the bottom of the stack
	/// raises GL_STACK_UNDERFLOW.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glPopMatrix();

	/// <summary>
	/// Saves a copy of the current matrix on the stack of the current matrix mode. Pushes and pops
	/// must balance, or the stack overflows or later drawing uses the wrong transform.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glPushMatrix();

	/// <summary>
	/// Bytes map onto 0..1 the same way as in glColor3ub. An alpha byte of 128 gives about 0.502
	/// opacity when blending is on.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glColor4ub(byte p0, byte p1, byte p2, byte p3);

	/// <summary>
	/// The float* is read at once, and color parameters read four floats. The array must therefore
	/// hold at least 4 elements, with alpha last.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void glMaterialfv(uint p0, uint p1, float* p2);

	/// <summary>
	/// Fills the ang.ShxFormat at p0 from two UTF-16 strings and returns the same pointer. Both
	/// strings are read in place and need pinning during the call.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe ang.ShxFormat* CreateShxFormat(ang.ShxFormat* p0, char* p1, char* p2);

	/// <summary>
	/// Counterpart by type to CreateSplitData. Pointers returned by GetSplitPoint on the same
	/// object should not be used after it.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void DestroySplitData(SplitData* p0);

	/// <summary>
	/// Returns a double* chosen by two ints, pointing into data held by the SplitData object, so it
	/// is valid only while that object is.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe double* GetSplitPoint(SplitData* p0, int p1, int p2);

	/// <summary>
	/// Returns an int count for the given int selector.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe int GetSplitPointCount(SplitData* p0, int p1);

	/// <summary>
	/// This overload takes an extra int argument. C# chooses between it and the one-argument form
	/// by argument count.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe int GetSplitCount(SplitData* p0, int p1);

	/// <summary>
	/// One-argument overload of GetSplitCount. It takes only the SplitData pointer.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe int GetSplitCount(SplitData* p0);

	/// <summary>
	/// Fills the SplitData storage at p0 and returns the same pointer type.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe SplitData* CreateSplitData(SplitData* p0);

	/// <summary>
	/// The result lies in (-π/2, π/2), so the quadrant is lost: atan(1) and atan(-1/-1) both give
	/// π/4. Telling the quadrants apart needs the two components kept separately.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern double atan(double p0);

	/// <summary>
	/// Takes an ang.ShxPen pointer together with the format, the text pointer, its uint, a double
	/// and an int. The text must stay pinned until the call returns.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void ShxPenDrawText(ang.ShxFormat* p0, ang.ShxPen* p1, char* p2, uint p3, double p4, int p5);

	/// <summary>
	/// Same parameter shape as ShxPenDrawText. It returns nothing, so any output goes through the
	/// pen and format objects.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void ShxPenOutlineText(ang.ShxFormat* p0, ang.ShxPen* p1, char* p2, uint p3, double p4, int p5);

	/// <summary>
	/// ThisCall with the std.locale.facet pointer as the object.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void DestroyFacet(std.locale.facet* p0);

	/// <summary>
	/// The value is passed as a double*, unlike DefineParserConstant, which takes a double by
	/// value. Native code can therefore read the current value at a later time, so that double must
	/// stay at a fixed address for as long as it may be read.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void DefineParserVariable(mu.ParserBase* p0, std.jb* p1, double* p2);

	/// <summary>
	/// The double is copied at the call, so later changes to the caller's variable do not reach
	/// native code. This is the contrast with DefineParserVariable.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void DefineParserConstant(mu.ParserBase* p0, std.jb* p1, double p2);

	/// <summary>
	/// Returns a std.jb pointer obtained from the error object, so it refers to memory that belongs
	/// to that error.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe std.jb* GetParserErrorMessage(mu.ParserError* p0);

	/// <summary>
	/// Same shape as GetParserErrorMessage. It returns a std.jb pointer that belongs to the error
	/// object.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe std.jb* GetParserErrorToken(mu.ParserError* p0);

	/// <summary>
	/// Takes the message as an sbyte* narrow string, like RaiseLengthError.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void RaiseRangeError(sbyte* p0);

	/// <summary>
	/// Copies p2 bytes and returns p0. If the source and destination ranges overlap the result is
	/// undefined, which is the case memmove handles.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void* memcpy(void* p0, void* p1, uint p2);

	/// <summary>
	/// Counts UTF-16 code units up to the first zero char, not counting it: for example, "abc"
	/// gives 3. Memory with no zero char is read past its end.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe uint wcslen(char* p0);

	/// <summary>
	/// Takes a std.jb pointer for the expression. Native code reads it in place during the call.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void SetParserExpression(mu.ParserBase* p0, std.jb* p1);

	/// <summary>
	/// Fills the parser storage at p0 and returns the same pointer type.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe mu.Parser* CreateParser(mu.Parser* p0);

	/// <summary>
	/// The return value is marshalled as U1. Without it, the runtime would read four bytes from a
	/// one-byte native bool, and stray upper bits could turn false into true. The two line
	/// descriptions are passed by value, and a point is written through the last pointer.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	internal static extern unsafe bool IntersectLines(ang.Point2d p0, ang.Vector2d p1, ang.Point2d p2, ang.Vector2d p3, ang.Point2d* p4);

	/// <summary>
	/// Takes the circle and a uint and returns an aut.lb pointer. Afterwards the circle pointer
	/// should not be read as a circle.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe aut.lb* DestroyCircle(aut.Circle2d* p0, uint p1);

	/// <summary>
	/// Same shape as DestroyCircle, for aut.Arc2d.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe aut.lb* DestroyArc(aut.Arc2d* p0, uint p1);

	/// <summary>
	/// Builds from three aut.Point2d values passed by value and returns a new aut.Circle2d pointer.
	/// The signature has no separate failure result.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe aut.Circle2d* CircleFromPoints(aut.Point2d p0, aut.Point2d p1, aut.Point2d p2);

	/// <summary>
	/// Returns a double computed from the arc the pointer refers to.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe double GetArcLength(aut.Arc2d* p0);

	/// <summary>
	/// Writes points into the aut.Point2d storage at p1 and returns an int. The caller's buffer
	/// must have room for everything the callee writes.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe int GetArcPoints(aut.Arc2d* p0, aut.Point2d* p1);

	/// <summary>
	/// Takes two points and a double by value and returns a new aut.Arc2d pointer. DestroyArc takes
	/// that type.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe aut.Arc2d* ArcFromBulge(aut.Point2d p0, aut.Point2d p1, double p2);

	/// <summary>
	/// A negative input gives NaN, and sqrt(-0.0) gives -0.0.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern double sqrt(double p0);

	/// <summary>
	/// Fills the aut.Vector2d at p0 from two doubles.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe aut.Vector2d* CreateVector2d(aut.Vector2d* p0, double p1, double p2);

	/// <summary>
	/// Fills the aut.Line2d at p0 from a point and a vector, both passed by value.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe aut.Line2d* CreateLine2d(aut.Line2d* p0, aut.Point2d p1, aut.Vector2d p2);

	/// <summary>
	/// Fills the aut.Point2d at p0 from two doubles and returns the same pointer.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe aut.Point2d* CreatePoint2d(aut.Point2d* p0, double p1, double p2);

	/// <summary>
	/// Fills the aut.Arc2d at p0 from a centre point and three doubles passed by value.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe aut.Arc2d* CreateArc2d(aut.Arc2d* p0, aut.Point2d p1, double p2, double p3, double p4);

	/// <summary>
	/// Fills the aut.SLine2d at p0 from four doubles.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe aut.SLine2d* CreateSegment2d(aut.SLine2d* p0, double p1, double p2, double p3, double p4);

	/// <summary>
	/// ThisCall with two std._Container_base12 pointers. The first is the object, and on x86 it
	/// travels in ECX.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.ThisCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void SwapAll(std._Container_base12* p0, std._Container_base12* p1);

	/// <summary>
	/// Works on a std.gk path collection with a Flower.PolyFillType. A C# enum is an int by
	/// default, which matches the size of a typical native enum.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void SimplifyPaths(std.gk* p0, Flower.PolyFillType p1);

	/// <summary>
	/// Takes the path collection and a double, and works on the collection in place.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void CleanPaths(std.gk* p0, double p1);

	/// <summary>
	/// Returns a U1-marshalled bool, so a one-byte native false stays false. The second bool is
	/// passed as one byte as well.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	internal static extern unsafe bool AddClipperPaths(Flower.ClipperBase* p0, std.gk* p1, Flower.PolyType p2, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool p3);

	/// <summary>
	/// Fills the std.gk collection at p1 using the double. Paths are added first through
	/// AddOffsetPath.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void ExecuteOffset(Flower.ClipperOffset* p0, std.gk* p1, double p2);

	/// <summary>
	/// The join and end kinds pass as enum values, so their numeric values must match the native
	/// enums one for one.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void AddOffsetPath(Flower.ClipperOffset* p0, std.PointVector* p1, Flower.JoinType p2, Flower.EndType p3);

	/// <summary>
	/// Counterpart to CreateClipperOffset for the same pointer type.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void DestroyClipperOffset(Flower.ClipperOffset* p0);

	/// <summary>
	/// Fills the Flower.ClipperOffset at p0 from two doubles.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe Flower.ClipperOffset* CreateClipperOffset(Flower.ClipperOffset* p0, double p1, double p2);

	/// <summary>
	/// Compares two std.PointVector paths and returns an int. The caller must interpret its exact
	/// values.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe int PathRelation(std.PointVector* p0, std.PointVector* p1);

	/// <summary>
	/// Takes a Flower.Point pointer and a path, and returns an int rather than a bool, so it can
	/// report more than two outcomes.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe int PointInPath(Flower.Point* p0, std.PointVector* p1);

	/// <summary>
	/// Teardown for Flower.ClipperBase. AddClipperPaths adds paths to that type.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void DestroyClipperBase(Flower.ClipperBase* p0);

	/// <summary>
	/// Returns a bool marshalled as U1, so false is read reliably from a one-byte native result.
	/// Paths have to be added beforehand with AddClipperPaths.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	internal static extern unsafe bool ExecuteClipper(Flower.Clipper* p0, Flower.ClipType p1, std.gk* p2, Flower.PolyFillType p3, Flower.PolyFillType p4);

	/// <summary>
	/// Fills the Flower.Clipper at p0 from two ints.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe Flower.Clipper* CreateClipper(Flower.Clipper* p0, int p1, int p2);

	/// <summary>
	/// Reads one path and writes into a std.gk collection, using the Flower.PolyFillType value.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void SimplifyPath(std.PointVector* p0, std.gk* p1, Flower.PolyFillType p2);

	/// <summary>
	/// Takes a source path, a destination path and a double. When the same path is passed as both,
	/// it is modified in place, if the native side allows that.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void CleanPath(std.PointVector* p0, std.PointVector* p1, double p2);

	/// <summary>
	/// Returns a double computed from the path.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe double PathArea(std.PointVector* p0);

	/// <summary>
	/// pow(2, 10) gives 1024. A negative base with a non-integer exponent gives NaN, and pow(0, -1)
	/// gives infinity.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern double pow(double p0, double p1);

	/// <summary>
	/// Blocks until the target window's procedure has handled the message. If the window belongs to
	/// another thread, that thread must be processing messages or this call keeps waiting.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe int SendMessageW(HWND__* p0, uint p1, uint p2, int p3);

	/// <summary>
	/// Draws at the current raster position set by glRasterPos3d. The rows are read using the
	/// unpack alignment set by glPixelStorei.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void glDrawPixels(int p0, int p1, uint p2, uint p3, void* p4);

	/// <summary>
	/// The position goes through the current matrices. If it falls outside the clip volume, the
	/// raster position becomes invalid and glDrawPixels draws nothing.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glRasterPos3d(double p0, double p1, double p2);

	/// <summary>
	/// Changes how rows are packed in memory. For example, a 3-pixel RGB byte row is 9 bytes, but
	/// with alignment 4 each row is taken as 12 bytes, so a tightly packed image needs alignment 1.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glPixelStorei(uint p0, int p1);

	/// <summary>
	/// Returns 0 when no translation exists for the code. A result of zero therefore means "none",
	/// not a real value.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern uint MapVirtualKeyW(uint p0, uint p1);

	/// <summary>
	/// Returns the context that was associated before. Passing a null context leaves the window
	/// with no input context.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe HIMC__* ImmAssociateContext(HWND__* p0, HIMC__* p1);

	/// <summary>
	/// The high bit of the short is set while the key is down, so the result is negative; for
	/// example, -32768 is 0x8000 read as a short. Testing result &lt; 0 checks the current state.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern short GetAsyncKeyState(int p0);

	/// <summary>
	/// Takes a uint index into the dwg._dvg_strukturo and returns a pointer into that structure's
	/// data.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe dwg._dvg_estajxo_TEXT* GetDwgText(dwg._dvg_strukturo* p0, uint p1);

	/// <summary>
	/// These accessors all take the same uint index, and GetDwgEntityType reports the entity type
	/// for that index.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe double GetDwgStartX(dwg._dvg_strukturo* p0, uint p1);

	/// <summary>
	/// Returns the y start value for the entity at the uint index.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe double GetDwgStartY(dwg._dvg_strukturo* p0, uint p1);

	/// <summary>
	/// Returns the x end value for the entity at the uint index.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe double GetDwgEndX(dwg._dvg_strukturo* p0, uint p1);

	/// <summary>
	/// Returns the y end value for the entity at the uint index.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe double GetDwgEndY(dwg._dvg_strukturo* p0, uint p1);

	/// <summary>
	/// Returns a uint type value. Which of the other accessors give meaningful data depends on the
	/// value returned here.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe uint GetDwgEntityType(dwg._dvg_strukturo* p0, uint p1);

	/// <summary>
	/// Takes the file name as a UTF-16 char* and fills the dwg._dvg_strukturo, returning an int.
	/// The name must be pinned during the call.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe int ReadDwgFile(char* p0, dwg._dvg_strukturo* p1);

	/// <summary>
	/// Deletes a contiguous range of list names starting at p0. A negative range raises
	/// GL_INVALID_VALUE.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glDeleteLists(uint p0, int p1);

	/// <summary>
	/// Coordinates are in screen space, not window space, so client coordinates must be converted
	/// first.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern int SetCursorPos(int p0, int p1);

	/// <summary>
	/// Writes screen coordinates into the tagPOINT and returns nonzero on success.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe int GetCursorPos(tagPOINT* p0);

	/// <summary>
	/// Has an effect only with a double-buffered pixel format. It returns nonzero on success.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe int SwapBuffers(HDC__* p0);

	/// <summary>
	/// Asks OpenGL to start executing queued commands without waiting for them to finish.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glFlush();

	/// <summary>
	/// Takes no arguments and returns nothing, so any effect it has is on native state.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern void InitializeNative();

	/// <summary>
	/// Like InitializeNative, it takes no arguments and returns nothing.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern void ShutdownNative();

	/// <summary>
	/// A width of 0 or less raises GL_INVALID_VALUE, and the implementation may clamp large widths.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glLineWidth(float p0);

	/// <summary>
	/// Executes a compiled display list. Calling a list name that has not been compiled does
	/// nothing.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glCallList(uint p0);

	/// <summary>
	/// Ends the list begun by glNewList. Without an open list it raises GL_INVALID_OPERATION.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glEndList();

	/// <summary>
	/// The second argument chooses between compiling the list and compiling while executing it.
	/// Opening a new list before glEndList raises GL_INVALID_OPERATION.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glNewList(uint p0, uint p1);

	/// <summary>
	/// Returns the first of a contiguous block of unused names, or 0 on failure. For example,
	/// glGenLists(3) returning 10 reserves 10, 11 and 12.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern uint glGenLists(int p0);

	/// <summary>
	/// Takes no arguments and returns nothing, the same shape as InitializeNative.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern void ResetNative();

	/// <summary>
	/// Takes effect only when blending is enabled. The two uints choose the source and destination
	/// factors.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glBlendFunc(uint p0, uint p1);

	/// <summary>
	/// The uint is a bitmask, so several buffers can be cleared in one call by combining their bits
	/// with OR.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glClear(uint p0);

	/// <summary>
	/// Components are clamped to 0..1, and alpha is the fourth argument.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glClearColor(float p0, float p1, float p2, float p3);

	/// <summary>
	/// Reads 16 doubles in column-major order, so the translation sits in elements 12, 13 and 14.
	/// The array must hold all 16 values.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void glLoadMatrixd(double* p0);

	/// <summary>
	/// Selects which matrix stack later load, multiply, push and pop calls act on.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glMatrixMode(uint p0);

	/// <summary>
	/// Sets x, y, width and height in window pixels. A negative width or height raises
	/// GL_INVALID_VALUE.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glViewport(int p0, int p1, int p2, int p3);

	/// <summary>
	/// Replaces the matrix of the current mode, so glMatrixMode has to be set first.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glLoadIdentity();

	/// <summary>
	/// Returns GL_FALSE when the combined matrix cannot be inverted. A window z of 0 maps to the
	/// near plane and 1 to the far plane.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe int gluUnProject(double p0, double p1, double p2, double* p3, double* p4, int* p5, double* p6, double* p7, double* p8);

	/// <summary>
	/// Takes a device context and returns a new HGLRC__ pointer.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe HGLRC__* CreateGLContext(HDC__* p0);

	/// <summary>
	/// Returns the device context for the window, or null on failure. Passing null gives the screen
	/// DC.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe HDC__* GetDC(HWND__* p0);

	/// <summary>
	/// Returns null when the window has no input context.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe HIMC__* ImmGetContext(HWND__* p0);

	/// <summary>
	/// The float* is read at once, and position and color parameters need four floats.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void glLightfv(uint p0, uint p1, float* p2);

	/// <summary>
	/// The value is clamped to [0, 1].
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glClearDepth(double p0);

	/// <summary>
	/// Chooses the comparison used for depth testing. It matters only while depth testing is
	/// enabled.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void glDepthFunc(uint p0);

	/// <summary>
	/// A window's pixel format can be set once. A later call with a different format fails, so this
	/// belongs before the rendering context is created.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe int SetPixelFormat(HDC__* p0, int p1, tagPIXELFORMATDESCRIPTOR* p2);

	/// <summary>
	/// Uses a 1-based index and returns the highest available index, and the uint gives the
	/// descriptor's size in bytes.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe int DescribePixelFormat(HDC__* p0, int p1, uint p2, tagPIXELFORMATDESCRIPTOR* p3);

	/// <summary>
	/// Returns the 1-based index of the closest match, or 0 on failure. The match can differ from
	/// the request, so DescribePixelFormat reveals what was actually chosen.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe int ChoosePixelFormat(HDC__* p0, tagPIXELFORMATDESCRIPTOR* p1);

	/// <summary>
	/// Returns 0 on success. The converted count includes the terminator, so converting "abc"
	/// reports 4, and the destination size is in bytes.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe int wcstombs_s(uint* p0, sbyte* p1, uint p2, char* p3, uint p4);

	/// <summary>
	/// Cdecl, passing two void* values through unchanged.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe void __ExceptionPtrCopy(void* p0, void* p1);

	/// <summary>
	/// Takes no arguments and returns a void*.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern unsafe void* _getFiberPtrId();

	/// <summary>
	/// Cdecl with a single int.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void _amsg_exit(int p0);

	/// <summary>
	/// Takes no arguments and returns nothing.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
	internal static extern void __security_init_cookie();

	/// <summary>
	/// The time is in milliseconds, and Sleep(0) gives up the rest of the thread's time slice.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void Sleep(uint p0);

	/// <summary>
	/// Runs exit-time cleanup without ending the process.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void _cexit();

	/// <summary>
	/// Receives _EXCEPTION_POINTERS and returns an int result in the usual filter form.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern unsafe int __FrameUnwindFilter(_EXCEPTION_POINTERS* p0);

	/// <summary>
	/// Ends the process. It does not return.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurity]
	[System.Runtime.InteropServices.DllImport("", SetLastError = true, EntryPoint = "", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
	[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Unmanaged)]
	internal static extern void terminate();

	/// <summary>
	/// The int, the bool and the four fields below are plain statics, with neither volatile nor
	/// ThreadStatic, so a single copy is shared by every thread. FixedAddressValueType keeps each
	/// one at a stable address.
	/// </summary>
	[System.Runtime.CompilerServices.FixedAddressValueType]
	internal static int ProgressIndex;
	/// <summary>
	/// One of four fields of type l.Progress.State. The other three are ProgressStateNext,
	/// ProgressStatePrevious and ProgressStateLast.
	/// </summary>
	[System.Runtime.CompilerServices.FixedAddressValueType]
	internal static l.Progress.State ProgressStateCurrent;
	/// <summary>
	/// Stays false until something writes it, because static bool fields start false.
	/// </summary>
	[System.Runtime.CompilerServices.FixedAddressValueType]
	internal static bool IsProgressActive;
	/// <summary>
	/// Like the other l.Progress.State fields, it starts at that type's default value.
	/// </summary>
	[System.Runtime.CompilerServices.FixedAddressValueType]
	internal static l.Progress.State ProgressStateNext;
	/// <summary>
	/// Starts at 0. It is an int, so increments in a checked context throw past int.MaxValue, and
	/// in an unchecked context wrap to int.MinValue.
	/// </summary>
	[System.Runtime.CompilerServices.FixedAddressValueType]
	internal static int ProgressCounter;
	/// <summary>
	/// An l.Progress.State field held at a fixed address, like ProgressStateCurrent.
	/// </summary>
	[System.Runtime.CompilerServices.FixedAddressValueType]
	internal static l.Progress.State ProgressStatePrevious;
	/// <summary>
	/// The last of the four l.Progress.State fields.
	/// </summary>
	[System.Runtime.CompilerServices.FixedAddressValueType]
	internal static l.Progress.State ProgressStateLast;

	/// <summary>
	/// Unsigned, so it cannot go negative; decrementing 0 in an unchecked context wraps to
	/// 4294967295.
	/// </summary>
	[System.Runtime.CompilerServices.FixedAddressValueType]
	internal static uint __exit_list_size_app_domain;
	/// <summary>
	/// Typed as a pointer to delegate*&lt;void&gt;. Without the unmanaged keyword, that is a
	/// managed function pointer to a method taking and returning nothing, so the field can address
	/// an array of such pointers.
	/// </summary>
	[System.Runtime.CompilerServices.FixedAddressValueType]
	internal static unsafe delegate*<void>* __onexitbegin_app_domain;
	/// <summary>
	/// Same type as __onexitbegin_app_domain, so the two can mark the two ends of one pointer
	/// array. The fixed address lets native code update it in place.
	/// </summary>
	[System.Runtime.CompilerServices.FixedAddressValueType]
	internal static unsafe delegate*<void>* __onexitend_app_domain;
	/// <summary>
	/// An untyped pointer, so it carries no length of its own; any bound on it has to be kept
	/// elsewhere.
	/// </summary>
	[System.Runtime.CompilerServices.FixedAddressValueType]
	internal static unsafe void* ExceptionBuffer;
	/// <summary>
	/// Signed, unlike __exit_list_size_app_domain. A negative value converted to uint becomes a
	/// very large number.
	/// </summary>
	[System.Runtime.CompilerServices.FixedAddressValueType]
	internal static int BufferSize;
}
