/*
 * Low-level helpers over raw 32-bit memory layouts: growable arrays of elements, variants, bucket
 * pointers and value fragments kept as data pointer, capacity and size words; UTF-16 code-unit
 * stepping and surrogate decoding over byte pointers; reference-counted strings, handles and
 * page-manager references; and small accessors that read fields at fixed offsets. Array insertion
 * records the index, reserves room with a power-of-two growth rule, slides the tail up with
 * memmove and then copy-constructs the new items, while erasure destroys items before sliding the
 * tail down. Handle and page-manager references keep their count 8 bytes below the held pointer,
 * aligned down to 8, and the last release deletes the object and clears the field.
 */
using System;
using System.Runtime.InteropServices;

internal partial class Module {
	public static unsafe CNodeMap.CNode* NewNode(CNodeValue* rValue) {
		// The node block is 20 bytes, and its value is built in place at offset 12 by
		// ConstructNode.
		CNodeMap.CNode* node = (CNodeMap.CNode*)@new(20u, 0);
		bool constructed = false;
		try {
			// A null allocation yields null without construction; if construction throws, the flag
			// stays false and the finally block frees the raw block so it does not leak.
			CNodeMap.CNode* result = node != null ? ConstructNode(node, rValue) : null;
			constructed = true;
			return result;
		} finally {
			if (!constructed) {
				delete((void*)node, 0);
			}
		}
	}

	public static unsafe void DestroyMap(CNodeMap* map) {
		// Nodes are removed first, while the node list, bucket array and node pool at offsets 24,
		// 56 and 44 still exist.
		RemoveAllNodes(map);
		DestroyNodeList((CNodeList*)((byte*)map + 24));
		ResetBucketArray((CBucketArray*)((byte*)map + 56));
		DestroyNodePool((CNodePool*)((byte*)map + 44));
	}

	public static unsafe void DestroyBucketArray(CBucketArray* array) {
		FreeBucketArray(array);
	}

	public static unsafe void DestroyElements(CElement* p, int n) {
		for (int i = 0; i < n; i++) {
			CElement* current = p;
			// The cursor moves on to the next 4-byte element before the current one is destroyed,
			// so the stride never depends on the destroyed element's contents.
			p = (CElement*)((byte*)p + 4);
			DestroyElement(current);
		}
	}

	public static unsafe void FreeElements(CElement* p) {
		byte* block = (byte*)p;
		// An address with the 4 bit set is taken as 4 bytes past the block's start, so the pointer
		// is stepped back before it is handed to FreeBlock.
		if (((long)p & 4) != 0) {
			block = block - 4;
		}
		FreeBlock(block, 0);
	}

	public static unsafe void ReserveElements(CElementArray* array, int nLen) {
		int* fields = (int*)array;	// data, capacity, size
		// Grows when no block exists yet or when the request exceeds capacity; otherwise the array
		// is left as is.
		if (fields[0] == 0 || nLen > fields[1]) {
			// The request is raised to the current size, so a reallocation never drops live
			// elements.
			if (nLen <= fields[2]) {
				nLen = fields[2];
			}
			int bits = 0;
			// Counts the bits of nLen/16, making capacity the smallest power of two above nLen and
			// at least 16: nLen 15 gives 16, nLen 16 gives 32, nLen 40 gives 64.
			for (int rest = nLen >> 4; rest != 0; rest >>= 1) {
				bits++;
			}
			int capacity = 1 << (bits + 4);
			CElement* newData = (CElement*)AllocBlock((uint)(capacity * 4), 0);
			// Live elements are copied bytewise into the new block before the old one is freed;
			// with no old block the size is expected to be zero, so nothing is read.
			memcpy(newData, (void*)fields[0], (uint)(fields[2] * 4));
			if (fields[0] != 0) {
				FreeElements((CElement*)fields[0]);
			}
			fields[0] = (int)newData;
			fields[1] = capacity;
		}
	}

	public static unsafe CElement* InsertElements(CElementArray* array, CElement* it, CElement* rValue, int nRepeat) {
		int* fields = (int*)array;
		// The index is taken before reserving because growth can move the data, which would leave
		// the `it` pointer aimed at the old block.
		int index = (int)((byte*)it - (byte*)fields[0]) >> 2;
		ReserveElements(array, nRepeat + fields[2]);
		byte* pos = (byte*)fields[0] + index * 4;
		// Opens a gap of nRepeat slots. Example: size 3, insert 2 at index 1 moves elements 1 and
		// 2 up to slots 3 and 4, then fills slots 1 and 2 with copies of rValue.
		memmove(pos + nRepeat * 4, pos, (uint)((fields[2] - index) * 4));
		ConstructElements((CElement*)pos, rValue, nRepeat);
		fields[2] = fields[2] + nRepeat;
		// Returns the first inserted element, recomputed from the possibly new data pointer.
		return (CElement*)(fields[0] + index * 4);
	}

