using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading;

internal partial class Module
{
    /// <summary>
    /// The body is empty, so when VariantFill, VariantCopyRange, FragmentFill or SysStringCreate
    /// call this overload from their failure paths, nothing is released.
    /// </summary>
    public static unsafe void delete(void* pointer, void* place)
    {
    }

    /// <summary>
    /// Passes the variant to aub, the same teardown that VariantAssign and the vector Free and
    /// Erase loops run on each 16-byte VARIANT slot.
    /// </summary>
    public static unsafe void VariantDestruct(CWxVariant* self)
    {
        Module.aub(((tagVARIANT*)(self)));
    }

    /// <summary>
    /// Returns true unconditionally, whatever state the object root is in.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool ComObjectRootCanRelease(CWxComObjectRoot* self)
    {
        return true;
    }

    public static unsafe WXINTERFACEMAPENTRY* DbMimeGetInterfaceMap(CDbMime* self)
    {
        return Module.agx();
    }

    /// <summary>
    /// Reads self as a CDbPropset and adds one to that set's count, so a property set holding 4
    /// entries reports 5 here.
    /// </summary>
    public static unsafe uint DbMimeGetPropertyCount(CDbMime* self)
    {
        return Module.DbPropsetGetCount(((CDbPropset*)(self))) + 1u;
    }

    /// <summary>
    /// Returns a fixed negative HRESULT without reading or writing either buffer. COM callers see
    /// this as failure; the same constant comes back from DbMimeGetSize, Revert, LockRegion,
    /// UnlockRegion and Clone.
    /// </summary>
    public static unsafe int DbMimeTranslate(CDbMime* self, ushort* pwzDst, ushort* pwzSrc, int fControl)
    {
        return -2147467263;
    }

    /// <summary>
    /// Reads the 32-bit word at offset 36, next to the word at offset 32 that DbMimeGetFirstValue
    /// returns.
    /// </summary>
    public static unsafe uint DbMimeGetSecondValue(CDbMime* self)
    {
        return ((uint)(*((int*)((nint)self + 36))));
    }

    /// <summary>
    /// Normalises any nonzero bValue to 1 before storing the byte at offset 25, so a call with
    /// bValue 7 stores 1. DbMimeGetFlag then sees only 0 or 1 for values written through here.
    /// </summary>
    public static unsafe void DbMimeSetFlag(CDbMime* self, int bValue)
    {
        nint flag = ((nint)(self)) + 25;
        sbyte value;
        if ((bValue == 0))
        {
            value = 0;
        }
        else
        {
            value = 1;
        }
        *((sbyte*)flag) = value;
    }

    /// <summary>
    /// Zero-extends the byte at offset 25 into an int.
    /// </summary>
    public static unsafe int DbMimeGetFlag(CDbMime* self)
    {
        return ((int)(*((byte*)((nint)self + 25))));
    }

    public static unsafe int DbMimeGetSize(CDbMime* self, ulong* pullSize)
    {
        return -2147467263;
    }

    public static unsafe uint DbMimeGetFirstValue(CDbMime* self)
    {
        return ((uint)(*((int*)((nint)self + 32))));
    }

    /// <summary>
    /// Reports success (0) without acting on ulCommitFlags.
    /// </summary>
    public static unsafe int DbMimeCommit(CDbMime* self, uint ulCommitFlags)
    {
        return 0;
    }

    public static unsafe int DbMimeRevert(CDbMime* self)
    {
        return -2147467263;
    }

    public static unsafe int DbMimeLockRegion(CDbMime* self, ulong ullOffset, ulong ulBytes, uint ulLockType)
    {
        return -2147467263;
    }

    public static unsafe int DbMimeUnlockRegion(CDbMime* self, ulong ullOffset, ulong ulBytes, uint ulLockType)
    {
        return -2147467263;
    }

    public static unsafe int DbMimeClone(CDbMime* self, Stm.IWxStream** ppstm)
    {
        return -2147467263;
    }

    /// <summary>
    /// Hands the current pointer to atq and clears the slot. A second call finds zero and does
    /// nothing, so releasing twice in a row is harmless.
    /// </summary>
    public static unsafe void WideStringRelease(ag* self)
    {
        uint data = ((uint)(*((int*)(self))));
        if ((data != 0u))
        {
            Module.atq((void*)data);
            *((int*)(self)) = 0;
        }
    }

    /// <summary>
    /// Runs akp over the data pointer and the count at offset 8 before the block is freed. When the
    /// stored pointer has the bit of value 4 set, 4 is subtracted from it before it goes to
    /// FreeBlock. The slot is zeroed afterwards so that a later Free is a no-op.
    /// </summary>
    public static unsafe void PointerVectorFree(co* self)
    {
        int block;
        uint items = ((uint)(*((int*)(self))));
        if ((items != 0u))
        {
            Module.akp((br*)items, *((int*)((nint)self + 8)));
            block = *((int*)(self));
            if (((block & 4) != 0))
            {
                block = (block - 4);
            }
            Module.FreeBlock((void*)block, null);
            *((int*)(self)) = 0;
        }
    }

    /// <summary>
    /// Turns a position and length into element pointers four bytes apart and returns the index of
    /// the element that now follows the removed run. With base 1000, nPos 2 and nLen 3, first is
    /// 1008 and last is 1020; the returned pointer minus the base, shifted right by 2, gives 2.
    /// </summary>
    public static unsafe int PointerVectorRemoveAt(co* self, int nPos, int nLen)
    {
        int items = *((int*)(self));
        br* first = (br*)(nPos * 4 + items);
        br* last = (br*)((nPos + nLen) * 4 + items);
        return (int)(((nint)Module.PointerVectorErase(self, first, last) - items) >> 2);
    }

    public static unsafe WXINTERFACEMAPENTRY* ObjectGetInterfaceMap(cr* self)
    {
        return Module.ajy();
    }

    /// <summary>
    /// Takes the element index from the iterator before akq is called with the grown count.
    /// Afterwards the base is re-read, so position and the returned pointer are computed against
    /// whatever base the vector holds after akq.
    /// </summary>
    public static unsafe br* PointerVectorInsert(co* self, br* it, br* rValue, int nRepeat)
    {
        br* position;
        int items;
        int index = (int)(((nint)it - *((int*)(self))) >> 2);
        Module.akq(self, (nRepeat + *((int*)((nint)self + 8))));
        items = *((int*)(self));
        position = (br*)(index * 4 + items);
        // The byte count is the distance from position to the old end, trimmed to whole 4-byte
        // elements. The count at offset 8 still holds the old size here because it is raised only
        // afterwards: with 5 elements, index 2 and nRepeat 3, 12 bytes move up by 12.
        Module.memmove((void*)(nRepeat * 4 + (nint)position), (void*)position, (uint)(int)((((*((int*)((nint)self + 8)) << 2) - (nint)position + items) >> 2) << 2));
        Module.ako(position, rValue, nRepeat);
        *((int*)((nint)self + 8)) = (*((int*)((nint)self + 8)) + nRepeat);
        // Rebuilt from the current base so that it points at the first inserted slot.
        return (br*)(index * 4 + *((int*)(self)));
    }

    /// <summary>
    /// The removed count is the pointer distance divided by 4, and the index is taken before akq
    /// receives the reduced count. akp then runs over the removed elements before the tail slides
    /// down over them.
    /// </summary>
    public static unsafe br* PointerVectorErase(co* self, br* first, br* last)
    {
        int count = (int)(((nint)last - (nint)first) >> 2);
        nint index = (((nint)first - *((int*)(self))) >> 2);
        Module.akq(self, (*((int*)((nint)self + 8)) - count));
        br* position;
        int offset = (int)(index * 4);
        position = (br*)(offset + *((int*)(self)));
        Module.akp(position, count);
        // Moves the elements after the erased run: old count minus index minus removed. With 6
        // elements, index 1 and 2 removed, 3 elements (12 bytes) move down.
        Module.memmove((void*)position, (void*)(count * 4 + (nint)position), (uint)(int)(((((*((int*)((nint)self + 8)) << 2) - (nint)position + *((int*)(self))) >> 2) - count) << 2));
        *((int*)((nint)self + 8)) = (*((int*)((nint)self + 8)) - count);
        return (br*)(offset + *((int*)(self)));
    }

    /// <summary>
    /// Passes the string pointer to atp and returns its result unchanged; WideStringAddRef does the
    /// same for wide strings.
    /// </summary>
    public static unsafe uint AnsiStringAddRef(sbyte* pstr)
    {
        return Module.atp(((void*)(pstr)));
    }

    public static unsafe uint WideStringAddRef(ushort* pstr)
    {
        return Module.atp(((void*)(pstr)));
    }

    public static unsafe void CollectionDestruct(da* self)
    {
        Module.akw(self);
    }

    /// <summary>
    /// The VARIANT of a property entry starts 8 bytes into the entry, so only that part is torn
    /// down.
    /// </summary>
    public static unsafe void PropEntryDestruct(CDbPropset.CPsPropEntry* self)
    {
        Module.aub(((tagVARIANT*)((nint)self + 8)));
    }

    /// <summary>
    /// Reads the first unit before any check, so pwzKey must not be null. Arithmetic wraps modulo
    /// 2^32. With seed 0 and key "A" (65), one step gives 2531011 XOR 0 XOR 65 = 2530946.
    /// </summary>
    public static unsafe uint HashKey(z* self, ushort* pwzKey, uint unSeed)
    {
        uint hash = unSeed;
        ushort* current = pwzKey;
        ushort first = *pwzKey;
        if ((first != 0))
        {
            do
            {
                // This is a linear congruential step mixed with a 5-bit shift and the character.
                // Each character of the key is mixed into its own step. An empty key returns
                // unSeed unchanged.
                hash = (hash * 214013u + 2531011u) ^ (hash << 5) ^ *current;
                current = ((ushort*)(((nint)current) + 2));
            }
            while ((*current != 0));
        }
        return hash;
    }

