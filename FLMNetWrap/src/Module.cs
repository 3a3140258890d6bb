using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

internal partial class Module
{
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
    public static extern unsafe ATL.a* fo(ATL.a* thisRef, ushort* lpsz);
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SpecialName]
    [SuppressUnmanagedCodeSecurity]
    public static extern unsafe ATL.c* fp(ATL.c* thisRef, ATL.IAtlStringMgr* pStringMgr);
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
    public static extern unsafe ATL.a* fq(ATL.a* thisRef);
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
    public static unsafe CAnsiString* bz(CAnsiString* o, string sString)
    {
        IntPtr hglobalAnsi = Marshal.StringToHGlobalAnsi(sString);
        *(int*)o = (int)hglobalAnsi.ToPointer();
        return o;
    }

    public static unsafe void ca(CAnsiString* o)
    {
        uint num = (uint) (*((int*) o));
        if (num != 0)
        {
            IntPtr ptr = new IntPtr(num);
            Marshal.FreeHGlobal(ptr);
            *((int*) o) = 0;
        }
    }

    public static unsafe void cb(CAnsiString* o)
    {
        uint num = (uint) (*((int*) o));
        if (num != 0)
        {
            IntPtr ptr = new IntPtr(num);
            Marshal.FreeHGlobal(ptr);
            *((int*) o) = 0;
        }
    }

    public static uint cd()
    {
        return 3;
    }

    public static unsafe void* InterlockedExchangePointer(void** pp, void* pNew)
    {
        return (void*) InterlockedExchange((int*) pp, (int) pNew);
    }

    [SpecialName]
    public static unsafe CMObject* cf(CMObject* p, object o)
    {
        GCHandle handle = GCHandle.Alloc(o);
        IntPtr ptr = (IntPtr) handle;
        int num = (int) ptr;
        *((int*) p) = num;
        return p;
    }

    public static unsafe object cg(CMObject* o)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        return handle.Target;
    }

    public static unsafe object ch(CMObject* o)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        return handle.Target;
    }

    public static unsafe int ci(CMObject* o, CMObject* r)
    {
        return (cv(o, r) == 0) ? 1 : 0;
    }

    public static unsafe void cj(CMObject* o)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        handle.Free();
        *((int*) o) = 0;
    }

    [SpecialName]
    public static unsafe CMException* ck(CMException* o)
    {
        GCHandle handle = GCHandle.Alloc(null);
        IntPtr ptr = (IntPtr) handle;
        int num = (int) ptr;
        *((int*) o) = num;
        return o;
    }

    [SpecialName]
    public static unsafe CMException* ck(CMException* p, CMException* o)
    {
        de((j*) p, (j*) o);
        return p;
    }

    public static unsafe CMException* cl(CMException* o, CMException* r)
    {
        dg((j*) o, (j*) r);
        return o;
    }

    [SpecialName]
    public static unsafe CMException* ck(CMException* p, Exception o)
    {
        GCHandle handle = GCHandle.Alloc(o);
        IntPtr ptr = (IntPtr) handle;
        int num = (int) ptr;
        *((int*) p) = num;
        return p;
    }

    public static unsafe Exception cm(CMException* o)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        return (Exception) handle.Target;
    }

    public static unsafe Exception cn(CMException* o)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        return (Exception) handle.Target;
    }

    public static unsafe CMException* cl(CMException* p, Exception o)
    {
        IntPtr ptr = new IntPtr(*((int*) p));
        GCHandle handle = (GCHandle) ptr;
        handle.Target = o;
        return p;
    }

    public static unsafe void co(CMException* o)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        handle.Free();
        *((int*) o) = 0;
    }

    [SpecialName]
    public static unsafe CMArgumentException* cp(CMArgumentException* o)
    {
        GCHandle handle = GCHandle.Alloc(null);
        IntPtr ptr = (IntPtr) handle;
        int num = (int) ptr;
        *((int*) o) = num;
        return o;
    }

    [SpecialName]
    public static unsafe CMArgumentException* cp(CMArgumentException* p, CMArgumentException* o)
    {
        de((j*) p, (j*) o);
        return p;
    }

    public static unsafe CMArgumentException* cq(CMArgumentException* o, CMArgumentException* r)
    {
        dg((j*) o, (j*) r);
        return o;
    }

    [SpecialName]
    public static unsafe CMArgumentException* cp(CMArgumentException* p, ArgumentException o)
    {
        GCHandle handle = GCHandle.Alloc(o);
        IntPtr ptr = (IntPtr) handle;
        int num = (int) ptr;
        *((int*) p) = num;
        return p;
    }

    public static unsafe ArgumentException cr(CMArgumentException* o)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        return (ArgumentException) handle.Target;
    }

    public static unsafe ArgumentException cs(CMArgumentException* o)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        return (ArgumentException) handle.Target;
    }

    public static unsafe CMArgumentException* cq(CMArgumentException* p, ArgumentException o)
    {
        IntPtr ptr = new IntPtr(*((int*) p));
        GCHandle handle = (GCHandle) ptr;
        handle.Target = o;
        return p;
    }

    public static unsafe void ct(CMArgumentException* o)
    {
        co((CMException*) o);
    }

    [SpecialName]
    public static unsafe CMObject* cf(CMObject* o)
    {
        GCHandle handle = GCHandle.Alloc(null);
        IntPtr ptr = (IntPtr) handle;
        int num = (int) ptr;
        *((int*) o) = num;
        return o;
    }

    [SpecialName]
    public static unsafe CMObject* cf(CMObject* p, CMObject* o)
    {
        de((j*) p, (j*) o);
        return p;
    }

    public static unsafe CMObject* cu(CMObject* o, CMObject* r)
    {
        dg((j*) o, (j*) r);
        return o;
    }

    [SpecialName]
    public static unsafe int cv(CMObject* o, CMObject* r)
    {
        IntPtr ptr = new IntPtr(*((int*) r));
        GCHandle handle = (GCHandle) ptr;
        IntPtr ptr2 = new IntPtr(*((int*) o));
        GCHandle handle2 = (GCHandle) ptr2;
        return (handle2.Target.Equals(handle.Target) != false) ? 1 : 0;
    }

    public static unsafe int cy(CMObject* o)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        if (handle.Target != null)
        {
            return 0;
        }
        return 1;
    }

    [SpecialName]
    public static unsafe std.f* dc(std.f* o, std.f* __unnamed000)
    {
        return o;
    }

    [SpecialName]
    public static unsafe std.h* dd(std.h* o, std.h* __unnamed000)
    {
        return o;
    }

    [SpecialName]
    public static unsafe j* de(j* o)
    {
        GCHandle handle = GCHandle.Alloc(null);
        IntPtr ptr = (IntPtr) handle;
        int num = (int) ptr;
        *((int*) o) = num;
        return o;
    }

    [SpecialName]
    public static unsafe j* de(j* o, object t)
    {
        GCHandle handle = GCHandle.Alloc(t);
        IntPtr ptr = (IntPtr) handle;
        int num = (int) ptr;
        *((int*) o) = num;
        return o;
    }

    [SpecialName]
    public static unsafe j* de(j* o, j* r)
    {
        IntPtr ptr = new IntPtr(*((int*) r));
        GCHandle handle = (GCHandle) ptr;
        GCHandle handle2 = GCHandle.Alloc(handle.Target);
        IntPtr ptr3 = (IntPtr) handle2;
        int num = (int) ptr3;
        *((int*) o) = num;
        return o;
    }

    public static unsafe void df(j* o)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        handle.Free();
        *((int*) o) = 0;
    }

    public static unsafe j* dg(j* o, object t)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        handle.Target = t;
        return o;
    }

    public static unsafe j* dg(j* o, j* r)
    {
        IntPtr ptr = new IntPtr(*((int*) r));
        GCHandle handle = (GCHandle) ptr;
        object obj2 = handle.Target;
        IntPtr ptr2 = new IntPtr(*((int*) o));
        GCHandle handle2 = (GCHandle) ptr2;
        handle2.Target = obj2;
        return o;
    }

    public static unsafe object dh(j* o)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        return handle.Target;
    }

    public static unsafe ATL.IAtlStringMgr* dj()
    {
        return AfxGetStringManager();
    }

    public static unsafe sbyte* dk(CAnsiString* o)
    {
        return (sbyte*) *((int*) o);
    }

    public static unsafe CFLMNetWrapInit* dl(CFLMNetWrapInit* o, CFLMNetWrapInit* p)
    {
        return o;
    }

    [SpecialName]
    public static unsafe CMCPFLMNetClient* dm(CMCPFLMNetClient* o, CMCPFLMNetClient* p)
    {
        dy((k*) o, (k*) p);
        return o;
    }

    public static unsafe CMCPFLMNetClient* dn(CMCPFLMNetClient* o, CMCPFLMNetClient* p)
    {
        ea((k*) o, (k*) p);
        return o;
    }

    [SpecialName]
    public static unsafe CFLMNetWrapInit* dp(CFLMNetWrapInit* o)
    {
        __crt_dll_initialize();
        return o;
    }

    public static unsafe void dq(CFLMNetWrapInit* o)
    {
        __crt_dll_terminate();
    }

    [SpecialName]
    public static unsafe CMCPFLMNetClient* dm(CMCPFLMNetClient* o)
    {
        GCHandle handle = GCHandle.Alloc(null);
        IntPtr ptr = (IntPtr) handle;
        int num = (int) ptr;
        *((int*) o) = num;
        return o;
    }

    public static unsafe void dr(CMCPFLMNetClient* o)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        handle.Free();
        *((int*) o) = 0;
    }

    public static unsafe int dx(CMCPFLMNetClient* o)
    {
        GC.Collect();
        GC.WaitForPendingFinalizers();
        return 1;
    }

    [SpecialName]
    public static unsafe k* dy(k* o, PFLMNetClient.CPFLMNetClient t)
    {
        GCHandle handle = GCHandle.Alloc(t);
        IntPtr ptr = (IntPtr) handle;
        int num = (int) ptr;
        *((int*) o) = num;
        return o;
    }

    [SpecialName]
    public static unsafe k* dy(k* o, k* r)
    {
        IntPtr ptr = new IntPtr(*((int*) r));
        GCHandle handle = (GCHandle) ptr;
        GCHandle handle2 = GCHandle.Alloc(handle.Target);
        IntPtr ptr3 = (IntPtr) handle2;
        int num = (int) ptr3;
        *((int*) o) = num;
        return o;
    }

    public static unsafe void dz(k* o)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        handle.Free();
        *((int*) o) = 0;
    }

    public static unsafe k* ea(k* o, PFLMNetClient.CPFLMNetClient t)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        handle.Target = t;
        return o;
    }

    public static unsafe k* ea(k* o, k* r)
    {
        IntPtr ptr = new IntPtr(*((int*) r));
        GCHandle handle = (GCHandle) ptr;
        PFLMNetClient.CPFLMNetClient target = (PFLMNetClient.CPFLMNetClient) handle.Target;
        IntPtr ptr2 = new IntPtr(*((int*) o));
        GCHandle handle2 = (GCHandle) ptr2;
        handle2.Target = target;
        return o;
    }

    public static unsafe PFLMNetClient.CPFLMNetClient eb(k* o)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        return (PFLMNetClient.CPFLMNetClient) handle.Target;
    }

    public static unsafe PFLMNetClient.CPFLMNetClient ec(k* o)
    {
        IntPtr ptr = new IntPtr(*((int*) o));
        GCHandle handle = (GCHandle) ptr;
        return (PFLMNetClient.CPFLMNetClient) handle.Target;
    }

    public static unsafe sbyte* _tcsncpy(sbyte* _s1, sbyte* _s2, uint _n)
    {
        return (sbyte*) _mbsnbcpy((byte*) _s1, (byte*) _s2, _n);
    }

    public static unsafe void* ed(uint nBytes)
    {
        return malloc(nBytes);
    }

    public static unsafe void ee(void* p)
    {
        free(p);
    }

    public static void eh(int hr)
    {
        if (hr == unchecked((int) 0x8007000E))
        {
            AfxThrowMemoryException();
        }
        AfxThrowOleException(hr);
    }

    public static void ei()
    {
        uint lastError = GetLastError();
        uint hr;
        uint num2ua;
        if ((int) lastError <= 0)
        {
            hr = lastError;
            num2ua = hr;
        }
        else
        {
            num2ua = (lastError & 0xFFFF) | 0x80070000;
        }
        eh((int) num2ua);
    }

    public static unsafe void ej(void** ppThunk, void* pfnWin9x, void* pfnNT)
    {
        if ((au & 1) == 0)
        {
            au = au | 1;
            at = ((GetVersion() >> 31) & 1) != 0;
        }
        if (at)
        {
            InterlockedExchange((int*) ppThunk, (int) pfnWin9x);
        }
        else
        {
            InterlockedExchange((int*) ppThunk, (int) pfnNT);
        }
    }

    [SpecialName]
    public static unsafe ATL.CFileTimeSpan* ew(ATL.CFileTimeSpan* o, ATL.CFileTimeSpan* span)
    {
        *((long*) o) = *((long*) span);
        return o;
    }

    [SpecialName]
    public static unsafe CArchive* ex(CArchive* o, CArchive* arSrc)
    {
        fq((ATL.a*) ((byte*) o + 20));
        return o;
    }

    [SpecialName]
    public static unsafe CDumpContext* ey(CDumpContext* o, CDumpContext* dcSrc)
    {
        return o;
    }

    [SpecialName]
    public static unsafe ATL._ATL_SAFE_ALLOCA_IMPL.w* ez(ATL._ATL_SAFE_ALLOCA_IMPL.w* o)
    {
        *((int*) o) = 0;
        return o;
    }

    public static unsafe void* fa(ATL._ATL_SAFE_ALLOCA_IMPL.w* o, uint nRequestedSize)
    {
        ATL._ATL_SAFE_ALLOCA_IMPL.w.CAtlSafeAllocBufferNode* ptr = (ATL._ATL_SAFE_ALLOCA_IMPL.w.CAtlSafeAllocBufferNode*) malloc(nRequestedSize + 8);
        if (ptr == null)
        {
            return null;
        }
        *((int*) ptr) = *((int*) o);
        *((int*) o) = (int) ptr;
        return (void*) ((byte*) ptr + 8);
    }

    [SpecialName]
    public static unsafe ATL.y* fc(ATL.y* o)
    {
        *((int*) o) = 0;
        return o;
    }

    public static unsafe void fd(ATL.y* o)
    {
        if (*((int*) o) != (int) ((byte*) o + 4))
        {
            fk(o);
        }
    }

    public static unsafe sbyte* fe(ATL.y* o)
    {
        return (sbyte*) *((int*) o);
    }

    public static unsafe sbyte* ff(ATL.y* o, uint nElements)
    {
        if (nElements > 0x80)
        {
            fn(o, nElements);
        }
        else
        {
            *((int*) o) = (int) ((byte*) o + 4);
        }
        return (sbyte*) *((int*) o);
    }

    public static unsafe void fh(ATL.x* o)
    {
        uint num = (uint) (*((int*) o));
        if ((int) num != (int) ((byte*) o + 4))
        {
            free((void*) num);
        }
    }

    public static unsafe sbyte* fi(ATL.x* o)
    {
        return (sbyte*) *((int*) o);
    }

    public static unsafe sbyte* fj(ATL.y* o, uint nBytes)
    {
        if (nBytes > 0x80)
        {
            fn(o, nBytes);
        }
        else
        {
            *((int*) o) = (int) ((byte*) o + 4);
        }
        return (sbyte*) *((int*) o);
    }

    public static unsafe void fk(ATL.y* o)
    {
        free((void*) *((int*) o));
    }

    public static unsafe void fl(ATL.x* o, ushort* psz, uint nCodePage)
    {
        if (psz == null)
        {
            *((int*) o) = 0;
        }
        else
        {
            int num2 = lstrlenW(psz) + 1;
            int num3 = num2 << 1;
            if (num3 > 0x80)
            {
                int num4 = (int) malloc((uint) num3);
                *((int*) o) = num4;
                if (num4 == 0)
                {
                    eh(unchecked((int) 0x8007000E));
                }
            }
            if (WideCharToMultiByte(nCodePage, 0, psz, num2, (sbyte*) *((int*) o), num3, null, (int*) 0) == 0)
            {
                ei();
            }
        }
    }

    public static unsafe void* fm(ATL._ATL_SAFE_ALLOCA_IMPL.w.CAtlSafeAllocBufferNode* o)
    {
        return (void*) ((byte*) o + 8);
    }

    public static unsafe void fn(ATL.y* o, uint nBytes)
    {
        sbyte* ptr = (sbyte*) malloc(nBytes);
        if (ptr == null)
        {
            eh(unchecked((int) 0x8007000E));
        }
        *((int*) o) = (int) ptr;
    }
}
