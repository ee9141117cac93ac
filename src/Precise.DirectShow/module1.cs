/*
 * Bridges managed code to a native DirectShow camera layer. It declares Windows, C runtime, C++
 * library and COM entry points, and it works directly on the raw memory layouts of vectors,
 * strings, threads and closures. Vectors keep the start of their element array in their first
 * eight bytes, and element access adds the index times a fixed element size. The Allocate* helpers
 * reject counts whose byte size would overflow, return null for zero bytes and send requests of
 * 4096 bytes or more to AllocateLarge. Camera helpers set up COM, free media types and convert
 * angles and exponents. Static fields track per-domain load state, and the last domain to unload
 * uninitializes the default domain.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Reflection.Emit;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading;
using CrtImplementationDetails;
using DirectShowAPI = Precise.DirectShowAPI;

internal partial class Module1
{
    /// <summary>
    /// Each static below carries FixedAddressValueType, so its storage keeps one address that
    /// native code can hold on to. OnDomainUnload sets this guard to 1 with Interlocked.Exchange,
    /// so its teardown body runs at most once until ResetUnloadGuard puts it back to 0.
    /// </summary>
    [FixedAddressValueType]
    internal static int unloadGuard;

    /// <summary>
    /// Unload stage marker; ResetUnloadProgress returns it to Progress.NotStarted.
    /// </summary>
    [FixedAddressValueType]
    internal static Progress unloadProgress;

    /// <summary>
    /// Exit stage marker; ResetExitProgress returns it to Progress.NotStarted.
    /// </summary>
    [FixedAddressValueType]
    internal static Progress exitProgress;

    /// <summary>
    /// OnDomainUnload does nothing while this is zero, even if an unload event arrives;
    /// ResetRegisteredHandlers clears it.
    /// </summary>
    [FixedAddressValueType]
    internal static int registeredHandlers;

    /// <summary>
    /// Read by IsModuleLoaded and cleared by ResetStartupComplete.
    /// </summary>
    [FixedAddressValueType]
    internal static bool isStartupComplete;

    /// <summary>
    /// Initialization stage marker; ResetInitProgress returns it to Progress.NotStarted.
    /// </summary>
    [FixedAddressValueType]
    internal static Progress initProgress;

    /// <summary>
    /// Load stage marker; ResetLoadProgress returns it to Progress.NotStarted.
    /// </summary>
    [FixedAddressValueType]
    internal static Progress loadProgress;

    /// <summary>
    /// End of the per-domain exit list. _initatexit_app_domain sets it equal to the begin pointer,
    /// which marks the list as empty.
    /// </summary>
    [FixedAddressValueType]
    internal static unsafe delegate*<void>* __onexitend_app_domain;

    /// <summary>
    /// Raw GC handle value read by GetDomainValue; null means there is no value. SetDomainValue
    /// clears it before storing a new one.
    /// </summary>
    [FixedAddressValueType]
    internal static unsafe void* appDomainHandle;

    /// <summary>
    /// Counts outstanding domain references. IncrementDomainRef restarts it at 0 when it creates a
    /// new lock object, and DecrementDomainRef destroys that object when the count reaches zero.
    /// </summary>
    [FixedAddressValueType]
    internal static int domainRefCount;

    /// <summary>
    /// Capacity of the per-domain exit list in entries. It is set to 32 because the 256-byte block
    /// holds 32 eight-byte function pointers.
    /// </summary>
    [FixedAddressValueType]
    internal static ulong __exit_list_size_app_domain;

    /// <summary>
    /// Start of the per-domain exit list, stored in EncodePointer form. Any reader must pass it
    /// through DecodePointer before dereferencing it.
    /// </summary>
    [FixedAddressValueType]
    internal static unsafe delegate*<void>* __onexitbegin_app_domain;

    /// <summary>
    /// Reverses EncodePointer. Pointers stored encoded in the exit-list fields come back to their
    /// real value only through this call in the same process.
    /// </summary>
    [DllImport("KERNEL32.dll", EntryPoint = "DecodePointer")]
    [SuppressUnmanagedCodeSecurity]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SecurityCritical]
    public static extern unsafe void* DecodePointer(void* _Ptr);

    /// <summary>
    /// Encodes a pointer with a per-process value. The result is meaningful only to DecodePointer
    /// in the same process.
    /// </summary>
    [DllImport("KERNEL32.dll", EntryPoint = "EncodePointer")]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SecurityCritical]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* EncodePointer(void* _Ptr);

    /// <summary>
    /// The native bindings from here on use the cdecl convention with SetLastError, so
    /// Marshal.GetLastWin32Error reports the error left by the most recent call.
    /// </summary>
    [DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void FreeCString(sbyte* p0);

    /// <summary>
    /// C runtime report of an invalid parameter; it does not return to its caller.
    /// </summary>
    [DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void _invalid_parameter_noinfo_noreturn();

    /// <summary>
    /// Declared extern with no DllImport. The size-checked allocation helpers call it for nonzero
    /// requests below 4096 bytes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* AllocateMemory(ulong p0);

    /// <summary>
    /// Raises a native exception from an object pointer and its throw description.
    /// </summary>
    [DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void _CxxThrowException(void* p0, _s__ThrowInfo* p1);

    /// <summary>
    /// Copies and destroys the native storage behind an exception_ptr; DestroyExceptionPtr wraps
    /// the destroy call.
    /// </summary>
    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void __ExceptionPtrCopy(void* p0, void* p1);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void __ExceptionPtrDestroy(void* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void FreeMemoryWithSize(void* p0, ulong p1);

    /// <summary>
    /// Sized release used by the Delete* helpers. They pass the object's byte size, for example 144
    /// for a CameraDevice and 48 for a DirectShowVideoFormat.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void delete(void* p0, ulong p1);

    /// <summary>
    /// Copy and destroy for the message data carried by a native std::exception.
    /// </summary>
    [DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void __std_exception_destroy(__std_exception_data* p0);

    [DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void __std_exception_copy(__std_exception_data* p0, __std_exception_data* p1);

    /// <summary>
    /// Blocks the calling thread for p0 milliseconds.
    /// </summary>
    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void Sleep(uint p0);

    /// <summary>
    /// Allocation used by InitCharBuffer; FreeCharBuffer later hands the same block to FreeMemory.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* AllocateBlock(ulong p0);

    /// <summary>
    /// Release call that FreeCharBuffer uses for blocks from AllocateBlock.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void FreeMemory(void* p0);

    /// <summary>
    /// Converts UTF-16 text to a multibyte code page. p0 is the code page, p2 and p3 are the source
    /// and its length, and p4 and p5 are the target and its size. With p5 at zero, it returns the
    /// byte count needed without writing anything.
    /// </summary>
    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int WideCharToMultiByte(uint p0, uint p1, char* p2, int p3, sbyte* p4, int p5, sbyte* p6, int* p7);

    /// <summary>
    /// Byte copy that allows overlapping ranges; MoveChars relies on that.
    /// </summary>
    [DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* memmove(void* p0, void* p1, ulong p2);

    /// <summary>
    /// C++ stream state query. The bool result is marshaled as a single byte (U1) to match the
    /// native bool size.
    /// </summary>
    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool IsIosGood(std.ios_base* p0);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int GetIosFlags(std.ios_base* p0);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe long GetIosPrecision(std.ios_base* p0);

    /// <summary>
    /// Sets the stream precision and returns the previous value, so a caller can restore it
    /// afterwards.
    /// </summary>
    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe long SetIosPrecision(std.ios_base* p0, long p1);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int PutMultiByteChar(std.MultiByteState* p0, sbyte p1);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe std.StreamBuffer* GetStreamBufferNext(std.StreamBuffer* p0);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe std.StreamBuffer* PutStreamBufferChar(std.StreamBuffer* p0, sbyte p1);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe sbyte PutCoreChar(std.StreamBufferCore* p0, sbyte p1);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe sbyte GetCoreChar(std.StreamBufferCore* p0);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe std.MultiByteState* GetCoreState(std.StreamBufferCore* p0);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SetCoreState(std.StreamBufferCore* p0, int p1, [MarshalAs(UnmanagedType.U1)] bool p2);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe long WriteMultiByteBlock(std.MultiByteState* p0, sbyte* p1, long p2);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void FlushStreamBuffer(std.StreamBuffer* p0);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe std.StreamBuffer* GetStreamBufferEnd(std.StreamBufferCore* p0);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void _Cnd_do_broadcast_at_thread_exit();

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void _Thrd_sleep_for(uint p0);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool HasPendingThreadWork();

    [DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void __CxxUnregisterExceptionObject(void* p0, int p1);

    [DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern int __CxxQueryExceptionSize();

    [DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int __CxxDetectRethrow(void* p0);

    [DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int __CxxRegisterExceptionObject(void* p0, void* p1);

    [DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int __CxxExceptionFilter(void* p0, void* p1, int p2, void* p3);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void ReleaseThreadResources();

    /// <summary>
    /// VariantInit prepares a tagVARIANT before use, and VariantClear releases whatever it holds
    /// and returns an HRESULT.
    /// </summary>
    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int VariantClear(tagVARIANT* p0);

    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void VariantInit(tagVARIANT* p0);

    /// <summary>
    /// Creates a COM object. p0 is the class ID, p1 is the outer unknown, p2 holds the context
    /// flags, p3 is the interface ID and p4 receives the interface pointer. The result is an
    /// HRESULT.
    /// </summary>
    [DllImport("ole32.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int CoCreateInstance(_GUID* p0, IUnknown* p1, uint p2, _GUID* p3, void** p4);

    /// <summary>
    /// Detaches a native thread so it runs on independently; the handle cannot be joined
    /// afterwards.
    /// </summary>
    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern _Thrd_result _Thrd_detach(_Thrd_t p0);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void ExitProcessCode(int p0);

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern long _Xtime_get_ticks();

    /// <summary>
    /// Counter and frequency pair. Elapsed seconds equal the counter difference divided by the
    /// frequency; for example, 3,000,000 ticks at 10,000,000 per second is 0.3 s.
    /// </summary>
    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern long _Query_perf_counter();

    [DllImport("MSVCP140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern long _Query_perf_frequency();

    /// <summary>
    /// Sends a narrow, zero-terminated string to an attached debugger.
    /// </summary>
    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void OutputDebugString(sbyte* p0);

    [DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void terminate();

    /// <summary>
    /// Each successful CoInitializeEx on a thread is balanced by one CoUninitialize on that thread;
    /// InitializeCom and UninitializeCom use this pair.
    /// </summary>
    [DllImport("ole32.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void CoUninitialize();

    [DllImport("ole32.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int CoInitializeEx(void* p0, uint p1);

    /// <summary>
    /// Frees COM task memory; FreeMediaType uses it for the media type structure.
    /// </summary>
    [DllImport("ole32.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void CoTaskMemFree(void* p0);

    /// <summary>
    /// Formats a tm into p0, whose capacity is p1, following format p2. It returns the count of
    /// chars written, or 0 when the result does not fit.
    /// </summary>
    [DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe ulong strftime(sbyte* p0, ulong p1, sbyte* p2, tm* p3);

    /// <summary>
    /// Formats a GUID as text in a buffer it allocates itself; the caller frees that buffer with
    /// CoTaskMemFree.
    /// </summary>
    [DllImport("ole32.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int StringFromCLSID(_GUID* p0, char** p1);

    /// <summary>
    /// Converts a 64-bit time value to local time. The returned tm lives in C runtime storage that
    /// later calls can overwrite.
    /// </summary>
    [DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe tm* _localtime64(long* p0);

    /// <summary>
    /// Mutex handling: CreateMutexW creates or opens a mutex, WaitForSingleObject waits up to p1
    /// milliseconds to own it, ReleaseMutex gives it up and CloseHandle frees the handle.
    /// </summary>
    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int ReleaseMutex(void* p0);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe uint WaitForSingleObject(void* p0, uint p1);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int CloseHandle(void* p0);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* CreateMutexW(_SECURITY_ATTRIBUTES* p0, int p1, char* p2);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    unsafe internal static extern int SetCameraValueDouble(DirectShowAPI.UVCCamera *p0, double p1);

    [DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int __FrameUnwindFilter(_EXCEPTION_POINTERS* p0);

    [DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void** __current_exception_context();

    [DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void** __current_exception();

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* _getFiberPtrId();

    /// <summary>
    /// Runs C runtime exit processing without ending the process. RunNativeExit calls it only when
    /// native startup was done from the type initializer.
    /// </summary>
    [DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void _cexit();

    [DllImport("ucrtbase.dll", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void abort();

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void __security_init_cookie();

    /// <summary>
    /// Placement form: returns _Where unchanged, allocates nothing and ignores the size.
    /// </summary>
    internal static unsafe void* @new(ulong _Size, void* _Where)
    {
        return _Where;
    }

    internal static unsafe void DestroyExceptionPtr(std.exception_ptr* s)
    {
        __ExceptionPtrDestroy((void*)s);
    }

    /// <summary>
    /// Forwards straight to AllocateMemory. Unlike AllocateRaw, it has no zero-size check and no
    /// 4096-byte split.
    /// </summary>
    internal static unsafe void* AllocateBytes(ulong _Bytes)
    {
        return AllocateMemory(_Bytes);
    }

    internal static unsafe void InitContainerBase(std._Container_base0* s)
    {
    }

    internal static unsafe void SwapContainerBase(std._Container_base0* s, std._Container_base0* A_0)
    {
    }

    internal static unsafe void AllocateContainerProxy(std._Container_base0* s, std._Fake_allocator* A_0)
    {
    }

    /// <summary>
    /// Copies the first eight bytes of _Right into s and returns s for chaining.
    /// </summary>
    internal static unsafe std._Iterator_base12* CopyIteratorBase(std._Iterator_base12* s, std._Iterator_base12* _Right)
    {
        *(long*)s = *(long*)_Right;
        return s;
    }

    internal static unsafe std._Fake_proxy_ptr_impl* CreateFakeProxy(std._Fake_proxy_ptr_impl* s, std._Fake_allocator* A_0, std._Container_base0* A_1)
    {
        return s;
    }

    internal static unsafe void ReleaseFakeProxy(std._Fake_proxy_ptr_impl* s)
    {
    }

    [SpecialName]
    internal static unsafe std.lj* AssignTag(std.lj* s, std.lj* A_0)
    {
        return s;
    }

    internal static unsafe void InitStringPair(std.StringPair* s)
    {
    }

    internal static unsafe void InitStringValue(std.StringValue* s)
    {
    }

    /// <summary>
    /// Returns the string's own address, typed as its allocator, with no field offset applied; the
    /// pair and const variants below do the same.
    /// </summary>
    internal static unsafe std.CharAllocator* GetStringAllocator(std.String* s)
    {
        return (std.CharAllocator*)s;
    }

    internal static unsafe std.CharAllocator* GetStringAllocatorConst(std.String* s)
    {
        return (std.CharAllocator*)s;
    }

    internal static unsafe void InitStringBuffer(std.StringValue._Bxty* s)
    {
    }

    internal static unsafe std.CharAllocator* CopyCharAllocator(std.CharAllocator* s, std.CharAllocator* _Al)
    {
        return s;
    }

    [SpecialName]
    internal static unsafe std.CharAllocator* AssignCharAllocator(std.CharAllocator* s, std.CharAllocator* A_0)
    {
        return s;
    }

    internal static unsafe std.CharAllocator* GetPairAllocator(std.StringPair* s)
    {
        return (std.CharAllocator*)s;
    }

    internal static unsafe std.CharAllocator* GetPairAllocatorConst(std.StringPair* s)
    {
        return (std.CharAllocator*)s;
    }

    internal static unsafe void PropagateStringAllocator(std.String* s, std.String* _Right)
    {
    }

    internal static unsafe void DestroyStringBuffer(std.StringValue._Bxty* s)
    {
    }

    internal static unsafe void DestroyStringValue(std.StringValue* s)
    {
    }

    internal static unsafe void AssignChar(sbyte* _Left, sbyte* _Right)
    {
        *_Left = *_Right;
    }

    /// <summary>
    /// Returns a pointer to the larger value and prefers _Left on a tie: with both at 7, _Left
    /// comes back.
    /// </summary>
    internal static unsafe ulong* MaxOf(ulong* _Left, ulong* _Right)
    {
        ulong* result;
        if (*_Left >= *_Right)
        {
            result = _Left;
        }
        else
        {
            result = _Right;
        }
        return result;
    }

    /// <summary>
    /// Returns a pointer to the smaller value. Because the test is *_Right &gt;= *_Left, a tie also
    /// returns _Left.
    /// </summary>
    internal static unsafe ulong* MinOf(ulong* _Left, ulong* _Right)
    {
        ulong* result;
        if (*_Right >= *_Left)
        {
            result = _Left;
        }
        else
        {
            result = _Right;
        }
        return result;
    }

    internal static unsafe std.CharAllocator* ForwardCharAllocator(std.CharAllocator* _Arg)
    {
        return _Arg;
    }

    internal static unsafe std.StringValue* AddressOfStringValue(std.StringValue* _Val)
    {
        return _Val;
    }

    internal static unsafe void ConstructCharPointer(sbyte** _Obj, sbyte** s)
    {
        *(long*)_Obj = *(long*)s;
    }

    internal static unsafe sbyte* UnfancyChar(sbyte* _Ptr)
    {
        return _Ptr;
    }

    internal static unsafe void DestroyCharPointer(sbyte** _Obj)
    {
    }

    [SpecialName]
    internal static unsafe std.na* AssignStringTag(std.na* s, std.na* A_0)
    {
        return s;
    }

    /// <summary>
    /// Reports long.MaxValue (2^63 - 1), while CharAllocatorMaxSize reports ulong.MaxValue. A
    /// length checked against one or the other therefore meets different limits.
    /// </summary>
    internal static unsafe ulong StringMaxSize(std.String* s)
    {
        return long.MaxValue;
    }

    internal static unsafe ulong CharAllocatorMaxSize(std.CharAllocator* A_0)
    {
        return ulong.MaxValue;
    }

    internal static unsafe std.CharAllocator* PassCharAllocator(std.CharAllocator* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Allocates one char more than the stated capacity, then restores the caller's value. For
    /// example, capacity 15 becomes 16 for AllocateCharBuffer and reads 15 again on return.
    /// </summary>
    internal static unsafe sbyte* AllocateForCapacity(std.CharAllocator* _Al, ulong* _Capacity)
    {
        *(long*)_Capacity = *(long*)_Capacity + 1;
        ulong size = (ulong)(*(long*)_Capacity);
        sbyte* result = AllocateCharBuffer(_Al, size);
        *(long*)_Capacity = *(long*)_Capacity + -1;
        return result;
    }

    internal static unsafe void ConstructCharPointerAt(sbyte** _Obj, sbyte** s)
    {
        *(long*)_Obj = *(long*)s;
    }

    internal static unsafe sbyte** AddressOfCharPointer(sbyte** _Val)
    {
        return _Val;
    }

    internal static unsafe sbyte** ForwardCharPointer(sbyte** _Arg)
    {
        return _Arg;
    }

    internal static long MaxDifference()
    {
        return long.MaxValue;
    }

    /// <summary>
    /// Reads the count through the pointer and allocates that many chars; the count itself is not
    /// changed.
    /// </summary>
    internal static unsafe sbyte* AllocateChars(std.CharAllocator* _Al, ulong* _Count)
    {
        ulong count = (ulong)(*(long*)_Count);
        return AllocateCharBuffer(_Al, count);
    }

    internal static unsafe sbyte** MoveCharPointer(sbyte** _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Chooses an allocator by size and ignores s. Chars are one byte each, so the count is also
    /// the byte size.
    /// </summary>
    internal static unsafe sbyte* AllocateCharBuffer(std.CharAllocator* s, ulong _Count)
    {
        void* result;
        // A zero count allocates nothing and yields null.
        if (_Count == 0)
        {
            result = null;
        }
        else if (_Count >= 4096)
        {
            // Requests of 4096 bytes or more go to AllocateLarge; smaller ones go to
            // AllocateMemory.
            result = AllocateLarge(_Count);
        }
        else
        {
            result = AllocateMemory(_Count);
        }
        return (sbyte*)result;
    }

    /// <summary>
    /// Same size rule as AllocateCharBuffer, but in bytes: 0 gives null, 4096 and up go to
    /// AllocateLarge, and the rest go to AllocateMemory.
    /// </summary>
    internal static unsafe void* AllocateRaw(ulong _Bytes)
    {
        if (_Bytes == 0)
        {
            return null;
        }
        if (_Bytes >= 4096)
        {
            return AllocateLarge(_Bytes);
        }
        return AllocateMemory(_Bytes);
    }

    internal static ulong GetByteCount(ulong _Count)
    {
        return _Count;
    }

    /// <summary>
    /// Placement form selected by the tag type of its third argument. Like the other overloads of
    /// this shape, it returns _Where and allocates nothing.
    /// </summary>
    internal static unsafe void* @new(ulong __unnamed000, void* _Where, i.__clr_placement_new_t __unnamed002)
    {
        return _Where;
    }

    /// <summary>
    /// IsEqualGUID compares the 16 bytes by value, so two distinct GUID copies with the same
    /// content count as equal; its nonzero result becomes true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool GuidsEqual(_GUID* guidOne, _GUID* guidOther)
    {
        int cp;
        if (IsEqualGUID(guidOne, guidOther) == 0)
        {
            cp = 0;
        }
        else
        {
            cp = 1;
        }
        return (byte)cp != 0;
    }

    /// <summary>
    /// Runs the destructor, then frees the 48-byte block only when bit 0 of A_0 is set. With A_0
    /// equal to 0, the object is destroyed in place and its memory is kept. s is returned either
    /// way.
    /// </summary>
    internal static unsafe void* DeleteUvcCamera(DirectShowAPI.UVCCamera* s, uint A_0)
    {
        UvcCameraDestructor(s);
        if ((A_0 & 1) != 0)
        {
            delete((void*)s, 48uL);
        }
        return (void*)s;
    }

    /// <summary>
    /// Takes the element array start from the buffer's first eight bytes and steps 144 bytes per
    /// index, so index 2 lands at start + 288. No bounds check is made.
    /// </summary>
    internal static unsafe DirectShowAPI.CameraDevice* CameraDeviceAt(std.CameraDeviceBuffer* s, ulong _Pos)
    {
        byte* obj = (byte*)((long)(_Pos * 144) + (*(long*)s));
        return (DirectShowAPI.CameraDevice*)obj;
    }

    /// <summary>
    /// Tidying the buffer releases its elements and storage through TidyCameraDeviceBuffer.
    /// </summary>
    internal static unsafe void DestroyCameraDeviceBuffer(std.CameraDeviceBuffer* s)
    {
        TidyCameraDeviceBuffer(s);
    }

    internal static unsafe void DestroyResolutionVector(std.ResolutionVector* s)
    {
        TidyResolutionVector(s);
    }

    internal static unsafe std.CameraDeviceBufferAllocator* GetCameraDeviceBufferAllocator(std.CameraDeviceBuffer* s)
    {
        return (std.CameraDeviceBufferAllocator*)s;
    }

    internal static unsafe std.ResolutionAllocator* GetResolutionAllocator(std.ResolutionVector* s)
    {
        return (std.ResolutionAllocator*)s;
    }

    internal static unsafe std.CameraDeviceBufferAllocator* GetCameraDeviceBufferAllocatorFromPair(std.CameraDeviceBufferPair* s)
    {
        return (std.CameraDeviceBufferAllocator*)s;
    }

    internal static unsafe std.ResolutionAllocator* GetResolutionAllocatorFromPair(std.ResolutionVectorPair* s)
    {
        return (std.ResolutionAllocator*)s;
    }

    /// <summary>
    /// Empty, so destroying a range of ResolutionInfo values runs no per-element code.
    /// </summary>
    internal static unsafe void DestroyResolutionRange(DirectShowAPI.ResolutionInfo* _First, DirectShowAPI.ResolutionInfo* _Last, std.ResolutionAllocator* _Al)
    {
    }

    internal static unsafe DirectShowAPI.CameraDevice* UnfancyCameraDevice(DirectShowAPI.CameraDevice* _Ptr)
    {
        return _Ptr;
    }

    /// <summary>
    /// Ignores the allocator and runs the CameraDevice destructor in place; no memory is freed.
    /// </summary>
    internal static unsafe void DestroyCameraDevice(std.CameraDeviceBufferAllocator* __unnamed000, DirectShowAPI.CameraDevice* _Ptr)
    {
        CameraDeviceDestructor(_Ptr);
    }

    /// <summary>
    /// The 144 bytes freed here match the per-element stride CameraDeviceAt uses. As with the other
    /// Delete* helpers, the release happens only when bit 0 of A_0 is set.
    /// </summary>
    internal static unsafe void* DeleteCameraDevice(DirectShowAPI.CameraDevice* s, uint A_0)
    {
        CameraDeviceDestructor(s);
        if ((A_0 & 1) != 0)
        {
            delete((void*)s, 144uL);
        }
        return (void*)s;
    }

    internal static unsafe void delete(void* A_0, void* A_1, e.__clr_placement_new_t A_2)
    {
    }

    internal static unsafe void* @new(ulong __unnamed000, void* _Where, e.__clr_placement_new_t __unnamed002)
    {
        return _Where;
    }

    internal static unsafe void* @new(ulong __unnamed000, void* _Where, f.__clr_placement_new_t __unnamed002)
    {
        return _Where;
    }

    /// <summary>
    /// Steps 8 bytes per double from the array start, so index 5 lands at start + 40. No bounds
    /// check is made.
    /// </summary>
    internal static unsafe double* DoubleAt(std.DoubleVector* s, ulong _Pos)
    {
        byte* obj = (byte*)((long)(_Pos * 8) + (*(long*)s));
        return (double*)obj;
    }

    internal static unsafe void DestroyDoubleVector(std.DoubleVector* s)
    {
        TidyDoubleVector(s);
    }

    internal static unsafe std.DoubleAllocator* GetDoubleAllocator(std.DoubleVector* s)
    {
        return (std.DoubleAllocator*)s;
    }

    internal static unsafe std.DoubleAllocator* GetDoubleAllocatorFromPair(std.DoubleVectorPair* s)
    {
        return (std.DoubleAllocator*)s;
    }

    internal static unsafe void DestroyDoubleRange(double* _First, double* _Last, std.DoubleAllocator* _Al)
    {
    }

    internal static unsafe void* @new(ulong __unnamed000, void* _Where, g.__clr_placement_new_t __unnamed002)
    {
        return _Where;
    }

    internal static unsafe void* @new(ulong __unnamed000, void* _Where, h.__clr_placement_new_t __unnamed002)
    {
        return _Where;
    }

    /// <summary>
    /// Hands the buffer pointer to the caller and zeroes the slot, so the char_buffer stops
    /// referring to it and ownership moves to the caller.
    /// </summary>
    internal static unsafe sbyte* ReleaseCharBuffer(msclr.interop.details.char_buffer* s)
    {
        sbyte* result = (sbyte*)(*(long*)s);
        *(long*)s = 0L;
        return result;
    }

    /// <summary>
    /// Returns the pointer but leaves it in the slot, so the char_buffer still owns the memory.
    /// </summary>
    internal static unsafe sbyte* GetCharBuffer(msclr.interop.details.char_buffer* s)
    {
        return (sbyte*)(*(long*)s);
    }

    /// <summary>
    /// Frees whatever pointer the slot holds with FreeMemory; after ReleaseCharBuffer that is zero.
    /// The slot itself is left as it is.
    /// </summary>
    internal static unsafe void FreeCharBuffer(msclr.interop.details.char_buffer* s)
    {
        FreeMemory((void*)(*(long*)s));
    }

    /// <summary>
    /// Allocates _size bytes with AllocateBlock and keeps the pointer in the slot; FreeCharBuffer
    /// or ReleaseCharBuffer later ends that ownership.
    /// </summary>
    internal static unsafe msclr.interop.details.char_buffer* InitCharBuffer(msclr.interop.details.char_buffer* s, ulong _size)
    {
        *(long*)s = (long)AllocateBlock(_size);
        return s;
    }

    /// <summary>
    /// Steps 24 bytes per ResolutionInfo, so index 3 lands at start + 72. No bounds check is made.
    /// </summary>
    internal static unsafe DirectShowAPI.ResolutionInfo* ResolutionAt(std.ResolutionVector* s, ulong _Pos)
    {
        byte* obj = (byte*)((long)(_Pos * 24) + (*(long*)s));
        return (DirectShowAPI.ResolutionInfo*)obj;
    }

    internal static unsafe void* @new(ulong __unnamed000, void* _Where, q.__clr_placement_new_t __unnamed002)
    {
        return _Where;
    }

    internal static unsafe DirectShowAPI.ResolutionInfo* ResolutionAtConst(std.ResolutionVector* s, ulong _Pos)
    {
        byte* obj = (byte*)((long)(_Pos * 24) + (*(long*)s));
        return (DirectShowAPI.ResolutionInfo*)obj;
    }

    internal static unsafe void PushResolution(std.ResolutionVector* s, DirectShowAPI.ResolutionInfo* _Val)
    {
        EmplaceResolution(s, _Val);
    }

    /// <summary>
    /// Steps 48 bytes per video format, so index 2 lands at start + 96; this matches the 48 bytes
    /// DeleteVideoFormat releases.
    /// </summary>
    internal static unsafe DirectShowAPI.DirectShowVideoFormat* VideoFormatAt(std.VideoFormatVector* s, ulong _Pos)
    {
        byte* obj = (byte*)((long)(_Pos * 48) + (*(long*)s));
        return (DirectShowAPI.DirectShowVideoFormat*)obj;
    }

    internal static unsafe void DestroyVideoFormatVector(std.VideoFormatVector* s)
    {
        TidyVideoFormatVector(s);
    }

    /// <summary>
    /// Self-assignment returns at once; without that check, TidyString would release the source
    /// before ConstructStringFrom copies it. Otherwise the old content is released first and s is
    /// rebuilt from _Right.
    /// </summary>
    internal static unsafe std.String* AssignString(std.String* s, std.String* _Right)
    {
        if (s == _Right)
        {
            return s;
        }
        TidyString(s);
        ConstructStringFrom(s, _Right);
        return s;
    }

    internal static unsafe std.ResolutionAllocator* GetResolutionAllocatorConst(std.ResolutionVector* s)
    {
        return (std.ResolutionAllocator*)s;
    }

    internal static unsafe std.ResolutionAllocator* CopyResolutionAllocator(std.ResolutionAllocator* s, std.ResolutionAllocator* _Al)
    {
        return s;
    }

    [SpecialName]
    internal static unsafe std.ResolutionAllocator* AssignResolutionAllocator(std.ResolutionAllocator* s, std.ResolutionAllocator* A_0)
    {
        return s;
    }

    internal static unsafe std.ResolutionAllocator* GetResolutionAllocatorFromPairConst(std.ResolutionVectorPair* s)
    {
        return (std.ResolutionAllocator*)s;
    }

    internal static unsafe std.VideoFormatAllocator* GetVideoFormatAllocator(std.VideoFormatVector* s)
    {
        return (std.VideoFormatAllocator*)s;
    }

    /// <summary>
    /// memmove handles overlapping ranges, so the source and destination may share a buffer;
    /// _First1 is returned.
    /// </summary>
    internal static unsafe sbyte* MoveChars(sbyte* _First1, sbyte* _First2, ulong _Count)
    {
        memmove((void*)_First1, (void*)_First2, _Count);
        return _First1;
    }

    internal static unsafe std.VideoFormatAllocator* GetVideoFormatAllocatorFromPair(std.VideoFormatVectorPair* s)
    {
        return (std.VideoFormatAllocator*)s;
    }

    internal static unsafe std.String* ForwardString(std.String* _Val)
    {
        return _Val;
    }

    internal static unsafe void PropagateCharAllocator(std.CharAllocator* _Left, std.CharAllocator* _Right)
    {
    }

    internal static unsafe std.String* MoveString(std.String* _Val)
    {
        return _Val;
    }

    internal static unsafe void PropagateCharAllocatorOnMove(std.CharAllocator* _Left, std.CharAllocator* _Right)
    {
    }

    /// <summary>
    /// The guard's first field points at the vector it protects. A nonzero pointer makes it tidy
    /// that vector, releasing its storage, while a zero pointer makes this a no-op.
    /// </summary>
    internal static unsafe void ReleaseResolutionGuard(std.ResolutionGuard* s)
    {
        ulong num = (ulong)(*(long*)s);
        if (num != 0)
        {
            TidyResolutionVector((std.ResolutionVector*)num);
        }
    }

    /// <summary>
    /// Capacities above 768614336404564650 go to ThrowResolutionVectorTooLong. Every other request,
    /// including one smaller than the current capacity, is passed straight to
    /// ReallocateResolutions.
    /// </summary>
    internal static unsafe void ReserveResolutions(std.ResolutionVector* s, ulong _Newcapacity)
    {
        if (_Newcapacity > ResolutionMaxSize(s))
        {
            ThrowResolutionVectorTooLong();
        }
        ReallocateResolutions(s, _Newcapacity);
    }

    internal static unsafe std.ResolutionAllocator* InitResolutionAllocator(std.ResolutionAllocator* s)
    {
        return s;
    }

    internal static unsafe std.CharAllocator* InitCharAllocator(std.CharAllocator* s)
    {
        return s;
    }

    /// <summary>
    /// 768614336404564650 is ulong.MaxValue / 24 rounded down: the largest count whose byte size,
    /// at 24 bytes per ResolutionInfo, still fits in 64 bits.
    /// </summary>
    internal static unsafe ulong ResolutionMaxSize(std.ResolutionVector* s)
    {
        return 768614336404564650L;
    }

    internal static unsafe ulong ResolutionAllocatorMaxSize(std.ResolutionAllocator* A_0)
    {
        return 768614336404564650L;
    }

    internal static unsafe DirectShowAPI.ResolutionInfo* ForwardResolution(DirectShowAPI.ResolutionInfo* _Arg)
    {
        return _Arg;
    }

    internal static unsafe std.ResolutionAllocator* ForwardResolutionAllocator(std.ResolutionAllocator* _Arg)
    {
        return _Arg;
    }

    internal static unsafe DirectShowAPI.ResolutionInfo** ForwardResolutionPointer(DirectShowAPI.ResolutionInfo** _Arg)
    {
        return _Arg;
    }

    internal static unsafe DirectShowAPI.ResolutionInfo* UnwrapResolutionIterator(DirectShowAPI.ResolutionInfo** _It)
    {
        return *_It;
    }

    internal static unsafe DirectShowAPI.ResolutionInfo* LoadResolutionPointer(DirectShowAPI.ResolutionInfo** _Val)
    {
        return *_Val;
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat* UnfancyVideoFormat(DirectShowAPI.DirectShowVideoFormat* _Ptr)
    {
        return _Ptr;
    }

    internal static unsafe void DestroyVideoFormatAt(std.VideoFormatAllocator* __unnamed000, DirectShowAPI.DirectShowVideoFormat* _Ptr)
    {
        DestroyVideoFormat(_Ptr);
    }

    internal static unsafe DirectShowAPI.ResolutionInfo* AllocateResolutionsFor(std.ResolutionAllocator* _Al, ulong* _Count)
    {
        ulong count = (ulong)(*(long*)_Count);
        return AllocateResolutions(_Al, count);
    }

    /// <summary>
    /// Destroys the format's media type and frees 48 bytes when bit 0 of A_0 is set; s is returned
    /// either way.
    /// </summary>
    internal static unsafe void* DeleteVideoFormat(DirectShowAPI.DirectShowVideoFormat* s, uint A_0)
    {
        DestroyVideoFormat(s);
        if ((A_0 & 1) != 0)
        {
            delete((void*)s, 48uL);
        }
        return (void*)s;
    }

    internal static unsafe void DestroyVideoFormatProxy(std.VideoFormatProxy* s)
    {
    }

    internal static unsafe void OrphanResolutionRange(std.ResolutionVector* s, DirectShowAPI.ResolutionInfo* A_0, DirectShowAPI.ResolutionInfo* A_1)
    {
    }

    /// <summary>
    /// Rejects counts whose byte size would overflow, multiplies by 24 and then splits by size. For
    /// example, 0 items give null, 171 items (4104 bytes) go to AllocateLarge and 100 items (2400
    /// bytes) go to AllocateMemory.
    /// </summary>
    internal static unsafe DirectShowAPI.ResolutionInfo* AllocateResolutions(std.ResolutionAllocator* s, ulong _Count)
    {
        // 768614336404564651 × 24 exceeds ulong.MaxValue, so this test is what keeps the
        // multiplication below exact.
        if (_Count > 768614336404564650L)
        {
            ThrowBadArrayNewLength();
        }
        ulong num = _Count * 24;
        void* result;
        if (num == 0)
        {
            result = null;
        }
        else if (num >= 4096)
        {
            result = AllocateLarge(num);
        }
        else
        {
            result = AllocateMemory(num);
        }
        return (DirectShowAPI.ResolutionInfo*)result;
    }

    internal static unsafe DirectShowAPI.ResolutionInfo* UnfancyResolution(DirectShowAPI.ResolutionInfo* _Ptr)
    {
        return _Ptr;
    }

    internal static unsafe DirectShowAPI.ResolutionInfo* UnwrapResolutionIteratorConst(DirectShowAPI.ResolutionInfo** _It)
    {
        return *_It;
    }

    internal static unsafe DirectShowAPI.ResolutionInfo** MoveResolutionPointer(DirectShowAPI.ResolutionInfo** _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Same overflow check as AllocateResolutions without the allocation; for example, 10 items
    /// give 240 bytes.
    /// </summary>
    internal static ulong ResolutionByteCount(ulong _Count)
    {
        if (_Count > 768614336404564650L)
        {
            ThrowBadArrayNewLength();
        }
        return _Count * 24;
    }

    internal static unsafe DirectShowAPI.ResolutionInfo* AddressOfResolution(DirectShowAPI.ResolutionInfo* _Val)
    {
        return _Val;
    }

    internal static unsafe DirectShowAPI.ResolutionInfo* ForwardResolutionArg(DirectShowAPI.ResolutionInfo* _Arg)
    {
        return _Arg;
    }

    internal static unsafe DirectShowAPI.ResolutionInfo* MoveResolution(DirectShowAPI.ResolutionInfo* _Arg)
    {
        return _Arg;
    }

    internal static unsafe DirectShowAPI.ResolutionInfo* PassResolution(DirectShowAPI.ResolutionInfo* _Arg)
    {
        return _Arg;
    }

    internal static unsafe void* @new(ulong __unnamed000, void* _Where, aa.__clr_placement_new_t __unnamed002)
    {
        return _Where;
    }

    /// <summary>
    /// Passes the block, retyped as std.xm, to fkm, the same call DestroyMutexState makes on a
    /// std.xm.
    /// </summary>
    internal static unsafe void DestroyNativeBlock(std.NativeBlock64A* s)
    {
        fkm((std.xm*)s);
    }

    /// <summary>
    /// Runs the properties destructor and frees 144 bytes when bit 0 of A_0 is set.
    /// </summary>
    internal static unsafe void* DeleteCameraProperties(DirectShowAPI.DirectShowCameraProperties* s, uint A_0)
    {
        CameraPropertiesDestructor(s);
        if ((A_0 & 1) != 0)
        {
            delete((void*)s, 144uL);
        }
        return (void*)s;
    }

    /// <summary>
    /// The capture-thread lambda holds only the camera pointer, in its first eight bytes.
    /// InitThread later starts a thread with it, and InvokeCaptureThreadLambda runs it.
    /// </summary>
    internal static unsafe DirectShowAPI.gy.__l8.CaptureThreadLambda* InitCaptureThreadLambda(DirectShowAPI.gy.__l8.CaptureThreadLambda* s, DirectShowAPI.DirectShowCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    /// <summary>
    /// Stores the camera pointer as the lambda's only captured value.
    /// </summary>
    internal static unsafe DirectShowAPI.hs.__l5.CameraLambda* InitCameraLambda(DirectShowAPI.hs.__l5.CameraLambda* s, DirectShowAPI.DirectShowCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe void PushDirectShowDevice(std.CameraDeviceVector* s, DirectShowAPI.DirectShowCameraDevice* _Val)
    {
        EmplaceDirectShowDevice(s, _Val);
    }

    internal static unsafe void DestroyMutexState(std.xm* s)
    {
        fkm(s);
    }

    internal static unsafe void PushVideoFormat(std.VideoFormatVector* s, DirectShowAPI.DirectShowVideoFormat* _Val)
    {
        EmplaceVideoFormat(s, _Val);
    }

    /// <summary>
    /// Returns the raw 64-bit count with no unit conversion.
    /// </summary>
    internal static unsafe long CountNanoseconds(std.chrono.Nanoseconds* s)
    {
        return *(long*)s;
    }

    internal static unsafe std.CameraDeviceAllocator* GetCameraDeviceAllocator(std.CameraDeviceVector* s)
    {
        return (std.CameraDeviceAllocator*)s;
    }

    /// <summary>
    /// Passes both blocks, retyped as std.xm, to fkz with s as the target.
    /// </summary>
    internal static unsafe void MoveNativeBlock(std.NativeBlock64A* s, std.NativeBlock64A* _Right)
    {
        fkz((std.xm*)s, (std.xm*)_Right);
    }

    internal static unsafe std.VideoFormatAllocator* GetVideoFormatAllocatorConst(std.VideoFormatVector* s)
    {
        return (std.VideoFormatAllocator*)s;
    }

    internal static unsafe std.VideoFormatAllocator* CopyVideoFormatAllocator(std.VideoFormatAllocator* s, std.VideoFormatAllocator* _Al)
    {
        return s;
    }

    /// <summary>
    /// Returns -1, a value outside the range of any byte read as unsigned.
    /// </summary>
    internal static int EndOfFile()
    {
        return -1;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IntsEqual(int _Left, int _Right)
    {
        bool result;
        if (_Left == _Right)
        {
            result = true;
        }
        else
        {
            result = false;
        }
        return result;
    }

    [SpecialName]
    internal static unsafe std.VideoFormatAllocator* AssignVideoFormatAllocator(std.VideoFormatAllocator* s, std.VideoFormatAllocator* A_0)
    {
        return s;
    }

    internal static unsafe std.CameraDeviceAllocator* GetCameraDeviceAllocatorFromPair(std.CameraDeviceVectorPair* s)
    {
        return (std.CameraDeviceAllocator*)s;
    }

    internal static unsafe std.VideoFormatAllocator* GetVideoFormatAllocatorFromPairConst(std.VideoFormatVectorPair* s)
    {
        return (std.VideoFormatAllocator*)s;
    }

    internal static unsafe std.chrono.Microseconds* InitMicroseconds(std.chrono.Microseconds* s, long* _Val)
    {
        *(long*)s = *(long*)_Val;
        return s;
    }

    internal static unsafe std.chrono.Duration100Ns* InitDuration100Ns(std.chrono.Duration100Ns* s, long* _Val)
    {
        *(long*)s = *(long*)_Val;
        return s;
    }

    internal static unsafe void DestroyCharPointerRange(sbyte** _First, sbyte** _Last)
    {
    }

    /// <summary>
    /// Widens the int count to 64 bits, so negative values keep their sign: -5 stays -5.
    /// </summary>
    internal static unsafe std.chrono.Nanoseconds* InitNanosecondsFromInt(std.chrono.Nanoseconds* s, int* _Val)
    {
        *(long*)s = *_Val;
        return s;
    }

    internal static unsafe std.chrono.Nanoseconds* InitNanoseconds(std.chrono.Nanoseconds* s, long* _Val)
    {
        *(long*)s = *(long*)_Val;
        return s;
    }

    /// <summary>
    /// Stores the source count divided by 10,000, truncated toward zero: 25,000,000 becomes 2,500
    /// and 9,999 becomes 0.
    /// </summary>
    internal static unsafe std.chrono.Nanoseconds* ConvertToNanoseconds(std.chrono.Nanoseconds* s, std.chrono.Duration100Ns* _Dur)
    {
        *(long*)s = *(long*)_Dur / 10000;
        return s;
    }

    /// <summary>
    /// Starts the thread on the lambda through StartThread and returns the thread object.
    /// </summary>
    internal static unsafe std.thread* InitThread(std.thread* s, DirectShowAPI.gy.__l8.CaptureThreadLambda* _Fx)
    {
        StartThread(s, _Fx);
        return s;
    }

    internal static unsafe DirectShowAPI.DirectShowCameraDevice* PassDirectShowDevice(DirectShowAPI.DirectShowCameraDevice* _Arg)
    {
        return _Arg;
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat* ForwardVideoFormat(DirectShowAPI.DirectShowVideoFormat* _Arg)
    {
        return _Arg;
    }

    internal static unsafe std.VideoFormatAllocator* ForwardVideoFormatAllocator(std.VideoFormatAllocator* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Stores the new pointer and returns the old one. These are plain reads and writes, not an
    /// interlocked exchange, and _New_val is read as an eight-byte value.
    /// </summary>
    internal static unsafe DirectShowAPI.DirectShowVideoFormat* ExchangeVideoFormat(DirectShowAPI.DirectShowVideoFormat** _Val, void** _New_val)
    {
        long result = *(long*)_Val;
        *(long*)_Val = *(long*)_New_val;
        return (DirectShowAPI.DirectShowVideoFormat*)result;
    }

    internal static unsafe std.String* ForwardStringArg(std.String* _Arg)
    {
        return _Arg;
    }

    internal static ulong CharCount(ulong _Len)
    {
        return _Len;
    }

    internal static unsafe std.xm* ForwardMutexState(std.xm* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Like ReleaseResolutionGuard: a nonzero target vector is tidied, and a zero target makes this
    /// a no-op.
    /// </summary>
    internal static unsafe void ReleaseVideoFormatVectorGuard(std.VideoFormatVectorGuard* s)
    {
        ulong num = (ulong)(*(long*)s);
        if (num != 0)
        {
            TidyVideoFormatVector((std.VideoFormatVector*)num);
        }
    }

    internal static unsafe std.CameraDeviceAllocator* InitCameraDeviceAllocator(std.CameraDeviceAllocator* s)
    {
        return s;
    }

    internal static unsafe std.VideoFormatPointerAllocator* InitVideoFormatPointerAllocator(std.VideoFormatPointerAllocator* s)
    {
        return s;
    }

    /// <summary>
    /// Capacities above 384307168202282325 (ulong.MaxValue / 48 rounded down) go to
    /// ThrowVideoFormatVectorTooLong; all others go straight to ReallocateVideoFormats.
    /// </summary>
    internal static unsafe void ReserveVideoFormats(std.VideoFormatVector* s, ulong _Newcapacity)
    {
        if (_Newcapacity > VideoFormatMaxSize(s))
        {
            ThrowVideoFormatVectorTooLong();
        }
        ReallocateVideoFormats(s, _Newcapacity);
    }

    internal static unsafe std.VideoFormatAllocator* InitVideoFormatAllocator(std.VideoFormatAllocator* s)
    {
        return s;
    }

    internal static unsafe long CountDuration100Ns(std.chrono.Duration100Ns* s)
    {
        return *(long*)s;
    }

    /// <summary>
    /// Adds the duration count to the time point in place, as raw numbers with no unit scaling, and
    /// returns the time point.
    /// </summary>
    internal static unsafe std.chrono.TimePoint* AddToTimePoint(std.chrono.TimePoint* s, std.chrono.Microseconds* _Dur)
    {
        long num = *(long*)s;
        *(long*)s = num + *(long*)_Dur;
        return s;
    }

    /// <summary>
    /// Retypes the string as its value part with no offset and asks StringValuePointer for the
    /// character pointer.
    /// </summary>
    internal static unsafe sbyte* StringData(std.String* s)
    {
        return StringValuePointer((std.StringValue*)s);
    }

    internal static unsafe ulong VideoFormatMaxSize(std.VideoFormatVector* s)
    {
        return 384307168202282325L;
    }

    /// <summary>
    /// Adds _Right's count into s in place and returns s.
    /// </summary>
    internal static unsafe std.chrono.Microseconds* AddMicroseconds(std.chrono.Microseconds* s, std.chrono.Microseconds* _Right)
    {
        long num = *(long*)s;
        *(long*)s = num + *(long*)_Right;
        return s;
    }

    internal static unsafe ulong VideoFormatAllocatorMaxSize(std.VideoFormatAllocator* A_0)
    {
        return 384307168202282325L;
    }

    internal static unsafe sbyte* UnwrapCharIterator(sbyte** _It)
    {
        return *_It;
    }

    /// <summary>
    /// True only when the left count is strictly larger; equal counts give false.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool NanosecondsGreater(std.chrono.Nanoseconds* _Left, std.chrono.Nanoseconds* _Right)
    {
        long num = *(long*)_Right;
        bool result = num < *(long*)_Left;
        return result;
    }

    /// <summary>
    /// Multiplies the count by 1,000,000: 3 becomes 3,000,000.
    /// </summary>
    internal static unsafe std.chrono.Microseconds* NanosecondsToMicroseconds(std.chrono.Microseconds* s, std.chrono.Nanoseconds* _Dur)
    {
        *(long*)s = *(long*)_Dur * 1000000;
        return s;
    }

    /// <summary>
    /// Stores left minus right; with 500 and 800 the result is -300, so it can go negative.
    /// </summary>
    internal static unsafe std.chrono.Duration100Ns* SubtractDurations(std.chrono.Duration100Ns* s, std.chrono.Duration100Ns* _Left, std.chrono.Duration100Ns* _Right)
    {
        *(long*)s = *(long*)_Left - *(long*)_Right;
        return s;
    }

    internal static unsafe DirectShowAPI.gy.__l8.CaptureThreadLambda* ForwardCaptureThreadLambda(DirectShowAPI.gy.__l8.CaptureThreadLambda* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Retypes an interface slot as void** for calls such as CoCreateInstance, whose out parameter
    /// is void**.
    /// </summary>
    internal static unsafe void** AsVoidDevEnum(ICreateDevEnum** pp)
    {
        return (void**)pp;
    }

    /// <summary>
    /// Same retyping for a property bag slot.
    /// </summary>
    internal static unsafe void** AsVoidPropertyBag(IPropertyBag** pp)
    {
        return (void**)pp;
    }

    internal static unsafe DirectShowAPI.DirectShowCameraDevice* UnfancyDirectShowDevice(DirectShowAPI.DirectShowCameraDevice* _Ptr)
    {
        return _Ptr;
    }

    /// <summary>
    /// Ignores the allocator and runs the device destructor in place without freeing memory.
    /// </summary>
    internal static unsafe void DestroyDirectShowDevice(std.CameraDeviceAllocator* __unnamed000, DirectShowAPI.DirectShowCameraDevice* _Ptr)
    {
        DirectShowDeviceDestructor(_Ptr);
    }

    internal static unsafe DirectShowAPI.DirectShowCameraDevice* ForwardDirectShowDevice(DirectShowAPI.DirectShowCameraDevice* _Arg)
    {
        return _Arg;
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat* PassVideoFormat(DirectShowAPI.DirectShowVideoFormat* _Arg)
    {
        return _Arg;
    }

    internal static unsafe std.VideoFormatAllocator* PassVideoFormatAllocator(std.VideoFormatAllocator* _Arg)
    {
        return _Arg;
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat** ForwardVideoFormatPointer(DirectShowAPI.DirectShowVideoFormat** _Arg)
    {
        return _Arg;
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat** MoveVideoFormatPointer(DirectShowAPI.DirectShowVideoFormat** _Arg)
    {
        return _Arg;
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat* UnwrapVideoFormatIterator(DirectShowAPI.DirectShowVideoFormat** _It)
    {
        return *_It;
    }

    internal static unsafe std.StreamBuffer* ForwardStreamBuffer(std.StreamBuffer* _Val)
    {
        return _Val;
    }

    /// <summary>
    /// Returns true for any pair, so storage obtained through one char allocator may be released
    /// through another.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool CharAllocatorsEqual(std.CharAllocator* _Lhs, std.CharAllocator* _Rhs)
    {
        return true;
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat* AllocateVideoFormatsFor(std.VideoFormatAllocator* _Al, ulong* _Count)
    {
        ulong count = (ulong)(*(long*)_Count);
        return AllocateVideoFormats(_Al, count);
    }

    /// <summary>
    /// The 120 bytes freed match the stride DirectShowDeviceAt uses; the release happens only when
    /// bit 0 of A_0 is set.
    /// </summary>
    internal static unsafe void* DeleteDirectShowDevice(DirectShowAPI.DirectShowCameraDevice* s, uint A_0)
    {
        DirectShowDeviceDestructor(s);
        if ((A_0 & 1) != 0)
        {
            delete((void*)s, 120uL);
        }
        return (void*)s;
    }

    /// <summary>
    /// Returns the owned state and zeroes the slot, so the caller becomes its owner and
    /// DestroyThreadState will not delete it.
    /// </summary>
    internal static unsafe std.ThreadState* ReleaseThreadState(std.ThreadStatePointer* s)
    {
        long result = *(long*)s;
        *(long*)s = 0;
        return (std.ThreadState*)result;
    }

    /// <summary>
    /// Returns the state pointer without giving up ownership.
    /// </summary>
    internal static unsafe std.ThreadState* GetThreadState(std.ThreadStatePointer* s)
    {
        return (std.ThreadState*)(*(long*)s);
    }

    /// <summary>
    /// Deletes the owned 8-byte state, if there is one. A slot zeroed by ReleaseThreadState or
    /// MoveThreadState deletes nothing.
    /// </summary>
    internal static unsafe void DestroyThreadState(std.ThreadStatePointer* s)
    {
        ulong num = (ulong)(*(long*)s);
        if (num != 0)
        {
            delete((void*)num, 8uL);
        }
    }

    internal static unsafe void OrphanDirectShowDeviceRange(std.CameraDeviceVector* s, DirectShowAPI.DirectShowCameraDevice* A_0, DirectShowAPI.DirectShowCameraDevice* A_1)
    {
    }

    /// <summary>
    /// 153722867280912930 is ulong.MaxValue / 120 rounded down, matching 120 bytes per
    /// DirectShowCameraDevice.
    /// </summary>
    internal static unsafe ulong DirectShowDeviceMaxSize(std.CameraDeviceVector* s)
    {
        return 153722867280912930L;
    }

    internal static unsafe void OrphanVideoFormatRange(std.VideoFormatVector* s, DirectShowAPI.DirectShowVideoFormat* A_0, DirectShowAPI.DirectShowVideoFormat* A_1)
    {
    }

    /// <summary>
    /// Rejects counts whose byte size would overflow, then multiplies by 48. For example, 85
    /// formats (4080 bytes) go to AllocateMemory and 86 formats (4128 bytes) go to AllocateLarge.
    /// </summary>
    internal static unsafe DirectShowAPI.DirectShowVideoFormat* AllocateVideoFormats(std.VideoFormatAllocator* s, ulong _Count)
    {
        if (_Count > 384307168202282325L)
        {
            ThrowBadArrayNewLength();
        }
        ulong num = _Count * 48;
        void* result;
        if (num == 0)
        {
            result = null;
        }
        else if (num >= 4096)
        {
            result = AllocateLarge(num);
        }
        else
        {
            result = AllocateMemory(num);
        }
        return (DirectShowAPI.DirectShowVideoFormat*)result;
    }

    internal static unsafe long CountMicroseconds(std.chrono.Microseconds* s)
    {
        return *(long*)s;
    }

    internal static unsafe std.ThreadStateDeleter* GetThreadStateDeleter(std.ThreadStatePair* s)
    {
        return (std.ThreadStateDeleter*)s;
    }

    /// <summary>
    /// Frees _Ptr as 8 bytes without testing it for null; DestroyThreadState makes that test before
    /// it deletes.
    /// </summary>
    internal static unsafe void DeleteThreadStateObject(std.ThreadStateDeleter* s, std.ThreadState* _Ptr)
    {
        delete((void*)_Ptr, 8uL);
    }

    internal static unsafe std.CameraDeviceAllocator* GetCameraDeviceAllocatorConst(std.CameraDeviceVector* s)
    {
        return (std.CameraDeviceAllocator*)s;
    }

    internal static unsafe ulong CameraDeviceAllocatorMaxSize(std.CameraDeviceAllocator* A_0)
    {
        return 153722867280912930L;
    }

    internal static unsafe std.CameraDeviceAllocator* GetCameraDeviceAllocatorFromPairConst(std.CameraDeviceVectorPair* s)
    {
        return (std.CameraDeviceAllocator*)s;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool NanosecondsLess(std.chrono.Nanoseconds* _Left, std.chrono.Nanoseconds* _Right)
    {
        long num = *(long*)_Left;
        bool result = num < *(long*)_Right;
        return result;
    }

    /// <summary>
    /// Scales the right count by 1,000,000 before subtracting: 5,000,000 minus 2 gives 3,000,000.
    /// </summary>
    internal static unsafe std.chrono.Microseconds* SubtractNanosecondsFromMicroseconds(std.chrono.Microseconds* s, std.chrono.Microseconds* _Left, std.chrono.Nanoseconds* _Right)
    {
        *(long*)s = *(long*)_Left - *(long*)_Right * 1000000;
        return s;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool MicrosecondsLess(std.chrono.Microseconds* _Left, std.chrono.Microseconds* _Right)
    {
        long num = *(long*)_Left;
        bool result = num < *(long*)_Right;
        return result;
    }

    internal static unsafe std.chrono.Microseconds* ConvertNanosecondsToMicroseconds(std.chrono.Microseconds* s, std.chrono.Nanoseconds* _Dur)
    {
        *(long*)s = *(long*)_Dur * 1000000;
        return s;
    }

    /// <summary>
    /// Transfers ownership: _Right is zeroed and s takes the pointer, so the state keeps one owner.
    /// Whatever s held before is overwritten rather than deleted.
    /// </summary>
    internal static unsafe std.ThreadStatePointer* MoveThreadState(std.ThreadStatePointer* s, std.ThreadStatePointer* _Right)
    {
        std.ThreadState* result = (std.ThreadState*)(*(long*)_Right);
        *(long*)_Right = 0;
        *(long*)s = (long)result;
        return s;
    }

    /// <summary>
    /// Builds a copy of s at _Obj through CopyConstructDirectShowDevice; the memory at _Obj must
    /// already be allocated.
    /// </summary>
    internal static unsafe void ConstructDirectShowDevice(DirectShowAPI.DirectShowCameraDevice* _Obj, DirectShowAPI.DirectShowCameraDevice* s)
    {
        CopyConstructDirectShowDevice(_Obj, s);
    }

    internal static unsafe DirectShowAPI.DirectShowCameraDevice* AllocateDirectShowDevicesFor(std.CameraDeviceAllocator* _Al, ulong* _Count)
    {
        ulong count = (ulong)(*(long*)_Count);
        return AllocateDirectShowDevices(_Al, count);
    }

    internal static unsafe void ConstructDirectShowDeviceAt(std.CameraDeviceAllocator* __unnamed000, DirectShowAPI.DirectShowCameraDevice* _Ptr, DirectShowAPI.DirectShowCameraDevice* s)
    {
        CopyConstructDirectShowDevice(_Ptr, s);
    }

    internal static unsafe DirectShowAPI.DirectShowCameraDevice* UnwrapDirectShowDeviceIterator(DirectShowAPI.DirectShowCameraDevice** _It)
    {
        return *_It;
    }

    internal static unsafe void ConstructVideoFormatAt(std.VideoFormatAllocator* __unnamed000, DirectShowAPI.DirectShowVideoFormat* _Ptr, DirectShowAPI.DirectShowVideoFormat* s)
    {
        CopyConstructVideoFormat(_Ptr, s);
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat* UnwrapVideoFormatIteratorConst(DirectShowAPI.DirectShowVideoFormat** _It)
    {
        return *_It;
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat** PassVideoFormatPointer(DirectShowAPI.DirectShowVideoFormat** _Arg)
    {
        return _Arg;
    }

    internal static unsafe std.CharAllocator* ForwardCharAllocatorArg(std.CharAllocator* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Stores the new pointer and returns the old one with plain reads and writes.
    /// </summary>
    internal static unsafe std.ThreadState* ExchangeThreadState(std.ThreadState** _Val, void** _New_val)
    {
        long result = *(long*)_Val;
        *(long*)_Val = *(long*)_New_val;
        return (std.ThreadState*)result;
    }

    /// <summary>
    /// Same overflow check as AllocateVideoFormats without allocating; for example, 3 formats give
    /// 144 bytes.
    /// </summary>
    internal static ulong VideoFormatByteCount(ulong _Count)
    {
        if (_Count > 384307168202282325L)
        {
            ThrowBadArrayNewLength();
        }
        return _Count * 48;
    }

    internal static unsafe std.ThreadStateDeleter* GetThreadStateDeleterFromPointer(std.ThreadStatePointer* s)
    {
        return (std.ThreadStateDeleter*)s;
    }

    /// <summary>
    /// Rejects overflowing counts and multiplies by 120. For example, 34 devices (4080 bytes) go to
    /// AllocateMemory and 35 devices (4200 bytes) go to AllocateLarge.
    /// </summary>
    internal static unsafe DirectShowAPI.DirectShowCameraDevice* AllocateDirectShowDevices(std.CameraDeviceAllocator* s, ulong _Count)
    {
        if (_Count > 153722867280912930L)
        {
            ThrowBadArrayNewLength();
        }
        ulong num = _Count * 120;
        void* result;
        if (num == 0)
        {
            result = null;
        }
        else if (num >= 4096)
        {
            result = AllocateLarge(num);
        }
        else
        {
            result = AllocateMemory(num);
        }
        return (DirectShowAPI.DirectShowCameraDevice*)result;
    }

    internal static unsafe std.CharAllocator* MoveCharAllocator(std.CharAllocator* _Arg)
    {
        return _Arg;
    }

    internal static unsafe std.chrono.Microseconds* SubtractMicroseconds(std.chrono.Microseconds* s, std.chrono.Microseconds* _Left, std.chrono.Microseconds* _Right)
    {
        *(long*)s = *(long*)_Left - *(long*)_Right;
        return s;
    }

    /// <summary>
    /// Swaps the arguments into NanosecondsLessThanMicroseconds, so the test is right × 1,000,000
    /// &lt; left. With left 5,000,000 and right 4, that is 4,000,000 &lt; 5,000,000, which is true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool MicrosecondsLessThanNanoseconds(std.chrono.Microseconds* _Left, std.chrono.Nanoseconds* _Right)
    {
        return NanosecondsLessThanMicroseconds(_Right, _Left);
    }

    /// <summary>
    /// Takes ownership of _Ptr; DestroyThreadState will delete it unless it is released or moved
    /// first.
    /// </summary>
    internal static unsafe std.ThreadStatePointer* InitThreadState(std.ThreadStatePointer* s, std.ThreadState* _Ptr)
    {
        *(long*)s = (long)_Ptr;
        return s;
    }

    internal static unsafe std.ThreadStateDeleter* ForwardThreadStateDeleter(std.ThreadStateDeleter* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Copies only the pointer; the deleter argument holds no data and is not stored.
    /// </summary>
    internal static unsafe std.ThreadStatePair* InitThreadStatePair(std.ThreadStatePair* s, std._One_then_variadic_args_t __unnamed000, std.ThreadStateDeleter* _Val1, std.ThreadState** t)
    {
        *(long*)s = *(long*)t;
        return s;
    }

    /// <summary>
    /// The thread state block is the lambda itself, so the pointer is reused under the lambda type
    /// with no offset.
    /// </summary>
    internal static unsafe DirectShowAPI.gy.__l8.CaptureThreadLambda* GetCaptureThreadLambda(std.ThreadState* _Tuple)
    {
        return (DirectShowAPI.gy.__l8.CaptureThreadLambda*)_Tuple;
    }

    internal static unsafe DirectShowAPI.gy.__l8.CaptureThreadLambda* PassCaptureThreadLambda(DirectShowAPI.gy.__l8.CaptureThreadLambda* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Runs the lambda through CallCaptureThreadLambda; this is the body the capture thread
    /// executes.
    /// </summary>
    internal static unsafe void InvokeCaptureThreadLambda(DirectShowAPI.gy.__l8.CaptureThreadLambda* _Obj)
    {
        CallCaptureThreadLambda(_Obj);
    }

    internal static unsafe DirectShowAPI.DirectShowCameraDevice* AddressOfDirectShowDevice(DirectShowAPI.DirectShowCameraDevice* _Val)
    {
        return _Val;
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat* MoveVideoFormat(DirectShowAPI.DirectShowVideoFormat* _Arg)
    {
        return _Arg;
    }

    internal static unsafe void ConstructVideoFormatCopy(std.VideoFormatAllocator* __unnamed000, DirectShowAPI.DirectShowVideoFormat* _Ptr, DirectShowAPI.DirectShowVideoFormat* s)
    {
        CopyConstructVideoFormat(_Ptr, s);
    }

    internal static ulong DirectShowDeviceByteCount(ulong _Count)
    {
        if (_Count > 153722867280912930L)
        {
            ThrowBadArrayNewLength();
        }
        return _Count * 120;
    }

    /// <summary>
    /// Scales the left count by 1,000,000 before comparing: left 2 against right 3,000,000 tests
    /// 2,000,000 &lt; 3,000,000, which is true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool NanosecondsLessThanMicroseconds(std.chrono.Nanoseconds* _Left, std.chrono.Microseconds* _Right)
    {
        long num = *(long*)_Left;
        bool result = num * 1000000 < *(long*)_Right;
        return result;
    }

    /// <summary>
    /// Divides by 1,000,000 with truncation: 2,500,000 becomes 2 and 999,999 becomes 0.
    /// </summary>
    internal static unsafe std.chrono.Nanoseconds* MicrosecondsToNanoseconds(std.chrono.Nanoseconds* s, std.chrono.Microseconds* _Dur)
    {
        *(long*)s = *(long*)_Dur / 1000000;
        return s;
    }

    /// <summary>
    /// Stores the pointer from t as the pair's only data.
    /// </summary>
    internal static unsafe std.ThreadStatePair* InitThreadStatePairDefault(std.ThreadStatePair* s, std._Zero_then_variadic_args_t __unnamed000, std.ThreadState** t)
    {
        *(long*)s = *(long*)t;
        return s;
    }

    internal static unsafe std.ThreadState** ForwardThreadStatePointer(std.ThreadState** _Arg)
    {
        return _Arg;
    }

    internal static unsafe std.lj* InitTagExact(std.lj* s, std._Exact_args_t A_0)
    {
        return s;
    }

    internal static unsafe std.ThreadState** MoveThreadStatePointer(std.ThreadState** _Arg)
    {
        return _Arg;
    }

    internal static unsafe void* @new(ulong __unnamed000, void* _Where, l.__clr_placement_new_t __unnamed002)
    {
        return _Where;
    }

    internal static unsafe std.VideoFormatVector* ForwardVideoFormatVector(std.VideoFormatVector* _Val)
    {
        return _Val;
    }

    internal static unsafe void PropagateVideoFormatAllocator(std.VideoFormatAllocator* _Left, std.VideoFormatAllocator* _Right)
    {
    }

    internal static unsafe void* @new(ulong __unnamed000, void* _Where, k.__clr_placement_new_t __unnamed002)
    {
        return _Where;
    }

    /// <summary>
    /// Reads the first eight bytes of the properties object as the pointer to its first property.
    /// </summary>
    internal static unsafe DirectShowAPI.DirectShowCameraProperty* FirstCameraProperty(DirectShowAPI.DirectShowCameraProperties* s)
    {
        long result = *(long*)s;
        return (DirectShowAPI.DirectShowCameraProperty*)result;
    }

    internal static unsafe void* @new(ulong __unnamed000, void* _Where, c.__clr_placement_new_t __unnamed002)
    {
        return _Where;
    }

    internal static unsafe sbyte* StringDataConst(std.String* s)
    {
        return StringValuePointer((std.StringValue*)s);
    }

    internal static unsafe int* PassInt(int* _Arg)
    {
        return _Arg;
    }

    internal static unsafe void* @new(ulong __unnamed000, void* _Where, z.__clr_placement_new_t __unnamed002)
    {
        return _Where;
    }

    /// <summary>
    /// Forwards to _localtime64, so the result points at C runtime storage rather than a
    /// caller-owned tm.
    /// </summary>
    internal static unsafe tm* LocalTime(long* _Time)
    {
        return _localtime64(_Time);
    }

    /// <summary>
    /// Returns the constant 3 and reads no state.
    /// </summary>
    internal static uint GetDefaultOption()
    {
        return 3u;
    }

    /// <summary>
    /// Does nothing when the slot is null. Otherwise the media type's contents are released before
    /// CoTaskMemFree frees the structure, and the slot is zeroed so a repeat call does nothing.
    /// </summary>
    internal static unsafe void FreeMediaType(_AMMediaType** amMediaType)
    {
        ulong num = (ulong)(*(long*)amMediaType);
        if (num != 0)
        {
            // Contents must go first: once CoTaskMemFree runs, the structure can no longer be
            // read.
            FreeMediaTypeContents((_AMMediaType*)num);
            CoTaskMemFree((void*)(*(long*)amMediaType));
            *(long*)amMediaType = 0;
        }
    }

    /// <summary>
    /// True when the IsComInitialized flag is already set or CoInitializeEx returns a non-negative
    /// HRESULT. Non-negative results include the success code given when the thread was already
    /// initialized. The flag is read here but not set.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InitializeCom()
    {
        int value;
        if (IsComInitialized || CoInitializeEx(null, 0u) >= 0)
        {
            value = 1;
        }
        else
        {
            value = 0;
        }
        return (byte)value != 0;
    }

    /// <summary>
    /// Calls CoUninitialize and then clears the flag; it does not check whether this thread's
    /// CoInitializeEx call succeeded.
    /// </summary>
    internal static void UninitializeCom()
    {
        CoUninitialize();
        IsComInitialized = false;
    }

    internal static unsafe long CountSeconds(std.chrono.Seconds* s)
    {
        return *(long*)s;
    }

    /// <summary>
    /// Divides the count by 10,000,000 with truncation: 25,000,000 becomes 2.
    /// </summary>
    internal static unsafe std.chrono.Seconds* ConvertToSeconds(std.chrono.Seconds* s, std.chrono.Duration100Ns* _Dur)
    {
        *(long*)s = *(long*)_Dur / 10000000;
        return s;
    }

    internal static unsafe std.chrono.Seconds* InitSeconds(std.chrono.Seconds* s, long* _Val)
    {
        *(long*)s = *(long*)_Val;
        return s;
    }

    /// <summary>
    /// Multiplies the count by 10,000,000: 3 becomes 30,000,000; ConvertSecondsToDuration100Ns does
    /// the same.
    /// </summary>
    internal static unsafe std.chrono.Duration100Ns* SecondsToDuration100Ns(std.chrono.Duration100Ns* s, std.chrono.Seconds* _Dur)
    {
        *(long*)s = *(long*)_Dur * 10000000;
        return s;
    }

    internal static unsafe std.chrono.Duration100Ns* ConvertSecondsToDuration100Ns(std.chrono.Duration100Ns* s, std.chrono.Seconds* _Dur)
    {
        *(long*)s = *(long*)_Dur * 10000000;
        return s;
    }

    /// <summary>
    /// Scales the right count by 10,000,000 before subtracting: 50,000,000 minus 2 gives
    /// 30,000,000.
    /// </summary>
    internal static unsafe std.chrono.Duration100Ns* SubtractSeconds(std.chrono.Duration100Ns* s, std.chrono.Duration100Ns* _Left, std.chrono.Seconds* _Right)
    {
        *(long*)s = *(long*)_Left - *(long*)_Right * 10000000;
        return s;
    }

    internal static unsafe void* @new(ulong __unnamed000, void* _Where, w.__clr_placement_new_t __unnamed002)
    {
        return _Where;
    }

    internal static unsafe std.chrono.mk* InitZeroDuration(std.chrono.mk* s)
    {
        *(long*)s = 0;
        return s;
    }

    internal static unsafe IUnknown* PassUnknown(IUnknown* s)
    {
        return s;
    }

    /// <summary>
    /// Returns the callback object itself for every interface request, whatever the requested ID,
    /// along with 0 (S_OK). No reference count is taken here.
    /// </summary>
    internal static unsafe int SampleGrabberQueryInterface(DirectShowAPI.SampleGrabberCallback* s, _GUID* __unnamed000, void** ppvObject)
    {
        *(long*)ppvObject = (long)s;
        return 0;
    }

    /// <summary>
    /// Reads the tick counter and discards it. The sample time, buffer and length are not used, and
    /// the fixed negative HRESULT returned reports failure to the caller.
    /// </summary>
    internal static unsafe int SampleGrabberSampleCallback(DirectShowAPI.SampleGrabberCallback* s, double A_0, byte* A_1, int A_2)
    {
        _Xtime_get_ticks();
        return -2147467263;
    }

    internal static unsafe std.chrono.Duration100Ns* InitZeroDuration100Ns(std.chrono.Duration100Ns* s)
    {
        *(long*)s = 0;
        return s;
    }

    internal static long ZeroTicks()
    {
        return 0;
    }

    internal static unsafe void* @new(ulong __unnamed000, void* _Where, y.__clr_placement_new_t __unnamed002)
    {
        return _Where;
    }

    internal static unsafe void AdoptIterator(std._Iterator_base0* s, void* A_0)
    {
    }

    /// <summary>
    /// Tidies the pointer vector and frees its 24-byte header when bit 0 of A_0 is set.
    /// </summary>
    internal static unsafe void* DeleteVideoFormatPointerVector(std.VideoFormatPointerVector* s, uint A_0)
    {
        TidyVideoFormatPointerVector(s);
        if ((A_0 & 1) != 0)
        {
            delete((void*)s, 24uL);
        }
        return (void*)s;
    }

    /// <summary>
    /// A video format's first field is its media type pointer, and it is freed only when nonzero.
    /// FreeMediaType zeroes it, so destroying the same format twice frees it once.
    /// </summary>
    internal static unsafe void DestroyVideoFormat(DirectShowAPI.DirectShowVideoFormat* s)
    {
        if (*(long*)s != 0)
        {
            FreeMediaType((_AMMediaType**)s);
        }
    }

    /// <summary>
    /// Returns the media type pointer without giving up ownership; the format still frees it on
    /// destruction.
    /// </summary>
    internal static unsafe _AMMediaType* GetMediaType(DirectShowAPI.DirectShowVideoFormat* s)
    {
        return (_AMMediaType*)(*(long*)s);
    }

    /// <summary>
    /// The formats count as equal when both fzb and VideoFormatLess return false for the pair; if
    /// either returns true, the result is false.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool VideoFormatsEqual(DirectShowAPI.DirectShowVideoFormat* s, DirectShowAPI.DirectShowVideoFormat* videoFormat)
    {
        if (!fzb(s, videoFormat) && !VideoFormatLess(s, videoFormat))
        {
            return true;
        }
        return false;
    }

    /// <summary>
    /// Returns the negation of fzb for two formats.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsNotMatching(DirectShowAPI.DirectShowVideoFormat* s, DirectShowAPI.DirectShowVideoFormat* videoFormat)
    {
        int result;
        if (!fzb(s, videoFormat))
        {
            result = 1;
        }
        else
        {
            result = 0;
        }
        return (byte)result != 0;
    }

    /// <summary>
    /// Same negation of fzb, with the right side given as a raw media type.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsNotMatching(DirectShowAPI.DirectShowVideoFormat* s, _AMMediaType* am_MediaType)
    {
        int result;
        if (!fzb(s, am_MediaType))
        {
            result = 1;
        }
        else
        {
            result = 0;
        }
        return (byte)result != 0;
    }

    internal static unsafe void PushVideoFormatPointer(std.VideoFormatPointerVector* s, DirectShowAPI.DirectShowVideoFormat** _Val)
    {
        EmplaceVideoFormatPointer(s, _Val);
    }

    internal static unsafe void DestroyVideoFormatPointerVector(std.VideoFormatPointerVector* s)
    {
        TidyVideoFormatPointerVector(s);
    }

    /// <summary>
    /// Returns the element array start directly from the vector's first eight bytes.
    /// </summary>
    internal static unsafe _GUID* FirstGuid(std.GuidVector* s)
    {
        long result = *(long*)s;
        return (_GUID*)result;
    }

    /// <summary>
    /// Fills t with the element array start, giving an iterator at element 0.
    /// </summary>
    internal static unsafe std.GuidIterator* GuidBegin(std.GuidVector* s, std.GuidIterator* t)
    {
        *(long*)t = *(long*)s;
        return t;
    }

    internal static unsafe void PushGuid(std.GuidVector* s, _GUID* _Val)
    {
        EmplaceGuid(s, _Val);
    }

    internal static unsafe void DestroyGuidVector(std.GuidVector* s)
    {
        TidyGuidVector(s);
    }

    internal static unsafe std.GuidAllocator* InitGuidAllocator(std.GuidAllocator* s)
    {
        return s;
    }

    internal static unsafe std.VideoFormatIterator* VideoFormatBegin(std.VideoFormatVector* s, std.VideoFormatIterator* t)
    {
        *(long*)t = *(long*)s;
        return t;
    }

    internal static unsafe void PushVideoFormatCopy(std.VideoFormatVector* s, DirectShowAPI.DirectShowVideoFormat* _Val)
    {
        EmplaceVideoFormatCopy(s, _Val);
    }

    internal static unsafe std.GuidIterator* InitGuidIterator(std.GuidIterator* s, _GUID* A_0, std._Container_base0* A_1)
    {
        *(long*)s = (long)A_0;
        return s;
    }

    internal static unsafe std.VideoFormatIterator* InitVideoFormatIterator(std.VideoFormatIterator* s, DirectShowAPI.DirectShowVideoFormat* A_0, std._Container_base0* A_1)
    {
        *(long*)s = (long)A_0;
        return s;
    }

    internal static unsafe std.VideoFormatPointerAllocator* GetVideoFormatPointerAllocator(std.VideoFormatPointerVector* s)
    {
        return (std.VideoFormatPointerAllocator*)s;
    }

    internal static unsafe std.GuidConstIterator* InitGuidConstIterator(std.GuidConstIterator* s, _GUID* _Parg, std._Container_base0* _Pvector)
    {
        *(long*)s = (long)_Parg;
        return s;
    }

    internal static unsafe std.GuidAllocator* GetGuidAllocator(std.GuidVector* s)
    {
        return (std.GuidAllocator*)s;
    }

    internal static unsafe std.VideoFormatConstIterator* InitVideoFormatConstIterator(std.VideoFormatConstIterator* s, DirectShowAPI.DirectShowVideoFormat* _Parg, std._Container_base0* _Pvector)
    {
        *(long*)s = (long)_Parg;
        return s;
    }

    internal static unsafe std.VideoFormatPointerAllocator* GetVideoFormatPointerAllocatorFromPair(std.VideoFormatPointerVectorPair* s)
    {
        return (std.VideoFormatPointerAllocator*)s;
    }

    internal static unsafe std.GuidAllocator* GetGuidAllocatorFromPair(std.GuidVectorPair* s)
    {
        return (std.GuidAllocator*)s;
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat* DerefVideoFormatIterator(std.VideoFormatIterator* _It)
    {
        return (DirectShowAPI.DirectShowVideoFormat*)(*(long*)_It);
    }

    internal static unsafe _GUID* DerefGuidIterator(std.GuidIterator* _It)
    {
        return (_GUID*)(*(long*)_It);
    }

    internal static unsafe void DestroyVideoFormatPointerRange(DirectShowAPI.DirectShowVideoFormat** _First, DirectShowAPI.DirectShowVideoFormat** _Last, std.VideoFormatPointerAllocator* _Al)
    {
    }

    internal static unsafe _GUID* UnfancyGuid(_GUID* _Ptr)
    {
        return _Ptr;
    }

    internal static unsafe std.ade* ForwardGuidVectorValue(std.ade* _Val)
    {
        return _Val;
    }

    internal static unsafe std.GuidAllocator* ForwardGuidAllocator(std.GuidAllocator* _Arg)
    {
        return _Arg;
    }

    internal static unsafe _GUID* ExchangeGuid(_GUID** _Val, void** _New_val)
    {
        long result = *(long*)_Val;
        *(long*)_Val = *(long*)_New_val;
        return (_GUID*)result;
    }

    internal static unsafe std.qb* ForwardStateValue(std.qb* _Val)
    {
        return _Val;
    }

    internal static unsafe void DestroyGuidRange(_GUID* _First, _GUID* _Last, std.GuidAllocator* _Al)
    {
    }

    [SpecialName]
    internal static unsafe std.GuidAllocator* AssignGuidAllocator(std.GuidAllocator* s, std.GuidAllocator* A_0)
    {
        return s;
    }

    /// <summary>
    /// A nonzero target GUID vector is tidied; a zero target makes this a no-op.
    /// </summary>
    internal static unsafe void ReleaseGuidGuard(std.GuidGuard* s)
    {
        ulong num = (ulong)(*(long*)s);
        if (num != 0)
        {
            TidyGuidVector((std.GuidVector*)num);
        }
    }

    internal static unsafe _GUID* GetGuidIteratorPointer(std.GuidIterator* s)
    {
        return (_GUID*)(*(long*)s);
    }

    /// <summary>
    /// Capacities above 1152921504606846975 go to ThrowGuidVectorTooLong; all others go straight to
    /// ReallocateGuids.
    /// </summary>
    internal static unsafe void ReserveGuids(std.GuidVector* s, ulong _Newcapacity)
    {
        if (_Newcapacity > GuidMaxSize(s))
        {
            ThrowGuidVectorTooLong();
        }
        ReallocateGuids(s, _Newcapacity);
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat* GetVideoFormatIteratorPointer(std.VideoFormatIterator* s)
    {
        return (DirectShowAPI.DirectShowVideoFormat*)(*(long*)s);
    }

    /// <summary>
    /// 1152921504606846975 is ulong.MaxValue / 16 rounded down, matching 16 bytes per GUID.
    /// </summary>
    internal static unsafe ulong GuidMaxSize(std.GuidVector* s)
    {
        return 1152921504606846975L;
    }

    internal static unsafe std.GuidAllocator* GetGuidAllocatorConst(std.GuidVector* s)
    {
        return (std.GuidAllocator*)s;
    }

    internal static unsafe ulong GuidAllocatorMaxSize(std.GuidAllocator* A_0)
    {
        return 1152921504606846975L;
    }

    internal static unsafe std.GuidAllocator* GetGuidAllocatorFromPairConst(std.GuidVectorPair* s)
    {
        return (std.GuidAllocator*)s;
    }

    internal static unsafe void VerifyVideoFormatRange(std.VideoFormatIterator* _First, std.VideoFormatIterator* _Last)
    {
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat* UnwrapVideoFormatIteratorValue(std.VideoFormatIterator* _It)
    {
        return (DirectShowAPI.DirectShowVideoFormat*)(*(long*)_It);
    }

    internal static unsafe void VerifyGuidRange(std.GuidIterator* _First, std.GuidIterator* _Last)
    {
    }

    internal static unsafe _GUID* PassGuid(_GUID* _Arg)
    {
        return _Arg;
    }

    internal static unsafe std.GuidAllocator* PassGuidAllocator(std.GuidAllocator* _Arg)
    {
        return _Arg;
    }

    internal static unsafe _GUID** PassGuidPointer(_GUID** _Arg)
    {
        return _Arg;
    }

    internal static unsafe std.GuidAllocator* MoveGuidAllocator(std.GuidAllocator* _Arg)
    {
        return _Arg;
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat* ForwardVideoFormatValue(DirectShowAPI.DirectShowVideoFormat* _Arg)
    {
        return _Arg;
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat* UnfancyVideoFormatValue(DirectShowAPI.DirectShowVideoFormat* _Ptr)
    {
        return _Ptr;
    }

    internal static unsafe _GUID* AllocateGuidsFor(std.GuidAllocator* _Al, ulong* _Count)
    {
        ulong count = (ulong)(*(long*)_Count);
        return AllocateGuids(_Al, count);
    }

    internal static unsafe void ReleaseGuidProxy(std.GuidProxy* s)
    {
    }

    internal static unsafe void OrphanVideoFormatPointerRange(std.VideoFormatPointerVector* s, DirectShowAPI.DirectShowVideoFormat** A_0, DirectShowAPI.DirectShowVideoFormat** A_1)
    {
    }

    /// <summary>
    /// 2305843009213693951 is ulong.MaxValue / 8 rounded down, matching 8 bytes per pointer.
    /// </summary>
    internal static unsafe ulong VideoFormatPointerMaxSize(std.VideoFormatPointerVector* s)
    {
        return 2305843009213693951L;
    }

    internal static unsafe void OrphanGuidRange(std.GuidVector* s, _GUID* A_0, _GUID* A_1)
    {
    }

    /// <summary>
    /// Rejects overflowing counts and multiplies by 16. The 4096-byte boundary is inclusive, so 256
    /// GUIDs (4096 bytes) go to AllocateLarge while 255 GUIDs (4080 bytes) go to AllocateMemory.
    /// </summary>
    internal static unsafe _GUID* AllocateGuids(std.GuidAllocator* s, ulong _Count)
    {
        if (_Count > 1152921504606846975L)
        {
            ThrowBadArrayNewLength();
        }
        ulong num = _Count * 16;
        void* result;
        if (num == 0)
        {
            result = null;
        }
        else if (num >= 4096)
        {
            result = AllocateLarge(num);
        }
        else
        {
            result = AllocateMemory(num);
        }
        return (_GUID*)result;
    }

    internal static unsafe std.VideoFormatPointerAllocator* GetVideoFormatPointerAllocatorConst(std.VideoFormatPointerVector* s)
    {
        return (std.VideoFormatPointerAllocator*)s;
    }

    internal static unsafe ulong VideoFormatPointerAllocatorMaxSize(std.VideoFormatPointerAllocator* A_0)
    {
        return 2305843009213693951L;
    }

    internal static unsafe std.VideoFormatPointerAllocator* GetVideoFormatPointerAllocatorFromPairConst(std.VideoFormatPointerVectorPair* s)
    {
        return (std.VideoFormatPointerAllocator*)s;
    }

    internal static unsafe void ConstructVideoFormatPointer(DirectShowAPI.DirectShowVideoFormat** _Obj, DirectShowAPI.DirectShowVideoFormat** s)
    {
        *(long*)_Obj = *(long*)s;
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat** AllocateVideoFormatPointersFor(std.VideoFormatPointerAllocator* _Al, ulong* _Count)
    {
        ulong count = (ulong)(*(long*)_Count);
        return AllocateVideoFormatPointers(_Al, count);
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat** UnfancyVideoFormatPointer(DirectShowAPI.DirectShowVideoFormat** _Ptr)
    {
        return _Ptr;
    }

    internal static unsafe void ConstructVideoFormatPointerAt(std.VideoFormatPointerAllocator* __unnamed000, DirectShowAPI.DirectShowVideoFormat** _Ptr, DirectShowAPI.DirectShowVideoFormat** s)
    {
        *(long*)_Ptr = *(long*)s;
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat** UnwrapVideoFormatPointerIterator(DirectShowAPI.DirectShowVideoFormat*** _It)
    {
        return (DirectShowAPI.DirectShowVideoFormat**)(*(long*)_It);
    }

    internal static unsafe _GUID* UnfancyGuidValue(_GUID* _Ptr)
    {
        return _Ptr;
    }

    internal static unsafe _GUID* UnwrapGuidIterator(_GUID** _It)
    {
        return *_It;
    }

    internal static unsafe void ConstructVideoFormatFrom(std.VideoFormatAllocator* __unnamed000, DirectShowAPI.DirectShowVideoFormat* _Ptr, DirectShowAPI.DirectShowVideoFormat* s)
    {
        CopyConstructVideoFormat(_Ptr, s);
    }

    /// <summary>
    /// Same overflow check as AllocateGuids without allocating; for example, 4 GUIDs give 64 bytes.
    /// </summary>
    internal static ulong GuidByteCount(ulong _Count)
    {
        if (_Count > 1152921504606846975L)
        {
            ThrowBadArrayNewLength();
        }
        return _Count * 16;
    }

    internal static unsafe void ReleaseVideoFormatPointerProxy(std.VideoFormatPointerProxy* s)
    {
    }

    /// <summary>
    /// Rejects overflowing counts and multiplies by 8. For example, 512 pointers (4096 bytes) go to
    /// AllocateLarge and 511 pointers go to AllocateMemory.
    /// </summary>
    internal static unsafe DirectShowAPI.DirectShowVideoFormat** AllocateVideoFormatPointers(std.VideoFormatPointerAllocator* s, ulong _Count)
    {
        if (_Count > 2305843009213693951L)
        {
            ThrowBadArrayNewLength();
        }
        ulong num = _Count * 8;
        void* result;
        if (num == 0)
        {
            result = null;
        }
        else if (num >= 4096)
        {
            result = AllocateLarge(num);
        }
        else
        {
            result = AllocateMemory(num);
        }
        return (DirectShowAPI.DirectShowVideoFormat**)result;
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat** AddressOfVideoFormatPointer(DirectShowAPI.DirectShowVideoFormat** _Val)
    {
        return _Val;
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat** LoadVideoFormatPointer(DirectShowAPI.DirectShowVideoFormat*** _Val)
    {
        return (DirectShowAPI.DirectShowVideoFormat**)(*(long*)_Val);
    }

    internal static unsafe _GUID* AddressOfGuid(_GUID* _Val)
    {
        return _Val;
    }

    internal static unsafe _GUID* ForwardGuid(_GUID* _Arg)
    {
        return _Arg;
    }

    internal static unsafe _GUID* LoadGuid(_GUID** _Val)
    {
        return *_Val;
    }

    internal static ulong VideoFormatPointerByteCount(ulong _Count)
    {
        if (_Count > 2305843009213693951L)
        {
            ThrowBadArrayNewLength();
        }
        return _Count * 8;
    }

    /// <summary>
    /// Ignores the predicate object and orders the two formats by VideoFormatLess alone.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool CompareVideoFormats(std.Less* s, DirectShowAPI.DirectShowVideoFormat* _Left, DirectShowAPI.DirectShowVideoFormat* _Right)
    {
        return VideoFormatLess(_Left, _Right);
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat*** ForwardVideoFormatPointerPointer(DirectShowAPI.DirectShowVideoFormat*** _Arg)
    {
        return _Arg;
    }

    internal static unsafe void ConstructVideoFormatPointerCopy(std.VideoFormatPointerAllocator* __unnamed000, DirectShowAPI.DirectShowVideoFormat** _Ptr, DirectShowAPI.DirectShowVideoFormat** s)
    {
        *(long*)_Ptr = *(long*)s;
    }

    internal static unsafe _GUID** ForwardGuidPointer(_GUID** _Arg)
    {
        return _Arg;
    }

    internal static unsafe _GUID* MoveGuid(_GUID* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Puts three formats in order in place using VideoFormatLess, ignoring _Pred. The smaller of
    /// First and Mid moves to First, then Last is pulled below Mid if it is smaller, and First is
    /// rechecked. Afterwards none of the three is less than its predecessor.
    /// </summary>
    internal static unsafe void SortThreeVideoFormats(DirectShowAPI.DirectShowVideoFormat* _First, DirectShowAPI.DirectShowVideoFormat* _Mid, DirectShowAPI.DirectShowVideoFormat* _Last, std.Less _Pred)
    {
        if (VideoFormatLess(_Mid, _First))
        {
            SwapVideoFormats(_Mid, _First);
        }
        if (VideoFormatLess(_Last, _Mid))
        {
            SwapVideoFormats(_Last, _Mid);
            if (VideoFormatLess(_Mid, _First))
            {
                SwapVideoFormats(_Mid, _First);
            }
        }
    }

    internal static unsafe DirectShowAPI.DirectShowVideoFormat** PassVideoFormatPointerValue(DirectShowAPI.DirectShowVideoFormat** _Arg)
    {
        return _Arg;
    }

    internal static unsafe void* @new(ulong __unnamed000, void* _Where, v.__clr_placement_new_t __unnamed002)
    {
        return _Where;
    }

    internal static unsafe void* @new(ulong __unnamed000, void* _Where, j.__clr_placement_new_t __unnamed002)
    {
        return _Where;
    }

    internal static double AbsoluteValue(double _Xx) => Math.Abs(_Xx);

    /// <summary>
    /// Initializes COM on the calling thread before storing the camera pointer in the first field.
    /// InitializeCom's result is dropped, so construction goes on even if COM setup failed.
    /// </summary>
    internal static unsafe void InitUvcCamera(DirectShowAPI.UVCCamera* s, DirectShowAPI.AbstractDirectShowCamera* abstractDirectShowCamera)
    {
        InitializeCom();
        *(long*)s = (long)abstractDirectShowCamera;
    }

    /// <summary>
    /// Each InitCameraClosure overload stores the UVCCamera pointer in the closure's first eight
    /// bytes; the overloads differ only in closure type.
    /// </summary>
    internal static unsafe DirectShowAPI.ha.__l2.aea* InitCameraClosure(DirectShowAPI.ha.__l2.aea* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.hc.__l2.aef* InitCameraClosure(DirectShowAPI.hc.__l2.aef* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.hh.__l2.aek* InitCameraClosure(DirectShowAPI.hh.__l2.aek* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.hl.__l2.aep* InitCameraClosure(DirectShowAPI.hl.__l2.aep* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.hm.__l2.aeu* InitCameraClosure(DirectShowAPI.hm.__l2.aeu* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.hg.__l2.aez* InitCameraClosure(DirectShowAPI.hg.__l2.aez* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.hb.__l2.afe* InitCameraClosure(DirectShowAPI.hb.__l2.afe* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.ho.__l2.afh* InitCameraClosure(DirectShowAPI.ho.__l2.afh* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.dx.__l2.CallbackSupport* InitCameraClosure(DirectShowAPI.dx.__l2.CallbackSupport* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.gz.__l2.afp* InitCameraClosure(DirectShowAPI.gz.__l2.afp* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.hf.__l2.afs* InitCameraClosure(DirectShowAPI.hf.__l2.afs* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.hj.__l2.afx* InitCameraClosure(DirectShowAPI.hj.__l2.afx* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.hn.__l2.agc* InitCameraClosure(DirectShowAPI.hn.__l2.agc* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.hk.__l2.agh* InitCameraClosure(DirectShowAPI.hk.__l2.agh* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.hp.__l2.agm* InitCameraClosure(DirectShowAPI.hp.__l2.agm* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.hd.__l2.agr* InitCameraClosure(DirectShowAPI.hd.__l2.agr* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.dv.__l2.LevelSupport* InitCameraClosure(DirectShowAPI.dv.__l2.LevelSupport* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.hi.__l2.ahb* InitCameraClosure(DirectShowAPI.hi.__l2.ahb* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.he.__l2.ahi* InitCameraClosure(DirectShowAPI.he.__l2.ahi* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    internal static unsafe DirectShowAPI.dw.__l2.TimerSupport* InitCameraClosure(DirectShowAPI.dw.__l2.TimerSupport* s, DirectShowAPI.UVCCamera* _This)
    {
        *(long*)s = (long)_This;
        return s;
    }

    /// <summary>
    /// Maps an angle in degrees to one between -180 and 180 that points in the same half-turn. For
    /// example, 270 gives -90 and -270 gives 90; s is not used.
    /// </summary>
    internal static unsafe int NormalizeDegrees(DirectShowAPI.UVCCamera* s, int degree)
    {
        int num = 0;
        // A multiple of 360, including 0, skips the block and returns 0.
        if (degree - degree / 360 * 360 != 0)
        {
            bool flag;
            // Multiplying by pi/180 converts to radians. The sign of the sine picks the upper or
            // lower half-turn.
            if (Math.Sin((double)degree * 0.017453292519943295) > 0.0)
            {
                flag = true;
            }
            else
            {
                flag = false;
            }
            if (degree > 0)
            {
                if (flag)
                {
                    // 90 stays 90, and 450 gives 450 - 2 × 180 = 90.
                    num = degree - degree / 180 * 180;
                }
                else
                {
                    // 270 gives 270 - 180 - 180 = -90.
                    num = degree - degree / 180 * 180 - 180;
                }
            }
            else if (flag)
            {
                // For -270, integer division gives -270 / 180 = -1, so the result is (1 + 1) × 180
                // - 270 = 90.
                num = (1 - degree / 180) * 180 + degree;
            }
            else
            {
                // -90 stays -90, and -450 gives -450 + 360 = -90.
                num = degree - degree / 180 * 180;
            }
        }
        return num;
    }

    /// <summary>
    /// Treats the value as a power of two: -3 gives 0.5^3 = 0.125, 0 gives 1 and 4 gives 16. s is
    /// not used.
    /// </summary>
    internal static unsafe double ConvertDirectShowValue(DirectShowAPI.UVCCamera* s, int dsValue)
    {
        if (dsValue < 0)
        {
            return Math.Pow(0.5, (double)(-dsValue));
        }
        return Math.Pow(2.0, (double)dsValue);
    }

    internal static unsafe void AppendCameraDevice(std.CameraDeviceBuffer* s, DirectShowAPI.CameraDevice* _Val)
    {
        EmplaceCameraDevice(s, _Val);
    }

    /// <summary>
    /// Steps 4 bytes per int, so index 5 lands at start + 20. No bounds check is made.
    /// </summary>
    internal static unsafe int* IntAt(std.IntVector* s, ulong _Pos)
    {
        byte* obj = (byte*)((long)(_Pos * 4) + (*(long*)s));
        return (int*)obj;
    }

    internal static unsafe std.IntIterator* IntBegin(std.IntVector* s, std.IntIterator* t)
    {
        *(long*)t = *(long*)s;
        return t;
    }

    internal static unsafe void PushInt(std.IntVector* s, int* _Val)
    {
        EmplaceInt(s, _Val);
    }

    internal static unsafe void DestroyIntVector(std.IntVector* s)
    {
        TidyIntVector(s);
    }

    internal static unsafe void PushDouble(std.DoubleVector* s, double* _Val)
    {
        EmplaceDouble(s, _Val);
    }

    /// <summary>
    /// Steps 16 bytes per GUID, so index 2 lands at start + 32. No bounds check is made.
    /// </summary>
    internal static unsafe _GUID* GuidAt(std.GuidVector* s, ulong _Pos)
    {
        byte* obj = (byte*)((long)(_Pos * 16) + (*(long*)s));
        return (_GUID*)obj;
    }

    /// <summary>
    /// Steps 120 bytes per device, so index 1 lands at start + 120. No bounds check is made.
    /// </summary>
    internal static unsafe DirectShowAPI.DirectShowCameraDevice* DirectShowDeviceAt(std.CameraDeviceVector* s, ulong _Pos)
    {
        byte* obj = (byte*)((long)(_Pos * 120) + (*(long*)s));
        return (DirectShowAPI.DirectShowCameraDevice*)obj;
    }

    internal static unsafe void DestroyDirectShowDeviceVector(std.CameraDeviceVector* s)
    {
        TidyCameraDeviceVector(s);
    }

    internal static unsafe std.IntIterator* InitIntIterator(std.IntIterator* s, int* A_0, std._Container_base0* A_1)
    {
        *(long*)s = (long)A_0;
        return s;
    }

    internal static unsafe std.IntConstIterator* InitIntConstIterator(std.IntConstIterator* s, int* _Parg, std._Container_base0* _Pvector)
    {
        *(long*)s = (long)_Parg;
        return s;
    }

    internal static unsafe std.IntAllocator* GetIntAllocator(std.IntVector* s)
    {
        return (std.IntAllocator*)s;
    }

    internal static unsafe void OrphanIntRange(std.IntVector* s, int* A_0, int* A_1)
    {
    }

    internal static unsafe std.IntAllocator* GetIntAllocatorFromPair(std.IntVectorPair* s)
    {
        return (std.IntAllocator*)s;
    }

    /// <summary>
    /// Each InvokeCameraClosure overload passes the same pointer on, unchanged, under a paired
    /// closure type, here TunerSupport to ha.__l2.aea. Only the static type changes, and
    /// CallCameraClosure's result is returned.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.dp.__l2.TunerSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.ha.__l2.aea*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.cy.__l2.ControlSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.hc.__l2.aef*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.dd.__l2.PinSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.hh.__l2.aek*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.dn.__l2.RendererSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.hl.__l2.aep*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.dm.__l2.MixerSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.hm.__l2.aeu*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.dq.__l2.OverlaySupport* s)
    {
        return CallCameraClosure((DirectShowAPI.hg.__l2.aez*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.dj.__l2.SinkSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.hb.__l2.afe*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.cz.__l2.CaptureSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.ho.__l2.afh*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.da.__l2.DeviceSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.dx.__l2.CallbackSupport*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.de.__l2.StreamSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.gz.__l2.afp*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.db.__l2.FilterSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.hf.__l2.afs*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.dk.__l2.SourceSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.hj.__l2.afx*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.di.__l2.EventSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.hn.__l2.agc*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.dr.__l2.SessionSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.hk.__l2.agh*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.dl.__l2.CodecSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.hp.__l2.agm*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.ds.__l2.SettingsSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.hd.__l2.agr*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.dc.__l2.GraphSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.dv.__l2.LevelSupport*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.df.__l2.FormatSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.hi.__l2.ahb*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.dh.__l2.ClockSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.he.__l2.ahi*)s);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool InvokeCameraClosure(DirectShowAPI.dg.__l2.BufferSupport* s)
    {
        return CallCameraClosure((DirectShowAPI.dw.__l2.TimerSupport*)s);
    }

    /// <summary>
    /// Converts the int base to double and raises it with Math.Pow: 2 and 0.5 give about 1.414.
    /// </summary>
    internal static double PowerIntDouble(int _Left, double _Right)
    {
        return Math.Pow((double)_Left, _Right);
    }

    internal static unsafe DirectShowAPI.CameraDevice* PassCameraDevice(DirectShowAPI.CameraDevice* _Arg)
    {
        return _Arg;
    }

    internal static unsafe std.CameraDeviceBufferAllocator* PassCameraDeviceBufferAllocator(std.CameraDeviceBufferAllocator* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Stores the new pointer and returns the old one with plain reads and writes.
    /// </summary>
    internal static unsafe DirectShowAPI.CameraDevice* ExchangeCameraDevice(DirectShowAPI.CameraDevice** _Val, void** _New_val)
    {
        long result = *(long*)_Val;
        *(long*)_Val = *(long*)_New_val;
        return (DirectShowAPI.CameraDevice*)result;
    }

    internal static unsafe std.alk* ForwardIntState(std.alk* _Val)
    {
        return _Val;
    }

    /// <summary>
    /// Forwards to CopyIntRange and returns its result for the range [_First, _Last) copied to
    /// _Dest.
    /// </summary>
    internal static unsafe int* CopyInts(int* _First, int* _Last, int* _Dest)
    {
        return CopyIntRange(_First, _Last, _Dest);
    }

    internal static unsafe void DestroyIntRange(int* _First, int* _Last, std.IntAllocator* _Al)
    {
    }

    internal static unsafe double* PassDouble(double* _Arg)
    {
        return _Arg;
    }

    internal static unsafe std.DoubleAllocator* PassDoubleAllocator(std.DoubleAllocator* _Arg)
    {
        return _Arg;
    }

    internal static unsafe double* ExchangeDouble(double** _Val, void** _New_val)
    {
        long result = *(long*)_Val;
        *(long*)_Val = *(long*)_New_val;
        return (double*)result;
    }

    internal static unsafe std.GuidVector* ForwardGuidVector(std.GuidVector* _Val)
    {
        return _Val;
    }

    internal static unsafe void PropagateGuidAllocator(std.GuidAllocator* _Left, std.GuidAllocator* _Right)
    {
    }

    internal static unsafe std.CameraDeviceAllocator* PassCameraDeviceAllocator(std.CameraDeviceAllocator* _Arg)
    {
        return _Arg;
    }

    internal static unsafe DirectShowAPI.DirectShowCameraDevice* ExchangeDirectShowDevice(DirectShowAPI.DirectShowCameraDevice** _Val, void** _New_val)
    {
        long result = *(long*)_Val;
        *(long*)_Val = *(long*)_New_val;
        return (DirectShowAPI.DirectShowCameraDevice*)result;
    }

    internal static unsafe std.NativeBlock64A* PassNativeBlock(std.NativeBlock64A* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Copies the captured camera pointer from A_0 into s; each AssignCameraClosure overload below
    /// does the same for its closure type.
    /// </summary>
    [SpecialName]
    internal static unsafe DirectShowAPI.ha.__l2.aea* AssignCameraClosure(DirectShowAPI.ha.__l2.aea* s, DirectShowAPI.ha.__l2.aea* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.hc.__l2.aef* AssignCameraClosure(DirectShowAPI.hc.__l2.aef* s, DirectShowAPI.hc.__l2.aef* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.hh.__l2.aek* AssignCameraClosure(DirectShowAPI.hh.__l2.aek* s, DirectShowAPI.hh.__l2.aek* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.hl.__l2.aep* AssignCameraClosure(DirectShowAPI.hl.__l2.aep* s, DirectShowAPI.hl.__l2.aep* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.hm.__l2.aeu* AssignCameraClosure(DirectShowAPI.hm.__l2.aeu* s, DirectShowAPI.hm.__l2.aeu* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.hg.__l2.aez* AssignCameraClosure(DirectShowAPI.hg.__l2.aez* s, DirectShowAPI.hg.__l2.aez* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.hb.__l2.afe* AssignCameraClosure(DirectShowAPI.hb.__l2.afe* s, DirectShowAPI.hb.__l2.afe* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.ho.__l2.afh* AssignCameraClosure(DirectShowAPI.ho.__l2.afh* s, DirectShowAPI.ho.__l2.afh* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.dx.__l2.CallbackSupport* AssignCameraClosure(DirectShowAPI.dx.__l2.CallbackSupport* s, DirectShowAPI.dx.__l2.CallbackSupport* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.gz.__l2.afp* AssignCameraClosure(DirectShowAPI.gz.__l2.afp* s, DirectShowAPI.gz.__l2.afp* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.hf.__l2.afs* AssignCameraClosure(DirectShowAPI.hf.__l2.afs* s, DirectShowAPI.hf.__l2.afs* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.hj.__l2.afx* AssignCameraClosure(DirectShowAPI.hj.__l2.afx* s, DirectShowAPI.hj.__l2.afx* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.hn.__l2.agc* AssignCameraClosure(DirectShowAPI.hn.__l2.agc* s, DirectShowAPI.hn.__l2.agc* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.hk.__l2.agh* AssignCameraClosure(DirectShowAPI.hk.__l2.agh* s, DirectShowAPI.hk.__l2.agh* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.hp.__l2.agm* AssignCameraClosure(DirectShowAPI.hp.__l2.agm* s, DirectShowAPI.hp.__l2.agm* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.hd.__l2.agr* AssignCameraClosure(DirectShowAPI.hd.__l2.agr* s, DirectShowAPI.hd.__l2.agr* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.dv.__l2.LevelSupport* AssignCameraClosure(DirectShowAPI.dv.__l2.LevelSupport* s, DirectShowAPI.dv.__l2.LevelSupport* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.hi.__l2.ahb* AssignCameraClosure(DirectShowAPI.hi.__l2.ahb* s, DirectShowAPI.hi.__l2.ahb* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.he.__l2.ahi* AssignCameraClosure(DirectShowAPI.he.__l2.ahi* s, DirectShowAPI.he.__l2.ahi* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe DirectShowAPI.dw.__l2.TimerSupport* AssignCameraClosure(DirectShowAPI.dw.__l2.TimerSupport* s, DirectShowAPI.dw.__l2.TimerSupport* A_0)
    {
        *(long*)s = *(long*)A_0;
        return s;
    }

    [SpecialName]
    internal static unsafe std.CameraDeviceBufferAllocator* AssignCameraDeviceBufferAllocator(std.CameraDeviceBufferAllocator* s, std.CameraDeviceBufferAllocator* A_0)
    {
        return s;
    }

    [SpecialName]
    internal static unsafe std.DoubleAllocator* AssignDoubleAllocator(std.DoubleAllocator* s, std.DoubleAllocator* A_0)
    {
        return s;
    }

    [SpecialName]
    internal static unsafe std.CameraDeviceAllocator* AssignCameraDeviceAllocator(std.CameraDeviceAllocator* s, std.CameraDeviceAllocator* A_0)
    {
        return s;
    }

    internal static unsafe std.CameraDeviceBufferAllocator* InitCameraDeviceBufferAllocator(std.CameraDeviceBufferAllocator* s)
    {
        return s;
    }

    internal static unsafe std.IntAllocator* InitIntAllocator(std.IntAllocator* s)
    {
        return s;
    }

    internal static unsafe std.DoubleAllocator* InitDoubleAllocator(std.DoubleAllocator* s)
    {
        return s;
    }

    internal static unsafe int* ForwardInt(int* _Arg)
    {
        return _Arg;
    }

    internal static unsafe int* UnwrapIntIterator(std.IntIterator* _It)
    {
        return (int*)(*(long*)_It);
    }

    internal static unsafe int* UnwrapIntIteratorConst(std.IntIterator* _It)
    {
        return (int*)(*(long*)_It);
    }

    internal static unsafe DirectShowAPI.CameraDevice* ForwardCameraDevice(DirectShowAPI.CameraDevice* _Arg)
    {
        return _Arg;
    }

    internal static unsafe std.CameraDeviceBufferAllocator* ForwardCameraDeviceBufferAllocator(std.CameraDeviceBufferAllocator* _Arg)
    {
        return _Arg;
    }

    internal static unsafe DirectShowAPI.CameraDevice** ForwardCameraDevicePointer(DirectShowAPI.CameraDevice** _Arg)
    {
        return _Arg;
    }

    internal static unsafe int* LoadIntPointer(int** _Val)
    {
        return *_Val;
    }

    internal static unsafe int* MoveInt(int* _Arg)
    {
        return _Arg;
    }

    internal static unsafe int* AddressOfInt(int* _Arg)
    {
        return _Arg;
    }

    internal static unsafe double* ForwardDouble(double* _Arg)
    {
        return _Arg;
    }

    internal static unsafe std.DoubleAllocator* ForwardDoubleAllocator(std.DoubleAllocator* _Arg)
    {
        return _Arg;
    }

    internal static unsafe double** ForwardDoublePointer(double** _Arg)
    {
        return _Arg;
    }

    internal static unsafe std.CameraDeviceAllocator* ForwardCameraDeviceAllocator(std.CameraDeviceAllocator* _Arg)
    {
        return _Arg;
    }

    internal static unsafe DirectShowAPI.DirectShowCameraDevice** ForwardDirectShowDevicePointer(DirectShowAPI.DirectShowCameraDevice** _Arg)
    {
        return _Arg;
    }

    internal static unsafe void OrphanCameraDeviceRange(std.CameraDeviceBuffer* s, DirectShowAPI.CameraDevice* A_0, DirectShowAPI.CameraDevice* A_1)
    {
    }

    /// <summary>
    /// 128102389400760775 is ulong.MaxValue / 144 rounded down, matching 144 bytes per
    /// CameraDevice.
    /// </summary>
    internal static unsafe ulong CameraDeviceBufferMaxSize(std.CameraDeviceBuffer* s)
    {
        return 128102389400760775L;
    }

    internal static unsafe int* GetIntIteratorPointer(std.IntIterator* s)
    {
        return (int*)(*(long*)s);
    }

    /// <summary>
    /// 4611686018427387903 is ulong.MaxValue / 4 rounded down, matching 4 bytes per int.
    /// </summary>
    internal static unsafe ulong IntMaxSize(std.IntVector* s)
    {
        return 4611686018427387903L;
    }

    internal static unsafe void OrphanDoubleRange(std.DoubleVector* s, double* A_0, double* A_1)
    {
    }

    /// <summary>
    /// 2305843009213693951 is ulong.MaxValue / 8 rounded down, matching 8 bytes per double.
    /// </summary>
    internal static unsafe ulong DoubleMaxSize(std.DoubleVector* s)
    {
        return 2305843009213693951L;
    }

    internal static unsafe std.CameraDeviceBufferAllocator* GetCameraDeviceBufferAllocatorConst(std.CameraDeviceBuffer* s)
    {
        return (std.CameraDeviceBufferAllocator*)s;
    }

    internal static unsafe ulong CameraDeviceBufferAllocatorMaxSize(std.CameraDeviceBufferAllocator* A_0)
    {
        return 128102389400760775L;
    }

    internal static unsafe std.IntAllocator* GetIntAllocatorConst(std.IntVector* s)
    {
        return (std.IntAllocator*)s;
    }

    internal static unsafe ulong IntAllocatorMaxSize(std.IntAllocator* A_0)
    {
        return 4611686018427387903L;
    }

    internal static unsafe std.DoubleAllocator* GetDoubleAllocatorConst(std.DoubleVector* s)
    {
        return (std.DoubleAllocator*)s;
    }

    internal static unsafe ulong DoubleAllocatorMaxSize(std.DoubleAllocator* A_0)
    {
        return 2305843009213693951L;
    }

    internal static unsafe std.CameraDeviceBufferAllocator* GetCameraDeviceBufferAllocatorFromPairConst(std.CameraDeviceBufferPair* s)
    {
        return (std.CameraDeviceBufferAllocator*)s;
    }

    internal static unsafe std.IntAllocator* GetIntAllocatorFromPairConst(std.IntVectorPair* s)
    {
        return (std.IntAllocator*)s;
    }

    internal static unsafe std.DoubleAllocator* GetDoubleAllocatorFromPairConst(std.DoubleVectorPair* s)
    {
        return (std.DoubleAllocator*)s;
    }

    internal static unsafe void VerifyIntRange(std.IntIterator* _First, std.IntIterator* _Last)
    {
    }

    /// <summary>
    /// Compares the pointed-to ints by value; the EqualTo object is not read.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IntsEqualTo(std.EqualTo* s, int* _Left, int* _Right)
    {
        int num = *_Right;
        bool result;
        if (*_Left == num)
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
    /// Moves the iterator to the raw position held in _UIt.
    /// </summary>
    internal static unsafe void SeekIntIterator(std.IntIterator* _It, int** _UIt)
    {
        *(long*)_It = *(long*)_UIt;
    }

    internal static unsafe void SeekIntIteratorConst(std.IntIterator* _It, int** _UIt)
    {
        *(long*)_It = *(long*)_UIt;
    }

    /// <summary>
    /// Builds a copy of s at _Ptr through CopyConstructCameraDevice; the allocator argument is not
    /// used.
    /// </summary>
    internal static unsafe void ConstructCameraDevice(std.CameraDeviceBufferAllocator* __unnamed000, DirectShowAPI.CameraDevice* _Ptr, DirectShowAPI.CameraDevice* s)
    {
        CopyConstructCameraDevice(_Ptr, s);
    }

    internal static unsafe DirectShowAPI.CameraDevice* AllocateCameraDevicesFor(std.CameraDeviceBufferAllocator* _Al, ulong* _Count)
    {
        ulong count = (ulong)(*(long*)_Count);
        return AllocateCameraDevices(_Al, count);
    }

    internal static unsafe DirectShowAPI.CameraDevice* UnwrapCameraDeviceIterator(DirectShowAPI.CameraDevice** _It)
    {
        return *_It;
    }

    internal static unsafe DirectShowAPI.CameraDevice* UnwrapCameraDeviceIteratorConst(DirectShowAPI.CameraDevice** _It)
    {
        return *_It;
    }

    internal static unsafe int** ForwardIntPointer(int** _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Copies the int into already allocated storage.
    /// </summary>
    internal static unsafe void ConstructInt(int* _Obj, int* s)
    {
        *_Obj = *s;
    }

    internal static unsafe int* AllocateIntsFor(std.IntAllocator* _Al, ulong* _Count)
    {
        ulong count = (ulong)(*(long*)_Count);
        return AllocateInts(_Al, count);
    }

    internal static unsafe int* UnfancyInt(int* _Ptr)
    {
        return _Ptr;
    }

    internal static unsafe void ConstructIntAt(std.IntAllocator* __unnamed000, int* _Ptr, int* s)
    {
        *_Ptr = *s;
    }

    internal static unsafe int* UnwrapIntPointerIterator(int** _It)
    {
        return *_It;
    }

    internal static unsafe void ConstructDouble(double* _Obj, double* s)
    {
        *_Obj = *s;
    }

    internal static unsafe double* AllocateDoublesFor(std.DoubleAllocator* _Al, ulong* _Count)
    {
        ulong count = (ulong)(*(long*)_Count);
        return AllocateDoubles(_Al, count);
    }

    internal static unsafe double* UnfancyDouble(double* _Ptr)
    {
        return _Ptr;
    }

    internal static unsafe void ConstructDoubleAt(std.DoubleAllocator* __unnamed000, double* _Ptr, double* s)
    {
        *_Ptr = *s;
    }

    internal static unsafe double* UnwrapDoubleIterator(double** _It)
    {
        return *_It;
    }

    internal static unsafe int* UnfancyIntValue(int* _Ptr)
    {
        return _Ptr;
    }

    /// <summary>
    /// Empty, unlike the resolution, video format and GUID guards: an int vector guard runs no
    /// cleanup. ReleaseDoubleGuard is the same for doubles.
    /// </summary>
    internal static unsafe void ReleaseIntGuard(std.IntGuard* s)
    {
    }

    internal static unsafe void ReleaseDoubleGuard(std.DoubleGuard* s)
    {
    }

    /// <summary>
    /// Rejects overflowing counts and multiplies by 144. For example, 28 devices (4032 bytes) go to
    /// AllocateMemory and 29 devices (4176 bytes) go to AllocateLarge.
    /// </summary>
    internal static unsafe DirectShowAPI.CameraDevice* AllocateCameraDevices(std.CameraDeviceBufferAllocator* s, ulong _Count)
    {
        if (_Count > 128102389400760775L)
        {
            ThrowBadArrayNewLength();
        }
        ulong num = _Count * 144;
        void* result;
        if (num == 0)
        {
            result = null;
        }
        else if (num >= 4096)
        {
            result = AllocateLarge(num);
        }
        else
        {
            result = AllocateMemory(num);
        }
        return (DirectShowAPI.CameraDevice*)result;
    }

    internal static unsafe void SetIntIterator(std.IntConstIterator* s, int* _It)
    {
        *(long*)s = (long)_It;
    }

    /// <summary>
    /// Rejects overflowing counts and multiplies by 4. For example, 1023 ints (4092 bytes) go to
    /// AllocateMemory and 1024 ints (4096 bytes) go to AllocateLarge.
    /// </summary>
    internal static unsafe int* AllocateInts(std.IntAllocator* s, ulong _Count)
    {
        if (_Count > 4611686018427387903L)
        {
            ThrowBadArrayNewLength();
        }
        ulong num = _Count * 4;
        void* result;
        if (num == 0)
        {
            result = null;
        }
        else if (num >= 4096)
        {
            result = AllocateLarge(num);
        }
        else
        {
            result = AllocateMemory(num);
        }
        return (int*)result;
    }

    /// <summary>
    /// Rejects overflowing counts and multiplies by 8. For example, 511 doubles go to
    /// AllocateMemory and 512 doubles (4096 bytes) go to AllocateLarge.
    /// </summary>
    internal static unsafe double* AllocateDoubles(std.DoubleAllocator* s, ulong _Count)
    {
        if (_Count > 2305843009213693951L)
        {
            ThrowBadArrayNewLength();
        }
        ulong num = _Count * 8;
        void* result;
        if (num == 0)
        {
            result = null;
        }
        else if (num >= 4096)
        {
            result = AllocateLarge(num);
        }
        else
        {
            result = AllocateMemory(num);
        }
        return (double*)result;
    }

    internal static unsafe int** PassIntPointer(int** _Arg)
    {
        return _Arg;
    }

    internal static unsafe int** MoveIntPointer(int** _Arg)
    {
        return _Arg;
    }

    internal static unsafe DirectShowAPI.CameraDevice** PassCameraDevicePointer(DirectShowAPI.CameraDevice** _Arg)
    {
        return _Arg;
    }

    internal static unsafe int* AddressOfIntValue(int* _Val)
    {
        return _Val;
    }

    internal static unsafe double* AddressOfDouble(double* _Val)
    {
        return _Val;
    }

    internal static unsafe double* LoadDoublePointer(double** _Val)
    {
        return *_Val;
    }

    /// <summary>
    /// Same overflow check as AllocateCameraDevices without allocating; for example, 2 devices give
    /// 288 bytes.
    /// </summary>
    internal static ulong CameraDeviceByteCount(ulong _Count)
    {
        if (_Count > 128102389400760775L)
        {
            ThrowBadArrayNewLength();
        }
        return _Count * 144;
    }

    internal static unsafe int* PassIntValue(int* _Ptr)
    {
        return _Ptr;
    }

    /// <summary>
    /// Same overflow check as AllocateInts without allocating; for example, 10 ints give 40 bytes.
    /// </summary>
    internal static ulong IntByteCount(ulong _Count)
    {
        if (_Count > 4611686018427387903L)
        {
            ThrowBadArrayNewLength();
        }
        return _Count * 4;
    }

    /// <summary>
    /// Strict less-than on the pointed-to ints, so equal values give false.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IntLess(std.Less* s, int* _Left, int* _Right)
    {
        int num = *_Right;
        bool result;
        if (*_Left < num)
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
    /// Forwards to MoveIntRange for [_First, _Last) into _Dest and returns its result.
    /// </summary>
    internal static unsafe int* MoveInts(int* _First, int* _Last, int* _Dest)
    {
        return MoveIntRange(_First, _Last, _Dest);
    }

    /// <summary>
    /// Swaps the two ints through a temporary; if both pointers are the same, the value is
    /// unchanged.
    /// </summary>
    internal static unsafe void SwapInts(int* _Left, int* _Right)
    {
        int num2 = *_Left;
        *_Left = *_Right;
        *_Right = num2;
    }

    internal static unsafe DirectShowAPI.CameraDevice* MoveCameraDevice(DirectShowAPI.CameraDevice* _Arg)
    {
        return _Arg;
    }

    internal static unsafe void ConstructCameraDeviceAt(std.CameraDeviceBufferAllocator* __unnamed000, DirectShowAPI.CameraDevice* _Ptr, DirectShowAPI.CameraDevice* s)
    {
        CopyConstructCameraDevice(_Ptr, s);
    }

    internal static unsafe void ConstructIntCopy(std.IntAllocator* __unnamed000, int* _Ptr, int* s)
    {
        *_Ptr = *s;
    }

    internal static unsafe double** PassDoublePointer(double** _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Puts three ints in order in place, ignoring _Pred. Tracing (3, 1, 2): First and Mid swap to
    /// (1, 3, 2), then Last and Mid swap to (1, 2, 3), and the final check 2 &lt; 1 fails.
    /// </summary>
    internal static unsafe void SortThreeInts(int* _First, int* _Mid, int* _Last, std.Less _Pred)
    {
        int num = *_Mid;
        int num2 = *_First;
        // Puts the smaller of First and Mid at First.
        if (num < num2)
        {
            *_Mid = num2;
            *_First = num;
        }
        int num3 = *_Last;
        // If Last is below Mid, the two swap and the new Mid is compared with First.
        if (num3 < *_Mid)
        {
            int num4 = num3;
            *_Last = *_Mid;
            *_Mid = num4;
            int num5 = *_First;
            if (num4 < num5)
            {
                *_Mid = num5;
                *_First = num4;
            }
        }
    }

    internal static unsafe void* @new(ulong __unnamed000, void* _Where, r.__clr_placement_new_t __unnamed002)
    {
        return _Where;
    }

    /// <summary>
    /// Widens the int count to ulong and calls the ulong overload with the same element size and
    /// destructor.
    /// </summary>
    [SecurityCritical]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    internal static unsafe void __ehvec_dtor(void* ptr, ulong size, int count, delegate*<void*, void> destructor)
    {
        __ehvec_dtor(ptr, size, (ulong)count, destructor);
    }

    /// <summary>
    /// Raised when cleanup after a failed load fails as well. It carries both the load failure and
    /// the cleanup failure, and nestedException is null when the cleanup threw something other than
    /// an Exception.
    /// </summary>
    internal static void ThrowNestedException(Exception innerException, Exception nestedException)
    {
        throw new ModuleLoadExceptionHandlerException("A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n", innerException, nestedException);
    }

    /// <summary>
    /// Raises ModuleLoadException with the given text and no inner exception.
    /// </summary>
    internal static void ThrowModuleLoadException(string errorMessage)
    {
        throw new ModuleLoadException(errorMessage);
    }

    internal static void ThrowModuleLoadExceptionWithInner(string errorMessage, Exception innerException)
    {
        throw new ModuleLoadException(errorMessage, innerException);
    }

    /// <summary>
    /// OnDomainUnload reaches the uninitializer's event through this method.
    /// </summary>
    internal static void RegisterUnloadHandler(EventHandler handler)
    {
        ModuleUninitializer._ModuleUninitializer.AddHandler(handler);
    }

    /// <summary>
    /// Loader notification reasons 0 and 1 give false, and every other reason gives true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool __scrt_is_safe_for_managed_code()
    {
        uint num = __scrt_native_dllmain_reason;
        switch (num)
        {
            case 0:
            case 1:
                return false;
            default:
                return true;
        }
    }

    /// <summary>
    /// Ignores the cookie, keeps a boxed int alive through GC.KeepAlive and returns 0.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe int KeepAliveCookie(void* cookie)
    {
        GC.KeepAlive(int.MaxValue);
        return 0;
    }

    /// <summary>
    /// Startup is needed when the per-process part exists but is not yet initialized. It is also
    /// needed when the native part exists, is not initialized, and its startup state is still
    /// uninitialized.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    [SecuritySafeCritical]
    internal static bool ShouldRunStartup()
    {
        int result;
        if ((HasPerProcess() && !InitializedPerProcess) || (HasNative() && !InitializedNative && __scrt_current_native_startup_state == __scrt_native_startup_state.uninitialized))
        {
            result = 1;
        }
        else
        {
            result = 0;
        }
        return (byte)result != 0;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsModuleLoaded()
    {
        return isStartupComplete;
    }

    /// <summary>
    /// The Reset* methods below each return one bookkeeping field to its start value: zero, false
    /// or Progress.NotStarted.
    /// </summary>
    internal static void ResetRegisteredHandlers()
    {
        registeredHandlers = 0;
    }

    internal static void ResetUnloadGuard()
    {
        unloadGuard = 0;
    }

    internal static void ResetStartupComplete()
    {
        isStartupComplete = false;
    }

    internal static void ResetInitProgress()
    {
        initProgress = Progress.NotStarted;
    }

    internal static void ResetUnloadProgress()
    {
        unloadProgress = Progress.NotStarted;
    }

    internal static void ResetLoadProgress()
    {
        loadProgress = Progress.NotStarted;
    }

    internal static void ResetExitProgress()
    {
        exitProgress = Progress.NotStarted;
    }

    /// <summary>
    /// Stores the failure text before InitializeDefaultDomain runs, so a throw at this stage is
    /// reported with this message by LoadModuleInDomain's handler.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe void SetDefaultAppDomainFailure(LanguageSupport* s)
    {
        SetGcHandleTarget((gcroot*)s, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
        InitializeDefaultDomain();
    }

    /// <summary>
    /// Stores the failure text for this stage first, then registers OnDomainUnload.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe void RegisterUnloadEvents(LanguageSupport* s)
    {
        SetGcHandleTarget((gcroot*)s, "The C++ module failed to load during registration for the unload events.\n");
        RegisterUnloadHandler(OnDomainUnload);
    }

    [SecurityCritical]
    internal static void RunAppExitCallback()
    {
        _app_exit_callback();
    }

    /// <summary>
    /// Runs exit callbacks and clears the per-process flag. C runtime exit and the reset of the
    /// native startup state happen only when native startup was done from the type initializer.
    /// Returns 0 and ignores the cookie.
    /// </summary>
    [SecurityCritical]
    internal static unsafe int RunNativeExit(void* cookie)
    {
        _exit_callback();
        InitializedPerProcess = false;
        if (InitializedNativeFromCctor)
        {
            _cexit();
            __scrt_current_native_startup_state = __scrt_native_startup_state.uninitialized;
            InitializedNativeFromCctor = false;
        }
        InitializedNative = false;
        return 0;
    }

    /// <summary>
    /// Tears down this domain's part of the module at most once.
    /// </summary>
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [PrePrepareMethod]
    [SecurityCritical]
    internal static void OnDomainUnload(object A_0, EventArgs A_1)
    {
        // Requires a nonzero registeredHandlers. The exchange lets only the first caller through,
        // even if several unload events arrive.
        if (registeredHandlers != 0 && Interlocked.Exchange(ref unloadGuard, 1) == 0)
        {
            // The count is decremented before the exit callbacks run; its result decides
            // afterwards whether the default domain is uninitialized.
            bool lastReference = Interlocked.Decrement(ref AllDomainsCount) == 0;
            RunAppExitCallback();
            if (lastReference)
            {
                UninitializeDefaultDomain();
            }
        }
    }

    /// <summary>
    /// Undoes LoadModuleInDomain's domain count after a failure. If this cleanup throws, both the
    /// original and the cleanup exceptions are wrapped in ModuleLoadExceptionHandlerException.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    internal static unsafe void ReleaseOnLoadFailure(LanguageSupport* s, Exception innerException)
    {
        try
        {
            bool lastReference = Interlocked.Decrement(ref AllDomainsCount) == 0;
            RunAppExitCallback();
            if (lastReference)
            {
                UninitializeDefaultDomain();
            }
        }
        catch (Exception ex)
        {
            ThrowNestedException(innerException, ex);
        }
        catch
        {
            ThrowNestedException(innerException, null);
        }
    }

    /// <summary>
    /// Allocates a GC handle into the slot at s and returns s; ReleaseGcHandle is its counterpart.
    /// </summary>
    [SecurityCritical]
    internal static unsafe LanguageSupport* CreateGcHandle(LanguageSupport* s)
    {
        AllocateGcHandle((gcroot*)s);
        return s;
    }

    [SecurityCritical]
    internal static unsafe void ReleaseGcHandle(LanguageSupport* s)
    {
        FreeGcHandle((gcroot*)s);
    }

    /// <summary>
    /// Counts this domain, then initializes language support. On any failure, the count is undone
    /// and a ModuleLoadException carrying the message last stored in the GC handle is thrown.
    /// </summary>
    [SecurityCritical]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [DebuggerStepThrough]
    internal static unsafe void LoadModuleInDomain(LanguageSupport* s)
    {
        bool flag = false;
        // The constrained region ensures the finally block below runs without being interrupted.
        RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            SetGcHandleTarget((gcroot*)s, "The C++ module failed to load.\n");
            RuntimeHelpers.PrepareConstrainedRegions();
            // An empty try whose work sits in finally keeps the increment and the flag together.
            // An asynchronous abort cannot fall between them, so the handlers undo the count
            // exactly when it was taken.
            try
            {
            }
            finally
            {
                Interlocked.Increment(ref AllDomainsCount);
                flag = true;
            }
            // Failures from here on are caught below, with the flag already set.
            InitializeLanguageSupport(s);
        }
        catch (Exception ex)
        {
            // Releases the domain count only if it was taken.
            if (flag)
            {
                ReleaseOnLoadFailure(s, ex);
            }
            // The stored message names the stage that failed, because each stage overwrites it
            // before running.
            ThrowModuleLoadExceptionWithInner(GetGcHandleTarget((gcroot*)s), ex);
        }
        catch
        {
            if (flag)
            {
                ReleaseOnLoadFailure(s, null);
            }
            ThrowModuleLoadExceptionWithInner(GetGcHandleTarget((gcroot*)s), null);
        }
    }

    /// <summary>
    /// Reads the handle from the slot and casts its target to string. A non-string target throws
    /// InvalidCastException, and a zero slot fails in the GCHandle conversion.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe string GetGcHandleTarget(gcroot* s)
    {
        IntPtr pointer = new IntPtr((void*)(*(long*)s));
        GCHandle handle = (GCHandle)pointer;
        return (string)handle.Target;
    }

    /// <summary>
    /// Replaces the handle's target with t. The handle itself stays the same, so later reads see
    /// the newest text.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe gcroot* SetGcHandleTarget(gcroot* s, string t)
    {
        IntPtr pointer = new IntPtr((void*)(*(long*)s));
        GCHandle handle = (GCHandle)pointer;
        handle.Target = t;
        return s;
    }

    /// <summary>
    /// Frees the handle and zeroes the slot. Further Get or Set calls on this slot then fail in the
    /// GCHandle conversion.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe void FreeGcHandle(gcroot* s)
    {
        IntPtr pointer = new IntPtr((void*)(*(long*)s));
        GCHandle handle = (GCHandle)pointer;
        handle.Free();
        *(long*)s = 0;
    }

    /// <summary>
    /// Allocates a handle with a null target and stores its raw value in the slot's eight bytes.
    /// </summary>
    [SecuritySafeCritical]
    [DebuggerStepThrough]
    internal static unsafe gcroot* AllocateGcHandle(gcroot* s)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(null);
        *(long*)s = (long)pointer.ToPointer();
        return s;
    }

    /// <summary>
    /// Returns the stored handle value, not its target, boxed as a GCHandle; with no handle it
    /// returns null.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe ValueType GetDomainValue()
    {
        if (appDomainHandle != null)
        {
            IntPtr ptr = new IntPtr(appDomainHandle);
            return (ValueType)GCHandle.FromIntPtr(ptr);
        }
        return null;
    }

    /// <summary>
    /// Clears the raw handle field before storing through StoreDomainValue.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe void SetDomainValue(object value)
    {
        appDomainHandle = null;
        StoreDomainValue(value);
    }

    /// <summary>
    /// Tests LoadDomainValue for null; a non-null result means a domain lock object exists.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool HasDomainValue()
    {
        int result;
        if (LoadDomainValue() == null)
        {
            result = 0;
        }
        else
        {
            result = 1;
        }
        return (byte)result != 0;
    }

    /// <summary>
    /// Creates the lock object on first use and restarts the count at 0 before incrementing; the
    /// first call therefore leaves the count at 1.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void IncrementDomainRef()
    {
        if (!HasDomainValue())
        {
            SetDomainValue(new object());
            domainRefCount = 0;
        }
        domainRefCount++;
    }

    /// <summary>
    /// The lock object is destroyed only when the count reaches exactly zero.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void DecrementDomainRef()
    {
        domainRefCount--;
        if (domainRefCount == 0)
        {
            DestroyDomainValue();
        }
    }

    /// <summary>
    /// Monitor.Enter on the domain object; with no object present, Monitor.Enter throws
    /// ArgumentNullException.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void EnterDomainLock()
    {
        Monitor.Enter(LoadDomainValue());
    }

    /// <summary>
    /// Releases the monitor taken by EnterDomainLock on the same domain object.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void ExitDomainLock()
    {
        Monitor.Exit(LoadDomainValue());
    }

    /// <summary>
    /// Enters the lock only when a domain object exists and reports whether it did.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool TryEnterDomainLock()
    {
        bool result = false;
        if (HasDomainValue())
        {
            EnterDomainLock();
            result = true;
        }
        return result;
    }

    /// <summary>
    /// Leaves the lock only when a domain object exists and reports whether it did.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static bool TryExitDomainLock()
    {
        bool result = false;
        if (HasDomainValue())
        {
            ExitDomainLock();
            result = true;
        }
        return result;
    }

    /// <summary>
    /// Takes a reference and reports whether a domain object now exists.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool AcquireDomainReference()
    {
        IncrementDomainRef();
        return HasDomainValue();
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void ReleaseDomainReference()
    {
        DecrementDomainRef();
    }

    /// <summary>
    /// Sets up an empty exit list for this module and returns 1, or returns 0 when no domain
    /// reference could be taken.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe int _initatexit_m()
    {
        int num = 0;
        if (AcquireDomainReference())
        {
            // 256 bytes hold 32 eight-byte function pointers.
            IntPtr intPtr = Marshal.AllocHGlobal(256);
            // Stored encoded, so it must go through DecodePointer before use.
            __onexitbegin_m = (delegate*<void>*)EncodePointer(intPtr.ToPointer());
            // Begin equal to end marks an empty list.
            __onexitend_m = __onexitbegin_m;
            __exit_list_size = 32uL;
            num = 1;
        }
        return num;
    }

    /// <summary>
    /// Same setup as _initatexit_m for the per-domain list, except that it returns 1 even when no
    /// domain reference was taken.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe int _initatexit_app_domain()
    {
        if (AcquireDomainReference())
        {
            IntPtr intPtr = Marshal.AllocHGlobal(256);
            __onexitbegin_app_domain = (delegate*<void>*)EncodePointer(intPtr.ToPointer());
            __onexitend_app_domain = __onexitbegin_app_domain;
            __exit_list_size_app_domain = 32uL;
        }
        return 1;
    }

    /// <summary>
    /// Handle of the module that defines ThisModule; ResolveMethodPointer resolves tokens against
    /// it.
    /// </summary>
    [DebuggerStepThrough]
    internal static ModuleHandle GetThisModuleHandle()
    {
        return typeof(ThisModule).Module.ModuleHandle;
    }

    /// <summary>
    /// Treats the pointer value as a metadata token of this module and returns the resolved
    /// method's native entry point.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe delegate*<void*> ResolveMethodPointer(delegate*<void*> methodToken)
    {
        ModuleHandle moduleHandle = GetThisModuleHandle();
        // The token is narrowed to int, so only its low 32 bits are used.
        RuntimeMethodHandle runtimeMethodHandle = moduleHandle.ResolveMethodHandle((int)(nint)methodToken);
        IntPtr functionPointer = runtimeMethodHandle.GetFunctionPointer();
        return (delegate*<void*>)functionPointer.ToPointer();
    }
}
