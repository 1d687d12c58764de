/*
 * Provides raw-memory helpers for native dynamic arrays, reference-counted object slots, a
 * zero-terminated parse buffer with cursors, and himetric/pixel conversion. Every array keeps its
 * block address at offset 0 and its element count at offset 8. Insert reserves room, shifts the
 * tail up with memmove, fills copies and raises the count. Erase destroys elements, shifts the
 * tail down and lowers the count. Free destroys every element, returns the block through FreeBlock
 * and zeroes the address. Handle slots hold one pointer whose shared count sits in the 8-aligned
 * word just below the object and changes only through WxInterlockedAdd.
 */
using System.Runtime.InteropServices;

internal partial class Module
{
	/// <summary>
	/// The new handle gets its own reference before the old one is released and the new one
	/// stored, so the slot always owns exactly one reference, and assigning the handle the slot
	/// already holds keeps it alive.
	/// </summary>
	public static unsafe TextBoxPtr* TextBoxPtrAssign(TextBoxPtr* c, Scribble.CTextBox* handle)
	{
		// Only a non-null handle gets a reference added; a null handle just leaves the slot empty
		// once the old reference is dropped.
		if (handle != null)
		{
			TextBoxAddRef(handle);
		}
		// TextBoxPtrRelease deletes the old box if this was its last reference and zeroes the
		// slot; the raw store after it then writes the new handle.
		TextBoxPtrRelease(c);
		*(Scribble.CTextBox**)c = handle;
		return c;
	}

	/// <summary>
	/// Returns the stored handle without changing its count, so the slot keeps its reference.
	/// </summary>
	public static unsafe Scribble.CTextBox* TextBoxPtrGet(TextBoxPtr* c)
	{
		return *(Scribble.CTextBox**)c;
	}

	/// <summary>
	/// Reads the same word as TextBoxPtrGet and likewise adds no reference.
	/// </summary>
	public static unsafe Scribble.CTextBox* TextBoxPtrDeref(TextBoxPtr* c)
	{
		return *(Scribble.CTextBox**)c;
	}

	/// <summary>
	/// Builds the buffer over a zero-terminated 16-bit string in this order: zero the cursor at
	/// offset 0, scan for the terminator, store the start at offset 8, derive the limit at offset 4
	/// from that start and the terminator's address, then clear offsets 12 and 16. The start must
	/// already be at offset 8 when ParseBufferLimit reads it.
	/// </summary>
	public static unsafe Prs.ParseBuffer* ParseBufferInit(Prs.ParseBuffer* c, ushort* pBuf)
	{
		ParseCursorInit((Prs.ParseCursor*)c);
		ushort* end = pBuf;
		// The scan has no length bound, so pBuf must hold a 0 unit. With "AB" followed by 0, end
		// stops 2 units (4 bytes) past pBuf; an empty string leaves end equal to pBuf.
		while (*end != 0)
		{
			end++;
		}
		*(ushort**)((nint)c + 8) = pBuf;
		*(int*)((nint)c + 4) = ParseBufferLimit(*(int*)((nint)c + 8), (byte*)end);
		*(int*)((nint)c + 12) = 0;
		*(int*)((nint)c + 16) = 0;
		return c;
	}

	/// <summary>
	/// Moves only the current position at offset 8 to the cursor's address; the limit at offset 4
	/// is unchanged.
	/// </summary>
	public static unsafe void ParseBufferSetPosition(Prs.ParseBuffer* c, Prs.ParseCursor* rCursor)
	{
		*(void**)((nint)c + 8) = ParseCursorGetPointer(rCursor);
	}

	/// <summary>
	/// Uses equality, so a position that has stepped past the limit does not count as the end.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool ParseBufferIsAtEnd(Prs.ParseBuffer* c)
	{
		return *(int*)((nint)c + 8) == *(int*)((nint)c + 4);
	}

	/// <summary>
	/// Clears the cursor's single address word.
	/// </summary>
	public static unsafe Prs.ParseCursor* ParseCursorInit(Prs.ParseCursor* c)
	{
		*(int*)c = 0;
		return c;
	}

	public static unsafe void* ParseCursorGetPointer(Prs.ParseCursor* c)
	{
		return *(void**)c;
	}

	/// <summary>
	/// Zeroing all three header words first means a later FontArrayFree finds no block and does
	/// nothing.
	/// </summary>
	public static unsafe FontArray* FontArrayInit(FontArray* c)
	{
		FontArrayReset(c);
		return c;
	}

	public static unsafe void FontArrayDestroy(FontArray* c)
	{
		FontArrayFree(c);
	}

	/// <summary>
	/// Returns the address of the new first element; it stays valid only until the array next
	/// reallocates.
	/// </summary>
	public static unsafe INKPLUSFONT* FontArrayInsertFirst(FontArray* c, INKPLUSFONT* rValue)
	{
		return FontArrayInsert(c, FontArrayBegin(c), rValue);
	}

	public static unsafe void FontArrayRemoveFirst(FontArray* c)
	{
		FontArrayErase(c, FontArrayBegin(c));
	}

	/// <summary>
	/// The count sits at offset 8 in every array layout in this file.
	/// </summary>
	public static unsafe int FontArrayCount(FontArray* c)
	{
		return *(int*)((nint)c + 8);
	}

	public static unsafe INKPLUSFONT* FontArrayData(FontArray* c)
	{
		return *(INKPLUSFONT**)c;
	}

	/// <summary>
	/// Inserts before the current first string and returns the new first element.
	/// </summary>
	public static unsafe WideString* StringArrayInsertFirst(WideStringArray* c, WideString* rValue)
	{
		return StringArrayInsert(c, StringArrayBegin(c), rValue);
	}

	public static unsafe void StringArrayRemoveFirst(WideStringArray* c)
	{
		StringArrayErase(c, StringArrayBegin(c));
	}

	public static unsafe WideString* StringArrayData(WideStringArray* c)
	{
		return *(WideString**)c;
	}

