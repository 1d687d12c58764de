/*
 * Gives typed access to native objects by reading and writing fields at fixed byte offsets, and
 * builds several small routines on that. Paired routines for fa and fb hash a key with cwx, pick a
 * slot in a bucket array and walk a per-bucket node list, so the insert pair (jry, jsb) and the
 * lookup pair (jrz, jsc) must agree on hashing and on dpq matching. A buffer allocator (jsx, jsy)
 * writes an 8-byte capacity and length header that jtb, jtc and jtd read back, while jsz and jta
 * keep an interlocked count below the data pointer. Holder helpers such as jno, jrt and jtg
 * release a held pointer and then null it, while dij and jte secure the new value before letting
 * go of the old. The jti overloads and jtn fill tagVARIANT structures with a tag at offset 0, a
 * cleared word at 4 and the value at 8.
 */
using System;
using System.Runtime.InteropServices;
using Biz;
using Scribble;
using Stm;

internal partial class Module
{
    /// <summary>
    /// Moves c back by 148 bytes (156 - 8) to reach the zn view of the task, lets jkx fill e from
    /// it, and returns e so the call can be chained; jjd, jje and jjm use the same adjustment with
    /// other fillers.
    /// </summary>
    public static unsafe CWxTime* jjc(CTask* c, CWxTime* e)
    {
        jkx((Biz.zn*)((nint)c - 156 + 8), e);
        CWxTime* result = e;
        return result;
    }

    public static unsafe bu* jjd(CTask* c, bu* e)
    {
        jky((Biz.zn*)((nint)c - 156 + 8), e);
        bu* result = e;
        return result;
    }

    public static unsafe cu* jje(CTask* c, cu* e)
    {
        jlc((Biz.zn*)((nint)c - 156 + 8), e);
        cu* result = e;
        return result;
    }

    public static unsafe cl* jjm(CTask* c, cl* e)
    {
        jld((Biz.zn*)((nint)c - 156 + 8), e);
        cl* result = e;
        return result;
    }

    /// <summary>
    /// Runs the zn-level step jkh, which only calls jmb, before jly, so the zn part of the object
    /// is handled first.
    /// </summary>
    public static unsafe void jjr(Biz.zl* c)
    {
        jkh((Biz.zn*)c);
        jly(c);
    }

    /// <summary>
    /// jjy, jjz and jkc each read from the ef at offset 52 through det with a small index and pass
    /// the results to cyi; jjy pairs indices 2 and 1, jjz pairs 3 and 2, and jkc pairs 6 with the
    /// constant 1.
    /// </summary>
    public static unsafe void jjy(Biz.zn* c)
    {
        cyi(det((ef*)((nint)c + 52), 2), det((ef*)((nint)c + 52), 1));
    }

    public static unsafe void jjz(Biz.zn* c)
    {
        cyi(det((ef*)((nint)c + 52), 3), det((ef*)((nint)c + 52), 2));
    }

    public static unsafe void jkc(Biz.zn* c)
    {
        cyi(det((ef*)((nint)c + 52), 6), 1);
    }

    public static unsafe void jkg(Biz.zn* c)
    {
    }

    public static unsafe void jkh(Biz.zn* c)
    {
        jmb(c);
    }

    public static unsafe void jkr(Biz.zn* c, Odb.IObjProp* pIObjProp)
    {
    }

    public static unsafe void jkt(Biz.zn* c)
    {
    }

    /// <summary>
    /// Reports false for every object; the argument is not read.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool jku(Biz.zn* c)
    {
        bool result = false;
        return result;
    }

    /// <summary>
    /// Hands the coordinator to djz at offset 8 and the path to dcm at offset 12, then sets the
    /// bytes at offsets 49 and 140 to zero whatever they held before.
    /// </summary>
    public static unsafe void jle(Biz.zn* c, Biz.IPersistCoordinator* pIPersistCoordinator, ushort* pwzPath)
    {
        djz((eg*)((nint)c + 8), pIPersistCoordinator);
        dcm((an*)((nint)c + 12), pwzPath);
        *(sbyte*)((nint)c + 49) = 0;
        *(sbyte*)((nint)c + 140) = 0;
    }

    public static unsafe void jll(zk* c)
    {
        dci((an*)c);
    }

    public static unsafe WXINTERFACEMAPENTRY* jlr(zp* c)
    {
        WXINTERFACEMAPENTRY* result = jmg();
        return result;
    }

    /// <summary>
    /// A nonzero fLock calls cvv and zero calls cvw; the result is 0 in both branches, so a caller
    /// cannot see a failure from either call here.
    /// </summary>
    public static unsafe int jlt(zp* c, int fLock)
    {
        if (fLock != 0)
        {
            cvv();
        }
        else
        {
            cvw();
        }
        int result = 0;
        return result;
    }

    public static unsafe void jlw(zt* c)
    {
        jmj((zv*)c);
    }

    public static unsafe void jmf(zm* c)
    {
        dci((an*)c);
    }

    /// <summary>
    /// Returns the pointer held in the first field of c without changing ownership; jnm passes the
    /// same field to jnt.
    /// </summary>
    public static unsafe zq* jmi(zt* c)
    {
        zq* result = *(zq**)c;
        return result;
    }

    public static unsafe void jmj(zv* c)
    {
        jno(c);
    }

