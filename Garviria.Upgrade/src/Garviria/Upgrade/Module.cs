/*
 * Small unsafe helpers that work on raw 32-bit memory layouts, storing every pointer as an int at
 * a fixed byte offset. A page map is built from three parts. The first is a circular doubly linked
 * node list at map+24, whose header doubles as the end sentinel and holds the first-element link
 * at +4. The second is a bucket list of the same shape at map+44. The third is a bucket-pointer
 * vector at map+56 with its data at +0 and its count at +8, and the entry count sits at map+68.
 * Removing a node can cascade into unlinking and deleting its bucket. Other helpers wrap
 * reference-counted handles, which store the raw pointer and then AddRef, or release the old one
 * first when reassigned. The rest are variant setters, GDI+ image calls, and accessors that reach
 * into a binder object by fixed offsets.
 */
using System;

namespace Garviria.Upgrade {
	internal partial class Module {
		/// <summary>
		/// Standard VARIANT type code for a 4-byte unsigned integer; SetVariantUInt tags its value
		/// with it.
		/// </summary>
		const ushort VT_UI4 = 19;

		/// <summary>
		/// The traits argument is not consulted; the key is the value reinterpreted as a string, so
		/// the string must sit at offset 0 of the value.
		/// </summary>
		public static unsafe WxString* GetKey(PageMapTraits* traits, WxStringValue* value) {
			WxString* key = AsString(value);
			return key;
		}

		/// <summary>
		/// The casts only reinterpret the pointer, so this relies on the list node base sitting at
		/// offset 0 of a page-map node.
		/// </summary>
		public static unsafe PageMap.CNode* InsertNode(NodeList* list, PageMap.CNode* position, PageMap.CNode* node) {
			NodeList.CNodeBase* inserted = NodeListInsertAt(list, (NodeList.CNodeBase*)position, (NodeList.CNodeBase*)node);
			return (PageMap.CNode*)inserted;
		}

		public static unsafe PageMap.CNode* BeginNode(NodeList* list) {
			NodeList.CNodeBase* first = NodeListBegin(list);
			return (PageMap.CNode*)first;
		}

		public static unsafe PageMap.CNode* EndNode(NodeList* list) {
			NodeList.CNodeBase* end = NodeListEnd(list);
			return (PageMap.CNode*)end;
		}

		/// <summary>
		/// The next link is the 32-bit word at byte 4 of a node. NodeListBegin reads the same
		/// offset from the list header, so the header behaves like a node whose next is the first
		/// element.
		/// </summary>
		public static unsafe PageMap.CNode* NextNode(NodeList.CNodeBase* node) {
			return (PageMap.CNode*)*(int*)((byte*)node + 4);
		}

		public static unsafe PageMap.CBucket* InsertBucket(BucketList* list, PageMap.CBucket* position, PageMap.CBucket* bucket) {
			BucketList.CNodeBase* inserted = BucketListInsertAt(list, (BucketList.CNodeBase*)position, (BucketList.CNodeBase*)bucket);
			return (PageMap.CBucket*)inserted;
		}

		/// <summary>
		/// Same layout as NextNode: the next link is the word at byte 4 of the bucket.
		/// </summary>
		public static unsafe PageMap.CBucket* NextBucket(BucketList.CNodeBase* bucket) {
			return (PageMap.CBucket*)*(int*)((byte*)bucket + 4);
		}

		/// <summary>
		/// The element count lives at byte 8; byte 0 holds the data pointer.
		/// </summary>
		public static unsafe int BucketVectorCount(BucketVector* vector) {
			int count = *(int*)((byte*)vector + 8);
			return count;
		}

		/// <summary>
		/// Element address is data + index*4 with no bounds check; e.g. data 0x1000 and index 3
		/// give 0x100C.
		/// </summary>
		public static unsafe PageMap.CBucket** BucketVectorAt(BucketVector* vector, int nIndex) {
			return (PageMap.CBucket**)(*(int*)vector + nIndex * 4);
		}

		/// <summary>
		/// Copies only the first 4-byte word, which is the iterator's whole state here, and returns
		/// the destination.
		/// </summary>
		public static unsafe PageMap.ConstIterator* CopyIterator(PageMap.ConstIterator* iterator, PageMap.ConstIterator* rIter) {
			*(int*)iterator = *(int*)rIter;
			return iterator;
		}

		public static unsafe IPaperTypeFactory* NullPaperTypeFactory() {
			return null;
		}

		public static unsafe Odb.IObjFolder* NullObjFolder() {
			return null;
		}

		public static unsafe PluginService* NullPluginService() {
			return null;
		}

		/// <summary>
		/// Reserves 8 bytes per pair and constructs nothing; e.g. nLen 5 asks for 40 bytes.
		/// </summary>
		public static unsafe StringFlagPair* AllocateFlagPairs(int nLen) {
			void* memory = AllocateMemory((uint)(nLen * 8), 0);
			return (StringFlagPair*)memory;
		}

		/// <summary>
		/// Steps 16 bytes per variant and advances p before destroying the current one. Flags 0
		/// means each variant's storage is not freed here. An n of zero or less does nothing.
		/// </summary>
		public static unsafe void DestroyVariants(CWxVariant* p, int n) {
			while (n-- > 0) {
				CWxVariant* current = p;
				p = (CWxVariant*)((byte*)p + 16);
				DestroyVariant(current, 0u);
			}
		}

		public static unsafe void FreeVariants(CWxVariant* p) {
			FreeArray((byte*)p);
		}

		public static unsafe Biz.IPersistCoordinator* NullPersistCoordinator() {
			return null;
		}

		/// <summary>
		/// ClearPageMap runs first; it deletes every node and drops each bucket that empties.
		/// Afterwards the front of the node list at +24 is popped, the bucket vector at +56 is
		/// freed and zeroed, and the front of the bucket list at +44 is popped.
		/// </summary>
		public static unsafe void DestroyPageMap(PageMap* map) {
			ClearPageMap(map);
			NodeListPopFront((NodeList*)((byte*)map + 24));
			BucketVectorReset((BucketVector*)((byte*)map + 56));
			BucketListPopFront((BucketList*)((byte*)map + 44));
		}