    /// <summary>
    /// Walks both buffers for count units and returns -1 or 1 at the first unsigned difference, or
    /// 0 if none. For "ab" against "ac" with count 2, 98 is less than 99, so the result is -1;
    /// count 0 returns 0 at once.
    /// </summary>
    public static unsafe int CompareChars(ushort* p1, ushort* p2, int count)
    {
        ushort* left = p1;
        ushort* right = p2;
        uint remaining = ((uint)(count));
        while ((0u < remaining))
        {
            if ((*left != *right))
            {
                int result = -1;
                if ((((uint)(*left)) >= ((uint)(*right))))
                {
                    result = (-result);
                }
                return result;
            }
            left = ((ushort*)(((nint)left) + 2));
            right = ((ushort*)(((nint)right) + 2));
            remaining = remaining - 1u;
        }
        return 0;
    }

    [SpecialName()]
    public static unsafe CWxVariant* VariantConstruct(CWxVariant* self)
    {
        Module.aty(((tagVARIANT*)(self)));
        Module.WxVariantInit(((tagVARIANT*)(self)));
        return self;
    }

    [SpecialName()]
    public static unsafe CWxVariant* VariantAssign(CWxVariant* self, tagVARIANT* rv)
    {
        Module.aub(((tagVARIANT*)(self)));
        Module.aua(((tagVARIANT*)(self)), rv);
        return self;
    }

    public static unsafe WXINTERFACEMAPENTRY* DbValuesetGetInterfaceMap(CDbValueset* self)
    {
        return Module.amy();
    }

    public static unsafe WXINTERFACEMAPENTRY* DbPropsetGetInterfaceMap(CDbPropset* self)
    {
        return Module.ana();
    }

    /// <summary>
    /// Reads offset 16, which is the count word (offset 8) of the VARIANT vector that
    /// DbValuesetClear treats as embedded at offset 8.
    /// </summary>
    public static unsafe uint DbValuesetGetCount(CDbValueset* self)
    {
        return ((uint)(*((int*)((nint)self + 16))));
    }

    public static unsafe ushort DbValuesetGetType(CDbValueset* self)
    {
        // The 16-bit type is stored at offset 4.
        return *((ushort*)((nint)self + 4));
    }

    /// <summary>
    /// Frees the embedded vector at offset 8 and then writes the same reset as VariantVectorAssign:
    /// null data, zero in the next two words and 1 in the byte at offset 12.
    /// </summary>
    public static unsafe void DbValuesetClear(CDbValueset* self)
    {
        CDbValueset* values = ((CDbValueset*)((nint)self + 8));
        Module.VariantVectorFree(((ev*)(values)));
        *((int*)(values)) = 0;
        *((int*)((nint)values + 4)) = 0;
        *((int*)((nint)values + 8)) = 0;
        *((sbyte*)((nint)values + 12)) = 1;
    }

    /// <summary>
    /// The count is the difference of two words, offset 76 minus offset 80; with 10 and 3 it
    /// returns 7.
    /// </summary>
    public static unsafe uint DbPropsetGetCount(CDbPropset* self)
    {
        return ((uint)((*((int*)((nint)self + 76))) - *((int*)((nint)self + 80))));
    }

    [SpecialName()]
    public static unsafe ag* WideStringAssign(ag* self, ag* str)
    {
        int source;
        uint data = ((uint)(*((int*)(self))));
        if ((data != 0u))
        {
            Module.atq((void*)data);
            *((int*)(self)) = 0;
        }
        source = *((int*)(str));
        *((int*)(self)) = source;
        if ((source != 0))
        {
            Module.atp((void*)source);
        }
        return self;
    }

    /// <summary>
    /// SysStringGetLength returns the byte length from the header, and halving it gives UTF-16
    /// units, so 10 bytes report 5. A null string reports 0.
    /// </summary>
    public static unsafe int WideStringLength(ag* self)
    {
        uint data = ((uint)(*((int*)(self))));
        int length;
        if ((data != 0u))
        {
            length = ((int)(((uint)Module.SysStringGetLength((void*)data)) >> 1));
        }
        else
        {
            length = 0;
        }
        return length;
    }

    /// <summary>
    /// Identical pointers, including two nulls, compare equal. A null pointer sorts before any
    /// non-null one.
    /// </summary>
    public static unsafe int WideStringCompare(ag* s1, ag* s2)
    {
        int left = *((int*)(s1));
        int result;
        int right = *((int*)(s2));
        if ((left == right))
        {
            return 0;
        }
        if ((left == 0))
        {
            return -1;
        }
        if ((right == 0))
        {
            return 1;
        }
        // Compares over the unit count of s1. When that prefix matches, the length difference
        // decides: "ab" against "abc" gives 2 - 3 = -1.
        result = Module.CompareChars((ushort*)left, (ushort*)right, ((int)(((uint)Module.SysStringGetLength((void*)left)) >> 1)));
        if ((result != 0))
        {
            return result;
        }
        return (Module.WideStringLength(s1) - Module.WideStringLength(s2));
    }

    public static unsafe void VariantVectorDestruct(er* self)
    {
        Module.VariantVectorFree(((ev*)(self)));
    }

    /// <summary>
    /// Clears the byte at offset 12, then inserts one copy at the end. With base 2000 and count 3
    /// the end iterator is 2048, since each VARIANT takes 16 bytes.
    /// </summary>
    public static unsafe CWxVariant* VariantVectorAdd(er* self, CWxVariant* rValue)
    {
        *((sbyte*)((nint)self + 12)) = 0;
        int end = (*((int*)((nint)self + 8))) * 16 + *((int*)(self));
        return Module.VariantVectorInsert(((ev*)(self)), ((CWxVariant*)(end)), rValue, 1);
    }

    [SpecialName()]
    public static unsafe eo* NullPointerConstruct(eo* self)
    {
        *((int*)(self)) = 0;
        return self;
    }

    /// <summary>
    /// Releases every element and resets the header, including the byte at offset 12 set to 1. The
    /// copy afterwards passes a null iterator: because the base was just zeroed, the index works
    /// out as (0 - 0) &gt;&gt; 4 = 0, so rVector's elements land at the start.
    /// </summary>
    public static unsafe er* VariantVectorAssign(er* self, er* rVector)
    {
        Module.VariantVectorFree(((ev*)(self)));
        *((int*)(self)) = 0;
        *((int*)((nint)self + 4)) = 0;
        *((int*)((nint)self + 8)) = 0;
        *((sbyte*)((nint)self + 12)) = 1;
        int first;
        int items = *((int*)(rVector));
        first = items;
        // last is the base plus count times 16, so (last - first) >> 4 equals rVector's element
        // count.
        int last = ((*((int*)((nint)rVector + 8))) * 16) + items;
        *((sbyte*)((nint)self + 12)) = 0;
        Module.VariantVectorInsertRange(((ev*)(self)), ((CWxVariant*)(null)), ((CWxVariant*)(first)), ((last - first) >> 4));
        *((sbyte*)((nint)self + 12)) = 0;
        return self;
    }

    public static unsafe void VariantVectorBaseDestruct(ev* self)
    {
        Module.VariantVectorFree(self);
    }

    /// <summary>
    /// Tears down count VARIANTs with aub, stepping 16 bytes at a time, then frees the block with
    /// the same bit-4 adjustment as PointerVectorFree. A count of zero or less skips the loop, but
    /// the block is still freed.
    /// </summary>
    public static unsafe void VariantVectorFree(ev* self)
    {
        int block;
        uint remaining;
        int current;
        int size;
        uint items = ((uint)(*((int*)(self))));
        if ((items != 0u))
        {
            size = *((int*)((nint)self + 8));
            current = ((int)(items));
            if ((size > 0))
            {
                remaining = ((uint)(size));
                do
                {
                    int item = current;
                    current = current + 16;
                    Module.aub((tagVARIANT*)item);
                    remaining = remaining - 1u;
                }
                while ((remaining > 0u));
            }
            block = *((int*)(self));
            if (((block & 4) != 0))
            {
                block = (block - 4);
            }
            Module.FreeBlock((void*)block, null);
            *((int*)(self)) = 0;
        }
    }

    /// <summary>
    /// Same shape as PointerVectorInsert with a 16-byte stride. The gap opened by memmove is filled
    /// by VariantFill, which constructs each new slot as a copy of rValue.
    /// </summary>
    public static unsafe CWxVariant* VariantVectorInsert(ev* self, CWxVariant* it, CWxVariant* rValue, int nRepeat)
    {
        nint index = ((nint)it - *((int*)(self))) >> 4;
        Module.apl(self, (nRepeat + *((int*)((nint)self + 8))));
        CWxVariant* position;
        int items;
        int offset = ((int)(index * 16));
        items = *((int*)(self));
        position = (CWxVariant*)(offset + items);
        // The byte count covers the elements from position to the old end, e.g. 2 elements (32
        // bytes) when inserting at index 3 of 5.
        Module.memmove((void*)(nRepeat * 16 + (nint)position), (void*)position, (uint)(int)(((*((int*)((nint)self + 8)) * 16 - (nint)position + items) >> 4) * 16));
        Module.VariantFill(position, rValue, nRepeat);
        *((int*)((nint)self + 8)) = (*((int*)((nint)self + 8)) + nRepeat);
        return ((CWxVariant*)((offset + *((int*)(self)))));
    }