	/// <summary>
	/// Resets the header so PairArrayFree on an empty array skips destruction.
	/// </summary>
	public static unsafe StringPairArray* PairArrayInit(StringPairArray* c)
	{
		PairArrayReset(c);
		return c;
	}

	public static unsafe void PairArrayDestroy(StringPairArray* c)
	{
		PairArrayFree(c);
	}

	/// <summary>
	/// Inserting at the end iterator gives the insert a tail of 0, so nothing is moved.
	/// </summary>
	public static unsafe StringPair* PairArrayAppend(StringPairArray* c, StringPair* rValue)
	{
		return PairArrayInsert(c, PairArrayEnd(c), rValue);
	}

	public static unsafe int PairArrayCount(StringPairArray* c)
	{
		return *(int*)((nint)c + 8);
	}

	/// <summary>
	/// Pairs are 8 bytes apart and the index is not checked: index 3 yields base + 24.
	/// </summary>
	public static unsafe StringPair* PairArrayAt(StringPairArray* c, int nIndex)
	{
		return (StringPair*)(*(int*)c + nIndex * 8);
	}

	public static unsafe WideString* StringPairFirst(StringPair* c)
	{
		return (WideString*)c;
	}

	/// <summary>
	/// The second string follows the first 4-byte string, at offset 4.
	/// </summary>
	public static unsafe WideString* StringPairSecond(StringPair* c)
	{
		return (WideString*)((nint)c + 4);
	}

	public static unsafe EntryPair* EntryArrayAt(EntryPairArray* c, int nIndex)
	{
		// Same 8-byte stride as PairArrayAt, with the key at offset 0 and the value at offset 4.
		return (EntryPair*)(*(int*)c + nIndex * 8);
	}

	public static unsafe EntryKey* EntryPairKey(EntryPair* c)
	{
		return (EntryKey*)c;
	}

	public static unsafe EntryValue* EntryPairValue(EntryPair* c)
	{
		return (EntryValue*)((nint)c + 4);
	}

	/// <summary>
	/// Passes the string's end position to WideStringInsertChars, so the characters are added after
	/// the existing text.
	/// </summary>
	public static unsafe WideString* WideStringAppendChars(WideString* c, ushort* ch, int nRepeat)
	{
		return WideStringInsertChars(c, WideStringEnd(c), ch, nRepeat);
	}

	/// <summary>
	/// Multiplies n by the float at offset 4 and the int at offset 0, divides by 2540 and adds 0.5
	/// before truncating. For n = 1000, float 1.0 and int 96: 96000/2540 = 37.795, +0.5 = 38.295,
	/// giving 38. Truncation goes toward zero, so -1000 gives -37.
	/// </summary>
	public static unsafe int ScreenHimetricToPixels(ScreenScale* c, int n)
	{
		return (int)(n * *(float*)((nint)c + 4) * *(int*)c / 2540f + 0.5f);
	}

	/// <summary>
	/// Same formula as ScreenHimetricToPixels, applied to a DeviceScale.
	/// </summary>
	public static unsafe int DeviceHimetricToPixels(DeviceScale* c, int n)
	{
		return (int)(n * *(float*)((nint)c + 4) * *(int*)c / 2540f + 0.5f);
	}

	/// <summary>
	/// Inverse of DeviceHimetricToPixels: n = 96 with float 1.0 and int 96 gives 2540 + 0.5,
	/// truncated to 2540.
	/// </summary>
	public static unsafe int DevicePixelsToHimetric(DeviceScale* c, int n)
	{
		return (int)(n / *(float*)((nint)c + 4) / *(int*)c * 2540f + 0.5f);
	}

	/// <summary>
	/// Inserts exactly one copy.
	/// </summary>
	public static unsafe tagRECT* RectArrayInsert(RectArray* c, tagRECT* it, tagRECT* rValue)
	{
		return RectArrayInsert(c, it, rValue, 1);
	}

	public static unsafe tagRECT* RectArrayEnd(RectArray* c)
	{
		// Rects are 16 bytes, so a count of 3 puts the end at base + 48.
		return (tagRECT*)(*(int*)c + *(int*)((nint)c + 8) * 16);
	}

	/// <summary>
	/// Stores NullPaperType's value truncated to a 32-bit word.
	/// </summary>
	public static unsafe PaperTypePtr* PaperTypePtrInit(PaperTypePtr* c)
	{
		*(int*)c = (int)NullPaperType();
		return c;
	}

	/// <summary>
	/// Unlike TextBoxPtrAssign, no reference is added, so the slot adopts the reference the caller
	/// passes in.
	/// </summary>
	public static unsafe PaperTypePtr* PaperTypePtrAssign(PaperTypePtr* c, IPaperType* handle)
	{
		PaperTypePtrRelease(c);
		*(IPaperType**)c = handle;
		return c;
	}

	/// <summary>
	/// Overwrites any block address without freeing it, so use it only on fresh storage or after
	/// BoxArrayFree.
	/// </summary>
	public static unsafe void BoxArrayReset(BoxPtrArray* c)
	{
		*(int*)c = 0;
		*(int*)((nint)c + 4) = 0;
		*(int*)((nint)c + 8) = 0;
	}

	/// <summary>
	/// When a block exists, each element is destroyed before the block is returned, and the address
	/// is zeroed so a second call does nothing.
	/// </summary>
	public static unsafe void BoxArrayFree(BoxPtrArray* c)
	{
		if (*(int*)c != 0)
		{
			DestroyBoxPtrs(*(BoxPtr**)c, *(int*)((nint)c + 8));
			FreeBoxPtrs(*(BoxPtr**)c);
			*(int*)c = 0;
		}
	}

	public static unsafe BoxPtr* BoxArrayInsert(BoxPtrArray* c, BoxPtr* it, BoxPtr* rValue)
	{
		return BoxArrayInsert(c, it, rValue, 1);
	}