		public static unsafe WxString* AsString(WxStringValue* value) {
			return (WxString*)value;
		}

		/// <summary>
		/// NodeBaseInit returns its argument untouched, so this leaves the node memory as it was.
		/// </summary>
		public static unsafe PageMap.CNodeBase* InitNodeBase(PageMap.CNodeBase* node) {
			NodeBaseInit((NodeList.CNodeBase*)node);
			return node;
		}

		public static unsafe void DestroyNodeBase(PageMap.CNodeBase* node) {
			NodeBaseDestroy((NodeList.CNodeBase*)node);
		}

		/// <summary>
		/// The first element is read from the header's word at +4; on an empty list that word
		/// points back at the header.
		/// </summary>
		public static unsafe NodeList.CNodeBase* NodeListBegin(NodeList* list) {
			return (NodeList.CNodeBase*)*(int*)((byte*)list + 4);
		}

		/// <summary>
		/// The header itself is the end sentinel, so iteration stops when a next link returns the
		/// list address.
		/// </summary>
		public static unsafe NodeList.CNodeBase* NodeListEnd(NodeList* list) {
			return (NodeList.CNodeBase*)list;
		}

		public static unsafe PageMap.CNode* FrontNode(NodeList* list) {
			NodeList.CNodeBase* front = NodeListFront(list);
			return (PageMap.CNode*)front;
		}

		public static unsafe PageMap.CBucket* FrontBucket(BucketList* list) {
			BucketList.CNodeBase* front = BucketListFront(list);
			return (PageMap.CBucket*)front;
		}

		/// <summary>
		/// Dereferences the header's word at offset 0, the backward link; BucketListInit points it
		/// at the header, so an empty list yields the header itself.
		/// </summary>
		public static unsafe PageMap.CBucket* LastBucket(BucketList* list) {
			return (PageMap.CBucket*)*(int*)BucketListEnd(list);
		}

		public static unsafe BucketVector* InitBucketVector(BucketVector* vector) {
			BucketVectorInit(vector);
			return vector;
		}

		public static unsafe void DestroyBucketVector(BucketVector* vector) {
			BucketVectorFree(vector);
		}

		public static unsafe PageMap.CBucket** BucketVectorItem(BucketVector* vector, int nIndex) {
			return (PageMap.CBucket**)(*(int*)vector + nIndex * 4);
		}

		/// <summary>
		/// Bit 1 of flags also frees the memory after destruction; other bits are ignored. The
		/// returned pointer is the same address even when it was freed.
		/// </summary>
		public static unsafe void* DestroyVariant(CWxVariant* variant, uint flags) {
			VariantDestruct(variant);
			if ((flags & 1u) != 0u) {
				FreeObject((void*)variant);
			}
			return (void*)variant;
		}

		/// <summary>
		/// Reserves 16 bytes per variant, matching the stride DestroyVariants walks; e.g. 4
		/// variants take 64 bytes.
		/// </summary>
		public static unsafe CWxVariant* AllocateVariants(int nLen) {
			void* memory = AllocateMemory((uint)(nLen * 16), 0);
			return (CWxVariant*)memory;
		}

		/// <summary>
		/// Each pass restarts from the first node rather than walking next links. PageMapRemove may
		/// delete the node's bucket, and DeleteNode frees the node, so no saved link stays valid.
		/// The loop ends when begin equals end.
		/// </summary>
		public static unsafe void ClearPageMap(PageMap* map) {
			while (true) {
				PageMap.CNode* node = PageMapBegin(map);
				if (node == PageMapEnd(map)) {
					break;
				}
				DeleteNode(PageMapRemove(map, node));
			}
		}

		public static unsafe NodeList.CNodeBase* NodeListFront(NodeList* list) {
			return (NodeList.CNodeBase*)*(int*)((byte*)list + 4);
		}

		/// <summary>
		/// Inserting before the current begin makes pNode the new first element.
		/// </summary>
		public static unsafe PageMap.CNode* NodeListPushFront(NodeList* list, PageMap.CNode* pNode) {
			NodeList.CNodeBase* inserted = NodeListInsertAt(list, NodeListBegin(list), (NodeList.CNodeBase*)pNode);
			return (PageMap.CNode*)inserted;
		}

		/// <summary>
		/// On an empty list the begin position is the header itself, so callers should only pop
		/// when an element exists.
		/// </summary>
		public static unsafe PageMap.CNode* NodeListPopFront(NodeList* list) {
			NodeList.CNodeBase* removed = NodeListErase(list, NodeListBegin(list));
			return (PageMap.CNode*)removed;
		}

		public static unsafe NodeList.CNodeBase* NodeBaseInit(NodeList.CNodeBase* node) {
			return node;
		}

		public static unsafe void NodeBaseDestroy(NodeList.CNodeBase* node) {
		}

		/// <summary>
		/// An empty circular list: both link words point back at the header and the count at +8 is
		/// 0.
		/// </summary>
		public static unsafe void BucketListInit(BucketList* list) {
			*(int*)((byte*)list + 4) = (int)list;
			*(int*)list = (int)list;
			*(int*)((byte*)list + 8) = 0;
		}

		public static unsafe void BucketListDestroy(BucketList* list) {
		}

		public static unsafe BucketList.CNodeBase* BucketListFront(BucketList* list) {
			return (BucketList.CNodeBase*)*(int*)((byte*)list + 4);
		}

		public static unsafe BucketList.CNodeBase* BucketListEnd(BucketList* list) {
			return (BucketList.CNodeBase*)list;
		}

		/// <summary>
		/// Inserts before the current first bucket, making pBucket the new front.
		/// </summary>
		public static unsafe PageMap.CBucket* BucketListPushFront(BucketList* list, PageMap.CBucket* pNode) {
			BucketList.CNodeBase* inserted = BucketListInsertAt(list, BucketListFirst(list), (BucketList.CNodeBase*)pNode);
			return (PageMap.CBucket*)inserted;
		}