	public static unsafe CWxVariant* ConstructVariants(CWxVariant* pDst, CWxVariant* r, int n) {
		CWxVariant* first = pDst;
		for (int i = 0; i < n; i++) {
			CWxVariant* p = pDst;
			// Variants are 16 bytes each; every slot receives a copy of the same source r.
			pDst = (CWxVariant*)((byte*)pDst + 16);
			bool constructed = false;
			try {
				// A null slot is skipped but still counted, and the cursor moves on regardless.
				if (p != null) {
					// VariantInit gives the destination an empty type first, so VariantCopy does
					// not try to clear uninitialised memory.
					VariantInit((tagVARIANT*)p);
					VariantCopy((tagVARIANT*)p, (tagVARIANT*)r);
				}
				constructed = true;
			} finally {
				if (!constructed) {
					delete((void*)p, (void*)p);
				}
			}
		}
		return first;
	}

	public static unsafe void ClearVariants(CWxVariant* p, int n) {
		for (int i = 0; i < n; i++) {
			CWxVariant* current = p;
			p = (CWxVariant*)((byte*)p + 16);
			// VariantClear releases whatever each 16-byte variant holds and leaves it empty.
			VariantClear((tagVARIANT*)current);
		}
	}

	public static unsafe void FreeVariants(CWxVariant* p) {
		byte* block = (byte*)p;
		if (((long)p & 4) != 0) {
			block = block - 4;
		}
		FreeBlock(block, 0);
	}

	public static unsafe void ReserveVariants(CWxVarArray* array, int nLen) {
		int* fields = (int*)array;	// data, capacity, size
		if (fields[0] == 0 || nLen > fields[1]) {
			if (nLen <= fields[2]) {
				nLen = fields[2];
			}
			int bits = 0;
			for (int rest = nLen >> 4; rest != 0; rest >>= 1) {
				bits++;
			}
			int capacity = 1 << (bits + 4);
			// Same growth rule as ReserveElements, with a 16-byte stride.
			CWxVariant* newData = (CWxVariant*)AllocBlock((uint)(capacity * 16), 0);
			memcpy(newData, (void*)fields[0], (uint)(fields[2] * 16));
			if (fields[0] != 0) {
				FreeVariants((CWxVariant*)fields[0]);
			}
			fields[0] = (int)newData;
			fields[1] = capacity;
		}
	}

	public static unsafe CNodeMap.CBucket* NewBucket() {
		// The bucket block is 28 bytes, with a three-word list head at offset 8.
		CNodeMap.CBucket* bucket = (CNodeMap.CBucket*)@new(28u, 0);
		bool constructed = false;
		try {
			if (bucket != null) {
				int* listHead = (int*)((byte*)bucket + 8);
				// Both link words point at the head itself, giving a self-linked list, and the
				// third word is set to zero.
				listHead[1] = (int)listHead;
				listHead[0] = (int)listHead;
				listHead[2] = 0;
			}
			constructed = true;
			return bucket;
		} finally {
			if (!constructed) {
				delete((void*)bucket, 0);
			}
		}
	}

	public static unsafe void FreeBucketArray(CBucketArray* array) {
		int* fields = (int*)array;
		if (fields[0] != 0) {
			// Only the data pointer is cleared; capacity and size keep their values, which is why
			// ResetBucketArray zeroes all three words afterwards.
			FreeBuckets((CNodeMap.CBucket**)fields[0]);
			fields[0] = 0;
		}
	}

	public static unsafe CBucketArray* SetBucketCount(CBucketArray* array, int nLength, CNodeMap.CBucket** rValue) {
		// After the reset the size is zero, so the insertion point below is the start of the array
		// and the result holds exactly nLength copies of the bucket pointer in rValue.
		ResetBucketArray(array);
		int* fields = (int*)array;
		InsertBuckets(array, (CNodeMap.CBucket**)(fields[2] * 4 + fields[0]), rValue, nLength);
		return array;
	}

	public static unsafe void ResetBucketArray(CBucketArray* array) {
		FreeBucketArray(array);
		int* fields = (int*)array;
		fields[0] = 0;
		fields[1] = 0;
		fields[2] = 0;
	}

	public static unsafe CElement* ConstructElements(CElement* pDst, CElement* r, int n) {
		CElement* first = pDst;
		for (int i = 0; i < n; i++) {
			CElement* p = pDst;
			pDst = (CElement*)((byte*)pDst + 4);
			bool constructed = false;
			try {
				if (p != null) {
					// Every destination receives a copy of the same source r; a null slot is
					// skipped but still counted.
					CopyElement(p, r);
				}
				constructed = true;
			} finally {
				if (!constructed) {
					delete((void*)p, (void*)p);
				}
			}
		}
		return first;
	}

	public static unsafe CNodeMap.CNode* ConstructNode(CNodeMap.CNode* node, CNodeValue* rValue) {
		// The value is copy-constructed at offset 12 of the node.
		CopyNodeValue((CNodeValue*)((byte*)node + 12), rValue);
		return node;
	}

