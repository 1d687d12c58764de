/*
 * Implements a chained hash map and its helper containers over raw memory with 4-byte pointers.
 * Non-empty buckets are linked in one circular list, and each bucket holds its own circular list
 * of nodes. Insertion (gec) hashes a node's key, creates and links a bucket on first use, and
 * keeps nodes with equal keys next to each other. Lookup (gef, gee) and iteration (geu) walk the
 * same lists, and erase (gev) unlinks a bucket once it empties, so the slot table and the bucket
 * list stay in step. The rest are small wrappers: growable arrays of 4-byte slots,
 * reference-counted handles, goal and COM-style forwarding, task holders, pairs and a DateTime
 * conversion.
 */
using System;

internal partial class Module {
public static unsafe ql.CNode* gec(ql* self, ql.CNode* pNode) {
ql.CBucket* bucket;
ql.CNode* node;
uint bucketIndex;
ql.CNode* end;
// The key is the start of the node's value at offset 12, since gex only casts the value pointer.
// The hash, taken with seed 0, modulo the slot count picks the slot: hash 23 with 8 slots gives
// slot 7. The slot table must not be empty, because uint % 0 throws DivideByZeroException.
uint hash = cwx((aq*)((nint)self + 1), gex((qo*)self, (qp*)((nint)pNode + 12)), 0u);
bucketIndex = hash % (uint)gfu((qr*)((nint)self + 56));
bucket = *gfv((qr*)((nint)self + 56), (int)bucketIndex);
// First node for this slot: the new bucket records the map and its slot index, which gev later
// needs to clear the slot. It is linked into the bucket list at the current first bucket's
// position and then stored in the slot.
if (bucket == null) {
bucket = ges();
*(ql**)((nint)bucket + 20) = self;
*(int*)((nint)bucket + 24) = (int)bucketIndex;
gfm((qq*)((nint)self + 44), (ql.CBucket*)ggl((qq*)((nint)self + 44)), bucket);
*gfv((qr*)((nint)self + 56), (int)bucketIndex) = bucket;
}
*(ql.CBucket**)((nint)pNode + 8) = bucket;
node = gfd((qs*)((nint)bucket + 8));
end = gfe((qs*)((nint)bucket + 8));

// Two scans: the first skips nodes with a different key, the second skips the run of equal keys.
// The node is inserted at the resulting position, so duplicates stay together, and a key new to
// the bucket goes at the bucket's end.
while ((nint)node != (nint)end && !dpq((bl*)((nint)self + 2), gex((qo*)self, (qp*)((nint)node + 12)), gex((qo*)self, (qp*)((nint)pNode + 12)))) {
node = gfh((qs.CNodeBase*)node);
}
while ((nint)node != (nint)end && dpq((bl*)((nint)self + 2), gex((qo*)self, (qp*)((nint)node + 12)), gex((qo*)self, (qp*)((nint)pNode + 12)))) {
node = gfh((qs.CNodeBase*)node);
}
gfc((qs*)((nint)bucket + 8), node, pNode);
*(int*)((nint)self + 68) = *(int*)((nint)self + 68) + 1;
return pNode;
}

public static unsafe ql.CNode* ged(ql* self, an* rKey) {
ql.CNode* node = gef(self, rKey);
return node;
}

public static unsafe ql.CNode* gee(ql* self, an* rKey) {
ql.CNode* node = ged(self, rKey);
ql.CNode* end = geg(self);

// Advances with geu, which can cross into the next bucket, until it passes the run of nodes equal
// to rKey; the result is one past that run. If ged found nothing, node is already end and the loop
// does not run.
while ((nint)node != (nint)end && dpq((bl*)((nint)self + 2), gex((qo*)self, (qp*)((nint)node + 12)), rKey)) {
node = geu(node);
}
return node;
}

public static unsafe ql.CNode* gef(ql* self, an* rKey) {
// Same slot choice as gec (kud computes the same address as gfv). The scan returns the first equal
// node, which is the start of the run because gec groups equal keys. An empty slot or a missing
// key yields geg, the end node.
uint hash = cwx((aq*)((nint)self + 1), rKey, 0u);
uint bucketIndex = hash % (uint)gfu((qr*)((nint)self + 56));
ql.CBucket* bucket = *kud((qr*)((nint)self + 56), (int)bucketIndex);
if (bucket != null) {
ql.CNode* node = gfd((qs*)((nint)bucket + 8));
ql.CNode* end = gfe((qs*)((nint)bucket + 8));

while ((nint)node != (nint)end) {
if (dpq((bl*)((nint)self + 2), gex((qo*)self, (qp*)((nint)node + 12)), rKey)) {
return node;
}
node = gfh((qs.CNodeBase*)node);
}
}
return geg(self);
}

/// <summary>
/// The end node is read through the bucket list's own sentinel, taken plus 8, which is the place of
/// a bucket's node list. The iteration code uses it as its sentinel.
/// </summary>
public static unsafe ql.CNode* geg(ql* self) {
ql.CNode* end = kuc((qs*)((nint)gfn((qq*)((nint)self + 44)) + 8));
return end;
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe qm* gdd(qm* self, qm* r) {
*(int*)self = *(int*)r;
gdw(self);
return self;
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe ql.CNodeBase* geh(ql.CNodeBase* self) {
gff((qs.CNodeBase*)self);
return self;
}

public static unsafe void gei(ql.CNodeBase* self) {
gfg((qs.CNodeBase*)self);
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe qr* gen(qr* self) {
gfq(self);
return self;
}

public static unsafe void geo(qr* self) {
gfr(self);
}

[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
public static unsafe bool gep(ql.ConstIterator* self, ql.ConstIterator* rIter) {
// True when gdk reports the iterators unequal.
byte differs = (byte)(!gdk(self, rIter) ? 1 : 0);
return differs != 0;
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe ql.Iterator* gdy(ql.Iterator* self, ql.CNode* pNode) {
gdi((ql.ConstIterator*)self, pNode);
return self;
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe ql.Iterator* geq(ql.Iterator* self, ql.Iterator* rIter) {
*(int*)self = *(int*)rIter;
return self;
}

public static unsafe void ger(ql.CNode* pNode) {
ghe(pNode);
}

public static unsafe ql.CNode* geu(ql.CNode* pNode) {
// At a bucket's end sentinel, iteration jumps to the first node of the next bucket. After the last
// bucket comes the bucket-list header, whose first node is what geg returns, so a walk from gfz
// ends exactly at end.
ql.CBucket* bucket = *(ql.CBucket**)((nint)pNode + 8);
pNode = gfh((qs.CNodeBase*)pNode);
if ((nint)pNode == (nint)gfe((qs*)((nint)bucket + 8))) {
pNode = gfd((qs*)((nint)ggo((qq.CNodeBase*)bucket) + 8));
}
return pNode;
}

public static unsafe ql.CNode* gev(ql* self, ql.CNode* pNode) {
// Unlinks the node but does not free it; the caller owns the returned node, as gew shows by
// passing it to ger.
ql.CBucket* bucket = *(ql.CBucket**)((nint)pNode + 8);
ggh((qs*)((nint)bucket + 8), pNode);
// When the bucket's list becomes empty, the slot is nulled by the index the bucket recorded, and
// the bucket is unlinked and destroyed. Empty buckets are therefore never left in the bucket list.
if (ggi((qs*)((nint)bucket + 8))) {
*gfv((qr*)((nint)self + 56), *(int*)((nint)bucket + 24)) = null;
ggn((qq*)((nint)self + 44), bucket);
gfy(bucket);
}
*(int*)((nint)self + 68) = *(int*)((nint)self + 68) - 1;
return pNode;
}

public static unsafe void gew(ql* self) {
while (true) {
// gfz reads the first node of the first bucket. With no buckets left, that is the header's
// pseudo-list, which equals geg and stops the loop.
ql.CNode* node = gfz(self);
if ((nint)node == (nint)geg(self)) {
break;
}
ger(gev(self, node));
}
}

public static unsafe an* gex(qo* self, qp* tValue) {
// Key and value share one address: the key is the leading part of the value.
an* key = gga(tValue);
return key;
}

public static unsafe ql.CNode* gfa(qs* self, ql.CNode* pNode) {
// Inserts at the current first node, i.e. at the front of the list; gfb below removes the first
// node.
qs.CNodeBase* node = ggd(self, ggf(self), (qs.CNodeBase*)pNode);
return (ql.CNode*)node;
}

public static unsafe ql.CNode* gfb(qs* self) {
qs.CNodeBase* node = gge(self, ggf(self));
return (ql.CNode*)node;
}

public static unsafe ql.CNode* gfc(qs* self, ql.CNode* pPos, ql.CNode* pNode) {
qs.CNodeBase* node = ggd(self, (qs.CNodeBase*)pPos, (qs.CNodeBase*)pNode);
return (ql.CNode*)node;
}

public static unsafe ql.CNode* gfd(qs* self) {
qs.CNodeBase* node = ggf(self);
return (ql.CNode*)node;
}

public static unsafe ql.CNode* kuc(qs* self) {
qs.CNodeBase* node = kue(self);
return (ql.CNode*)node;
}

public static unsafe ql.CNode* gfe(qs* self) {
// The list object itself is the end sentinel, which is why ggb links an empty list to itself.
qs.CNodeBase* node = ggg(self);
return (ql.CNode*)node;
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe qs.CNodeBase* gff(qs.CNodeBase* self) {
return self;
}

public static unsafe void gfg(qs.CNodeBase* self) {
}

public static unsafe ql.CNode* gfh(qs.CNodeBase* self) {
// Offset 4 of a list node holds the link to the following node.
ql.CNode* next = *(ql.CNode**)((nint)self + 4);
return next;
}

/// <summary>
/// An empty bucket list points both links at its own header with count 0, so the first bucket (ggl)
/// equals the header, and end is reached at once.
/// </summary>
public static unsafe void gfi(qq* self) {
*(qq**)((nint)self + 4) = self;
*(qq**)self = self;
*(int*)((nint)self + 8) = 0;
}

public static unsafe void gfj(qq* self) {
}

public static unsafe ql.CBucket* gfk(qq* self, ql.CBucket* pNode) {
qq.CNodeBase* node = ggj(self, ggl(self), (qq.CNodeBase*)pNode);
return (ql.CBucket*)node;
}

public static unsafe ql.CBucket* gfl(qq* self) {
qq.CNodeBase* node = ggk(self, ggl(self));
return (ql.CBucket*)node;
}

public static unsafe ql.CBucket* gfm(qq* self, ql.CBucket* pPos, ql.CBucket* pNode) {
qq.CNodeBase* node = ggj(self, (qq.CNodeBase*)pPos, (qq.CNodeBase*)pNode);
return (ql.CBucket*)node;
}

public static unsafe ql.CBucket* gfn(qq* self) {
ql.CBucket* bucket = (ql.CBucket*)ggm(self);
return bucket;
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe qq.CNodeBase* gfo(qq.CNodeBase* self) {
return self;
}

public static unsafe void gfp(qq.CNodeBase* self) {
}

public static unsafe void gfq(qr* self) {
*(int*)self = 0;
*(int*)((nint)self + 4) = 0;
*(int*)((nint)self + 8) = 0;
}

public static unsafe void gfr(qr* self) {
// ggp only steps over the n slots, because they hold raw bucket pointers with nothing to destroy.
// The storage is freed through dua. Only the data pointer is reset here, which is why gft follows
// with gfq to zero the count too.
if (*(int*)self != 0) {
ggp(*(ql.CBucket***)self, *(int*)((nint)self + 8));
ggq(*(ql.CBucket***)self);
*(int*)self = 0;
}
}

public static unsafe qr* gfs(qr* self, int nLength, ql.CBucket** rValue) {
// Clears the table, then appends nLength copies of *rValue at the end, e.g. nLength 16 with a null
// value gives 16 empty slots.
gft(self);
ggr(self, ggs(self), rValue, nLength);
return self;
}

public static unsafe void gft(qr* self) {
gfr(self);
gfq(self);
}

public static unsafe int gfu(qr* self) {
int count = *(int*)((nint)self + 8);
return count;
}

public static unsafe ql.CBucket** gfv(qr* self, int nIndex) {
// The data pointer is kept as a 32-bit int, so slot address = base + index*4; base 0x2000 and
// index 3 give 0x200C. No bounds check is made.
ql.CBucket** slot = (ql.CBucket**)(*(int*)self + nIndex * 4);
return slot;
}

public static unsafe ql.CBucket** kud(qr* self, int nIndex) {
ql.CBucket** slot = (ql.CBucket**)(*(int*)self + nIndex * 4);
return slot;
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe ql.ConstIterator* gdi(ql.ConstIterator* self, ql.CNode* pNode) {
*(ql.CNode**)self = pNode;
return self;
}

public static unsafe void gfy(ql.CBucket* pBucket) {
ghf(pBucket);
}

public static unsafe ql.CNode* gfz(ql* self) {
ql.CNode* first = kuc((qs*)((nint)ggt((qq*)((nint)self + 44)) + 8));
return first;
}

public static unsafe an* gga(qp* self) {
return (an*)self;
}

public static unsafe void ggb(qs* self) {
*(qs**)((nint)self + 4) = self;
*(qs**)self = self;
*(int*)((nint)self + 8) = 0;
}

public static unsafe void ggc(qs* self) {
}

public static unsafe qs.CNodeBase* ggf(qs* self) {
qs.CNodeBase* first = *(qs.CNodeBase**)((nint)self + 4);
return first;
}

public static unsafe qs.CNodeBase* kue(qs* self) {
qs.CNodeBase* first = *(qs.CNodeBase**)((nint)self + 4);
return first;
}

public static unsafe qs.CNodeBase* ggg(qs* self) {
return (qs.CNodeBase*)self;
}

public static unsafe ql.CNode* ggh(qs* self, ql.CNode* pNode) {
qs.CNodeBase* node = gge(self, (qs.CNodeBase*)pNode);
return (ql.CNode*)node;
}

[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
public static unsafe bool ggi(qs* self) {
byte isEmpty = (byte)((nint)kue(self) == (nint)kuf(self) ? 1 : 0);
return isEmpty != 0;
}

public static unsafe qq.CNodeBase* ggl(qq* self) {
qq.CNodeBase* first = *(qq.CNodeBase**)((nint)self + 4);
return first;
}

public static unsafe qq.CNodeBase* ggm(qq* self) {
return (qq.CNodeBase*)self;
}

public static unsafe ql.CBucket* ggn(qq* self, ql.CBucket* pNode) {
qq.CNodeBase* node = ggk(self, (qq.CNodeBase*)pNode);
return (ql.CBucket*)node;
}

public static unsafe ql.CBucket* ggo(qq.CNodeBase* self) {
ql.CBucket* next = *(ql.CBucket**)((nint)self + 4);
return next;
}

public static unsafe void ggp(ql.CBucket** p, int n) {

while (true) {
int remaining = n;
n = n - 1;
if (!(remaining > 0)) {
break;
}
p = (ql.CBucket**)((nint)p + 4);
}
}

public static unsafe void ggq(ql.CBucket** p) {
dua((byte*)p);
}

public static unsafe ql.CBucket** ggr(qr* self, ql.CBucket** it, ql.CBucket** rValue, int nRepeat) {
// The position is saved as an index before ggv is asked for the larger size, and recomputed
// afterwards, so it stays right even if the storage moves. Example: count 3, insert 2 at index 1:
// slots 1..2 move to 3..4, slots 1..2 get the value, and count becomes 5.
int offset = (int)((nint)it - *(int*)self >> 2);
ggv(self, gfu(self) + nRepeat);
it = (ql.CBucket**)(*(int*)self + offset * 4);
// The byte count uses ggs while the count is still the old one, so exactly the old tail from it
// onward is shifted right by nRepeat slots.
memmove((void*)((nint)it + nRepeat * 4), (void*)it, (uint)(int)(((nint)ggs(self) - (nint)it >> 2) * 4));
ggu(it, rValue, nRepeat);
*(int*)((nint)self + 8) = gfu(self) + nRepeat;
ql.CBucket** inserted = (ql.CBucket**)(*(int*)self + offset * 4);
return inserted;
}

public static unsafe ql.CBucket** ggs(qr* self) {
ql.CBucket** end = (ql.CBucket**)(*(int*)self + *(int*)((nint)self + 8) * 4);
return end;
}

public static unsafe ql.Iterator* gfw(ql.Iterator* self) {
*(ql.CNode**)self = geu(*(ql.CNode**)self);
return self;
}

public static unsafe qs.CNodeBase* kuf(qs* self) {
return (qs.CNodeBase*)self;
}

public static unsafe ql.CBucket* ggt(qq* self) {
qq.CNodeBase* first = kug(self);
return (ql.CBucket*)first;
}

public static unsafe ql.CBucket** ggu(ql.CBucket** pDst, ql.CBucket** r, int n) {
ql.CBucket** start = pDst;

while (true) {
int remaining = n;
n = n - 1;
if (!(remaining > 0)) {
break;
}
// Each pass places one 4-byte slot at pDst and copies the single value *r into it if the result is
// non-null, so all nRepeat slots receive the same pointer.
ql.CBucket** slot = (ql.CBucket**)@new(4u, (void*)pDst);
pDst = (ql.CBucket**)((nint)pDst + 4);
if (slot != null) {
*(int*)slot = *(int*)r;
}
}
return start;
}

public static unsafe qq.CNodeBase* kug(qq* self) {
qq.CNodeBase* first = *(qq.CNodeBase**)((nint)self + 4);
return first;
}

public static unsafe ql.CBucket** ggw(int nLen) {
// Allocates nLen*4 bytes with no check of nLen.
void* memory = juw((uint)(nLen * 4), 0);
return (ql.CBucket**)memory;
}

public static unsafe uint ggx(CFontResource* p) {
// The counter lives 8 bytes before p, rounded down to a multiple of 8: p=0x1010 gives 0x1008, and
// p=0x100C gives 0x1004, rounded to 0x1000. The same +1 is applied to the call's result as is
// added.
uint count = WxInterlockedAdd((uint*)((nint)p - 8 & (nint)(-8)), 1) + 1;
return count;
}

public static unsafe uint ggy(CFontResource* p) {
uint count = WxInterlockedAdd((uint*)((nint)p - 8 & (nint)(-8)), -1) - 1;
return count;
}

public static unsafe uint ggz(CFontResource* p) {
int count = *(int*)((nint)p - 8 & (nint)(-8));
return (uint)count;
}

public static unsafe uint gha(qk* p) {
uint count = WxInterlockedAdd((uint*)((nint)p - 8 & (nint)(-8)), -1) - 1;
return count;
}

public static unsafe void ghb(qk* p) {
// Calls ghg with flags 0, so ghg runs only the teardown, and then frees once here; flag 1 would
// also free inside ghg.
ghg(p, 0);
delete((void*)p);
}

public static unsafe uint ghc(qk* p) {
uint count = WxInterlockedAdd((uint*)((nint)p - 8 & (nint)(-8)), 1) + 1;
return count;
}

public static unsafe void ghd(CFontResource* p) {
ghh(p, 0);
delete((void*)p);
}

public static unsafe void ghe(ql.CNode* p) {
ghi(p, 0);
delete((void*)p);
}

public static unsafe void ghf(ql.CBucket* p) {
ghj(p, 0);
delete((void*)p);
}

public static unsafe void* ghg(qk* self, uint flags) {
// Bit 0x1 of flags decides whether the object's memory is freed after teardown; the same pattern
// recurs below.
ghk(self);
if ((flags & 0x1) != 0) {
delete((void*)self);
}
return (void*)self;
}

public static unsafe void* ghh(CFontResource* self, uint flags) {
gco(self);
if ((flags & 0x1) != 0) {
delete((void*)self);
}
return (void*)self;
}

public static unsafe void* ghi(ql.CNode* self, uint flags) {
ghl(self);
if ((flags & 0x1) != 0) {
delete((void*)self);
}
return (void*)self;
}

public static unsafe void* ghj(ql.CBucket* self, uint flags) {
gek(self);
if ((flags & 0x1) != 0) {
delete((void*)self);
}
return (void*)self;
}

public static unsafe void ghk(qk* self) {
// The qk object is torn down as a ql map through gdo.
gdo((ql*)self);
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe CWxTime* cxp(CWxTime* self, double dtSrc) {
*(double*)self = dtSrc;
return self;
}

public static unsafe WXINTERFACEMAPENTRY* ghn(CGoal* self) {
WXINTERFACEMAPENTRY* entries = ghm();
return entries;
}

public static unsafe CWxTime* ghs(CGoal* self, CWxTime* result) {
// Steps back 152 bytes and forward 8, a net 144 bytes, to reach the Biz.qy the call works on; the
// functions after this one do the same.
gjg((Biz.qy*)((nint)self - 152 + 8), result);
return result;
}

public static unsafe CWxTime* ght(CGoal* self, CWxTime* result) {
gjh((Biz.qy*)((nint)self - 152 + 8), result);
return result;
}

public static unsafe CWxTime* ghu(CGoal* self, CWxTime* result) {
gji((Biz.qy*)((nint)self - 152 + 8), result);
return result;
}

public static unsafe bu* ghv(CGoal* self, bu* result) {
gjj((Biz.qy*)((nint)self - 152 + 8), result);
return result;
}

public static unsafe cu* ghw(CGoal* self, cu* result) {
gjn((Biz.qy*)((nint)self - 152 + 8), result);
return result;
}

public static unsafe cl* gid(CGoal* self, cl* result) {
gjo((Biz.qy*)((nint)self - 152 + 8), result);
return result;
}

public static unsafe void gij(Biz.qy* self) {
cyi(det((ef*)((nint)self + 52), 2), det((ef*)((nint)self + 52), 1));
}

public static unsafe void gik(Biz.qy* self) {
cyi(det((ef*)((nint)self + 52), 3), det((ef*)((nint)self + 52), 2));
}

public static unsafe void gin(Biz.qy* self) {
cyi(det((ef*)((nint)self + 52), 6), 1);
}

public static unsafe void gir(Biz.qy* self) {
}

public static unsafe void gis(Biz.qy* self) {
gih(self);
}

public static unsafe void gjc(Biz.qy* self, Odb.IObjProp* pIObjProp) {
}

public static unsafe void gje(Biz.qy* self) {
}

[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
public static unsafe bool gjf(Biz.qy* self) {
// Always reports false.
bool result = false;
return result;
}

public static unsafe void gjp(Biz.qy* self, Biz.IPersistCoordinator* pIPersistCoordinator, ushort* pwzPath) {
// Stores the coordinator at offset 8 and the path at offset 12, then clears the byte flags at
// offsets 49 and 140.
djz((eg*)((nint)self + 8), pIPersistCoordinator);
dcm((an*)((nint)self + 12), pwzPath);
*(sbyte*)((nint)self + 49) = 0;
*(sbyte*)((nint)self + 140) = 0;
}

public static unsafe void gjx(qw* self) {
// Releases every held step and frees the storage, then zeroes pointer, offset 4 and count, leaving
// an empty array.
gku(self);
gkt(self);
}

public static unsafe qv* gjy(qw* self, qv* rValue) {
// Appends one copy of rValue at the end position from gkw.
qv* inserted = gkv(self, gkw(self), rValue);
return inserted;
}

public static unsafe int gjz(qw* self) {
int count = *(int*)((nint)self + 8);
return count;
}

public static unsafe qv* gka(qw* self, int nIndex) {
qv* item = (qv*)(*(int*)self + nIndex * 4);
return item;
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe qv* gkb(qv* self, GOALSTEP* handle) {
*(GOALSTEP**)self = handle;
gky(self);
return self;
}

public static unsafe void gkc(qv* self) {
gkx(self);
}

public static unsafe GOALSTEP* gkd(qv* self) {
GOALSTEP* step = *(GOALSTEP**)self;
return step;
}

public static unsafe void gke(qx* self) {
dci((an*)self);
}

public static unsafe WXINTERFACEMAPENTRY* gkk(rb* self) {
WXINTERFACEMAPENTRY* entries = glb();
return entries;
}

public static unsafe int gkm(rb* self, int fLock) {
// Calls cvv when fLock is non-zero and cvw otherwise; the result is always 0.
if (fLock != 0) {
cvv();
} else {
cvw();
}
int result = 0;
return result;
}

public static unsafe void gkp(rf* self) {
gle((rg*)self);
}

public static unsafe void gkt(qw* self) {
*(int*)self = 0;
*(int*)((nint)self + 4) = 0;
*(int*)((nint)self + 8) = 0;
}

public static unsafe void gku(qw* self) {
if (*(int*)self != 0) {
gmf(*(qv**)self, *(int*)((nint)self + 8));
gmg(*(qv**)self);
*(int*)self = 0;
}
}

public static unsafe qv* gkv(qw* self, qv* it, qv* rValue) {
qv* inserted = gkv(self, it, rValue, 1);
return inserted;
}

public static unsafe qv* gkw(qw* self) {
qv* end = (qv*)(*(int*)self + *(int*)((nint)self + 8) * 4);
return end;
}

public static unsafe void gkx(qv* self) {
// Releases a share: when the decremented count reaches 0, the step is destroyed and freed. The
// handle is nulled either way, so a second call does nothing.
if (*(int*)self != 0) {
if (gnb(*(GOALSTEP**)self) == 0) {
gnc(*(GOALSTEP**)self);
}
*(int*)self = 0;
}
}

public static unsafe void gky(qv* self) {
if (*(int*)self != 0) {
gnd(*(GOALSTEP**)self);
}
}

public static unsafe void gla(qz* self) {
dci((an*)self);
}

public static unsafe rc* gld(rf* self) {
rc* obj = *(rc**)self;
return obj;
}

public static unsafe void gle(rg* self) {
gml(self);
}

public static unsafe rc.CContainedObject* glk(rc* self) {
// The contained object sits 8 bytes into the rc object; the three functions below forward its
// calls to the CWxComObjectRoot routines.
nint contained = (nint)self + 8;
return (rc.CContainedObject*)contained;
}

public static unsafe int gll(rc.CContainedObject* self, _GUID* riid, void** ppvObj) {
int hr = cwe((CWxComObjectRoot*)self, riid, ppvObj);
return hr;
}

public static unsafe uint glm(rc.CContainedObject* self) {
uint count = cwf((CWxComObjectRoot*)self);
return count;
}

public static unsafe uint gln(rc.CContainedObject* self) {
uint count = cwg((CWxComObjectRoot*)self);
return count;
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe re* glp(re* self, rd* pIFace) {
*(rd**)self = pIFace;
gmn(self);
return self;
}

public static unsafe void glq(re* self) {
gmo(self);
}

public static unsafe rd* glr(re* self) {
rd* iface = *(rd**)self;
return iface;
}

public static unsafe void gmf(qv* p, int n) {

while (true) {
int remaining = n;
n = n - 1;
if (!(remaining > 0)) {
break;
}
qv* item = p;
p = (qv*)((nint)p + 4);
gmp(item, 0);
}
}

public static unsafe void gmg(qv* p) {
dua((byte*)p);
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe qw* gmh(qw* self) {
gkt(self);
return self;
}

public static unsafe void gmi(qw* self) {
gku(self);
}

public static unsafe qv* gkv(qw* self, qv* it, qv* rValue, int nRepeat) {
// Same insert scheme as ggr, with gmr and gmq for qv slots. The index is saved before gmr and the
// tail is shifted with the old count.
int offset = (int)((nint)it - *(int*)self >> 2);
gmr(self, gjz(self) + nRepeat);
it = (qv*)(*(int*)self + offset * 4);
memmove((void*)((nint)it + nRepeat * 4), (void*)it, (uint)(int)(((nint)gkw(self) - (nint)it >> 2) * 4));
gmq(it, rValue, nRepeat);
*(int*)((nint)self + 8) = gjz(self) + nRepeat;
qv* inserted = (qv*)(*(int*)self + offset * 4);
return inserted;
}

public static unsafe void gmj(rf* self) {
gms(*(rc**)self);
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe rg* gmk(rg* self, rc** handle) {
*(int*)self = *(int*)handle;
return self;
}

public static unsafe void gml(rg* self) {
// gmu returns null, so a null rc is left untouched. Otherwise gmt is called and the field reset to
// null, which makes repeated calls harmless.
if (!(*(int*)self == (nint)gmu())) {
gmt(*(rc**)self);
*(rc**)self = gmu();
}
}

public static unsafe void gmn(re* self) {
gmv(*(rd**)self);
}

public static unsafe void* gmp(qv* self, uint flags) {
gkc(self);
if ((flags & 0x1) != 0) {
delete((void*)self);
}
return (void*)self;
}

public static unsafe rc* gmu() {
rc* invalid = null;
return invalid;
}

public static unsafe qv* gmw(int nLen) {
void* memory = juw((uint)(nLen * 4), 0);
return (qv*)memory;
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe qv* gkb(qv* self, qv* r) {
*(int*)self = *(int*)r;
gky(self);
return self;
}

public static unsafe qx* gmx(qx* self, an* x, int* y) {
gng(self, x, y);
return self;
}

public static unsafe qz* gmz(qz* self, an* x, int* y) {
gnj(self, x, y);
return self;
}

public static unsafe uint gnb(GOALSTEP* p) {
uint count = WxInterlockedAdd((uint*)((nint)p - 8 & (nint)(-8)), -1) - 1;
return count;
}

public static unsafe void gnc(GOALSTEP* p) {
gne(p, 0);
delete((void*)p);
}

public static unsafe uint gnd(GOALSTEP* p) {
uint count = WxInterlockedAdd((uint*)((nint)p - 8 & (nint)(-8)), 1) + 1;
return count;
}

public static unsafe void* gne(GOALSTEP* self, uint flags) {
gnf(self);
if ((flags & 0x1) != 0) {
delete((void*)self);
}
return (void*)self;
}

public static unsafe an* gnh(qx* self) {
return (an*)self;
}

public static unsafe int* gni(qx* self) {
nint second = (nint)self + 4;
return (int*)second;
}

public static unsafe an* gnk(qz* self) {
return (an*)self;
}

public static unsafe int* gnl(qz* self) {
nint second = (nint)self + 4;
return (int*)second;
}

public static unsafe DateTime ManageDateTime(CWxTime* dtTime) {
// The seven calls supply year, month, day, hour, minute, second and millisecond in that order.
// DateTime throws ArgumentOutOfRangeException if any value is out of range.
DateTime result = new DateTime(cxk(dtTime), cxl(dtTime), cxm(dtTime), cxn(dtTime), cxo(dtTime), goh(dtTime), goi(dtTime));
return result;
}

public static uint goj(int day) {
// Maps day n to bit n-1: day 1 gives 1, day 3 gives 4. For day 0 the shift count is -1, which C#
// masks to 31, giving 0x80000000.
int mask = 1 << (day - 1);
return (uint)mask;
}

public static unsafe void gok(rm* self) {
gov((rn*)self);
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe je* gol(je* self) {
gox(self);
return self;
}

public static unsafe void gom(je* self) {
goy(self);
}

public static unsafe int gon(je* self) {
int count = *(int*)((nint)self + 8);
return count;
}

[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
public static unsafe bool goo(je* self) {
// Empty exactly when the count at offset 8 is 0.
byte isEmpty = (byte)(*(int*)((nint)self + 8) != 0 ? 0 : 1);
return isEmpty != 0;
}

public static unsafe int* gop(je* self, int nIndex) {
int* item = (int*)(*(int*)self + nIndex * 4);
return item;
}

public static unsafe void goq(rl* self) {
}

public static unsafe int* gor(rl* self) {
return (int*)self;
}

public static unsafe int* gos(rl* self) {
nint second = (nint)self + 4;
return (int*)second;
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe rm* got(rm* self) {
goz((rn*)self);
return self;
}

public static unsafe ITask* gou(rm* self) {
ITask* task = *(ITask**)self;
return task;
}

public static unsafe void gov(rn* self) {
gpa(self);
}

public static unsafe ITask** gow(rn* self) {
// Any held task is released first, so the slot is null when its address is handed out for filling.
gpa(self);
return (ITask**)self;
}

public static unsafe void gox(je* self) {
*(int*)self = 0;
*(int*)((nint)self + 4) = 0;
*(int*)((nint)self + 8) = 0;
}

public static unsafe void goy(je* self) {
if (*(int*)self != 0) {
gpb(*(int**)self, *(int*)((nint)self + 8));
gpc(*(int**)self);
*(int*)self = 0;
}
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe rn* goz(rn* self) {
*(ITask**)self = gpe();
return self;
}

public static unsafe void gpa(rn* self) {
// Same release-and-null scheme as gml: gpd is called only for a non-null task.
if (!(*(int*)self == (nint)gpe())) {
gpd(*(ITask**)self);
*(ITask**)self = gpe();
}
}

public static unsafe void gpb(int* p, int n) {

while (true) {
int remaining = n;
n = n - 1;
if (!(remaining > 0)) {
break;
}
p = (int*)((nint)p + 4);
}
}

public static unsafe void gpc(int* p) {
dua((byte*)p);
}

public static unsafe ITask* gpe() {
ITask* invalid = null;
return invalid;
}

public static unsafe rl* gpf(rl* self, int* x, int* y) {
gpg(self, x, y);
return self;
}

[System.Runtime.CompilerServices.SpecialName]
public static unsafe rl* gpg(rl* self, int* x, int* y) {
*(int*)self = *(int*)x;
*(int*)((nint)self + 4) = *(int*)y;
return self;
}

public static unsafe void gph(rs* self) {
// Treats the rs object as an ru and tears it down through gpo.
gpo((ru*)self);
}

}