		public static unsafe PageMap.CBucket* BucketListPopFront(BucketList* list) {
			BucketList.CNodeBase* removed = BucketListErase(list, BucketListFirst(list));
			return (PageMap.CBucket*)removed;
		}

		public static unsafe BucketList.CNodeBase* BucketBaseInit(BucketList.CNodeBase* bucket) {
			return bucket;
		}

		public static unsafe void BucketBaseDestroy(BucketList.CNodeBase* bucket) {
		}

		/// <summary>
		/// Zeroes the data pointer, the word at +4 and the count, which is the empty state
		/// BucketVectorFree tests for.
		/// </summary>
		public static unsafe void BucketVectorInit(BucketVector* vector) {
			*(int*)vector = 0;
			*(int*)((byte*)vector + 4) = 0;
			*(int*)((byte*)vector + 8) = 0;
		}

		/// <summary>
		/// Acts only when a data pointer exists. The count is left as is; BucketVectorReset follows
		/// with BucketVectorInit to zero it.
		/// </summary>
		public static unsafe void BucketVectorFree(BucketVector* vector) {
			if (*(int*)vector != 0) {
				DestroyBuckets((PageMap.CBucket**)*(int*)vector, *(int*)((byte*)vector + 8));
				FreeBuckets((PageMap.CBucket**)*(int*)vector);
				*(int*)vector = 0;
			}
		}

		/// <summary>
		/// Discards the old contents, then inserts nLength copies of the single pointer *rValue.
		/// E.g. nLength 3 with *rValue = B yields [B, B, B] and count 3.
		/// </summary>
		public static unsafe BucketVector* AssignBucketVector(BucketVector* vector, int nLength, PageMap.CBucket** rValue) {
			BucketVectorReset(vector);
			BucketVectorInsert(vector, BucketVectorEnd(vector), rValue, nLength);
			return vector;
		}

		/// <summary>
		/// Free before Init so the old buffer is released before the pointer that refers to it is
		/// zeroed.
		/// </summary>
		public static unsafe void BucketVectorReset(BucketVector* vector) {
			BucketVectorFree(vector);
			BucketVectorInit(vector);
		}

		public static unsafe void DeleteNode(PageMap.CNode* pNode) {
			DisposeNode(pNode);
		}

		/// <summary>
		/// The owning bucket is read from node+8, and the node is unlinked from the bucket's own
		/// node list at bucket+8. If that list becomes empty, the vector slot named by the index at
		/// bucket+24 is zeroed, the bucket is unlinked from map+44 and deleted. That index is read
		/// before DeleteBucket frees the bucket. The node itself is returned undeleted for the
		/// caller to dispose.
		/// </summary>
		public static unsafe PageMap.CNode* PageMapRemove(PageMap* map, PageMap.CNode* pNode) {
			PageMap.CBucket* bucket = (PageMap.CBucket*)*(int*)((byte*)pNode + 8);
			NodeListRemove((NodeList*)((byte*)bucket + 8), pNode);
			if (NodeListIsEmpty((NodeList*)((byte*)bucket + 8))) {
				*(int*)BucketVectorAt((BucketVector*)((byte*)map + 56), *(int*)((byte*)bucket + 24)) = 0;
				BucketListRemove((BucketList*)((byte*)map + 44), bucket);
				DeleteBucket(bucket);
			}
			*(int*)((byte*)map + 68) = *(int*)((byte*)map + 68) - 1;
			return pNode;
		}

		/// <summary>
		/// Same empty-circle layout as BucketListInit: both links point to the header and the count
		/// is 0.
		/// </summary>
		public static unsafe void NodeListInit(NodeList* list) {
			*(int*)((byte*)list + 4) = (int)list;
			*(int*)list = (int)list;
			*(int*)((byte*)list + 8) = 0;
		}

		public static unsafe void NodeListDestroy(NodeList* list) {
		}

		public static unsafe BucketList.CNodeBase* BucketListFirst(BucketList* list) {
			return (BucketList.CNodeBase*)*(int*)((byte*)list + 4);
		}

		public static unsafe void DestroyBuckets(PageMap.CBucket** p, int n) {
			while (n-- > 0) {
				p = (PageMap.CBucket**)((byte*)p + 4);
			}
		}

		public static unsafe void FreeBuckets(PageMap.CBucket** p) {
			FreeArray((byte*)p);
		}

		/// <summary>
		/// The insert position is first turned into an index, because BucketVectorReserve may move
		/// the buffer; the pointer is rebuilt from the new data address. The tail is then shifted
		/// up by nRepeat slots before filling. E.g. count 5, insert at index 2, nRepeat 3: elements
		/// 2..4 move to 5..7 (12 bytes), slots 2..4 are filled, and count becomes 8. The returned
		/// pointer addresses the first inserted slot.
		/// </summary>
		public static unsafe PageMap.CBucket** BucketVectorInsert(BucketVector* vector, PageMap.CBucket** it, PageMap.CBucket** rValue, int nRepeat) {
			int offset = (int)((nint)it - *(int*)vector >> 2);
			BucketVectorReserve(vector, BucketVectorCount(vector) + nRepeat);
			it = (PageMap.CBucket**)(*(int*)vector + offset * 4);
			// BucketVectorEnd is read before the count is raised, so the moved length covers
			// exactly the old tail.
			memmove((void*)((byte*)it + nRepeat * 4), (void*)it, (uint)(int)(((nint)BucketVectorEnd(vector) - (nint)it >> 2) * 4));
			FillBuckets(it, rValue, nRepeat);
			*(int*)((byte*)vector + 8) = BucketVectorCount(vector) + nRepeat;
			return (PageMap.CBucket**)(*(int*)vector + offset * 4);
		}

		/// <summary>
		/// One past the last element: data + count*4.
		/// </summary>
		public static unsafe PageMap.CBucket** BucketVectorEnd(BucketVector* vector) {
			return (PageMap.CBucket**)(*(int*)vector + *(int*)((byte*)vector + 8) * 4);
		}

