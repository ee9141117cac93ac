/*
 * Declares opaque value types that give native C++ objects a managed name and a fixed byte size,
 * so the extern methods in Module1.Native.cs can take pointers to them. Every struct holds a
 * single private long, which gives it the alignment of a long, and declares its size through
 * StructLayout Size. Any bytes beyond the long have no managed field, so managed code sees them
 * only as raw memory behind a pointer. NativeCppClass marks each struct as an unmanaged native
 * type. The three enums each have one member equal to zero, which is also the value their fields
 * take by default.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
internal struct IUnknown
{
    /// <summary>
    /// The private long is never read by managed code. It sets an 8-byte alignment, and with Size =
    /// 8 it fills the whole struct, so no opaque bytes follow it.
    /// </summary>
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
internal struct ICreateDevEnum
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
internal struct IPropertyBag
{
    private long alignmentMember;
}

/// <summary>
/// Size = 72 reserves 72 bytes: the 8-byte long plus 64 bytes with no managed field. Taking
/// &amp;local of this type gives FreeMediaTypeContents and the second fzb overload a 72-byte block.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 72), NativeCppClass]
internal struct _AMMediaType
{
    private long alignmentMember;
}

/// <summary>
/// 16 bytes, enough room for two 8-byte pointers.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass]
internal struct _EXCEPTION_POINTERS
{
    private long alignmentMember;
}

/// <summary>
/// Only the first 8 of these 16 bytes are a declared field. The rest are reachable only through a
/// pointer, such as a byte* over &amp;guid, and IsEqualGUID and EmplaceGuid both take _GUID* rather
/// than a value.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass]
internal struct _GUID
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
internal struct _SECURITY_ATTRIBUTES
{
    private long alignmentMember;
}

/// <summary>
/// _Thrd_t has the same 16 bytes as std.thread in the std namespace, but it is a different type.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass]
internal struct _Thrd_t
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 28), NativeCppClass]
internal struct _s__ThrowInfo
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass]
internal struct __std_exception_data
{
    private long alignmentMember;
}

/// <summary>
/// gcroot is one 8-byte slot. As a plain struct holding a long, it contains no managed reference
/// that the garbage collector can see.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
internal struct gcroot
{
    private long alignmentMember;
}

/// <summary>
/// tagVARIANT is 24 bytes. Like the other types here it exposes no members, so its contents are
/// reachable only through native code or raw pointer arithmetic.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
internal struct tagVARIANT
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 36), NativeCppClass]
internal struct tm
{
    private long alignmentMember;
}

/// <summary>
/// Only _Success = 0 is named. Any other value stored in this enum still fits its int and prints as
/// a bare number through ToString.
/// </summary>
internal enum _Thrd_result
{
    _Success = 0
}

/// <summary>
/// As the only member and equal to zero, it is what both default(__scrt_native_startup_state) and
/// new __scrt_native_startup_state() yield.
/// </summary>
internal enum __scrt_native_startup_state
{
    uninitialized = 0
}

namespace std
{
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct CameraDeviceAllocator
    {
        private long alignmentMember;
    }

    /// <summary>
    /// 24 bytes, as are the Vector and Pair structs below. Equal size does not make them
    /// interchangeable, because each extern in Module1 names one exact pointer type.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct CameraDeviceBuffer
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct CameraDeviceBufferAllocator
    {
        private long alignmentMember;
    }

    /// <summary>
    /// CameraDeviceVector is the container that EmplaceDirectShowDevice and TidyCameraDeviceVector
    /// take, with 120-byte DirectShowCameraDevice elements passed in.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct CameraDeviceVector
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct DoubleAllocator
    {
        private long alignmentMember;
    }

    /// <summary>
    /// DoubleVector goes with EmplaceDouble and TidyDoubleVector. Doubles go in through a double*,
    /// one 8-byte value per call.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct DoubleVector
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct GuidAllocator
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct GuidVector
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct IntAllocator
    {
        private long alignmentMember;
    }

    /// <summary>
    /// IntVector is the block behind EmplaceInt and TidyIntVector. Its managed size stays 24 bytes
    /// whatever the native side does, because StructLayout fixes it when the type is loaded.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct IntVector
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct MultiByteState
    {
        private long alignmentMember;
    }

    /// <summary>
    /// At 64 bytes this is the largest struct in the std namespace: eight longs' worth of space
    /// with one declared field.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 64), NativeCppClass]
    internal struct NativeBlock64A
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct ResolutionAllocator
    {
        private long alignmentMember;
    }

    /// <summary>
    /// ResolutionVector is the 24-byte block that EmplaceResolution, ReallocateResolutions and
    /// TidyResolutionVector all take by pointer.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct ResolutionVector
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct StreamBuffer
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct StreamBufferCore
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct VideoFormatAllocator
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct VideoFormatPointerAllocator
    {
        private long alignmentMember;
    }

    /// <summary>
    /// VideoFormatPointerVector and VideoFormatVector below are both 24 bytes but distinct types.
    /// The first goes with EmplaceVideoFormatPointer and a DirectShowVideoFormat**. The second goes
    /// with the emplace calls that take a DirectShowVideoFormat*.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct VideoFormatPointerVector
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct VideoFormatVector
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct _Container_base0
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct _Exact_args_t
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct _Fake_allocator
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct _Fake_proxy_ptr_impl
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct _Iterator_base0
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct _Iterator_base12
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct _One_then_variadic_args_t
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct _Zero_then_variadic_args_t
    {
        private long alignmentMember;
    }

    /// <summary>
    /// The iterator types here are each a single 8-byte block, the size of one 64-bit pointer.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct VideoFormatIterator
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct GuidIterator
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct Less
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct GuidConstIterator
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct VideoFormatConstIterator
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct GuidVectorPair
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct ade
    {
        private long alignmentMember;
    }

    /// <summary>
    /// The Guard structs in this namespace are each a single 8-byte block.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct GuidGuard
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct GuidProxy
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct VideoFormatPointerProxy
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct IntIterator
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct IntConstIterator
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct IntVectorPair
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct alk
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct IntGuard
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct DoubleGuard
    {
        private long alignmentMember;
    }

    /// <summary>
    /// exception_ptr takes 16 bytes, two 8-byte slots, and like the rest it is opaque to managed
    /// code.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass]
    internal struct exception_ptr
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct ios_base
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct EqualTo
    {
        private long alignmentMember;
    }

    /// <summary>
    /// String is 32 bytes, and the pointers given to TidyString and to both ConstructStringFrom
    /// parameters address blocks of this size.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 32), NativeCppClass]
    internal struct String
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct lj
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 32), NativeCppClass]
    internal struct StringPair
    {
        private long alignmentMember;
    }

    /// <summary>
    /// StringValue has the same 32 bytes as String yet is its own type, so StringValuePointer
    /// cannot take a String* without an explicit cast.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 32), NativeCppClass]
    internal struct StringValue
    {
        private long alignmentMember;

        /// <summary>
        /// _Bxty is a nested type, not a field, so it adds nothing to StringValue's 32 bytes. Code
        /// refers to it as std.StringValue._Bxty.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass]
        internal struct _Bxty
        {
            private long alignmentMember;
        }
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct na
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct CharAllocator
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct qb
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct CameraDeviceBufferPair
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct ResolutionVectorPair
    {
        private long alignmentMember;
    }

    /// <summary>
    /// std.thread, 16 bytes, is the block that StartThread receives as p0.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass]
    internal struct thread
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct DoubleVectorPair
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct VideoFormatVectorPair
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct ResolutionGuard
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct VideoFormatProxy
    {
        private long alignmentMember;
    }

    /// <summary>
    /// Both fkm and fkz in Module1 take pointers to this 8-byte block.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct xm
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct CameraDeviceVectorPair
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct VideoFormatPointerVectorPair
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct VideoFormatVectorGuard
    {
        private long alignmentMember;
    }

    /// <summary>
    /// ThreadStatePointer, ThreadState and ThreadStatePair are each a single 8-byte block.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct ThreadStatePointer
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct ThreadState
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct ThreadStatePair
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct ThreadStateDeleter
    {
        private long alignmentMember;
    }
}

namespace std.chrono
{
    /// <summary>
    /// The std.chrono types below are each one 8-byte block with no unit in their managed layout.
    /// Only the distinct type names stop a Seconds* from being passed where a Nanoseconds* is
    /// declared.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct Duration100Ns
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct Microseconds
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct Nanoseconds
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct Seconds
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct TimePoint
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct mk
    {
        private long alignmentMember;
    }
}

namespace msclr.interop.details
{
    /// <summary>
    /// char_buffer, in msclr.interop.details, is 8 bytes: one pointer slot on a 64-bit target.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct char_buffer
    {
        private long alignmentMember;
    }
}

namespace aa
{
    /// <summary>
    /// This struct and the same-named ones in namespaces c, e, f, g, h, i, j, k, l, q, r, v, w, y
    /// and z are sixteen distinct types. A pointer to one converts to another only through an
    /// explicit cast.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct __clr_placement_new_t
    {
        private long alignmentMember;
    }
}

namespace c
{
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct __clr_placement_new_t
    {
        private long alignmentMember;
    }
}

namespace e
{
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct __clr_placement_new_t
    {
        private long alignmentMember;
    }
}

namespace f
{
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct __clr_placement_new_t
    {
        private long alignmentMember;
    }
}

namespace g
{
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct __clr_placement_new_t
    {
        private long alignmentMember;
    }
}

namespace h
{
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct __clr_placement_new_t
    {
        private long alignmentMember;
    }
}

namespace i
{
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct __clr_placement_new_t
    {
        private long alignmentMember;
    }
}

namespace j
{
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct __clr_placement_new_t
    {
        private long alignmentMember;
    }
}

namespace k
{
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct __clr_placement_new_t
    {
        private long alignmentMember;
    }
}

namespace l
{
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct __clr_placement_new_t
    {
        private long alignmentMember;
    }
}

namespace q
{
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct __clr_placement_new_t
    {
        private long alignmentMember;
    }
}

namespace r
{
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct __clr_placement_new_t
    {
        private long alignmentMember;
    }
}

namespace v
{
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct __clr_placement_new_t
    {
        private long alignmentMember;
    }
}

namespace w
{
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct __clr_placement_new_t
    {
        private long alignmentMember;
    }
}

namespace y
{
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct __clr_placement_new_t
    {
        private long alignmentMember;
    }
}

namespace z
{
    [StructLayout(LayoutKind.Sequential, Size = 1), NativeCppClass]
    internal struct __clr_placement_new_t
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI
{
    /// <summary>
    /// AbstractDirectShowCamera and DirectShowCamera are both 8 bytes, the size of a single pointer
    /// on a 64-bit target.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct AbstractDirectShowCamera
    {
        private long alignmentMember;
    }

    /// <summary>
    /// CameraDevice reserves 144 bytes: the long plus 136 opaque ones. So p + 1 on a CameraDevice*
    /// advances 144 bytes, and CameraDeviceDestructor, CopyConstructCameraDevice and
    /// EmplaceCameraDevice all point at blocks of this size.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 144), NativeCppClass]
    internal struct CameraDevice
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct DirectShowCamera
    {
        private long alignmentMember;
    }

    /// <summary>
    /// DirectShowCameraDevice is 120 bytes, 24 fewer than CameraDevice's 144. Writing a
    /// CameraDevice into a block of this type would therefore run 24 bytes past its end.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 120), NativeCppClass]
    internal struct DirectShowCameraDevice
    {
        private long alignmentMember;
    }

    /// <summary>
    /// DirectShowCameraProperties matches CameraDevice's 144 bytes only in size; the two types are
    /// unrelated here. CameraPropertiesDestructor takes this one.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 144), NativeCppClass]
    internal struct DirectShowCameraProperties
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct DirectShowCameraProperty
    {
        private long alignmentMember;
    }

    /// <summary>
    /// DirectShowVideoFormat is 48 bytes, so p + 1 on a DirectShowVideoFormat* moves 48 bytes. This
    /// is the format type taken by VideoFormatLess, SwapVideoFormats, CopyConstructVideoFormat and
    /// both fzb overloads.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 48), NativeCppClass]
    internal struct DirectShowVideoFormat
    {
        private long alignmentMember;
    }

    /// <summary>
    /// ResolutionInfo is 24 bytes, three 8-byte slots, and EmplaceResolution receives it by
    /// address.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
    internal struct ResolutionInfo
    {
        private long alignmentMember;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct SampleGrabberCallback
    {
        private long alignmentMember;
    }

    /// <summary>
    /// UVCCamera takes 48 bytes, the same as DirectShowVideoFormat, and UvcCameraDestructor is the
    /// extern that takes it.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 48), NativeCppClass]
    internal struct UVCCamera
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.cy.__l2
{
    /// <summary>
    /// Each Support struct from here through CallbackSupport is one 8-byte block in its own
    /// two-letter __l2 namespace. LevelSupport, TimerSupport and CallbackSupport are the ones that
    /// a CallCameraClosure overload takes.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct ControlSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.cz.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct CaptureSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.da.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct DeviceSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.db.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct FilterSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.dc.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct GraphSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.dd.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct PinSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.de.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct StreamSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.df.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct FormatSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.dg.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct BufferSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.dh.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct ClockSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.di.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct EventSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.dj.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct SinkSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.dk.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct SourceSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.dl.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct CodecSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.dm.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct MixerSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.dn.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct RendererSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.dp.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct TunerSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.dq.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct OverlaySupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.dr.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct SessionSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.ds.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct SettingsSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.dv.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct LevelSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.dw.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct TimerSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.dx.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct CallbackSupport
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.gy.__l8
{
    /// <summary>
    /// CaptureThreadLambda sits in __l8 rather than __l2 and is 8 bytes. StartThread and
    /// CallCaptureThreadLambda both take it by pointer.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct CaptureThreadLambda
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.gz.__l2
{
    /// <summary>
    /// From afp through agm, each struct is an 8-byte block that exactly one CallCameraClosure
    /// overload takes. The pointer type is the only thing that selects which native body runs.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct afp
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.ha.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct aea
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.hb.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct afe
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.hc.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct aef
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.hd.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct agr
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.he.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct ahi
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.hf.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct afs
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.hg.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct aez
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.hh.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct aek
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.hi.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct ahb
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.hj.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct afx
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.hk.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct agh
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.hl.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct aep
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.hm.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct aeu
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.hn.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct agc
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.ho.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct afh
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.hp.__l2
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct agm
    {
        private long alignmentMember;
    }
}

namespace Precise.DirectShowAPI.hs.__l5
{
    /// <summary>
    /// CameraLambda lives in hs.__l5, apart from the __l2 and __l8 closure namespaces, and is 8
    /// bytes.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct CameraLambda
    {
        private long alignmentMember;
    }
}

namespace CrtImplementationDetails
{
    /// <summary>
    /// LanguageSupport is the 8-byte block that InitializeLanguageSupport takes as p0.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct LanguageSupport
    {
        private long alignmentMember;
    }

    /// <summary>
    /// NotStarted = 0 is the only member, so a fresh Progress field reads NotStarted until it is
    /// assigned.
    /// </summary>
    internal enum Progress
    {
        NotStarted = 0
    }
}