    /// <summary>
    /// Removed VARIANTs go through aub before the tail is moved over them. Their storage is then
    /// overwritten, not torn down again.
    /// </summary>
    public static unsafe CWxVariant* VariantVectorErase(ev* self, CWxVariant* first, CWxVariant* last)
    {
        int count = (int)(((nint)last - (nint)first) >> 4);
        nint index = (((nint)first - *((int*)(self))) >> 4);
        Module.apl(self, (*((int*)((nint)self + 8)) - count));
        CWxVariant* position;
        uint remaining;
        CWxVariant* current;
        int offset = ((int)((index * 16)));
        position = ((CWxVariant*)((offset + *((int*)(self)))));
        current = position;
        if ((count > 0))
        {
            remaining = ((uint)(count));
            do
            {
                CWxVariant* item = current;
                current = ((CWxVariant*)(((nint)current) + 16));
                Module.aub(((tagVARIANT*)(item)));
                remaining = remaining - 1u;
            }
            while ((remaining > 0u));
        }
        // Moves old count minus index minus removed elements, which is 2 elements (32 bytes) for 6
        // elements, index 2 and 2 removed.
        Module.memmove((void*)position, (void*)(count * 16 + (nint)position), (uint)(int)((((*((int*)((nint)self + 8)) * 16 - (nint)position + *((int*)(self))) >> 4) - count) * 16));
        *((int*)((nint)self + 8)) = (*((int*)((nint)self + 8)) - count);
        return ((CWxVariant*)((offset + *((int*)(self)))));
    }

    /// <summary>
    /// Frees only the pointer array. The buckets it points to are not visited.
    /// </summary>
    public static unsafe void BucketVectorFree(cy* self)
    {
        int block;
        uint items = ((uint)(*((int*)(self))));
        if ((items != 0u))
        {
            block = ((int)(items));
            if (((block & 4) != 0))
            {
                block = (block - 4);
            }
            Module.FreeBlock((void*)block, null);
            *((int*)(self)) = 0;
        }
    }

    /// <summary>
    /// Each slot gets aty and then an aua copy of rValue. Null slots are skipped but still use up
    /// one of count. The flag in the finally block stays false only when aty or aua throws, and in
    /// that case the empty delete overload is called. Returns the first slot.
    /// </summary>
    public static unsafe CWxVariant* VariantFill(CWxVariant* pDst, CWxVariant* rValue, int count)
    {
        CWxVariant* item;
        uint remaining;
        CWxVariant* first = pDst;
        if ((count > 0))
        {
            remaining = ((uint)(count));
            do
            {
                item = pDst;
                pDst = ((CWxVariant*)(((nint)pDst) + 16));
                bool constructed = false;
                try
                {
                    if ((item != null))
                    {
                        Module.aty(((tagVARIANT*)(item)));
                        Module.aua(((tagVARIANT*)(item)), ((tagVARIANT*)(rValue)));
                    }
                    constructed = true;
                }
                finally
                {
                    if ((constructed == false))
                    {
                        Module.delete(((void*)(item)), ((void*)(item)));
                    }
                }
                remaining = remaining - 1u;
            }
            while ((remaining > 0u));
        }
        return first;
    }

    public static unsafe bb.CBucket* CreateBucket()
    {
        bb.CBucket* head;
        bb.CBucket* bucket = ((bb.CBucket*)(Module.@new(((uint)(28)), null)));
        bool done = false;
        bb.CBucket* result;
        try
        {
            if ((bucket != null))
            {
                // The head sits 8 bytes into the block. Its two link words both hold its own
                // address and the word at head+8 is zero, which is how an empty doubly linked ring
                // is written.
                head = ((bb.CBucket*)((nint)bucket + 8));
                *((int*)((nint)head + 4)) = (int)head;
                *((int*)(head)) = (int)head;
                *((int*)((nint)head + 8)) = 0;
                result = bucket;
            }
            else
            {
                result = null;
            }
            done = true;
        }
        finally
        {
            if ((done == false))
            {
                Module.delete(((void*)(bucket)), ((_WXMEMINFO*)(null)));
            }
        }
        return result;
    }

    /// <summary>
    /// Opens a gap of nLen slots exactly as VariantVectorInsert does, then copies nLen consecutive
    /// source VARIANTs into it in order, before the count is raised.
    /// </summary>
    public static unsafe void VariantVectorInsertRange(ev* self, CWxVariant* it, CWxVariant* pStart, int nLen)
    {
        nint index = ((nint)it - *((int*)(self))) >> 4;
        Module.apl(self, (nLen + *((int*)((nint)self + 8))));
        CWxVariant* position;
        int items = *((int*)(self));
        position = ((CWxVariant*)((index * 16) + items));
        Module.memmove((void*)(nLen * 16 + (nint)position), (void*)position, (uint)(int)(((*((int*)((nint)self + 8)) * 16 - (nint)position + items) >> 4) * 16));
        Module.VariantCopyRange(position, pStart, nLen);
        *((int*)((nint)self + 8)) = (*((int*)((nint)self + 8)) + nLen);
    }

    /// <summary>
    /// Copies the same bucket pointer into each of the nRepeat new 4-byte slots. It is a plain
    /// pointer copy, with nothing passed to atp, and the count is raised only after all slots are
    /// written.
    /// </summary>
    public static unsafe bb.CBucket** BucketVectorInsert(cy* self, bb.CBucket** it, bb.CBucket** rValue, int nRepeat)
    {
        bb.CBucket** position;
        uint remaining;
        bb.CBucket** current;
        bb.CBucket** slot;
        int items;
        int index = (int)(((nint)it - *((int*)(self))) >> 2);
        Module.app(self, (nRepeat + *((int*)((nint)self + 8))));
        items = *((int*)(self));
        position = (bb.CBucket**)(index * 4 + items);
        Module.memmove((void*)(nRepeat * 4 + (nint)position), (void*)position, (uint)(int)((((*((int*)((nint)self + 8)) << 2) - (nint)position + items) >> 2) << 2));
        current = position;
        if ((nRepeat > 0))
        {
            remaining = ((uint)(nRepeat));
            do
            {
                slot = current;
                current = ((bb.CBucket**)(((nint)current) + 4));
                if ((slot != null))
                {
                    *((int*)(slot)) = *((int*)(rValue));
                }
                remaining = remaining - 1u;
            }
            while ((remaining > 0u));
        }
        *((int*)((nint)self + 8)) = (*((int*)((nint)self + 8)) + nRepeat);
        return ((bb.CBucket**)(((index * 4) + *((int*)(self)))));
    }

    /// <summary>
    /// Copies pSrc element by element into freshly constructed slots. pSrc advances only when the
    /// destination slot is non-null, so a null slot consumes a count without consuming a source
    /// element.
    /// </summary>
    public static unsafe CWxVariant* VariantCopyRange(CWxVariant* pDst, CWxVariant* pSrc, int count)
    {
        CWxVariant* item;
        uint remaining;
        CWxVariant* first = pDst;
        if ((count > 0))
        {
            remaining = ((uint)(count));
            do
            {
                item = pDst;
                pDst = ((CWxVariant*)(((nint)pDst) + 16));
                bool constructed = false;
                try
                {
                    if ((item != null))
                    {
                        Module.aty(((tagVARIANT*)(item)));
                        Module.aua(((tagVARIANT*)(item)), ((tagVARIANT*)(pSrc)));
                        pSrc = ((CWxVariant*)(((nint)pSrc) + 16));
                    }
                    constructed = true;
                }
                finally
                {
                    if ((constructed == false))
                    {
                        Module.delete(((void*)(item)), ((void*)(item)));
                    }
                }
                remaining = remaining - 1u;
            }
            while ((remaining > 0u));
        }
        return first;
    }

    /// <summary>
    /// Runs WxLibrary.Initialize at most once while ru is false, under a lock on the WxLibrary
    /// type, and only then forwards the request, so the library is set up before any class object
    /// is handed out.
    /// </summary>
    public static unsafe int _DllGetClassObject(_GUID* rclsid, _GUID* riid, void** ppv)
    {
        Monitor.Enter(typeof(WxLibrary));
        if ((Module.ru == false))
        {
            WxLibrary.Initialize();
            Module.ru = true;
        }
        Monitor.Exit(typeof(WxLibrary));
        return Module._WxDllGetClassObject(rclsid, riid, ppv);
    }

    /// <summary>
    /// Terminates the library only when the inner check returns 0 and ru is still true, then clears
    /// ru so that a later _DllGetClassObject initialises it again.
    /// </summary>
    public static int _DllCanUnloadNow()
    {
        int result = Module._WxDllCanUnloadNow();
        if ((result == 0))
        {
            Monitor.Enter(typeof(WxLibrary));
            if (Module.ru)
            {
                WxLibrary.Terminate();
                Module.ru = false;
            }
            Monitor.Exit(typeof(WxLibrary));
        }
        return result;
    }

    /// <summary>
    /// Returns the plain type unless the word at offset 4 equals the HashKey mixing step applied to
    /// the type itself; for type 8 that word must be 8*214013 + 2531011 = 4243115 XOR 256 =
    /// 4243371. When it matches and the type is 72, 8, 30 or 4095, the result is the type plus
    /// 65536, e.g. 8 becomes 65544.
    /// </summary>
    public static unsafe uint GetExtendedVariantType(tagVARIANT* pvt)
    {
        ushort type = *((ushort*)(pvt));
        if ((*((int*)((nint)pvt + 4)) == ((type * 214013 + 2531011) ^ (type << 5))))
        {
            switch ((int)type)
            {
                case 72:
                    return 65608u;
                case 8:
                    return 65544u;
                case 30:
                    return 65566u;
                case 4095:
                    return 69631u;
            }
        }
        return ((uint)(type));
    }