		public static unsafe void DeleteBucket(PageMap.CBucket* pBucket) {
			DisposeBucket(pBucket);
		}

		public static unsafe PageMap.CNode* NodeListRemove(NodeList* list, PageMap.CNode* pNode) {
			NodeList.CNodeBase* removed = NodeListErase(list, (NodeList.CNodeBase*)pNode);
			return (PageMap.CNode*)removed;
		}

		/// <summary>
		/// Empty exactly when the first link points back at the header.
		/// </summary>
		public static unsafe bool NodeListIsEmpty(NodeList* list) {
			return NodeListFront(list) == NodeListSentinel(list);
		}

		public static unsafe PageMap.CBucket* BucketListRemove(BucketList* list, PageMap.CBucket* pNode) {
			BucketList.CNodeBase* removed = BucketListErase(list, (BucketList.CNodeBase*)pNode);
			return (PageMap.CBucket*)removed;
		}

		/// <summary>
		/// PlacementNew hands back the slot unchanged, so each slot receives the same pointer value
		/// copied from *r. The start of the filled range is returned.
		/// </summary>
		public static unsafe PageMap.CBucket** FillBuckets(PageMap.CBucket** pDst, PageMap.CBucket** r, int n) {
			PageMap.CBucket** first = pDst;
			while (n-- > 0) {
				PageMap.CBucket** slot = (PageMap.CBucket**)PlacementNew(4u, (void*)pDst);
				pDst = (PageMap.CBucket**)((byte*)pDst + 4);
				if (slot != null) {
					*(int*)slot = *(int*)r;
				}
			}
			return first;
		}

		public static unsafe NodeList.CNodeBase* NodeListSentinel(NodeList* list) {
			return (NodeList.CNodeBase*)list;
		}

		/// <summary>
		/// One 4-byte pointer per bucket slot, matching the 4-byte stride used by the vector
		/// helpers.
		/// </summary>
		public static unsafe PageMap.CBucket** AllocateBuckets(int nLen) {
			void* memory = AllocateMemory((uint)(nLen * 4), 0);
			return (PageMap.CBucket**)memory;
		}

		public static unsafe StringFlagPair* ConstructFlagPair(StringFlagPair* pair, WxString* x, bool* y) {
			InitFlagPair(pair, x, y);
			return pair;
		}

		public static unsafe CWxVariant* AssignObject(CWxVariant* variant, ObjectPtr* punkVal) {
			CWxVariant* result = VariantSetObject(variant, punkVal);
			return result;
		}

		public static unsafe StringIntPair* ConstructIntPair(StringIntPair* pair, WxString* x, int* y) {
			InitIntPair(pair, x, y);
			return pair;
		}

		public static unsafe bool StringEquals(WxString* s1, WxString* s2) {
			return CompareStrings(s1, s2) == 0;
		}

		public static unsafe CWxVariant* AssignObjectList(CWxVariant* variant, ObjectListPtr* punkVal) {
			CWxVariant* result = VariantSetObjectList(variant, punkVal);
			return result;
		}

		public static unsafe StringIdPair* ConstructIdPair(StringIdPair* pair, WxString* x, int* y) {
			InitIdPair(pair, x, y);
			return pair;
		}

		/// <summary>
		/// The shared count word is found by stepping back 8 bytes and rounding down to an 8-byte
		/// boundary. E.g. p = 0x1010 and p = 0x1014 both give 0x1008.
		/// </summary>
		public static unsafe uint AddRefSharedData(SharedStringData* p) {
			uint count = WxInterlockedAdd((uint*)((nint)p - 8 & -8), 1) + 1u;
			return count;
		}

		public static unsafe StringCodePair* ConstructCodePair(StringCodePair* pair, WxString* x, int* y) {
			InitCodePair(pair, x, y);
			return pair;
		}

		/// <summary>
		/// An address with bit 2 set is taken to carry a 4-byte element count just before it, so
		/// the block released starts 4 bytes earlier. E.g. p = 0x1004 releases 0x1000, while p =
		/// 0x1008 is released as is.
		/// </summary>
		public static unsafe void FreeArray(byte* p) {
			if (((nint)p & 4) != 0) {
				uint count = (uint)(*(int*)(p - 4));
				while (count-- != 0u) {
				}
				p = p - 4;
			}
			ReleaseMemory((void*)p, 0);
		}

		/// <summary>
		/// Destructs with flags 0 so DestructNode does not free, then frees once here.
		/// </summary>
		public static unsafe void DisposeNode(PageMap.CNode* p) {
			DestructNode(p, 0u);
			FreeObject((void*)p, 0);
		}

		/// <summary>
		/// Same two-step disposal as DisposeNode: destruct without freeing, then free once.
		/// </summary>
		public static unsafe void DisposeBucket(PageMap.CBucket* p) {
			DestructBucket(p, 0u);
			FreeObject((void*)p, 0);
		}

		public static unsafe void* DestructNode(PageMap.CNode* node, uint flags) {
			NodeDestruct(node);
			if ((flags & 1u) != 0u) {
				FreeObject((void*)node);
			}
			return (void*)node;
		}

		public static unsafe void* DestructBucket(PageMap.CBucket* bucket, uint flags) {
			BucketDestruct(bucket);
			if ((flags & 1u) != 0u) {
				FreeObject((void*)bucket);
			}
			return (void*)bucket;
		}

		/// <summary>
		/// Each pair holds the string at offset 0 and the int at offset 4; the Id and Code pairs
		/// use the same layout.
		/// </summary>
		public static unsafe WxString* IntPairKey(StringIntPair* pair) {
			return (WxString*)pair;
		}

		public static unsafe int* IntPairValue(StringIntPair* pair) {
			return (int*)((byte*)pair + 4);
		}

		public static unsafe WxString* IdPairKey(StringIdPair* pair) {
			return (WxString*)pair;
		}

		public static unsafe int* IdPairValue(StringIdPair* pair) {
			return (int*)((byte*)pair + 4);
		}

		public static unsafe WxString* CodePairKey(StringCodePair* pair) {
			return (WxString*)pair;
		}