	/// <summary>
	/// Deletes the box when the count reaches zero and empties the slot either way; an empty slot
	/// is left alone.
	/// </summary>
	public static unsafe void BoxPtrRelease(BoxPtr* c)
	{
		if (*(int*)c != 0)
		{
			if (BoxRelease(*(Scribble.CBox**)c) == 0u)
			{
				BoxDelete(*(Scribble.CBox**)c);
			}
			*(int*)c = 0;
		}
	}

	/// <summary>
	/// Adds a reference only if the slot holds a box.
	/// </summary>
	public static unsafe void BoxPtrAddRef(BoxPtr* c)
	{
		if (*(int*)c != 0)
		{
			BoxAddRef(*(Scribble.CBox**)c);
		}
	}

	public static unsafe void FontPtrArrayReset(FontPtrArray* c)
	{
		*(int*)c = 0;
		*(int*)((nint)c + 4) = 0;
		*(int*)((nint)c + 8) = 0;
	}

	public static unsafe FontPtr* FontPtrArrayInsert(FontPtrArray* c, FontPtr* it, FontPtr* rValue)
	{
		return FontPtrArrayInsert(c, it, rValue, 1);
	}

	/// <summary>
	/// Erases the range [first, last) of 4-byte elements and returns the element now at the first
	/// erased index. With 5 elements and an erase of indexes 1 to 3 (removed 2), the 2 tail
	/// elements at 3 and 4 move down to 1 and 2, and the count becomes 3.
	/// </summary>
	public static unsafe FontPtr* FontPtrArrayErase(FontPtrArray* c, FontPtr* first, FontPtr* last)
	{
		int removed = (int)(((nint)last - (nint)first) >> 2);
		int index = (int)(((nint)first - *(int*)c) >> 2);
		// first is rebuilt from the saved index after Reserve, in case the block moved.
		FontPtrArrayReserve(c, FontPtrArrayCount(c) - removed);
		first = (FontPtr*)(*(int*)c + index * 4);
		DestroyFontPtrs(first, removed);
		// The tail is measured from first to the old end and then reduced by removed, because the
		// count is only lowered afterwards.
		int tail = (int)(((nint)FontPtrArrayEnd(c) - (nint)first) >> 2) - removed;
		memmove((void*)first, (void*)((nint)first + removed * 4), (uint)(tail * 4));
		*(int*)((nint)c + 8) = FontPtrArrayCount(c) - removed;
		return (FontPtr*)(*(int*)c + index * 4);
	}

	public static unsafe FontPtr* FontPtrArrayBegin(FontPtrArray* c)
	{
		return *(FontPtr**)c;
	}

	public static unsafe FontPtr* FontPtrArrayEnd(FontPtrArray* c)
	{
		// 4-byte elements, so the end is the base plus count × 4.
		return (FontPtr*)(*(int*)c + *(int*)((nint)c + 8) * 4);
	}

	/// <summary>
	/// Like BoxArrayReset, it drops any block address without freeing it.
	/// </summary>
	public static unsafe void ParaPtrArrayReset(ParaPtrArray* c)
	{
		*(int*)c = 0;
		*(int*)((nint)c + 4) = 0;
		*(int*)((nint)c + 8) = 0;
	}

	public static unsafe ParaPtr* ParaPtrArrayInsert(ParaPtrArray* c, ParaPtr* it, ParaPtr* rValue)
	{
		return ParaPtrArrayInsert(c, it, rValue, 1);
	}

	public static unsafe ParaPtr* ParaPtrArrayBegin(ParaPtrArray* c)
	{
		return *(ParaPtr**)c;
	}

	public static unsafe ParaPtr* ParaPtrArrayEnd(ParaPtrArray* c)
	{
		return (ParaPtr*)(*(int*)c + *(int*)((nint)c + 8) * 4);
	}

	public static unsafe void LinePtrArrayReset(LinePtrArray* c)
	{
		*(int*)c = 0;
		*(int*)((nint)c + 4) = 0;
		*(int*)((nint)c + 8) = 0;
	}

	/// <summary>
	/// Destroys each element, frees the block, and then zeroes the address so a repeat call does
	/// nothing.
	/// </summary>
	public static unsafe void LinePtrArrayFree(LinePtrArray* c)
	{
		if (*(int*)c != 0)
		{
			DestroyLinePtrs(*(LinePtr**)c, *(int*)((nint)c + 8));
			FreeLinePtrs(*(LinePtr**)c);
			*(int*)c = 0;
		}
	}

	public static unsafe LinePtr* LinePtrArrayInsert(LinePtrArray* c, LinePtr* it, LinePtr* rValue)
	{
		return LinePtrArrayInsert(c, it, rValue, 1);
	}

	public static unsafe LinePtr* LinePtrArrayEnd(LinePtrArray* c)
	{
		return (LinePtr*)(*(int*)c + *(int*)((nint)c + 8) * 4);
	}

	public static unsafe int* IntArrayInsert(IntArray* c, int* it, int* rValue)
	{
		return IntArrayInsert(c, it, rValue, 1);
	}

	/// <summary>
	/// Null slots are skipped, so copying an empty ParaPtr adds no reference.
	/// </summary>
	public static unsafe void ParaPtrAddRef(ParaPtr* c)
	{
		if (*(int*)c != 0)
		{
			ParaAddRef(*(Scribble.CTextBox.PARA**)c);
		}
	}

	public static unsafe void FontPtrAddRef(FontPtr* c)
	{
		if (*(int*)c != 0)
		{
			FontAddRef(*(Scribble.CTextBox.FONT**)c);
		}
	}

	/// <summary>
	/// Deletes the line once its count reaches zero, and always leaves the slot empty.
	/// </summary>
	public static unsafe void LinePtrRelease(LinePtr* c)
	{
		if (*(int*)c != 0)
		{
			if (LineRelease(*(Scribble.CTextBox.LINE**)c) == 0u)
			{
				LineDelete(*(Scribble.CTextBox.LINE**)c);
			}
			*(int*)c = 0;
		}
	}

