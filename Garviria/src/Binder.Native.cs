using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Garviria.Base;

internal partial class Module {

    public static unsafe void gte(CPFFolder.CWxPropertyContainer* b, CPFFolder* pFolder, CEntryData* pEntry)
    {
        CPFFolder.CWxPropertyContainer* pParent;

        pParent = (CPFFolder.CWxPropertyContainer*)((byte*)b + 16);
        hdr(pFolder);
        enz((mv*)pParent);
        *(CPFFolder**)pParent = pFolder;
        gri((CEntryData*)((byte*)b + 20), pEntry);
    }

    public static unsafe CEntryData* gtg(CPFFolder.CWxPropertyContainer* b)
    {
        return (CEntryData*)((byte*)b + 12);
    }

    public static unsafe void gti(CPFFolder.CWxPropertyContainer* b, tagWXPFSTREAMHANDLE handle)
    {
        gvz(*(int*)((byte*)b + 8), handle, (uint)*(int*)((byte*)b + 16));
    }

    public static unsafe void gtl(CPFFolder.CWxPropertyContainer* b, Odb.IPropset* pPreUpdatePropset, Odb.IPropset* pPostUpdatePropset)
    {
        gwa(*(int*)((byte*)b + 4), (uint)*(int*)((byte*)b + 12), pPreUpdatePropset, pPostUpdatePropset);
    }

    public static unsafe void gtr(CPFProp* b)
    {
        fbf((mq*)b);
    }

    /// <summary>
    /// Holds a reference to the object at +192 in the slot at +196. The new object is referenced
    /// before the old one is released, so reassigning the same object cannot free it.
    /// </summary>
    public static unsafe void gur(CPFFolder* b)
    {
        CPFFolder* pWrite;
        int nLockedObjId;

        nLockedObjId = *(int*)((byte*)b + 192);
        pWrite = (CPFFolder*)((byte*)b + 196);
        drb(nLockedObjId);
        dqv((ej*)pWrite);
        *(int*)pWrite = nLockedObjId;
        grk((CObjBaseReference*)((byte*)b + 176));
    }