    /// <summary>
    /// Frees the BSTR with SysFreeString and clears the slot, so a second call does nothing.
    /// </summary>
    public static unsafe void BstrRelease(CWxBstr* self)
    {
        uint data = ((uint)(*((int*)(self))));
        if ((data != 0u))
        {
            Module.SysFreeString((ushort*)data);
            *((int*)(self)) = 0;
        }
    }

    /// <summary>
    /// Returns the byte distance from p back to the start of the previous UTF-16 character. An odd
    /// byte offset from pStart is first rounded down to a unit boundary, and that extra byte is
    /// included in the returned length.
    /// </summary>
    public static unsafe int Utf16PreviousCharLength(byte* pStart, byte* p)
    {
        byte* end = p;
        if (((((nint)p - (nint)pStart) & 1) != 0))
        {
            p = ((byte*)(((nint)p) - 1));
        }
        byte* lead;
        nint available = ((nint)p - (nint)pStart);
        // A surrogate pair needs at least 4 bytes before p, a low surrogate (mask 64512 giving
        // 56320) just before p and a high surrogate (giving 55296) before that. With units 0xD83D
        // and 0xDE00 ending at p, the result is 4.
        if (!(((nuint)available) < 4) && (((ushort)(*((ushort*)(((nint)p) - 2)) & 64512)) == 56320))
        {
            lead = ((byte*)(((nint)p) - 4));
            if ((((ushort)(*((ushort*)(lead)) & 64512)) == 55296))
            {
                return ((int)((nint)end - (nint)lead));
            }
        }
        // Otherwise the method steps back one unit when 2 bytes are available; with fewer it
        // returns only the rounding byte, so offset 1 returns 1 and offset 0 returns 0.
        if (!(((nuint)available) < 2))
        {
            p = ((byte*)(((nint)p) - 2));
        }
        return ((int)((nint)end - (nint)p));
    }

    /// <summary>
    /// Units outside the surrogate range 0xD800 to 0xDFFF come back as they are.
    /// </summary>
    public static unsafe uint Utf16DecodeChar(byte* p)
    {
        ushort lead = *((ushort*)(p));
        if ((((ushort)(lead & 63488)) != 55296))
        {
            return ((uint)(lead));
        }
        // A high surrogate is combined with a following low surrogate into (high & 1023) << 10 |
        // (low & 1023) plus 65536, so 0xD83D 0xDE00 gives 0xF600 + 0x10000 = 0x1F600. The unit at
        // p+2 is read whenever the lead is high, so the buffer must extend that far.
        if ((((ushort)(lead & 64512)) == 55296))
        {
            ushort trail = *((ushort*)((nint)p + 2));
            if ((((ushort)(trail & 64512)) == 56320))
            {
                return ((((lead & 1023u) << 10) | (trail & 1023u)) + 65536u);
            }
            // A high surrogate without a low one, or a lone low surrogate, decodes as 65533
            // (U+FFFD).
            return 65533u;
        }
        return 65533u;
    }

    /// <summary>
    /// Halves the byte distance into a unit count before calling aiu, so a 10-byte range passes 5
    /// units.
    /// </summary>
    public static unsafe ag* WideStringFromRange(ag* self, byte* p, byte* pEnd)
    {
        Module.aiu(self, ((ushort*)(p)), ((int)(((nuint)((nint)pEnd - (nint)p)) >> 1)));
        return self;
    }

    /// <summary>
    /// Returns the UTF-16 byte length of codePoint and writes the units only when pb is non-null,
    /// so passing null measures without writing.
    /// </summary>
    public static unsafe uint Utf16EncodeChar(uint codePoint, byte* pb)
    {
        if ((codePoint >= 55296u))
        {
            if (((codePoint < 56576u) 
                        || (codePoint >= 65536u)))
            {
                // Values from 65536 up to 1048575 become a surrogate pair. 0x1F600 minus 65536 is
                // 0xF600: its top bits give 0x3D | 0xD800 = 0xD83D and its low 10 bits give 0x200
                // | 0xDC00 = 0xDE00.
                if ((codePoint < 1048576u))
                {
                    if ((pb != null))
                    {
                        *((short*)pb) = ((short)((((uint)((int)codePoint - 65536)) >> 10) | 55296u));
                        *((short*)((nint)pb + 2)) = ((short)(((int)codePoint & 1023) | 56320));
                    }
                    return 4u;
                }
                // Larger values are written as the replacement unit 65533 and take 2 bytes.
                if ((pb != null))
                {
                    *((short*)(pb)) = unchecked((short)65533);
                }
                return 2u;
            }
        }
        if ((pb != null))
        {
            *((short*)pb) = ((short)(codePoint));
        }
        return 2u;
    }

    /// <summary>
    /// Calls aqh first when the position word at offset 16 is zero, then copies the position and
    /// the end (offset 24) into the caller's cursors. Returns true only while position is below
    /// end.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool MimeBufferGetRange(CMimeBuffer* self, Prs.bc* rcsrPos, Prs.bc* rcsrEnd)
    {
        if ((*((int*)((nint)self + 16)) == 0))
        {
            Module.aqh(self);
        }
        *((int*)(rcsrPos)) = *((int*)((nint)self + 16));
        *((int*)(rcsrEnd)) = *((int*)((nint)self + 24));
        return (((uint)((*((int*)((nint)self + 16))))) < ((uint)((*((int*)((nint)self + 24))))));
    }

    /// <summary>
    /// Fills the same way as MimeBufferGetRange. Reports the end only when the byte at offset 28 is
    /// set and the position has reached the end word, so an exhausted range with that byte clear
    /// does not count as the end.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool MimeBufferIsAtEnd(CMimeBuffer* self)
    {
        if ((*((int*)((nint)self + 16)) == 0))
        {
            Module.aqh(self);
        }
        int atEnd;
        if (((*((byte*)((nint)self + 28))) != 0) 
                    && (((uint)((*((int*)((nint)self + 16))))) >= ((uint)((*((int*)((nint)self + 24)))))))
        {
            atEnd = 1;
        }
        else
        {
            atEnd = 0;
        }
        return ((byte)atEnd) != 0;
    }

    public static unsafe void AnsiStringRelease(ae* self)
    {
        uint data = ((uint)(*((int*)(self))));
        if ((data != 0u))
        {
            Module.atq((void*)data);
            *((int*)(self)) = 0;
        }
    }

    /// <summary>
    /// Releases the current string and allocates room for cch UTF-16 units (cch * 2 bytes); cch 10
    /// asks for 20 bytes and SysStringCreate rounds that to capacity 32. The new string's length
    /// header is 0, and the caller receives the character area just after the 8-byte header.
    /// </summary>
    public static unsafe ushort* WideStringAllocate(ag* self, int cch)
    {
        int buffer;
        uint data = ((uint)(*((int*)(self))));
        if ((data != 0u))
        {
            Module.atq((void*)data);
            *((int*)(self)) = 0;
        }
        buffer = (int)Module.SysStringAllocate((cch << 1));
        *((int*)(self)) = buffer;
        if ((buffer != 0))
        {
            Module.atp((void*)buffer);
        }
        return ((ushort*)(*((int*)(self))));
    }

    public static unsafe void CollectionDestruct(cn* self)
    {
        Module.aqp(self);
    }

    /// <summary>
    /// Scans pBuf up to its zero terminator, stores the start at offset 8 and the end at offset 4,
    /// and zeroes the words at 0, 12 and 16.
    /// </summary>
    [SpecialName()]
    public static unsafe Prs.fh* Utf16CursorConstruct(Prs.fh* self, ushort* pBuf)
    {
        *((int*)(self)) = 0;
        ushort* end = pBuf;
        if ((*pBuf != 0))
        {
            do
            {
                end = ((ushort*)(((nint)end) + 2));
            }
            while ((*end != 0));
        }
        *((int*)((nint)self + 8)) = ((int)(pBuf));
        byte* last = ((byte*)(end));
        if (((((nint)end - (nint)pBuf) & 1) != 0))
        {
            last = ((byte*)(((nint)end) - 1));
        }
        // If the last unit before the terminator is a high surrogate, the end is pulled back by
        // one unit. For "A" followed by 0xD83D, the cursor covers only "A", so decoding never
        // pairs that surrogate with the terminator.
        if ((((nuint)(nint)last) > ((nuint)(nint)pBuf)))
        {
            byte* previous = ((byte*)(((nint)last) - 2));
            if ((((ushort)(*((ushort*)(previous)) & 64512)) == 55296))
            {
                last = previous;
            }
        }
        *((int*)((nint)self + 4)) = ((int)(last));
        *((int*)((nint)self + 12)) = 0;
        *((int*)((nint)self + 16)) = 0;
        return self;
    }

    /// <summary>
    /// Builds the string from the pointers stored at offset 0 of self and of rEnd, so rEnd must not
    /// lie before self.
    /// </summary>
    public static unsafe ag* CursorGetString(Prs.fj* self, ag* result, Prs.fj* rEnd)
    {
        Module.WideStringFromRange(result, ((byte*)(*((int*)(self)))), ((byte*)(*((int*)(rEnd)))));
        return result;
    }