	public static unsafe void LinePtrAddRef(LinePtr* c)
	{
		if (*(int*)c != 0)
		{
			LineAddRef(*(Scribble.CTextBox.LINE**)c);
		}
	}

	/// <summary>
	/// Same release pattern as LinePtrRelease, except the delete goes through TextRangeDelete.
	/// </summary>
	public static unsafe void TextRangePtrRelease(TextRangePtr* c)
	{
		if (*(int*)c != 0)
		{
			if (TextRangeRelease(*(Scribble.CTextBox.CTextRange**)c) == 0u)
			{
				TextRangeDelete(*(Scribble.CTextBox.CTextRange**)c);
			}
			*(int*)c = 0;
		}
	}

	public static unsafe void TextRangePtrAddRef(TextRangePtr* c)
	{
		if (*(int*)c != 0)
		{
			TextRangeAddRef(*(Scribble.CTextBox.CTextRange**)c);
		}
	}

	public static unsafe void TextBoxPtrRelease(TextBoxPtr* c)
	{
		if (*(int*)c != 0)
		{
			if (TextBoxRelease(*(Scribble.CTextBox**)c) == 0u)
			{
				TextBoxDelete(*(Scribble.CTextBox**)c);
			}
			*(int*)c = 0;
		}
	}

	public static unsafe void TextBoxPtrAddRef(TextBoxPtr* c)
	{
		if (*(int*)c != 0)
		{
			TextBoxAddRef(*(Scribble.CTextBox**)c);
		}
	}

	/// <summary>
	/// Stores pBuf as the cursor's address.
	/// </summary>
	public static unsafe Prs.ParseCursor* ParseCursorInitAt(Prs.ParseCursor* c, void* pBuf)
	{
		return ParseCursorSet(c, pBuf);
	}

	public static unsafe void FontArrayReset(FontArray* c)
	{
		*(int*)c = 0;
		*(int*)((nint)c + 4) = 0;
		*(int*)((nint)c + 8) = 0;
	}

	/// <summary>
	/// The fonts are walked with DestroyFonts before FreeFonts returns the block.
	/// </summary>
	public static unsafe void FontArrayFree(FontArray* c)
	{
		if (*(int*)c != 0)
		{
			DestroyFonts(*(INKPLUSFONT**)c, *(int*)((nint)c + 8));
			FreeFonts(*(INKPLUSFONT**)c);
			*(int*)c = 0;
		}
	}

	public static unsafe INKPLUSFONT* FontArrayInsert(FontArray* c, INKPLUSFONT* it, INKPLUSFONT* rValue)
	{
		return FontArrayInsert(c, it, rValue, 1);
	}

	public static unsafe INKPLUSFONT* FontArrayErase(FontArray* c, INKPLUSFONT* it)
	{
		// A font element is 76 bytes, so the range ends one element after it.
		return FontArrayErase(c, it, (INKPLUSFONT*)((nint)it + 76));
	}

	public static unsafe INKPLUSFONT* FontArrayBegin(FontArray* c)
	{
		return *(INKPLUSFONT**)c;
	}

	public static unsafe WideString* StringArrayErase(WideStringArray* c, WideString* it)
	{
		// A string element is 4 bytes.
		return StringArrayErase(c, it, (WideString*)((nint)it + 4));
	}

	public static unsafe WideString* StringArrayBegin(WideStringArray* c)
	{
		return *(WideString**)c;
	}

	public static unsafe void PairArrayReset(StringPairArray* c)
	{
		*(int*)c = 0;
		*(int*)((nint)c + 4) = 0;
		*(int*)((nint)c + 8) = 0;
	}

	public static unsafe void PairArrayFree(StringPairArray* c)
	{
		if (*(int*)c != 0)
		{
			DestroyStringPairs(*(StringPair**)c, *(int*)((nint)c + 8));
			FreeStringPairs(*(StringPair**)c);
			*(int*)c = 0;
		}
	}

	public static unsafe StringPair* PairArrayInsert(StringPairArray* c, StringPair* it, StringPair* rValue)
	{
		return PairArrayInsert(c, it, rValue, 1);
	}

	public static unsafe StringPair* PairArrayEnd(StringPairArray* c)
	{
		// Pairs are 8 bytes, so the end is the base plus count × 8.
		return (StringPair*)(*(int*)c + *(int*)((nint)c + 8) * 8);
	}

	/// <summary>
	/// Inserts nRepeat copies of *rValue before it and returns the first inserted element. With 3
	/// rects and index 1, nRepeat 2: the 2 tail rects move to indexes 3 and 4, copies fill indexes
	/// 1 and 2, and the count becomes 5.
	/// </summary>
	public static unsafe tagRECT* RectArrayInsert(RectArray* c, tagRECT* it, tagRECT* rValue, int nRepeat)
	{
		// The index is taken before Reserve because a reallocation would leave it pointing into
		// the old block.
		int index = (int)(((nint)it - *(int*)c) >> 4);
		RectArrayReserve(c, RectArrayCount(c) + nRepeat);
		it = (tagRECT*)(*(int*)c + index * 16);
		// The end here still uses the old count, since the count is updated only after the fill.
		int tail = (int)(((nint)RectArrayEnd(c) - (nint)it) >> 4);
		// memmove is required because the source and destination overlap whenever the tail is
		// longer than nRepeat.
		memmove((void*)((nint)it + nRepeat * 16), (void*)it, (uint)(tail * 16));
		FillRects(it, rValue, nRepeat);
		*(int*)((nint)c + 8) = RectArrayCount(c) + nRepeat;
		return (tagRECT*)(*(int*)c + index * 16);
	}