		public static unsafe int* CodePairValue(StringCodePair* pair) {
			return (int*)((byte*)pair + 4);
		}

		/// <summary>
		/// Clearing first drops whatever the variant held before the new interface pointer is
		/// stored.
		/// </summary>
		public static unsafe CWxVariant* VariantSetObject(CWxVariant* variant, ObjectPtr* punkVal) {
			VariantClear((tagVARIANT*)variant);
			VariantAssign((tagVARIANT*)variant, (IUnknown*)ObjectPtrGet(punkVal));
			return variant;
		}

		public static unsafe CWxVariant* VariantSetObjectList(CWxVariant* variant, ObjectListPtr* punkVal) {
			VariantClear((tagVARIANT*)variant);
			VariantAssign((tagVARIANT*)variant, (IUnknown*)ObjectListPtrGet(punkVal));
			return variant;
		}

		public static unsafe void PlacementDelete(void* memory, void* place) {
		}

		/// <summary>
		/// Placement form: returns place unchanged and ignores size.
		/// </summary>
		public static unsafe void* PlacementNew(uint size, void* place) {
			return place;
		}

		/// <summary>
		/// Inverts GuidEquals, returning 1 when the two GUIDs differ in any of their 16 bytes.
		/// </summary>
		public static unsafe int GuidNotEqual(_GUID* guidOne, _GUID* guidOther) {
			return GuidEquals(guidOne, guidOther) == 0 ? 1 : 0;
		}

		public static unsafe int IsEqualGUID(_GUID* rguid1, _GUID* rguid2) {
			return memcmp((void*)rguid1, (void*)rguid2, 16u) == 0 ? 1 : 0;
		}

		public static unsafe int GuidEquals(_GUID* guidOne, _GUID* guidOther) {
			int equal = IsEqualGUID(guidOne, guidOther);
			return equal;
		}

		/// <summary>
		/// Writes the full 64-bit value over the first 8 bytes of the wrapper.
		/// </summary>
		public static unsafe CWxLargeInteger* SetLargeInteger(CWxLargeInteger* value, long ll) {
			*(long*)value = ll;
			return value;
		}

		public static unsafe CWxULargeInteger* InitULargeInteger(CWxULargeInteger* value) {
			*(long*)value = 0L;
			return value;
		}

		public static unsafe ulong ULargeIntegerValue(CWxULargeInteger* value) {
			return (ulong)*(long*)value;
		}

		public static unsafe _ULARGE_INTEGER* AsULargeInteger(CWxULargeInteger* value) {
			return (_ULARGE_INTEGER*)value;
		}

		/// <summary>
		/// count is in 16-bit characters, so the byte length is doubled; e.g. 10 chars move 20
		/// bytes. memmove tolerates overlapping ranges.
		/// </summary>
		public static unsafe ushort* wmemmove(ushort* destination, ushort* source, uint count) {
			void* result = memmove((void*)destination, (void*)source, count * 2u);
			return (ushort*)result;
		}

		public static unsafe ushort* CopyChars(ushort* pDst, ushort* pSrc, int n) {
			ushort* result = wmemmove(pDst, pSrc, (uint)n);
			return result;
		}

		public static unsafe ushort* FindChar(ushort* p, ushort* c) {
			ushort* found = wcschr(p, *c);
			return found;
		}

		/// <summary>
		/// Initialize-then-assign is meant for fresh memory, whereas SetVariantValue clears an
		/// existing value first.
		/// </summary>
		public static unsafe CWxVariant* ConstructVariant(CWxVariant* variant, uint ulVal, ushort vt) {
			VariantInitialize((tagVARIANT*)variant);
			VariantAssign((tagVARIANT*)variant, ulVal, vt);
			return variant;
		}

		public static unsafe CWxVariant* ConstructVariant(CWxVariant* variant, int nVal, ushort vt) {
			VariantInitialize((tagVARIANT*)variant);
			VariantAssign((tagVARIANT*)variant, nVal, vt);
			return variant;
		}

		/// <summary>
		/// Clears the current content before assigning, so this is for a variant that is already
		/// constructed.
		/// </summary>
		public static unsafe CWxVariant* SetVariantValue(CWxVariant* variant, uint ulVal, ushort vt) {
			VariantClear((tagVARIANT*)variant);
			VariantAssign((tagVARIANT*)variant, ulVal, vt);
			return variant;
		}

		public static unsafe CWxVariant* SetVariantUInt(CWxVariant* variant, uint ulVal) {
			CWxVariant* result = SetVariantValue(variant, ulVal, VT_UI4);
			return result;
		}

		/// <summary>
		/// The cast to the Stm stream pointer type selects the other CreateFileStream overload
		/// rather than recursing into this one.
		/// </summary>
		public static unsafe int CreateFileStream(IStream** ppStream, ushort* lpFileName, uint dwDesiredAccess, uint dwShareMode, _SECURITY_ATTRIBUTES* lpSecurityAttributes, uint dwCreationDisposition, uint dwFlagsAndAttributes, void* hTemplateFile) {
			int hr = CreateFileStream((Stm.IStreamOnFile**)ppStream, lpFileName, dwDesiredAccess, dwShareMode, lpSecurityAttributes, dwCreationDisposition, dwFlagsAndAttributes, hTemplateFile);
			return hr;
		}

		public static unsafe int CreateMemoryStream(IStream** ppStream, uint ulMaxMemoryBytes) {
			int hr = CreateMemoryStream((Stm.IWxStream**)ppStream, ulMaxMemoryBytes);
			return hr;
		}

		public static unsafe int CreateSubStream(IStream** ppSubStream, IStream* pStream, ulong ullStartOffset, ulong ullBytes) {
			int hr = CreateSubStream((Stm.IWxStream**)ppSubStream, (Stm.IWxStream*)pStream, ullStartOffset, ullBytes);
			return hr;
		}

		public static unsafe ulong GetStreamSize(IStream* pStream) {
			ulong size = QueryStreamSize(pStream, 0ul);
			return size;
		}