    /// <summary>
    /// The string pointer of a fragment lives at offset 4; it goes through atq and the slot is
    /// zeroed, while the word at offset 0 is left as it is.
    /// </summary>
    public static unsafe void ValueFragmentDestruct(CValueFragment* self)
    {
        uint data;
        CValueFragment* text = ((CValueFragment*)((nint)self + 4));
        data = ((uint)(*((int*)(text))));
        if ((data != 0u))
        {
            Module.atq((void*)data);
            *((int*)(text)) = 0;
        }
    }

    /// <summary>
    /// Like CursorGetString, but the range from the two cursors' offset-0 pointers goes to ari.
    /// </summary>
    public static unsafe ag* CursorGetText(Prs.bc* self, ag* result, Prs.bc* rEnd)
    {
        Module.ari(result, ((byte*)(*((int*)(self)))), ((byte*)(*((int*)(rEnd)))));
        return result;
    }

    public static unsafe void FragmentVectorDestruct(fv* self)
    {
        Module.FragmentVectorFree(self);
    }

    /// <summary>
    /// End iterator is base plus count times 8. Unlike VariantVectorAdd, it leaves the byte at
    /// offset 12 as it is.
    /// </summary>
    public static unsafe CValueFragment* FragmentVectorAdd(fv* self, CValueFragment* rValue)
    {
        int end = ((*((int*)((nint)self + 8))) * 8) + *((int*)(self));
        return Module.FragmentVectorInsert(self, ((CValueFragment*)(end)), rValue, 1);
    }

    /// <summary>
    /// Same free sequence as VariantVectorFree, with an 8-byte stride and ValueFragmentDestruct for
    /// each element.
    /// </summary>
    public static unsafe void FragmentVectorFree(fv* self)
    {
        int block;
        uint remaining;
        int current;
        int size;
        uint items = ((uint)(*((int*)(self))));
        if ((items != 0u))
        {
            size = *((int*)((nint)self + 8));
            current = ((int)(items));
            if ((size > 0))
            {
                remaining = ((uint)(size));
                do
                {
                    int item = current;
                    current = current + 8;
                    Module.ValueFragmentDestruct((CValueFragment*)item);
                    remaining = remaining - 1u;
                }
                while ((remaining > 0u));
            }
            block = *((int*)(self));
            if (((block & 4) != 0))
            {
                block = (block - 4);
            }
            Module.FreeBlock((void*)block, null);
            *((int*)(self)) = 0;
        }
    }

    /// <summary>
    /// Destroys the removed fragments before the tail moves down. With 5 fragments, index 1 and 2
    /// removed, the memmove copies 2 elements (16 bytes).
    /// </summary>
    public static unsafe CValueFragment* FragmentVectorErase(fv* self, CValueFragment* first, CValueFragment* last)
    {
        int count = (int)(((nint)last - (nint)first) >> 3);
        CValueFragment* position;
        uint remaining;
        CValueFragment* current;
        int index = (int)(((nint)first - *((int*)(self))) >> 3);
        Module.art(self, (*((int*)((nint)self + 8)) - count));
        position = ((CValueFragment*)((index * 8) + *((int*)(self))));
        current = position;
        if ((count > 0))
        {
            remaining = ((uint)(count));
            do
            {
                CValueFragment* item = current;
                current = ((CValueFragment*)(((nint)current) + 8));
                Module.ValueFragmentDestruct(item);
                remaining = remaining - 1u;
            }
            while ((remaining > 0u));
        }
        Module.memmove((void*)position, (void*)(count * 8 + (nint)position), (uint)(int)(((((*((int*)((nint)self + 8)) << 3) - (nint)position + *((int*)(self))) >> 3) - count) << 3));
        *((int*)((nint)self + 8)) = (*((int*)((nint)self + 8)) - count);
        return ((CValueFragment*)((index * 8) + *((int*)(self))));
    }

    /// <summary>
    /// Opens a gap of nRepeat 8-byte slots after art receives the new count, fills it through
    /// FragmentFill and returns the first new slot rebuilt from the current base.
    /// </summary>
    public static unsafe CValueFragment* FragmentVectorInsert(fv* self, CValueFragment* it, CValueFragment* rValue, int nRepeat)
    {
        CValueFragment* position;
        int items;
        int index = (int)(((nint)it - *((int*)(self))) >> 3);
        Module.art(self, (nRepeat + *((int*)((nint)self + 8))));
        items = *((int*)(self));
        position = ((CValueFragment*)((index * 8) + items));
        Module.memmove((void*)(nRepeat * 8 + (nint)position), (void*)position, (uint)(int)((((*((int*)((nint)self + 8)) << 3) - (nint)position + items) >> 3) << 3));
        Module.FragmentFill(position, rValue, nRepeat);
        *((int*)((nint)self + 8)) = (*((int*)((nint)self + 8)) + nRepeat);
        return ((CValueFragment*)(((index * 8) + *((int*)(self)))));
    }

    /// <summary>
    /// Each new fragment copies rValue's word at offset 0 and shares its string pointer at offset
    /// 4, which is passed to atp when non-null. One source string therefore ends up referenced from
    /// every filled slot.
    /// </summary>
    public static unsafe CValueFragment* FragmentFill(CValueFragment* pDst, CValueFragment* rValue, int count)
    {
        CValueFragment* item;
        int text;
        uint remaining;
        CValueFragment* first = pDst;
        if ((count > 0))
        {
            remaining = ((uint)(count));
            do
            {
                item = pDst;
                pDst = ((CValueFragment*)(((nint)pDst) + 8));
                bool constructed = false;
                try
                {
                    if ((item != null))
                    {
                        *((int*)(item)) = *((int*)(rValue));
                        nint textSlot = ((nint)item + 4);
                        text = *((int*)((nint)rValue + 4));
                        *((int*)(textSlot)) = text;
                        if ((text != 0))
                        {
                            Module.atp((void*)text);
                        }
                    }
                    constructed = true;
                }
                finally
                {
                    if ((constructed == false))
                    {
                        Module.delete(((void*)(item)), ((void*)(item)));
                    }
                }
                remaining = remaining - 1u;
            }
            while ((remaining > 0u));
        }
        return first;
    }

    /// <summary>
    /// Same sequence as WideStringAllocate, except that cch goes to SysStringAllocate unscaled,
    /// because ANSI characters take one byte each.
    /// </summary>
    public static unsafe sbyte* AnsiStringAllocate(ae* self, int cch)
    {
        int buffer;
        uint data = ((uint)(*((int*)(self))));
        if ((data != 0u))
        {
            Module.atq((void*)data);
            *((int*)(self)) = 0;
        }
        buffer = (int)Module.SysStringAllocate(cch);
        *((int*)(self)) = buffer;
        if ((buffer != 0))
        {
            Module.atp((void*)buffer);
        }
        return ((sbyte*)(*((int*)(self))));
    }

    [SpecialName()]
    public static unsafe ae* AnsiStringAssign(ae* self, ae* str)
    {
        int source;
        uint data = ((uint)(*((int*)(self))));
        if ((data != 0u))
        {
            Module.atq((void*)data);
            *((int*)(self)) = 0;
        }
        source = *((int*)(str));
        *((int*)(self)) = source;
        if ((source != 0))
        {
            Module.atp((void*)source);
        }
        return self;
    }

    /// <summary>
    /// pcsType holds ascending pairs of inclusive low and high bounds. The walk stops at the first
    /// low bound above ch, so the table must end with a value above 255. With pairs 48..57 and
    /// 65..70, ch 66 passes 57, reaches 65..70 and returns true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool IsInCharRanges(byte ch, uint* pcsType)
    {
        uint* range = pcsType;
        uint value = ((uint)(ch));
        if ((value == uint.MaxValue))
        {
            return false;
        }
        while ((*range <= value))
        {
            range = ((uint*)(((nint)range) + 4));
            if ((*range >= value))
            {
                return true;
            }
            range = ((uint*)(((nint)range) + 4));
        }
        return false;
    }

    /// <summary>
    /// Rounds the space needed (cbLength plus 2 bytes for a terminator) up to a power of two of at
    /// least 16. cbLength 10 gives 12 &gt;&gt; 4 = 0, so capacity is 16; cbLength 14 gives 1, so
    /// 32; cbLength 30 gives 2, so 64.
    /// </summary>
    public static unsafe WxSysString.CSysString* SysStringCreate(int cbLength)
    {
        WxSysString.CSysString* header;
        uint blocks = ((uint)(cbLength + 2)) >> 4;
        int bits = 0;
        while ((blocks != 0u))
        {
            blocks = blocks >> 1;
            bits = bits + 1;
        }
        uint capacity = 1u << (bits + 4);
        // The 8 extra bytes hold the capacity and a length word, which is set to 0, ahead of the
        // character data.
        header = ((WxSysString.CSysString*)(Module.avy(capacity + 8u, null)));
        bool constructed = false;
        try
        {
            if ((header != null))
            {
                *((int*)(header)) = (int)capacity;
                *((int*)((nint)header + 4)) = 0;
            }
            constructed = true;
        }
        finally
        {
            if ((constructed == false))
            {
                Module.delete(((void*)(header)), ((void*)(header)));
            }
        }
        return header;
    }

    /// <summary>
    /// The returned pointer sits 8 bytes past the header, which is why SysStringGetCapacity reads
    /// offset -8 and the length accessors use offset -4. They work only on pointers obtained from
    /// here.
    /// </summary>
    public static unsafe void* SysStringAllocate(int cbLength)
    {
        return ((void*)((nint)Module.SysStringCreate(cbLength) + 8));
    }

    public static unsafe int SysStringGetCapacity(void* pstr)
    {
        return *((int*)((nint)pstr - 8));
    }