	/// <summary>
	/// Flags 0 runs each slot's teardown in place without freeing it; the whole block is released
	/// separately by FreeBoxPtrs.
	/// </summary>
	public static unsafe void DestroyBoxPtrs(BoxPtr* p, int n)
	{
		while (n-- > 0)
		{
			BoxPtr* item = p;
			p = (BoxPtr*)((nint)p + 4);
			DeleteBoxPtr(item, 0u);
		}
	}

	public static unsafe void FreeBoxPtrs(BoxPtr* p)
	{
		FreeBlock((byte*)p);
	}

	/// <summary>
	/// Same steps as the rect insert, using 4-byte slots (shift by 2).
	/// </summary>
	public static unsafe BoxPtr* BoxArrayInsert(BoxPtrArray* c, BoxPtr* it, BoxPtr* rValue, int nRepeat)
	{
		int index = (int)(((nint)it - *(int*)c) >> 2);
		BoxArrayReserve(c, BoxArrayCount(c) + nRepeat);
		it = (BoxPtr*)(*(int*)c + index * 4);
		int tail = (int)(((nint)BoxArrayEnd(c) - (nint)it) >> 2);
		memmove((void*)((nint)it + nRepeat * 4), (void*)it, (uint)(tail * 4));
		FillBoxPtrs(it, rValue, nRepeat);
		*(int*)((nint)c + 8) = BoxArrayCount(c) + nRepeat;
		return (BoxPtr*)(*(int*)c + index * 4);
	}

	public static unsafe FontPtr* FontPtrArrayInsert(FontPtrArray* c, FontPtr* it, FontPtr* rValue, int nRepeat)
	{
		int index = (int)(((nint)it - *(int*)c) >> 2);
		FontPtrArrayReserve(c, FontPtrArrayCount(c) + nRepeat);
		it = (FontPtr*)(*(int*)c + index * 4);
		int tail = (int)(((nint)FontPtrArrayEnd(c) - (nint)it) >> 2);
		memmove((void*)((nint)it + nRepeat * 4), (void*)it, (uint)(tail * 4));
		FillFontPtrs(it, rValue, nRepeat);
		*(int*)((nint)c + 8) = FontPtrArrayCount(c) + nRepeat;
		return (FontPtr*)(*(int*)c + index * 4);
	}

	public static unsafe ParaPtr* ParaPtrArrayInsert(ParaPtrArray* c, ParaPtr* it, ParaPtr* rValue, int nRepeat)
	{
		int index = (int)(((nint)it - *(int*)c) >> 2);
		ParaPtrArrayReserve(c, ParaPtrArrayCount(c) + nRepeat);
		it = (ParaPtr*)(*(int*)c + index * 4);
		int tail = (int)(((nint)ParaPtrArrayEnd(c) - (nint)it) >> 2);
		memmove((void*)((nint)it + nRepeat * 4), (void*)it, (uint)(tail * 4));
		FillParaPtrs(it, rValue, nRepeat);
		*(int*)((nint)c + 8) = ParaPtrArrayCount(c) + nRepeat;
		return (ParaPtr*)(*(int*)c + index * 4);
	}

	public static unsafe void DestroyLinePtrs(LinePtr* p, int n)
	{
		while (n-- > 0)
		{
			LinePtr* item = p;
			p = (LinePtr*)((nint)p + 4);
			DeleteLinePtr(item, 0u);
		}
	}

	public static unsafe void FreeLinePtrs(LinePtr* p)
	{
		FreeBlock((byte*)p);
	}

	public static unsafe LinePtr* LinePtrArrayInsert(LinePtrArray* c, LinePtr* it, LinePtr* rValue, int nRepeat)
	{
		int index = (int)(((nint)it - *(int*)c) >> 2);
		LinePtrArrayReserve(c, LinePtrArrayCount(c) + nRepeat);
		it = (LinePtr*)(*(int*)c + index * 4);
		int tail = (int)(((nint)LinePtrArrayEnd(c) - (nint)it) >> 2);
		memmove((void*)((nint)it + nRepeat * 4), (void*)it, (uint)(tail * 4));
		FillLinePtrs(it, rValue, nRepeat);
		*(int*)((nint)c + 8) = LinePtrArrayCount(c) + nRepeat;
		return (LinePtr*)(*(int*)c + index * 4);
	}

	/// <summary>
	/// Same reserve, shift and fill steps, using 4-byte ints.
	/// </summary>
	public static unsafe int* IntArrayInsert(IntArray* c, int* it, int* rValue, int nRepeat)
	{
		int index = (int)(((nint)it - *(int*)c) >> 2);
		IntArrayReserve(c, IntArrayCount(c) + nRepeat);
		it = (int*)(*(int*)c + index * 4);
		int tail = (int)(((nint)IntArrayEnd(c) - (nint)it) >> 2);
		memmove((void*)((nint)it + nRepeat * 4), (void*)it, (uint)(tail * 4));
		FillInts(it, rValue, nRepeat);
		*(int*)((nint)c + 8) = IntArrayCount(c) + nRepeat;
		return (int*)(*(int*)c + index * 4);
	}

	public static unsafe void FreeKeywords(INKPLUSKEYWORD* p)
	{
		FreeBlock((byte*)p);
	}

	/// <summary>
	/// Overwrites the cursor's address and returns the cursor so calls can be chained.
	/// </summary>
	public static unsafe Prs.ParseCursor* ParseCursorSet(Prs.ParseCursor* c, void* pBuf)
	{
		*(void**)c = pBuf;
		return c;
	}

	/// <summary>
	/// Only steps p over n elements of 76 bytes; it calls nothing for any element.
	/// </summary>
	public static unsafe void DestroyFonts(INKPLUSFONT* p, int n)
	{
		while (n-- > 0)
		{
			p = (INKPLUSFONT*)((nint)p + 76);
		}
	}

	public static unsafe void FreeFonts(INKPLUSFONT* p)
	{
		FreeBlock((byte*)p);
	}

