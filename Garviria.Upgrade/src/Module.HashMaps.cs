/*
 * Implements, over raw 32-bit pointers read at fixed byte offsets, the pieces of several
 * pointer-sized-element arrays, reference-holding wrappers and chained hash tables. The arrays
 * keep a data pointer at offset 0 and a count at offset 8, and insert by shifting the tail with
 * memmove. The hash tables hash a key into a slot of a bucket-pointer array at offset 56 and chain
 * buckets in a list at offset 44. Each bucket holds a node list at its offset 8 and keeps an
 * element count at offset 68. Iterators are a single node pointer, and iky walks them across
 * bucket boundaries. Wrapper release helpers clear the held pointer so that repeated calls do
 * nothing.
 */
using System.Runtime.InteropServices;

internal partial class Module
{
    /// <summary>
    /// Iterators hold exactly one field, the node pointer in their first 4 bytes, so copying and
    /// comparing them is a single int operation.
    /// </summary>
    public static unsafe lj.ConstIterator* ijq(lj.ConstIterator* c, lj.ConstIterator* rIter)
    {
        *(int*)(c) = *(int*)(rIter);
        return c;
    }

    /// <summary>
    /// Returns the address 12 bytes into the current node, where ill locates the stored value.
    /// </summary>
    public static unsafe lv* ijr(lj.ConstIterator* c)
    {
        lv* value = ill(c);
        return value;
    }