	public static unsafe void InsertVariants(CWxVarArray* array, CWxVariant* it, CWxVariant* pStart, int nLen) {
		int* fields = (int*)array;
		// The index is taken before reserving, since growth can move the data block.
		int index = (int)((byte*)it - (byte*)fields[0]) >> 4;
		ReserveVariants(array, nLen + fields[2]);
		byte* pos = (byte*)fields[0] + index * 16;
		// Shifts the tail up by nLen variants, then copies nLen consecutive variants from pStart
		// into the gap.
		memmove(pos + nLen * 16, pos, (uint)((fields[2] - index) * 16));
		CopyVariants((CWxVariant*)pos, pStart, nLen);
		fields[2] = fields[2] + nLen;
	}

	public static unsafe void FreeBuckets(CNodeMap.CBucket** p) {
		byte* block = (byte*)p;
		if (((long)p & 4) != 0) {
			block = block - 4;
		}
		FreeBlock(block, 0);
	}

	public static unsafe CNodeMap.CBucket** InsertBuckets(CBucketArray* array, CNodeMap.CBucket** it, CNodeMap.CBucket** rValue, int nRepeat) {
		int* fields = (int*)array;
		int index = (int)((byte*)it - (byte*)fields[0]) >> 2;
		ReserveBuckets(array, nRepeat + fields[2]);
		byte* pos = (byte*)fields[0] + index * 4;
		memmove(pos + nRepeat * 4, pos, (uint)((fields[2] - index) * 4));
		ConstructBuckets((CNodeMap.CBucket**)pos, rValue, nRepeat);
		fields[2] = fields[2] + nRepeat;
		return (CNodeMap.CBucket**)(fields[0] + index * 4);
	}

	public static unsafe CWxVariant* CopyVariants(CWxVariant* pDst, CWxVariant* pSrc, int n) {
		CWxVariant* first = pDst;
		for (int i = 0; i < n; i++) {
			CWxVariant* p = pDst;
			pDst = (CWxVariant*)((byte*)pDst + 16);
			bool constructed = false;
			try {
				if (p != null) {
					VariantInit((tagVARIANT*)p);
					VariantCopy((tagVARIANT*)p, (tagVARIANT*)pSrc);
					// The source advances only when a destination slot was written, so a null slot
					// holds the source back for the next slot.
					pSrc = (CWxVariant*)((byte*)pSrc + 16);
				}
				constructed = true;
			} finally {
				if (!constructed) {
					delete((void*)p, (void*)p);
				}
			}
		}
		return first;
	}

	public static unsafe CNodeMap.CBucket** ConstructBuckets(CNodeMap.CBucket** pDst, CNodeMap.CBucket** r, int n) {
		CNodeMap.CBucket** first = pDst;
		for (int i = 0; i < n; i++) {
			CNodeMap.CBucket** p = pDst;
			pDst = (CNodeMap.CBucket**)((byte*)pDst + 4);
			if (p != null) {
				*(int*)p = *(int*)r;
			}
		}
		return first;
	}

