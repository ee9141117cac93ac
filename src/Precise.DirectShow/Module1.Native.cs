/*
 * Declares the native entry points of the module as extern static methods of the partial class
 * Module1, along with static fields that hold start-up and exit state. Each method is marked
 * MethodImplOptions.Unmanaged, so its body is native code and managed callers reach it through a
 * direct call with the signature kept as written. Nearly every argument is a raw pointer to one of
 * the opaque fixed-size structs in NativeTypes.cs. A caller must therefore pass memory of the
 * right size that stays valid for the whole call. Predicates that return bool are marshalled as a
 * single byte so that they match a C++ bool.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using CrtImplementationDetails;
using DirectShowAPI = Precise.DirectShowAPI;

internal partial class Module1
{
    /// <summary>
    /// Plain static flag shared by the whole application domain. It starts false, and it has
    /// neither volatile nor a lock here, so any use from several threads needs its own
    /// synchronisation.
    /// </summary>
    internal static bool IsComInitialized;

    internal static bool InitializedPerProcess;

    /// <summary>
    /// Signed 32-bit count that starts at 0. Keeping it exact under concurrent changes would take
    /// Interlocked.Increment and Interlocked.Decrement rather than ++ and --.
    /// </summary>
    internal static int AllDomainsCount;

    /// <summary>
    /// Separate from InitializedNative below. Both start false and nothing in this class ties one
    /// to the other, so testing one flag tells nothing about the other.
    /// </summary>
    internal static bool InitializedNativeFromCctor;

    internal static bool InitializedNative;

    /// <summary>
    /// Points at an entry of type delegate*&lt;void&gt;, a pointer to a parameterless static method
    /// that uses the managed calling convention. Together with __onexitend_m it can bound a range
    /// of such entries, and both start null.
    /// </summary>
    internal static unsafe delegate*<void>* __onexitbegin_m;

    /// <summary>
    /// Unsigned 64-bit, so it cannot hold a negative size: in unchecked code, 0 minus 1 wraps to
    /// 18446744073709551615 instead of failing.
    /// </summary>
    internal static ulong __exit_list_size;

    internal static unsafe delegate*<void>* __onexitend_m;

    /// <summary>
    /// The enum declares only uninitialized = 0, and a static field starts at 0, so this field
    /// reads as uninitialized until something assigns it.
    /// </summary>
    internal static __scrt_native_startup_state __scrt_current_native_startup_state;

    internal static uint __scrt_native_dllmain_reason;

    /// <summary>
    /// MethodImplOptions.Unmanaged places the body in native code, PreserveSig keeps the signature
    /// exactly as declared, and SuppressUnmanagedCodeSecurity skips the code-access security stack
    /// walk on each call. Every extern in this class carries these same options.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void ThrowBadArrayNewLength();

    /// <summary>
    /// p0 must address a std.String, which NativeTypes.cs declares as an opaque 32-byte block.
    /// Taking &amp;local of that struct type in unsafe code is one way to get such a pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void TidyString(std.String* p0);

    /// <summary>
    /// Both parameters share the 32-byte std.String type, so type checking cannot catch swapped
    /// arguments. Keep p0 and p1 in the order the native definition uses.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ConstructStringFrom(std.String* p0, std.String* p1);

    /// <summary>
    /// The returned sbyte* has no length attached. Copying it into a managed string with new
    /// string(sbyte*) reads up to the first zero byte, and the native side decides how long the
    /// pointer stays valid.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe sbyte* StringValuePointer(std.StringValue* p0);

    /// <summary>
    /// The size is an unsigned 64-bit value, so a negative long cast into it becomes a huge
    /// request: unchecked((ulong)-1L) is 18446744073709551615.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void* AllocateLarge(ulong p0);

    /// <summary>
    /// p0 must address a full CameraDevice block, which NativeTypes.cs sizes at 144 bytes.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void CameraDeviceDestructor(DirectShowAPI.CameraDevice* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void TidyCameraDeviceBuffer(std.CameraDeviceBuffer* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void TidyResolutionVector(std.ResolutionVector* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void TidyDoubleVector(std.DoubleVector* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void CopyConstructCameraDevice(DirectShowAPI.CameraDevice* p0, DirectShowAPI.CameraDevice* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void TidyVideoFormatVector(std.VideoFormatVector* p0);

    /// <summary>
    /// The element is passed by address as a 24-byte ResolutionInfo, so it must stay valid at least
    /// until the call returns. The vector argument is a separate 24-byte ResolutionVector.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void EmplaceResolution(std.ResolutionVector* p0, DirectShowAPI.ResolutionInfo* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void ThrowResolutionVectorTooLong();

    /// <summary>
    /// The second argument is an unsigned 64-bit value, so the same negative-to-huge wrap shown for
    /// AllocateLarge applies here.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ReallocateResolutions(std.ResolutionVector* p0, ulong p1);

    /// <summary>
    /// CaptureThreadLambda comes from the gy.__l8 namespace rather than an __l2 namespace like the
    /// CallCameraClosure argument types. It therefore has its own entry point here and in
    /// StartThread.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void CallCaptureThreadLambda(DirectShowAPI.gy.__l8.CaptureThreadLambda* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void DirectShowDeviceDestructor(DirectShowAPI.DirectShowCameraDevice* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void fkm(std.xm* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void fkz(std.xm* p0, std.xm* p1);

    /// <summary>
    /// The vector type is CameraDeviceVector but the element is a 120-byte DirectShowCameraDevice.
    /// EmplaceCameraDevice further down instead pairs a CameraDeviceBuffer with a 144-byte
    /// CameraDevice. Passing one element type where the other is declared needs a cast and
    /// misstates the block size.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void EmplaceDirectShowDevice(std.CameraDeviceVector* p0, DirectShowAPI.DirectShowCameraDevice* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void EmplaceVideoFormat(std.VideoFormatVector* p0, DirectShowAPI.DirectShowVideoFormat* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void ThrowVideoFormatVectorTooLong();

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ReallocateVideoFormats(std.VideoFormatVector* p0, ulong p1);

    /// <summary>
    /// std.thread is a 16-byte block and the lambda is passed by pointer, so both must be valid
    /// memory when the call is made.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void StartThread(std.thread* p0, DirectShowAPI.gy.__l8.CaptureThreadLambda* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void CameraPropertiesDestructor(DirectShowAPI.DirectShowCameraProperties* p0);

    /// <summary>
    /// _AMMediaType is declared as a 72-byte block, so p0 must address at least that much memory.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void FreeMediaTypeContents(_AMMediaType* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void CopyConstructVideoFormat(DirectShowAPI.DirectShowVideoFormat* p0, DirectShowAPI.DirectShowVideoFormat* p1);

    /// <summary>
    /// U1 marshals the return as a single byte, which matches a one-byte C++ bool. Without it, a
    /// bool return is marshalled as a four-byte BOOL.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool VideoFormatLess(DirectShowAPI.DirectShowVideoFormat* p0, DirectShowAPI.DirectShowVideoFormat* p1);

    /// <summary>
    /// The two fzb overloads differ only in their second parameter: a DirectShowVideoFormat pointer
    /// here and an _AMMediaType pointer in the next one. The pointer type at the call site selects
    /// the overload.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool fzb(DirectShowAPI.DirectShowVideoFormat* p0, DirectShowAPI.DirectShowVideoFormat* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool fzb(DirectShowAPI.DirectShowVideoFormat* p0, _AMMediaType* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void TidyVideoFormatPointerVector(std.VideoFormatPointerVector* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void TidyGuidVector(std.GuidVector* p0);

    /// <summary>
    /// p1 is the address of a DirectShowVideoFormat pointer, not of a format. Pass &amp;ptr, where
    /// ptr holds a format's address.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void EmplaceVideoFormatPointer(std.VideoFormatPointerVector* p0, DirectShowAPI.DirectShowVideoFormat** p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void EmplaceGuid(std.GuidVector* p0, _GUID* p1);

    /// <summary>
    /// Has the same parameter types as EmplaceVideoFormat, so overload resolution cannot tell the
    /// two apart. Only the method name picks which native body runs.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void EmplaceVideoFormatCopy(std.VideoFormatVector* p0, DirectShowAPI.DirectShowVideoFormat* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void ThrowGuidVectorTooLong();

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void ReallocateGuids(std.GuidVector* p0, ulong p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void SwapVideoFormats(DirectShowAPI.DirectShowVideoFormat* p0, DirectShowAPI.DirectShowVideoFormat* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void UvcCameraDestructor(DirectShowAPI.UVCCamera* p0);

    /// <summary>
    /// CallCameraClosure is overloaded twenty times. Each overload takes a pointer to a different
    /// 8-byte struct from its own __l2 namespace, so the argument's static pointer type chooses the
    /// native body, and every overload returns a one-byte bool.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.ha.__l2.aea* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.hc.__l2.aef* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.hh.__l2.aek* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.hl.__l2.aep* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.hm.__l2.aeu* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.hg.__l2.aez* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.hb.__l2.afe* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.ho.__l2.afh* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.dx.__l2.CallbackSupport* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.gz.__l2.afp* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.hf.__l2.afs* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.hj.__l2.afx* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.hn.__l2.agc* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.hk.__l2.agh* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.hp.__l2.agm* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.hd.__l2.agr* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.dv.__l2.LevelSupport* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.hi.__l2.ahb* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.he.__l2.ahi* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern unsafe bool CallCameraClosure(DirectShowAPI.dw.__l2.TimerSupport* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void TidyIntVector(std.IntVector* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void TidyCameraDeviceVector(std.CameraDeviceVector* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void EmplaceCameraDevice(std.CameraDeviceBuffer* p0, DirectShowAPI.CameraDevice* p1);

    /// <summary>
    /// The value goes in by pointer, so a literal needs a local first, for example: int v = 5;
    /// EmplaceInt(vec, &amp;v);
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void EmplaceInt(std.IntVector* p0, int* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void EmplaceDouble(std.DoubleVector* p0, double* p1);

    /// <summary>
    /// Takes three int pointers and returns one, with no length arguments. Any range extent must
    /// therefore be expressed by the pointers themselves.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int* CopyIntRange(int* p0, int* p1, int* p2);

    /// <summary>
    /// Has the same signature as CopyIntRange, so only the name separates the two at a call site.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int* MoveIntRange(int* p0, int* p1, int* p2);

    /// <summary>
    /// HasPerProcess and HasNative below both return a one-byte bool through U1, like the other
    /// predicates in this class.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool HasPerProcess();

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool HasNative();

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void InitializeDefaultDomain();

    /// <summary>
    /// p0 must address an 8-byte LanguageSupport block from CrtImplementationDetails.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void InitializeLanguageSupport(LanguageSupport* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void UninitializeDefaultDomain();

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void StoreDomainValue(object p0);

    /// <summary>
    /// Returns a plain object, so a caller casts it to the type it expects. A cast to the wrong
    /// reference type throws InvalidCastException.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern object LoadDomainValue();

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void DestroyDomainValue();

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void CopyConstructDirectShowDevice(DirectShowAPI.DirectShowCameraDevice* p0, DirectShowAPI.DirectShowCameraDevice* p1);

    /// <summary>
    /// The result comes back as a raw int rather than a marshalled bool, unlike the U1 predicates
    /// in this class, so callers compare it with zero.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe int IsEqualGUID(_GUID* p0, _GUID* p1);

    /// <summary>
    /// Parameterless and void, the same shape as the delegate*&lt;void&gt; entries that
    /// __onexitbegin_m and __onexitend_m point at. _exit_callback below has the same shape.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void _app_exit_callback();

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void _exit_callback();

    /// <summary>
    /// p3 is a managed-convention function pointer that takes one void* and returns nothing, so
    /// only a static method with exactly that signature fits. p1 and p2 are unsigned 64-bit values.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern unsafe void __ehvec_dtor(void* p0, ulong p1, ulong p2, delegate*<void*, void> p3);
}