    /// <summary>
    /// Advances in place through iky, which can move into the next bucket. It returns the same
    /// iterator so that calls can be chained.
    /// </summary>
    public static unsafe lj.ConstIterator* ijs(lj.ConstIterator* c)
    {
        *(int*)(c) = (int)(iky((lj.CNode*)(*(int*)(c))));
        lj.ConstIterator* result = c;
        return result;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool ijt(lj.ConstIterator* c, lj.ConstIterator* rIter)
    {
        // Inverse of ilm: true when the two iterators hold different node addresses.
        byte result = (byte)(!ilm(c, rIter) ? 1 : 0);
        return result != 0;
    }

    /// <summary>
    /// Mutable-iterator counterpart of ijr. Both yield node address + 12.
    /// </summary>
    public static unsafe lv* iju(lj.Iterator* c)
    {
        lv* value = ilo(c);
        return value;
    }

    /// <summary>
    /// Stores the handle, then ilq calls isj on it when it is non-null. The overload below does the
    /// same when copying from another wrapper, so every stored copy passes through isj.
    /// </summary>
    public static unsafe mf* ijv(mf* c, xl* handle)
    {
        *(int*)(c) = (int)(handle);
        ilq(c);
        return c;
    }

    public static unsafe mf* ijv(mf* c, mf* r)
    {
        *(int*)(c) = *(int*)(r);
        ilq(c);
        return c;
    }

    /// <summary>
    /// ilp calls isi only when ish returns 0 and zeroes the field in every non-null case, so a
    /// second ijw on the same wrapper does nothing.
    /// </summary>
    public static unsafe void ijw(mf* c)
    {
        ilp(c);
    }

    /// <summary>
    /// Reads the raw pointer back without calling isj or ish on it.
    /// </summary>
    public static unsafe xl* ijx(mf* c)
    {
        xl* handle = (xl*)(*(int*)(c));
        return handle;
    }

    /// <summary>
    /// ilr zeroes the three fields (data pointer, field at 4, count at 8), so a fresh array starts
    /// empty with no storage.
    /// </summary>
    public static unsafe xl* ijy(xl* c)
    {
        ilr(c);
        return c;
    }

    /// <summary>
    /// ilt is the address one past the last element, so this appends. The returned pointer is
    /// recomputed inside ils after any storage move.
    /// </summary>
    public static unsafe an* ijz(xl* c, an* rValue)
    {
        an* result = ils(c, ilt(c), rValue);
        return result;
    }

    public static unsafe void ika(xm* c)
    {
        dci((an*)(c));
    }

    /// <summary>
    /// A zero field means nothing is held. Otherwise irr runs only when irq returns 0, and the
    /// field is cleared either way.
    /// </summary>
    public static unsafe void ike(bn* c)
    {
        if (*(int*)(c) != 0)
        {
            if (irq(*(int*)(c)) == 0u)
            {
                irr(*(int*)(c));
            }
            *(int*)(c) = 0;
        }
    }

    public static unsafe void ikf(dk* c)
    {
        if (*(int*)(c) != 0)
        {
            if (irs(*(int*)(c)) == 0u)
            {
                irt(*(int*)(c));
            }
            *(int*)(c) = 0;
        }
    }

    /// <summary>
    /// Calls iru on a non-null pointer and leaves the field as it is, unlike ikf, which clears it.
    /// </summary>
    public static unsafe void ikg(dk* c)
    {
        if (*(int*)(c) != 0)
        {
            iru(*(int*)(c));
        }
    }

    /// <summary>
    /// Zeroes the data pointer and the two following fields. ikm later writes the element count at
    /// offset 8.
    /// </summary>
    public static unsafe void ikl(kb* c)
    {
        *(int*)(c) = 0;
        *(int*)((byte*)(c) + 4) = 0;
        *(int*)((byte*)(c) + 8) = 0;
    }

    /// <summary>
    /// Single-element insert before it, using the nRepeat overload with a count of 1.
    /// </summary>
    public static unsafe kc* ikm(kb* c, kc* it, kc* rValue)
    {
        kc* result = ikm(c, it, rValue, 1);
        return result;
    }

    public static unsafe void ikn(jz* c)
    {
        *(int*)(c) = 0;
        *(int*)((byte*)(c) + 4) = 0;
        *(int*)((byte*)(c) + 8) = 0;
    }

    /// <summary>
    /// imo runs ind with flags 0 on each of the count elements (offset 8), so fgz runs but no
    /// element is deleted. The block is then freed with dua and the data pointer is cleared.
    /// </summary>
    public static unsafe void iko(jz* c)
    {
        if (*(int*)(c) != 0)
        {
            imo((ka*)(*(int*)(c)), *(int*)((byte*)(c) + 8));
            imp((ka*)(*(int*)(c)));
            *(int*)(c) = 0;
        }
    }

    public static unsafe ka* ikp(jz* c, ka* it, ka* rValue)
    {
        ka* result = ikp(c, it, rValue, 1);
        return result;
    }

    /// <summary>
    /// Same release pattern as ike, using irv and irw.
    /// </summary>
    public static unsafe void ikq(hu* c)
    {
        if (*(int*)(c) != 0)
        {
            if (irv(*(int*)(c)) == 0u)
            {
                irw(*(int*)(c));
            }
            *(int*)(c) = 0;
        }
    }

    public static unsafe void ikr(hu* c)
    {
        if (*(int*)(c) != 0)
        {
            irx(*(int*)(c));
        }
    }

    public static unsafe void iks(ja* c)
    {
        if (*(int*)(c) != 0)
        {
            if (iry(*(int*)(c)) == 0u)
            {
                irz(*(int*)(c));
            }
            *(int*)(c) = 0;
        }
    }

    public static unsafe void ikt(ja* c)
    {
        if (*(int*)(c) != 0)
        {
            isa(*(int*)(c));
        }
    }

    /// <summary>
    /// Passes the stored pointer to imq with no null check, unlike the guarded helpers around it.
    /// </summary>
    public static unsafe void iku(hw* c)
    {
        imq(*(int*)(c));
    }

    public static unsafe void ikw(xh* c)
    {
        if (*(int*)(c) != 0)
        {
            if (isb(*(int*)(c)) == 0u)
            {
                isc(*(int*)(c));
            }
            *(int*)(c) = 0;
        }
    }

    public static unsafe void ikx(xh* c)
    {
        if (*(int*)(c) != 0)
        {
            isd(*(int*)(c));
        }
    }

    /// <summary>
    /// Successor across the whole table. The node's bucket is at offset 8 and its next link at
    /// offset 4. When the next link reaches the bucket's list header (the end marker imw returns),
    /// the walk follows the bucket chain's next link (bucket offset 4) and takes the first node of
    /// that bucket's list at offset 8.
    /// </summary>
    public static unsafe lj.CNode* iky(lj.CNode* pNode)
    {
        lj.CBucket* bucket = (lj.CBucket*)(*(int*)((byte*)(pNode) + 8));
        pNode = imx((lr.CNodeBase*)(pNode));
        if (pNode == imw((lr*)((byte*)(bucket) + 8)))
        {
            pNode = kte((lr*)((byte*)(imy((lo.CNodeBase*)(bucket))) + 8));
        }
        lj.CNode* result = pNode;
        return result;
    }

    /// <summary>
    /// Inserts the node that imr builds from rValue through ims and points iter at it.
    /// </summary>
    public static unsafe lj.Iterator* ikz(lj* c, lj.Iterator* iter, lv* rValue)
    {
        iln(iter, ims(c, imr(rValue)));
        lj.Iterator* result = iter;
        return result;
    }

    /// <summary>
    /// Points iter at the first node whose key equals rKey, or at what eui returns when there is
    /// none.
    /// </summary>
    public static unsafe lj.Iterator* ilb(lj* c, lj.Iterator* iter, an* rKey)
    {
        iln(iter, imv(c, rKey));
        lj.Iterator* result = iter;
        return result;
    }

    /// <summary>
    /// Sets iter from euh; ild below does the same from eui.
    /// </summary>
    public static unsafe lj.Iterator* ilc(lj* c, lj.Iterator* iter)
    {
        iln(iter, euh(c));
        lj.Iterator* result = iter;
        return result;
    }

    public static unsafe lj.Iterator* ild(lj* c, lj.Iterator* iter)
    {
        iln(iter, eui(c));
        lj.Iterator* result = iter;
        return result;
    }

    public static unsafe void ile(nx* c)
    {
        imz(*(int*)(c));
    }

    /// <summary>
    /// Copies the interface pointer into the wrapper without calling anything on it, unlike ijv.
    /// fqz, ilh and fqu follow the same pattern.
    /// </summary>
    public static unsafe om* fqw(om* c, IXMLDOMElement** handle)
    {
        *(int*)(c) = *(int*)(handle);
        return c;
    }

    public static unsafe void ilf(nw* c)
    {
        fqy(*(int*)(c));
    }

    public static unsafe oo* fqz(oo* c, IXMLDOMNode** handle)
    {
        *(int*)(c) = *(int*)(handle);
        return c;
    }

    public static unsafe void ilg(kc* c)
    {
        ina(*(int*)(c));
    }

    public static unsafe kd* ilh(kd* c, IPaperElement** handle)
    {
        *(int*)(c) = *(int*)(handle);
        return c;
    }

    public static unsafe void ili(kr* c)
    {
        inb(*(int*)(c));
    }

    public static unsafe ol* fqu(ol* c, IXMLDOMDocument2** handle)
    {
        *(int*)(c) = *(int*)(handle);
        return c;
    }

    public static unsafe void ilj(kq* c)
    {
        if (*(int*)(c) != 0)
        {
            if (ise(*(int*)(c)) == 0u)
            {
                isf(*(int*)(c));
            }
            *(int*)(c) = 0;
        }
    }

    public static unsafe void ilk(kq* c)
    {
        if (*(int*)(c) != 0)
        {
            isg(*(int*)(c));
        }
    }

    /// <summary>
    /// The value starts after the next link at offset 4 and the bucket pointer at offset 8.
    /// </summary>
    public static unsafe lv* ill(lj.ConstIterator* c)
    {
        lv* value = (lv*)(*(int*)(c) + 12);
        return value;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool ilm(lj.ConstIterator* c, lj.ConstIterator* rIter)
    {
        // Two iterators are equal exactly when they hold the same node address.
        byte result = (byte)(*(int*)(c) == *(int*)(rIter) ? 1 : 0);
        return result != 0;
    }

    public static unsafe lj.Iterator* iln(lj.Iterator* c, lj.Iterator* rIter)
    {
        ijq((lj.ConstIterator*)(c), (lj.ConstIterator*)(rIter));
        return c;
    }

    public static unsafe lv* ilo(lj.Iterator* c)
    {
        lv* value = (lv*)(*(int*)(c) + 12);
        return value;
    }

    /// <summary>
    /// Release helper: isi is called when ish returns 0, and the pointer is always zeroed so a
    /// repeat call does nothing.
    /// </summary>
    public static unsafe void ilp(mf* c)
    {
        if (*(int*)(c) != 0)
        {
            if (ish(*(int*)(c)) == 0u)
            {
                isi(*(int*)(c));
            }
            *(int*)(c) = 0;
        }
    }

    public static unsafe void ilq(mf* c)
    {
        if (*(int*)(c) != 0)
        {
            isj(*(int*)(c));
        }
    }

    public static unsafe void ilr(xl* c)
    {
        *(int*)(c) = 0;
        *(int*)((byte*)(c) + 4) = 0;
        *(int*)((byte*)(c) + 8) = 0;
    }

    public static unsafe an* ils(xl* c, an* it, an* rValue)
    {
        an* result = ils(c, it, rValue, 1);
        return result;
    }

    public static unsafe an* ilt(xl* c)
    {
        // One past the last element, with 4-byte elements. Example: data at 0x2000 with count 3
        // gives 0x200C.
        an* end = (an*)(*(int*)(c) + *(int*)((byte*)(c) + 8) * 4);
        return end;
    }

    /// <summary>
    /// Tears down an fa table in a fixed order. ine frees every node and each bucket that empties,
    /// then the list at 24, the bucket array at 56 and the bucket chain at 44 are handled. Nodes go
    /// first because ipd clears slots in the array at 56, which must still be allocated.
    /// </summary>
    public static unsafe void ilv(fa* c)
    {
        ine(c);
        ini((fq*)((byte*)(c) + 24));
        inv((fl*)((byte*)(c) + 56));
        ino((fk*)((byte*)(c) + 44));
    }

    public static unsafe fa.CNodeBase* ilw(fa.CNodeBase* c)
    {
        inj((fq.CNodeBase*)(c));
        return c;
    }

    public static unsafe void ilx(fa.CNodeBase* c)
    {
        ink((fq.CNodeBase*)(c));
    }

    /// <summary>
    /// Zero-initialises the bucket-pointer array and returns it, mirroring ijy.
    /// </summary>
    public static unsafe fl* imc(fl* c)
    {
        inr(c);
        return c;
    }

    public static unsafe void imd(fl* c)
    {
        ins(c);
    }

    /// <summary>
    /// Same teardown order as ilv, for the fb table and its fr, fn and fm parts.
    /// </summary>
    public static unsafe void imf(fb* c)
    {
        inw(c);
        ioa((fr*)((byte*)(c) + 24));
        iom((fn*)((byte*)(c) + 56));
        iog((fm*)((byte*)(c) + 44));
    }

    public static unsafe fb.CNodeBase* img(fb.CNodeBase* c)
    {
        iob((fr.CNodeBase*)(c));
        return c;
    }

    public static unsafe void imh(fb.CNodeBase* c)
    {
        ioc((fr.CNodeBase*)(c));
    }

    public static unsafe fn* imm(fn* c)
    {
        ioj(c);
        return c;
    }

    public static unsafe void imn(fn* c)
    {
        iok(c);
    }

    /// <summary>
    /// Computes the insert position as an index first because ioo may move the storage; it is then
    /// rebuilt from the new base. The memmove shifts the elements from it to the old end up by
    /// nRepeat slots, ion writes the copies, and the count is updated last because ihr's end
    /// depends on it. Example: base 0x1000, it 0x1008, count 5, nRepeat 1 gives index 2, moves 12
    /// bytes to 0x100C and sets count to 6.
    /// </summary>
    public static unsafe kc* ikm(kb* c, kc* it, kc* rValue, int nRepeat)
    {
        int index = ((int)(it) - *(int*)(c)) >> 2;
        ioo(c, fgu(c) + nRepeat);
        it = (kc*)(*(int*)(c) + index * 4);
        memmove((void*)((byte*)(it) + nRepeat * 4), (void*)(it), (uint)((((int)(ihr(c)) - (int)(it)) >> 2) * 4));
        ion(it, rValue, nRepeat);
        *(int*)((byte*)(c) + 8) = fgu(c) + nRepeat;
        kc* result = (kc*)(*(int*)(c) + index * 4);
        return result;
    }

    /// <summary>
    /// Walks n 4-byte elements and runs ind with flags 0 on each. Zero or negative n does nothing.
    /// </summary>
    public static unsafe void imo(ka* p, int n)
    {
        while (true)
        {
            int count = n;
            n = n - 1;
            if (count <= 0)
            {
                break;
            }
            ka* element = p;
            p = (ka*)((byte*)(p) + 4);
            ind(element, 0u);
        }
    }

    public static unsafe void imp(ka* p)
    {
        dua((byte*)(p));
    }

    /// <summary>
    /// Same index/grow/shift/fill/count sequence as ikm, for jz, using ioq, ihw and iop.
    /// </summary>
    public static unsafe ka* ikp(jz* c, ka* it, ka* rValue, int nRepeat)
    {
        int index = ((int)(it) - *(int*)(c)) >> 2;
        ioq(c, ior(c) + nRepeat);
        it = (ka*)(*(int*)(c) + index * 4);
        memmove((void*)((byte*)(it) + nRepeat * 4), (void*)(it), (uint)((((int)(ihw(c)) - (int)(it)) >> 2) * 4));
        iop(it, rValue, nRepeat);
        *(int*)((byte*)(c) + 8) = ior(c) + nRepeat;
        ka* result = (ka*)(*(int*)(c) + index * 4);
        return result;
    }

    public static unsafe lj.CNode* ims(lj* c, lj.CNode* pNode)
    {
        // iot extracts the key from the node's value at offset 12, and the hasher at offset 1
        // hashes it.
        uint hash = cwx((aq*)((byte*)(c) + 1), iot((kx*)(c), (lv*)((byte*)(pNode) + 12)), 0u);
        // The bucket count from the array at 56 must be nonzero. Example: hash 21 with 8 slots
        // selects slot 5.
        uint index = hash % (uint)evv((lp*)((byte*)(c) + 56));
        lj.CBucket* bucket = (lj.CBucket*)(*(int*)(evw((lp*)((byte*)(c) + 56), (int)index)));
        // An empty slot gets a new bucket that records the table at 20 and its slot index at 24.
        // The bucket is linked into the chain at 44 using the position stored at 48, and its
        // address is stored in the slot.
        if (bucket == null)
        {
            bucket = ios();
            *(int*)((byte*)(bucket) + 20) = (int)(c);
            *(int*)((byte*)(bucket) + 24) = (int)index;
            iov((lo*)((byte*)(c) + 44), (lj.CBucket*)(*(int*)((byte*)(c) + 48)), bucket);
            *(int*)(evw((lp*)((byte*)(c) + 56), (int)index)) = (int)(bucket);
        }
        *(int*)((byte*)(pNode) + 8) = (int)(bucket);
        lj.CNode* position = kte((lr*)((byte*)(bucket) + 8));
        lj.CNode* end = imw((lr*)((byte*)(bucket) + 8));
        // The first loop skips nodes with unequal keys. The second skips the run of equal keys, so
        // the new node lands right after existing equal keys, or at the bucket's end when none
        // exist. This keeps equal keys adjacent, which imu relies on.
        while (position != end && !dpq((bl*)((byte*)(c) + 2), iot((kx*)(c), (lv*)((byte*)(position) + 12)), iot((kx*)(c), (lv*)((byte*)(pNode) + 12))))
        {
            position = imx((lr.CNodeBase*)(position));
        }
        while (position != end && dpq((bl*)((byte*)(c) + 2), iot((kx*)(c), (lv*)((byte*)(position) + 12)), iot((kx*)(c), (lv*)((byte*)(pNode) + 12))))
        {
            position = imx((lr.CNodeBase*)(position));
        }
        iou((lr*)((byte*)(bucket) + 8), position, pNode);
        *(int*)((byte*)(c) + 68) = *(int*)((byte*)(c) + 68) + 1;
        lj.CNode* result = pNode;
        return result;
    }

    /// <summary>
    /// Same result as imv: the first node with an equal key, or eui's result.
    /// </summary>
    public static unsafe lj.CNode* imt(lj* c, an* rKey)
    {
        lj.CNode* node = imv(c, rKey);
        return node;
    }

    /// <summary>
    /// Starts at the first match and steps with iky while the key still equals rKey, returning the
    /// node after the last equal one. With no match imv already returns eui's result and the loop
    /// does not run. Because iky crosses buckets, the run may end in the next bucket's first node.
    /// </summary>
    public static unsafe lj.CNode* imu(lj* c, an* rKey)
    {
        lj.CNode* node = imt(c, rKey);
        lj.CNode* end = eui(c);
        while (node != end && dpq((bl*)((byte*)(c) + 2), iot((kx*)(c), (lv*)((byte*)(node) + 12)), rKey))
        {
            node = iky(node);
        }
        lj.CNode* result = node;
        return result;
    }

    /// <summary>
    /// Lookup only: the slot is read through ktf and nothing is created. The bucket's list is
    /// scanned with the comparer at offset 2, and eui's result is returned when the slot is empty
    /// or no key matches.
    /// </summary>
    public static unsafe lj.CNode* imv(lj* c, an* rKey)
    {
        uint hash = cwx((aq*)((byte*)(c) + 1), rKey, 0u);
        uint index = hash % (uint)evv((lp*)((byte*)(c) + 56));
        lj.CBucket* bucket = (lj.CBucket*)(*(int*)(ktf((lp*)((byte*)(c) + 56), (int)index)));
        if (bucket != null)
        {
            lj.CNode* node = kte((lr*)((byte*)(bucket) + 8));
            lj.CNode* end = imw((lr*)((byte*)(bucket) + 8));
            while (node != end)
            {
                if (dpq((bl*)((byte*)(c) + 2), iot((kx*)(c), (lv*)((byte*)(node) + 12)), rKey))
                {
                    return node;
                }
                node = imx((lr.CNodeBase*)(node));
            }
        }
        lj.CNode* result = eui(c);
        return result;
    }

    public static unsafe lj.CNode* kte(lr* c)
    {
        lr.CNodeBase* node = eun(c);
        return (lj.CNode*)(node);
    }

    /// <summary>
    /// The list header doubles as the end marker, so end tests compare against the header's own
    /// address.
    /// </summary>
    public static unsafe lj.CNode* imw(lr* c)
    {
        lr.CNodeBase* node = kti(c);
        return (lj.CNode*)(node);
    }

    /// <summary>
    /// A node's next link is at offset 4. imy reads a bucket's next link at the same offset.
    /// </summary>
    public static unsafe lj.CNode* imx(lr.CNodeBase* c)
    {
        lj.CNode* next = (lj.CNode*)(*(int*)((byte*)(c) + 4));
        return next;
    }

    public static unsafe lj.CBucket* imy(lo.CNodeBase* c)
    {
        lj.CBucket* next = (lj.CBucket*)(*(int*)((byte*)(c) + 4));
        return next;
    }

    public static unsafe lj.Iterator* iln(lj.Iterator* c, lj.CNode* pNode)
    {
        ijq((lj.ConstIterator*)(c), pNode);
        return c;
    }

    public static unsafe lj.Iterator* inc(lj.Iterator* c, lj.Iterator* rIter)
    {
        *(int*)(c) = *(int*)(rIter);
        lj.Iterator* result = c;
        return result;
    }

    /// <summary>
    /// Same algorithm as ikm, for xl, using ioz, ipa, ilt and ioy. The returned pointer is based on
    /// the storage after any move.
    /// </summary>
    public static unsafe an* ils(xl* c, an* it, an* rValue, int nRepeat)
    {
        int index = ((int)(it) - *(int*)(c)) >> 2;
        ioz(c, ipa(c) + nRepeat);
        it = (an*)(*(int*)(c) + index * 4);
        memmove((void*)((byte*)(it) + nRepeat * 4), (void*)(it), (uint)((((int)(ilt(c)) - (int)(it)) >> 2) * 4));
        ioy(it, rValue, nRepeat);
        *(int*)((byte*)(c) + 8) = ipa(c) + nRepeat;
        an* result = (an*)(*(int*)(c) + index * 4);
        return result;
    }

    /// <summary>
    /// Runs fgz on the element and frees its memory only when bit 0 of flags is set. It returns c
    /// either way.
    /// </summary>
    public static unsafe void* ind(ka* c, uint flags)
    {
        fgz(c);
        if ((flags & 1u) != 0u)
        {
            delete((void*)(c));
        }
        ka* result = c;
        return (void*)result;
    }

    /// <summary>
    /// Repeatedly takes the current first node until it equals the end ipf derives. ipd unlinks the
    /// node and tidies its bucket, then ipc frees the node through isk. Fetching the first node
    /// afresh each pass avoids holding a pointer to freed memory.
    /// </summary>
    public static unsafe void ine(fa* c)
    {
        while (true)
        {
            fa.CNode* node = ipe(c);
            if (node == ipf(c))
            {
                break;
            }
            ipc(ipd(c, node));
        }
    }

    /// <summary>
    /// Inserts pNode using the node pointer at the header's offset 4 as the position.
    /// </summary>
    public static unsafe fa.CNode* inh(fq* c, fa.CNode* pNode)
    {
        fq.CNodeBase* node = ipi(c, ipk(c), (fq.CNodeBase*)(pNode));
        return (fa.CNode*)(node);
    }

    public static unsafe fa.CNode* ini(fq* c)
    {
        fq.CNodeBase* node = ipj(c, ipk(c));
        return (fa.CNode*)(node);
    }

    public static unsafe fq.CNodeBase* inj(fq.CNodeBase* c)
    {
        return c;
    }

    public static unsafe void ink(fq.CNodeBase* c)
    {
    }

    /// <summary>
    /// Empty circular header: both link fields point at the header itself and the count at 8 is 0.
    /// iod, ipg and ipw set up their types the same way.
    /// </summary>
    public static unsafe void inl(fk* c)
    {
        *(int*)((byte*)(c) + 4) = (int)(c);
        *(int*)(c) = (int)(c);
        *(int*)((byte*)(c) + 8) = 0;
    }

    public static unsafe void inm(fk* c)
    {
    }

    public static unsafe fa.CBucket* inn(fk* c, fa.CBucket* pNode)
    {
        fk.CNodeBase* node = ipl(c, ipn(c), (fk.CNodeBase*)(pNode));
        return (fa.CBucket*)(node);
    }

    public static unsafe fa.CBucket* ino(fk* c)
    {
        fk.CNodeBase* node = ipm(c, ipn(c));
        return (fa.CBucket*)(node);
    }

    public static unsafe fk.CNodeBase* inp(fk.CNodeBase* c)
    {
        return c;
    }

    public static unsafe void inq(fk.CNodeBase* c)
    {
    }

    public static unsafe void inr(fl* c)
    {
        *(int*)(c) = 0;
        *(int*)((byte*)(c) + 4) = 0;
        *(int*)((byte*)(c) + 8) = 0;
    }

    /// <summary>
    /// ipo only advances the pointer n times because the elements are raw bucket pointers, so no
    /// bucket is freed here. dua then frees the block. Only the data pointer is cleared; inv
    /// follows with inr to zero the rest.
    /// </summary>
    public static unsafe void ins(fl* c)
    {
        if (*(int*)(c) != 0)
        {
            ipo((fa.CBucket**)(*(int*)(c)), *(int*)((byte*)(c) + 8));
            ipp((fa.CBucket**)(*(int*)(c)));
            *(int*)(c) = 0;
        }
    }

    /// <summary>
    /// Resets the array, then appends nLength copies of *rValue. Example: nLength 16 with *rValue
    /// null yields 16 empty slots.
    /// </summary>
    public static unsafe fl* inu(fl* c, int nLength, fa.CBucket** rValue)
    {
        inv(c);
        ipq(c, ipr(c), rValue, nLength);
        fl* result = c;
        return result;
    }

    public static unsafe void inv(fl* c)
    {
        ins(c);
        inr(c);
    }

    /// <summary>
    /// Same loop as ine for fb tables, using ipu, ipv, ipt and ips.
    /// </summary>
    public static unsafe void inw(fb* c)
    {
        while (true)
        {
            fb.CNode* node = ipu(c);
            if (node == ipv(c))
            {
                break;
            }
            ips(ipt(c, node));
        }
    }

    public static unsafe fb.CNode* inz(fr* c, fb.CNode* pNode)
    {
        fr.CNodeBase* node = ipy(c, iqa(c), (fr.CNodeBase*)(pNode));
        return (fb.CNode*)(node);
    }

    public static unsafe fb.CNode* ioa(fr* c)
    {
        fr.CNodeBase* node = ipz(c, iqa(c));
        return (fb.CNode*)(node);
    }

    public static unsafe fr.CNodeBase* iob(fr.CNodeBase* c)
    {
        return c;
    }

    public static unsafe void ioc(fr.CNodeBase* c)
    {
    }

    public static unsafe void iod(fm* c)
    {
        *(int*)((byte*)(c) + 4) = (int)(c);
        *(int*)(c) = (int)(c);
        *(int*)((byte*)(c) + 8) = 0;
    }

    public static unsafe void ioe(fm* c)
    {
    }

    public static unsafe fb.CBucket* iof(fm* c, fb.CBucket* pNode)
    {
        fm.CNodeBase* node = iqb(c, iqd(c), (fm.CNodeBase*)(pNode));
        return (fb.CBucket*)(node);
    }

    public static unsafe fb.CBucket* iog(fm* c)
    {
        fm.CNodeBase* node = iqc(c, iqd(c));
        return (fb.CBucket*)(node);
    }

    public static unsafe fm.CNodeBase* ioh(fm.CNodeBase* c)
    {
        return c;
    }

    public static unsafe void ioi(fm.CNodeBase* c)
    {
    }

    public static unsafe void ioj(fn* c)
    {
        *(int*)(c) = 0;
        *(int*)((byte*)(c) + 4) = 0;
        *(int*)((byte*)(c) + 8) = 0;
    }

    public static unsafe void iok(fn* c)
    {
        if (*(int*)(c) != 0)
        {
            iqe((fb.CBucket**)(*(int*)(c)), *(int*)((byte*)(c) + 8));
            iqf((fb.CBucket**)(*(int*)(c)));
            *(int*)(c) = 0;
        }
    }

    public static unsafe fn* iol(fn* c, int nLength, fb.CBucket** rValue)
    {
        iom(c);
        iqg(c, iqh(c), rValue, nLength);
        fn* result = c;
        return result;
    }

    public static unsafe void iom(fn* c)
    {
        iok(c);
        ioj(c);
    }

    public static unsafe int ior(jz* c)
    {
        int count = *(int*)((byte*)(c) + 8);
        return count;
    }

    public static unsafe an* iot(kx* c, lv* tValue)
    {
        an* key = iiy(tValue);
        return key;
    }

    public static unsafe lr.CNodeBase* kti(lr* c)
    {
        lr* node = c;
        return (lr.CNodeBase*)(node);
    }

    public static unsafe lj.CNode* iou(lr* c, lj.CNode* pPos, lj.CNode* pNode)
    {
        lr.CNodeBase* node = eul(c, (lr.CNodeBase*)(pPos), (lr.CNodeBase*)(pNode));
        return (lj.CNode*)(node);
    }

    public static unsafe lj.CBucket* iov(lo* c, lj.CBucket* pPos, lj.CBucket* pNode)
    {
        lo.CNodeBase* node = euo(c, (lo.CNodeBase*)(pPos), (lo.CNodeBase*)(pNode));
        return (lj.CBucket*)(node);
    }

    public static unsafe lj.CBucket** ktf(lp* c, int nIndex)
    {
        lj.CBucket** slot = (lj.CBucket**)(*(int*)(c) + nIndex * 4);
        return slot;
    }

    public static unsafe lj.ConstIterator* ijq(lj.ConstIterator* c, lj.CNode* pNode)
    {
        *(int*)(c) = (int)(pNode);
        return c;
    }

    public static unsafe int ipa(xl* c)
    {
        int count = *(int*)((byte*)(c) + 8);
        return count;
    }

    public static unsafe void ipc(fa.CNode* pNode)
    {
        isk(pNode);
    }

    /// <summary>
    /// Unlinks the node from its bucket's list at bucket offset 8. If that list becomes empty, the
    /// bucket's array slot (index at bucket offset 24) is set to null, the bucket is unlinked from
    /// the chain at 44 and destroyed through iqm. The count at 68 drops by one whether or not the
    /// bucket was removed.
    /// </summary>
    public static unsafe fa.CNode* ipd(fa* c, fa.CNode* pNode)
    {
        fa.CBucket* bucket = (fa.CBucket*)(*(int*)((byte*)(pNode) + 8));
        iqn((fq*)((byte*)(bucket) + 8), pNode);
        if (iqo((fq*)((byte*)(bucket) + 8)))
        {
            *(int*)(iqw((fl*)((byte*)(c) + 56), *(int*)((byte*)(bucket) + 24))) = 0;
            iqq((fk*)((byte*)(c) + 44), bucket);
            iqm(bucket);
        }
        *(int*)((byte*)(c) + 68) = *(int*)((byte*)(c) + 68) - 1;
        fa.CNode* result = pNode;
        return result;
    }

    /// <summary>
    /// First node of the first bucket in the chain at 44.
    /// </summary>
    public static unsafe fa.CNode* ipe(fa* c)
    {
        fa.CNode* node = iqp((fq*)((byte*)(iqr((fk*)((byte*)(c) + 44))) + 8));
        return node;
    }

    /// <summary>
    /// Applies the same derivation to the bucket chain's end marker. ine runs until the first node
    /// equals this value.
    /// </summary>
    public static unsafe fa.CNode* ipf(fa* c)
    {
        fa.CNode* node = iqp((fq*)((byte*)(iqs((fk*)((byte*)(c) + 44))) + 8));
        return node;
    }

    public static unsafe void ipg(fq* c)
    {
        *(int*)((byte*)(c) + 4) = (int)(c);
        *(int*)(c) = (int)(c);
        *(int*)((byte*)(c) + 8) = 0;
    }

    public static unsafe void iph(fq* c)
    {
    }

    public static unsafe fq.CNodeBase* ipk(fq* c)
    {
        fq.CNodeBase* node = (fq.CNodeBase*)(*(int*)((byte*)(c) + 4));
        return node;
    }

    public static unsafe fk.CNodeBase* ipn(fk* c)
    {
        fk.CNodeBase* node = (fk.CNodeBase*)(*(int*)((byte*)(c) + 4));
        return node;
    }

    /// <summary>
    /// Only advances p n times and does nothing per element.
    /// </summary>
    public static unsafe void ipo(fa.CBucket** p, int n)
    {
        while (true)
        {
            int count = n;
            n = n - 1;
            if (count <= 0)
            {
                break;
            }
            p = (fa.CBucket**)((byte*)(p) + 4);
        }
    }

    public static unsafe void ipp(fa.CBucket** p)
    {
        dua((byte*)(p));
    }

    /// <summary>
    /// Same index/grow/shift/fill/count sequence as ikm, for the bucket-pointer array, using iqu,
    /// iqv, ipr and iqt.
    /// </summary>
    public static unsafe fa.CBucket** ipq(fl* c, fa.CBucket** it, fa.CBucket** rValue, int nRepeat)
    {
        int index = ((int)(it) - *(int*)(c)) >> 2;
        iqu(c, iqv(c) + nRepeat);
        it = (fa.CBucket**)(*(int*)(c) + index * 4);
        memmove((void*)((byte*)(it) + nRepeat * 4), (void*)(it), (uint)((((int)(ipr(c)) - (int)(it)) >> 2) * 4));
        iqt(it, rValue, nRepeat);
        *(int*)((byte*)(c) + 8) = iqv(c) + nRepeat;
        fa.CBucket** result = (fa.CBucket**)(*(int*)(c) + index * 4);
        return result;
    }

    public static unsafe fa.CBucket** ipr(fl* c)
    {
        fa.CBucket** end = (fa.CBucket**)(*(int*)(c) + *(int*)((byte*)(c) + 8) * 4);
        return end;
    }

    public static unsafe void ips(fb.CNode* pNode)
    {
        isl(pNode);
    }

    /// <summary>
    /// Same steps as ipd for fb tables: the slot is cleared through irh and the empty bucket is
    /// removed through irb and iqx.
    /// </summary>
    public static unsafe fb.CNode* ipt(fb* c, fb.CNode* pNode)
    {
        fb.CBucket* bucket = (fb.CBucket*)(*(int*)((byte*)(pNode) + 8));
        iqy((fr*)((byte*)(bucket) + 8), pNode);
        if (iqz((fr*)((byte*)(bucket) + 8)))
        {
            *(int*)(irh((fn*)((byte*)(c) + 56), *(int*)((byte*)(bucket) + 24))) = 0;
            irb((fm*)((byte*)(c) + 44), bucket);
            iqx(bucket);
        }
        *(int*)((byte*)(c) + 68) = *(int*)((byte*)(c) + 68) - 1;
        fb.CNode* result = pNode;
        return result;
    }

    public static unsafe fb.CNode* ipu(fb* c)
    {
        fb.CNode* node = ira((fr*)((byte*)(irc((fm*)((byte*)(c) + 44))) + 8));
        return node;
    }

    public static unsafe fb.CNode* ipv(fb* c)
    {
        fb.CNode* node = ira((fr*)((byte*)(ird((fm*)((byte*)(c) + 44))) + 8));
        return node;
    }

    public static unsafe void ipw(fr* c)
    {
        *(int*)((byte*)(c) + 4) = (int)(c);
        *(int*)(c) = (int)(c);
        *(int*)((byte*)(c) + 8) = 0;
    }

    public static unsafe void ipx(fr* c)
    {
    }

    public static unsafe fr.CNodeBase* iqa(fr* c)
    {
        fr.CNodeBase* node = (fr.CNodeBase*)(*(int*)((byte*)(c) + 4));
        return node;
    }

    public static unsafe fm.CNodeBase* iqd(fm* c)
    {
        fm.CNodeBase* node = (fm.CNodeBase*)(*(int*)((byte*)(c) + 4));
        return node;
    }

    public static unsafe void iqe(fb.CBucket** p, int n)
    {
        while (true)
        {
            int count = n;
            n = n - 1;
            if (count <= 0)
            {
                break;
            }
            p = (fb.CBucket**)((byte*)(p) + 4);
        }
    }

    public static unsafe void iqf(fb.CBucket** p)
    {
        dua((byte*)(p));
    }

    /// <summary>
    /// Same insert sequence as ipq, using irf, irg, iqh and ire.
    /// </summary>
    public static unsafe fb.CBucket** iqg(fn* c, fb.CBucket** it, fb.CBucket** rValue, int nRepeat)
    {
        int index = ((int)(it) - *(int*)(c)) >> 2;
        irf(c, irg(c) + nRepeat);
        it = (fb.CBucket**)(*(int*)(c) + index * 4);
        memmove((void*)((byte*)(it) + nRepeat * 4), (void*)(it), (uint)((((int)(iqh(c)) - (int)(it)) >> 2) * 4));
        ire(it, rValue, nRepeat);
        *(int*)((byte*)(c) + 8) = irg(c) + nRepeat;
        fb.CBucket** result = (fb.CBucket**)(*(int*)(c) + index * 4);
        return result;
    }

    public static unsafe fb.CBucket** iqh(fn* c)
    {
        fb.CBucket** end = (fb.CBucket**)(*(int*)(c) + *(int*)((byte*)(c) + 8) * 4);
        return end;
    }

    /// <summary>
    /// Allocates nLen * 4 bytes through juw with 0 as the second argument. No elements are
    /// constructed; iqj and iqk do the same for other types.
    /// </summary>
    public static unsafe kc* iqi(int nLen)
    {
        void* memory = juw((uint)(nLen * 4), 0);
        return (kc*)(memory);
    }

    public static unsafe ka* iqj(int nLen)
    {
        void* memory = juw((uint)(nLen * 4), 0);
        return (ka*)(memory);
    }

    /// <summary>
    /// Mutable-iterator counterpart of ijs, advancing across buckets through iky.
    /// </summary>
    public static unsafe lj.Iterator* iow(lj.Iterator* c)
    {
        *(int*)(c) = (int)(iky((lj.CNode*)(*(int*)(c))));
        lj.Iterator* result = c;
        return result;
    }

    public static unsafe an* iqk(int nLen)
    {
        void* memory = juw((uint)(nLen * 4), 0);
        return (an*)(memory);
    }

    public static unsafe void iql(an* p)
    {
        dua((byte*)(p));
    }

    public static unsafe void iqm(fa.CBucket* pBucket)
    {
        ism(pBucket);
    }

    public static unsafe fa.CNode* iqn(fq* c, fa.CNode* pNode)
    {
        fq.CNodeBase* node = ipj(c, (fq.CNodeBase*)(pNode));
        return (fa.CNode*)(node);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool iqo(fq* c)
    {
        // A list is empty when kum's result equals iri's result. ipd uses this to decide whether
        // to drop a bucket.
        byte result = (byte)((byte*)(kum(c)) == (byte*)(iri(c)) ? 1 : 0);
        return result != 0;
    }

    public static unsafe fa.CNode* iqp(fq* c)
    {
        fq.CNodeBase* node = kum(c);
        return (fa.CNode*)(node);
    }

    public static unsafe fa.CBucket* iqq(fk* c, fa.CBucket* pNode)
    {
        fk.CNodeBase* node = ipm(c, (fk.CNodeBase*)(pNode));
        return (fa.CBucket*)(node);
    }

    public static unsafe fa.CBucket* iqr(fk* c)
    {
        fk.CNodeBase* node = kun(c);
        return (fa.CBucket*)(node);
    }

    public static unsafe fa.CBucket* iqs(fk* c)
    {
        fa.CBucket* bucket = (fa.CBucket*)(irj(c));
        return bucket;
    }

    public static unsafe fa.CBucket** iqt(fa.CBucket** pDst, fa.CBucket** r, int n)
    {
        fa.CBucket** first = pDst;
        while (true)
        {
            int count = n;
            n = n - 1;
            if (count <= 0)
            {
                break;
            }
            fa.CBucket** target = pDst;
            fa.CBucket** slot = (fa.CBucket**)(@new(4u, (void*)(target)));
            pDst = (fa.CBucket**)((byte*)(pDst) + 4);
            if (slot != null)
            {
                *(int*)(slot) = *(int*)(r);
            }
        }
        fa.CBucket** result = first;
        return result;
    }

    public static unsafe int iqv(fl* c)
    {
        int count = *(int*)((byte*)(c) + 8);
        return count;
    }

    /// <summary>
    /// No bounds check: nIndex must be below the array's count. ipd passes the index stored at
    /// bucket offset 24.
    /// </summary>
    public static unsafe fa.CBucket** iqw(fl* c, int nIndex)
    {
        fa.CBucket** slot = (fa.CBucket**)(*(int*)(c) + nIndex * 4);
        return slot;
    }

    public static unsafe void iqx(fb.CBucket* pBucket)
    {
        isn(pBucket);
    }

    public static unsafe fb.CNode* iqy(fr* c, fb.CNode* pNode)
    {
        fr.CNodeBase* node = ipz(c, (fr.CNodeBase*)(pNode));
        return (fb.CNode*)(node);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool iqz(fr* c)
    {
        // Emptiness test for fr lists, mirroring iqo, used by ipt.
        byte result = (byte)((byte*)(kuo(c)) == (byte*)(irl(c)) ? 1 : 0);
        return result != 0;
    }

    public static unsafe fb.CNode* ira(fr* c)
    {
        fr.CNodeBase* node = kuo(c);
        return (fb.CNode*)(node);
    }

    public static unsafe fb.CBucket* irb(fm* c, fb.CBucket* pNode)
    {
        fm.CNodeBase* node = iqc(c, (fm.CNodeBase*)(pNode));
        return (fb.CBucket*)(node);
    }

    public static unsafe fb.CBucket* irc(fm* c)
    {
        fm.CNodeBase* node = kup(c);
        return (fb.CBucket*)(node);
    }

    public static unsafe fb.CBucket* ird(fm* c)
    {
        fb.CBucket* bucket = (fb.CBucket*)(irm(c));
        return bucket;
    }
}