	public static unsafe INKPLUSFONT* FontArrayInsert(FontArray* c, INKPLUSFONT* it, INKPLUSFONT* rValue, int nRepeat)
	{
		// 76 is not a power of two, so the index uses division where the other arrays use a shift.
		int index = (int)(((nint)it - *(int*)c) / 76);
		FontArrayReserve(c, FontArrayCount(c) + nRepeat);
		it = (INKPLUSFONT*)(*(int*)c + index * 76);
		int tail = (int)(((nint)FontArrayEnd(c) - (nint)it) / 76);
		memmove((void*)((nint)it + nRepeat * 76), (void*)it, (uint)(tail * 76));
		FillFonts(it, rValue, nRepeat);
		*(int*)((nint)c + 8) = FontArrayCount(c) + nRepeat;
		return (INKPLUSFONT*)(*(int*)c + index * 76);
	}

	/// <summary>
	/// Same erase steps as FontPtrArrayErase, using a 76-byte stride.
	/// </summary>
	public static unsafe INKPLUSFONT* FontArrayErase(FontArray* c, INKPLUSFONT* first, INKPLUSFONT* last)
	{
		int removed = (int)(((nint)last - (nint)first) / 76);
		int index = (int)(((nint)first - *(int*)c) / 76);
		FontArrayReserve(c, FontArrayCount(c) - removed);
		first = (INKPLUSFONT*)(*(int*)c + index * 76);
		DestroyFonts(first, removed);
		int tail = (int)(((nint)FontArrayEnd(c) - (nint)first) / 76) - removed;
		memmove((void*)first, (void*)((nint)first + removed * 76), (uint)(tail * 76));
		*(int*)((nint)c + 8) = FontArrayCount(c) - removed;
		return (INKPLUSFONT*)(*(int*)c + index * 76);
	}

	/// <summary>
	/// Same erase steps, using 4-byte strings.
	/// </summary>
	public static unsafe WideString* StringArrayErase(WideStringArray* c, WideString* first, WideString* last)
	{
		int removed = (int)(((nint)last - (nint)first) >> 2);
		int index = (int)(((nint)first - *(int*)c) >> 2);
		StringArrayReserve(c, StringArrayCount(c) - removed);
		first = (WideString*)(*(int*)c + index * 4);
		DestroyStrings(first, removed);
		int tail = (int)(((nint)StringArrayEnd(c) - (nint)first) >> 2) - removed;
		memmove((void*)first, (void*)((nint)first + removed * 4), (uint)(tail * 4));
		*(int*)((nint)c + 8) = StringArrayCount(c) - removed;
		return (WideString*)(*(int*)c + index * 4);
	}

	/// <summary>
	/// Destroys each 8-byte pair in place; its storage is freed as part of the block.
	/// </summary>
	public static unsafe void DestroyStringPairs(StringPair* p, int n)
	{
		while (n-- > 0)
		{
			StringPair* item = p;
			p = (StringPair*)((nint)p + 8);
			DeleteStringPair(item, 0u);
		}
	}

	public static unsafe void FreeStringPairs(StringPair* p)
	{
		FreeBlock((byte*)p);
	}

	/// <summary>
	/// Same insert steps, using 8-byte pairs (shift by 3).
	/// </summary>
	public static unsafe StringPair* PairArrayInsert(StringPairArray* c, StringPair* it, StringPair* rValue, int nRepeat)
	{
		int index = (int)(((nint)it - *(int*)c) >> 3);
		PairArrayReserve(c, PairArrayCount(c) + nRepeat);
		it = (StringPair*)(*(int*)c + index * 8);
		int tail = (int)(((nint)PairArrayEnd(c) - (nint)it) >> 3);
		memmove((void*)((nint)it + nRepeat * 8), (void*)it, (uint)(tail * 8));
		FillStringPairs(it, rValue, nRepeat);
		*(int*)((nint)c + 8) = PairArrayCount(c) + nRepeat;
		return (StringPair*)(*(int*)c + index * 8);
	}

	/// <summary>
	/// Always runs BoxPtrDestroy; bit 1 of flags also frees c itself, so array teardown passes 0
	/// and frees the block once.
	/// </summary>
	public static unsafe void* DeleteBoxPtr(BoxPtr* c, uint flags)
	{
		BoxPtrDestroy(c);
		if ((flags & 1u) != 0u)
		{
			delete((void*)c);
		}
		return (void*)c;
	}

	public static unsafe void* DeleteLinePtr(LinePtr* c, uint flags)
	{
		LinePtrDestroy(c);
		if ((flags & 1u) != 0u)
		{
			delete((void*)c);
		}
		return (void*)c;
	}

	public static unsafe void* DeleteStringPair(StringPair* c, uint flags)
	{
		StringPairDestroy(c);
		if ((flags & 1u) != 0u)
		{
			delete((void*)c);
		}
		return (void*)c;
	}

	public static unsafe BoxPtr* AllocBoxPtrs(int nLen)
	{
		// The byte count is nLen × 4, computed as int and then cast to uint; nLen 10 requests 40
		// bytes.
		return (BoxPtr*)AllocateBlock((uint)(nLen * 4), 0);
	}

	public static unsafe FontPtr* AllocFontPtrs(int nLen)
	{
		return (FontPtr*)AllocateBlock((uint)(nLen * 4), 0);
	}

	public static unsafe ParaPtr* AllocParaPtrs(int nLen)
	{
		return (ParaPtr*)AllocateBlock((uint)(nLen * 4), 0);
	}

	/// <summary>
	/// Constructs each int in place with placement new and copies the same *r into all n slots. The
	/// null check skips the write when no slot comes back. It returns the first slot.
	/// </summary>
	public static unsafe int* FillInts(int* pDst, int* r, int n)
	{
		int* start = pDst;
		while (n-- > 0)
		{
			void* slot = @new(4u, (void*)pDst);
			pDst = (int*)((nint)pDst + 4);
			if (slot != null)
			{
				*(int*)slot = *r;
			}
		}
		return start;
	}

