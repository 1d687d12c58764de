/*
 * Provides low-level helpers that treat raw 32-bit memory as the fields of page-file, COM and
 * B-tree objects, reading and writing pointers and counts at fixed byte offsets. The growable
 * arrays here share one layout: the element buffer at offset 0, the capacity at 4 and the count at
 * 8. Their insert and erase helpers first compute an index, then call the matching reserve (which
 * may move the buffer), shift the tail with memmove and adjust the count. Shared buffers keep a
 * reference count at an 8-byte-aligned address below their data; the AddRef helpers raise it and
 * the Release helpers lower it, freeing the block at zero. Other helpers read B-tree page and
 * cursor fields, hash keys byte by byte, decode variable-length integers and manage
 * reference-counted _bstr_t data.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

internal partial class Module
{
    /// __ctor
    [SpecialName]
    internal static unsafe CWxPageFileFilePtr* ely(CWxPageFileFilePtr* b)
    {
        *(int*)b = 0;
        // The wrapper's only state is the 32-bit pointer slot at offset 0. Zeroing it means ema
        // returns null until a pointer is stored there.
        return b;
    }

    internal static unsafe void elz(CWxPageFileFilePtr* b)
    {
        enx(b);
    }

    /// <summary>
    /// get_Value
    /// </summary>
    internal static unsafe CWxPageFileFile* ema(CWxPageFileFilePtr* b)
    {
        // Reads the 32-bit slot at offset 0 and reinterprets it as the page-file pointer. Nothing
        // else is touched, so the wrapper's hold on the object is unchanged.
        return (CWxPageFileFile*)*(int*)b;
    }

    /// <summary>
    /// Close
    /// </summary>
    internal static unsafe void emb(CWxPageFileRef* b)
    {
        enz(b);
    }

    /// __ctor
    [SpecialName]
    internal static unsafe IBlobReferencePtr* emc(IBlobReferencePtr* b)
    {
        *(int*)b = 0;
        // Same empty start as ely: a zero slot makes emd and eqc return null.
        return b;
    }

    /// <summary>
    /// get_Value
    /// </summary>
    internal static unsafe IBlobReference* emd(IBlobReferencePtr* b)
    {
        return (IBlobReference*)*(int*)b;
    }

    /// <summary>
    /// Clear
    /// </summary>
    internal static unsafe void eme(IBlobReferenceComPtr* b)
    {
        eoa(b);
    }

    /// <summary>
    /// GetAddressOf
    /// </summary>
    internal static unsafe IBlobReference** emf(IBlobReferenceComPtr* b)
    {
        // Runs eoa, the same routine eme uses, before handing out the slot. Because the pointer
        // lives at offset 0, the address of the wrapper itself is the address of the interface
        // pointer.
        eoa(b);
        return (IBlobReference**)b;
    }

    /// <summary>
    /// AddRef
    /// </summary>
    internal static unsafe void emg(ComReference* b)
    {
        eob(b);
    }

    /// __ctor
    [SpecialName]
    internal static unsafe Folder* emm(Folder* b, Odb.IObjFolder* handle)
    {
        // The new handle goes through eoc before eod is applied to the slot and before the slot is
        // overwritten. eod is also the routine that emp, the Clear helper, calls.
        eoc(handle);
        eod((ObjFolderComPtr*)b);
        *(int*)b = (int)handle;
        return b;
    }

    /// <summary>
    /// operator IObjFolder*
    /// </summary>
    internal static unsafe Odb.IObjFolder* emn(Folder* b)
    {
        // Reads the same slot as emo; the two accessors differ only in name.
        return (Odb.IObjFolder*)*(int*)b;
    }

    /// <summary>
    /// get_Value
    /// </summary>
    internal static unsafe Odb.IObjFolder* emo(Folder* b)
    {
        return (Odb.IObjFolder*)*(int*)b;
    }

    /// <summary>
    /// Clear
    /// </summary>
    internal static unsafe void emp(ObjFolderComPtr* b)
    {
        eod(b);
    }

    /// <summary>
    /// AddRef
    /// </summary>
    internal static unsafe void emr(CWxPageFile* b)
    {
        // Hands the page file to eog as a CWxPageMgr, so the manager's fields must start at offset
        // 0 of the page-file object.
        eog((CWxPageMgr*)b);
    }

    /// <summary>
    /// Release
    /// </summary>
    internal static unsafe void emt(CWxArray_DestructionPendingInfo* b)
    {
        // eoj frees the element storage and nulls the data pointer. It does not reset the capacity
        // or count fields.
        eoj(b);
    }

    /// <summary>
    /// push_back
    /// </summary>
    internal static unsafe CSpitfireSharedStream.DestructionPendingInfo* emu(CWxArray_DestructionPendingInfo* b, CSpitfireSharedStream.DestructionPendingInfo* rValue)
    {
        // The end position is the data pointer plus count times the 8-byte element size. For
        // example, data at 0x1000 with count 3 gives 0x1018, so eoy appends one copy of rValue
        // there.
        var num = (CSpitfireSharedStream.DestructionPendingInfo*)(*(int*)((int)(void*)b + 8) * 8 + *(int*)b);
        return eoy(b, num, rValue, 1);
    }

    /// <summary>
    /// erase
    /// </summary>
    internal static unsafe int emv(CWxArray_DestructionPendingInfo* b, int nPos, int nLen)
    {
        // The index form is turned into element pointers, handed to the pointer overload of emv,
        // and the result is turned back into an index.
        int num = *(int*)b;
        var first = (CSpitfireSharedStream.DestructionPendingInfo*)(nPos * 8 + num);
        var last = (CSpitfireSharedStream.DestructionPendingInfo*)((nPos + nLen) * 8 + num);
        // The pointer result is converted back to an element index with a shift by three. For
        // example, nPos 2 and nLen 3 erase elements 2 through 4 and return 2, the index where the
        // following element now sits.
        return ((int)emv(b, first, last) - num) >> 3;
    }

    /// __ctor
    [SpecialName]
    internal static unsafe Valueset* emw(Valueset* b, Odb.IValueset* handle)
    {
        // Same order as emm: the incoming handle goes to eok before ecu runs on the old slot and
        // before the slot is overwritten.
        eok(handle);
        ecu((ValuesetComPtr*)b);
        *(int*)b = (int)handle;
        return b;
    }

    /// __ctor
    [SpecialName]
    internal static unsafe CValuesetPtr* emx(CValuesetPtr* b, CValueset* pIFace)
    {
        *(int*)b = (int)pIFace;
        // Unlike emm and emw, the pointer is stored first and passed to eoz afterwards. A null
        // pIFace is still handed to eoz.
        eoz(pIFace);
        return b;
    }

    internal static unsafe void emy(CValuesetPtr* b)
    {
        eol(b);
    }

    /// <summary>
    /// operator CValueset*
    /// </summary>
    internal static unsafe CValueset* emz(CValuesetPtr* b)
    {
        return (CValueset*)*(int*)b;
    }

    /// <summary>
    /// get_Value
    /// </summary>
    internal static unsafe CValueset* ena(CValuesetPtr* b)
    {
        return (CValueset*)*(int*)b;
    }

    internal static unsafe void enh(CValuesetRef* b)
    {
        eon(b);
    }

    /// <summary>
    /// push_back
    /// </summary>
    internal static unsafe tagWXPFSTREAMHANDLE* enn(CWxArray_tagWXPFSTREAMHANDLE* b, tagWXPFSTREAMHANDLE* rValue)
    {
        // Elements of this array are 32 bytes, so the end position is data plus count times 32.
        var num = (tagWXPFSTREAMHANDLE*)(*(int*)((int)(void*)b + 8) * 32 + *(int*)b);
        return epa(b, num, rValue, 1);
    }

    internal static unsafe void* enr()
    {
        // Always returns null.
        return null;
    }

    /// <summary>
    /// AddRef
    /// </summary>
    internal static unsafe void enu(CWxSharedHandleBuffer* b)
    {
        // A zero handle means no buffer, and nothing is counted.
        uint num = (uint)(*(int*)b);
        if (num != 0)
        {
            // The counter sits at the handle minus 8, rounded down to a multiple of 8. For
            // example, a handle of 0x1008 or 0x100C both use the counter at 0x1000.
            WxInterlockedAdd((uint*)(void*)(num - 8 & -8), 1);
        }
    }

    /// <summary>
    /// clear
    /// </summary>
    internal static unsafe void eoj(CWxArray_DestructionPendingInfo* b)
    {
        // The data pointer is zeroed after freeing, so calling this twice frees only once.
        // Capacity and count keep their old values.
        uint num = (uint)(*(int*)b);
        if (num != 0)
        {
            eow((CSpitfireSharedStream.DestructionPendingInfo*)num);
            *(int*)b = 0;
        }
    }

    /// <summary>
    /// erase
    /// </summary>
    internal static unsafe CSpitfireSharedStream.DestructionPendingInfo* emv(CWxArray_DestructionPendingInfo* b, 
        CSpitfireSharedStream.DestructionPendingInfo* first, CSpitfireSharedStream.DestructionPendingInfo* last)
    {
        // num is the number of elements removed and num2 is the index of the first one. Both are
        // computed before eox runs, because it may replace the buffer.
        int num = (int)((int)last - (int)first) >> 3;
        int num2 = (int)((int)first - *(int*)b) >> 3;
        // Asks for a size below the current count. reserve only allocates when the buffer pointer
        // is zero or the request exceeds capacity, so normally nothing moves.
        eox(b, *(int*)((int)(void*)b + 8) - num);
        int num3 = *(int*)b;
        var ptr = (CSpitfireSharedStream.DestructionPendingInfo*)((num2 * 8) + num3);
        // Moves the elements after the gap down over it: (count - num2 - num) elements of 8 bytes.
        // For example, with count 10, num2 2 and num 3, five elements move from index 5 to index
        // 2, and the count becomes 7.
        memmove((void*)ptr, (void*)(num * 8 + (int)(void*)ptr),
            (uint)(((((*(int*)((int)(void*)b + 8) << 3) - (int)(void*)ptr + num3) >> 3) - num) << 3));
        *(int*)((int)(void*)b + 8) = *(int*)((int)(void*)b + 8) - num;
        // Recomputed from the current buffer pointer rather than reused, so the result stays valid
        // even if eox moved the storage.
        return (CSpitfireSharedStream.DestructionPendingInfo*)((num2 * 8) + *(int*)b);
    }

    /// <summary>
    /// dtor
    /// </summary>
    internal static unsafe void eor(CWxPageMgr* b)
    {
        // Runs epd first, then releases the member arrays at offsets 24, 56 and 44 in that order.
        // epk also zeroes the node-info array's three fields.
        epd(b);
        epf((_CWxPageMgr_FreeLocInfos*)(void*)((int)(void*)b + 24));
        epk((_CWxPageMgr_NodeInfos*)(void*)((int)(void*)b + 56));
        eph((_CWxPageMgr_PageInfos*)(void*)((int)(void*)b + 44));
    }

    /// <summary>
    /// Release
    /// </summary>
    internal static unsafe void eov(_CWxPageMgr_NodeInfos* b)
    {
        epi(b);
    }

    /// <summary>
    /// Free
    /// </summary>
    internal static unsafe void eow(CSpitfireSharedStream.DestructionPendingInfo* p)
    {
        // Blocks whose address has bit 2 set are freed from 4 bytes earlier. For example, 0x2004
        // is passed to ivf as 0x2000, while 0x2008 is passed unchanged.
        var ppDestructionPendingInfo = p;
        if (((int)p & 4) != 0)
        {
            ppDestructionPendingInfo = (CSpitfireSharedStream.DestructionPendingInfo*)((int)(void*)p - 4);
        }
        ivf((void*)ppDestructionPendingInfo, 0);
    }

    /// <summary>
    /// reserve
    /// </summary>
    internal static unsafe void eox(CWxArray_DestructionPendingInfo* b, int nLen)
    {
        // Grows only when there is no buffer yet or the requested length exceeds the capacity at
        // offset 4. Otherwise the call does nothing, even for smaller requests.
        if (*(int*)b == 0 || nLen > *(int*)((int)(void*)b + 4))
        {
            int num = *(int*)((int)(void*)b + 8);
            // Never sizes below the current count, so shrinking requests cannot drop live
            // elements.
            if (nLen <= num)
            {
                nLen = num;
            }
            // Counts the significant bits of nLen/16. The new capacity is then 1 << (bits + 4):
            // the smallest power of two above nLen, and at least 16.
            var num2 = (uint)(nLen >> 4);
            var num3 = 0u;
            if (num2 != 0)
            {
                do
                {
                    num2 = num2 >> 1;
                    num3++;
                } while (num2 != 0);
            }
            // Worked values: nLen 15 gives 16, nLen 16 or 17 gives 32, and nLen 40 gives 64,
            // because 40 >> 4 is 2, which has two bits.
            nLen = 1 << (byte)(num3 + 4);
            var ptr = (CSpitfireSharedStream.DestructionPendingInfo*)ive((uint)(nLen << 3), (void*)0);
            // Elements are moved with a byte copy of count × 8 bytes; no per-element copy runs.
            // The old block is then freed through eow.
            memcpy((void*)ptr, (void*)*(int*)b, (uint)(*(int*)((int)(void*)b + 8) << 3));
            var ppDestructionPendingInfo = *(int*)b;
            if (ppDestructionPendingInfo != 0)
            {
                eow((CSpitfireSharedStream.DestructionPendingInfo*)ppDestructionPendingInfo);
            }
            *(int*)b = (int)ptr;
            *(int*)((int)(void*)b + 4) = nLen;
        }
    }

    /// <summary>
    /// insert
    /// </summary>
    internal static unsafe CSpitfireSharedStream.DestructionPendingInfo* eoy(CWxArray_DestructionPendingInfo* b, 
        CSpitfireSharedStream.DestructionPendingInfo* it, CSpitfireSharedStream.DestructionPendingInfo* rValue, int nRepeat)
    {
        // The insertion point is saved as an index before eox, because reserve may move the buffer
        // and invalidate it.
        var num = ((int)it - *(int*)b) >> 3;
        eox(b, nRepeat + *(int*)((int)(void*)b + 8));
        var destructionPendingInfo = *(int*)b;
        var ptr = (CSpitfireSharedStream.DestructionPendingInfo*)(destructionPendingInfo + (num * 8));
        // Shifts the tail right by nRepeat elements, moving (count - index) × 8 bytes, and epl
        // then fills the gap. For example, count 4, index 1 and nRepeat 2 move three elements to
        // indices 3 to 5, fill indices 1 and 2, and leave the count at 6.
        memmove((void*)((int)ptr + (nRepeat << 3)), (void*)ptr, (uint)((((*(int*)((int)(void*)b + 8) << 3) - (int)ptr + destructionPendingInfo) >> 3) << 3));
        epl(ptr, rValue, nRepeat);
        *(int*)((int)(void*)b + 8) = *(int*)((int)(void*)b + 8) + nRepeat;
        return (CSpitfireSharedStream.DestructionPendingInfo*)((num * 8) + *(int*)b);
    }

    /// <summary>
    /// insert
    /// </summary>
    internal static unsafe tagWXPFSTREAMHANDLE* epa(CWxArray_tagWXPFSTREAMHANDLE* b, tagWXPFSTREAMHANDLE* it, tagWXPFSTREAMHANDLE* rValue, int nRepeat)
    {
        // Same insert as eoy, with 32-byte elements: the index uses a shift by five and offsets
        // use × 32.
        int num = ((int)it - *(int*)b) >> 5;
        epn(b, nRepeat + *(int*)((int)(void*)b + 8));
        int num2 = *(int*)b;
        var ptr = (tagWXPFSTREAMHANDLE*)(num * 32 + num2);
        memmove((void*)((int)ptr + (nRepeat * 32)), (void*)ptr, (uint)((((*(int*)((int)(void*)b + 8) * 32) - (int)ptr + num2) >> 5) << 5));
        epm(ptr, rValue, nRepeat);
        *(int*)((int)(void*)b + 8) = *(int*)((int)(void*)b + 8) + nRepeat;
        return (tagWXPFSTREAMHANDLE*)((num * 32) + *(int*)b);
    }

    /// alloc
    internal static unsafe CWxPageMgr.CBucket* epb()
    {
        // Allocates 28 bytes and initializes the header that begins 8 bytes into the block, not at
        // the block start. The returned pointer is the block start.
        var val = (CWxPageMgr.CBucket*)@new(28u, (void*)0);
        var b = false;
        CWxPageMgr.CBucket* result;
        try
        {
            CWxPageMgr.CBucket* ptr;
            if (val != null)
            {
                // Both link fields point at the header itself and the field after them is zero.
                // This is the usual empty state of a circular doubly linked list.
                ptr = (CWxPageMgr.CBucket*)((int)val + 8);
                *(int*)((int)ptr + 4) = (int)ptr;
                *(int*)ptr = (int)ptr;
                *(int*)((int)ptr + 8) = 0;
                result = val;
            }
            else
            {
                result = null;
            }
            b = true;
        }
        finally
        {
            // b is set only after the body finishes, so the block is deleted only when an
            // exception leaves the try. A null result from @new simply returns null.
            if (!b)
            {
                delete((void*)val, 0);
            }
        }
        return result;
    }

    /// <summary>
    /// clear
    /// </summary>
    internal static unsafe void epi(_CWxPageMgr_NodeInfos* b)
    {
        // Frees only the array of bucket pointers through epp. The buckets those pointers refer to
        // are not touched.
        var ppCWxPageMgr_FreeLocBucket = *(int*)b;
        if (ppCWxPageMgr_FreeLocBucket != 0)
        {
            epp((CWxPageMgr.CBucket**)ppCWxPageMgr_FreeLocBucket);
            *(int*)b = 0;
        }
    }

    /// <summary>
    /// insert
    /// </summary>
    internal static unsafe _CWxPageMgr_NodeInfos* epj(_CWxPageMgr_NodeInfos* b, int nLength, CWxPageMgr.CBucket** rValue)
    {
        // epk empties the array first, so the insert at the end position starts from count 0. The
        // array then holds exactly nLength copies of *rValue.
        epk(b);
        epq(b, (CWxPageMgr.CBucket**)(*(int*)((int)(void*)b + 8) * 4 + *(int*)b), rValue, nLength);
        return b;
    }

    /// <summary>
    /// reset
    /// </summary>
    internal static unsafe void epk(_CWxPageMgr_NodeInfos* b)
    {
        // After epi frees the storage, all three fields (data, capacity and count) are zeroed. The
        // array is then fully empty, unlike after epi alone.
        epi(b);
        *(int*)b = 0;
        *(int*)((int)(void*)b + 4) = 0;
        *(int*)((int)(void*)b + 8) = 0;
    }

    /// <summary>
    /// reserve
    /// </summary>
    internal static unsafe void epn(CWxArray_tagWXPFSTREAMHANDLE* b, int nLen)
    {
        // Same growth rule as eox, with 32-byte elements. The old block is freed through epr.
        if (*(int*)b == 0 || nLen > *(int*)((int)(void*)b + 4))
        {
            int num = *(int*)((int)(void*)b + 8);
            if (nLen <= num)
            {
                nLen = num;
            }
            uint num2 = (uint)(nLen >> 4);
            var num3 = 0u;
            if (num2 != 0)
            {
                do
                {
                    num2 = num2 >> 1;
                    num3++;
                } while (num2 != 0);
            }
            nLen = 1 << (byte)(num3 + 4);
            var ptr = (tagWXPFSTREAMHANDLE*)ive((uint)(nLen * 32), (void*)0);
            memcpy((void*)ptr, (void*)*(int*)b, (uint)(*(int*)((int)(void*)b + 8) * 32));
            var ptr18Byte = *(int*)b;
            if (ptr18Byte != 0)
            {
                epr((tagWXPFSTREAMHANDLE*)ptr18Byte);
            }
            *(int*)b = (int)ptr;
            *(int*)((int)(void*)b + 4) = nLen;
        }
    }

    /// <summary>
    /// Free
    /// </summary>
    internal static unsafe void epp(CWxPageMgr.CBucket** p)
    {
        // Same bit-2 adjustment as eow: a pointer 4 past an 8-byte boundary is freed from the
        // boundary.
        var ppCWxPageMgr_FreeLocBucket = p;
        if (((int)p & 4) != 0)
        {
            ppCWxPageMgr_FreeLocBucket = (CWxPageMgr.CBucket**)(void*)((int)p - 4);
        }
        ivf((void*)ppCWxPageMgr_FreeLocBucket, 0);
    }

    /// <summary>
    /// insert
    /// </summary>
    internal static unsafe CWxPageMgr.CBucket** epq(_CWxPageMgr_NodeInfos* b, CWxPageMgr.CBucket** it, CWxPageMgr.CBucket** rValue, int nRepeat)
    {
        // Elements here are 4-byte pointers, so index and size arithmetic use a shift by two.
        int ppCWxPageMgr_FreeLocBucket = ((int)it - *(int*)b) >> 2;
        ept(b, nRepeat + *(int*)((int)(void*)b + 8));
        int num = *(int*)b;
        var ptr = (CWxPageMgr.CBucket**)(ppCWxPageMgr_FreeLocBucket * 4 + num);
        memmove((void*)((int)ptr + (nRepeat * 4)), (void*)ptr, (uint)((((*(int*)((int)(void*)b + 8) << 2) - (int)ptr + num) >> 2) << 2));
        eps(ptr, rValue, nRepeat);
        *(int*)((int)(void*)b + 8) = *(int*)((int)(void*)b + 8) + nRepeat;
        return (CWxPageMgr.CBucket**)((ppCWxPageMgr_FreeLocBucket * 4) + *(int*)b);
    }

    /// <summary>
    /// Free
    /// </summary>
    internal static unsafe void epr(tagWXPFSTREAMHANDLE* p)
    {
        var ppTagWXPFSTREAMHANDLE = p;
        if (((int)p & 4) != 0)
        {
            ppTagWXPFSTREAMHANDLE = (tagWXPFSTREAMHANDLE*)((int)p - 4);
        }
        ivf((void*)ppTagWXPFSTREAMHANDLE, 0);
    }

    /// <summary>
    /// blt
    /// </summary>
    internal static unsafe CWxPageMgr.CBucket** eps(CWxPageMgr.CBucket** pDst, CWxPageMgr.CBucket** r, int n)
    {
        // Copies the pointer value *r into each of n consecutive 4-byte slots and returns the
        // first slot. n of zero or less writes nothing.
        var result = pDst;
        if (n > 0)
        {
            var num = (uint)n;
            do
            {
                var ptr = pDst;
                pDst = (CWxPageMgr.CBucket**)((int)pDst + 4);
                // The null test is on the slot address, not on the value being copied.
                if (ptr != (void*)0)
                {
                    *(int*)ptr = *(int*)r;
                }
                num--;
            } while (num > 0);
        }
        return result;
    }

    /// <summary>
    /// reserve
    /// </summary>
    internal static unsafe void ept(_CWxPageMgr_NodeInfos* b, int nLen)
    {
        // Same growth rule as the other reserve helpers, with 4-byte elements. The old block is
        // freed through epp.
        if (*(int*)b == 0 || nLen > *(int*)((int)(void*)b + 4))
        {
            int num = *(int*)((int)(void*)b + 8);
            if (nLen <= num)
            {
                nLen = num;
            }
            var num2 = (uint)(nLen >> 4);
            var num3 = 0u;
            if (num2 != 0)
            {
                do
                {
                    num2 = num2 >> 1;
                    num3++;
                } while (num2 != 0);
            }
            nLen = 1 << (byte)(num3 + 4);
            var ptr = (CWxPageMgr.CBucket**)ive((uint)(nLen << 2), (void*)0);
            memcpy((void*)ptr, (void*)*(int*)b, (uint)(*(int*)((int)(void*)b + 8) << 2));
            var ppCWxPageMgr_FreeLocBucket = *(int*)b;
            if (ppCWxPageMgr_FreeLocBucket != 0)
            {
                epp((CWxPageMgr.CBucket**)ppCWxPageMgr_FreeLocBucket);
            }
            *(int*)b = (int)ptr;
            *(int*)((int)(void*)b + 4) = nLen;
        }
    }

    /// <summary>
    /// extractKey
    /// </summary>
    internal static unsafe uint epu(RBTreeExNodeT* b, CPageMgr** tKey, uint unSeed)
    {
        // Hashes the four bytes of the CPageMgr pointer stored at tKey, starting from unSeed.
        byte* ptr = (byte*)tKey;
        var num = unSeed;
        byte* ptr2 = (byte*)((long)tKey + 4);
        if (tKey != (CPageMgr**)ptr2)
        {
            do
            {
                // + binds tighter than ^, so each step is ((num × 214013 + 2531011) ^ (num << 5) ^
                // byte). The shift is done in 64 bits and the result is cut back to 32. For
                // example, seed 0 and a first byte of 0 give 2531011.
                num = (uint)((num * 214013) + 2531011 ^ ((long)num << 5) ^ *ptr);
                ptr++;
            } while (ptr != ptr2);
        }
        return num;
    }

    /// <summary>
    /// extractKey
    /// </summary>
    internal static unsafe uint epv(CWxPageMgr_HandleToNodeInfoMap* b, tagWXPFSTREAMHANDLE* tKey, uint unSeed)
    {
        // Same mixing step as epu, applied to all 32 bytes of the stream handle, so two handles
        // hash alike only through their full byte content.
        byte* ptr = (byte*)tKey;
        var num = unSeed;
        byte* ptr2 = (byte*)((int)tKey + 32);
        if (tKey != (tagWXPFSTREAMHANDLE*)ptr2)
        {
            do
            {
                num = (uint)((num * 214013) + 2531011 ^ ((long)num << 5) ^ *ptr);
                ptr++;
            } while (ptr != ptr2);
        }
        return num;
    }

    /// <summary>
    /// decodeVarint
    /// </summary>
    internal static unsafe byte* epw(ulong* punValue, byte* pabyBuffer)
    {
        // Decodes a little-endian varint. Each byte with the high bit set adds a 7-bit group and
        // continues; the first byte without it ends the value. The single byte 0x05 decodes to 5.
        var num2 = 0u;
        ulong num3 = 0uL;
        var b = *pabyBuffer;
        if ((b & 128) != 0)
        {
            do
            {
                // The added one makes each multi-byte form cover only values the shorter forms
                // cannot reach. For example, bytes 0x80 0x00 decode to ((0x00+1)&127) = 1 at shift
                // 0, giving 1 rather than 0. The term is widened to 64 bits before the shift, so
                // continuation bits beyond 32 also reach num3.
                num3 |= (ulong)(b + 1 & 127) << (int)num2;
                pabyBuffer++;
                num2 = num2 + 7u;
                b = *pabyBuffer;
            } while ((b & 128) != 0);
        }
        // The final byte's 7 bits go above all earlier groups. For example, 0x85 0x01 gives (0x86
        // & 127) = 6, plus 1 << 7, for 134.
        var r = (long)(b & 127) << (int)num2 | (long)num3;
        // Returns the address just past the terminating byte, so callers can decode the next value
        // from there.
        var ptr = pabyBuffer + 1;
        *(long*)punValue = r;
        return ptr;
    }

    /// __ctor
    [SpecialName]
    internal static unsafe CWxVariant* eqa(CWxVariant* b, IBlobReferencePtr* punkVal)
    {
        // itk runs on the variant first, then itl receives the raw interface pointer read from
        // offset 0 of punkVal.
        itk((tagVARIANT*)b);
        itl((tagVARIANT*)b, *(int*)punkVal);
        return b;
    }

    /// operator==
    [SpecialName]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool eqb(StreamHandleKey* x, StreamHandleKey* y)
    {
        // Keys are equal only when the 32-bit field at offset 0 matches and ejh reports the
        // handles at offset 4 equal. && skips ejh when the first fields differ.
        return (*(int*)x == *(int*)y && ejh((tagWXPFSTREAMHANDLE*)((int)(void*)x + 4), (tagWXPFSTREAMHANDLE*)((int)(void*)y + 4)) ? 1 : 0) != 0;
    }

    /// <summary>
    /// get_Value
    /// </summary>
    internal static unsafe IBlobReference* eqc(IBlobReferencePtr* b)
    {
        return (IBlobReference*)*(int*)b;
    }

    /// <summary>
    /// Error
    /// </summary>
    internal static unsafe int eqt(_com_error* b)
    {
        // Returns the 32-bit value stored at offset 4 of the error object.
        return *(int*)((int)(void*)b + 4);
    }

    /// <summary>
    /// Bstr
    /// </summary>
    internal static unsafe void equ(_bstr_t* b)
    {
        eqv(b);
    }

    /// <summary>
    /// Free
    /// </summary>
    internal static unsafe void eqv(_bstr_t* b)
    {
        // A null data pointer means nothing is held. Because the field is zeroed after release, a
        // second call does nothing.
        var data_T = (_bstr_t.Data_t*)*(int*)b;
        if (data_T != (_bstr_t.Data_t*)0)
        {
            eqw(data_T);
            *(int*)b = 0;
        }
    }

    /// <summary>
    /// Release
    /// </summary>
    internal static unsafe uint eqw(_bstr_t.Data_t* b)
    {
        // The reference count is at offset 8 of Data_t and is decremented atomically.
        var ptr = (_bstr_t.Data_t*)((int)(void*)b + 8);
        if (InterlockedDecrement((int*)ptr) == 0)
        {
            // At zero, the string storage is freed by eqx, the Data_t itself is deleted, and 0 is
            // returned.
            if (b != (_bstr_t.Data_t*)0)
            {
                eqx(b);
                delete(b);
            }
            return 0u;
        }
        // On the non-final path, the count is read back from the field rather than taken from the
        // decrement's result.
        return (uint)*(int*)ptr;
    }

    /// <summary>
    /// DeleteData
    /// </summary>
    internal static unsafe void eqx(_bstr_t.Data_t* b)
    {
        // Offset 0 holds a BSTR freed with SysFreeString; offset 4 holds a separately allocated
        // char buffer freed with delete. Either may be null.
        var bstrExcepInfo_bstrSource = (ushort*)*(int*)b;
        if (bstrExcepInfo_bstrSource != (ushort*)0)
        {
            SysFreeString(bstrExcepInfo_bstrSource);
        }
        var ptr = (char*)*(int*)((int)(void*)b + 4);
        if (ptr != (char*)0)
        {
            delete(ptr);
        }
    }

    /// __ctor
    [SpecialName]
    internal static unsafe _bstr_t* eqz(_bstr_t* b, ushort* bstr, [MarshalAs(UnmanagedType.U1)] bool fCopy)
    {
        _bstr_t.Data_t* ptr = null;
        // Data_t is 12 bytes: the BSTR at offset 0, the char buffer at 4 and the reference count
        // at 8, as era initializes them.
        var ptr2 = (_bstr_t.Data_t*)@new(12u);
        var b2 = false;
        try
        {
            if (ptr2 != (_bstr_t.Data_t*)0)
            {
                ptr = era(ptr2, bstr, fCopy);
                b2 = true;
            }
            else
            {
                ptr = (_bstr_t.Data_t*)(void*)0;
                b2 = true;
            }
        }
        finally
        {
            // b2 is set on both branches, so delete runs only when era throws. In that case the
            // exception keeps propagating, and the store below is not reached.
            if (!b2)
            {
                delete(ptr2);
            }
        }
        *(int*)b = (int)ptr;
        // A null here means the 12-byte allocation failed. The null is stored first, then a COM
        // error is raised with the fixed code.
        if (ptr == (_bstr_t.Data_t*)0)
        {
            _com_issue_error(-2147024882);
        }
        return b;
    }

    /// __ctor
    [SpecialName]
    internal static unsafe _bstr_t.Data_t* era(_bstr_t.Data_t* b, ushort* bstr, [MarshalAs(UnmanagedType.U1)] bool fCopy)
    {
        *(int*)((int)(void*)b + 4) = 0;
        *(int*)((int)(void*)b + 8) = 1;
        // With fCopy, the string is duplicated by byte length, so odd byte counts and embedded
        // nulls survive. Otherwise the given BSTR is stored as is and later freed by eqx.
        if (fCopy && bstr != (ushort*)0)
        {
            var num = SysAllocStringByteLen((sbyte*)bstr, SysStringByteLen(bstr));
            *(int*)b = num;
            // The failed copy's zero is already stored at offset 0, so eqx will find nothing to
            // free for it.
            if (num == 0)
            {
                _com_issue_error(-2147024882);
            }
        }
        else
        {
            *(int*)b = (int)bstr;
        }
        return b;
    }

    /// <summary>
    /// WxLengthToByteMismatch
    /// </summary>
    internal static unsafe uint WxLengthToByteMismatch(byte* pabyBuffer1, byte* pabyBuffer2, uint unBytes)
    {
        // Returns the number of leading bytes on which the two buffers agree, capped at unBytes.
        // For example, "abcX" and "abcY" with 4 bytes give 3, identical buffers give 4, and 0
        // bytes reads nothing.
        var pByte = pabyBuffer1;
        var ptr = (int)unBytes + (int)(void*)pabyBuffer1;
        if ((byte*)(void*)pabyBuffer1 < (long*)ptr)
        {
            // ptr2 is the distance from buffer 1 to buffer 2, so adding it to a position in buffer
            // 1 gives the matching byte in buffer 2.
            var ptr2 = (byte*)((int)(void*)pabyBuffer2 - (int)(void*)pabyBuffer1);
            while (*pByte == *(byte*)((int)(void*)ptr2 + (int)(void*)pByte))
            {
                pByte++;
                if ((long*)(void*)pByte >= (long*)ptr)
                {
                    break;
                }
            }
        }
        return (uint)((int)pByte - (int)(void*)pabyBuffer1);
    }

    /// <summary>
    /// dtor
    /// </summary>
    internal static unsafe void erd(CWxBitSet* b)
    {
        euq((CWxSharedUIntBufferBase*)b);
    }

    /// <summary>
    /// Records the owning bit set at offset 0 and the bit offset at 4. No bits are read or written
    /// here.
    /// </summary>
    internal static unsafe CWxBitSet.CBitLValue* erf(CWxBitSet* b, CWxBitSet.CBitLValue* c, uint unBitOffset)
    {
        *(int*)c = (int)b;
        *(int*)((int)c + 4) = (int)unBitOffset;
        return c;
    }

    /// <summary>
    /// dtor
    /// </summary>
    internal static unsafe void erg(CWxSharedUIntBuffer* b)
    {
        euq((CWxSharedUIntBufferBase*)b);
    }

    /// <summary>
    /// NormalizePageBuffer
    /// </summary>
    internal static unsafe void erp(CWxBTreePage* b, byte byMagnitude)
    {
        // The target size is 2^byMagnitude times the unit size at offset 20. For example, a unit
        // of 512 with magnitude 3 gives 4096. Magnitudes above 16 use a fixed ceiling instead.
        var num = (uint)(1 << byMagnitude) * (uint)(*(int*)((int)(void*)b + 20));
        if (byMagnitude > 16)
        {
            num = 134217728u;
        }
        // Only grows: the byte-count overload of erp runs only when the target exceeds the current
        // size at offset 12.
        if (num > (uint)*(int*)((int)(void*)b + 12))
        {
            erp(b, num);
        }
    }

    /// <summary>
    /// CalculatePagePowerOfTwoMagnitudeNeededToFitBytesForPackedItemsBytes
    /// </summary>
    internal static unsafe uint erq(CWxBTreePage* b, uint ulPackedItemsBytes)
    {
        // Finds the smallest m from 0 to 32 with 2^m × unit ≥ the packed size. For example, with a
        // unit of 512, 3000 bytes gives 3 (512, 1024 and 2048 fall short; 4096 fits). Sizes up to
        // one unit give 0.
        var b2 = 0u;
        var num = (uint)(*(int*)((int)(void*)b + 20));
        while ((b2 < 32) && (uint)((1 << (byte)b2) * num) < ulPackedItemsBytes)
        {
            b2++;
        }
        return b2;
    }

    /// <summary>
    /// GetLevel
    /// </summary>
    internal static unsafe int esa(CWxBTreePage* b)
    {
        // The level at offset 8 is zero for leaves, which is the test esb and esd use.
        return *(int*)((int)(void*)b + 8);
    }

    /// <summary>
    /// IsLeaf
    /// </summary>
    internal static unsafe int esb(CWxBTreePage* b)
    {
        if (*(int*)((int)(void*)b + 8) == 0)
        {
            return 1;
        }
        return 0;
    }

    /// <summary>
    /// GetLength
    /// </summary>
    internal static unsafe uint esc(CWxBTreePage* b)
    {
        // Offset 16 holds the entry count. esd, ese and esf all derive from it.
        return (uint)*(int*)((int)(void*)b + 16);
    }

    /// <summary>
    /// GetSeparatorsLength
    /// </summary>
    internal static unsafe uint esd(CWxBTreePage* b)
    {
        // On a non-leaf page, one entry has no separator. For example, length 5 at level 2 gives 4
        // separators, while a leaf of length 5 gives 5.
        return (uint)(*(int*)((int)(void*)b + 16) - (*(int*)((int)(void*)b + 8) != 0 ? 1 : 0));
    }

    /// <summary>
    /// IsEmpty
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool ese(CWxBTreePage* b)
    {
        if (*(int*)((int)(void*)b + 16) == 0)
        {
            return true;
        }
        return false;
    }

    /// <summary>
    /// GetChildrenLength
    /// </summary>
    internal static unsafe uint esf(CWxBTreePage* b)
    {
        // A non-leaf page's entries are its children, one more than its separators.
        return (uint)*(int*)((int)(void*)b + 16);
    }

    /// <summary>
    /// ~CWxBTreeNonUniqueCursorEx
    /// </summary>
    internal static unsafe void esj(CWxBTreeNonUniqueCursorEx* b)
    {
        eus((CWxRBTreeCursorEx*)b);
    }

    /// <summary>
    /// dtor
    /// </summary>
    internal static unsafe void esk(CWxSharedBuffer* b)
    {
        euo((CWxSharedBufferBase*)b);
    }

    /// <summary>
    /// GetMaxItemsByteLength
    /// </summary>
    internal static unsafe uint etb(CWxBTreeCursor* b)
    {
        return (uint)*(int*)((int)(void*)b + 4);
    }

    /// <summary>
    /// RefreshCurrentItem
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool etf(CWxBTreeCursor* b)
    {
        // True only when both flag bytes at offsets 72 and 73 are nonzero.
        if (*(byte*)((int)(void*)b + 72) != 0 && *(byte*)((int)(void*)b + 73) != 0)
        {
            return true;
        }
        return false;
    }

    /// <summary>
    /// GetAttachedCurrentItem
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool etg(CWxBTreeCursor* b)
    {
        // True only when both flag bytes at offsets 80 and 81 are zero.
        if (*(byte*)((int)(void*)b + 80) == 0 && *(byte*)((int)(void*)b + 81) == 0)
        {
            return true;
        }
        return false;
    }

    /// <summary>
    /// GetCurrentItem
    /// </summary>
    internal static unsafe int eti(CWxBTreeCursor* b, WXBTREEITEM* pItem)
    {
        *(sbyte*)((int)(void*)b + 28) = 0;
        // Clears the byte at offset 28 that etk sets to 1. b points 8 bytes into the cursor that
        // esv receives.
        var num = *(int*)((int)(void*)b + 24);
        // The range passed to esv starts at the value at offset 24 and extends by the byte count
        // at offset 12 divided by four. For example, 10 and 40 give 10 and 20.
        return esv((CWxBTreeCursor*)((int)(void*)b - 8), pItem, true, num, (int)((uint)*(int*)((int)(void*)b + 12) >> 2) + num);
    }

    /// <summary>
    /// FreeCurrentItem
    /// </summary>
    internal static unsafe int etk(CWxBTreeCursor* b)
    {
        // Marks the current item as freed by setting byte 28, and always returns 0.
        sbyte* c = (sbyte*)b + 28;
        *(byte*)c = 1;
        return 0;
    }

    internal static unsafe CPageMgr* etl(CWxBTreeCursor* b)
    {
        return (CPageMgr*)*(int*)((int)(void*)b + 16);
    }

    /// <summary>
    /// ~CWxBTreeStackCursor
    /// </summary>
    internal static unsafe void etn(CWxBTreeStackCursor* b)
    {
        euz((CWxBTreePageList*)b);
    }

    /// <summary>
    /// ~CWxBTreeStack
    /// </summary>
    internal static unsafe void eto(CWxBTreeStack* b)
    {
        evb((CWxBTreeStackArray*)b);
    }

    /// __ctor
    [SpecialName]
    internal static unsafe CWxString* etp(CWxString* b, sbyte* psz)
    {
        return eiw(b, psz, -1);
    }

    /// <summary>
    /// dtor
    /// </summary>
    internal static unsafe void etq(CWxArray_unsigned_int* b)
    {
        eum(b);
    }

    /// <summary>
    /// pop_back
    /// </summary>
    internal static unsafe void etr(CWxArray_unsigned_int* b)
    {
        // Removes the last 4-byte element by erasing the range [end - 4, end). The array must be
        // non-empty, since count 0 would put the range before the data.
        var num = *(int*)((int)(void*)b + 8) * 4 + *(int*)b - 4;
        evd(b, (uint*)num, (uint*)(num + 4));
    }

    /// <summary>
    /// insert
    /// </summary>
    internal static unsafe uint* ets(CWxArray_unsigned_int* b, uint* it, uint* rValue, int nRepeat)
    {
        // Same insert pattern for 4-byte elements. Here ptr is an index, not a pointer, and euk
        // writes the copies.
        var ptr = ((int)it - *(int*)b) >> 2;
        eul(b, nRepeat + *(int*)((int)(void*)b + 8));
        var num = *(int*)b;
        var ptr2 = ptr * 4 + num;
        memmove((void*)(ptr2 + (nRepeat << 2)), (void*)ptr2, (uint)((((*(int*)((int)(void*)b + 8) << 2) - ptr2 + num) >> 2) << 2));
        euk((uint*)ptr2, rValue, nRepeat);
        *(int*)((int)(void*)b + 8) = *(int*)((int)(void*)b + 8) + nRepeat;
        return (uint*)((ptr * 4) + *(int*)b);
    }

    /// __ctor
    [SpecialName]
    internal static unsafe CWxSharedBuffer* etu(CWxSharedBuffer* b, byte* handle)
    {
        // Releases whatever buffer was held, then stores the new handle and raises its count
        // through eun.
        euo((CWxSharedBufferBase*)b);
        *(int*)b = (int)handle;
        eun(b);
        return b;
    }

    /// __ctor
    [SpecialName]
    internal static unsafe CWxSharedBuffer* etu(CWxSharedBuffer* b, CWxSharedBuffer* r)
    {
        // The source handle is read and referenced before the old buffer is released, so copying
        // a buffer onto itself keeps the value alive.
        var num = *(int*)r;
        eun(r);
        euo((CWxSharedBufferBase*)b);
        *(int*)b = num;
        return b;
    }

    /// <summary>
    /// Clear
    /// </summary>
    internal static unsafe void etv(CWxSharedBufferBase* b)
    {
        euo(b);
    }

    /// <summary>
    /// dtor
    /// </summary>
    internal static unsafe void etw(CWxArray_BTREEENTRY* b)
    {
        euv(b);
    }

    /// <summary>
    /// insert
    /// </summary>
    internal static unsafe BTREEENTRY* etx(CWxArray_BTREEENTRY* b, BTREEENTRY* it, BTREEENTRY* rValue, int nRepeat)
    {
        // Same insert pattern with 8-byte BTREEENTRY elements; eut writes the copies.
        int num = ((int)it - *(int*)b) >> 3;
        euu(b, nRepeat + *(int*)((int)(void*)b + 8));
        int num2 = *(int*)b;
        int num3 = num * 8 + num2;
        memmove((void*)(num3 + (nRepeat << 3)), (void*)num3, (uint)((((*(int*)((int)(void*)b + 8) << 3) - num3 + num2) >> 3 << 3)));
        eut((BTREEENTRY*)num3, rValue, nRepeat);
        *(int*)((int)(void*)b + 8) = *(int*)((int)(void*)b + 8) + nRepeat;
        return (BTREEENTRY*)((num * 8) + *(int*)b);
    }

    /// <summary>
    /// dtor
    /// </summary>
    internal static unsafe void ety(CWxArray_CWxBTreePage* b)
    {
        euy(b);
    }

    /// <summary>
    /// pop_back
    /// </summary>
    internal static unsafe void etz(CWxArray_CWxBTreePage* b)
    {
        // Removes the last page by erasing the final 44-byte slot through evj. The array must be
        // non-empty.
        var num = *(int*)b + *(int*)((int)(void*)b + 8) * 44 - 44;
        evj(b, (CWxBTreePage*)num, (CWxBTreePage*)(num + 44));
    }

    /// <summary>
    /// insert
    /// </summary>
    internal static unsafe CWxBTreePage* eua(CWxArray_CWxBTreePage* b, CWxBTreePage* it, CWxBTreePage* rValue, int nRepeat)
    {
        // Pages are 44 bytes, which is not a power of two, so index and length use division and
        // multiplication by 44 instead of shifts.
        var ptr = (((int)it - *(int*)b) / 44);
        eux(b, nRepeat + *(int*)((int)(void*)b + 8));
        var num = *(int*)b;
        var ptr2 = ptr * 44 + num;
        // Moves (count - index) × 44 bytes up by nRepeat slots. euw then constructs copies of
        // *rValue in the gap through erj.
        memmove((void*)(ptr2 + (nRepeat * 44)), (void*)ptr2, (uint)(((*(int*)((int)(void*)b + 8) * 44 - ptr2 + num) / 44 * 44)));
        euw((CWxBTreePage*)ptr2, rValue, nRepeat);
        *(int*)((int)(void*)b + 8) = *(int*)((int)(void*)b + 8) + nRepeat;
        return (CWxBTreePage*)(ptr * 44 + *(int*)b);
    }

    /// <summary>
    /// ~CWxArray
    /// </summary>
    internal static unsafe void eub(CWxBTreePageList* b)
    {
        euz(b);
    }

    /// <summary>
    /// ~CWxArray
    /// </summary>
    internal static unsafe void euc(CWxPendingArray* b)
    {
        eva(b);
    }

    /// <summary>
    /// dtor
    /// </summary>
    internal static unsafe void eui(CWxBTreeStackArray* b)
    {
        evb(b);
    }

    /// <summary>
    /// blt
    /// </summary>
    internal static unsafe uint* euk(uint* pDst, uint* r, int n)
    {
        // Writes the value *r into each of n consecutive 4-byte slots and returns the first. n of
        // zero or less writes nothing.
        var ptr = pDst;
        if (n > 0)
        {
            var num = (uint)n;
            do
            {
                var ptr2 = pDst;
                pDst = (uint*)((int)pDst + 4);
                if (ptr2 != (uint*)0)
                {
                    *(int*)ptr2 = *(int*)r;
                }
                num--;
            } while (num > 0);
        }
        return ptr;
    }

    /// <summary>
    /// reserve
    /// </summary>
    internal static unsafe void eul(CWxArray_unsigned_int* b, int nLen)
    {
        // Same growth rule as the other reserve helpers, with 4-byte elements. Old storage is
        // freed through evc.
        if (*(int*)b == 0 || nLen > *(int*)((int)(void*)b + 4))
        {
            int num = *(int*)((int)(void*)b + 8);
            if (nLen <= num)
            {
                nLen = num;
            }
            var num2 = (uint)(nLen >> 4);
            var num3 = 0u;
            if (num2 != 0)
            {
                do
                {
                    num2 = num2 >> 1;
                    num3++;
                } while (num2 != 0);
            }
            nLen = 1 << (byte)(num3 + 4);
            var ptr = (uint*)ive((uint)(nLen << 2), (void*)0);
            memcpy((void*)ptr, (void*)*(int*)b, (uint)(*(int*)((int)(void*)b + 8) << 2));
            var num4 = *(int*)b;
            if (num4 != 0)
            {
                evc((uint*)num4);
            }
            *(int*)b = (int)ptr;
            *(int*)((int)(void*)b + 4) = nLen;
        }
    }

    /// <summary>
    /// clear
    /// </summary>
    internal static unsafe void eum(CWxArray_unsigned_int* b)
    {
        // Frees the storage and nulls the pointer; capacity and count are left unchanged.
        int num = *(int*)b;
        if (num != 0)
        {
            evc((uint*)num);
            *(int*)b = 0;
        }
    }

    /// <summary>
    /// AddRef
    /// </summary>
    internal static unsafe void eun(CWxSharedBuffer* b)
    {
        // Same counter location as enu: (handle - 8) rounded down to a multiple of 8.
        uint num = (uint)(*(int*)b);
        if (num != 0)
        {
            WxInterlockedAdd((uint*)(void*)(num - 8 & -8), 1);
        }
    }

    /// <summary>
    /// Clear
    /// </summary>
    internal static unsafe void euo(CWxSharedBufferBase* b)
    {
        // eve lowers the shared count and frees at zero. The handle is zeroed either way, so this
        // object no longer refers to the buffer.
        uint num = (uint)(*(int*)b);
        if (num != 0)
        {
            eve((byte*)(void*)num);
            *(int*)b = 0;
        }
    }

    /// <summary>
    /// AddRef
    /// </summary>
    internal static unsafe void eup(CWxSharedUIntBuffer* b)
    {
        uint num = (uint)(*(int*)b);
        if (num != 0)
        {
            WxInterlockedAdd((uint*)(void*)(num - 8 & -8), 1);
        }
    }

    /// <summary>
    /// dtor
    /// </summary>
    internal static unsafe void euq(CWxSharedUIntBufferBase* b)
    {
        // Same as euo but for uint buffers, releasing through evf.
        uint num = (uint)(*(int*)b);
        if (num != 0)
        {
            evf((uint*)num);
            *(int*)b = 0;
        }
    }

    /// <summary>
    /// reserve
    /// </summary>
    internal static unsafe void euu(CWxArray_BTREEENTRY* b, int nLen)
    {
        // Same growth rule with 8-byte elements; old storage is freed through evg.
        if (*(int*)b == 0 || nLen > *(int*)((int)(void*)b + 4))
        {
            int num = *(int*)((int)(void*)b + 8);
            if (nLen <= num)
            {
                nLen = num;
            }
            var num2 = (uint)(nLen >> 4);
            var num3 = 0u;
            if (num2 != 0)
            {
                do
                {
                    num2 = num2 >> 1;
                    num3++;
                } while (num2 != 0);
            }
            nLen = 1 << (byte)(num3 + 4);
            var num4 = (uint)(nLen << 3);
            var num5 = (BTREEENTRY*)ive(num4, (void*)0);
            memcpy((void*)num5, (void*)*(int*)b, (uint)(*(int*)((int)(void*)b + 8) << 3));
            var num7 = *(int*)b;
            if (num7 != 0)
            {
                evg((BTREEENTRY*)num7);
            }
            *(int*)b = (int)num5;
            *(int*)((int)(void*)b + 4) = nLen;
        }
    }

    /// <summary>
    /// clear
    /// </summary>
    internal static unsafe void euv(CWxArray_BTREEENTRY* b)
    {
        // Frees the entry storage through evg and nulls the pointer. Count and capacity keep their
        // values.
        uint num = (uint)(*(int*)b);
        if (num != 0)
        {
            evg((BTREEENTRY*)num);
            *(int*)b = 0;
        }
    }

    /// <summary>
    /// blt
    /// </summary>
    internal static unsafe CWxBTreePage* euw(CWxBTreePage* pDst, CWxBTreePage* r, int n)
    {
        // Copy-constructs *r into each of n consecutive 44-byte page slots through erj and returns
        // the first slot.
        var ptr = pDst;
        if (n > 0)
        {
            var num = (uint)n;
            do
            {
                var ptr2 = pDst;
                pDst = (CWxBTreePage*)((int)pDst + 44);
                var num2 = ptr2;
                var b = false;
                try
                {
                    if (ptr2 != null)
                    {
                        erj(ptr2, r);
                    }
                    b = true;
                }
                finally
                {
                    // If erj throws, the failing slot is passed to delete and the exception
                    // propagates. Slots already filled are left as they are.
                    if (!b)
                    {
                        delete((void*)num2, (void*)ptr2);
                    }
                }
                num--;
            } while (num > 0);
        }
        return ptr;
    }

    /// <summary>
    /// reserve
    /// </summary>
    internal static unsafe void eux(CWxArray_CWxBTreePage* b, int nLen)
    {
        // Growing moves pages with a byte copy of count × 44 bytes instead of per-page copying.
        // The old block is then freed through evi.
        if (*(int*)b == 0 || nLen > *(int*)((int)(void*)b + 4))
        {
            int num = *(int*)((int)(void*)b + 8);
            if (nLen <= num)
            {
                nLen = num;
            }
            var num2 = (uint)(nLen >> 4);
            var num3 = 0u;
            if (num2 != 0)
            {
                do
                {
                    num2 = num2 >> 1;
                    num3++;
                } while (num2 != 0);
            }
            nLen = 1 << (byte)(num3 + 4);
            var num4 = (uint)(nLen * 44);
            var num5 = (CWxBTreePage*)ive(num4, (void*)0);
            memcpy((void*)num5, (void*)*(int*)b, (uint)(*(int*)((int)(void*)b + 8) * 44));
            var num7 = *(int*)b;
            if (num7 != 0)
            {
                evi((CWxBTreePage*)num7);
            }
            *(int*)b = (int)num5;
            *(int*)((int)(void*)b + 4) = nLen;
        }
    }

    /// <summary>
    /// clear
    /// </summary>
    internal static unsafe void euy(CWxArray_CWxBTreePage* b)
    {
        uint num = (uint)(*(int*)b);
        if (num != 0)
        {
            // evh receives the element count from offset 8 before evi frees the block. Only the
            // data pointer is reset afterwards.
            evh((CWxBTreePage*)num, *(int*)((int)(void*)b + 8));
            evi((CWxBTreePage*)(void*)num);
            *(int*)b = 0;
        }
    }

    /// <summary>
    /// Free
    /// </summary>
    internal static unsafe void evc(uint* p)
    {
        var ptr = p;
        if (((int)p & 4) != 0)
        {
            ptr = (uint*)((int)p - 4);
        }
        ivf((void*)ptr, 0);
    }

    /// <summary>
    /// erase
    /// </summary>
    internal static unsafe uint* evd(CWxArray_unsigned_int* b, uint* first, uint* last)
    {
        // Same erase as the pointer overload of emv, with 4-byte elements. For example, erasing
        // indices 1 through 2 of 5 moves two elements down and leaves count 3.
        int num = ((int)last - (int)first) >> 2;
        int num2 = ((int)first - *(int*)b) >> 2;
        eul(b, *(int*)((int)(void*)b + 8) - num);
        int num3 = *(int*)b;
        var ptr = (uint*)(num2 * 4 + num3);
        memmove((void*)ptr, (void*)(num * 4 + (int)ptr), (uint)(((((*(int*)((int)(void*)b + 8) << 2) - (int)ptr + num3) >> 2) - num) << 2));
        *(int*)((int)(void*)b + 8) = *(int*)((int)(void*)b + 8) - num;
        return (uint*)((num2 * 4) + *(int*)b);
    }

    /// <summary>
    /// Release
    /// </summary>
    internal static unsafe void eve(byte* p)
    {
        // Atomically subtracts one from the counter below the data. Because the call's result
        // minus one is tested, that result is the count before the subtraction, so the free
        // happens only for the last reference.
        if (WxInterlockedAdd((uint*)(((int)p - 8) & -8), -1) - 1 == 0)
        {
            var ptr = p;
            if (((int)p & 4) != 0)
            {
                ptr = (byte*)((int)p - 4);
            }
            ivf((void*)ptr, 0);
        }
    }

    /// <summary>
    /// Release
    /// </summary>
    internal static unsafe void evf(uint* p)
    {
        // Same release as eve for uint buffers: the last reference frees the block, with the same
        // bit-2 adjustment of the address.
        if (WxInterlockedAdd((uint*)(((int)p - 8) & -8), -1) - 1 == 0)
        {
            var ptr = p;
            if (((int)p & 4) != 0)
            {
                ptr = (uint*)((int)p - 4);
            }
            ivf((void*)ptr, 0);
        }
    }
}
