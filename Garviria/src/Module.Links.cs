/*
 * Low-level helpers for link records and their containers, all working on raw 32-bit layouts
 * through fixed byte offsets. Two growable pointer arrays (data pointer at offset 0, capacity at
 * 4, count at 8) follow one pattern: Assign clears and then inserts, Insert reserves before
 * shifting the tail and filling, and Reserve reallocates to a power of two and frees the old
 * block. Link records are compared field by field in a fixed key order, searched linearly in
 * 40-byte-stride arrays, turned into managed Link objects, and recorded as old and new values in
 * change rows. Other helpers measure and compare packed table keys and GUIDs, keep shared
 * reference counts, and track recently used linker ids in a 1024-slot ring inside the link cache.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using Garviria.Base;
using Garviria.Data;

internal partial class Module
{
    /// <summary>
    /// Releases the array through fed and then zeroes its three words (data pointer, capacity,
    /// count), so a later reserve allocates afresh.
    /// </summary>
    public static unsafe void ClearBucketArray(ni* b)
    {
        fed(b);
        *(int*)b = 0;
        *(int*)((nint)b + 4) = 0;
        *(int*)((nint)b + 8) = 0;
    }

    public static unsafe void FreeBucketStorage(nd.CBucket** p)
    {
        nd.CBucket** storage = p;
        // A pointer with the 4 bit set is stepped back four bytes, so ivf receives the address
        // below it; other pointers pass unchanged.
        if (((nint)p & 4) != 0)
            storage = (nd.CBucket**)((nint)p - 4);
        ivf((void*)storage, 0);
    }

    public static unsafe ni* AssignBuckets(ni* b, int nLength, nd.CBucket** rValue)
    {
        ClearBucketArray(b);
        // After the clear, both the data pointer and the count are zero, so the computed end
        // position is 0 and InsertBuckets sees index 0; the array ends up holding exactly nLength
        // copies of *rValue.
        InsertBuckets(b, (nd.CBucket**)(*(int*)((nint)b + 8) * 4 + *(int*)b), rValue, nLength);
        return b;
    }

    public static unsafe nd.CBucket** InsertBuckets(ni* b, nd.CBucket** it, nd.CBucket** rValue, int nRepeat)
    {
        // The index is taken before ReserveBuckets because reserving may move the storage;
        // position and the returned pointer are rebuilt from the new base.
        int index = (int)(((nint)it - *(int*)b) >> 2);
        ReserveBuckets(b, nRepeat + *(int*)((nint)b + 8));
        int first = *(int*)b;
        nd.CBucket** position = (nd.CBucket**)(index * 4 + first);
        // Shifts the slots from position to the old end up by nRepeat slots, moving count*4 bytes
        // minus position's byte offset. Example: with count 3, inserting 2 at index 1 moves 8
        // bytes from slot 1 to slot 3; slots 1 and 2 are then filled and count becomes 5.
        memmove(
            (void*)(nRepeat * 4 + (nint)position),
            (void*)position,
            (uint)(((*(int*)((nint)b + 8) << 2) - (int)position + first) >> 2 << 2));
        FillBuckets(position, rValue, nRepeat);
        *(int*)((nint)b + 8) += nRepeat;
        return (nd.CBucket**)(index * 4 + *(int*)b);
    }

    /// <summary>
    /// Writes the 32-bit value at r into each of n consecutive slots starting at pDst and returns
    /// pDst; an n of zero or less writes nothing.
    /// </summary>
    public static unsafe nd.CBucket** FillBuckets(nd.CBucket** pDst, nd.CBucket** r, int n)
    {
        nd.CBucket** first = pDst;
        if (n > 0)
        {
            uint remaining = (uint)n;
            do
            {
                nd.CBucket** current = pDst;
                pDst = (nd.CBucket**)((nint)pDst + 4);
                if (current != null)
                    *(int*)current = *(int*)r;
                --remaining;
            }
            while (remaining > 0u);
        }
        return first;
    }

    public static unsafe void ReserveBuckets(ni* b, int nLen)
    {
        // Reallocates only when there is no storage yet or nLen exceeds the capacity at offset 4;
        // a request below the current count is raised to the count so no element is lost.
        if (*(int*)b == 0 || nLen > *(int*)((nint)b + 4))
        {
            int size = *(int*)((nint)b + 8);
            if (nLen <= size)
                nLen = size;
            // The new capacity is the smallest power of two above nLen, with a minimum of 16:
            // nLen>>4 is halved until zero and each step doubles 16. Example: 20 gives 20>>4 = 1,
            // so one step and a capacity of 32; 15 gives 16; 32 gives 64.
            int power = 0;
            for (nLen = nLen >> 4; nLen != 0; nLen = nLen >> 1)
                power += 1;
            nLen = 1 << (power + 4);
            nd.CBucket** storage = (nd.CBucket**)ive((uint)(nLen << 2), 0);
            // Copies the count (offset 8) slots out of the old block before freeing it; the
            // capacity is then stored at offset 4 while the count stays unchanged.
            memcpy((void*)storage, (void*)*(int*)b, (uint)(*(int*)((nint)b + 8) << 2));
            uint oldStorage = (uint)(*(int*)b);
            if (oldStorage != 0u)
                FreeBucketStorage((nd.CBucket**)oldStorage);
            *(int*)b = (int)storage;
            *(int*)((nint)b + 4) = nLen;
        }
    }

    /// <summary>
    /// Returns the sum of the 32-bit values at offsets 152 and 80 as an unsigned value.
    /// </summary>
    public static unsafe uint GetCommittedSize(mq* b)
    {
        if ((*(int*)((nint)b + 8) | 1) == 0)
            return 0u;
        else
            return (uint)(*(int*)((nint)b + 152) + *(int*)((nint)b + 80));
    }

    /// <summary>
    /// Ignores both arguments and always returns the same negative HRESULT constant.
    /// </summary>
    public static unsafe int CommitStream(mq* b, uint grfCommitFlags)
    {
        return unchecked((int)0x80004001);
    }

    public static unsafe int IsStreamWritable(mq* b)
    {
        int result;
        // Reports 1 when the byte at offset 152 is zero and 0 otherwise.
        if (*(byte*)((nint)b + 152) == 0)
            result = 1;
        else
            result = 0;
        return result;
    }

    /// <summary>
    /// Acts only on the part at offset 16, where NewNode builds the value.
    /// </summary>
    public static unsafe void DestroyNode(nd.CNode* b)
    {
        ffh((nn*)((nint)b + 16));
    }

    public static unsafe nd.CNode* NewNode(nn* rValue)
    {
        // Allocates 40 bytes and builds the value with eqd at offset 16. If eqd throws,
        // constructed is still false, so the finally block frees the block before the exception
        // propagates. A null allocation is returned as null.
        nd.CNode* node = (nd.CNode*)@new(40u, 0);
        bool constructed = false;
        try
        {
            if (node != null)
                eqd((nn*)((nint)node + 16), rValue);
            constructed = true;
        }
        finally
        {
            if (!constructed)
                delete((void*)node, 0);
        }
        return node;
    }

    public static unsafe nd.CBucket* NewBucket()
    {
        nd.CBucket* bucket = (nd.CBucket*)@new(28u, 0);
        bool constructed = false;
        try
        {
            if (bucket != null)
            {
                // The head at offset 8 gets both of its link words pointing at itself and its
                // third word zeroed, which is the self-linked empty state. The finally block frees
                // the 28-byte block only if this setup throws.
                nd.CBucket* head = (nd.CBucket*)((nint)bucket + 8);
                *(int*)((nint)head + 4) = (int)head;
                *(int*)head = (int)head;
                *(int*)((nint)head + 8) = 0;
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
                delete((void*)bucket, 0);
        }
        return bucket;
    }

    public static unsafe void ReleaseLinker(si* b)
    {
        fhr((ry*)b);
    }

    public static unsafe void DestroyCursor(sa* b)
    {
        elw((mn*)b);
    }

    public static unsafe void DestroyCursorImp(sb* b)
    {
        elw((mn*)b);
    }

    /// <summary>
    /// Returns *x raised to the power *y by repeated multiplication, e.g. 3 and 4 give 81; an
    /// exponent of zero gives 1.
    /// </summary>
    public static unsafe ulong RegionLength(sd* b, ulong* x, ulong* y)
    {
        ulong result = 1ul;
        ulong exponent = (ulong)(*(long*)y);
        if (0ul < exponent)
        {
            ulong factor = (ulong)(*(long*)x);
            ulong count = 0ul;
            do
            {
                result = factor * result;
                count = count + 1ul;
            }
            while (count < exponent);
        }
        return result;
    }

    public static unsafe void DestroyReference(sg* b)
    {
        ReleaseReference(b);
    }

    public static unsafe void ReleaseReference(sg* b)
    {
        // The word at b points to the object, and its counter sits at (target - 8) rounded down to
        // a multiple of 8; for example, target 0x1010 uses 0x1008.
        uint target = (uint)(*(int*)b);
        if (target != 0u)
        {
            // When WxInterlockedAdd's return value minus one is zero, the object is torn down with
            // fgz and deleted. In every non-null case the slot is then zeroed, so a repeated
            // release does nothing.
            if (WxInterlockedAdd((target - 8u) & 0xFFFFFFF8u, -1) - 1u == 0u)
            {
                int instance = *(int*)b;
                fgz(instance);
                delete((void*)instance, 0);
            }
            *(int*)b = 0;
        }
    }

    public static unsafe void AddReference(sg* b)
    {
        // Increments the same counter that ReleaseReference decrements; a null slot is left alone.
        uint target = (uint)(*(int*)b);
        if (target != 0u)
            WxInterlockedAdd((target - 8u) & 0xFFFFFFF8u, 1);
    }

    public static unsafe void DestroyAnnounceLinker(ry* b)
    {
        // Tears the parts down in this order: fid on the whole object, then the parts at offsets
        // 24, 56 (the bucket array, emptied via ClearLinkerBuckets) and 44.
        fid(b);
        fif((sl*)((nint)b + 24));
        ClearLinkerBuckets((sk*)((nint)b + 56));
        fih((sj*)((nint)b + 44));
    }

    public static unsafe void DestroyLinkDataMap(sk* b)
    {
        FreeLinkerBuckets(b);
    }

    public static unsafe ry.CBucket* NewLinkerBucket()
    {
        // Uses the same layout and failure handling as NewBucket, for the ry bucket type.
        ry.CBucket* bucket = (ry.CBucket*)@new(28u, 0);
        bool constructed = false;
        try
        {
            if (bucket != null)
            {
                ry.CBucket* head = (ry.CBucket*)((nint)bucket + 8);
                *(int*)((nint)head + 4) = (int)head;
                *(int*)head = (int)head;
                *(int*)((nint)head + 8) = 0;
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
                delete((void*)bucket, 0);
        }
        return bucket;
    }

    public static unsafe void FreeLinkerBuckets(sk* b)
    {
        // Frees the storage and zeroes only the data pointer; capacity and count keep their values
        // until ClearLinkerBuckets zeroes them.
        uint storage = (uint)(*(int*)b);
        if (storage != 0u)
        {
            FreeLinkerBucketStorage((ry.CBucket**)storage);
            *(int*)b = 0;
        }
    }

    public static unsafe sk* AssignLinkerBuckets(sk* b, int nLength, ry.CBucket** rValue)
    {
        // Works like AssignBuckets on the sk array: the clear makes the end position zero, so
        // nLength copies of *rValue become the whole content.
        ClearLinkerBuckets(b);
        InsertLinkerBuckets(b, (ry.CBucket**)(*(int*)((nint)b + 8) * 4 + *(int*)b), rValue, nLength);
        return b;
    }

    public static unsafe void ClearLinkerBuckets(sk* b)
    {
        FreeLinkerBuckets(b);
        *(int*)b = 0;
        *(int*)((nint)b + 4) = 0;
        *(int*)((nint)b + 8) = 0;
    }

    public static unsafe void FreeLinkerBucketStorage(ry.CBucket** p)
    {
        ry.CBucket** storage = p;
        // Applies the same address adjustment as FreeBucketStorage.
        if (((nint)p & 4) != 0)
            storage = (ry.CBucket**)((nint)p - 4);
        ivf((void*)storage, 0);
    }

    public static unsafe ry.CBucket** InsertLinkerBuckets(sk* b, ry.CBucket** it, ry.CBucket** rValue, int nRepeat)
    {
        // Mirrors InsertBuckets: the index is taken before reserving, the tail is shifted by
        // nRepeat slots, the gap is filled, the count is raised, and the pointer is rebuilt from
        // the possibly moved base.
        int index = (int)(((nint)it - *(int*)b) >> 2);
        ReserveLinkerBuckets(b, nRepeat + *(int*)((nint)b + 8));
        int first = *(int*)b;
        ry.CBucket** position = (ry.CBucket**)(index * 4 + first);
        memmove(
            (void*)(nRepeat * 4 + (nint)position),
            (void*)position,
            (uint)(((*(int*)((nint)b + 8) << 2) - (int)position + first) >> 2 << 2));
        FillLinkerBuckets(position, rValue, nRepeat);
        *(int*)((nint)b + 8) += nRepeat;
        return (ry.CBucket**)(index * 4 + *(int*)b);
    }

    public static unsafe uint HashKey(sm* b, uint* tKey, uint unSeed)
    {
        // Mixes the four bytes of *tKey, in memory order, into the seed; b is not read, so the
        // result depends only on the key and the seed.
        uint hash = unSeed;
        byte* current = (byte*)tKey;
        byte* end = (byte*)((nint)tKey + 4);
        if (current != end)
        {
            do
            {
                // For each byte, the new hash is (hash*0x343FD + 0x269EC3) XOR (hash<<5) XOR the
                // byte, all taken from the previous hash; in C#, shifts bind tighter than XOR and
                // looser than addition.
                hash = hash * 0x343FDu + 0x269EC3u ^ hash << 5 ^ *current;
                current = current + 1;
            }
            while (current != end);
        }
        return hash;
    }

    public static unsafe ry.CBucket** FillLinkerBuckets(ry.CBucket** pDst, ry.CBucket** r, int n)
    {
        // Works like FillBuckets, for the ry slot type.
        ry.CBucket** first = pDst;
        if (n > 0)
        {
            uint remaining = (uint)n;
            do
            {
                ry.CBucket** current = pDst;
                pDst = (ry.CBucket**)((nint)pDst + 4);
                if (current != null)
                    *(int*)current = *(int*)r;
                --remaining;
            }
            while (remaining > 0u);
        }
        return first;
    }

    public static unsafe void ReserveLinkerBuckets(sk* b, int nLen)
    {
        // Applies the same growth rule as ReserveBuckets: the smallest power of two above the
        // request, at least 16, and never below the current count.
        if (*(int*)b == 0 || nLen > *(int*)((nint)b + 4))
        {
            int size = *(int*)((nint)b + 8);
            if (nLen <= size)
                nLen = size;
            int power = 0;
            for (nLen = nLen >> 4; nLen != 0; nLen = nLen >> 1)
                power += 1;
            nLen = 1 << (power + 4);
            ry.CBucket** storage = (ry.CBucket**)ive((uint)(nLen << 2), 0);
            memcpy((void*)storage, (void*)*(int*)b, (uint)(*(int*)((nint)b + 8) << 2));
            uint oldStorage = (uint)(*(int*)b);
            if (oldStorage != 0u)
                FreeLinkerBucketStorage((ry.CBucket**)oldStorage);
            *(int*)b = (int)storage;
            *(int*)((nint)b + 4) = nLen;
        }
    }

    /// <summary>
    /// Stores the page manager pointer word and *y as the two words that TableDocumentsEqual
    /// compares; both must match for equality.
    /// </summary>
    public static unsafe rz* InitTableDocument(rz* b, CPageMgr** x, uint* y)
    {
        *(int*)b = *(int*)x;
        *(int*)((nint)b + 4) = *(int*)y;
        return b;
    }

    public static unsafe sa* ConstructCursor(sa* b, mn* x, uint* y)
    {
        fix(b, x, y);
        return b;
    }

    public static unsafe sb* ConstructCursorImp(sb* b, sa* x, CInode.INODEIMP** y)
    {
        fiy(b, x, y);
        return b;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool TableDocumentsEqual(rz* x, rz* y)
    {
        return *(int*)x == *(int*)y && *(int*)((nint)x + 4) == *(int*)((nint)y + 4);
    }

    /// <summary>
    /// Returns the byte length of a packed signed value, read from its leading bits MSB first
    /// across bytes. If the first two bits differ the length is 1; otherwise it is the length of
    /// the run of identical leading bits. Example: 0xE0 (1110…) stops at bit 3 and returns 3, 0x20
    /// (0010…) returns 2, and 0x80 and 0x40 return 1.
    /// </summary>
    public static unsafe uint _TablePackedBytesSignedV(byte* pabyBuffer)
    {
        uint count = 1u;
        byte lead = *pabyBuffer;
        if ((lead & 0x80) != 0)
        {
            if ((lead & 0x40) != 0)
            {
                do
                {
                    // Bit number count lives in byte count>>3 at mask 1<<(7 - count%8), so the run
                    // can continue into following bytes.
                    ++count;
                }
                while (((1 << (7 - ((int)count & 7))) & pabyBuffer[count >> 3]) != 0);
            }
        }
        else if ((lead & 0x40) == 0)
        {
            do
            {
                ++count;
            }
            while (((1 << (7 - ((int)count & 7))) & pabyBuffer[count >> 3]) == 0);
        }
        return count;
    }

    public static unsafe int _TableCompareSignedV(byte** pabyBuffer1, byte** pabyBuffer2)
    {
        byte* first = *pabyBuffer1;
        uint firstLength = _TablePackedBytesSignedV(first);
        byte* second = *pabyBuffer2;
        uint secondLength = _TablePackedBytesSignedV(second);
        uint length;
        if (firstLength < secondLength)
            length = firstLength;
        else
            length = secondLength;
        // Compares only the shorter of the two lengths, so a value equal to the start of a longer
        // one gives 0; each buffer pointer still advances by its own length.
        int result = memcmp((void*)first, (void*)second, length);
        *pabyBuffer1 = *pabyBuffer1 + firstLength;
        *pabyBuffer2 = *pabyBuffer2 + secondLength;
        return result;
    }

    public static unsafe byte* TableUnpack(_GUID* pguidValue, byte* pabyBuffer)
    {
        // Reads the GUID fields in order (4 bytes, two 2-byte fields, then 8 bytes) through foz,
        // foy, foy and exe. Each call is given an end 20 bytes past its own start, and the
        // returned pointer follows the last field.
        pabyBuffer = foz((uint*)pguidValue, pabyBuffer, pabyBuffer + 20);
        pabyBuffer = foy((ushort*)((nint)pguidValue + 4), pabyBuffer, pabyBuffer + 20);
        pabyBuffer = foy((ushort*)((nint)pguidValue + 6), pabyBuffer, pabyBuffer + 20);
        return exe((ulong*)((nint)pguidValue + 8), pabyBuffer, pabyBuffer + 20);
    }

    public static unsafe int TableCompare(_GUID* pGuid, byte** pabyBuffer1, byte** pabyBuffer2)
    {
        // All four fields are compared and both buffers advanced by the full 16 bytes before a
        // result is chosen, so the cursors pass the whole GUID even when the first field differs;
        // the first nonzero field result wins.
        int data1 = memcmp((void*)*pabyBuffer1, (void*)*pabyBuffer2, 4u);
        *pabyBuffer1 = *pabyBuffer1 + 4;
        *pabyBuffer2 = *pabyBuffer2 + 4;
        int data2 = memcmp((void*)*pabyBuffer1, (void*)*pabyBuffer2, 2u);
        *pabyBuffer1 = *pabyBuffer1 + 2;
        *pabyBuffer2 = *pabyBuffer2 + 2;
        int data3 = memcmp((void*)*pabyBuffer1, (void*)*pabyBuffer2, 2u);
        *pabyBuffer1 = *pabyBuffer1 + 2;
        *pabyBuffer2 = *pabyBuffer2 + 2;
        int data4 = memcmp((void*)*pabyBuffer1, (void*)*pabyBuffer2, 8u);
        *pabyBuffer1 = *pabyBuffer1 + 8;
        *pabyBuffer2 = *pabyBuffer2 + 8;
        if (data1 != 0)
            return data1;
        if (data2 != 0)
            return data2;
        if (data3 != 0)
            return data3;
        else
            return data4;
    }

    /// <summary>
    /// Unsigned three-way comparison giving -1, 0 or 1.
    /// </summary>
    public static int CompareULONGs(uint ul1, uint ul2)
    {
        int result = -1;
        if (ul1 > ul2)
            result = 1;
        else if (ul1 >= ul2)
            result = 0;
        return result;
    }

    public static unsafe CLinkData* MakeReverseLinkData(CLinkData* b, CLinkData* c)
    {
        // Fills c from b through ejs, with the values at offsets 20 and 4 traded into each other's
        // argument positions. The type at offset 8 is negated (1 becomes -1, still within
        // IsLinkTypeValid's range) and GUID_NULL is passed as the GUID. The name and sort key
        // fields are passed by address.
        ejs(c, (uint)(*(int*)((nint)b + 20)), -*(int*)((nint)b + 8), (dq*)((nint)b + 12), (dq*)((nint)b + 16), (uint)(*(int*)((nint)b + 4)), GUID_NULL);
        return c;
    }

    public static unsafe int CompareLinkData(CLinkData* b, CLinkData* that)
    {
        // Key order: offset 4 (unsigned), the type at 8 by subtraction, the name at 12 via
        // TableStringCompare, offset 20 (unsigned), then the 16-byte GUID at 24. The sort key at
        // 16 is not compared; LookupItemLink checks it separately.
        int result = CompareULONGs((uint)(*(int*)((nint)b + 4)), (uint)(*(int*)((nint)that + 4)));
        if (result == 0)
        {
            result = *(int*)((nint)b + 8) - *(int*)((nint)that + 8);
            if (result == 0)
            {
                result = TableStringCompare((dq*)((nint)b + 12), (dq*)((nint)that + 12));
                if (result == 0)
                {
                    result = CompareULONGs((uint)(*(int*)((nint)b + 20)), (uint)(*(int*)((nint)that + 20)));
                    if (result == 0)
                    {
                        result = memcmp((void*)((nint)b + 24), (void*)((nint)that + 24), 16u);
                    }
                }
            }
        }
        return result;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool IsLinkDataValid(CLinkData* b)
    {
        // A link is valid only with a nonzero value at offset 20 and a type from -2 to 2.
        return *(int*)((nint)b + 20) != 0 && IsLinkTypeValid(b);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool IsLinkTypeValid(CLinkData* b)
    {
        int type = *(int*)((nint)b + 8);
        return type >= -2 && type <= 2;
    }

    public static unsafe int CompareLinkedLinkData(WxCompareLinked* b, CLinkData* link1, CLinkData* link2)
    {
        // Orders first by the value at offset 20 and only then by the full key order of
        // CompareLinkData.
        int result = CompareULONGs((uint)(*(int*)((nint)link1 + 20)), (uint)(*(int*)((nint)link2 + 20)));
        if (result != 0)
            return result;
        return CompareLinkData(link1, link2);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool NonAutomaticActiveStrongLinksToItemExist(lu* aLinks)
    {
        int offset = 0;
        // The array keeps its element pointer at offset 0 and its count at offset 8, with 40-byte
        // elements. Returns true at the first valid link whose type is negative and for which fjf
        // returns false.
        for (uint index = 0u; index < (uint)(*(int*)((nint)aLinks + 8)); ++index)
        {
            CLinkData* link = (CLinkData*)(offset + *(int*)aLinks);
            if (IsLinkDataValid(link)
                && *(int*)((nint)link + 8) < 0
                && !fjf(link))
                return true;
            offset += 40;
        }
        return false;
    }

    public static unsafe int LookupItemLink(CLinkData* rLink, lu* raLinks, [MarshalAs(UnmanagedType.U1)] bool bIgnoreSortKeys)
    {
        int offset = 0;
        // A linear search that returns the index of the first element equal under CompareLinkData
        // whose sort key at 16 also matches by ebo, unless bIgnoreSortKeys skips that check. A key
        // match with a different sort key keeps the search going, and no match gives -1.
        for (int index = 0; index < *(int*)((nint)raLinks + 8); ++index)
        {
            CLinkData* link = (CLinkData*)(*(int*)raLinks + offset);
            if (CompareLinkData(rLink, link) == 0)
            {
                if (bIgnoreSortKeys)
                    return index;
                if (ebo((dq*)((nint)rLink + 16), (dq*)((nint)link + 16)) == 0)
                    return index;
            }
            offset += 40;
        }
        return -1;
    }

    public static unsafe Link* CreateLink(CLinkData* b, Link* c, Database pDatabase)
    {
        // The value at offset 20 picks the link target: uint.MaxValue means the database root
        // item, any other nonzero value is mapped with InternalToItemId, and zero falls back to
        // looking up the GUID at offset 24. In every case the name (offset 12) and sort key
        // (offset 16) are read as null-terminated UTF-16 strings.
        uint linkerItemId = (uint)(*(int*)((nint)b + 20));
        if (linkerItemId == uint.MaxValue)
        {
            string sortKey = new string((char*)*(int*)((nint)b + 16));
            string name = new string((char*)*(int*)((nint)b + 12));
            *c = new Link((LinkType)(*(int*)((nint)b + 8)), name, new SortKey(sortKey), pDatabase.RootItem);
            return c;
        }
        if (linkerItemId != 0u)
        {
            ItemId itemId = InternalToItemId(pDatabase, linkerItemId);
            int sortKeyText = *(int*)((nint)b + 16);
            string name = new string((char*)*(int*)((nint)b + 12));
            *c = new Link((LinkType)(*(int*)((nint)b + 8)), name, new SortKey(new string((char*)sortKeyText)), itemId);
            return c;
        }
        Guid guid = ManageGuid(*(_GUID*)((nint)b + 24));
        string guidSortKey = new string((char*)*(int*)((nint)b + 16));
        string guidName = new string((char*)*(int*)((nint)b + 12));
        *c = new Link((LinkType)(*(int*)((nint)b + 8)), guidName, new SortKey(guidSortKey), pDatabase.GetItemId(guid));
        return c;
    }

    public static unsafe int TableLinkDataCompare(CLinkType* b, WXBTREEITEM* pItem1, WXBTREEITEM* pItem2, int bKeysOnly)
    {
        // Uses the same key order as CompareLinkData, but compares the name with ebo; the sort key
        // at 16 joins only when bKeysOnly is zero and every other key ties. Returns 1 when equal,
        // 2 when pItem1 is greater and 0 when it is less; e.g. with equal offset-4 values, type 1
        // against type -1 gives 2.
        int result = CompareULONGs((uint)(*(int*)((nint)pItem1 + 4)), (uint)(*(int*)((nint)pItem2 + 4)));
        if (result == 0)
        {
            result = *(int*)((nint)pItem1 + 8) - *(int*)((nint)pItem2 + 8);
            if (result == 0)
            {
                result = ebo((dq*)((nint)pItem1 + 12), (dq*)((nint)pItem2 + 12));
                if (result == 0)
                {
                    result = CompareULONGs((uint)(*(int*)((nint)pItem1 + 20)), (uint)(*(int*)((nint)pItem2 + 20)));
                    if (result == 0)
                    {
                        result = memcmp((void*)((nint)pItem1 + 24), (void*)((nint)pItem2 + 24), 16u);
                        if (bKeysOnly == 0 && result == 0)
                            result = ebo((dq*)((nint)pItem1 + 16), (dq*)((nint)pItem2 + 16));
                        if (result == 0)
                            return 1;
                    }
                }
            }
        }
        if (result > 0)
            return 2;
        else
            return 0;
    }

    public static unsafe int TableCLinkDataCompare(CDanglingLinkType* b, WXBTREEITEM* pItem1, WXBTREEITEM* pItem2, int bKeysOnly)
    {
        // The keys are the 16-byte GUID at offset 4, then the unsigned value at 20, with the same
        // 0/1/2 result convention as TableLinkDataCompare.
        int result = memcmp((void*)((nint)pItem1 + 4), (void*)((nint)pItem2 + 4), 16u);
        if (result == 0)
        {
            result = CompareULONGs((uint)(*(int*)((nint)pItem1 + 20)), (uint)(*(int*)((nint)pItem2 + 20)));
            if (result == 0)
                return 1;
        }
        if (result > 0)
            return 2;
        else
            return 0;
    }

    public static unsafe int DanglingLinkFromTableBuffer(CDanglingLinkType* b, WXBTREEITEM* pItemToPack, byte* pabyBuffer, byte* pabyBufferEnd, int bKeysOnly)
    {
        // Fills the item in key order: the GUID at offset 4 via TableUnpack, then the value at 20
        // via exd from the position right after it; always returns 0.
        byte* position = TableUnpack((_GUID*)((nint)pItemToPack + 4), pabyBuffer);
        exd((uint*)((nint)pItemToPack + 20), position);
        return 0;
    }

    public static unsafe void InitializeLinkQueue(LinkCache* b)
    {
        // The cache holds 1024 id slots (4096 bytes), the next write index at 4096, and the queue
        // at 4100.
        LinkCache* queue = (LinkCache*)((nint)b + 4100);
        fmt((sr*)queue);
    }

    public static unsafe void RemoveLinkCacheEntry(LinkCache* b, CLinkData* pEntryToRemove)
    {
        fkl((ss*)((nint)b + 4100), pEntryToRemove);
    }

    public static unsafe void MarkRecentlyUsed(LinkCache* b, uint unLinkerItemId)
    {
        int* slots = (int*)b;
        // The slot just before the write index is the most recent entry, with wrapping via & 0x3FF
        // (index 0 checks slot 1023); if it already holds the id, nothing changes.
        if (slots[(*(int*)((nint)b + 4096) - 1) & 0x3FF] != (int)unLinkerItemId)
        {
            // Otherwise the id's first older copy is zeroed, the id is written at the write index,
            // and the index advances modulo 1024. Example: with index 5 and id 9 found in slot 2,
            // slot 2 becomes 0, slot 5 becomes 9 and the index becomes 6; whatever slot 5 held is
            // dropped.
            for (uint i = 0u; i < 1024u; ++i)
            {
                if (slots[i] == (int)unLinkerItemId)
                {
                    slots[i] = 0;
                    break;
                }
            }
            slots[*(int*)((nint)b + 4096)] = (int)unLinkerItemId;
            *(int*)((nint)b + 4096) = (*(int*)((nint)b + 4096) + 1) & 0x3FF;
        }
    }

    public static unsafe int FetchCachedLinks(LinkCache* rCache, lu* aLinks, uint unLinkerItemId, IWxBTreeCursor* pBTree, [MarshalAs(UnmanagedType.U1)] bool bRemoveAsFound)
    {
        // With bRemoveAsFound, the work goes to fkn on the queue and its result is returned.
        if (bRemoveAsFound)
            return fkn((ss*)((nint)rCache + 4100), aLinks, unLinkerItemId, pBTree, bRemoveAsFound);
        // Otherwise, a hit from fki refreshes the id's recency, while a miss runs fkq with the
        // B-tree cursor and then fki again; this path always returns 0.
        if (fki(rCache, aLinks, unLinkerItemId))
            MarkRecentlyUsed(rCache, unLinkerItemId);
        else
        {
            fkq(rCache, unLinkerItemId, pBTree);
            fki(rCache, aLinks, unLinkerItemId);
        }
        return 0;
    }

    public static unsafe void UpdateItemChangeCollection(ArrayList pChangeData, ItemId pItemId, lu* paOldLinks, lu* paNewLinks)
    {
        Database pDatabase = pItemId.Database;
        uint unId = ((SpitfireItemId)pItemId.DatabaseItemId).m_unFolderEntryNumber;
        // Finds the row whose item id equals pItemId and appends a new row when none matches;
        // ArrayList.Add returns the new index.
        int i = 0;
        for (; i < pChangeData.Count; ++i)
        {
            Row row = (Row)pChangeData[i];
            if (object.Equals(pItemId, row[Item.FieldItemId]))
                break;
        }
        if (i >= pChangeData.Count)
        {
            Row newRow = new Row();
            newRow[Item.FieldItemId, ValueInstance.V1] = pItemId;
            i = pChangeData.Add(newRow);
        }
        Row pairOrItem = (Row)pChangeData[i];
        object pOldValueObj = pairOrItem[Item.FieldLinks, ValueInstance.V1];
        // The V1 (old) value is set only while it is still null or DBNull, so across repeated
        // calls the first recorded old links are kept.
        if (pOldValueObj == null || pOldValueObj == DBNull.Value)
        {
            if (paOldLinks != null)
            {
                // The local id is unId when ActiveStrongReverseLinksToItemExist returns true, and
                // 0 otherwise.
                LocalItemId.SetLocalItemId(pairOrItem, ValueInstance.V1, ActiveStrongReverseLinksToItemExist(paOldLinks) ? unId : 0u);
                pairOrItem[Item.FieldLinks, ValueInstance.V1] = ManageLinkArray(pDatabase, paOldLinks);
            }
        }
        // V2 (new) is overwritten on every call; null new links record an empty Link array with a
        // local id of 0.
        if (paNewLinks == null)
        {
            Link[] links = new Link[0];
            pairOrItem[Item.FieldLinks, ValueInstance.V2] = links;
            LocalItemId.SetLocalItemId(pairOrItem, ValueInstance.V2, 0u);
        }
        else
        {
            pairOrItem[Item.FieldLinks, ValueInstance.V2] = ManageLinkArray(pDatabase, paNewLinks);
            LocalItemId.SetLocalItemId(pairOrItem, ValueInstance.V2, ActiveStrongReverseLinksToItemExist(paNewLinks) ? unId : 0u);
        }
    }

    public static unsafe void DestroyMapIterator(mp* b)
    {
        fmn(b);
    }

    /// <summary>
    /// Zeroes the three words, so the count at offset 8 reads 0 and the loops above treat the array
    /// as empty.
    /// </summary>
    public static unsafe lu* InitLinkArray(lu* b)
    {
        *(int*)b = 0;
        *(int*)((nint)b + 4) = 0;
        *(int*)((nint)b + 8) = 0;
        return b;
    }
}
