/*
 * Lets native-layout structs hold managed objects and native memory. Each wrapper keeps a GCHandle
 * or a raw pointer in its first four bytes, and static helpers act as its constructor, assignment,
 * accessor and destructor. The object-root types share one lifecycle: Construct allocates a
 * handle, Assign retargets it, Target or Dereference reads it, and Destruct frees it and zeroes
 * the slot. The string and buffer helpers choose between an inline area at offset 4 and malloc
 * memory, and their destructors compare the stored pointer to that inline address. Win32 and CRT
 * externs supply allocation, conversion and error codes, and failures go through AtlThrowLastWin32
 * and AtlThrow.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

internal partial class Module
{
    /// <summary>
    /// Each extern below is bound to native code by the runtime. PreserveSig returns the native
    /// value unchanged instead of turning failures into exceptions, so callers must check return
    /// codes themselves. SuppressUnmanagedCodeSecurity skips the per-call security stack walk.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe int InterlockedExchange(int* value, int newValue);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern uint GetACP();
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe int GetLocaleInfoA(uint lcid, uint lcType, sbyte* lpBuffer, int cchData);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern uint GetThreadLocale();
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe int GetVersionExA(_OSVERSIONINFOA* lpVersionInformation);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe ATL.IAtlStringMgr* AfxGetStringManager();
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe ATL.CStringT* CStringT_Assign(ATL.CStringT* thisRef, ushort* lpsz);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SpecialName]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe ATL.CSimpleStringT* CSimpleStringT_Construct(ATL.CSimpleStringT* thisRef, ATL.IAtlStringMgr* pStringMgr);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe int _DllMainCRTStartup(void* p1, uint p2, void* p3);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void Sleep(uint dwMilliseconds);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern uint GetCurrentThreadId();
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe byte* _mbsnbcpy(byte* _Dest, byte* _Source, uint _Count);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe void _CxxThrowException(void* pExceptionObject, _s__ThrowInfo* pThrowInfo);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe uint strlen(sbyte* _Str);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe void* malloc(uint _Size);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe void free(void* _Memory);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int _resetstkoflw();
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe int MultiByteToWideChar(uint CodePage, uint dwFlags, sbyte* lpMultiByteStr, int cbMultiByte, ushort* lpWideCharStr, int cchWideChar);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe int WideCharToMultiByte(uint CodePage, uint dwFlags, ushort* lpWideCharStr, int cchWideChar, sbyte* lpMultiByteStr, int cbMultiByte, sbyte* lpDefaultChar, int* lpUsedDefaultChar);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void AfxThrowOleException(int hr);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void AfxThrowMemoryException();
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern uint GetLastError();
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern uint GetVersion();
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe int lstrcmpiA(sbyte* lpString1, sbyte* lpString2);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe int lstrlenW(ushort* lpString);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe ushort* wcscpy(ushort* _Dest, ushort* _Source);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe int lstrlenA(sbyte* lpString);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe sbyte* CharLowerA(sbyte* lpsz);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe sbyte* CharUpperA(sbyte* lpsz);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SpecialName]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe ATL.CStringT* CStringT_Construct(ATL.CStringT* thisRef);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe int CompareStringA(uint Locale, uint dwCmpFlags, sbyte* lpString1, int cchCount1, sbyte* lpString2, int cchCount2);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe uint GetEnvironmentVariableA(sbyte* lpName, sbyte* lpBuffer, uint nSize);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe int GetStringTypeExA(uint Locale, uint dwInfoType, sbyte* lpSrcStr, int cchSrc, ushort* lpCharType);
    [SpecialName]
    public static unsafe CAnsiString* CAnsiString_Construct(CAnsiString* o, string sString)
    {
        // Marshal.StringToHGlobalAnsi converts to the system ANSI code page, so characters outside
        // it are replaced. A null string yields a zero pointer, which later makes Destruct and
        // Free do nothing.
        IntPtr hglobalAnsi = Marshal.StringToHGlobalAnsi(sString);
        *(int*)o = (int)hglobalAnsi.ToPointer();
        return o;
    }

    public static unsafe void CAnsiString_Destruct(CAnsiString* o)
    {
        // Destruct and Free behave the same. Zeroing the slot after FreeHGlobal makes a second
        // call a no-op rather than a double free.
        uint num = (uint) (*((int*) o));
        if (num != 0)
        {
            Marshal.FreeHGlobal(new IntPtr(num));
            *((int*) o) = 0;
        }
    }

    public static unsafe void CAnsiString_Free(CAnsiString* o)
    {
        uint num = (uint) (*((int*) o));
        if (num != 0)
        {
            Marshal.FreeHGlobal(new IntPtr(num));
            *((int*) o) = 0;
        }
    }

    public static uint cd()
    {
        // Returns the constant 3 whatever the input, with no side effects.
        return 3;
    }

    public static unsafe void* InterlockedExchangePointer(void** pp, void* pNew)
    {
        // Both the slot and the new value are cast to int, so only four bytes are exchanged; the
        // previous four-byte contents come back as the old pointer.
        return (void*) InterlockedExchange((int*) pp, (int) pNew);
    }

    [SpecialName]
    public static unsafe CMObject* CMObject_Construct(CMObject* p, object o)
    {
        // GCHandle.Alloc with no type gives a Normal handle, which keeps the object alive until
        // the handle is freed, even if nothing managed refers to it.
        GCHandle handle = GCHandle.Alloc(o);
        *((int*) p) = (int) (IntPtr) handle;
        return p;
    }

    public static unsafe object CMObject_Target(CMObject* o)
    {
        // Target and Dereference are identical reads; a handle allocated over null returns null
        // here.
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        return handle.Target;
    }

    public static unsafe object CMObject_Dereference(CMObject* o)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        return handle.Target;
    }

    public static unsafe int CMObject_NotEquals(CMObject* o, CMObject* r)
    {
        // Inverts CMObject_Equals, giving 1 when the two targets differ and 0 when they are equal.
        return (CMObject_Equals(o, r) == 0) ? 1 : 0;
    }

    public static unsafe void CMObject_Destruct(CMObject* o)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        // Freeing releases the managed object for collection. Zeroing the slot marks the wrapper
        // empty, and any later call that reads this slot would pass zero to GCHandle.FromIntPtr,
        // so each wrapper is destructed at most once.
        handle.Free();
        *((int*) o) = 0;
    }

    [SpecialName]
    public static unsafe CMException* CMException_Construct(CMException* o)
    {
        // Allocating a handle over null gives the wrapper a live slot, so later Assign calls can
        // set Target in place without allocating.
        GCHandle handle = GCHandle.Alloc(null);
        *((int*) o) = (int) (IntPtr) handle;
        return o;
    }

    [SpecialName]
    public static unsafe CMException* CMException_Construct(CMException* p, CMException* o)
    {
        // The copy constructor reuses the GCRootObject layout. The new wrapper gets its own handle
        // to the same exception, so each copy must be destructed separately.
        GCRootObject_Construct((GCRootObject*) p, (GCRootObject*) o);
        return p;
    }

    public static unsafe CMException* CMException_Assign(CMException* o, CMException* r)
    {
        // Assignment copies only the target object into the existing handle of o; no handle is
        // allocated or freed.
        GCRootObject_Assign((GCRootObject*) o, (GCRootObject*) r);
        return o;
    }

    [SpecialName]
    public static unsafe CMException* CMException_Construct(CMException* p, Exception o)
    {
        GCHandle handle = GCHandle.Alloc(o);
        *((int*) p) = (int) (IntPtr) handle;
        return p;
    }

    public static unsafe Exception CMException_Target(CMException* o)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        // The cast throws InvalidCastException if the handle was retargeted to an object that is
        // not an Exception.
        return (Exception) handle.Target;
    }

    public static unsafe Exception CMException_Dereference(CMException* o)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        return (Exception) handle.Target;
    }

    public static unsafe CMException* CMException_Assign(CMException* p, Exception o)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) p)));
        // GCHandle is a struct, but setting Target on this local copy updates the runtime's handle
        // entry, so the int stored in the wrapper does not need to be rewritten.
        handle.Target = o;
        return p;
    }

    public static unsafe void CMException_Destruct(CMException* o)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        handle.Free();
        *((int*) o) = 0;
    }

    [SpecialName]
    public static unsafe CMArgumentException* CMArgumentException_Construct(CMArgumentException* o)
    {
        GCHandle handle = GCHandle.Alloc(null);
        *((int*) o) = (int) (IntPtr) handle;
        return o;
    }

    [SpecialName]
    public static unsafe CMArgumentException* CMArgumentException_Construct(CMArgumentException* p, CMArgumentException* o)
    {
        GCRootObject_Construct((GCRootObject*) p, (GCRootObject*) o);
        return p;
    }

    public static unsafe CMArgumentException* CMArgumentException_Assign(CMArgumentException* o, CMArgumentException* r)
    {
        GCRootObject_Assign((GCRootObject*) o, (GCRootObject*) r);
        return o;
    }

    [SpecialName]
    public static unsafe CMArgumentException* CMArgumentException_Construct(CMArgumentException* p, ArgumentException o)
    {
        GCHandle handle = GCHandle.Alloc(o);
        *((int*) p) = (int) (IntPtr) handle;
        return p;
    }

    public static unsafe ArgumentException CMArgumentException_Target(CMArgumentException* o)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        return (ArgumentException) handle.Target;
    }

    public static unsafe ArgumentException CMArgumentException_Dereference(CMArgumentException* o)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        return (ArgumentException) handle.Target;
    }

    public static unsafe CMArgumentException* CMArgumentException_Assign(CMArgumentException* p, ArgumentException o)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) p)));
        handle.Target = o;
        return p;
    }

    public static unsafe void CMArgumentException_Destruct(CMArgumentException* o)
    {
        // Shares CMException's destructor because both keep their handle in the first int; the
        // cast only reinterprets the pointer.
        CMException_Destruct((CMException*) o);
    }

    [SpecialName]
    public static unsafe CMObject* CMObject_Construct(CMObject* o)
    {
        GCHandle handle = GCHandle.Alloc(null);
        *((int*) o) = (int) (IntPtr) handle;
        return o;
    }

    [SpecialName]
    public static unsafe CMObject* CMObject_Construct(CMObject* p, CMObject* o)
    {
        // Copying allocates a second, independent handle to the same object. Destructing one copy
        // leaves the other valid.
        GCRootObject_Construct((GCRootObject*) p, (GCRootObject*) o);
        return p;
    }

    public static unsafe CMObject* CMObject_Assign(CMObject* o, CMObject* r)
    {
        GCRootObject_Assign((GCRootObject*) o, (GCRootObject*) r);
        return o;
    }

    [SpecialName]
    public static unsafe int CMObject_Equals(CMObject* o, CMObject* r)
    {
        // The handles of both wrappers are resolved before comparing.
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) r)));
        GCHandle handle2 = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        // Equality uses the virtual Equals of o's target, so reference or value semantics depend
        // on that object's type.
        return handle2.Target.Equals(handle.Target) ? 1 : 0;
    }

    public static unsafe int CMObject_IsNull(CMObject* o)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        // Reports emptiness by target, not by handle: a wrapper built with the default constructor
        // or assigned null returns 1.
        if (handle.Target != null)
        {
            return 0;
        }
        return 1;
    }

    [SpecialName]
    public static unsafe std.f* f_Assign(std.f* o, std.f* __unnamed000)
    {
        // Assignment for this type copies nothing and returns the destination unchanged.
        return o;
    }

    [SpecialName]
    public static unsafe std.h* h_Assign(std.h* o, std.h* __unnamed000)
    {
        // Same as f_Assign: it returns the destination without reading the source.
        return o;
    }

    [SpecialName]
    public static unsafe GCRootObject* GCRootObject_Construct(GCRootObject* o)
    {
        // Default construction allocates a handle over null, so the slot is never zero while the
        // object lives.
        GCHandle handle = GCHandle.Alloc(null);
        *((int*) o) = (int) (IntPtr) handle;
        return o;
    }

    [SpecialName]
    public static unsafe GCRootObject* GCRootObject_Construct(GCRootObject* o, object t)
    {
        GCHandle handle = GCHandle.Alloc(t);
        *((int*) o) = (int) (IntPtr) handle;
        return o;
    }

    [SpecialName]
    public static unsafe GCRootObject* GCRootObject_Construct(GCRootObject* o, GCRootObject* r)
    {
        // Reads the source target and allocates a fresh handle, so o and r root the same object
        // through separate handles.
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) r)));
        GCHandle handle2 = GCHandle.Alloc(handle.Target);
        *((int*) o) = (int) (IntPtr) handle2;
        return o;
    }

    public static unsafe void GCRootObject_Destruct(GCRootObject* o)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        // After this the slot is zero; calling Destruct again or reading the target would pass a
        // zero handle to FromIntPtr.
        handle.Free();
        *((int*) o) = 0;
    }

    public static unsafe GCRootObject* GCRootObject_Assign(GCRootObject* o, object t)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        // Retargets the existing handle in place. The previous target is no longer rooted by this
        // wrapper.
        handle.Target = t;
        return o;
    }

    public static unsafe GCRootObject* GCRootObject_Assign(GCRootObject* o, GCRootObject* r)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) r)));
        // The target is read from r first and then written into o's handle, so assigning a wrapper
        // to itself leaves it unchanged.
        object obj2 = handle.Target;
        GCHandle handle2 = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        handle2.Target = obj2;
        return o;
    }

    public static unsafe object GCRootObject_Target(GCRootObject* o)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        return handle.Target;
    }

    public static unsafe ATL.IAtlStringMgr* GetDefaultStringManager()
    {
        // Forwards to the native string manager; the managed side adds nothing.
        return AfxGetStringManager();
    }

    public static unsafe sbyte* CAnsiString_ToChars(CAnsiString* o)
    {
        // Returns the stored HGlobal address as a char pointer. It stays valid only until Destruct
        // or Free runs.
        return (sbyte*) *((int*) o);
    }

    public static unsafe CFLMNetWrapInit* CFLMNetWrapInit_Assign(CFLMNetWrapInit* o, CFLMNetWrapInit* p)
    {
        // Assignment for the init object copies nothing, so copying never runs the initialize or
        // terminate calls again.
        return o;
    }

    [SpecialName]
    public static unsafe CMCPFLMNetClient* CMCPFLMNetClient_Construct(CMCPFLMNetClient* o, CMCPFLMNetClient* p)
    {
        // Copying a client wrapper delegates to the GCRootCPFLMNetClient copy constructor, which
        // allocates a new handle to the same client.
        GCRootCPFLMNetClient_Construct((GCRootCPFLMNetClient*) o, (GCRootCPFLMNetClient*) p);
        return o;
    }

    public static unsafe CMCPFLMNetClient* CMCPFLMNetClient_Assign(CMCPFLMNetClient* o, CMCPFLMNetClient* p)
    {
        GCRootCPFLMNetClient_Assign((GCRootCPFLMNetClient*) o, (GCRootCPFLMNetClient*) p);
        return o;
    }

    [SpecialName]
    public static unsafe CFLMNetWrapInit* CFLMNetWrapInit_Construct(CFLMNetWrapInit* o)
    {
        // Constructing this object runs __crt_dll_initialize and its destructor runs
        // __crt_dll_terminate, so the object's lifetime brackets that setup and teardown.
        __crt_dll_initialize();
        return o;
    }

    public static unsafe void CFLMNetWrapInit_Destruct(CFLMNetWrapInit* o)
    {
        __crt_dll_terminate();
    }

    [SpecialName]
    public static unsafe CMCPFLMNetClient* CMCPFLMNetClient_Construct(CMCPFLMNetClient* o)
    {
        GCHandle handle = GCHandle.Alloc(null);
        *((int*) o) = (int) (IntPtr) handle;
        return o;
    }

    public static unsafe void CMCPFLMNetClient_Destruct(CMCPFLMNetClient* o)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        handle.Free();
        *((int*) o) = 0;
    }

    public static unsafe int CMCPFLMNetClient_CollectGarbage(CMCPFLMNetClient* o)
    {
        // Forces a full collection and then blocks until pending finalizers finish; objects
        // released by freed handles are reclaimed here.
        GC.Collect();
        GC.WaitForPendingFinalizers();
        // Returns 1 on every call; nothing is checked.
        return 1;
    }

    [SpecialName]
    public static unsafe GCRootCPFLMNetClient* GCRootCPFLMNetClient_Construct(GCRootCPFLMNetClient* o, PFLMNetClient.CPFLMNetClient t)
    {
        // Handles the typed client the same way GCRootObject handles object, so the handle can
        // hold only this client type.
        GCHandle handle = GCHandle.Alloc(t);
        *((int*) o) = (int) (IntPtr) handle;
        return o;
    }

    [SpecialName]
    public static unsafe GCRootCPFLMNetClient* GCRootCPFLMNetClient_Construct(GCRootCPFLMNetClient* o, GCRootCPFLMNetClient* r)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) r)));
        // Copy construction gives the new wrapper an independent handle to the same client
        // instance.
        GCHandle handle2 = GCHandle.Alloc(handle.Target);
        *((int*) o) = (int) (IntPtr) handle2;
        return o;
    }

    public static unsafe void GCRootCPFLMNetClient_Destruct(GCRootCPFLMNetClient* o)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        handle.Free();
        *((int*) o) = 0;
    }

    public static unsafe GCRootCPFLMNetClient* GCRootCPFLMNetClient_Assign(GCRootCPFLMNetClient* o, PFLMNetClient.CPFLMNetClient t)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        handle.Target = t;
        return o;
    }

    public static unsafe GCRootCPFLMNetClient* GCRootCPFLMNetClient_Assign(GCRootCPFLMNetClient* o, GCRootCPFLMNetClient* r)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) r)));
        // The cast checks the source target's type before anything is written into o.
        PFLMNetClient.CPFLMNetClient target = (PFLMNetClient.CPFLMNetClient) handle.Target;
        GCHandle handle2 = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        handle2.Target = target;
        return o;
    }

    public static unsafe PFLMNetClient.CPFLMNetClient GCRootCPFLMNetClient_Target(GCRootCPFLMNetClient* o)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        // Target and Dereference return the same object; a wrapper that was never assigned a
        // client returns null.
        return (PFLMNetClient.CPFLMNetClient) handle.Target;
    }

    public static unsafe PFLMNetClient.CPFLMNetClient GCRootCPFLMNetClient_Dereference(GCRootCPFLMNetClient* o)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*((int*) o)));
        return (PFLMNetClient.CPFLMNetClient) handle.Target;
    }

    public static unsafe sbyte* _tcsncpy(sbyte* _s1, sbyte* _s2, uint _n)
    {
        // _mbsnbcpy counts _n in bytes rather than multibyte characters, so _n limits the bytes
        // copied into _s1.
        return (sbyte*) _mbsnbcpy((byte*) _s1, (byte*) _s2, _n);
    }

    public static unsafe void* CCRTAllocator_Allocate(uint nBytes)
    {
        // The CRT allocator helpers pass straight through to malloc and free, so memory from one
        // must be released by the other.
        return malloc(nBytes);
    }

    public static unsafe void CCRTAllocator_Free(void* p)
    {
        free(p);
    }

    public static void AtlThrow(int hr)
    {
        // This one HRESULT is sent to AfxThrowMemoryException; every other value goes to
        // AfxThrowOleException.
        if (hr == unchecked((int) 0x8007000E))
        {
            AfxThrowMemoryException();
        }
        AfxThrowOleException(hr);
    }

    public static void AtlThrowLastWin32()
    {
        // GetLastError is read first so no later call can overwrite the thread's error code.
        uint lastError = GetLastError();
        uint hr;
        // Values that are zero or negative as an int, meaning the high bit is set, pass through
        // unchanged. Zero passes through as 0.
        if ((int) lastError <= 0)
        {
            hr = lastError;
        }
        else
        {
            // Positive codes keep their low 16 bits under the 0x80070000 prefix. For example,
            // lastError 5 gives hr 0x80070005.
            hr = (lastError & 0xFFFF) | 0x80070000;
        }
        AtlThrow((int) hr);
    }

    public static unsafe void InitializeThunk(void** ppThunk, void* pfnWin9x, void* pfnNT)
    {
        // Bit 1 of thunkVersionChecked records that the GetVersion test has run, so it runs only
        // on the first call and isWin9x is cached for later calls.
        if ((thunkVersionChecked & 1) == 0)
        {
            thunkVersionChecked = thunkVersionChecked | 1;
            // isWin9x is set when bit 31 of GetVersion's result is set.
            isWin9x = ((GetVersion() >> 31) & 1) != 0;
        }
        if (isWin9x)
        {
            // Stores the chosen function address into *ppThunk atomically, replacing whatever
            // pointer was there.
            InterlockedExchange((int*) ppThunk, (int) pfnWin9x);
        }
        else
        {
            InterlockedExchange((int*) ppThunk, (int) pfnNT);
        }
    }

    [SpecialName]
    public static unsafe ATL.CFileTimeSpan* CFileTimeSpan_Construct(ATL.CFileTimeSpan* o, ATL.CFileTimeSpan* span)
    {
        *((long*) o) = *((long*) span);
        // The span copy moves all eight bytes of the source in one long write.
        return o;
    }

    [SpecialName]
    public static unsafe CArchive* CArchive_Construct(CArchive* o, CArchive* arSrc)
    {
        // Only the string member at byte offset 20 is constructed; no field is copied from arSrc.
        CStringT_Construct((ATL.CStringT*) ((byte*) o + 20));
        return o;
    }

    [SpecialName]
    public static unsafe CDumpContext* CDumpContext_Construct(CDumpContext* o, CDumpContext* dcSrc)
    {
        // Copy construction leaves o untouched and reads nothing from dcSrc.
        return o;
    }

    [SpecialName]
    public static unsafe ATL._ATL_SAFE_ALLOCA_IMPL.CAtlSafeAllocBufferManager* CAtlSafeAllocBufferManager_Construct(ATL._ATL_SAFE_ALLOCA_IMPL.CAtlSafeAllocBufferManager* o)
    {
        *((int*) o) = 0;
        // The first int is the head of a singly linked list of heap nodes; zero means the list is
        // empty.
        return o;
    }

    public static unsafe void* CAtlSafeAllocBufferManager_Allocate(ATL._ATL_SAFE_ALLOCA_IMPL.CAtlSafeAllocBufferManager* o, uint nRequestedSize)
    {
        // Each node has an 8-byte header before the caller's data. For example, a request for 100
        // bytes mallocs 108 and returns node+8.
        ATL._ATL_SAFE_ALLOCA_IMPL.CAtlSafeAllocBufferManager.CAtlSafeAllocBufferNode* ptr = (ATL._ATL_SAFE_ALLOCA_IMPL.CAtlSafeAllocBufferManager.CAtlSafeAllocBufferNode*) malloc(nRequestedSize + 8);
        if (ptr == null)
        {
            // On allocation failure null is returned and the list head is left unchanged.
            return null;
        }
        *((int*) ptr) = *((int*) o);
        *((int*) o) = (int) ptr;
        // The returned address matches CAtlSafeAllocBufferNode_GetData, which also skips the
        // 8-byte header.
        return (void*) ((byte*) ptr + 8);
    }

    [SpecialName]
    public static unsafe ATL.CTempBuffer* CTempBuffer_Construct(ATL.CTempBuffer* o)
    {
        *((int*) o) = 0;
        return o;
    }

    public static unsafe void CTempBuffer_Destruct(ATL.CTempBuffer* o)
    {
        // Only heap buffers are freed. If the pointer is still zero because Allocate never ran, it
        // is passed to free, and free of a null pointer does nothing.
        if (*((int*) o) != (int) ((byte*) o + 4))
        {
            CTempBuffer_FreeHeap(o);
        }
    }

    public static unsafe sbyte* CTempBuffer_ToChars(ATL.CTempBuffer* o)
    {
        return (sbyte*) *((int*) o);
    }

    public static unsafe sbyte* CTempBuffer_Allocate(ATL.CTempBuffer* o, uint nElements)
    {
        // Up to 0x80 (128) elements use the inline area at offset 4; anything larger goes to the
        // heap, and a malloc failure throws.
        if (nElements > 0x80)
        {
            CTempBuffer_AllocateHeap(o, nElements);
        }
        else
        {
            *((int*) o) = (int) ((byte*) o + 4);
        }
        // Returns whichever buffer was chosen. This helper never frees a previous heap buffer, so
        // it is called once per CTempBuffer.
        return (sbyte*) *((int*) o);
    }

    public static unsafe void CW2AEX_Destruct(ATL.CW2AEX* o)
    {
        uint num = (uint) (*((int*) o));
        // Frees the pointer only when it is not the inline area at offset 4. A null input string
        // left 0 here, and free of a null pointer does nothing.
        if ((int) num != (int) ((byte*) o + 4))
        {
            free((void*) num);
        }
    }

    public static unsafe sbyte* CW2AEX_ToChars(ATL.CW2AEX* o)
    {
        return (sbyte*) *((int*) o);
    }

    public static unsafe sbyte* CTempBuffer_AllocateBytes(ATL.CTempBuffer* o, uint nBytes)
    {
        // Same 128 cutoff as CTempBuffer_Allocate, but the count is in bytes.
        if (nBytes > 0x80)
        {
            CTempBuffer_AllocateHeap(o, nBytes);
        }
        else
        {
            *((int*) o) = (int) ((byte*) o + 4);
        }
        return (sbyte*) *((int*) o);
    }

    public static unsafe void CTempBuffer_FreeHeap(ATL.CTempBuffer* o)
    {
        // Frees whatever the first int points to, so callers must first confirm it is not the
        // inline area.
        free((void*) *((int*) o));
    }

    public static unsafe void CW2AEX_Init(ATL.CW2AEX* o, ushort* psz, uint nCodePage)
    {
        if (psz == null)
        {
            *((int*) o) = 0;
        }
        else
        {
            // The length includes the terminating null, so the conversion also writes it.
            int num2 = lstrlenW(psz) + 1;
            // The output budget is twice the UTF-16 count, which covers double-byte code pages.
            // For example, "abc" gives 4 characters and an 8-byte budget.
            int num3 = num2 << 1;
            // Only budgets over 128 bytes get heap memory. For example, 100 characters gives 202
            // bytes and a malloc of 202. Otherwise the pointer already held in the first slot is
            // the destination.
            if (num3 > 0x80)
            {
                int num4 = (int) malloc((uint) num3);
                *((int*) o) = num4;
                // The pointer is stored before the null check, so on failure the slot holds zero
                // when AtlThrow runs.
                if (num4 == 0)
                {
                    AtlThrow(unchecked((int) 0x8007000E));
                }
            }
            // WideCharToMultiByte returns 0 on failure, and then the thread's last Win32 error
            // becomes the thrown HRESULT.
            if (WideCharToMultiByte(nCodePage, 0, psz, num2, (sbyte*) *((int*) o), num3, null, (int*) 0) == 0)
            {
                AtlThrowLastWin32();
            }
        }
    }

    public static unsafe void* CAtlSafeAllocBufferNode_GetData(ATL._ATL_SAFE_ALLOCA_IMPL.CAtlSafeAllocBufferManager.CAtlSafeAllocBufferNode* o)
    {
        // The data follows the node's 8-byte header, the same offset that
        // CAtlSafeAllocBufferManager_Allocate returns.
        return (void*) ((byte*) o + 8);
    }

    public static unsafe void CTempBuffer_AllocateHeap(ATL.CTempBuffer* o, uint nBytes)
    {
        // The size is in bytes whichever caller passes it; the pointer is stored only after the
        // failure check.
        sbyte* ptr = (sbyte*) malloc(nBytes);
        if (ptr == null)
        {
            AtlThrow(unchecked((int) 0x8007000E));
        }
        *((int*) o) = (int) ptr;
    }
}