    /// <summary>
    /// Writes the byte length at offset -4, the same word that SysStringGetLength reads back.
    /// </summary>
    public static unsafe int SysStringSetLength(void* pstr, int cbLength)
    {
        *((int*)((nint)pstr - 8 + 4)) = cbLength;
        return cbLength;
    }

    public static unsafe int SysStringGetLength(void* pstr)
    {
        return *((int*)((nint)pstr - 4));
    }

    [SpecialName()]
    public static unsafe CWxBstr* BstrConstruct(CWxBstr* self, ushort* handle, [MarshalAs(UnmanagedType.U1)] bool bCopy)
    {
        int bstr;
        if ((handle != null))
        {
            bstr = (int)Module.SysAllocString(handle);
        }
        else
        {
            bstr = 0;
        }
        *((int*)(self)) = bstr;
        return self;
    }

    [SpecialName()]
    public static unsafe CWxBstr* BstrAssign(CWxBstr* self, ushort* handle)
    {
        uint data;
        int bstr;
        if ((handle != null))
        {
            bstr = (int)Module.SysAllocString(handle);
        }
        else
        {
            bstr = 0;
        }
        data = ((uint)(*((int*)(self))));
        if ((data != 0u))
        {
            Module.SysFreeString((ushort*)data);
            *((int*)(self)) = 0;
        }
        *((int*)(self)) = bstr;
        return self;
    }

    /// <summary>
    /// Same release sequence as WideStringRelease, for a byte buffer.
    /// </summary>
    public static unsafe void BytesRelease(CWxBytes* self)
    {
        uint data = ((uint)(*((int*)(self))));
        if ((data != 0u))
        {
            Module.atq((void*)data);
            *((int*)(self)) = 0;
        }
    }

    /// <summary>
    /// Subtracts a fixed offset from the 64-bit tick count, then multiplies by
    /// 1.1574074074074074E-12 * 8.64E+07, which is 1E-4, turning 100-nanosecond ticks into
    /// milliseconds. Adding 0.5 before floor rounds to the nearest millisecond, and the last
    /// factor, 1/86400000, turns milliseconds into days with a fraction.
    /// </summary>
    public static unsafe double WxDateFromFiletime(_FILETIME* pFiletime)
    {
        return Module.floor((*((long*)(pFiletime)) - 94353120000000000L) * 1.1574074074074074E-12 * 8.64E+07 + 0.5) * 1.1574074074074074E-08;
    }

    /// <summary>
    /// Sets type tag 1 (VT_NULL) and zeroes the 32 bits at offset 4, leaving the value area as it
    /// was.
    /// </summary>
    public static unsafe void WxVariantInit(tagVARIANT* pv)
    {
        *((short*)(pv)) = 1;
        *((int*)((nint)pv + 4)) = 0;
    }

    public static unsafe void WxVariantInit(tagVARIANT* pv, uint ulVal, ushort vt)
    {
        Module.VariantSetUInt32(pv, ulVal, vt);
    }

    public static unsafe void WxVariantInit(tagVARIANT* pv, ulong ullVal, ushort vt)
    {
        Module.aue(pv, ullVal, vt);
    }

    /// <summary>
    /// Stores the pointer without copying it. vt 18 produces tag 16402 (18 plus 16384); any other
    /// vt produces tag 8.
    /// </summary>
    public static unsafe void WxVariantInit(tagVARIANT* pv, ushort* bstrVal, ushort vt)
    {
        *((int*)((nint)pv + 4)) = 0;
        if ((vt == 18))
        {
            *((short*)(pv)) = 16402;
            *((int*)((nint)pv + 8)) = ((int)(bstrVal));
        }
        else
        {
            *((short*)(pv)) = 8;
            *((int*)((nint)pv + 8)) = ((int)(bstrVal));
        }
    }

    /// <summary>
    /// Unlike WideStringAssign, stores str itself rather than the pointer held by another wrapper,
    /// passing it to atp when non-null.
    /// </summary>
    public static unsafe ag* WideStringAttach(ag* self, _WXSTRW* str)
    {
        uint data = ((uint)(*((int*)(self))));
        if ((data != 0u))
        {
            Module.atq((void*)data);
            *((int*)(self)) = 0;
        }
        *((int*)(self)) = ((int)(str));
        if ((str != null))
        {
            Module.atp(((void*)(str)));
        }
        return self;
    }

    /// <summary>
    /// Switches on vt - 2, so vt 2 through 23 map to cases 0 through 21. Types 6, 8, 9, 10 and 12
    /// through 15 hit empty cases, and their type tag is left as it was; only the word at offset 4
    /// is cleared.
    /// </summary>
    public static unsafe void VariantSetUInt32(tagVARIANT* pv, uint zVal, ushort vt)
    {
        *((int*)((nint)pv + 4)) = 0;
        switch ((vt - 2))
        {
            case 0:
                *((short*)(pv)) = 2;
                *((short*)((nint)pv + 8)) = ((short)(zVal));
                break;
            case 1:
                *((short*)(pv)) = 3;
                *((int*)((nint)pv + 8)) = ((int)(zVal));
                break;
            case 2:
                *((short*)(pv)) = 4;
                *((float*)((nint)pv + 8)) = ((float)(((double)(zVal))));
                break;
            case 3:
                *((short*)(pv)) = 5;
                *((double*)((nint)pv + 8)) = ((double)(zVal));
                break;
            case 4:
                break;
            case 5:
                *((short*)(pv)) = 7;
                *((double*)((nint)pv + 8)) = ((double)(zVal));
                break;
            case 6:
                break;
            case 7:
                break;
            case 8:
                *((short*)(pv)) = 10;
                *((int*)((nint)pv + 8)) = ((int)(zVal));
                break;
            case 9:
                *((short*)(pv)) = 11;
                nint boolSlot = ((nint)pv + 8);
                // Nonzero zVal becomes -1 (VARIANT_TRUE) and zero becomes ~(-1) = 0, so zVal 5
                // stores -1.
                int boolValue = -1;
                if ((zVal == 0u))
                {
                    boolValue = (~boolValue);
                }
                *((short*)(boolSlot)) = ((short)(boolValue));
                break;
            case 10:
                break;
            case 11:
                break;
            case 12:
                break;
            case 13:
                break;
            case 14:
                *((short*)(pv)) = 16;
                *((sbyte*)((nint)pv + 8)) = ((sbyte)(zVal));
                break;
            case 15:
                *((short*)(pv)) = 17;
                *((sbyte*)((nint)pv + 8)) = ((sbyte)(zVal));
                break;
            case 16:
                *((short*)(pv)) = 18;
                *((short*)((nint)pv + 8)) = ((short)(zVal));
                break;
            case 17:
                *((short*)(pv)) = 19;
                *((int*)((nint)pv + 8)) = ((int)(zVal));
                break;
            case 18:
                *((short*)(pv)) = 20;
                *((ulong*)((nint)pv + 8)) = ((ulong)(zVal));
                break;
            case 19:
                *((short*)(pv)) = 21;
                *((ulong*)((nint)pv + 8)) = ((ulong)(zVal));
                break;
            case 20:
                *((short*)(pv)) = 22;
                *((int*)((nint)pv + 8)) = ((int)(zVal));
                break;
            case 21:
                *((short*)(pv)) = 23;
                *((int*)((nint)pv + 8)) = ((int)(zVal));
                break;
        }
    }

    /// <summary>
    /// Ignores both arguments and returns the count from CoAddRefServerProcess.
    /// </summary>
    public static unsafe uint ExternalConnectionAdd(CWxExternalConnection* self, uint extconn, uint reserved)
    {
        return Module.CoAddRefServerProcess();
    }

    public static unsafe uint ExternalConnectionRelease(CWxExternalConnection* self, uint extconn, uint reserved, int fLastReleaseCloses)
    {
        // When CoReleaseServerProcess brings the count to zero and fLastReleaseCloses is nonzero,
        // WxOnZeroAppReferences posts the shutdown message. The count is returned either way.
        uint references = Module.CoReleaseServerProcess();
        if (((references == 0u) 
                    && (0 != fLastReleaseCloses)))
        {
            Module.WxOnZeroAppReferences();
        }
        return references;
    }

    public static unsafe void ErrBstrDestruct(CWxErrBstr* self)
    {
        uint data = ((uint)(*((int*)(self))));
        if ((data != 0u))
        {
            Module.SysFreeString((ushort*)data);
            *((int*)(self)) = 0;
        }
    }

    /// <summary>
    /// Performs the same free-and-clear sequence as ErrBstrDestruct.
    /// </summary>
    public static unsafe void ErrBstrFree(CWxErrBstr* self)
    {
        uint data = ((uint)(*((int*)(self))));
        if ((data != 0u))
        {
            Module.SysFreeString((ushort*)data);
            *((int*)(self)) = 0;
        }
    }

    /// <summary>
    /// A null string counts as trimmed. Otherwise the allocation is shrunk to wcslen characters
    /// only when that length is shorter than SysStringLen, and false is returned only if
    /// SysReAllocStringLen fails.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool ErrBstrTrim(CWxErrBstr* self)
    {
        uint length;
        uint data = ((uint)(*((int*)(self))));
        if ((data == 0u))
        {
            return true;
        }
        uint allocated = (Module.SysStringLen((ushort*)data) + 1u);
        length = Module.wcslen(((ushort*)(*((int*)(self)))));
        if (((length < (allocated - 1u)) 
                    && (0 == Module.SysReAllocStringLen(((ushort**)(self)), ((ushort*)(*((int*)(self)))), length))))
        {
            return false;
        }
        return true;
    }