	public static unsafe void ReserveBuckets(CBucketArray* array, int nLen) {
		int* fields = (int*)array;	// data, capacity, size
		if (fields[0] == 0 || nLen > fields[1]) {
			if (nLen <= fields[2]) {
				nLen = fields[2];
			}
			int bits = 0;
			for (int rest = nLen >> 4; rest != 0; rest >>= 1) {
				bits++;
			}
			int capacity = 1 << (bits + 4);
			CNodeMap.CBucket** newData = (CNodeMap.CBucket**)AllocBlock((uint)(capacity * 4), 0);
			memcpy(newData, (void*)fields[0], (uint)(fields[2] * 4));
			if (fields[0] != 0) {
				FreeBuckets((CNodeMap.CBucket**)fields[0]);
			}
			fields[0] = (int)newData;
			fields[1] = capacity;
		}
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool IsCharInRanges(uint c, uint* pcsType) {
		// uint.MaxValue is rejected before the scan and so is never reported as in range.
		if (c == uint.MaxValue) {
			return false;
		}
		// pcsType holds ascending inclusive pairs of lower and upper bounds; the scan stops at the
		// first lower bound above c, so a value greater than c must follow the last pair. Example:
		// pairs 0x30–0x39 and 0x41–0x5A with c 0x42 skip the first pair, then hit the upper bound
		// 0x5A ≥ c and return true.
		if (*pcsType <= c) {
			do {
				pcsType++;
				if (*pcsType >= c) {
					return true;
				}
				pcsType++;
			} while (*pcsType <= c);
		}
		return false;
	}

	public static unsafe int UTF8CharLength(byte *p) {
		// Reads UTF-16 code units: a high surrogate followed by a low surrogate is one 4-byte
		// character, and anything else counts as 2 bytes.
		if ((0xFC00 & *(ushort *)p) == 0xD800 &&
				(0xFC00 & *(ushort *)(p + 2)) == 0xDC00) {
			return 4;
		} else {
			return 2;
		}
	}

	public static unsafe int UTF8CharBefore(byte* pStart, byte *p) {
		byte *pOriginalP = p;
		// An odd distance from pStart is rounded down to a 2-byte boundary first; the byte dropped
		// is part of the returned count.
		if (((p - pStart) & 1) != 0) {
			p = p - 1;		//Align it
		}
		ulong span = (ulong)(p - pStart);
		// Steps back 4 only when at least 4 bytes lie before p and they form a high-low surrogate
		// pair. Example: pStart 0, p 7 aligns to 6, and a pair at offsets 2 and 4 gives p 2, so
		// the result is 5.
		if (span >= 4 && (0xFC00 & *(ushort *)(p - 2)) == 0xDC00 &&
				(0xFC00 & *(ushort *)(p - 4)) == 0xD800) {
			p = p - 4;
		} else if (span >= 2) {
			p = p - 2;
		}

		// Returns 0 when p is already at pStart.
		return (int)(pOriginalP - p);
	}

	public static unsafe byte* RoundToChar(byte *pStart, byte *pEnd) {
		byte *p = pEnd;
		// An odd-length span is first cut back to a whole number of 2-byte units.
		if (((pEnd - pStart) & 1) != 0) {
			p = pEnd - 1;		//Align it
		}
		if (p > pStart) {
			byte *procBytePtr = p - 2;
			// A high surrogate in the last unit has no partner inside the range, so it is dropped.
			// Example: pStart 100, pEnd 109 aligns to 108; a high surrogate at 106 makes the
			// result 106.
			if ((0xFC00 & *(ushort *)procBytePtr) == 0xD800) {
				p = procBytePtr;
			}
		}

		return p;
	}

	public static unsafe uint BufferChar(byte *p) {
		ushort theFirstBytesOfTheString = *(ushort*)p;

		// The 0xF800 mask matches the whole surrogate range 0xD800–0xDFFF, so any other unit is a
		// complete character by itself.
		if ((theFirstBytesOfTheString & 0xF800) != 0xD800) {
			return theFirstBytesOfTheString;
		}
		if ((0xFC00 & theFirstBytesOfTheString) == 0xD800) {
			ushort lastBytesOfString = *(ushort*)(p+2);
			if ((0xFC00 & lastBytesOfString) == 0xDC00) {
				// Example: 0xD83D then 0xDE00 give (0x3D << 10 | 0x200) + 0x10000 = 0x1F600.
				return ((theFirstBytesOfTheString & 0x3FFu) << 10 |
						lastBytesOfString & 0x3FFu) + 0x10000u;
			}
		}
		// A lone low surrogate, or a high surrogate without a following low one, decodes to the
		// replacement character 0xFFFD.
		return 0xFFFD;
	}

	/// <summary>
	/// Encodes c as UTF-16 at pb and returns its size in bytes; with pb null nothing is written, so
	/// the call only measures.
	/// </summary>
	public static unsafe uint BufferCharBytes(uint c, byte *pb) {
		if (c >= 0xD800u) {
			if (c < 0xDD00u || c >= 0x10000u) {
				// Values from 0x10000 up to but not including 0x100000 become a surrogate pair;
				// 0x1F600 yields 0xD83D and 0xDE00, the inverse of BufferChar.
				if (c < 0x100000u) {
					if (pb != null) {
						*(short*)pb = (short)((c - 0x10000u) >> 10 | 0xD800u);
						*(short*)(pb + 2) = (short)(c & 0x3FFu | 0xDC00u);
					}
					return 4;
				}
				// A value at or above 0x100000 is written as 0xFFFD in one unit.
				if (pb != null) {
					*(short*)pb = unchecked((short)0xFFFD);
				}
				return 2;
			}
		}
		// Values below 0xD800 are written as a single unit.
		if (pb != null) {
			*(short*)pb = (short)c;
		}
		return 2;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool SetEndPoints(CMimeBuffer *pThis, Prs.CBytePos* rcsrPos, Prs.CBytePos* rcsrEnd) {
		byte* buffer = (byte*)pThis;
		// A zero current position (offset 16) triggers FillBuffer, so the positions copied out are
		// taken after the fill.
		if (*(int*)(buffer + 16) == 0) {
			FillBuffer(pThis);
		}
		*(int*)rcsrPos = *(int*)(buffer + 16);
		*(int*)rcsrEnd = *(int*)(buffer + 24);
		// True when bytes remain between the current position and the end at offset 24.
		return *(uint*)(buffer + 16) < *(uint*)(buffer + 24);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool FEOF(CMimeBuffer *pThis) {
		byte* buffer = (byte*)pThis;
		if (*(int*)(buffer + 16) == 0) {
			FillBuffer(pThis);
		}
		// End of input needs the byte flag at offset 28 set as well as the position having reached
		// the end; a drained buffer without that flag does not count.
		return *(buffer + 28) != 0 && *(uint*)(buffer + 16) >= *(uint*)(buffer + 24);
	}

	public static unsafe void DestroyStrA(CWxStrA* str) {
		EmptyStrA(str);
	}

	public static unsafe CWxStr* ConstructStr(CWxStr* str) {
		*(int*)str = 0;
		return str;
	}

	public static unsafe ushort* AllocStr(CWxStr* str, int cch) {
		// Any earlier buffer is released before the new one replaces it.
		EmptyStr(str);
		// cch counts 16-bit characters, so the byte request is doubled.
		int buffer = AllocBuffer(cch << 1);
		*(int*)str = buffer;
		if (buffer != 0) {
			AddRefBuffer(buffer);
		}
		// Returns null when allocation failed, since the stored handle is then zero.
		return (ushort*)*(int*)str;
	}

	public static unsafe CWxStr* ConstructStr(CWxStr* str, ushort* psz) {
		return ConstructStr(str, psz, -1);
	}

	public static unsafe Prs.CBytePos* ConstructBytePos(Prs.CBytePos* pos) {
		*(int*)pos = 0;
		return pos;
	}

	public static unsafe void AdvanceBytes(Prs.CBytePos *pThis, int n) {
		if (n > 0) {
			*(int*)pThis = *(int*)pThis + n;
		} else if (n < 0) {
			*(int*)pThis = *(int*)pThis + n;
		}
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool CheckOffset(Prs.CBytePos *pThis, Prs.CBytePos *rBegin, int n) {
		uint pCurrent = *(uint*)pThis;
		uint count = *(uint*)rBegin;
		// No bytes lie between rBegin and the current position when the current position is not
		// past it, so the check fails.
		if (pCurrent <= count) {
			return false;
		}
		if (0 != n) {
			// Counts up to n bytes toward the current position; it succeeds only if n reaches zero
			// first. Example: begin 10, current 13, n 2 succeeds; n 5 stops at 13 with n still 2
			// and fails.
			while (count < pCurrent) {
				count = count + 1;
				n = n - 1;
				if (0 == n) {
					break;
				}
			}
		}
		return n == 0;
	}

	public static unsafe void DestroyRefHandle(CRefHandle* handle) {
		ReleaseHandle(handle);
	}

	public static unsafe CItem* AppendItem(CItemArray* array, CItem* rValue) {
		int* fields = (int*)array;
		// The end pointer is data plus size times the 4-byte item size, so the item goes after the
		// last one.
		int end = fields[2] * 4 + fields[0];
		return InsertItems(array, (CItem*)end, rValue, 1);
	}

	public static unsafe Prs.CStrRange* ConstructStrRange(Prs.CStrRange* range, ushort* pBuf) {
		int* fields = (int*)range;
		fields[0] = 0;
		ushort* end = pBuf;
		// Scans to the terminating zero unit; the range end is then rounded so that a trailing
		// high surrogate is excluded.
		while (*end != 0) {
			end++;
		}
		fields[2] = (int)pBuf;
		fields[1] = (int)RoundToChar((byte*)pBuf, (byte*)end);
		fields[3] = 0;
		fields[4] = 0;
		return range;
	}

	public static unsafe void EmptyStrA(CWxStrA* str) {
		uint buffer = *(uint*)str;
		if (buffer != 0u) {
			// The field is cleared only after the reference has been released; an empty string is
			// left untouched.
			ReleaseBuffer(buffer);
			*(int*)str = 0;
		}
	}

	public static unsafe CWxStr* AppendStr(CWxStr* str, CWxStr* other) {
		return InsertStr(str, StrLength(str), other);
	}

	public static unsafe void ReleaseHandle(CRefHandle *pThis) {
		uint contents = *(uint*)pThis;
		if (contents != 0u) {
			// The count sits 8 bytes below the held pointer, aligned down to 8: pointer 0x1010
			// uses 0x1008 and 0x100C uses 0x1000. The object is deleted when the add returns 1,
			// which makes the tested value zero.
			if (WxInterlockedAdd(contents - 8u & 0xFFFFFFF8u, -1) - 1u == 0u) {
				delete((void*)*(int*)pThis, 0);
			}
			*(int*)pThis = 0;
		}
	}

	public static unsafe void AddRefHandle(CRefHandle *pThis) {
		uint contents = *(uint*)pThis;
		if (contents != 0u) {
			// Increments the same counter that ReleaseHandle decrements; a null handle is left
			// alone.
			WxInterlockedAdd(contents - 8u & 0xFFFFFFF8u, 1);
		}
	}

	public static unsafe CWxStr* GetStr(Prs.CCharPos* start, CWxStr* result, Prs.CCharPos* rEnd) {
		ConstructStrFromChars(result, *(int*)start, *(int*)rEnd);
		return result;
	}

	public static unsafe Prs.CCharPos *AdvanceUTF8Chars(Prs.CCharPos *pbvInLoc) {
		int count = *(int *)pbvInLoc;
		*(int *)pbvInLoc = UTF8CharLength((byte*)count) + count;
		return pbvInLoc;
	}

	public static unsafe void AdvanceUTF8Chars(Prs.CCharPos *pbvInLoc, int n) {
		if (n > 0) {
			for (uint i = (uint)n; i > 0u; i--) {
				int count = *(int *)pbvInLoc;
				*(int *)pbvInLoc = UTF8CharLength((byte*)count) + count;
			}
		} else if (n < 0) {
			for (uint i = (uint)(-n); i > 0u; i--) {
				int count = *(int *)pbvInLoc;
				*(int *)pbvInLoc = count - UTF8CharBefore(null, (byte*)count);
			}
		}
	}

	public static unsafe CWxBstr *ConstructBstr(CWxBstr *pbThis, ushort* handle, [MarshalAs(UnmanagedType.U1)] bool bCopy) {
		ushort* bstr;
		// With bCopy the handle is duplicated through AllocBstr; otherwise the wrapper stores the
		// given handle itself.
		if (bCopy) {
			bstr = AllocBstr(handle);
		} else {
			bstr = handle;
		}
		*(int*)pbThis = (int)bstr;
		return pbThis;
	}

	public static unsafe CWxVariant* ConstructVariant(CWxVariant* variant, CWxStr* wstr) {
		// The variant is initialised before assignment, so the assignment starts from an empty
		// value.
		VariantInit((tagVARIANT*)variant);
		AssignVariant((tagVARIANT*)variant, *(int*)wstr);
		return variant;
	}

	public static unsafe void DestroyValueFragment(CValueFragment* fragment) {
		EmptyStr((CWxStr*)((byte*)fragment + 4));
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool IsEmpty(CWxStr* pwstr) {
		return StrLength(pwstr) == 0;
	}

	public static unsafe CWxStr* GetStr(Prs.CBytePos* start, CWxStr* result, Prs.CBytePos* rEnd) {
		ConstructStrFromBytes(result, *(int*)start, *(int*)rEnd);
		return result;
	}

	public static unsafe void DestroyFragmentArray(CValueFragmentArray* array) {
		RemoveAllFragments(array);
	}

	public static unsafe CValueFragment* AppendFragment(CValueFragmentArray* array, CValueFragment* rValue) {
		int* fields = (int*)array;
		// Fragments are 8 bytes each, so the end lies at data plus size times 8.
		int end = fields[2] * 8 + fields[0];
		return InsertFragments(array, (CValueFragment*)end, rValue, 1);
	}

	public static unsafe Odb.IValueset* GetValueset(CValuesetPtr* valueset) {
		return (Odb.IValueset*)*(int*)valueset;
	}

	public static unsafe void RemoveAllFragments(CValueFragmentArray* array) {
		int* fields = (int*)array;
		if (fields[0] != 0) {
			// Each fragment's string is released before the block itself is freed; capacity and
			// size are left as they were.
			DestroyFragments((CValueFragment*)fields[0], fields[2]);
			FreeFragments((CValueFragment*)fields[0]);
			fields[0] = 0;
		}
	}

	public static unsafe CValueFragment* EraseFragments(CValueFragmentArray* array, CValueFragment* first, CValueFragment* last) {
		int* fields = (int*)array;
		// Both count and index are taken before the reserve call, since a reallocation would move
		// the pointers they are measured from.
		int count = (int)((byte*)last - (byte*)first) >> 3;
		int index = (int)((byte*)first - (byte*)fields[0]) >> 3;
		// The request is below the current size, so it is raised back to that size; a new block is
		// made only when no block exists, and live fragments are never dropped.
		ReserveFragments(array, fields[2] - count);
		byte* pos = (byte*)fields[0] + index * 8;
		DestroyFragments((CValueFragment*)pos, count);
		// Example: size 5, erasing indexes 1 and 2 moves the 2 fragments from index 3 down to
		// index 1 and leaves size 3; the returned pointer is the fragment that followed the erased
		// run.
		memmove(pos, pos + count * 8, (uint)((fields[2] - index - count) * 8));
		fields[2] = fields[2] - count;
		return (CValueFragment*)(fields[0] + index * 8);
	}

	public static unsafe void DestroyFragments(CValueFragment* p, int n) {
		for (int i = 0; i < n; i++) {
			CValueFragment* current = p;
			p = (CValueFragment*)((byte*)p + 8);
			DestroyValueFragment(current);
		}
	}

	public static unsafe void FreeFragments(CValueFragment* p) {
		byte* block = (byte*)p;
		if (((long)p & 4) != 0) {
			block = block - 4;
		}
		FreeBlock(block, 0);
	}

	public static unsafe void ReserveFragments(CValueFragmentArray* array, int nLen) {
		int* fields = (int*)array;	// data, capacity, size
		if (fields[0] == 0 || nLen > fields[1]) {
			if (nLen <= fields[2]) {
				nLen = fields[2];
			}
			int bits = 0;
			for (int rest = nLen >> 4; rest != 0; rest >>= 1) {
				bits++;
			}
			int capacity = 1 << (bits + 4);
			CValueFragment* newData = (CValueFragment*)AllocBlock((uint)(capacity * 8), 0);
			memcpy(newData, (void*)fields[0], (uint)(fields[2] * 8));
			if (fields[0] != 0) {
				FreeFragments((CValueFragment*)fields[0]);
			}
			fields[0] = (int)newData;
			fields[1] = capacity;
		}
	}

	public static unsafe CValueFragment* InsertFragments(CValueFragmentArray* array, CValueFragment* it, CValueFragment* rValue, int nRepeat) {
		int* fields = (int*)array;
		int index = (int)((byte*)it - (byte*)fields[0]) >> 3;
		ReserveFragments(array, nRepeat + fields[2]);
		byte* pos = (byte*)fields[0] + index * 8;
		memmove(pos + nRepeat * 8, pos, (uint)((fields[2] - index) * 8));
		// Each new slot is copy-constructed from rValue after the gap is opened; an exception from
		// a copy frees that slot through the finally block.
		ConstructFragments((CValueFragment*)pos, rValue, nRepeat);
		fields[2] = fields[2] + nRepeat;
		return (CValueFragment*)(fields[0] + index * 8);
	}

	public static unsafe CValueFragment* ConstructFragments(CValueFragment* pDst, CValueFragment* r, int n) {
		CValueFragment* first = pDst;
		for (int i = 0; i < n; i++) {
			CValueFragment* p = pDst;
			pDst = (CValueFragment*)((byte*)pDst + 8);
			bool constructed = false;
			try {
				if (p != null) {
					CopyFragment(p, r);
				}
				constructed = true;
			} finally {
				if (!constructed) {
					delete((void*)p, (void*)p);
				}
			}
		}
		return first;
	}

	public static unsafe CValueFragment* CopyFragment(CValueFragment* fragment, CValueFragment* source) {
		*(int*)fragment = *(int*)source;
		ConstructStr((CWxStr*)((byte*)fragment + 4), (CWxStr*)((byte*)source + 4));
		return fragment;
	}

	public static unsafe CWxVariant* ConstructVariant(CWxVariant* variant, CValuesetPtr* punkVal) {
		VariantInit((tagVARIANT*)variant);
		AssignVariant((tagVARIANT*)variant, *(int*)punkVal);
		return variant;
	}

	public static unsafe ushort* wmemset(ushort* _S, ushort _C, uint _N) {
		ushort* p = _S;
		// Writes _N copies of the 16-bit value; zero leaves the buffer untouched.
		for (uint i = _N; i > 0u; i--) {
			*p = _C;
			p++;
		}
		return _S;
	}

	public static unsafe int StrLengthA(CWxStrA* str) {
		uint buffer = *(uint*)str;
		if (buffer != 0u) {
			return BufferLength(buffer);
		}
		return 0;
	}

	public static unsafe CWxStr* AppendChar(CWxStr* str, ushort* ch) {
		return AppendChars(str, ch, 1);
	}

	public static unsafe void DestroyStrList(CStrList* list) {
		RemoveAllStrs(list);
	}

	public static unsafe CWxStrA* AppendStrA(CWxStrA* str, CWxStrA* other) {
		return InsertStrA(str, StrLengthA(str), other);
	}

	public static unsafe CWxStr* AppendStr(CWxStr* str, ushort* pch, int cch) {
		return InsertStr(str, StrLength(str), pch, cch);
	}

	public static unsafe CWxStr* AppendChars(CWxStr* str, ushort* ch, int nRepeat) {
		return InsertChars(str, StrLength(str), ch, nRepeat);
	}

	public static unsafe sbyte* AllocStrA(CWxStrA* str, int cch) {
		EmptyStrA(str);
		int buffer = AllocBuffer(cch);
		*(int*)str = buffer;
		if (buffer != 0) {
			AddRefBuffer(buffer);
		}
		return (sbyte*)*(int*)str;
	}

	/// <summary>
	/// The buffer is read from other and its new reference taken before str is emptied, so a
	/// string assigned to itself keeps its buffer.
	/// </summary>
	public static unsafe CWxStrA* AssignStrA(CWxStrA* str, CWxStrA* other) {
		int buffer = *(int*)other;
		if (buffer != 0) {
			AddRefBuffer(buffer);
		}
		EmptyStrA(str);
		*(int*)str = buffer;
		return str;
	}

	public static unsafe CWxStrA* AppendStrA(CWxStrA* str, sbyte* ch, int nRepeat) {
		return InsertStrA(str, StrLengthA(str), ch, nRepeat);
	}

	public static unsafe void CloseValidHandle(void* handle) {
		// -1 is the Win32 invalid-handle value, so only real handles reach CloseHandle.
		if ((IntPtr)handle != (IntPtr)(-1)) {
			CloseHandle(handle);
		}
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool IsVariantEmpty(CWxVariant* variant) {
		ushort varType = *(ushort*)variant;
		// Type codes 0 and 1 are VT_EMPTY and VT_NULL, and both count as empty.
		return varType == 0 || varType == 1;
	}

	public static unsafe void FreeHGlobal(CHGlobal *pThis) {
		int pInnerStreamHandle = *(int*)pThis;
		if (pInnerStreamHandle != 0) {
			// The field is zeroed after freeing, so a second call does nothing.
			Marshal.FreeHGlobal(new IntPtr(pInnerStreamHandle));
			*(int*)pThis = 0;
		}
	}

	public static unsafe string ManageString(ushort *pwz) {
		// The managed string copies characters up to the first zero unit.
		return new System.String((char *)pwz);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool HandleStreamComparison(tagWXPFSTREAMHANDLE *rToCompare1,
			tagWXPFSTREAMHANDLE *rToCompare2) {
		// Handles are compared byte by byte over their 32 bytes.
		return 0 == memcmp(rToCompare1, rToCompare2, 32u);
	}

	public static unsafe void StartTransaction(CPageMgr.CTransaction *pTHIS, CPageMgr *pPageMgr) {
		byte* bIsInTransaction = (byte*)pTHIS + 4;
		// Nothing happens when a transaction is already open or no manager is given, so a repeated
		// call does not start a second one.
		if (0 == *bIsInTransaction && null != pPageMgr) {
			// The previous reference is released before the new manager is stored and counted, so
			// the old manager's count is not left raised.
			ReleasePageMgrRef((CPageMgrRef*)pTHIS);
			*(int*)pTHIS = (int)pPageMgr;
			AddRefPageMgr((CPageMgrRef*)pTHIS);
			BeginPageMgrTransaction((CPageMgr*)*(int*)pTHIS);
			*bIsInTransaction = 1;
		}
	}

	public static unsafe void EndTransaction(CPageMgr.CTransaction *pTHIS) {
		byte* bIsInTransaction = (byte*)pTHIS + 4;
		// The page manager transaction is ended only when this object began one.
		if (0 != *bIsInTransaction) {
			EndPageMgrTransaction((CPageMgr*)*(int*)pTHIS);
			*bIsInTransaction = 0;
		}
		// The reference is released even when no transaction was open.
		ReleasePageMgrRef((CPageMgrRef*)pTHIS);
	}

	public static unsafe WXINTERFACEMAPENTRY* GetValuesetInterfaceMap(CValueset* valueset) {
		return BuildValuesetInterfaceMap();
	}

	public static unsafe CPageMgr* GetPageMgr(CWxPageFileFile* pageFile) {
		return (CPageMgr*)*(int*)((byte*)pageFile + 12);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static bool IsDataTiny(tagWXPFSTREAMHANDLE handle) {
		return IsTinyHandle(handle) && !IsIndexedHandle(handle);
	}

	public static unsafe CPFFolder* GetDataFolder(CSpitfireConnector* connector) {
		return (CPFFolder*)*(int*)((byte*)connector + 12);
	}

	public static unsafe CPFFolder* GetRootFolder(CSpitfireConnector* connector) {
		return (CPFFolder*)*(int*)((byte*)connector + 8);
	}

	public static unsafe CPageMgr* GetPageMgr(CSpitfireConnector* connector) {
		return (CPageMgr*)*(int*)connector;
	}

	public static unsafe WXINTERFACEMAPENTRY* GetDummyContainerInterfaceMap(CDummyContainer* container) {
		return BuildDummyContainerInterfaceMap();
	}

	public static unsafe CEntryData* GetUnderlyingData(CDummyContainer *pThis) {
		return (CEntryData*)((byte*)pThis + 36);
	}

	public static unsafe CWxStr* GetOwner(CDummyContainer *pThis, CWxStr *owner) {
		*(int*)owner = 0;
		return owner;
	}

	public static unsafe void DestroyDatasetHolder(CDatasetHolder *pThis) {
		DestroyDatasetHolderBase((CDatasetHolderBase*)pThis);
	}

	public static unsafe WXINTERFACEMAPENTRY* GetSharedStreamInterfaceMap(CSpitfireSharedStream* stream) {
		return BuildSharedStreamInterfaceMap();
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool IsBufferedWrite(CSpitfireSharedStream *pThis) {
		// A value of -1 at offset 72 means no buffered write.
		return *(long*)((byte*)pThis + 72) != -1L;
	}

	public static unsafe void DestroyCopiableThing(CCopiableThing *pThis) {
		DestroyCopiableThingBase((CCopiableThingBase*)pThis);
	}

	public static unsafe void DestroyUnmanagedBlob(CPFFolder *pRootFolder, CPageMgr *pPageFile, tagWXPFSTREAMHANDLE hData) {
		RemoveObjectFromFolder(pRootFolder, hData);
	}

	public static unsafe void DestroyPageMgrRef(CPageMgrRef *pThis) {
		ReleasePageMgrRef(pThis);
	}

	public static unsafe CPageMgrRef* ConstructPageMgrRef(CPageMgrRef *pThis, CPageMgr *handle) {
		// Whatever the field already holds is released first, so it must be zero or a live
		// reference before this call.
		ReleasePageMgrRef(pThis);
		*(int*)pThis = (int)handle;
		AddRefPageMgr(pThis);
		return pThis;
	}

	public static unsafe void ReleasePageMgrRef(CPageMgrRef *pThis) {
		uint contents = *(uint*)pThis;
		if (contents != 0u) {
			// Uses the same counter layout as ReleaseHandle, but on the last release the page
			// manager is destroyed before its memory is deleted.
			if (WxInterlockedAdd(contents - 8u & 0xFFFFFFF8u, -1) - 1u == 0u) {
				CPageMgr* pageMgr = (CPageMgr*)*(int*)pThis;
				DestroyPageMgr(pageMgr);
				delete((void*)pageMgr, 0);
			}
			*(int*)pThis = 0;
		}
	}

	public static unsafe void DestroyChildBlobHandle(CChildBlobHandle *pThis) {
		ReleaseChildBlob(pThis);
	}
}