    /// <summary>
    /// Drops both held references and zeroes their slots, so a repeat call finds nothing to
    /// release.
    /// </summary>
    public static unsafe void gus(CPFFolder* b)
    {
        CPFFolder* pWrite;
        CPFFolder* pWrite2;

        pWrite = (CPFFolder*)((byte*)b + 196);
        dqv((ej*)pWrite);
        *(int*)pWrite = 0;
        pWrite2 = (CPFFolder*)((byte*)b + 176);
        gzr((fn*)pWrite2);
        *(int*)pWrite2 = 0;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool gut(CPFFolder* b)
    {
        CPFFolder* pWrite;

        pWrite = (CPFFolder*)((byte*)b + 192);
        hdq((mu*)pWrite);
        *(int*)pWrite = 0;
        return true;
    }

    public static unsafe WXINTERFACEMAPENTRY* guy(CBTreeCursorWithLock* b)
    {
        return gux();
    }

    public static unsafe zf* gvo(CPFFolder* b, zf* c, ushort* pwszProperty, CWxVariant* rvtValue, uint unEntry)
    {
        gvq(b, c, pwszProperty, rvtValue, unEntry, false);
        return c;
    }

    public static unsafe ol* gvs(CPFFolder* b, ol* c)
    {
        int nResult;

        nResult = *(int*)((byte*)b + 192);
        gvs(c, nResult);
        return c;
    }

    /// <summary>
    /// The lock address is the base plus 8, or 0 when the base is null. The value is then read from
    /// +60.
    /// </summary>
    public static unsafe uint gwc(CPFFolder.OBJECTIMP* pObject)
    {
        int nBase;
        int nLock;

        nBase = *(int*)((byte*)pObject + 16);
        if (nBase == 0)
            nLock = 0;
        else
            nLock = nBase + 8;
        exu(nLock);
        return (uint)*(int*)((byte*)pObject + 60);
    }

    public static unsafe uint gwc(CPFFolder* b)
    {
        return gwc((CPFFolder.OBJECTIMP*)*(int*)((byte*)b + 192));
    }

    public static unsafe void gww(CPFFolder* b)
    {
        gzd(b, true);
    }

    /// <summary>
    /// Takes both folder locks or neither. If the second lock fails, the first is released. Each
    /// failure waits 200 ms before returning false, so a caller looping on this does not spin.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool gwx(CPFFolder.CFolderLock* write1, CPFFolder.OBJECTIMP* pObject1, CPFFolder.CFolderLock* write2, CPFFolder.OBJECTIMP* pObject2)
    {
        if (!gse(write1, pObject1, true, true))
        {
            Sleep(200u);
            return false;
        }
        if (!gse(write2, pObject2, true, true))
        {
            gsf(write1);
            Sleep(200u);
            return false;
        }
        return true;
    }

    public static unsafe void gxe(CPFFolder.CResultset* b, hm* pList)
    {
        CPFFolder.CResultset* pWrite;

        pWrite = (CPFFolder.CResultset*)((byte*)b + 12);
        gbo((wa*)pWrite);
        *(hm**)pWrite = pList;
        gbp((wa*)pWrite);
    }

    /// <summary>
    /// The comparison value slot is initialised before the copy, so the copy never reads
    /// uninitialised variant data.
    /// </summary>
    public static unsafe void gxo(CPFFolder.CQueryProcessor.CCompExpr* b, ushort* pwzPropertyName, int nOperator, CWxVariant* vtPropValueToCompareTo)
    {
        CPFFolder.CQueryProcessor.CCompExpr* tpDst;

        eck((dq*)((byte*)b + 8), pwzPropertyName, -1);
        *(int*)((byte*)b + 12) = nOperator;
        tpDst = (CPFFolder.CQueryProcessor.CCompExpr*)((byte*)b + 16);
        itp((tagVARIANT*)tpDst);
        ito((tagVARIANT*)tpDst, (tagVARIANT*)vtPropValueToCompareTo);
    }

    public static unsafe void gyg(CPFFolder.CQueryProcessor* b)
    {
        *((sbyte*)b + 5) = 0;
        fzs((wb*)((byte*)b + 8));
        dsi((dq*)((byte*)b + 20));
        hag((zw*)((byte*)b + 24));
        fzv((lv*)((byte*)b + 28));
    }

    [SpecialName]
    public static unsafe aac* gyw(aac* b)
    {
        efh((Prs.jr*)((byte*)b + 4));
        *(int*)((byte*)b + 24) = 0;
        return b;
    }

    public static unsafe void gyx(aac* b)
    {
        dsi((dq*)((byte*)b + 24));
    }

    /// <summary>
    /// The pointer is moved back 168 bytes to the enclosing folder object before the full overload
    /// is called, with no data store and no list.
    /// </summary>
    public static unsafe int gyy(CPFFolder* b, Odb.IResultset** ppIResultset, ushort* pwzSql, uint ulSkip, uint ulMaxCount)
    {
        return gyy((CPFFolder*)((byte*)b - 168), ppIResultset, pwzSql, ulSkip, ulMaxCount, (SpitfireDataStore)null, (ArrayList)null);
    }

    /// <summary>
    /// The new handle is referenced before the old one is released, so assigning a handle to its
    /// own slot stays valid. The same order is used by the other assigning helpers below.
    /// </summary>
    [SpecialName]
    public static unsafe dz* gzp(dz* b, IUnknown* handle)
    {
        drb(handle);
        dqv((ej*)b);
        *(IUnknown**)b = handle;
        return b;
    }

    [SpecialName]
    public static unsafe fa* gzq(fa* b, Odb.IObjBase* handle)
    {
        hdb(handle);
        gzr((fn*)b);
        *(Odb.IObjBase**)b = handle;
        return b;
    }

    public static unsafe dq* gzs(wb* b, int nIndex)
    {
        return (dq*)(nIndex * 4 + *(int*)b);
    }

    [SpecialName]
    public static unsafe lx* gzt(lx* b)
    {
        *(int*)b = 0;
        return b;
    }

    public static unsafe void gzu(lx* buf)
    {
        hdc(buf);
    }

    [SpecialName]
    public static unsafe fd* gzv(fd* b, Odb.IObjProp* handle)
    {
        hdd(handle);
        dsk((fq*)b);
        *(Odb.IObjProp**)b = handle;
        return b;
    }

    public static unsafe void gzy(ze* b)
    {
        hdk(b);
    }

    public static unsafe void haa(aam* b)
    {
        hdn((zg*)b);
    }

    [SpecialName]
    public static unsafe mu* hab(mu* b)
    {
        *(int*)b = 0;
        return b;
    }

    public static unsafe void hac(mu* b)
    {
        hdq(b);
    }

    [SpecialName]
    public static unsafe void hae(mv* b, CPFFolder* pIFace)
    {
        hdr(pIFace);
        enz(b);
        *(CPFFolder**)b = pIFace;
    }

    [SpecialName]
    public static unsafe void hae(mv* b, mv* rIFace)
    {
        hdr(*(CPFFolder**)rIFace);
        enz(b);
        *(CPFFolder**)b = *(CPFFolder**)rIFace;
    }

    public static unsafe void haf(zw* b)
    {
        hag(b);
    }

    [SpecialName]
    public static unsafe po* hah(po* b, Odb.IQDISet* handle)
    {
        ewx(handle);
        ewv((pu*)b);
        *(Odb.IQDISet**)b = handle;
        return b;
    }

    /// <summary>
    /// The source pointer is read and referenced before the old value is released. This keeps
    /// self-assignment valid even when b and r are the same.
    /// </summary>
    [SpecialName]
    public static unsafe po* hah(po* b, po* r)
    {
        ewx(*(Odb.IQDISet**)r);
        Odb.IQDISet* pTemp;
        pTemp = *(Odb.IQDISet**)r;
        ewv((pu*)b);
        *(Odb.IQDISet**)b = pTemp;
        return b;
    }

    public static unsafe void haj(zf* b)
    {
        evb((pf*)b);
    }

    [SpecialName]
    public static unsafe zf* hak(zf* b, zf* rPair)
    {
        flr((ol*)b, (ol*)rPair);
        *(int*)((byte*)b + 4) = *(int*)((byte*)rPair + 4);
        return b;
    }

    public static unsafe ol* hal(zf* b)
    {
        return (ol*)b;
    }

    public static unsafe uint* ham(zf* b)
    {
        return (uint*)((byte*)b + 4);
    }

    public static unsafe uint hap(zh* b)
    {
        uint dwRefCount;

        dwRefCount = dtj((CWxComObjectRoot*)b);
        jhq((eq*)((byte*)b + 156));
        return dwRefCount;
    }

    /// <summary>
    /// When the counter at +156 reaches zero, error info is cleared only if guq reports a failure
    /// code.
    /// </summary>
    public static unsafe uint haq(zh* b)
    {
        if (jhr((eq*)((byte*)b + 156)) == 0 && guq((CPFFolder.OBJECTIMP*)b) < 0)
            WxClearErrorInfo();
        return dtl((CWxComObjectRoot*)b);
    }

    public static unsafe uint har(zh* b)
    {
        uint dwRefCount;

        dwRefCount = dtj((CWxComObjectRoot*)b);
        jhq((eq*)((byte*)b + 152));
        return dwRefCount;
    }

    public static unsafe uint has(zh* b)
    {
        jhr((eq*)((byte*)b + 152));
        return dtl((CWxComObjectRoot*)b);
    }

    public static unsafe void haw(zi* b)
    {
        hdq((mu*)((byte*)b + 8));
    }

    public static unsafe void hax(zl* b)
    {
        hdu(b);
    }

    public static unsafe void hbd(zp* b)
    {
        hdv(b);
    }

    public static unsafe void hbj(zo* b)
    {
        hdv((zp*)b);
    }

    public static unsafe void hbk(zs* b)
    {
        hdw(b);
    }

    /// <summary>
    /// Here the pointer is stored before the reference is added. The stored value does not depend
    /// on that order.
    /// </summary>
    [SpecialName]
    public static unsafe zt* hbq(zt* b, CPFStream* pIFace)
    {
        *(CPFStream**)b = pIFace;
        hdx(pIFace);
        return b;
    }

    public static unsafe void hbr(zt* b)
    {
        hdy(b);
    }

    public static unsafe CPFStream* hbt(zt* b)
    {
        return *(CPFStream**)b;
    }

    public static unsafe void hbv(zu* b)
    {
        enz((mv*)b);
    }

    public static unsafe void hbw(zy* b)
    {
        hdz(b);
    }

    public static unsafe void hbx(zz* b)
    {
        heb(b);
    }

    public static unsafe void hby(aaa* b)
    {
        hed(b);
    }

    public static unsafe void hbz(aab* b)
    {
        hef(b);
    }

    public static unsafe void hca(aae* b)
    {
        heh(b);
    }

    /// <summary>
    /// The first added reference, when the counter reaches 1, acquires the write state through gur.
    /// hcj releases it when the counter returns to 0. These two must stay paired.
    /// </summary>
    public static unsafe uint hci(aaf* b)
    {
        uint dwRefCount;

        dwRefCount = dtj((CWxComObjectRoot*)b);
        if (jhq((eq*)((byte*)b + 204)) == 1)
            gur((CPFFolder*)b);
        return dwRefCount;
    }

    public static unsafe uint hcj(aaf* b)
    {
        if (jhr((eq*)((byte*)b + 204)) == 0)
            gus((CPFFolder*)b);
        return dtl((CWxComObjectRoot*)b);
    }

    public static unsafe uint hck(aaf* b)
    {
        uint dwRefCount;

        dwRefCount = dtj((CWxComObjectRoot*)b);
        jhq((eq*)((byte*)b + 200));
        return dwRefCount;
    }

    public static unsafe uint hcl(aaf* b)
    {
        jhr((eq*)((byte*)b + 200));
        return dtl((CWxComObjectRoot*)b);
    }

    public static unsafe void hde(aaj* b)
    {
        hdf(b);
    }

    /// <summary>
    /// Releases the shared object. Its reference count sits in the 8-byte-aligned word just below
    /// the pointed-to data. When the count reaches zero, the object is destroyed and then freed.
    /// The slot is always cleared when it was non-null.
    /// </summary>
    public static unsafe void hdf(aaj* b)
    {
        int pInterface;
        uint pIFace;

        pIFace = (uint)*(int*)b;
        if (pIFace != 0u)
        {
            // WxInterlockedAdd is treated as returning the new count plus one. The test therefore
            // fires only on the transition to zero.
            if (WxInterlockedAdd(pIFace - 8u & 0xFFFFFFF8u, -1) - 1u == 0u)
            {
                pInterface = *(int*)b;
                fkw(pInterface);
                delete(pInterface, 0);
            }
            *(int*)b = 0;
        }
    }

    /// <summary>
    /// Adds a reference to the same 8-byte-aligned count word that hdf releases. A null slot is
    /// left alone.
    /// </summary>
    public static unsafe void hdg(aaj* b)
    {
        uint pIFace;

        pIFace = (uint)*(int*)b;
        if (pIFace != 0u)
            WxInterlockedAdd(pIFace - 8u & 0xFFFFFFF8u, 1);
    }

    public static unsafe void hdk(ze* b)
    {
        int pInterface;
        uint pIFace;

        pIFace = (uint)*(int*)b;
        if (pIFace != 0u)
        {
            if (WxInterlockedAdd(pIFace - 8u & 0xFFFFFFF8u, -1) - 1u == 0u)
            {
                pInterface = *(int*)b;
                hhc(pInterface);
                delete(pInterface, 0);
            }
            *(int*)b = 0;
        }
    }

    public static unsafe void hdl(ze* b)
    {
        uint pIFace;

        pIFace = (uint)*(int*)b;
        if (pIFace != 0u)
            WxInterlockedAdd(pIFace - 8u & 0xFFFFFFF8u, 1);
    }

    public static unsafe void hds(zw* b)
    {
        uint pIFace;

        pIFace = (uint)*(int*)b;
        if (pIFace != 0u)
            WxInterlockedAdd(pIFace - 8u & 0xFFFFFFF8u, 1);
    }

    public static unsafe void hea(zy* b)
    {
        uint pIFace;

        pIFace = (uint)*(int*)b;
        if (pIFace != 0u)
            WxInterlockedAdd(pIFace - 8u & 0xFFFFFFF8u, 1);
    }

    public static unsafe void hec(zz* b)
    {
        uint pIFace;

        pIFace = (uint)*(int*)b;
        if (pIFace != 0u)
            WxInterlockedAdd(pIFace - 8u & 0xFFFFFFF8u, 1);
    }

    public static unsafe void hee(aaa* b)
    {
        uint pIFace;

        pIFace = (uint)*(int*)b;
        if (pIFace != 0u)
            WxInterlockedAdd(pIFace - 8u & 0xFFFFFFF8u, 1);
    }

    public static unsafe void heg(aab* b)
    {
        uint pIFace;

        pIFace = (uint)*(int*)b;
        if (pIFace != 0u)
            WxInterlockedAdd(pIFace - 8u & 0xFFFFFFF8u, 1);
    }

    public static unsafe zd.CNode* hei(zc* rValue)
    {
        zd.CNode* b;
        zd.CNode* out_result;
        bool bConstructed;

        b = (zd.CNode*)@new(20u, 0);
        bConstructed = false;
        try
        {
            if (b != null)
                out_result = hfo(b, rValue);
            else
                out_result = null;
            bConstructed = true;
        }
        finally
        {
            if (!bConstructed)
                delete(b, 0);
        }
        return out_result;
    }

    public static unsafe void heq(zg* b)
    {
        hfg(b);
        hfi((aau*)((byte*)b + 24));
        hfn((aas*)((byte*)b + 56));
        hfk((aar*)((byte*)b + 44));
    }

    public static unsafe void heu(aas* b)
    {
        hfl(b);
    }

    /// <summary>
    /// Hashes the 8 bytes of the key one at a time, starting from unSeed. Each step mixes in a
    /// linear-congruential step, a shift by 5 and the next byte. The same key and seed always give
    /// the same result.
    /// </summary>
    public static unsafe uint hey(za* this_, ulong* tKey, uint unSeed)
    {
        uint unResult;
        byte* pbyB;
        byte* pbyEnd;

        pbyB = (byte*)tKey;
        pbyEnd = (byte*)tKey + 8;
        unResult = unSeed;
        while (pbyB != pbyEnd)
        {
            unResult = (unResult * 214013u + 2531011u) ^ (unResult << 5) ^ *pbyB;
            pbyB = pbyB + 1;
        }
        return unResult;
    }

    /// <summary>
    /// Allocates a bucket of 28 bytes. The 8 bytes after the start hold an empty circular list
    /// whose head points to itself, with a count of 0. The allocation start is what is returned,
    /// not the list head.
    /// </summary>
    public static unsafe zd.CBucket* hez()
    {
        zd.CBucket* b;
        zd.CBucket* pAlloc;
        zd.CBucket* out_result;
        // If construction throws, the finally block frees the raw allocation. bConstructed becomes
        // true only after the constructor has run.
        bool bConstructed;

        pAlloc = (zd.CBucket*)@new(28u, 0);
        bConstructed = false;
        try
        {
            if (pAlloc != null)
            {
                b = (zd.CBucket*)((byte*)pAlloc + 8);
                *(zd.CBucket**)((byte*)b + 4) = b;
                *(zd.CBucket**)b = b;
                *(int*)((byte*)b + 8) = 0;
                out_result = pAlloc;
            }
            else
                out_result = null;
            bConstructed = true;
        }
        finally
        {
            if (!bConstructed)
                delete(pAlloc, 0);
        }
        return out_result;
    }

    public static unsafe void hfb(zd* b)
    {
        hfq(b);
        hfs((aap*)((byte*)b + 24));
        hfx((aat*)((byte*)b + 56));
        hfu((aaq*)((byte*)b + 44));
    }

    public static unsafe void hfc(aat* b)
    {
        hfv(b);
    }

    public static unsafe zg.CBucket* hfd()
    {
        zg.CBucket* b;
        zg.CBucket* pAlloc;
        zg.CBucket* out_result;
        bool bConstructed;

        pAlloc = (zg.CBucket*)@new(28u, 0);
        bConstructed = false;
        try
        {
            if (pAlloc != null)
            {
                b = (zg.CBucket*)((byte*)pAlloc + 8);
                *(zg.CBucket**)((byte*)b + 4) = b;
                *(zg.CBucket**)b = b;
                *(int*)((byte*)b + 8) = 0;
                out_result = pAlloc;
            }
            else
                out_result = null;
            bConstructed = true;
        }
        finally
        {
            if (!bConstructed)
                delete(pAlloc, 0);
        }
        return out_result;
    }

    public static unsafe void hfl(aas* p)
    {
        uint pAlloc;

        pAlloc = (uint)*(int*)p;
        if (pAlloc != 0u)
        {
            hfy((zg.CBucket**)pAlloc);
            *(int*)p = 0;
        }
    }

    public static unsafe aas* hfm(aas* b, int nLength, zg.CBucket** rValue)
    {
        hfn(b);
        hfz(b, (zg.CBucket**)(*(int*)((byte*)b + 8) * 4 + *(int*)b), rValue, nLength);
        return b;
    }

    public static unsafe void hfn(aas* b)
    {
        hfl(b);
        *(int*)b = 0;
        *(int*)((byte*)b + 4) = 0;
        *(int*)((byte*)b + 8) = 0;
    }

    [SpecialName]
    public static unsafe zd.CNode* hfo(zd.CNode* b, zc* rValue)
    {
        hfp((zc*)((byte*)b + 12), rValue);
        return b;
    }

    public static unsafe void hfv(aat* p)
    {
        uint pAlloc;

        pAlloc = (uint)*(int*)p;
        if (pAlloc != 0u)
        {
            hga((zd.CBucket**)pAlloc);
            *(int*)p = 0;
        }
    }

    public static unsafe aat* hfw(aat* b, int nLength, zd.CBucket** rValue)
    {
        hfx(b);
        hgb(b, (zd.CBucket**)(*(int*)((byte*)b + 8) * 4 + *(int*)b), rValue, nLength);
        return b;
    }

    public static unsafe void hfx(aat* b)
    {
        hfv(b);
        *(int*)b = 0;
        *(int*)((byte*)b + 4) = 0;
        *(int*)((byte*)b + 8) = 0;
    }

    /// <summary>
    /// A block pointer with bit 2 set is moved back 4 bytes before freeing, so ivf receives the
    /// address it would expect to free.
    /// </summary>
    public static unsafe void hfy(zg.CBucket** p)
    {
        zg.CBucket** p_;

        p_ = p;
        if (((uint)p & 4u) != 0u)
            p_ = (zg.CBucket**)((byte*)p - 4);
        ivf(p_, 0);
    }

    /// <summary>
    /// Inserts nRepeat copies of *rValue before position it and returns the new position of the
    /// first copy.
    /// </summary>
    public static unsafe zg.CBucket** hfz(aas* b, zg.CBucket** it, zg.CBucket** rValue, int nRepeat)
    {
        zg.CBucket** pDstEnd;
        int nDstBegin;
        int nBegin;

        // The position is kept as an index because hgd may move the buffer, which would leave `it`
        // dangling.
        nBegin = ((int)it - *(int*)b) >> 2;
        hgd(b, nRepeat + *(int*)((byte*)b + 8));
        nDstBegin = *(int*)b;
        pDstEnd = (zg.CBucket**)(nBegin * 4 + nDstBegin);
        // Shifts the tail, from the insertion point to the old count, up by nRepeat slots. memmove
        // is used because the source and destination overlap.
        memmove((byte*)pDstEnd + nRepeat * 4, pDstEnd, (uint)(((*(int*)((byte*)b + 8) << 2) - (int)pDstEnd + nDstBegin) >> 2 << 2));
        hgc(pDstEnd, rValue, nRepeat);
        *(int*)((byte*)b + 8) = *(int*)((byte*)b + 8) + nRepeat;
        // This is recomputed from the current buffer base, since the buffer may have moved during
        // the insert.
        return (zg.CBucket**)(nBegin * 4 + *(int*)b);
    }

    public static unsafe void hga(zd.CBucket** p)
    {
        zd.CBucket** p_;

        p_ = p;
        if (((uint)p & 4u) != 0u)
            p_ = (zd.CBucket**)((byte*)p - 4);
        ivf(p_, 0);
    }

    /// <summary>
    /// Same insert as hfz, for the zd bucket array. Keep the two in step.
    /// </summary>
    public static unsafe zd.CBucket** hgb(aat* b, zd.CBucket** it, zd.CBucket** rValue, int nRepeat)
    {
        zd.CBucket** pDstEnd;
        int nDstBegin;
        int nBegin;

        nBegin = ((int)it - *(int*)b) >> 2;
        hgf(b, nRepeat + *(int*)((byte*)b + 8));
        nDstBegin = *(int*)b;
        pDstEnd = (zd.CBucket**)(nBegin * 4 + nDstBegin);
        memmove((byte*)pDstEnd + nRepeat * 4, pDstEnd, (uint)(((*(int*)((byte*)b + 8) << 2) - (int)pDstEnd + nDstBegin) >> 2 << 2));
        hge(pDstEnd, rValue, nRepeat);
        *(int*)((byte*)b + 8) = *(int*)((byte*)b + 8) + nRepeat;
        return (zd.CBucket**)(nBegin * 4 + *(int*)b);
    }

    /// <summary>
    /// Fills n slots with the value in *r and returns the start. If n is zero or negative, nothing
    /// is written.
    /// </summary>
    public static unsafe zg.CBucket** hgc(zg.CBucket** pDst, zg.CBucket** r, int n)
    {
        uint dwIndex;
        zg.CBucket** pDstBackup;
        zg.CBucket** pcDst;

        pDstBackup = pDst;
        if (n > 0)
        {
            dwIndex = (uint)n;
            do
            {
                pcDst = pDst;
                pDst = (zg.CBucket**)((byte*)pDst + 4);
                if (pcDst != null)
                    *(int*)pcDst = *(int*)r;
                dwIndex = dwIndex - 1u;
            } while (dwIndex > 0u);
        }
        return pDstBackup;
    }

    /// <summary>
    /// Grows the bucket-pointer array so it holds at least nLen entries. It also allocates when
    /// there is no buffer yet, even if nLen is zero. Existing entries are copied and the old block
    /// is freed. The count is not changed.
    /// </summary>
    public static unsafe void hgd(aas* p, int nLen)
    {
        if (*(int*)p == 0 || nLen > *(int*)((byte*)p + 4))
        {
            zg.CBucket** pAlloc;
            int nCount;
            int nBase;
            uint pOp;

            nCount = *(int*)((byte*)p + 8);
            // The array never shrinks below the current count, so no live entries are lost in the
            // copy.
            if (nLen <= nCount)
                nLen = nCount;
            // The capacity becomes a power of two, at least 16, and strictly above nLen rounded
            // down to a multiple of 16. For example, nLen 15 gives 16, nLen 16 or 17 gives 32, and
            // nLen 40 gives 64.
            nLen = nLen >> 4;
            nBase = 0;
            if (nLen != 0)
            {
                do
                {
                    nLen = nLen >> 1;
                    nBase = nBase + 1;
                } while (nLen != 0);
            }
            nLen = 1 << (nBase + 4);
            pAlloc = (zg.CBucket**)ive((uint)(nLen << 2), 0);
            memcpy(pAlloc, (void*)*(int*)p, (uint)(*(int*)((byte*)p + 8) << 2));
            pOp = (uint)*(int*)p;
            if (pOp != 0u)
                hfy((zg.CBucket**)pOp);
            *(zg.CBucket***)p = pAlloc;
            *(int*)((byte*)p + 4) = nLen;
        }
    }

    public static unsafe zd.CBucket** hge(zd.CBucket** pDst, zd.CBucket** r, int n)
    {
        uint dwIndex;
        zd.CBucket** pDstBackup;
        zd.CBucket** pcDst;

        pDstBackup = pDst;
        if (n > 0)
        {
            dwIndex = (uint)n;
            do
            {
                pcDst = pDst;
                pDst = (zd.CBucket**)((byte*)pDst + 4);
                if (pcDst != null)
                    *(int*)pcDst = *(int*)r;
                dwIndex = dwIndex - 1u;
            } while (dwIndex > 0u);
        }
        return pDstBackup;
    }

    public static unsafe void hgf(aat* p, int nLen)
    {
        if (*(int*)p == 0 || nLen > *(int*)((byte*)p + 4))
        {
            zd.CBucket** pAlloc;
            int nCount;
            int nBase;
            uint pOp;

            nCount = *(int*)((byte*)p + 8);
            if (nLen <= nCount)
                nLen = nCount;
            nLen = nLen >> 4;
            nBase = 0;
            if (nLen != 0)
            {
                do
                {
                    nLen = nLen >> 1;
                    nBase = nBase + 1;
                } while (nLen != 0);
            }
            nLen = 1 << (nBase + 4);
            pAlloc = (zd.CBucket**)ive((uint)(nLen << 2), 0);
            memcpy(pAlloc, (void*)*(int*)p, (uint)(*(int*)((byte*)p + 8) << 2));
            pOp = (uint)*(int*)p;
            if (pOp != 0u)
                hga((zd.CBucket**)pOp);
            *(zd.CBucket***)p = pAlloc;
            *(int*)((byte*)p + 4) = nLen;
        }
    }

    /// <summary>
    /// Decodes an unsigned value written by hgh, 7 bits per byte, least significant group first.
    /// Bit 7 set on a byte means another byte follows. Returns the position just past the last byte
    /// read.
    /// </summary>
    public static unsafe byte* hgg(uint* punValue, byte* pabyBuffer)
    {
        byte abyChar;
        int nBit;
        uint unValue;

        unValue = 0u;
        nBit = 0;
        abyChar = *pabyBuffer;
        if ((abyChar & 128) != 0)
        {
            do
            {
                // The encoder stores each continuation group minus one, so one is added back
                // before masking. For 300, the byte 0xAB gives (0xAB + 1) & 127 = 44, and the next
                // byte 2 adds 2 << 7, giving 300.
                unValue = unValue | ((abyChar + 1u) & 127u) << nBit;
                pabyBuffer = pabyBuffer + 1;
                nBit = nBit + 7;
                abyChar = *pabyBuffer;
            } while ((abyChar & 128) != 0);
        }
        *punValue = (uint)((*pabyBuffer & 127) << nBit) | unValue;
        return pabyBuffer + 1;
    }

    /// <summary>
    /// Encodes unValue into 1 to 5 bytes. Values below 128 take a single byte, equal to the value.
    /// The buffer must have room for 5 bytes.
    /// </summary>
    public static unsafe byte* hgh(uint unValue, byte* pabyBuffer)
    {
        if (unValue >= 128u)
        {
            do
            {
                *pabyBuffer = (byte)((unValue + 255u) | 128u);
                pabyBuffer = pabyBuffer + 1;
                unValue = unValue >> 7;
            } while (unValue >= 128u);
        }
        *pabyBuffer = (byte)unValue;
        return pabyBuffer + 1;
    }

    public static unsafe zb* hgp(zb* this_, dq* x, ze* y)
    {
        hhd(this_, x, y);
        return this_;
    }

    public static unsafe zi* hgs(zi* this_, ulong* x, mu* y)
    {
        hhf(this_, x, y);
        return this_;
    }

    public static unsafe zo* hgt(zo* this_, zp* x, uint* y)
    {
        hhg(this_, x, y);
        return this_;
    }

    public static unsafe zu* hgx(zu* this_, mv* x, int* y)
    {
        hhh(this_, x, y);
        return this_;
    }

    public static unsafe zv* hgz(zv* this_, mv* x, dq* y)
    {
        gxb(this_, x, y);
        return this_;
    }

    /// <summary>
    /// The builder pointer is stored before parsing, so the parse step can use it.
    /// </summary>
    public static unsafe void hha(aac* this_, CPFFolder.CQueryProcessor* pBuilder, ushort* pwzSqlQuery)
    {
        *(CPFFolder.CQueryProcessor**)((byte*)this_ + 32) = pBuilder;
        gfp((Prs.jr*)((byte*)this_ + 4), pwzSqlQuery);
        hha(this_);
    }

    public static unsafe void hhe(zd.CNode* b)
    {
        gzx((zc*)((byte*)b + 12));
    }

    [SpecialName]
    public static unsafe zi* hhf(zi* b, ulong* x, mu* y)
    {
        *(long*)b = *(long*)x;
        int pIFace;
        pIFace = *(int*)y;
        *(int*)((byte*)b + 8) = pIFace;
        hdp(pIFace);
        return b;
    }

    /// <summary>
    /// Sets the flag at +164 after the cleanup at +20 has run.
    /// </summary>
    public static unsafe void hhj(mq* this_)
    {
        fea((nd*)((byte*)this_ + 20));
        *((sbyte*)this_ + 164) = 1;
    }

    public static unsafe void hhr(aac* b, ushort* pwzError)
    {
        fwa(pwzError, *(int*)((byte*)b + 24));
    }

    public static unsafe WXINTERFACEMAPENTRY* hje(CWxPageFileFile* p)
    {
        return hjd();
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool hjh(CWxPageFileFile* this_)
    {
        return *((byte*)this_ + 120) != 0;
    }

    /// <summary>
    /// The previous lock is released first. The new file is then referenced, stored, and locked
    /// through hji.
    /// </summary>
    public static unsafe void hjk(CPFFileWriteLock* b, Stm.IFile* pFile)
    {
        hjl(b);
        ens(pFile);
        ent((fz*)b);
        *(Stm.IFile**)b = pFile;
        hji(b);
    }

    /// <summary>
    /// Writes a one-byte-or-longer varint header: length &lt;&lt; 1, with bit 0 set when the data
    /// is an index. The raw bytes follow from the second byte. The header written by evm is
    /// expected to occupy exactly one byte. For example, 10 data bytes not marked as an index give
    /// a header of 20.
    /// </summary>
    public static unsafe int CreateTinyStream(tagWXPFSTREAMHANDLE* pHandle, byte* pabyData, byte* pabyDataEnd, [MarshalAs(UnmanagedType.U1)] bool bDataIsIndex)
    {
        uint ulLength;
        uint pIndex;

        ulLength = (uint)(pabyDataEnd - pabyData);
        if (!bDataIsIndex)
            pIndex = 0u;
        else
            pIndex = 1u;
        evm(pIndex | ulLength << 1, (byte*)pHandle);
        memcpy((byte*)pHandle + 1, pabyData, ulLength);
        return 0;
    }

    public static int FreeTinyStream(tagWXPFSTREAMHANDLE handle)
    {
        return 0;
    }

    [SpecialName]
    public static unsafe CSmallStreamPage* hjo(CSmallStreamPage* this_)
    {
        *(int*)this_ = 0;
        *(int*)((byte*)this_ + 4) = 0;
        *(int*)((byte*)this_ + 8) = 0;
        *(int*)((byte*)this_ + 12) = 0;
        *(int*)((byte*)this_ + 16) = 0;
        *(int*)((byte*)this_ + 20) = 0;
        *(int*)((byte*)this_ + 24) = 0;
        return this_;
    }

    /// <summary>
    /// A page counts as empty only if every byte is 0xFF. A zero-length page is reported empty.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool IsMasterSSPageEmpty(byte* pPageData, uint ulPageBytes, CPageMgr* pPageFile)
    {
        uint pIndex;

        pIndex = 0u;
        if (0u < ulPageBytes)
        {
            do
            {
                if (pPageData[pIndex] != 255)
                    return false;
                pIndex = pIndex + 1u;
            } while (pIndex < ulPageBytes);
        }
        return true;
    }

    /// <summary>
    /// The current head page number is read from the 4-byte slot at ulUsableBytes, rounded down to
    /// a multiple of 4. The values 0 and 0xFFFFFFFF both mean there is no head. In that case no
    /// link is written and 0xFFFFFFFF is returned.
    /// </summary>
    public static unsafe uint InsertNewHead(byte* pMasterSSPageData, uint ulPageBytes, CPageMgr* pPageFile, uint ulUsableBytes, uint ulNewHeadPage)
    {
        uint ulHeadPage;

        ulHeadPage = *(uint*)(pMasterSSPageData + (ulUsableBytes >> 2) * 4u);
        if (ulHeadPage != uint.MaxValue && ulHeadPage != 0u)
        {
            SetPrevLink(ulHeadPage, ulPageBytes, pPageFile, ulNewHeadPage);
            return ulHeadPage;
        }
        return uint.MaxValue;
    }

    /// <summary>
    /// Tiny handles are read from the handle itself. Small handles go through the page file, which
    /// is why only that branch uses ulPageBytes and pPageFile.
    /// </summary>
    public static unsafe int ReadTSStream(tagWXPFSTREAMHANDLE handle, uint ulPageBytes, CPageMgr* pPageFile, uint ulOffset, byte* pabyData, byte* pabyDataEnd, byte** ppabyEndOfDataRead)
    {
        if (IsTinyHandle(handle))
        {
            byte* pabyEnd;
            byte* pabyLimit;

            // A tiny stream's data ends at offset 31. This caps the read end so that ulOffset plus
            // the bytes read never passes 31. For example, ulOffset 20 allows at most 11 bytes,
            // even if the buffer is larger.
            pabyLimit = pabyData - ulOffset + 31;
            if (pabyDataEnd < pabyLimit)
                pabyEnd = pabyDataEnd;
            else
                pabyEnd = pabyLimit;
            return ReadTinyStream(handle, ulOffset, pabyData, pabyEnd, ppabyEndOfDataRead);
        }
        return ReadSmallStream(handle, ulPageBytes, pPageFile, ulOffset, pabyData, pabyDataEnd, ppabyEndOfDataRead);
    }

    public static unsafe WXINTERFACEMAPENTRY* hkc(CPageFileFileBufferedIndex* p)
    {
        return hkb();
    }

    /// <summary>
    /// The page manager is stored and referenced before its value is read into +16. The file cache
    /// ID is kept as a 64-bit value at +112.
    /// </summary>
    public static unsafe int hkd(CWxPageFileFile* b, ulong ullFileCacheID, CPageMgr* pPageFile, IWxFileContainer* pUpdateHandle)
    {
        CWxPageFileFile* pWrite;
        CWxPageFileFile* pWrite2;

        pWrite = (CWxPageFileFile*)((byte*)b + 52);
        hnd(pUpdateHandle);
        hne((abk*)pWrite);
        *(IWxFileContainer**)pWrite = pUpdateHandle;
        *(long*)((byte*)b + 112) = (long)ullFileCacheID;
        pWrite2 = (CWxPageFileFile*)((byte*)b + 12);
        elw((mn*)pWrite2);
        *(CPageMgr**)pWrite2 = pPageFile;
        enu((mn*)pWrite2);
        *(int*)((byte*)b + 16) = (int)god(pPageFile);
        return 0;
    }

    public static unsafe void hku(ms* b)
    {
        hne((abk*)b);
    }

    public static unsafe void hkv(mt* b)
    {
        hng((abl*)b);
    }

    public static unsafe int hlv(CPageFileFileBufferedIndex* b, CWxPageFileFile* pRawFile)
    {
        CPageFileFileBufferedIndex* pWrite;

        pWrite = (CPageFileFileBufferedIndex*)((byte*)b + 12);
        enw(pRawFile);
        enx((lz*)pWrite);
        *(CWxPageFileFile**)pWrite = pRawFile;
        return 0;
    }

    /// <summary>
    /// Copies through a cache of 2048-byte blocks. A block is reloaded only when the offset moves
    /// into a different block. *pulBytesRead receives the total, which is 0 for an empty request.
    /// </summary>
    public static unsafe int hly(CPageFileFileBufferedIndex* this_, ulong ullOffset, void* pvBuffer, uint ulBytesToRead, uint* pulBytesRead)
    {
        uint ulNumCopied;
        uint ulBlockStoppingPlace;
        uint ulBlock;
        uint ulOffsetInBlock;
        uint ulCanCopyThisCycle;
        CPageFileFileBufferedIndex* pIndex;
        CPageFileFileBufferedIndex* pIndex2;

        ulNumCopied = 0u;
        if (ulBytesToRead > 0u)
        {
            pIndex = (CPageFileFileBufferedIndex*)((byte*)this_ + 8);
            pIndex2 = (CPageFileFileBufferedIndex*)((byte*)this_ + 12);
            do
            {
                ulBlock = (uint)(ullOffset >> 11);
                if ((int)ulBlock != *(int*)pIndex)
                    hlw((CPageFileFileBufferedIndex*)((byte*)this_ - 8), ulBlock);
                // Each pass copies up to the end of the current block. For example, reading 100
                // bytes at offset 2000 copies 48 bytes from block 0, then 52 bytes from block 1.
                ulOffsetInBlock = (uint)ullOffset & 2047u;
                ulCanCopyThisCycle = 2048u - ulOffsetInBlock;
                if (ulCanCopyThisCycle < ulBytesToRead)
                    ulBlockStoppingPlace = ulCanCopyThisCycle;
                else
                    ulBlockStoppingPlace = ulBytesToRead;
                memcpy(pvBuffer, (byte*)pIndex2 + ulOffsetInBlock, ulBlockStoppingPlace);
                pvBuffer = (byte*)pvBuffer + ulBlockStoppingPlace;
                ulBytesToRead = ulBytesToRead - ulBlockStoppingPlace;
                ulNumCopied = ulBlockStoppingPlace + ulNumCopied;
                ullOffset = ullOffset + ulBlockStoppingPlace;
            } while (ulBytesToRead > 0u);
        }
        if (pulBytesRead != null)
            *pulBytesRead = ulNumCopied;
        return 0;
    }
}
