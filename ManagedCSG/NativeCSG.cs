/*
 * Declares, on one partial class, the native entry points the managed code calls: Windows
 * pointer-encoding routines, one MSVCR100 helper and many routines exported by managedcsg_native.
 * It also holds static fields kept at fixed addresses and four helpers that work on native objects
 * through raw pointers and byte offsets. Those helpers read and write fields by offset rather than
 * through declared members, so every offset must match the native layout of the object passed in.
 * ConstructString and ResetString share one convention for string storage, and PutBackChar works
 * only through the stream-buffer routines declared above it. In this file nint is an alias for a
 * 32-bit int, so every nint parameter and return is 32 bits wide.
 */
using System;
using System.Runtime.InteropServices;
using System.Security;
using System.Runtime.ConstrainedExecution;
using System.Runtime.CompilerServices;

using nint = System.Int32;

internal unsafe partial class NativeCSG
{
    /// <summary>
    /// FixedAddressValueType keeps each of these static value-type fields at one address for the
    /// life of the application domain, so a pointer taken to it stays valid when the garbage
    /// collector compacts the heap; without the attribute such a pointer could go stale.
    /// </summary>
    [FixedAddressValueType]
    internal static int ProgressCount;
    [FixedAddressValueType]
    internal static g.Progress.State ProgressStateA;
    [FixedAddressValueType]
    internal static bool ProgressFlag;
    [FixedAddressValueType]
    internal static g.Progress.State ProgressStateB;
    [FixedAddressValueType]
    internal static int ProgressIndex;
    [FixedAddressValueType]
    internal static g.Progress.State ProgressStateC;
    [FixedAddressValueType]
    internal static g.Progress.State ProgressStateD;
    [FixedAddressValueType]
    internal static void* HeapHandle;
    [FixedAddressValueType]
    internal static int HeapFlags;