    /// <summary>
    /// Grows the buffer to a multiple of 256 characters, copies the old text, and updates *cchBuf
    /// to the new capacity.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool ErrBstrGrow(CWxErrBstr* self, uint* cchBuf, uint cchMin)
    {
        ushort* buffer;
        uint capacity;
        if ((cchMin != 0u))
        {
            // Rounds cchMin up to the next multiple of 256, so 300 gives 512. If the current
            // buffer already holds that many, it is kept as it is.
            capacity = ((((cchMin - 1u) >> 8) + 1u) * 256u);
            if ((capacity <= *cchBuf))
            {
                return true;
            }
        }
        else
        {
            // With cchMin 0 the buffer moves one 256 step past its current size, so 256 becomes
            // 512.
            capacity = (((*cchBuf >> 8) + 1u) * 256u);
        }
        // SysAllocStringLen with a null source allocates capacity - 1 characters plus a
        // terminator, with undefined contents, which is why an empty start writes a terminator at
        // the first character.
        buffer = Module.SysAllocStringLen(null, (capacity - 1u));
        if ((buffer == null))
        {
            return false;
        }
        uint data = ((uint)(*((int*)(self))));
        if ((data != 0u))
        {
            Module.wcscpy(buffer, (ushort*)data);
            Module.SysFreeString((ushort*)(*((int*)(self))));
        }
        else
        {
            *buffer = 0;
        }
        *((int*)(self)) = ((int)(buffer));
        *cchBuf = capacity;
        return true;
    }

    public static unsafe void ErrorInfoPopStack(CWxErrorInfo* self, uint nPopStackFunctions)
    {
    }

    public static void _WxErrorInitialize()
    {
    }

    public static void _WxErrorTerminate()
    {
    }

    public static void _WxErrorTerminateProcess()
    {
    }

    [SpecialName()]
    public static unsafe ip* ErrorInfoPointerConstruct(ip* self)
    {
        *((int*)(self)) = 0;
        return self;
    }

    public static unsafe IErrorInfo* ErrorInfoPointerGet(ip* self)
    {
        return ((IErrorInfo*)(*((int*)(self))));
    }

    public static unsafe void RegistryKeyDestruct(CWxRegistryKey* self)
    {
        Module.avu(((jc*)(self)));
    }

    /// <summary>
    /// Frees the language DLL held in the global handle and nulls it, so later calls do nothing
    /// until it is loaded again.
    /// </summary>
    public static unsafe void LanguageDllUnload(_LoadLanguageDLL* self)
    {
        if ((g_hLanguageDLL != null))
        {
            Module.FreeLibrary(g_hLanguageDLL);
            g_hLanguageDLL = null;
        }
    }

    public static unsafe void RegistryKeyBaseDestruct(jc* self)
    {
        Module.avu(self);
    }

    [SpecialName()]
    public static unsafe db* FilePointerConstruct(db* self)
    {
        *((int*)(self)) = 0;
        return self;
    }

    public static unsafe Stm.IFile* FilePointerGet(db* self)
    {
        return ((Stm.IFile*)(*((int*)(self))));
    }

    /// <summary>
    /// Ignores memoryInfo. The header is found 8 bytes below p, rounded down to a multiple of 8, so
    /// p 0x1010 gives 0x1008. The low 12 bits of the word at header+4 are then subtracted to reach
    /// the block handed to HeapFree on the heap stored at offset 32 of the process globals.
    /// </summary>
    public static unsafe void delete(void* p, _WXMEMINFO* memoryInfo)
    {
        _WXMEMINFO* info = ((_WXMEMINFO*)(((nint)p - 8) & -8));
        Module.HeapFree(((void*)(*((int*)((nint)g_pWxLibProcessGlobals + 32)))), 0u, ((void*)((nint)info - (*((int*)((nint)info + 4)) & 4095))));
    }

    /// <summary>
    /// Uses the same header arithmetic as delete, and the vector Free methods use it to release
    /// their element blocks.
    /// </summary>
    public static unsafe void FreeBlock(void* p, _WXMEMINFO* memoryInfo)
    {
        _WXMEMINFO* info = ((_WXMEMINFO*)(((nint)p - 8) & -8));
        Module.HeapFree(((void*)(*((int*)((nint)g_pWxLibProcessGlobals + 32)))), 0u, ((void*)((nint)info - (*((int*)((nint)info + 4)) & 4095))));
    }

    /// <summary>
    /// Returns 1 while ox is nonzero and 0 otherwise. _DllCanUnloadNow tears the library down only
    /// on 0.
    /// </summary>
    public static int _WxDllCanUnloadNow()
    {
        int result;
        if ((Module.ox != 0u))
        {
            result = 1;
        }
        else
        {
            result = 0;
        }
        return result;
    }

    /// <summary>
    /// Reads at most nMaxLen decimal digits and stops at the first non-digit. It advances *ppStr
    /// past what was read and reports the digit count through pnLen when that is non-null. For
    /// "123x" with nMaxLen 2 it returns 12, sets 2 and leaves *ppStr at "3x".
    /// </summary>
    public static unsafe int ParseDecimal(ushort** ppStr, uint nMaxLen, uint* pnLen)
    {
        ushort ch;
        ushort* current = *ppStr;
        uint digits = 0u;
        int value = 0;
        ch = *current;
        if ((ch >= 48u))
        {
            while (((ch <= 57u) 
                        && (digits < nMaxLen)))
            {
                value = ((((int)(ch)) + (10 * value)) - 48);
                current = ((ushort*)(((nint)current) + 2));
                digits = digits + 1u;
                ch = *current;
                if ((ch < 48u))
                {
                    break;
                }
            }
        }
        *ppStr = current;
        if ((pnLen != null))
        {
            *pnLen = digits;
        }
        return value;
    }

    /// <summary>
    /// Posts to the thread id at offset 40 of the process globals the message stored at offset 44,
    /// with both parameters zero.
    /// </summary>
    public static unsafe void WxOnZeroAppReferences()
    {
        Module.PostThreadMessageW(((uint)(*((int*)((nint)g_pWxLibProcessGlobals + 40)))), ((uint)(*((int*)((nint)g_pWxLibProcessGlobals + 44)))), 0u, 0);
    }

    public static unsafe void CounterDestruct(f* self)
    {
    }

    /// <summary>
    /// Returns 3 once any of the three termination flags is set. Otherwise it returns 1 if
    /// SetUnloadRequested has run (abg true) and 0 if not.
    /// </summary>
    public static int GetTerminationState()
    {
        if ((((Module._C_Termination_Done == 0) 
                    && (Module._C_Exit_Done == 0)) 
                    && (Module.abf == false)))
        {
            int state;
            if ((Module.abg == false))
            {
                state = 0;
            }
            else
            {
                state = 1;
            }
            return state;
        }
        return 3;
    }

    public static void LibraryAddRef()
    {
        Module._WxLibAddRef();
    }

    public static void SetUnloadRequested()
    {
        Module.abg = true;
    }

    public static void LibraryRelease()
    {
        Module._WxLibRelease(true);
    }

    /// <summary>
    /// Stores the initial value as the only 32-bit field.
    /// </summary>
    [SpecialName()]
    public static unsafe f* CounterConstruct(f* self, uint tInitialValue)
    {
        *((int*)(self)) = ((int)(tInitialValue));
        return self;
    }

    /// <summary>
    /// Destroys the array with SafeArrayDestroy and clears the slot, so a second call does nothing.
    /// </summary>
    public static unsafe void SafeArrayRelease(CWxSafeArray* self)
    {
        uint data = ((uint)(*((int*)(self))));
        if ((data != 0u))
        {
            Module.SafeArrayDestroy((tagSAFEARRAY*)data);
            *((int*)(self)) = 0;
        }
    }

    public static void _WxDeadlockPreventTerminateProcess()
    {
    }

    /// <summary>
    /// Frees only the block, with the same bit-4 adjustment, without visiting any element.
    /// </summary>
    public static unsafe void BufferVectorFree(kr* self)
    {
        int block;
        uint items = ((uint)(*((int*)(self))));
        if ((items != 0u))
        {
            block = ((int)(items));
            if (((block & 4) != 0))
            {
                block = (block - 4);
            }
            Module.FreeBlock((void*)block, null);
            *((int*)(self)) = 0;
        }
    }

    /// <summary>
    /// Returns the day of the month of the nWeek-th occurrence of unWeekday, counting back from the
    /// month's end when nWeek is not positive, or uint.MaxValue when no such day exists. axg
    /// supplies the month length and axh's result modulo 7 is taken as the weekday of a date.
    /// </summary>
    public static uint GetNthWeekdayOfMonth(int nYear, uint unOneBasedMonth, uint unWeekday, int nWeek)
    {
        uint daysInMonth = Module.axg(nYear, unOneBasedMonth);
        uint fromEnd;
        if ((nWeek > 0))
        {
            // If day 1 has weekday 3 and 5 is wanted in week 2, the result is 7 + (5 - 3 + 7) % 7
            // + 1 = 10. A result past the month length yields uint.MaxValue.
            uint day = ((uint)((nWeek - 1) * 7)) + ((unWeekday - (Module.axh(nYear, unOneBasedMonth, 1u) % 7u) + 7u) % 7u) + 1u;
            if ((day > daysInMonth))
            {
                return uint.MaxValue;
            }
            return day;
        }
        // The offset from the last day adds (-nWeek - 1) weeks. With 31 days, the last day on
        // weekday 2 and weekday 5 wanted, nWeek -1 gives 4 and day 27, while -2 gives 11 and day
        // 20. nWeek 0 makes the unsigned offset wrap, so it always returns uint.MaxValue.
        fromEnd = (((Module.axh(nYear, unOneBasedMonth, daysInMonth) % 7u) - unWeekday + 7u) % 7u) - ((uint)(nWeek * 7)) - 7u;
        if ((fromEnd >= daysInMonth))
        {
            return uint.MaxValue;
        }
        return (daysInMonth - fromEnd);
    }