	public static unsafe INKPLUSFONT* FontArrayEnd(FontArray* c)
	{
		return (INKPLUSFONT*)(*(int*)c + *(int*)((nint)c + 8) * 76);
	}

	public static unsafe tagRECT* AllocRects(int nLen)
	{
		return (tagRECT*)AllocateBlock((uint)(nLen * 16), 0);
	}

	public static unsafe LinePtr* AllocLinePtrs(int nLen)
	{
		return (LinePtr*)AllocateBlock((uint)(nLen * 4), 0);
	}

	public static unsafe int* AllocInts(int nLen)
	{
		return (int*)AllocateBlock((uint)(nLen * 4), 0);
	}

	/// <summary>
	/// Copies the raw word and then adds a reference, so source and copy each own one; a null
	/// source is copied without an AddRef.
	/// </summary>
	public static unsafe ParaPtr* ParaPtrCopy(ParaPtr* c, ParaPtr* r)
	{
		*(int*)c = *(int*)r;
		ParaPtrAddRef(c);
		return c;
	}

	public static unsafe FontPtr* FontPtrCopy(FontPtr* c, FontPtr* r)
	{
		*(int*)c = *(int*)r;
		FontPtrAddRef(c);
		return c;
	}

	public static unsafe LinePtr* LinePtrCopy(LinePtr* c, LinePtr* r)
	{
		*(int*)c = *(int*)r;
		LinePtrAddRef(c);
		return c;
	}

	public static unsafe INKPLUSFONT* AllocFonts(int nLen)
	{
		// 76 bytes per font element.
		return (INKPLUSFONT*)AllocateBlock((uint)(nLen * 76), 0);
	}