    /// <summary>
    /// These are the Windows EncodePointer and DecodePointer functions, which transform a pointer
    /// with a per-process value and back, so a stored encoded pointer must pass through
    /// DecodePointer before use. The ReliabilityContract marks each as callable inside a
    /// constrained execution region without corrupting state.
    /// </summary>
    [DllImport("KERNEL32.dll", EntryPoint = "DecodePointer")]
    [SuppressUnmanagedCodeSecurity]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SecurityCritical]
    public extern static void* DecodePointer(void* Ptr);
    /// <summary>
    /// _encoded_null is bound to MSVCR100 with Cdecl, the C runtime's convention, and gives the
    /// encoded form of a null pointer; the two KERNEL32 imports use the platform default convention
    /// instead.
    /// </summary>
    [DllImport("MSVCR100.dll", EntryPoint = "_encoded_null", CallingConvention = CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SecurityCritical]
    public extern static void* _encoded_null();
    [DllImport("KERNEL32.dll", EntryPoint = "EncodePointer")]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SecurityCritical]
    [SuppressUnmanagedCodeSecurity]
    public extern static void* EncodePointer(void* Ptr);
    /// <summary>
    /// With ThisCall the first pointer argument travels as the native object the routine acts on,
    /// so p0 must point to a live object of the declared type. SetLastError makes the runtime save
    /// the thread's last error after each call for Marshal.GetLastWin32Error. With no EntryPoint
    /// given, the export looked up is the method's own name. SuppressUnmanagedCodeSecurity skips
    /// the stack walk for unmanaged-code permission on every call.
    /// </summary>
    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void ecl(std.StreamBufferHandle* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void ecm(std.IosStream* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void ecn(std.LocaleHandle* p0);

    /// <summary>
    /// eco, ecp, ecq, ecr, ecs, ecv and ecy each take only a StreamBufferHandle and return a byte
    /// pointer; PutBackChar compares the results of ecp and eco.
    /// </summary>
    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static sbyte* eco(std.StreamBufferHandle* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static sbyte* ecp(std.StreamBufferHandle* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static sbyte* ecq(std.StreamBufferHandle* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static sbyte* ecr(std.StreamBufferHandle* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static sbyte* ecs(std.StreamBufferHandle* p0);

    /// <summary>
    /// ect and ecw take a 32-bit count, because nint is aliased to Int32 here; PutBackChar calls
    /// ect with -1.
    /// </summary>
    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void ect(std.StreamBufferHandle* p0, nint p1);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void ecu(std.StreamBufferHandle* p0, sbyte* p1, sbyte* p2, sbyte* p3);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static sbyte* ecv(std.StreamBufferHandle* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void ecw(std.StreamBufferHandle* p0, nint p1);

    /// <summary>
    /// The two ecx overloads bind to one export name, since neither sets EntryPoint, as do the two
    /// edf, the two edl and the three edo overloads below. C# picks the overload from the argument
    /// types, and the number of pointers passed must match what the native export reads.
    /// </summary>
    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void ecx(std.StreamBufferHandle* p0, sbyte* p1, sbyte* p2);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void ecx(std.StreamBufferHandle* p0, sbyte* p1, sbyte* p2, sbyte* p3);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static sbyte* ecy(std.StreamBufferHandle* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static std.IosStream* ecz(std.IosStream* p0);

    /// <summary>
    /// MarshalAs U1 sends the bool as one byte holding 0 or 1 instead of the default four-byte
    /// Win32 BOOL; edm's flag and the bool returns of edj and edv use the same one-byte form.
    /// </summary>
    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static std.LocaleHandle* eda(std.LocaleHandle* p0, std.StreamBufferHandle* p1, [MarshalAs(UnmanagedType.U1)] bool p2, nint p3);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static std.StreamBufferHandle* edb(std.StreamBufferHandle* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void* @new(uint p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static int __CxxQueryExceptionSize();

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static int __CxxDetectRethrow(void* p0);

    /// <summary>
    /// _CxxThrowException is the only exception routine in this group declared StdCall;
    /// __CxxQueryExceptionSize, __CxxDetectRethrow, the register and unregister calls,
    /// __CxxExceptionFilter and __FrameUnwindFilter are all Cdecl, so any change of convention has
    /// to follow the native export.
    /// </summary>
    [DllImport("managedcsg_native", CallingConvention = CallingConvention.StdCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void _CxxThrowException(void* p0, _s__ThrowInfo* p1);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void __CxxUnregisterExceptionObject(void* p0, int p1);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void delete(void* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static int __CxxExceptionFilter(void* p0, void* p1, int p2, void* p3);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void edc(void* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static int __CxxRegisterExceptionObject(void* p0, void* p1);

    /// <summary>
    /// memmove, ceil and rand carry C runtime names but bind to managedcsg_native, the library
    /// their DllImport names; memmove's length is a 32-bit unsigned count.
    /// </summary>
    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void* memmove(void* p0, void* p1, uint p2);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void edd(sbyte* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void ede(sbyte* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static std.exception* edf(std.exception* p0, std.exception* p1);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static std.exception* edf(std.exception* p0, sbyte** p1);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void edg(std.exception* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void edh(std._Container_base0* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void edi(std._Container_base0* p0, std._Container_base0* p1);


    /// <summary>
    /// Both the argument and the result are marshalled as R8, an eight-byte double.
    /// </summary>
    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.R8)]
    internal extern static double ceil([MarshalAs(UnmanagedType.R8)] double p0);

    /// <summary>
    /// edj, edk and the edl overloads act on an ios_base object; edk returns 32 bits through the
    /// alias, while edl returns a 64-bit long marshalled as I8 and its second form also takes one.
    /// </summary>
    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal extern static bool edj(std.ios_base* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static nint edk(std.ios_base* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.I8)]
    internal extern static long edl(std.ios_base* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.I8)]
    internal extern static long edl(std.ios_base* p0, [MarshalAs(UnmanagedType.I8)] long p1);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void edm(std.IosStream* p0, nint p1, [MarshalAs(UnmanagedType.U1)] bool p2);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static std.StreamBufferHandle* edn(std.IosStream* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static std.LocaleHandle* edo(std.LocaleHandle* p0, void* p1);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static std.LocaleHandle* edp(std.LocaleHandle* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static nint edq(std.StreamBufferHandle* p0, sbyte p1);

    /// <summary>
    /// The I1 return marshals a single signed byte, so only one byte of the native result reaches
    /// the caller.
    /// </summary>
    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.I1)]
    internal extern static sbyte edr(std.IosStream* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static std.LocaleHandle* eds(std.IosStream* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void edt(std.LocaleHandle* p0);

    /// <summary>
    /// edu passes and returns 64-bit counts marshalled as I8, unlike the 32-bit nint counts
    /// elsewhere.
    /// </summary>
    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.I8)]
    internal extern static long edu(std.StreamBufferHandle* p0, sbyte* p1, [MarshalAs(UnmanagedType.I8)] long p2);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static std.LocaleHandle* edo(std.LocaleHandle* p0, nint p1);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal extern static bool edv();

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.ThisCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static std.LocaleHandle* edo(std.LocaleHandle* p0, [MarshalAs(UnmanagedType.R8)] double p1);

    /// <summary>
    /// edw is Cdecl although its first argument is an object pointer, so that pointer travels as an
    /// ordinary stack argument and not in the this register used by the ThisCall imports.
    /// </summary>
    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static std.ParseState* edw(std.ParseState* p0, [MarshalAs(UnmanagedType.I8)] long p1);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static int rand();

    [MethodImpl(MethodImplOptions.Unmanaged|MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void* _getFiberPtrId();

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void _amsg_exit(int p0);

    [MethodImpl(MethodImplOptions.Unmanaged|MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void __security_init_cookie();

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.StdCall, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void Sleep([MarshalAs(UnmanagedType.U4)] uint p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void _cexit();

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static int __FrameUnwindFilter(_EXCEPTION_POINTERS* p0);

    [DllImport("managedcsg_native", CallingConvention = CallingConvention.Cdecl, SetLastError = true, ExactSpelling = false)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void terminate();


    /// <summary>
    /// Works on the block that starts 80 bytes into a: that address goes first to apw and then,
    /// cast to IosStream, to ecm, so both calls act on the same memory and in that order. a must
    /// point to an object whose layout has that block at offset 80.
    /// </summary>
    internal static void DestroyStringStream(std.StringBlock* a)
    {
        std.StringBlock* _this = (std.StringBlock*)((byte*)a + 80);
        apw(_this);
        ecm((std.IosStream*)_this);
        return;
    }

    /// <summary>
    /// Builds a string and returns a itself. First it writes 15 at offset 20 (the value ResetString
    /// treats as owning no heap buffer), 0 at offset 16, and a zero first byte, so a need not be
    /// initialised on entry. It then passes the source and its measured length to aqg.
    /// </summary>
    internal static std.StringStorage* ConstructString(std.StringStorage* a, sbyte* _Ptr)
    {
        sbyte* _End;
        int _Count;

        *(int*)((byte*)a + 20) = 15;
        *(int*)((byte*)a + 16) = 0;
        *(sbyte*)a = 0;
        // The length comes from scanning _Ptr up to its zero byte, so _Ptr must be non-null and
        // zero-terminated; nothing here checks for null.
        _End = _Ptr;
        // Testing the first byte before the loop lets an empty source leave _End at _Ptr, giving a
        // count of 0 without reading past the terminator.
        if (*_Ptr != 0)
        {
        do
        {
            _End = _End + 1;
        } while (*_End != 0);
        }
        // Example: for "abc" the scan stops on the zero after 'c', three bytes on, so _Count is 3
        // and aqg receives (a, _Ptr, 3); the terminator is not counted.
        _Count = (int)(_End - _Ptr);
        aqg(a, _Ptr, (uint)_Count);
        return a;
    }

    /// <summary>
    /// Frees the string's heap buffer if it has one and puts it back in the same empty state
    /// ConstructString starts from. A value of 16 or more at offset 20 means the first
    /// pointer-sized slot holds an address, which goes to delete; 15 or less means the characters
    /// sit in place and nothing is freed. Because the reset writes 15 back, a second call frees
    /// nothing.
    /// </summary>
    internal static void ResetString(std.StringStorage* a)
    {
        // The comparison is unsigned, so a negative value at offset 20 becomes a large number and
        // also takes the delete branch.
        if (16u <= (uint)*(int*)((byte*)a + 20))
        delete(*(void**)a);
        *(int*)((byte*)a + 20) = 15;
        *(int*)((byte*)a + 16) = 0;
        *(sbyte*)a = 0;
        return;
    }

    /// <summary>
    /// Calls ect with -1 and then writes _Meta at the position ecp reports, returning -1 whenever
    /// it declines. -1 also serves as the no-character value: with _Meta equal to -1 no byte is
    /// written and 0 is returned. Any other _Meta is stored as a byte and returned unchanged.
    /// </summary>
    internal static nint PutBackChar(std.InputStreamBuffer* a, nint _Meta)
    {
        int _Last;
        sbyte* _Next;

        // If ecp gives null, or a pointer not above the one eco gives, the method returns -1
        // before ect is called, so nothing changes.
        _Next = ecp((std.StreamBufferHandle*)a);
        if (_Next == null || _Next <= eco((std.StreamBufferHandle*)a))
        return -1;
        // A byte that differs from _Next[-1] is rejected only when the bit with value 2 of the int
        // at offset 64 is set. Example: _Meta 'x' (120) with 'y' before _Next gives -1 when that
        // bit is set; when it is clear, 'x' overwrites that byte. Only the low byte is compared,
        // so _Meta 376 (0x178) matches a preceding 'x' (0x78).
        if (_Meta != -1 && (sbyte)_Meta != _Next[-1] && (*(int*)((byte*)a + 64) & 2) != 0)
        return -1;
        ect((std.StreamBufferHandle*)a, -1);
        // ecp is called again after ect instead of reusing _Next, so the write lands wherever ecp
        // points once ect has run.
        if (_Meta != -1)
        *ecp((std.StreamBufferHandle*)a) = (sbyte)_Meta;
        // The result is _Meta itself, not the truncated byte: in the 376 example the caller gets
        // 376 back while 0x78 was stored.
        if (_Meta == -1)
        {
            _Last = 0;
        }
        else
        {
            _Last = _Meta;
        }
        return _Last;
    }

}
