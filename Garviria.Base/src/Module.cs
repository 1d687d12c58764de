internal partial class Module {
    /// <summary>
    /// Clears the array header: evw releases the element buffer, then the three header words are
    /// zeroed. In this header, offset 0 holds the buffer pointer, offset 4 the capacity and offset
    /// 8 the element count. After the call the array is empty and holds no buffer.
    /// </summary>
    public static unsafe void evy(rk* b) {
        evw(b);
        *(int*)b = 0;
        *(int*)((nint)b + 4) = 0;
        *(int*)((nint)b + 8) = 0;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe qs.CNode* evz(qs.CNode* b, qu* rValue) {
        // The node's value part begins 12 bytes into the node, after the fields that come first in
        // it; ewa fills it from rValue.
        ewa((qu*)((nint)b + 12), rValue);
        return b;
    }

    public static unsafe void ewc(qs.CBucket** p) {
        qs.CBucket** b = p;
        // A pointer with the 4 bit set is moved back 4 bytes before it goes to hfx, so the address
        // freed differs from the one handed out. The same rule appears in fao and fbj.
        if (((nint)p & 4) != 0) {
            b = (qs.CBucket**)((nint)p - 4);
        }

        hfx((void*)b, 0);
    }

    public static unsafe qs.CBucket** ewd(rk* b, qs.CBucket** it, qs.CBucket** rValue, int nRepeat) {
        // The insertion point is turned into an element index before ewf runs, because growing may
        // move the buffer and leave the old iterator pointing into freed memory.
        int index = (int)((nint)it - *(int*)b >> 2);
        ewf(b, nRepeat + *(int*)((nint)b + 8));
        int data = *(int*)b;
        qs.CBucket** position = (qs.CBucket**)(index * 4 + data);
        // Shifts the tail up by nRepeat slots to open a gap; memmove is needed because the regions
        // overlap. The byte count works out to (count - index) * 4: with count 5 and index 2, 12
        // bytes move up by nRepeat * 4.
        memmove((void*)(nRepeat * 4 + (nint)position), (void*)position, (uint)(int)((*(int*)((nint)b + 8) << 2) - (nint)position + data >> 2 << 2));
        // The gap is filled first and the count is raised afterwards. The returned pointer is
        // rebuilt from the current buffer so that it points at the first inserted element.
        ewe(position, rValue, nRepeat);
        *(int*)((nint)b + 8) = *(int*)((nint)b + 8) + nRepeat;
        return (qs.CBucket**)(index * 4 + *(int*)b);
    }

    /// <summary>
    /// Writes n copies of the 4-byte value at r into consecutive slots starting at pDst and returns
    /// pDst. When n is zero or negative, nothing is written. A null destination slot is stepped
    /// over without being written.
    /// </summary>
    public static unsafe qs.CBucket** ewe(qs.CBucket** pDst, qs.CBucket** r, int n) {
        qs.CBucket** first = pDst;
        if (n > 0) {
            uint remaining = (uint)n;
            do {
                qs.CBucket** current = pDst;
                pDst = (qs.CBucket**)((nint)pDst + 4);
                if (current != null) {
                    *(int*)current = *(int*)r;
                }

                remaining--;
            } while (remaining > 0u);
        }

        return first;
    }

    public static unsafe void ewf(rk* b, int nLen) {
        // Reallocates only when there is no buffer yet or nLen is more than the capacity. The
        // request is first raised to the current count, so the buffer can never shrink below the
        // elements it holds.
        if (*(int*)b == 0 || nLen > *(int*)((nint)b + 4)) {
            int count = *(int*)((nint)b + 8);
            if (nLen <= count) {
                nLen = count;
            }

            // Rounds capacity to the smallest 16·2^k strictly above the request. For 100 the steps
            // are 100>>4=6, three shifts to reach zero, and 1<<7 = 128. For 15 the result is 16,
            // and for 16 it is 32.
            nLen >>= 4;
            int bits = 0;
            while (nLen != 0) {
                nLen >>= 1;
                bits++;
            }

            nLen = 1 << bits + 4;
            qs.CBucket** data = (qs.CBucket**)hfw((uint)(nLen << 2), 0);
            // Only the used count*4 bytes are copied over, and the old block is freed afterwards.
            // Iterators into the old buffer are invalid from this point on.
            memcpy((void*)data, (void*)*(int*)b, (uint)(*(int*)((nint)b + 8) << 2));
            uint oldData = (uint)(*(int*)b);
            if (oldData != 0u) {
                ewc((qs.CBucket**)oldData);
            }

            *(int*)b = (int)data;
            *(int*)((nint)b + 4) = nLen;
        }
    }

    public static unsafe qt* ewg(qt* b, lf* x, qv* y) {
        ewj(b, x, y);
        return b;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe qu* ewh(qu* b, qt* rPair) {
        *(int*)b = *(int*)rPair;
        *(int*)((nint)b + 4) = *(int*)((nint)rPair + 4);
        // The third word is copied first, and evi is then applied to the copy in place; the first
        // two words are plain copies.
        qu* second = (qu*)((nint)b + 8);
        *(int*)second = *(int*)((nint)rPair + 8);
        evi((qv*)second);
        return b;
    }

    public static unsafe void ewk(qs.CNode* b) {
        eup((qu*)((nint)b + 12));
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static unsafe bool ewy(CWxTimeSpan* b, CWxTimeSpan* dateSpan) {
        // Compares the two spans as doubles. If either is NaN, the result is false.
        return *(double*)b > *(double*)dateSpan;
    }

    /// <summary>
    /// Stores the span as a day count: seconds, minutes and hours are scaled by 1/86400, 1/1440 and
    /// 1/24 of a day. For example, 1 day and 12 hours gives 1.5. A result outside ±3.615897e6 days
    /// is replaced by NaN.
    /// </summary>
    public static unsafe void ewz(CWxTimeSpan* b, int lDays, int nHours, int nMins, int nSecs) {
        double span = nSecs * 1.1574074074074073e-05 + nMins * 0.0006944444444444445 + nHours * 0.041666666666666664 + lDays;
        *(double*)b = span;
        if (span < -3.615897e+06 || span > 3.615897e+06) {
            *(double*)b = double.NaN;
        }
    }

    /// <summary>
    /// Non-negative dates are returned unchanged. For a negative date, the fraction is flipped
    /// around the whole part: -1.25 gives ceil -1 and fraction -0.25, so the result is -1 - (-0.25)
    /// = -0.75.
    /// </summary>
    public static double exa(double date) {
        if (date >= 0d) {
            return date;
        }

        double whole = ceil(date);
        return whole - (date - whole);
    }

    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe CWxTime* esu(CWxTime* b, _SYSTEMTIME* systimeSrc) {
        // If the conversion fails, the stored value becomes NaN rather than being left with
        // whatever the failed call wrote.
        if (!WxSystemTimeToVariantTime(systimeSrc, (double*)b)) {
            *(double*)b = double.NaN;
        }

        return b;
    }

    public static unsafe void exm(CPageMgr* b) {
        CPageMgr* source = (CPageMgr*)((nint)b + 44);
        CPageMgr* destination = (CPageMgr*)((nint)b + 76);
        int offset = 0;
        // Copies each page, 2048 bytes at a time, from the buffer at offset 44 to the buffer at
        // offset 76. The page count comes from offset 84, and both buffers must hold at least that
        // many pages.
        for (uint page = 0u; page < (uint)(*(int*)((nint)b + 84)); page++) {
            memcpy((void*)(*(int*)destination + offset), (void*)(*(int*)source + offset), 2048u);
            offset += 2048;
        }
    }

    public static unsafe void exn(CPageMgr* b) {
        CPageMgr* pages = (CPageMgr*)((nint)b + 64);
        int offset = 0;
        // Zeroes every page, 2048 bytes each, in the buffer at offset 64. The page count comes
        // from offset 72.
        for (uint page = 0u; page < (uint)(*(int*)((nint)b + 72)); page++) {
            memset((void*)(*(int*)pages + offset), 0, 2048u);
            offset += 2048;
        }
    }

    public static unsafe uint exq(CPageMgr* b) {
        return (uint)(*(int*)((nint)b + 40));
    }

    public static unsafe uint exr(CPageMgr* b) {
        return 196613u;
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static bool exu(uint unPage) {
        // True for page 0 and for every page whose number minus one is a multiple of 16384, such
        // as 1, 16385 and 32769. False for 2 through 16384.
        return unPage == 0u || (unPage - 1u & 16383u) == 0u;
    }

    public static unsafe void exx(CPageMgr* b, uint dwOffset, void* pBuffer, uint cBuffer) {
        // Caller offsets are shifted past the first 16 bytes of page 0, which eze writes as the
        // header. As a result, header and data never overlap.
        eyh(b, 0u, dwOffset + 16u, pBuffer, cBuffer);
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static unsafe bool eye(CPageMgr* b, uint ulFlushIfMoreCachedThanThis) {
        bool flushed = false;
        // A threshold of 0 always flushes; otherwise nothing happens unless the cached count at
        // offset 104 is above the threshold. The amount flushed is the cached count minus half the
        // threshold. With 1000 cached and a threshold of 400, 800 are flushed in batches of 248,
        // 248, 248 and 56.
        if (ulFlushIfMoreCachedThanThis == 0u || (uint)(*(int*)((nint)b + 104)) > ulFlushIfMoreCachedThanThis) {
            int remaining = *(int*)((nint)b + 104) - (int)(ulFlushIfMoreCachedThanThis >> 1);
            while (remaining > 0) {
                uint batch = (uint)remaining < 248u ? (uint)remaining : 248u;
                if (eyd(b, batch)) {
                    flushed = true;
                }

                // The loop steps down by 248 even on the last, smaller batch, so remaining goes
                // negative and ends the loop. The result is true if any eyd call reported true.
                remaining -= 248;
            }
        }

        return flushed;
    }

    public static unsafe WXINTERFACEMAPENTRY* eyk(CPageImp* b) {
        return eyj();
    }

    public static unsafe uint eyn(CPageImp* b) {
        return 2048u;
    }

    public static unsafe uint eyo(CPageImp* b) {
        return (uint)(*(int*)((nint)b + 8));
    }

    public static unsafe byte* eyp(CPageImp* b) {
        return (byte*)*(int*)((nint)b + 12);
    }

    public static unsafe void eyr(CPageImp* b, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bMakeBufferReadOnly) {
        // Only when the flag byte at offset 16 is set is the 2048-byte buffer at offset 12 written
        // back through eyg. The flag then stays set unless a read-only buffer was asked for. When
        // the flag is clear, nothing is written.
        if (*(byte*)((nint)b + 16) != 0) {
            eyg(*(int*)((nint)b + 4), (uint)(*(int*)((nint)b + 8)), 0u, *(int*)((nint)b + 12), 2048u);
            *(bool*)((nint)b + 16) = !bMakeBufferReadOnly;
        }
    }

    public static unsafe void eys(CPageImp* b) {
        // Writes the buffer back if the flag is set, then clears the flag. Afterwards it releases
        // the buffer reference at offset 12 and zeroes the word at offset 4. eyt does the same
        // release without writing anything back.
        if (*(byte*)((nint)b + 16) != 0) {
            eyg(*(int*)((nint)b + 4), (uint)(*(int*)((nint)b + 8)), 0u, *(int*)((nint)b + 12), 2048u);
            *(sbyte*)((nint)b + 16) = 0;
        }

        dds((dq*)((nint)b + 12));
        *(int*)((nint)b + 4) = 0;
    }

    public static unsafe void eyt(CPageImp* b) {
        *(sbyte*)((nint)b + 16) = 0;
        dds((dq*)((nint)b + 12));
        *(int*)((nint)b + 4) = 0;
    }

    public static unsafe void eyu(CPageImp* b) {
        // Like eys, but the set-flag path calls eya with only the words at offsets 4 and 8 instead
        // of writing the buffer through eyg.
        if (*(byte*)((nint)b + 16) != 0) {
            eya(*(int*)((nint)b + 4), (uint)(*(int*)((nint)b + 8)));
            *(sbyte*)((nint)b + 16) = 0;
        }

        dds((dq*)((nint)b + 12));
        *(int*)((nint)b + 4) = 0;
    }

    public static unsafe uint eyx(CPageMgr* b) {
        return 2048u;
    }

    public static unsafe CWxTime* ezb(CPageMgr* b, CWxTime* result) {
        *(double*)result = *(double*)((nint)b + 192);
        return result;
    }

    public static unsafe void eze(CPageMgr* b, CPageMgr.ODBMASTERPAGE* pHeader, uint ulBytes) {
        // Writes 16 header bytes at offset 0 of page 0; ulBytes does not affect how many bytes are
        // written.
        eyh(b, 0u, 0u, (void*)pHeader, 16u);
    }

    public static unsafe void ezh(CPageMgr* b) {
        *(int*)((nint)b + 92) = 1;
        ezg(b, false);
        *(int*)((nint)b + 92) = 0;
    }

    public static void ApplicationShutdown(System.Exception pException) {
        Garviria.Base.Shutdown.SendCrashAndShutdown(pException, "Spitfire", (System.Reflection.Assembly)null);
    }

    public static unsafe void ezp(sf* b) {
        fai(b);
    }

    public static unsafe int ezq(sf* b, int nPos, int nLen) {
        int data = *(int*)b;
        CPageMgr.ODBTABLEPAGE* first = (CPageMgr.ODBTABLEPAGE*)(nPos * 2048 + data);
        CPageMgr.ODBTABLEPAGE* last = (CPageMgr.ODBTABLEPAGE*)((nPos + nLen) * 2048 + data);
        // Converts page indexes to pointers, removes that range, and turns the returned pointer
        // back into an index. The shift by 11 divides by the 2048-byte page size.
        return (int)((nint)ezq(b, first, last) - data >> 11);
    }

    public static unsafe void ezr(sf* b, int unNewLength, CPageMgr.ODBTABLEPAGE* rValue) {
        int count = *(int*)((nint)b + 8);
        // Only grows. A length at or below the count leaves the array untouched. New slots from
        // the old count up to unNewLength are filled with copies of rValue, and only then is the
        // count raised.
        if (unNewLength > count) {
            fah(b, unNewLength);
            fag((CPageMgr.ODBTABLEPAGE*)(count * 2048 + *(int*)b), rValue, unNewLength - count);
            *(int*)((nint)b + 8) = unNewLength;
        }
    }

    public static unsafe uint* dcu(hd* b, int nPos, uint* rValue) {
        int data = *(int*)b;
        // Inserts a single copy of rValue before element nPos of this array of 4-byte elements.
        return dcu(b, (uint*)(nPos * 4 + data), rValue, 1);
    }

    public static unsafe int deh(hd* b, int nPos, int nLen) {
        int data = *(int*)b;
        // Removes nLen elements starting at nPos and returns the index of the element that now
        // follows the removed range.
        return (int)((nint)deh(b, (uint*)(nPos * 4 + data), (uint*)((nPos + nLen) * 4 + data)) - data >> 2);
    }

    public static unsafe void ezt(sh* b) {
        fak((rt*)b);
    }

    public static unsafe void ezu(sa* b) {
        dds((dq*)((nint)b + 4));
    }

    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe ge* ezw(ge* b, ge* r) {
        // fam is applied to the incoming value before ded is applied to b's current value, and the
        // incoming value is read beforehand, so assigning an object to itself still ends with b
        // holding that value.
        fam(*(int*)r);
        int value = *(int*)r;
        ded((hi*)b);
        *(int*)b = value;
        return b;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe rz* ezx(rz* b, uint* x, bw* y) {
        *(int*)b = *(int*)x;
        dcv((bw*)((nint)b + 4), y);
        return b;
    }

    public static unsafe void ezy(rz* b) {
        dds((dq*)((nint)b + 4));
    }

    public static unsafe void ezz(se* b) {
        fan(b);
    }

    public static unsafe void fah(sf* b, int nLen) {
        // Same growth rule as ewf, but the elements here are 2048-byte pages: capacity is a 16·2^k
        // page count strictly above the request, and copy sizes are count*2048 bytes.
        if (*(int*)b == 0 || nLen > *(int*)((nint)b + 4)) {
            int count = *(int*)((nint)b + 8);
            if (nLen <= count) {
                nLen = count;
            }

            nLen >>= 4;
            int bits = 0;
            while (nLen != 0) {
                nLen >>= 1;
                bits++;
            }

            nLen = 1 << bits + 4;
            CPageMgr.ODBTABLEPAGE* data = (CPageMgr.ODBTABLEPAGE*)hfw((uint)(nLen * 2048), 0);
            memcpy((void*)data, (void*)*(int*)b, (uint)(*(int*)((nint)b + 8) * 2048));
            uint oldData = (uint)(*(int*)b);
            if (oldData != 0u) {
                fao((CPageMgr.ODBTABLEPAGE*)oldData);
            }

            *(int*)b = (int)data;
            *(int*)((nint)b + 4) = nLen;
        }
    }

    public static unsafe void fai(sf* b) {
        uint data = (uint)(*(int*)b);
        // Frees the page buffer if there is one and zeroes only the data word. Capacity and count
        // are left as they were.
        if (data != 0u) {
            fao((CPageMgr.ODBTABLEPAGE*)data);
            *(int*)b = 0;
        }
    }

    public static unsafe CPageMgr.ODBTABLEPAGE* ezq(sf* b, CPageMgr.ODBTABLEPAGE* first, CPageMgr.ODBTABLEPAGE* last) {
        // Works out the number of pages removed and the start index before calling fah. When the
        // buffer exists, a smaller length does not reallocate, so the pointers stay valid.
        int removed = (int)((nint)last - (nint)first >> 11);
        nint index = (nint)first - *(int*)b >> 11;
        fah(b, *(int*)((nint)b + 8) - removed);
        int offset = (int)(index * 2048);
        int data = *(int*)b;
        CPageMgr.ODBTABLEPAGE* position = (CPageMgr.ODBTABLEPAGE*)(offset + data);
        // Slides the pages after the removed range down over it. The page count works out to count
        // - index - removed: with 10 pages, index 2 and 3 removed, 5 pages (10240 bytes) move.
        memmove((void*)position, (void*)(removed * 2048 + (nint)position), (uint)(int)(((*(int*)((nint)b + 8) * 2048 - (nint)position + data >> 11) - removed) * 2048));
        *(int*)((nint)b + 8) = *(int*)((nint)b + 8) - removed;
        return (CPageMgr.ODBTABLEPAGE*)(offset + *(int*)b);
    }

    public static unsafe void fao(CPageMgr.ODBTABLEPAGE* p) {
        CPageMgr.ODBTABLEPAGE* b = p;
        if (((nint)p & 4) != 0) {
            b = (CPageMgr.ODBTABLEPAGE*)((nint)p - 4);
        }

        hfx((void*)b, 0);
    }

    public static unsafe rt.CNode* fap(sa* rValue) {
        // Allocates 20 bytes for the node. If fbg throws, the finally block frees the memory
        // because constructed is still false. A null allocation yields null without construction.
        rt.CNode* node = (rt.CNode*)@new(20u, 0);
        bool constructed = false;
        try {
            rt.CNode* result = node != null ? fbg(node, rValue) : null;
            constructed = true;
            return result;
        }
        finally {
            if (!constructed) {
                delete((void*)node, 0);
            }
        }
    }

    public static unsafe void far(rt* b) {
        // Calls fay first, then releases the member at offset 24, the bucket array at offset 56,
        // and the member at offset 44, in that order.
        fay(b);
        fba((sk*)((nint)b + 24));
        fbf((sj*)((nint)b + 56));
        fbc((si*)((nint)b + 44));
    }

    public static unsafe void fav(sj* b) {
        fbd(b);
    }

    public static unsafe rt.CBucket* fax() {
        rt.CBucket* bucket = (rt.CBucket*)@new(28u, 0);
        bool constructed = false;
        try {
            if (bucket != null) {
                // The bucket's list head sits 8 bytes in. Both of its links are set to point at
                // the head itself, an empty circular list, and the word after them is zeroed.
                // Memory is freed again only if this code throws.
                rt.CBucket* head = (rt.CBucket*)((nint)bucket + 8);
                *(int*)((nint)head + 4) = (int)head;
                *(int*)head = (int)head;
                *(int*)((nint)head + 8) = 0;
            }

            constructed = true;
            return bucket;
        }
        finally {
            if (!constructed) {
                delete((void*)bucket, 0);
            }
        }
    }

    public static unsafe void fbd(sj* b) {
        uint data = (uint)(*(int*)b);
        if (data != 0u) {
            fbj((rt.CBucket**)data);
            *(int*)b = 0;
        }
    }

    public static unsafe sj* fbe(sj* b, int nLength, rt.CBucket** rValue) {
        fbf(b);
        // The array is cleared first, so nLength copies of rValue are inserted at index 0 and
        // become its whole contents.
        fbk(b, (rt.CBucket**)(*(int*)((nint)b + 8) * 4 + *(int*)b), rValue, nLength);
        return b;
    }

    public static unsafe void fbf(sj* b) {
        // Frees the buffer, then zeroes data, capacity and count. This restores a fully empty
        // header, unlike fbd, which zeroes only the data word.
        fbd(b);
        *(int*)b = 0;
        *(int*)((nint)b + 4) = 0;
        *(int*)((nint)b + 8) = 0;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe rt.CNode* fbg(rt.CNode* b, sa* rValue) {
        fbh((sa*)((nint)b + 12), rValue);
        return b;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe sa* fbh(sa* b, sa* source) {
        *(int*)b = *(int*)source;
        // Copies the leading word directly; the part at offset 4 is copied through dcv.
        dcv((bw*)((nint)b + 4), (bw*)((nint)source + 4));
        return b;
    }

    public static unsafe void fbj(rt.CBucket** p) {
        rt.CBucket** b = p;
        if (((nint)p & 4) != 0) {
            b = (rt.CBucket**)((nint)p - 4);
        }

        hfx((void*)b, 0);
    }

    public static unsafe rt.CBucket** fbk(sj* b, rt.CBucket** it, rt.CBucket** rValue, int nRepeat) {
        // Same insertion as ewd, applied to this bucket array: index before growth, overlapping
        // tail shift, fill, then count update.
        int index = (int)((nint)it - *(int*)b >> 2);
        fbm(b, nRepeat + *(int*)((nint)b + 8));
        int data = *(int*)b;
        rt.CBucket** position = (rt.CBucket**)(index * 4 + data);
        memmove((void*)(nRepeat * 4 + (nint)position), (void*)position, (uint)(int)((*(int*)((nint)b + 8) << 2) - (nint)position + data >> 2 << 2));
        fbl(position, rValue, nRepeat);
        *(int*)((nint)b + 8) = *(int*)((nint)b + 8) + nRepeat;
        return (rt.CBucket**)(index * 4 + *(int*)b);
    }

    /// <summary>
    /// Same fill as ewe: n copies of *r into slots from pDst, with null slots stepped over.
    /// </summary>
    public static unsafe rt.CBucket** fbl(rt.CBucket** pDst, rt.CBucket** r, int n) {
        rt.CBucket** first = pDst;
        if (n > 0) {
            uint remaining = (uint)n;
            do {
                rt.CBucket** current = pDst;
                pDst = (rt.CBucket**)((nint)pDst + 4);
                if (current != null) {
                    *(int*)current = *(int*)r;
                }

                remaining--;
            } while (remaining > 0u);
        }

        return first;
    }

    public static unsafe void fbm(sj* b, int nLen) {
        // Same doubling rule as ewf: capacity becomes the smallest 16·2^k strictly above the
        // larger of nLen and the count.
        if (*(int*)b == 0 || nLen > *(int*)((nint)b + 4)) {
            int count = *(int*)((nint)b + 8);
            if (nLen <= count) {
                nLen = count;
            }

            nLen >>= 4;
            int bits = 0;
            while (nLen != 0) {
                nLen >>= 1;
                bits++;
            }

            nLen = 1 << bits + 4;
            rt.CBucket** data = (rt.CBucket**)hfw((uint)(nLen << 2), 0);
            memcpy((void*)data, (void*)*(int*)b, (uint)(*(int*)((nint)b + 8) << 2));
            uint oldData = (uint)(*(int*)b);
            if (oldData != 0u) {
                fbj((rt.CBucket**)oldData);
            }

            *(int*)b = (int)data;
            *(int*)((nint)b + 4) = nLen;
        }
    }

    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe sa* fbo(sa* b, rz* rPair) {
        *(int*)b = *(int*)rPair;
        dcv((bw*)((nint)b + 4), (bw*)((nint)rPair + 4));
        return b;
    }

    public static unsafe void fbp(rt.CNode* b) {
        ezu((sa*)((nint)b + 12));
    }

    public static unsafe int fbq(rw* b, PAGEBACKUPMAP* r1, PAGEBACKUPMAP* r2) {
        // Orders entries by their first field as an unsigned number. It returns -1, 0 or 1, so 5
        // against 9 gives -1, and equal values give 0.
        uint left = (uint)(*(int*)r1);
        uint right = (uint)(*(int*)r2);
        if (left < right) {
            return -1;
        }

        return right < left ? 1 : 0;
    }

    public static unsafe void fbw(CWxMultipleStickyEvent* b) {
        fbx(b);
    }

    public static unsafe void fbx(CWxMultipleStickyEvent* b) {
        // Closes the handle only if one is stored and zeroes it afterwards, so a second call finds
        // 0 and does nothing.
        uint handle = (uint)(*(int*)b);
        if (handle != 0u) {
            CloseHandle(handle);
            *(int*)b = 0;
        }
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static unsafe bool fcd(CWxReaderWriterLock* b, uint ulMillisecondsTimeout) {
        return fby(b, ulMillisecondsTimeout);
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static unsafe bool fce(CWxReaderWriterLock* b, uint ulMillisecondsTimeout) {
        return fbz(b, ulMillisecondsTimeout);
    }

    public static unsafe void fcf(CWxReaderWriterLock* b) {
        fca(b);
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static unsafe bool fcg(CWxReaderWriterLock* b) {
        // True only when the owner thread id stored at offset 28 equals the id of the calling
        // thread.
        return *(int*)((nint)b + 28) == (int)GetCurrentThreadId();
    }

    [System.Runtime.CompilerServices.SpecialName]
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static unsafe bool fch(CWxTime* b, CWxTime* date) {
        // Plain double equality. A NaN time never equals anything, itself included, and fci
        // returns true for it.
        return *(double*)b == *(double*)date;
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static unsafe bool fci(CWxTime* b, CWxTime* date) {
        return *(double*)b != *(double*)date;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe CWxVariant* cqf(CWxVariant* b, _GUID guid) {
        hfj((tagVARIANT*)b);
        hfk((tagVARIANT*)b, guid);
        return b;
    }

    public static uint ConvertFromLegacyIndexType(uint indextype) {
        // The base type is the low 17 bits. Four base values are rewritten with bit 16 set while
        // the upper bits are kept under a mask. For example, 72 maps to 65608 and
        // ConvertToLegacyIndexType maps 65608 back to 72. Note that 31 maps to 65544. Any other
        // base is returned unchanged.
        uint baseType = indextype & 131071u;
        if (baseType == 72u) {
            return indextype & 4227792968u | 65608u;
        }

        if (baseType == 30u) {
            return indextype & 4227792926u | 65566u;
        }

        if (baseType == 31u) {
            return indextype & 4227792904u | 65544u;
        }

        if (baseType == 65u) {
            return indextype & 4227796991u | 69631u;
        }

        return indextype;
    }

    public static uint ConvertToLegacyIndexType(uint indextype) {
        // Reverses ConvertFromLegacyIndexType for its four outputs: 65608 gives 72, 65566 gives
        // 30, 65544 gives 31, and 69631 gives 65. Each mask clears bit 16 and the other marker
        // bits before the old base is ORed back in.
        uint baseType = indextype & 131071u;
        if (baseType == 65608u) {
            return indextype & 4294836296u | 72u;
        }

        if (baseType == 65566u) {
            return indextype & 4294836254u | 30u;
        }

        if (baseType == 65544u) {
            return indextype & 4294836255u | 31u;
        }

        if (baseType == 69631u) {
            return indextype & 4294836289u | 65u;
        }

        return indextype;
    }

    public static unsafe void fcm(bm* b) {
        fks((dp*)b);
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static unsafe bool dzn(tagWXPFSTREAMHANDLE* rToCompare1, tagWXPFSTREAMHANDLE* rToCompare2) {
        // Returns true when the two 32-byte handles differ in any byte, and false when they are
        // identical.
        return memcmp((void*)rToCompare1, (void*)rToCompare2, 32u) != 0;
    }

    public static unsafe void fcq(CObjBaseReference* b, CObjBase* pObjBase) {
        CObjBaseReference* reference = (CObjBaseReference*)((nint)b + 4);
        // edh runs on the new object before cwi releases the old reference at offset 4, and the
        // new pointer is stored last.
        edh(pObjBase);
        cwi((dy*)reference);
        *(int*)reference = (int)pObjBase;
    }

    public static unsafe void fcr(CObjBaseReference* b) {
        int target = *(int*)((nint)b + 4);
        // A zero target stays zero; otherwise the pointer 8 bytes into the target is used. foa is
        // applied to it before fks releases what offset 0 held.
        int objBase = target == 0 ? 0 : target + 8;
        foa(objBase);
        fks((dp*)b);
        *(int*)b = objBase;
    }

    public static unsafe void fcv(CPropReadLock* b) {
        int props = *(int*)b;
        // Does nothing when no property cache is held. Otherwise gam runs on the cache before both
        // references are dropped and zeroed: the cache at offset 0 and the lock target at offset
        // 4.
        if (props != 0) {
            gam(props);
            fob((cg*)b);
            *(int*)b = 0;
            CPropReadLock* reference = (CPropReadLock*)((nint)b + 4);
            cwm((eb*)reference);
            *(int*)reference = 0;
        }
    }

    public static unsafe void fcw(CPropWriteLock* b, CPFPropCache* pProps) {
        // gal and cwl run on the new cache before fob drops the previous one. The lock target
        // stored at offset 4 is the cache address plus 8, or 0 for a null cache.
        gal(pProps, false);
        cwl(pProps);
        fob((cg*)b);
        *(int*)b = (int)pProps;
        int lockTarget = pProps == null ? 0 : (int)((nint)pProps + 8);
        CPropWriteLock* reference = (CPropWriteLock*)((nint)b + 4);
        foc(lockTarget);
        cwm((eb*)reference);
        *(int*)reference = lockTarget;
    }

    public static unsafe void fcz(CPropWriteLock* b) {
        int props = *(int*)b;
        if (props != 0) {
            gan(props);
            fob((cg*)b);
            *(int*)b = 0;
            CPropWriteLock* reference = (CPropWriteLock*)((nint)b + 4);
            cwm((eb*)reference);
            *(int*)reference = 0;
        }
    }

    public static unsafe void fda(CPropContainerWriteLock* b, CPFPropCache* pProps) {
        // A null cache leaves the lock object unchanged. fdd later releases only a non-zero cache
        // through gar.
        if (pProps != null) {
            gap(pProps);
            cwl(pProps);
            fob((cg*)b);
            *(int*)b = (int)pProps;
        }
    }

    public static unsafe void fdd(CPropContainerWriteLock* b) {
        int props = *(int*)b;
        if (props != 0) {
            gar(props);
            fob((cg*)b);
            *(int*)b = 0;
        }
    }

    public static unsafe cg* fde(CPFStream* b, cg* result) {
        // Returns the stream's property cache pointer from offset 212, with cwl applied to it for
        // the returned holder.
        int props = *(int*)((nint)b + 212);
        *(int*)result = props;
        cwl(props);
        return result;
    }

    public static unsafe WXINTERFACEMAPENTRY* fdg(CPFFolder* b) {
        return fdf();
    }

    public static unsafe WXINTERFACEMAPENTRY* fdo(CPFFolder.CWxFileContainer* b) {
        return fdn();
    }

    public static unsafe WXINTERFACEMAPENTRY* fdq(CPFFolder.CWxPropertyContainer* b) {
        return fdp();
    }

    public static unsafe WXINTERFACEMAPENTRY* fds(CPFFolder.CResultset* b) {
        return fdr();
    }

    public static unsafe int fdu(CWxVariant* v1, CWxVariant* v2) {
        // Variant type 1 is the null type, which sorts before every other value: two nulls compare
        // equal, and a null on the right gives 1. Everything else is ordered by hfq.
        if (*(ushort*)v1 == 1) {
            return *(ushort*)v2 != 1 ? -1 : 0;
        }

        if (*(ushort*)v2 == 1) {
            return 1;
        }

        return hfq((tagVARIANT*)v1, (tagVARIANT*)v2);
    }

    public static unsafe int fdx(CPFFolder* b, uint* punItemId, _GUID guidGlobalItemId) {
        // The pointer is moved back 172 bytes to reach the object the lookup works on. An id of
        // uint.MaxValue means no match: the id is still written out, and 1 is returned instead of
        // 0.
        uint itemId = fdx((CPFFolder*)((nint)b - 172), guidGlobalItemId);
        *(int*)punItemId = (int)itemId;
        return itemId == uint.MaxValue ? 1 : 0;
    }

    public static unsafe int fdy(CPFFolder* b, uint unItemId) {
        // Moved back 176 bytes to the same object. Returns 0 when fhv succeeds and 1 otherwise.
        return fhv((CPFFolder*)((nint)b - 176), unItemId) ? 0 : 1;
    }

    public static unsafe void feg(CPFFolder.CWxFileContainer* b, CPFFolder* pFolder, CEntryData* pEntry) {
        CPFFolder.CWxFileContainer* folder = (CPFFolder.CWxFileContainer*)((nint)b + 12);
        // foq runs on the new folder before cwn releases the old one at offset 12; the entry data
        // at offset 16 is then copied in through fcp.
        foq(pFolder);
        cwn((ed*)folder);
        *(int*)folder = (int)pFolder;
        fcp((CEntryData*)((nint)b + 16), pEntry);
    }

    public static unsafe CEntryData* fei(CPFFolder.CWxFileContainer* b) {
        return (CEntryData*)((nint)b + 8);
    }

    public static unsafe void fek(CPFFolder.CWxFileContainer* b, tagWXPFSTREAMHANDLE handle) {
        fhe(*(int*)((nint)b + 4), handle, (uint)(*(int*)((nint)b + 12)));
    }

    public static unsafe void fen(CPFFolder.CWxPropertyContainer* b, CPFFolder* pFolder, CEntryData* pEntry) {
        CPFFolder.CWxPropertyContainer* folder = (CPFFolder.CWxPropertyContainer*)((nint)b + 16);
        // Same order as feg, with the folder at offset 16 and the entry data at offset 20.
        foq(pFolder);
        cwn((ed*)folder);
        *(int*)folder = (int)pFolder;
        fcp((CEntryData*)((nint)b + 20), pEntry);
    }

    public static unsafe CEntryData* fep(CPFFolder.CWxPropertyContainer* b) {
        return (CEntryData*)((nint)b + 12);
    }

    public static unsafe void fer(CPFFolder.CWxPropertyContainer* b, tagWXPFSTREAMHANDLE handle) {
        fhf(*(int*)((nint)b + 8), handle, (uint)(*(int*)((nint)b + 16)));
    }

    public static unsafe void feu(CPFFolder.CWxPropertyContainer* b, Odb.IPropset* pPreUpdatePropset, Odb.IPropset* pPostUpdatePropset) {
        fhg(*(int*)((nint)b + 4), (uint)(*(int*)((nint)b + 12)), pPreUpdatePropset, pPostUpdatePropset);
    }

    public static unsafe void ffa(CPFProp* b) {
        dkz((dx*)b);
    }

    public static unsafe void ffx(CPFFolder* b) {
        // Takes the folder object at offset 196, applies cvz to it, and swaps it into the
        // reference at offset 200. The base reference at offset 180 is then refreshed through fcr.
        int folderObject = *(int*)((nint)b + 196);
        CPFFolder* reference = (CPFFolder*)((nint)b + 200);
        cvz(folderObject);
        cwa((dh*)reference);
        *(int*)reference = folderObject;
        fcr((CObjBaseReference*)((nint)b + 180));
    }

    public static unsafe void ffy(CPFFolder* b) {
        // Releases the reference at offset 200 and the base reference at offset 180, zeroing each
        // one after it is released.
        CPFFolder* reference = (CPFFolder*)((nint)b + 200);
        cwa((dh*)reference);
        *(int*)reference = 0;
        CPFFolder* objBaseReference = (CPFFolder*)((nint)b + 180);
        fks((dp*)objBaseReference);
        *(int*)objBaseReference = 0;
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static unsafe bool ffz(CPFFolder* b) {
        CPFFolder* folderObject = (CPFFolder*)((nint)b + 196);
        // Releases the folder object at offset 196 and zeroes it; this path always returns true.
        fop((ec*)folderObject);
        *(int*)folderObject = 0;
        return true;
    }

    public static unsafe WXINTERFACEMAPENTRY* fge(CBTreeCursorWithLock* b) {
        return fgd();
    }

    public static unsafe sz* fgu(CPFFolder* b, sz* result, ushort* pwszProperty, CWxVariant* rvtValue, uint unEntry) {
        fgw(b, result, pwszProperty, rvtValue, unEntry);
        return result;
    }

    public static unsafe gq* fgy(CPFFolder* b, gq* result) {
        int folderObject = *(int*)((nint)b + 196);
        fgy(result, folderObject);
        return result;
    }

    /// <summary>
    /// Function: OBJECTEXFOLDERIMP::GetFolder, File: Spitfire\CPFFolder.cpp, Line 19366
    /// Parameters:
    ///     pObject: const OBJECTEXFOLDERIMP*
    /// </summary>
    public static unsafe uint fhi(CPFFolder.OBJECTIMP* pObject) {
        // The word at offset 16 is turned into a pointer 8 bytes further on, with zero kept as
        // zero, and passed to dhj. The result is the value at offset 60.
        int num = *(int*)((nint)pObject + 16);
        int num2;
        if (num == 0) {
            num2 = 0;
        }
        else {
            num2 = num + 8;
        }

        dhj(num2);
        return (uint)(*(int*)((nint)pObject + 60));
    }

    /// <summary>
    /// Function: CPFFolder::GetFolder, File: Spitfire\CPFFolder.cpp, Line 373
    /// Parameters:
    ///     b: const CPFFolder*
    /// </summary>
    public static unsafe uint fhi(CPFFolder* b) {
        // Reads the object pointer at offset 196 and delegates to the overload above.
        return Module.fhi((CPFFolder.OBJECTIMP*)*(int*)((nint)b + 196));
    }

    public static unsafe void fic(CPFFolder* b) {
        fkc(b, true);
    }

    /// <summary>
    /// Function: CPFFolder::CFolderLock::TryEnterWlWl, File: Spitfire\CPFFolder.cpp, Line 19189
    /// Parameters:
    ///     write1: CPFFolder::CFolderLock*
    ///     pObject1: const CPFFolder::OBJECTEXFOLDERIMP*
    ///     write2: CPFFolder::CFolderLock*
    ///     pObject2: const CPFFolder::OBJECTEXFOLDERIMP*
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static unsafe bool fid(CPFFolder.CFolderLock* write1, CPFFolder.OBJECTIMP* pObject1, CPFFolder.CFolderLock* write2, CPFFolder.OBJECTIMP* pObject2) {
        // Takes both write locks in a fixed order. If the second attempt fails, the first lock is
        // released through fdm, so a false result leaves neither lock held. Each failure sleeps
        // 200 ms before returning.
        if (!fdl(write1, pObject1, true, true)) {
            Sleep(200u);
            return false;
        }

        if (!fdl(write2, pObject2, true, true)) {
            Module.fdm(write1);
            Sleep(200u);
            return false;
        }

        return true;
    }
}