    /// <summary>
    /// The contained object sits 8 bytes into zq; jmq, jmr and jms treat that address as a
    /// CWxComObjectRoot and forward to cwe, cwf and cwg.
    /// </summary>
    public static unsafe zq.CContainedObject* jmp(zq* c)
    {
        nint contained = (nint)c + 8;
        return (zq.CContainedObject*)contained;
    }

    public static unsafe int jmq(zq.CContainedObject* c, _GUID* riid, void** ppvObj)
    {
        int result = cwe((CWxComObjectRoot*)c, riid, ppvObj);
        return result;
    }

    public static unsafe uint jmr(zq.CContainedObject* c)
    {
        uint result = cwf((CWxComObjectRoot*)c);
        return result;
    }

    public static unsafe uint jms(zq.CContainedObject* c)
    {
        uint result = cwg((CWxComObjectRoot*)c);
        return result;
    }

    /// <summary>
    /// Stores pIFace in the first field and then lets jnq pass it to jnw; jmv later hands the
    /// object to jnr, and jmw reads the stored pointer back.
    /// </summary>
    public static unsafe zs* jmu(zs* c, zr* pIFace)
    {
        *(zr**)c = pIFace;
        jnq(c);
        return c;
    }

    public static unsafe void jmv(zs* c)
    {
        jnr(c);
    }

    public static unsafe zr* jmw(zs* c)
    {
        zr* result = *(zr**)c;
        return result;
    }

    public static unsafe void jnm(zt* c)
    {
        jnt(*(zq**)c);
    }

    /// <summary>
    /// Copies the pointer from handle into c and calls nothing on it.
    /// </summary>
    public static unsafe zv* jnn(zv* c, zq** handle)
    {
        *(zq**)c = *handle;
        return c;
    }

    /// <summary>
    /// Releases through jnu only when the field differs from jnv(), which is null, then resets it
    /// to null so a second call finds nothing to release.
    /// </summary>
    public static unsafe void jno(zv* c)
    {
        if (*(zq**)c != jnv())
        {
            jnu(*(zq**)c);
            *(zq**)c = jnv();
        }
    }

    public static unsafe void jnq(zs* c)
    {
        jnw(*(zr**)c);
    }

    public static unsafe void jns(zu* c)
    {
        dci((an*)c);
    }

    public static unsafe zq* jnv()
    {
        zq* handle = null;
        return handle;
    }

    /// <summary>
    /// jnx, jnz and job forward to jod, jog and joj and return c for chaining; the accessors below
    /// expose the an part at offset 0 and an int at offset 4 of the same objects.
    /// </summary>
    public static unsafe zk* jnx(zk* c, an* x, int* y)
    {
        jod(c, x, y);
        zk* result = c;
        return result;
    }

    public static unsafe zm* jnz(zm* c, an* x, int* y)
    {
        jog(c, x, y);
        zm* result = c;
        return result;
    }

    public static unsafe zu* job(zu* c, an* x, int* y)
    {
        joj(c, x, y);
        zu* result = c;
        return result;
    }

    public static unsafe an* joe(zk* c)
    {
        zk* result = c;
        return (an*)result;
    }

    public static unsafe int* jof(zk* c)
    {
        int* result = (int*)((nint)c + 4);
        return result;
    }

    public static unsafe an* joh(zm* c)
    {
        zm* result = c;
        return (an*)result;
    }

    public static unsafe int* joi(zm* c)
    {
        int* result = (int*)((nint)c + 4);
        return result;
    }

    public static unsafe an* jok(zu* c)
    {
        zu* result = c;
        return (an*)result;
    }

    public static unsafe int* jol(zu* c)
    {
        int* result = (int*)((nint)c + 4);
        return result;
    }

    /// <summary>
    /// Copies the hz at offset 52 of the page into e through eah and returns e.
    /// </summary>
    public static unsafe hz* jph(Scribble.CPage* c, hz* e)
    {
        eah(e, (hz*)((nint)c + 52));
        hz* result = e;
        return result;
    }

    /// <summary>
    /// The text box accessors read fixed offsets: ints at 28 and 32, a byte at 36 treated as true
    /// when nonzero, an an at 40, and collections at 44, 56 and 68 whose counts and items come from
    /// jad/kux, jak/kva and kvd.
    /// </summary>
    public static unsafe int jpi(Scribble.CTextBox* c)
    {
        int* value = (int*)((nint)c + 28);
        return *value;
    }