	public static unsafe StringPair* AllocStringPairs(int nLen)
	{
		return (StringPair*)AllocateBlock((uint)(nLen * 8), 0);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool StringsDiffer(WideString* s1, WideString* s2)
	{
		// The negation of StringsEqual.
		return !StringsEqual(s1, s2);
	}

	public static unsafe uint KeywordArrayRelease(KeywordArray* p)
	{
		// The count word is found by stepping 8 bytes back and rounding down to a multiple of 8.
		// For p = 0x1010 this is 0x1008; for p = 0x100C it is 0x1000. The result minus one is what
		// callers compare with 0.
		return WxInterlockedAdd((uint*)((nint)p - 8 & -8), -1) - 1u;
	}

	public static unsafe void KeywordArrayDelete(KeywordArray* p)
	{
		// Flags 0 runs only the teardown; the separate delete then frees the storage exactly once.
		DeleteKeywordArray(p, 0u);
		delete((void*)p, 0);
	}

	public static unsafe uint SharedItemRelease(SharedItem* p)
	{
		return WxInterlockedAdd((uint*)((nint)p - 8 & -8), -1) - 1u;
	}

	public static unsafe void SharedItemDelete(SharedItem* p)
	{
		DeleteSharedItem(p, 0u);
		delete((void*)p, 0);
	}

	public static unsafe uint BoxRelease(Scribble.CBox* p)
	{
		return WxInterlockedAdd((uint*)((nint)p - 8 & -8), -1) - 1u;
	}

	public static unsafe uint BoxAddRef(Scribble.CBox* p)
	{
		// The WxInterlockedAdd result plus one is returned as the count after the add.
		return WxInterlockedAdd((uint*)((nint)p - 8 & -8), 1) + 1u;
	}

	public static unsafe uint ParaAddRef(Scribble.CTextBox.PARA* p)
	{
		return WxInterlockedAdd((uint*)((nint)p - 8 & -8), 1) + 1u;
	}

	public static unsafe uint FontAddRef(Scribble.CTextBox.FONT* p)
	{
		return WxInterlockedAdd((uint*)((nint)p - 8 & -8), 1) + 1u;
	}

	public static unsafe uint LineRelease(Scribble.CTextBox.LINE* p)
	{
		return WxInterlockedAdd((uint*)((nint)p - 8 & -8), -1) - 1u;
	}

	public static unsafe void LineDelete(Scribble.CTextBox.LINE* p)
	{
		// Frees the line directly with no destroy step, unlike TextRangeDelete.
		delete((void*)p, 0);
	}

	public static unsafe uint LineAddRef(Scribble.CTextBox.LINE* p)
	{
		return WxInterlockedAdd((uint*)((nint)p - 8 & -8), 1) + 1u;
	}

	public static unsafe uint TextRangeRelease(Scribble.CTextBox.CTextRange* p)
	{
		return WxInterlockedAdd((uint*)((nint)p - 8 & -8), -1) - 1u;
	}

	public static unsafe void TextRangeDelete(Scribble.CTextBox.CTextRange* p)
	{
		DeleteTextRange(p, 0u);
		delete((void*)p, 0);
	}

	public static unsafe uint TextRangeAddRef(Scribble.CTextBox.CTextRange* p)
	{
		return WxInterlockedAdd((uint*)((nint)p - 8 & -8), 1) + 1u;
	}

	public static unsafe uint TextBoxRelease(Scribble.CTextBox* p)
	{
		return WxInterlockedAdd((uint*)((nint)p - 8 & -8), -1) - 1u;
	}

	public static unsafe uint TextBoxAddRef(Scribble.CTextBox* p)
	{
		return WxInterlockedAdd((uint*)((nint)p - 8 & -8), 1) + 1u;
	}

	/// <summary>
	/// Bit 1 of flags additionally frees c once KeywordArrayDestroy has run.
	/// </summary>
	public static unsafe void* DeleteKeywordArray(KeywordArray* c, uint flags)
	{
		KeywordArrayDestroy(c);
		if ((flags & 1u) != 0u)
		{
			delete((void*)c);
		}
		return (void*)c;
	}

	public static unsafe void* DeleteSharedItem(SharedItem* c, uint flags)
	{
		SharedItemDestroy(c);
		if ((flags & 1u) != 0u)
		{
			delete((void*)c);
		}
		return (void*)c;
	}

	public static unsafe void* DeleteTextRange(Scribble.CTextBox.CTextRange* c, uint flags)
	{
		TextRangeDestroy(c);
		if ((flags & 1u) != 0u)
		{
			delete((void*)c);
		}
		return (void*)c;
	}

	public static unsafe void DestroyWideString(WideString* c)
	{
		WideStringDispose(c);
	}

	public static unsafe void KeywordArrayDestroy(KeywordArray* c)
	{
		KeywordArrayFree(c);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool ParseBufferEnsureData(Prs.ParseBuffer* c, uint ulMinData)
	{
		// Always reports false, whatever ulMinData is.
		return false;
	}

	public static unsafe void KeywordArrayFree(KeywordArray* c)
	{
		if (*(int*)c != 0)
		{
			// Each keyword is torn down before the block is freed and the address cleared.
			DestroyKeywords(*(INKPLUSKEYWORD**)c, *(int*)((nint)c + 8));
			FreeKeywords(*(INKPLUSKEYWORD**)c);
			*(int*)c = 0;
		}
	}

	/// <summary>
	/// Keywords are 32 bytes apart; each is torn down in place with flags 0.
	/// </summary>
	public static unsafe void DestroyKeywords(INKPLUSKEYWORD* p, int n)
	{
		while (n-- > 0)
		{
			INKPLUSKEYWORD* item = p;
			p = (INKPLUSKEYWORD*)((nint)p + 32);
			DeleteKeyword(item, 0u);
		}
	}

	public static unsafe void* DeleteKeyword(INKPLUSKEYWORD* c, uint flags)
	{
		KeywordDestroy(c);
		if ((flags & 1u) != 0u)
		{
			delete((void*)c);
		}
		return (void*)c;
	}

	public static unsafe void KeywordDestroy(INKPLUSKEYWORD* c)
	{
		// Treats the keyword's start as a WideString and cleans up only that part.
		WideStringCleanup((WideString*)c);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool ParseBufferHasLength(Prs.ParseBuffer* rBuffer, uint c, Prs.ParseCursor* pcsr, Prs.ParseCursor* pcsrBeg)
	{
		// True only when the distance between the two cursors, as ParseBufferDistance reports it,
		// equals c exactly.
		return c == ParseBufferDistance(rBuffer, pcsr, pcsrBeg);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool ParseCursorNotBefore(Prs.ParseCursor* c, Prs.ParseCursor* r)
	{
		// The stored addresses are compared as unsigned values, so addresses above 0x7FFFFFFF
		// still order correctly.
		return (uint)(*(int*)c) >= (uint)(*(int*)r);
	}

	public static unsafe void ProviderRefDestroy(ProviderRef* c)
	{
		// A ProviderRef shares the ProviderHandle layout, so teardown is the handle's release.
		ProviderHandleDestroy((ProviderHandle*)c);
	}

	public static unsafe ProviderRef* ProviderRefInit(ProviderRef* c)
	{
		ProviderHandleInit((ProviderHandle*)c);
		return c;
	}

	public static unsafe Odb.IProvider* ProviderRefGet(ProviderRef* c)
	{
		return *(Odb.IProvider**)c;
	}

	public static unsafe void ProviderHandleDestroy(ProviderHandle* c)
	{
		ProviderHandleRelease(c);
	}

	/// <summary>
	/// Releases any held provider before handing out the slot's address, so a call that writes a
	/// new interface through it does not overwrite a held reference.
	/// </summary>
	public static unsafe Odb.IProvider** ProviderHandleAddressOf(ProviderHandle* c)
	{
		ProviderHandleRelease(c);
		return (Odb.IProvider**)c;
	}

	/// <summary>
	/// Clears the slot without releasing anything, so the returned reference passes to the caller.
	/// </summary>
	public static unsafe Biz.IManager* ManagerHandleDetach(ManagerHandle* c)
	{
		Biz.IManager* manager = *(Biz.IManager**)c;
		*(int*)c = (int)NullManager();
		return manager;
	}

	public static unsafe ProviderHandle* ProviderHandleInit(ProviderHandle* c)
	{
		*(Odb.IProvider**)c = NullProvider();
		return c;
	}

	public static unsafe void ProviderHandleRelease(ProviderHandle* c)
	{
		// Releases only a non-null provider and resets the slot, so repeated calls are harmless.
		if (*(Odb.IProvider**)c != NullProvider())
		{
			ReleaseProvider(*(Odb.IProvider**)c);
			*(Odb.IProvider**)c = NullProvider();
		}
	}

	public static unsafe Odb.IProvider* NullProvider()
	{
		return null;
	}

	public static unsafe WXINTERFACEMAPENTRY* TaskGetInterfaceMap(CTask* c)
	{
		// Ignores c and returns the shared entry table.
		return TaskInterfaceEntries();
	}

	public static unsafe void TaskAdjustedCall(CTask* c)
	{
		// Passes the address 8 bytes below c, where TaskThunkTarget expects the object to begin.
		TaskThunkTarget((CTask*)((nint)c - 8));
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool TaskIsValid(CTask* c)
	{
		// Reports every task as valid without reading it.
		return true;
	}

	public static unsafe CWxTime* TaskGetStartTime(CTask* c, CWxTime* e)
	{
		// The net offset is -148 bytes: for c = 0x2000 the TaskItem is read at 0x1F6C. The time is
		// written into e, which is also returned.
		TaskItemGetStartTime((Biz.TaskItem*)((nint)c - 156 + 8), e);
		return e;
	}

	public static unsafe CWxTime* TaskGetEndTime(CTask* c, CWxTime* e)
	{
		// Uses the same -148 byte step as TaskGetStartTime.
		TaskItemGetEndTime((Biz.TaskItem*)((nint)c - 156 + 8), e);
		return e;
	}
}