		public static unsafe void ReleaseStreamPtr(StreamPtr* stream) {
			StreamPtrBaseRelease((StreamPtrBase*)stream);
		}

		/// <summary>
		/// Casting to ushort before shifting fills with zeros. E.g. -32768 (0x8000) &gt;&gt; 4
		/// gives 0x0800 = 2048, where a signed shift would give -2048.
		/// </summary>
		public static short ShiftRightUnsigned(short n, int nShift) {
			return (short)((ushort)n >> nShift);
		}

		/// <summary>
		/// Returns the buffer position just past the decoded value, so calls can be chained to read
		/// consecutive fields.
		/// </summary>
		public static unsafe byte* ReadValue(short* pnValue, byte* pabyBuffer) {
			byte* next = DecodeInt16(pnValue, pabyBuffer);
			return next;
		}

		public static unsafe byte* ReadValue(uint* punValue, byte* pabyBuffer) {
			byte* next = DecodeUInt32(punValue, pabyBuffer);
			return next;
		}

		public static unsafe byte* ReadValueAlt(uint* punValue, byte* pabyBuffer) {
			byte* next = DecodeUInt32Alt(punValue, pabyBuffer);
			return next;
		}

		public static unsafe void GdiplusDelete(void* in_pVoid) {
			GdipFree(in_pVoid);
		}

		public static unsafe void* GdiplusNew(uint in_size) {
			void* memory = GdipAlloc(in_size);
			return memory;
		}

		public static unsafe void GdiplusDeleteArray(void* in_pVoid) {
			GdipFree(in_pVoid);
		}

		/// <summary>
		/// Only a nonzero status is recorded at image+8, so a success does not erase an earlier
		/// error. The status is returned unchanged.
		/// </summary>
		public static unsafe int ImageSetStatus(Gdiplus.Image* image, int status) {
			if (status != 0) {
				*(int*)((byte*)image + 8) = status;
			}
			return status;
		}

		public static unsafe int ImageSave(Gdiplus.Image* image, IStream* stream, _GUID* clsidEncoder, Gdiplus.EncoderParameters* encoderParams) {
			// The native GDI+ image handle is the word at image+4, the slot ImageSetNativeImage
			// writes.
			int status = ImageSetStatus(image, GdipSaveImageToStream((Gdiplus.GpImage*)*(int*)((byte*)image + 4), stream, clsidEncoder, encoderParams));
			return status;
		}

		public static unsafe void ImageSetNativeImage(Gdiplus.Image* image, Gdiplus.GpImage* nativeImage) {
			*(int*)((byte*)image + 4) = (int)nativeImage;
		}

		public static unsafe void DestroyBitmap(Gdiplus.Bitmap* bitmap) {
			DestroyImage((Gdiplus.Image*)bitmap);
		}

		public static unsafe int GetImageEncodersSize(uint* numEncoders, uint* size) {
			int status = GdipGetImageEncodersSize(numEncoders, size);
			return status;
		}

		public static unsafe int GetImageEncoders(uint numEncoders, uint size, Gdiplus.ImageCodecInfo* encoders) {
			int status = GdipGetImageEncoders(numEncoders, size, encoders);
			return status;
		}

		public static unsafe NATIVE_FILE_INFO* InitNativeFileInfo(NATIVE_FILE_INFO* info) {
			ConstructString((WxString*)info);
			return info;
		}

		public static unsafe WXINTERFACEMAPENTRY* GetInterfaceMap(CBinder* binder) {
			WXINTERFACEMAPENTRY* map = BinderInterfaceMap();
			return map;
		}

		public static unsafe void ResetBinderProperties(CBinder* binder) {
			// Sets properties 9 and 11 of the property array at binder+52 to an unsigned 0.
			SetVariantUInt(GetProperty((PropertyArray*)((byte*)binder - 8 + 60), 9), 0);
			SetVariantUInt(GetProperty((PropertyArray*)((byte*)binder - 8 + 60), 11), 0u);
		}

		public static unsafe void DestroyItemHandle(ItemHandle* handle) {
			ItemHandleRelease((ItemHandleBase*)handle);
		}

		public static unsafe CWxTime* GetCreationTime(CBinder* binder, CWxTime* time) {
			// The object base is reached at binder-144 (-152+8); the other time and object
			// accessors below use the same offset.
			ObjectGetCreationTime((Biz.ObjectBase*)((byte*)binder - 152 + 8), time);
			return time;
		}

		public static unsafe CWxTime* GetModificationTime(CBinder* binder, CWxTime* time) {
			ObjectGetModificationTime((Biz.ObjectBase*)((byte*)binder - 152 + 8), time);
			return time;
		}

		public static unsafe CWxTime* GetLastAccessTime(CBinder* binder, CWxTime* time) {
			ObjectGetLastAccessTime((Biz.ObjectBase*)((byte*)binder - 152 + 8), time);
			return time;
		}

		public static unsafe ObjectPtr* GetObjectPtr(CBinder* binder, ObjectPtr* result) {
			ObjectGetObjectPtr((Biz.ObjectBase*)((byte*)binder - 152 + 8), result);
			return result;
		}

		public static unsafe ObjectListPtr* GetObjectListPtr(CBinder* binder, ObjectListPtr* result) {
			ObjectGetObjectListPtr((Biz.ObjectBase*)((byte*)binder - 152 + 8), result);
			return result;
		}

		public static unsafe ObjectSetPtr* GetObjectSetPtr(CBinder* binder, ObjectSetPtr* result) {
			ObjectGetObjectSetPtr((Biz.ObjectBase*)((byte*)binder - 152 + 8), result);
			return result;
		}

		/// <summary>
		/// Clears flag bit 16 on the object base at binder+8 and zeroes the int at binder+228.
		/// </summary>
		public static unsafe void ClearBinderFlag(CBinder* binder) {
			ObjectClearFlags((Biz.ObjectBase*)((byte*)binder + 8), 16);
			*(int*)((byte*)binder + 228) = 0;
		}

		public static unsafe int GetBinderFlags(CBinder* binder) {
			// Reads property 13 of the property array at binder-92 and converts it to int.
			int value = VariantToInt(GetProperty((PropertyArray*)((byte*)binder - 152 + 60), 13));
			return value;
		}