    /// <summary>
    /// Fills a SYSTEMTIME for year wYear from a rule record. The month and time fields are copied,
    /// and the day-of-week field is set to 65535. The day comes from GetNthWeekdayOfMonth, where
    /// the rule's wDayOfWeek names the weekday and its wDay names the occurrence.
    /// </summary>
    public static unsafe void ResolveTransitionDate(_SYSTEMTIME* lpDate, _SYSTEMTIME* lpInfo, ushort wYear)
    {
        *((ushort*)(lpDate)) = wYear;
        *((ushort*)((nint)lpDate + 2)) = *((ushort*)((nint)lpInfo + 2));
        *((short*)((nint)lpDate + 4)) = unchecked((short)65535);
        int week;
        // Occurrences 0 to 4 pass through as the week number and 5 or more become -1, meaning the
        // last one in the month. Occurrence 0 and unreachable days both end up as a stored day of
        // 65535.
        ushort occurrence = *((ushort*)((nint)lpInfo + 6));
        if ((occurrence < 5u))
        {
            week = ((int)(occurrence));
        }
        else
        {
            week = (-1);
        }
        *((short*)((nint)lpDate + 6)) = ((short)(Module.GetNthWeekdayOfMonth(wYear, *((ushort*)((nint)lpDate + 2)), *((ushort*)((nint)lpInfo + 4)), week)));
        *((ushort*)((nint)lpDate + 8)) = *((ushort*)((nint)lpInfo + 8));
        *((ushort*)((nint)lpDate + 10)) = *((ushort*)((nint)lpInfo + 10));
        *((ushort*)((nint)lpDate + 12)) = *((ushort*)((nint)lpInfo + 12));
        *((ushort*)((nint)lpDate + 14)) = *((ushort*)((nint)lpInfo + 14));
    }

    /// <summary>
    /// Returns 1 (nonzero, success for this Win32-style signature) without calling into the heap.
    /// </summary>
    public static unsafe int HeapSetInformationNoOp(void* HeapHandle, int HeapInformationClass, void* HeapInformation, uint HeapInformationLength)
    {
        return 1;
    }

    public static void _WxInstallStructuredExceptionTranslator()
    {
        Module.bct();
    }

    public static unsafe WXINTERFACEMAPENTRY* BufferedStreamGetInterfaceMap(Stm.CBufferedStream* self)
    {
        return Module.axo();
    }

    /// <summary>
    /// Returns the state word at offset 20.
    /// </summary>
    public static unsafe int BufferedStreamGetState(Stm.CBufferedStream* self)
    {
        return *((int*)((nint)self + 20));
    }

    /// <summary>
    /// Hands back the unread range: the read position at offset 28 and its limit at offset 32.
    /// </summary>
    public static unsafe void BufferedStreamGetReadBuffer(Stm.CBufferedStream* self, void** ppvData, void** ppvEnd)
    {
        *((int*)(ppvData)) = *((int*)((nint)self + 28));
        *((int*)(ppvEnd)) = *((int*)((nint)self + 32));
    }

    /// <summary>
    /// A position inside the current range, from the current read position up to the end, is
    /// accepted. Anything outside it, including a step backwards, moves the read position to the
    /// end, so the buffer counts as consumed.
    /// </summary>
    public static unsafe void BufferedStreamSetReadPosition(Stm.CBufferedStream* self, void* pvData)
    {
        if (!(((nuint)(nint)pvData) < ((uint)(*((int*)((nint)self + 28))))) && !(((nuint)(nint)pvData) > ((uint)(*((int*)((nint)self + 32))))))
        {
            *((int*)((nint)self + 28)) = ((int)(pvData));
        }
        else
        {
            *((int*)((nint)self + 28)) = *((int*)((nint)self + 32));
        }
    }

    /// <summary>
    /// Signals the end only when the byte at offset 36 is set and the read position has reached the
    /// limit. Otherwise an empty buffer may still be refilled.
    /// </summary>
    public static unsafe short BufferedStreamIsAtEnd(Stm.CBufferedStream* self)
    {
        short atEnd;
        if (((*((byte*)((nint)self + 36))) != 0) 
                    && (((uint)((*((int*)((nint)self + 28))))) >= ((uint)((*((int*)((nint)self + 32)))))))
        {
            atEnd = 1;
        }
        else
        {
            atEnd = 0;
        }
        return atEnd;
    }

    /// <summary>
    /// A write position of 0 means no write buffer, and both outputs are null. Otherwise it returns
    /// the write position at offset 44 and the limit at offset 40.
    /// </summary>
    public static unsafe void BufferedStreamGetWriteBuffer(Stm.CBufferedStream* self, void** ppvData, void** ppvEnd)
    {
        uint written = ((uint)(*((int*)((nint)self + 44))));
        if ((written == 0u))
        {
            *((int*)(ppvData)) = 0;
            *((int*)(ppvEnd)) = 0;
        }
        else
        {
            *((int*)(ppvData)) = ((int)(written));
            *((int*)(ppvEnd)) = *((int*)((nint)self + 40));
        }
    }

    /// <summary>
    /// A position between the current write position and the limit is accepted. One at or beyond
    /// the limit is clamped to the limit, and one before the current position is ignored, so the
    /// write position never moves backwards here.
    /// </summary>
    public static unsafe void BufferedStreamSetWritePosition(Stm.CBufferedStream* self, void* pvEndOfWritten)
    {
        if (!(((nuint)(nint)pvEndOfWritten) < ((uint)(*((int*)((nint)self + 44))))) && !(((nuint)(nint)pvEndOfWritten) > ((uint)(*((int*)((nint)self + 40))))))
        {
            *((int*)((nint)self + 44)) = ((int)(pvEndOfWritten));
        }
        else
        {
            uint limit = ((uint)(*((int*)((nint)self + 40))));
            if (!(((nuint)(nint)pvEndOfWritten) < limit))
            {
                *((int*)((nint)self + 44)) = ((int)(limit));
            }
        }
    }

    public static unsafe WXINTERFACEMAPENTRY* TempFileGetInterfaceMap(Stm.CTempFile* self)
    {
        return Module.azq();
    }

    /// <summary>
    /// Passes the handle to baz and clears the slot, so a second call does nothing.
    /// </summary>
    public static unsafe void FileHandleRelease(lu* self)
    {
        uint handle = ((uint)(*((int*)(self))));
        if ((handle != 0u))
        {
            Module.baz((void*)handle);
            *((int*)(self)) = 0;
        }
    }

    public static unsafe int TempFileLockRegion(Stm.CTempFile* self, ulong libOffset, ulong cb, uint dwLockType)
    {
        return -2147467263;
    }

    public static unsafe int TempFileUnlockRegion(Stm.CTempFile* self, ulong libOffset, ulong cb, uint dwLockType)
    {
        return -2147467263;
    }

    /// <summary>
    /// Uses self minus 4 as the IFile pointer, or null when self minus 12 is zero, and forwards the
    /// seek with the word at offset 28 to bbc, returning its HRESULT.
    /// </summary>
    public static unsafe int TempFileSeek(Stm.CTempFile* self, long llMove, uint ulOrigin, ulong* pullNewPosition)
    {
        Stm.CTempFile* file;
        if ((((nint)self - 12) != 0))
        {
            file = ((Stm.CTempFile*)(((nint)self - 4)));
        }
        else
        {
            file = null;
        }
        return Module.bbc(((uint*)((nint)self + 28)), ((Stm.IFile*)(file)), llMove, ulOrigin, pullNewPosition);
    }

    public static unsafe int TempFileRevert(Stm.CTempFile* self)
    {
        return -2147467263;
    }

    public static unsafe void HandleVectorDestruct(lz* self)
    {
        Module.HandleVectorFree(self);
    }

    /// <summary>
    /// Uses the same release-and-clear sequence as FileHandleRelease.
    /// </summary>
    public static unsafe void MappingRelease(ma* self)
    {
        uint handle = ((uint)(*((int*)(self))));
        if ((handle != 0u))
        {
            Module.baz((void*)handle);
            *((int*)(self)) = 0;
        }
    }

    /// <summary>
    /// Releases each 4-byte handle slot through FileHandleRelease before freeing the block, with
    /// the same bit-4 adjustment as the other vectors.
    /// </summary>
    public static unsafe void HandleVectorFree(lz* self)
    {
        int block;
        uint remaining;
        int current;
        int size;
        uint items = ((uint)(*((int*)(self))));
        if ((items != 0u))
        {
            size = *((int*)((nint)self + 8));
            current = ((int)(items));
            if ((size > 0))
            {
                remaining = ((uint)(size));
                do
                {
                    int item = current;
                    current = current + 4;
                    Module.FileHandleRelease((lu*)item);
                    remaining = remaining - 1u;
                }
                while ((remaining > 0u));
            }
            block = *((int*)(self));
            if (((block & 4) != 0))
            {
                block = (block - 4);
            }
            Module.FreeBlock((void*)block, null);
            *((int*)(self)) = 0;
        }
    }

    public static unsafe WXINTERFACEMAPENTRY* FileOnFileGetInterfaceMap(Stm.CFileOnFile* self)
    {
        return Module.bbo();
    }
}
