/*
 * Declares fixed-size value types with no fields, marked NativeCppClass, so that managed code can
 * set aside storage for native C++ objects and pass their addresses to Module, as Program and the
 * tests do with stack locals. Only the Size of each type matters, so a changed size shifts every
 * struct that embeds or follows it. It also adds two static fields and two unmanaged CRT entry
 * points to the partial Module class.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

// The native types that Module reaches through pointers, sized for the offsets it uses,
// and the members of Module that the native half of the wrapper holds.

[StructLayout(LayoutKind.Sequential, Size = 4)]
[NativeCppClass]
internal struct CAnsiString
{
}

[StructLayout(LayoutKind.Sequential, Size = 4)]
[NativeCppClass]
internal struct CMObject
{
}

[StructLayout(LayoutKind.Sequential, Size = 4)]
[NativeCppClass]
internal struct CMException
{
}

[StructLayout(LayoutKind.Sequential, Size = 4)]
[NativeCppClass]
internal struct CMArgumentException
{
}

/// <summary>
/// Four bytes, one pointer-sized slot on a 32-bit build; the tests read it back as one int after
/// CMCPFLMNetClient_Destruct.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 4)]
[NativeCppClass]
internal struct CMCPFLMNetClient
{
}

[StructLayout(LayoutKind.Sequential, Size = 4)]
[NativeCppClass]
internal struct GCRootObject
{
}

/// <summary>
/// Kept the same size as CMCPFLMNetClient, because callers cast a CMCPFLMNetClient* to
/// GCRootCPFLMNetClient* and pass the same storage to both sets of helpers.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 4)]
[NativeCppClass]
internal struct GCRootCPFLMNetClient
{
}

[StructLayout(LayoutKind.Sequential, Size = 1)]
[NativeCppClass]
internal struct CFLMNetWrapInit
{
}

[StructLayout(LayoutKind.Sequential, Size = 24)]
[NativeCppClass]
internal struct CArchive
{
}

[StructLayout(LayoutKind.Sequential, Size = 1)]
[NativeCppClass]
internal struct CDumpContext
{
}

/// <summary>
/// 148 bytes matches the Win32 OSVERSIONINFOA layout: five 4-byte DWORD fields (20 bytes) followed
/// by a 128-char CSD version buffer.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 148)]
[NativeCppClass]
internal struct _OSVERSIONINFOA
{
}

[StructLayout(LayoutKind.Sequential, Size = 16)]
[NativeCppClass]
internal struct _s__ThrowInfo
{
}

namespace ATL
{
    [StructLayout(LayoutKind.Sequential, Size = 4)]
    [NativeCppClass]
    internal struct IAtlStringMgr
    {
    }

    [StructLayout(LayoutKind.Sequential, Size = 4)]
    [NativeCppClass]
    internal struct CStringT
    {
    }

    [StructLayout(LayoutKind.Sequential, Size = 4)]
    [NativeCppClass]
    internal struct CSimpleStringT
    {
    }

    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct CFileTimeSpan
    {
    }

    [StructLayout(LayoutKind.Sequential, Size = 132)]
    [NativeCppClass]
    internal struct CW2AEX
    {
    }

    [StructLayout(LayoutKind.Sequential, Size = 132)]
    [NativeCppClass]
    internal struct CTempBuffer
    {
    }

    namespace _ATL_SAFE_ALLOCA_IMPL
    {
        [StructLayout(LayoutKind.Sequential, Size = 4)]
        [NativeCppClass]
        internal struct CAtlSafeAllocBufferManager
        {
            /// <summary>
            /// Nested inside the buffer manager with an 8-byte size of its own.
            /// </summary>
            [StructLayout(LayoutKind.Sequential, Size = 8)]
            [NativeCppClass]
            internal struct CAtlSafeAllocBufferNode
            {
            }
        }
    }
}

namespace std
{
    [StructLayout(LayoutKind.Sequential, Size = 1)]
    [NativeCppClass]
    internal struct f
    {
    }

    [StructLayout(LayoutKind.Sequential, Size = 1)]
    [NativeCppClass]
    internal struct h
    {
    }
}

internal partial class Module
{
    /// <summary>
    /// Public and static, so every caller of Module shares one copy.
    /// </summary>
    public static uint thunkVersionChecked;
    public static bool isWin9x;

    /// <summary>
    /// MethodImplOptions.Unmanaged means the body is native code called without P/Invoke
    /// marshalling, PreserveSig returns the int unchanged, and SuppressUnmanagedCodeSecurity skips
    /// the per-call permission stack walk.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int __crt_dll_initialize();
    /// <summary>
    /// Declared with the same attributes as __crt_dll_initialize, and its int result is also
    /// returned as is.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int __crt_dll_terminate();
}