		public static unsafe void DestroyItemListHandle(ItemListHandle* handle) {
			ItemListHandleRelease((ItemListHandleBase*)handle);
		}

		public static unsafe int GetFontCount(CBinder* binder) {
			// The font list is at binder+52 (-152+204); GetFontName, GetFontStyle and GetFontData
			// index the same list.
			int count = FontListCount((FontList*)((byte*)binder - 152 + 204));
			return count;
		}

		public static unsafe WxString* GetFontName(CBinder* binder, WxString* name, int nIndex) {
			ConstructString(name, (ushort*)FontItemData(FontListItem((FontList*)((byte*)binder - 152 + 204), nIndex)), -1);
			return name;
		}

		public static unsafe int GetFontStyle(CBinder* binder, int nIndex) {
			// Within a font item's data the style is the int at +64, and a FontDataPtr sits at
			// +72.
			int style = *(int*)((byte*)FontItemData(FontListItem((FontList*)((byte*)binder - 152 + 204), nIndex)) + 64);
			return style;
		}

		public static unsafe FontDataPtr* GetFontData(CBinder* binder, FontDataPtr* data, int nIndex) {
			// Copy-constructs from the item's pointer with an AddRef, so the caller gets its own
			// reference.
			InitFontDataPtr(data, (FontDataPtr*)((byte*)FontItemData(FontListItem((FontList*)((byte*)binder - 152 + 204), nIndex)) + 72));
			return data;
		}

		public static unsafe void ReleaseFontItem(CBinder* binder, FONT_ITEM* pItem) {
			DestroyFontItem(pItem);
		}

		public static unsafe FONT_ITEM* InitFontItem(FONT_ITEM* item) {
			// Only the FontDataPtr at +72 is nulled; the rest of the item is left as is.
			InitFontDataPtr((FontDataPtr*)((byte*)item + 72));
			return item;
		}

		public static unsafe void ResetPageOffsets(IStream* pIStream, PageList* pPages) {
			PageListIterator* current = PageListBegin(pPages);
			PageListIterator* end = PageListEnd(pPages);
			// Iterators advance by 4 bytes. For each page the ints at +12 and +16 are zeroed.
			for (; current != end; current = (PageListIterator*)((byte*)current + 4)) {
				*(int*)((byte*)PageIteratorValue(current) + 12) = 0;
				*(int*)((byte*)PageIteratorValue(current) + 16) = 0;
			}
		}

		public static unsafe INKPLUSALTERNATE* InitInkAlternate(INKPLUSALTERNATE* alternate) {
			ConstructString((WxString*)alternate);
			return alternate;
		}

		public static unsafe void DestroyInkAlternate(INKPLUSALTERNATE* alternate) {
			DestroyString((WxString*)alternate);
		}

		public static unsafe void DestroyImageHandle(ImageHandle* handle) {
			ImageHandleRelease((ImageHandleBase*)handle);
		}

		public static unsafe void DestroyInkPtr(InkPtr* ink) {
			InkPtrRelease((InkPtrBase*)ink);
		}

		public static unsafe void DestroyStrokesHandle(StrokesHandle* handle) {
			StrokesHandleRelease((StrokesHandleBase*)handle);
		}

		public static unsafe CBinder.PAGE* InitPage(CBinder.PAGE* page) {
			ConstructString((WxString*)page);
			return page;
		}

		public static unsafe _WXSTRA* DetachWxStrA(WxStrAPtr* holder) {
			// Hands out the held pointer and nulls the holder, so ownership passes to the caller.
			_WXSTRA* value = (_WXSTRA*)*(int*)holder;
			*(int*)holder = 0;
			return value;
		}

		public static unsafe _WXSTRA** WxStrAAddress(WxStrAPtr* holder) {
			// The current content is freed first, so a call that fills the returned address does
			// not overwrite a live pointer.
			WxStrAFree(holder);
			return (_WXSTRA**)holder;
		}

		public static unsafe WxString* AppendString(WxString* target, WxString* str) {
			WxString* result = StringAppend(target, str);
			return result;
		}

		public static unsafe bool StringsMatch(WxString* s1, WxString* s2) {
			return CompareStrings(s1, s2) == 0;
		}

		public static unsafe StreamPtr* InitStreamPtr(StreamPtr* stream) {
			StreamPtrBaseInit((StreamPtrBase*)stream);
			return stream;
		}

		public static unsafe StreamPtr* InitStreamPtr(StreamPtr* stream, IStream* handle) {
			// AddRef before attaching gives the StreamPtr its own reference, separate from the
			// caller's.
			AddRefStream(handle);
			StreamPtrBaseAttach((StreamPtrBase*)stream, handle);
			return stream;
		}

		public static unsafe IStream* GetStream(StreamPtr* stream) {
			return (IStream*)*(int*)stream;
		}

		public static unsafe IStream* StreamFromPtr(StreamPtr* stream) {
			return (IStream*)*(int*)stream;
		}

		public static unsafe void StreamPtrBaseRelease(StreamPtrBase* stream) {
			StreamPtrBaseFree(stream);
		}

		public static unsafe IStream** StreamPtrAddress(StreamPtrBase* stream) {
			// Releases any held stream before exposing the slot for an out-parameter write.
			StreamPtrBaseFree(stream);
			return (IStream**)stream;
		}

		public static unsafe InkPtr* CopyInkPtr(InkPtr* ink, InkPtr* r) {
			// The source's interface gets an extra reference, so both InkPtrs hold one.
			AddRefInk((IInkDisp*)*(int*)r);
			InkPtrBaseAttach((InkPtrBase*)ink, (IInkDisp*)*(int*)r);
			return ink;
		}

		public static unsafe IInkDisp* GetInk(InkPtr* ink) {
			return (IInkDisp*)*(int*)ink;
		}

		public static unsafe void InkPtrRelease(InkPtrBase* ink) {
			InkPtrBaseRelease(ink);
		}