    public static unsafe int jpj(Scribble.CTextBox* c)
    {
        int* value = (int*)((nint)c + 32);
        return *value;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool jpk(Scribble.CTextBox* c)
    {
        byte* value = (byte*)((nint)c + 36);
        return *value != 0;
    }

    public static unsafe int jpl(Scribble.CTextBox* c)
    {
        int result = jad((ib*)((nint)c + 44));
        return result;
    }

    /// <summary>
    /// Passes idx straight to kux, so any range check belongs to kux; jpo and jpp do the same with
    /// kva and kvd.
    /// </summary>
    public static unsafe Scribble.CTextBox.FONT* jpm(Scribble.CTextBox* c, int idx)
    {
        Scribble.CTextBox.FONT* result = jbj(kux((ib*)((nint)c + 44), idx));
        return result;
    }

    public static unsafe int jpn(Scribble.CTextBox* c)
    {
        int result = jak((ia*)((nint)c + 56));
        return result;
    }

    public static unsafe Scribble.CTextBox.PARA* jpo(Scribble.CTextBox* c, int idx)
    {
        Scribble.CTextBox.PARA* result = jbg(kva((ia*)((nint)c + 56), idx));
        return result;
    }

    public static unsafe Scribble.CTextBox.LINE* jpp(Scribble.CTextBox* c, int idx)
    {
        Scribble.CTextBox.LINE* result = jbn(kvd((jd*)((nint)c + 68), idx));
        return result;
    }

    public static unsafe an* jpq(Scribble.CTextBox* c, an* e)
    {
        dch(e, (an*)((nint)c + 40));
        an* result = e;
        return result;
    }

    public static unsafe ci* jpr(Scribble.CPictureBox* c, ci* e)
    {
        deg(e, (ci*)((nint)c + 28));
        ci* result = e;
        return result;
    }

    public static unsafe jy* jps(hz* c)
    {
        jy* result = *(jy**)c;
        return result;
    }

    /// <summary>
    /// Elements are 24 bytes apart in the array whose address is stored in the first field of c;
    /// nIndex 3 gives that address plus 72. No bound is checked here.
    /// </summary>
    public static unsafe INKPLUSALTERNATE* jpt(iq* c, int nIndex)
    {
        INKPLUSALTERNATE* result = (INKPLUSALTERNATE*)(*(byte**)c + nIndex * 24);
        return result;
    }

    /// <summary>
    /// Returns true when dtt reports that s1 and s2 do not match.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool jft(an* s1, ushort* s2)
    {
        byte differs = (byte)(!dtt(s1, s2) ? 1 : 0);
        return differs != 0;
    }

    /// <summary>
    /// CharLowerW lowercases the string in place and its return value is passed back unchanged.
    /// </summary>
    public static unsafe ushort* jpu(ushort* p)
    {
        ushort* result = CharLowerW(p);
        return result;
    }

    /// <summary>
    /// Forwards to the jpv overload that takes Stm.IWxStream**, passing buffer, length and
    /// read-only flag through unchanged.
    /// </summary>
    public static unsafe int jpv(IStream** ppStream, void* pBuffer, uint cbBufLength, int bReadOnly)
    {
        int result = jpv((Stm.IWxStream**)ppStream, pBuffer, cbBufLength, bReadOnly);
        return result;
    }

    public static unsafe void jqa(aaf* c)
    {
        jra((aah*)c);
    }

    public static unsafe bk* jqj(bn* c)
    {
        bk* result = *(bk**)c;
        return result;
    }

    public static unsafe bm* jqk(dk* c)
    {
        bm* result = *(bm**)c;
        return result;
    }

    /// <summary>
    /// Finds rKey with jrh and returns e, which jrh sets to the matching node or to the end
    /// position from ipf.
    /// </summary>
    public static unsafe fa.Iterator* jqm(bk* c, fa.Iterator* e, an* rKey)
    {
        jrh((fa*)c, e, rKey);
        fa.Iterator* result = e;
        return result;
    }

    /// <summary>
    /// The an lives 4 bytes into fv; jqs does the same for the cd inside fw.
    /// </summary>
    public static unsafe an* jqo(fv* c)
    {
        byte* result = (byte*)((nint)c + 4);
        return (an*)result;
    }

    public static unsafe fb.Iterator* jqq(bm* c, fb.Iterator* e, an* rKey)
    {
        jrl((fb*)c, e, rKey);
        fb.Iterator* result = e;
        return result;
    }

    public static unsafe cd* jqs(fw* c)
    {
        byte* result = (byte*)((nint)c + 4);
        return (cd*)result;
    }

    public static unsafe IXMLDOMElement* jqt(nx* c)
    {
        IXMLDOMElement* result = *(IXMLDOMElement**)c;
        return result;
    }

    /// <summary>
    /// Copies only the node pointer, so both iterators then refer to the same node; jrq reuses this
    /// to copy an fa.Iterator.
    /// </summary>
    public static unsafe fa.ConstIterator* jqu(fa.ConstIterator* c, fa.ConstIterator* rIter)
    {
        *(fa.CNode**)c = *(fa.CNode**)rIter;
        return c;
    }

    public static unsafe fv* jqv(fa.ConstIterator* c)
    {
        fv* result = jro(c);
        return result;
    }

    /// <summary>
    /// Iterators differ when their node pointers differ, since jrp compares nothing else.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool jqw(fa.ConstIterator* c, fa.ConstIterator* rIter)
    {
        byte differs = (byte)(!jrp(c, rIter) ? 1 : 0);
        return differs != 0;
    }

    public static unsafe aae* jqx(aae* c)
    {
        jrr(c);
        return c;
    }

    /// <summary>
    /// Starts the holder empty via jrs, which stores the null value from jse().
    /// </summary>
    public static unsafe aaf* jqy(aaf* c)
    {
        jrs((aah*)c);
        return c;
    }

    public static unsafe Stm.IBufferedInput* jqz(aaf* c)
    {
        Stm.IBufferedInput* result = *(Stm.IBufferedInput**)c;
        return result;
    }

    /// <summary>
    /// jra and jrb both release any held input first; jrb then returns the address of the now-null
    /// field, so a caller can store a new pointer there without overwriting an unreleased one.
    /// </summary>
    public static unsafe void jra(aah* c)
    {
        jrt(c);
    }

    public static unsafe Stm.IBufferedInput** jrb(aah* c)
    {
        jrt(c);
        aah* result = c;
        return (Stm.IBufferedInput**)result;
    }

    public static unsafe fb.ConstIterator* jrc(fb.ConstIterator* c, fb.ConstIterator* rIter)
    {
        *(fb.CNode**)c = *(fb.CNode**)rIter;
        return c;
    }

    public static unsafe fw* jrd(fb.ConstIterator* c)
    {
        fw* result = jru(c);
        return result;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool jre(fb.ConstIterator* c, fb.ConstIterator* rIter)
    {
        byte differs = (byte)(!jrv(c, rIter) ? 1 : 0);
        return differs != 0;
    }

    /// <summary>
    /// Copies into e from the buffer pointer in c's first field, with the length dco(c) gives for
    /// c.
    /// </summary>
    public static unsafe an* jrf(an* c, an* e)
    {
        dch(e, *(ushort**)c, dco(c));
        an* result = e;
        return result;
    }

    /// <summary>
    /// jrx(rValue) supplies the node that jry links in, and e is then pointed at that inserted
    /// node.
    /// </summary>
    public static unsafe fa.Iterator* jrg(fa* c, fa.Iterator* e, fv* rValue)
    {
        jrq(e, jry(c, jrx(rValue)));
        fa.Iterator* result = e;
        return result;
    }

    public static unsafe fa.Iterator* jrh(fa* c, fa.Iterator* e, an* rKey)
    {
        jrq(e, jrz(c, rKey));
        fa.Iterator* result = e;
        return result;
    }

    /// <summary>
    /// Points e at ipf(c), the value that jrz returns when no key matches.
    /// </summary>
    public static unsafe fa.Iterator* jri(fa* c, fa.Iterator* e)
    {
        jrq(e, ipf(c));
        fa.Iterator* result = e;
        return result;
    }

    public static unsafe fb.Iterator* jrk(fb* c, fb.Iterator* e, fw* rValue)
    {
        jrw(e, jsb(c, jsa(rValue)));
        fb.Iterator* result = e;
        return result;
    }

    public static unsafe fb.Iterator* jrl(fb* c, fb.Iterator* e, an* rKey)
    {
        jrw(e, jsc(c, rKey));
        fb.Iterator* result = e;
        return result;
    }

    public static unsafe fb.Iterator* jrm(fb* c, fb.Iterator* e)
    {
        jrw(e, ipv(c));
        fb.Iterator* result = e;
        return result;
    }

    /// <summary>
    /// A node's payload starts 12 bytes in, with the bucket pointer at 8 and the next link at 4, as
    /// jry and jsj use them.
    /// </summary>
    public static unsafe fv* jro(fa.ConstIterator* c)
    {
        byte* result = *(byte**)c + 12;
        return (fv*)result;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool jrp(fa.ConstIterator* c, fa.ConstIterator* rIter)
    {
        bool equal = *(fa.CNode**)c == *(fa.CNode**)rIter;
        return equal;
    }

    public static unsafe fa.Iterator* jrq(fa.Iterator* c, fa.Iterator* rIter)
    {
        jqu((fa.ConstIterator*)c, (fa.ConstIterator*)rIter);
        return c;
    }

    /// <summary>
    /// Zeroes three consecutive shorts at offsets 0, 2 and 4; jqx runs this and returns the same
    /// pointer.
    /// </summary>
    public static unsafe void jrr(aae* c)
    {
        *(short*)c = 0;
        *(short*)((nint)c + 2) = 0;
        *(short*)((nint)c + 4) = 0;
    }

    /// <summary>
    /// Sets the field to jse(), which is null, so jrt later sees nothing to release.
    /// </summary>
    public static unsafe aah* jrs(aah* c)
    {
        *(Stm.IBufferedInput**)c = jse();
        return c;
    }

    /// <summary>
    /// jsd runs only on a non-null pointer, and the field is nulled afterwards so repeated calls do
    /// nothing.
    /// </summary>
    public static unsafe void jrt(aah* c)
    {
        if (*(Stm.IBufferedInput**)c != jse())
        {
            jsd(*(Stm.IBufferedInput**)c);
            *(Stm.IBufferedInput**)c = jse();
        }
    }

    public static unsafe fw* jru(fb.ConstIterator* c)
    {
        byte* result = *(byte**)c + 12;
        return (fw*)result;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool jrv(fb.ConstIterator* c, fb.ConstIterator* rIter)
    {
        bool equal = *(fb.CNode**)c == *(fb.CNode**)rIter;
        return equal;
    }

    public static unsafe fb.Iterator* jrw(fb.Iterator* c, fb.Iterator* rIter)
    {
        jrc((fb.ConstIterator*)c, (fb.ConstIterator*)rIter);
        return c;
    }

    /// <summary>
    /// Inserts pNode into its bucket, creating the bucket on first use, and returns pNode. The key
    /// at node offset 12 is hashed by cwx with seed 0 and reduced modulo the slot count, so hash
    /// 103 with 16 slots picks slot 7.
    /// </summary>
    public static unsafe fa.CNode* jry(fa* c, fa.CNode* pNode)
    {
        uint hash = cwx((aq*)((nint)c + 1), jsg((dl*)c, (fv*)((nint)pNode + 12)), 0u);
        uint index = hash % (uint)iqv((fl*)((nint)c + 56));
        fa.CBucket* bucket = *(fa.CBucket**)iqw((fl*)((nint)c + 56), (int)index);

        // A new bucket records its owner at offset 20 and its slot index at 24, is linked into the
        // bucket list at offset 44 before the position ipn returns, and is stored in the slot so
        // later inserts and lookups find it.
        if (bucket == null)
        {
            bucket = jsf();
            *(fa**)((nint)bucket + 20) = c;
            *(int*)((nint)bucket + 24) = (int)index;
            jsk((fk*)((nint)c + 44), (fa.CBucket*)ipn((fk*)((nint)c + 44)), bucket);
            *(fa.CBucket**)iqw((fl*)((nint)c + 56), (int)index) = bucket;
        }

        *(fa.CBucket**)((nint)pNode + 8) = bucket;
        // pNode has just recorded its bucket at offset 8; the scan runs from the bucket list's
        // first node to its end marker, which is the list object itself (see kuu).
        fa.CNode* node = kuq((fq*)((nint)bucket + 8));
        fa.CNode* end = jsi((fq*)((nint)bucket + 8));

        // The two loops keep equal keys together: the first skips nodes whose key dpq does not
        // match, the second skips the run of matching ones. With keys A, B, B, C and a new B, the
        // scan stops at C and the node goes after both B entries; with no match, the first loop
        // reaches the end and the node is appended.
        while (node != end && !dpq((bl*)((nint)c + 2), jsg((dl*)c, (fv*)((nint)node + 12)), jsg((dl*)c, (fv*)((nint)pNode + 12))))
        {
            node = jsj((fq.CNodeBase*)node);
        }

        while (node != end && dpq((bl*)((nint)c + 2), jsg((dl*)c, (fv*)((nint)node + 12)), jsg((dl*)c, (fv*)((nint)pNode + 12))))
        {
            node = jsj((fq.CNodeBase*)node);
        }

        // jsh links pNode before node; the count at offset 68 grows by one for every insert,
        // duplicate keys included.
        jsh((fq*)((nint)bucket + 8), node, pNode);
        *(int*)((nint)c + 68) = *(int*)((nint)c + 68) + 1;
        fa.CNode* result = pNode;
        return result;
    }

    /// <summary>
    /// Hashes rKey exactly as jry hashes a node's key but only reads. An empty slot, or a bucket
    /// with no dpq match, yields ipf(c); otherwise the first match in bucket order is returned,
    /// which for duplicate keys is the one jry inserted first.
    /// </summary>
    public static unsafe fa.CNode* jrz(fa* c, an* rKey)
    {
        uint hash = cwx((aq*)((nint)c + 1), rKey, 0u);
        uint index = hash % (uint)iqv((fl*)((nint)c + 56));
        fa.CBucket* bucket = *kur((fl*)((nint)c + 56), (int)index);
        if (bucket != null)
        {
            fa.CNode* node = kuq((fq*)((nint)bucket + 8));
            fa.CNode* end = jsi((fq*)((nint)bucket + 8));
            while (node != end)
            {
                if (dpq((bl*)((nint)c + 2), jsg((dl*)c, (fv*)((nint)node + 12)), rKey))
                {
                    return node;
                }
                node = jsj((fq.CNodeBase*)node);
            }
        }

        fa.CNode* result = ipf(c);
        return result;
    }

    /// <summary>
    /// Same insert as jry, applied to fb: jsm reads the keys, irg and irh reach the slot array at
    /// 56, and jsq links new buckets into the list at 44.
    /// </summary>
    public static unsafe fb.CNode* jsb(fb* c, fb.CNode* pNode)
    {
        uint hash = cwx((aq*)((nint)c + 1), jsm((dm*)c, (fw*)((nint)pNode + 12)), 0u);
        uint index = hash % (uint)irg((fn*)((nint)c + 56));
        fb.CBucket* bucket = *(fb.CBucket**)irh((fn*)((nint)c + 56), (int)index);

        if (bucket == null)
        {
            bucket = jsl();
            *(fb**)((nint)bucket + 20) = c;
            *(int*)((nint)bucket + 24) = (int)index;
            jsq((fm*)((nint)c + 44), (fb.CBucket*)iqd((fm*)((nint)c + 44)), bucket);
            *(fb.CBucket**)irh((fn*)((nint)c + 56), (int)index) = bucket;
        }

        *(fb.CBucket**)((nint)pNode + 8) = bucket;
        fb.CNode* node = kus((fr*)((nint)bucket + 8));
        fb.CNode* end = jso((fr*)((nint)bucket + 8));

        while (node != end && !dpq((bl*)((nint)c + 2), jsm((dm*)c, (fw*)((nint)node + 12)), jsm((dm*)c, (fw*)((nint)pNode + 12))))
        {
            node = jsp((fr.CNodeBase*)node);
        }

        while (node != end && dpq((bl*)((nint)c + 2), jsm((dm*)c, (fw*)((nint)node + 12)), jsm((dm*)c, (fw*)((nint)pNode + 12))))
        {
            node = jsp((fr.CNodeBase*)node);
        }

        jsn((fr*)((nint)bucket + 8), node, pNode);
        *(int*)((nint)c + 68) = *(int*)((nint)c + 68) + 1;
        fb.CNode* result = pNode;
        return result;
    }

    /// <summary>
    /// Same lookup as jrz, applied to fb; a miss returns ipv(c).
    /// </summary>
    public static unsafe fb.CNode* jsc(fb* c, an* rKey)
    {
        uint hash = cwx((aq*)((nint)c + 1), rKey, 0u);
        uint index = hash % (uint)irg((fn*)((nint)c + 56));
        fb.CBucket* bucket = *kut((fn*)((nint)c + 56), (int)index);
        if (bucket != null)
        {
            fb.CNode* node = kus((fr*)((nint)bucket + 8));
            fb.CNode* end = jso((fr*)((nint)bucket + 8));
            while (node != end)
            {
                if (dpq((bl*)((nint)c + 2), jsm((dm*)c, (fw*)((nint)node + 12)), rKey))
                {
                    return node;
                }
                node = jsp((fr.CNodeBase*)node);
            }
        }

        fb.CNode* result = ipv(c);
        return result;
    }

    /// <summary>
    /// Overload of jrq that takes a node rather than an iterator; jrw below does the same for fb.
    /// </summary>
    public static unsafe fa.Iterator* jrq(fa.Iterator* c, fa.CNode* pNode)
    {
        jqu((fa.ConstIterator*)c, pNode);
        return c;
    }

    public static unsafe Stm.IBufferedInput* jse()
    {
        Stm.IBufferedInput* handle = null;
        return handle;
    }

    public static unsafe fb.Iterator* jrw(fb.Iterator* c, fb.CNode* pNode)
    {
        jrc((fb.ConstIterator*)c, pNode);
        return c;
    }

    public static unsafe an* jsg(dl* c, fv* tValue)
    {
        an* result = jst(tValue);
        return result;
    }

    public static unsafe fa.CNode* jsh(fq* c, fa.CNode* pPos, fa.CNode* pNode)
    {
        fq.CNodeBase* result = ipi(c, (fq.CNodeBase*)pPos, (fq.CNodeBase*)pNode);
        return (fa.CNode*)result;
    }

    public static unsafe fa.CNode* kuq(fq* c)
    {
        fq.CNodeBase* result = ipk(c);
        return (fa.CNode*)result;
    }

    public static unsafe fa.CNode* jsi(fq* c)
    {
        fq.CNodeBase* result = kuu(c);
        return (fa.CNode*)result;
    }

    /// <summary>
    /// Each node's next link sits 4 bytes into its base; jsp reads the same offset for fb nodes.
    /// </summary>
    public static unsafe fa.CNode* jsj(fq.CNodeBase* c)
    {
        fa.CNode* result = *(fa.CNode**)((nint)c + 4);
        return result;
    }

    public static unsafe fa.CBucket* jsk(fk* c, fa.CBucket* pPos, fa.CBucket* pNode)
    {
        fk.CNodeBase* result = ipl(c, (fk.CNodeBase*)pPos, (fk.CNodeBase*)pNode);
        return (fa.CBucket*)result;
    }

    /// <summary>
    /// Slot pointers are 4 bytes wide: slot 5 is at the array address plus 20.
    /// </summary>
    public static unsafe fa.CBucket** kur(fl* c, int nIndex)
    {
        byte* result = *(byte**)c + nIndex * 4;
        return (fa.CBucket**)result;
    }

    public static unsafe an* jsm(dm* c, fw* tValue)
    {
        an* result = jsu(tValue);
        return result;
    }

    public static unsafe fb.CNode* jsn(fr* c, fb.CNode* pPos, fb.CNode* pNode)
    {
        fr.CNodeBase* result = ipy(c, (fr.CNodeBase*)pPos, (fr.CNodeBase*)pNode);
        return (fb.CNode*)result;
    }

    public static unsafe fb.CNode* kus(fr* c)
    {
        fr.CNodeBase* result = iqa(c);
        return (fb.CNode*)result;
    }

    public static unsafe fb.CNode* jso(fr* c)
    {
        fr.CNodeBase* result = kuv(c);
        return (fb.CNode*)result;
    }

    public static unsafe fb.CNode* jsp(fr.CNodeBase* c)
    {
        fb.CNode* result = *(fb.CNode**)((nint)c + 4);
        return result;
    }

    public static unsafe fb.CBucket* jsq(fm* c, fb.CBucket* pPos, fb.CBucket* pNode)
    {
        fm.CNodeBase* result = iqb(c, (fm.CNodeBase*)pPos, (fm.CNodeBase*)pNode);
        return (fb.CBucket*)result;
    }

    public static unsafe fb.CBucket** kut(fn* c, int nIndex)
    {
        byte* result = *(byte**)c + nIndex * 4;
        return (fb.CBucket**)result;
    }

    public static unsafe fa.ConstIterator* jqu(fa.ConstIterator* c, fa.CNode* pNode)
    {
        *(fa.CNode**)c = pNode;
        return c;
    }

    public static unsafe fb.ConstIterator* jrc(fb.ConstIterator* c, fb.CNode* pNode)
    {
        *(fb.CNode**)c = pNode;
        return c;
    }

    /// <summary>
    /// Key and value share an address: the an key is read from the start of fv, and jsu does the
    /// same for fw.
    /// </summary>
    public static unsafe an* jst(fv* c)
    {
        fv* result = c;
        return (an*)result;
    }

    /// <summary>
    /// The end marker is the list object's own address, so walks stop when they come back to the
    /// list header; kuv does the same for fr.
    /// </summary>
    public static unsafe fq.CNodeBase* kuu(fq* c)
    {
        fq* result = c;
        return (fq.CNodeBase*)result;
    }

    public static unsafe an* jsu(fw* c)
    {
        fw* result = c;
        return (an*)result;
    }

    public static unsafe fr.CNodeBase* kuv(fr* c)
    {
        fr* result = c;
        return (fr.CNodeBase*)result;
    }

    /// <summary>
    /// Allocates an 8-byte header plus a capacity that is the smallest power of two, at least 16,
    /// above cbLength + 2. For cbLength 20, 22 &gt;&gt; 4 is 1, one shift empties it, shift is 1
    /// and size is 32; for cbLength 13, 15 &gt;&gt; 4 is 0 and size is 16; for cbLength 30, 32
    /// &gt;&gt; 4 is 2, two shifts give size 64.
    /// </summary>
    public static unsafe WxSysString.CSysString* jsx(int cbLength)
    {
        uint blocks = (uint)(cbLength + 2) >> 4;
        int shift = 0;
        if (blocks != 0u)
        {
            do
            {
                blocks = blocks >> 1;
                shift = shift + 1;
            }
            while (blocks != 0u);
        }

        uint size = 1u << (shift + 4);
        // The first 4 header bytes hold the capacity and the next 4 hold a length that starts at
        // 0; a failed allocation returns null with no header written.
        WxSysString.CSysString* str = (WxSysString.CSysString*)juw(size + 8u, (CWxAllocContext*)0);
        if (str != null)
        {
            *(uint*)str = size;
            *(int*)((nint)str + 4) = 0;
        }

        return str;
    }

    /// <summary>
    /// Returns the data address just past the 8-byte header, which is the pointer jtb, jtc and jtd
    /// expect.
    /// </summary>
    public static unsafe void* jsy(int cbLength)
    {
        return (void*)((nint)jsx(cbLength) + 8);
    }

    /// <summary>
    /// The counter is found at pstr - 16 rounded down to a multiple of 8; jsz and jta add 1 and -1
    /// there and adjust the interlocked result by the same amount before returning it.
    /// </summary>
    public static unsafe uint jsz(void* pstr)
    {
        return WxInterlockedAdd((uint*)(((nint)pstr - 16) & -8), 1) + 1u;
    }

    public static unsafe uint jta(void* pstr)
    {
        void* block;
        // When the count reaches zero the block is freed from pstr - 8, moved back 4 more bytes if
        // that address has bit 2 set; any other count leaves the memory alone.
        uint count = WxInterlockedAdd((uint*)(((nint)pstr - 16) & -8), -1) - 1u;
        if (count == 0u)
        {
            block = (void*)((nint)pstr - 8);
            if (((nint)block & 4) != 0)
            {
                block = (void*)((nint)block - 4);
            }

            jux(block, (CWxAllocContext*)0);
        }

        return count;
    }

    /// <summary>
    /// jtb reads the capacity word and jtd the length word of the header jsx wrote, 8 and 4 bytes
    /// before pstr; jtc writes that length word and returns the value it stored.
    /// </summary>
    public static unsafe int jtb(void* pstr)
    {
        return *(int*)((nint)pstr - 8);
    }

    public static unsafe int jtc(void* pstr, int cbLength)
    {
        *(int*)((nint)pstr - 8 + 4) = cbLength;
        return cbLength;
    }

    public static unsafe int jtd(void* pstr)
    {
        return *(int*)((nint)pstr - 4);
    }

    /// <summary>
    /// Copies handle with SysAllocString before freeing the old string, so passing the string this
    /// object already holds still copies valid data; a null handle leaves the object holding null.
    /// </summary>
    public static unsafe CWxBstr* jte(CWxBstr* c, ushort* handle)
    {
        ushort* oldValue;
        ushort* newValue;
        if (handle != null)
        {
            newValue = SysAllocString(handle);
        }
        else
        {
            newValue = null;
        }

        oldValue = *(ushort**)c;
        if (oldValue != null)
        {
            SysFreeString(oldValue);
            *(ushort**)c = null;
        }

        *(ushort**)c = newValue;
        return c;
    }

    /// <summary>
    /// Drops this holder's reference through jta, which frees the buffer when the count reaches
    /// zero, and nulls the field so the reference is not dropped twice.
    /// </summary>
    public static unsafe void jtg(CWxBytes* c)
    {
        void* data = *(void**)c;
        if (data != null)
        {
            jta(data);
            *(void**)c = null;
        }
    }

    /// <summary>
    /// Writes tag 1 and zeroes the four bytes at offset 4, leaving the value field untouched; the
    /// typed overloads below write the tag at offset 0 and the value at offset 8.
    /// </summary>
    public static unsafe void jti(tagVARIANT* pv)
    {
        *(short*)pv = 1;
        *(int*)((nint)pv + 4) = 0;
    }

    /// <summary>
    /// The int, uint, double and ulong overloads forward to jtn, jto, jtp and jtq with the same vt.
    /// </summary>
    public static unsafe void jti(tagVARIANT* pv, int lVal, ushort vt)
    {
        jtn(pv, lVal, vt);
    }

    public static unsafe void jti(tagVARIANT* pv, uint ulVal, ushort vt)
    {
        jto(pv, ulVal, vt);
    }

    public static unsafe void jti(tagVARIANT* pv, double dblVal, ushort vt)
    {
        jtp(pv, dblVal, vt);
    }

    public static unsafe void jti(tagVARIANT* pv, ulong ullVal, ushort vt)
    {
        jtq(pv, ullVal, vt);
    }

    /// <summary>
    /// The value is -1 for true and ~(-1), which is 0, for false, stored as a short at offset 8
    /// under tag 11.
    /// </summary>
    public static unsafe void jti(tagVARIANT* pv, [MarshalAs(UnmanagedType.U1)] bool bVal)
    {
        *(int*)((nint)pv + 4) = 0;
        *(short*)pv = 11;
        nint target = (nint)pv + 8;
        short value = -1;
        if (bVal == false)
        {
            value = (short)~value;
        }
        *(short*)target = value;
    }

    /// <summary>
    /// vt 18 is stored with bit 16384 set, giving 16402; any other vt is replaced by tag 8. In both
    /// cases the pointer is stored as given, without copying.
    /// </summary>
    public static unsafe void jti(tagVARIANT* pv, ushort* bstrVal, ushort vt)
    {
        *(int*)((nint)pv + 4) = 0;
        if (vt == 18)
        {
            *(short*)pv = unchecked((short)(vt | 16384));
            *(ushort**)((nint)pv + 8) = bstrVal;
        }
        else
        {
            *(short*)pv = 8;
            *(ushort**)((nint)pv + 8) = bstrVal;
        }
    }

    /// <summary>
    /// 16400 is 16384 | 16, the same high bit the string overload adds.
    /// </summary>
    public static unsafe void jti(tagVARIANT* pv, sbyte* pcVal)
    {
        *(int*)((nint)pv + 4) = 0;
        *(short*)pv = 16400;
        *(sbyte**)((nint)pv + 8) = pcVal;
    }

    public static unsafe an* dij(an* c, _WXSTRW* str)
    {
        if (str != null)
        {
            jsz((void*)str);
        }
        void* oldValue = *(void**)c;
        if (oldValue != null)
        {
            // Takes a reference on the new string before releasing the old one, so assigning the
            // string the object already holds keeps it; a null argument leaves the object empty.
            jta(oldValue);
            *(void**)c = null;
        }

        *(_WXSTRW**)c = str;
        return c;
    }

    /// <summary>
    /// For each handled vt the tag written equals vt, and zVal is narrowed or widened into that
    /// tag's field at offset 8. vt 6, 8, 9 and 12 through 15, and any vt outside 2 to 23, only
    /// clear offset 4 and leave tag and value as they were. For example vt 16 gives vt - 2 = 14,
    /// storing tag 16 and the low byte of zVal.
    /// </summary>
    public static unsafe void jtn(tagVARIANT* pv, int zVal, ushort vt)
    {
        *(int*)((nint)pv + 4) = 0;
        switch (vt - 2)
        {
        case 0:
            *(short*)pv = 2;
            *(short*)((nint)pv + 8) = (short)zVal;
            break;
        case 1:
            *(short*)pv = 3;
            *(int*)((nint)pv + 8) = zVal;
            break;
        // Conversion to float keeps 24 bits of precision, so large values round: 16777217 is
        // stored as 16777216.
        case 2:
            *(short*)pv = 4;
            *(float*)((nint)pv + 8) = zVal;
            break;
        case 3:
            *(short*)pv = 5;
            *(double*)((nint)pv + 8) = zVal;
            break;
        case 4:
            break;
        case 5:
            *(short*)pv = 7;
            *(double*)((nint)pv + 8) = zVal;
            break;
        case 6:
            break;
        case 7:
            break;
        case 8:
            *(short*)pv = 10;
            *(int*)((nint)pv + 8) = zVal;
            break;
        // Any nonzero zVal becomes -1 and zero becomes 0, as in the bool overload.
        case 9:
        {
            *(short*)pv = 11;
            nint target = (nint)pv + 8;
            short value = -1;
            if (zVal == 0)
            {
                value = (short)~value;
            }
            *(short*)target = value;
            break;
        }
        case 10:
            break;
        case 11:
            break;
        case 12:
            break;
        case 13:
            break;
        case 14:
            *(short*)pv = 16;
            *(sbyte*)((nint)pv + 8) = (sbyte)zVal;
            break;
        case 15:
            *(short*)pv = 17;
            *(sbyte*)((nint)pv + 8) = (sbyte)zVal;
            break;
        case 16:
            *(short*)pv = 18;
            *(short*)((nint)pv + 8) = (short)zVal;
            break;
        case 17:
            *(short*)pv = 19;
            *(int*)((nint)pv + 8) = zVal;
            break;
        case 18:
            *(short*)pv = 20;
            *(long*)((nint)pv + 8) = zVal;
            break;
        case 19:
            *(short*)pv = 21;
            *(long*)((nint)pv + 8) = zVal;
            break;
        case 20:
            *(short*)pv = 22;
            *(int*)((nint)pv + 8) = zVal;
            break;
        case 21:
            *(short*)pv = 23;
            *(int*)((nint)pv + 8) = zVal;
            break;
        }
    }
}