		public static unsafe ResourcePtr* InitResourcePtr(ResourcePtr* ptr, Resource* handle) {
			*(int*)ptr = (int)handle;
			ResourceAddRef(ptr);
			return ptr;
		}

		public static unsafe ResourcePtr* InitResourcePtr(ResourcePtr* ptr, ResourcePtr* r) {
			*(int*)ptr = *(int*)r;
			ResourceAddRef(ptr);
			return ptr;
		}

		public static unsafe void ReleaseResourcePtr(ResourcePtr* ptr) {
			ResourceRelease(ptr);
		}

		public static unsafe ResourcePtr* AssignResourcePtr(ResourcePtr* ptr, ResourcePtr* r) {
			// The old resource is released before the new pointer is copied in and referenced.
			ResourceRelease(ptr);
			*(int*)ptr = *(int*)r;
			ResourceAddRef(ptr);
			return ptr;
		}

		public static unsafe Resource* GetResource(ResourcePtr* ptr) {
			return (Resource*)*(int*)ptr;
		}

		public static unsafe Resource* ResourceFromPtr(ResourcePtr* ptr) {
			return (Resource*)*(int*)ptr;
		}

		public static unsafe Stm.IWxStream* GetWxStream(WxStreamPtr* stream) {
			return (Stm.IWxStream*)*(int*)stream;
		}

		public static unsafe void ReleaseBuffer(BufferHandle* buffer) {
			BufferHandleRelease(buffer);
		}

		public static unsafe FontDataPtr* InitFontDataPtr(FontDataPtr* data) {
			*(int*)data = 0;
			return data;
		}

		public static unsafe FontDataPtr* InitFontDataPtr(FontDataPtr* data, FontDataPtr* r) {
			*(int*)data = *(int*)r;
			FontDataAddRef(data);
			return data;
		}

		public static unsafe void ReleaseFontDataPtr(FontDataPtr* data) {
			FontDataRelease(data);
		}

		public static unsafe FontDataPtr* AssignFontData(FontDataPtr* data, byte* handle) {
			// Releases the old data, stores the raw handle, then takes a reference on it.
			FontDataRelease(data);
			*(int*)data = (int)handle;
			FontDataAddRef(data);
			return data;
		}

		public static unsafe byte* FontDataBytes(FontDataPtr* data) {
			return (byte*)*(int*)data;
		}

		public static unsafe RefPtr* CopyRefPtr(RefPtr* ptr, RefPtr* r) {
			*(int*)ptr = *(int*)r;
			RefPtrAddRef(ptr);
			return ptr;
		}

		public static unsafe void ReleaseListHandle(ListHandle* handle) {
			ListHandleRelease(handle);
		}

		public static unsafe void ReleaseMapHandle(MapHandle* handle) {
			MapHandleRelease(handle);
		}

		public static unsafe ByteVector* CopyByteVector(ByteVector* vector, ByteVector* rVector) {
			// Deep copy: reserve the source count, copy that many bytes into this vector's own
			// buffer (word 0), then set its count at +8. E.g. a 10-byte source gives a 10-byte
			// copy, and the source is left unchanged.
			ByteVectorInit(vector);
			ByteVectorReserve(vector, ByteVectorCount(rVector));
			CopyBytes((byte*)*(int*)vector, ByteVectorData(rVector), ByteVectorCount(rVector));
			*(int*)((byte*)vector + 8) = ByteVectorCount(rVector);
			return vector;
		}

		public static unsafe FileInfoPtr* InitFileInfoPtr(FileInfoPtr* ptr, NATIVE_FILE_INFO* handle) {
			*(int*)ptr = (int)handle;
			FileInfoAddRef(ptr);
			return ptr;
		}

		public static unsafe FileInfoPtr* InitFileInfoPtr(FileInfoPtr* ptr, FileInfoPtr* r) {
			*(int*)ptr = *(int*)r;
			FileInfoAddRef(ptr);
			return ptr;
		}

		public static unsafe void ReleaseFileInfoPtr(FileInfoPtr* ptr) {
			FileInfoRelease(ptr);
		}

		public static unsafe NATIVE_FILE_INFO* GetFileInfo(FileInfoPtr* ptr) {
			return (NATIVE_FILE_INFO*)*(int*)ptr;
		}

		public static unsafe FolderPtr* InitFolderPtr(FolderPtr* folder) {
			FolderPtrBaseInit((FolderPtrBase*)folder);
			return folder;
		}

		public static unsafe Odb.IObjFolder** FolderPtrAddress(FolderPtrBase* folder) {
			// Releases the current folder before its slot is exposed for an out-parameter write.
			FolderPtrBaseRelease(folder);
			return (Odb.IObjFolder**)folder;
		}

		public static unsafe void CopyProperty1To2(Biz.ObjectBase* obj) {
			// Properties live in the array at obj+52; property 1's variant is assigned into
			// property 2.
			AssignVariant(GetProperty((PropertyArray*)((byte*)obj + 52), 2), GetProperty((PropertyArray*)((byte*)obj + 52), 1));
		}

		public static unsafe void CopyProperty2To3(Biz.ObjectBase* obj) {
			AssignVariant(GetProperty((PropertyArray*)((byte*)obj + 52), 3), GetProperty((PropertyArray*)((byte*)obj + 52), 2));
		}

		public static unsafe void SetProperty6(Biz.ObjectBase* obj) {
			// Stores an unsigned 1 as property 6.
			SetVariantUInt(GetProperty((PropertyArray*)((byte*)obj + 52), 6), 1);
		}

		public static unsafe void OnBeforeSave(Biz.ObjectBase* obj) {
		}

		/// <summary>
		/// Of the four save hooks here only OnSave does any work; it commits the object.
		/// </summary>
		public static unsafe void OnSave(Biz.ObjectBase* obj) {
			ObjectCommit(obj);
		}

		public static unsafe void OnPropertyChanged(Biz.ObjectBase* obj, Odb.IObjProp* pIObjProp) {
		}

		public static unsafe void OnAfterSave(Biz.ObjectBase* obj) {
		}
	}
}
