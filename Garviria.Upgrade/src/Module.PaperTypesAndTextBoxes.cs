/*
 * Pointer helpers over structures laid out at fixed byte offsets. They include field accessors,
 * atomic counter adjusters, teardown-then-delete wrappers, single-pointer holders that run a hook
 * after each store, and text-box position lookups. The array containers (ib, ia, jd, jc, fn, tt,
 * je) keep a 32-bit base pointer at offset 0 and an element count at offset 8, so element i sits
 * at base + i*4 and the end at base + count*4. The text-box routines walk a CTextBox's arrays at
 * offsets 44, 56 and 68, summing the int at offset 0 of each referenced element to turn a
 * character position into an index and a remainder.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

internal partial class Module {
	public static unsafe fb.CBucket** ire(fb.CBucket** pDst, fb.CBucket** r, int n) {
		fb.CBucket** temp1, temp2, p64_;
		fb.CBucket** l = pDst;
		while (true) {
			// The count is tested before it is decremented, so the body runs exactly n times for
			// positive n.
			int p = n;
			n = n - 1;
			if (p <= 0) {
				break;
			}

			p64_ = pDst;
			temp1 = (fb.CBucket**)@new(4, p64_);
			pDst = (fb.CBucket**)((ulong)pDst + (ulong)4);
			if (temp1 != null) {
				*(int*)temp1 = *(int*)r;
				temp2 = temp1;
			}
			else {
				temp2 = null;
			}
		}

		return l;
	}

	public static unsafe int irg(fn* c) {
		// Reads the element count stored at offset 8.
		return *(int*)((ulong)c + (ulong)8);
	}

	public static unsafe fb.CBucket** irh(fn* c, int nIndex) {
		// Element address is base + nIndex*4, for example nIndex 3 gives base+12. There is no
		// range check, so callers must keep nIndex below the count.
		return (fb.CBucket**)((ulong)(*(int*)c) + (ulong)nIndex * 4);
	}

	public static unsafe fq.CNodeBase* kum(fq* c) {
		// Reads the node pointer stored as 32 bits at offset 4. The paired method below instead
		// reinterprets the container's own address.
		return (fq.CNodeBase*)*(int*)((ulong)c + (ulong)4);
	}

	public static unsafe fq.CNodeBase* iri(fq* c) {
		// Returns c itself viewed as a node base; no field is read.
		return (fq.CNodeBase*)c;
	}

	public static unsafe fk.CNodeBase* kun(fk* c) {
		return (fk.CNodeBase*)*(int*)((ulong)c + (ulong)4);
	}

	public static unsafe fk.CNodeBase* irj(fk* c) {
		return (fk.CNodeBase*)c;
	}

	public static unsafe fa.CBucket** irk(int nLen) {
		// The byte size is nLen*4. The zero second argument is passed unchanged to juw.
		void* p = juw((uint)(nLen * 4), 0);
		return (fa.CBucket**)p;
	}

	public static unsafe fr.CNodeBase* kuo(fr* c) {
		return (fr.CNodeBase*)*(int*)((ulong)c + (ulong)4);
	}

	public static unsafe fr.CNodeBase* irl(fr* c) {
		return (fr.CNodeBase*)c;
	}

	public static unsafe fm.CNodeBase* kup(fm* c) {
		return (fm.CNodeBase*)*(int*)((ulong)c + (ulong)4);
	}

	public static unsafe fm.CNodeBase* irm(fm* c) {
		return (fm.CNodeBase*)c;
	}

	public static unsafe fb.CBucket** irn(int nLen) {
		void* p = juw((uint)(nLen * 4), 0);
		return (fb.CBucket**)p;
	}

	public static unsafe xm* iro(xm* c, an* x, IPaperType** y) {
		uint temp1 = 0;
		// Initialises c from x and y through ite, then returns c so the call can be chained.
		ite(c, x, y);
		temp1 |= 1;
		return c;
	}

	public static unsafe uint irq(bk* p) {
		// The counter is found 8 bytes below p, rounded down to an 8-byte boundary. For example, p
		// = 0x2014 gives 0x200C, masked to 0x2008. The counter gets -1 atomically, and this
		// returns the WxInterlockedAdd result minus one.
		return WxInterlockedAdd((uint*)(((ulong)p - (ulong)8) & (ulong)0xFFFFFFF8), -1) - 1;
	}

	public static unsafe void irr(bk* p) {
		// The flag 0 makes iso run only the teardown, so delete below frees the block exactly
		// once.
		iso(p, 0);
		delete(p, 0);
	}

	public static unsafe uint irs(bm* p) {
		return WxInterlockedAdd((uint*)(((ulong)p - (ulong)8) & (ulong)0xFFFFFFF8), -1) - 1;
	}

	public static unsafe void irt(bm* p) {
		isp(p, 0);
		delete(p, 0);
	}

	public static unsafe uint iru(bm* p) {
		// Increment twin of the decrementers: it adds 1 to the same aligned counter and returns
		// the WxInterlockedAdd result plus one.
		return WxInterlockedAdd((uint*)(((ulong)p - (ulong)8) & (ulong)0xFFFFFFF8), 1) + 1;
	}

	public static unsafe uint irv(PAPER_TYPE_HEAD* p) {
		return WxInterlockedAdd((uint*)(((ulong)p - (ulong)8) & (ulong)0xFFFFFFF8), -1) - 1;
	}

	public static unsafe void irw(PAPER_TYPE_HEAD* p) {
		isq(p, 0);
		delete(p, 0);
	}

	public static unsafe uint irx(PAPER_TYPE_HEAD* p) {
		return WxInterlockedAdd((uint*)(((ulong)p - (ulong)8) & (ulong)0xFFFFFFF8), 1) + 1;
	}

	public static unsafe uint iry(CXmlHelper* p) {
		return WxInterlockedAdd((uint*)(((ulong)p - (ulong)8) & (ulong)0xFFFFFFF8), -1) - 1;
	}

	public static unsafe void irz(CXmlHelper* p) {
		isr(p, 0);
		delete(p, 0);
	}

	public static unsafe uint isa(CXmlHelper* p) {
		return WxInterlockedAdd((uint*)(((ulong)p - (ulong)8) & (ulong)0xFFFFFFF8), 1) + 1;
	}

	public static unsafe uint isb(PAPER_TYPE_FONT* p) {
		return WxInterlockedAdd((uint*)(((ulong)p - (ulong)8) & (ulong)0xFFFFFFF8), -1) - 1;
	}

	public static unsafe void isc(PAPER_TYPE_FONT* p) {
		iss(p, 0);
		delete(p, 0);
	}

	public static unsafe uint isd(PAPER_TYPE_FONT* p) {
		return WxInterlockedAdd((uint*)(((ulong)p - (ulong)8) & (ulong)0xFFFFFFF8), 1) + 1;
	}

	public static unsafe uint ise(kb* p) {
		return WxInterlockedAdd((uint*)(((ulong)p - (ulong)8) & (ulong)0xFFFFFFF8), -1) - 1;
	}

	public static unsafe void isf(kb* p) {
		ist(p, 0);
		delete(p, 0);
	}

	public static unsafe uint isg(kb* p) {
		return WxInterlockedAdd((uint*)(((ulong)p - (ulong)8) & (ulong)0xFFFFFFF8), 1) + 1;
	}

	public static unsafe uint ish(xl* p) {
		return WxInterlockedAdd((uint*)(((ulong)p - (ulong)8) & (ulong)0xFFFFFFF8), -1) - 1;
	}

	public static unsafe void isi(xl* p) {
		isu(p, 0);
		delete(p, 0);
	}

	public static unsafe uint isj(xl* p) {
		return WxInterlockedAdd((uint*)(((ulong)p - (ulong)8) & (ulong)0xFFFFFFF8), 1) + 1;
	}

	public static unsafe void isk(fa.CNode* p) {
		isv(p, 0);
		delete(p, 0);
	}

	public static unsafe void isl(fb.CNode* p) {
		isw(p, 0);
		delete(p, 0);
	}

	public static unsafe void ism(fa.CBucket* p) {
		isx(p, 0);
		delete(p, 0);
	}

	public static unsafe void isn(fb.CBucket* p) {
		isy(p, 0);
		delete(p, 0);
	}

	public static unsafe void* iso(bk* c, uint e) {
		// Teardown always runs. Bit 0 of e also asks for the block itself to be deleted, and c is
		// returned in both cases.
		itb(c);
		if ((e & 1) != 0) {
			delete(c);
		}

		return c;
	}

	public static unsafe void* isp(bm* c, uint e) {
		itc(c);
		if ((e & 1) != 0) {
			delete(c);
		}

		return c;
	}

	public static unsafe void* isq(PAPER_TYPE_HEAD* c, uint e) {
		isz(c);
		if ((e & 1) != 0) {
			delete(c);
		}

		return c;
	}

	public static unsafe void* isr(CXmlHelper* c, uint e) {
		idr(c);
		if ((e & 1) != 0) {
			delete(c);
		}

		return c;
	}

	public static unsafe void* iss(PAPER_TYPE_FONT* c, uint e) {
		ita(c);
		if ((e & 1) != 0) {
			delete(c);
		}

		return c;
	}

	public static unsafe void* ist(kb* c, uint e) {
		fib(c);
		if ((e & 1) != 0) {
			delete(c);
		}

		return c;
	}

	public static unsafe void* isu(xl* c, uint e) {
		itd(c);
		if ((e & 1) != 0) {
			delete(c);
		}

		return c;
	}

	public static unsafe void* isv(fa.CNode* c, uint e) {
		ith(c);
		if ((e & 1) != 0) {
			delete(c);
		}

		return c;
	}

	public static unsafe void* isw(fb.CNode* c, uint e) {
		iti(c);
		if ((e & 1) != 0) {
			delete(c);
		}

		return c;
	}

	public static unsafe void* isx(fa.CBucket* c, uint e) {
		ilz(c);
		if ((e & 1) != 0) {
			delete(c);
		}

		return c;
	}

	public static unsafe void* isy(fb.CBucket* c, uint e) {
		imj(c);
		if ((e & 1) != 0) {
			delete(c);
		}

		return c;
	}

	public static unsafe void ita(PAPER_TYPE_FONT* c) {
		// Font teardown is the teardown of the an object at the start of the structure.
		dci((an*)c);
	}

	public static unsafe void itb(bk* c) {
		// bk and bm share their layout with fa and fb, so their teardown is the hash-table
		// teardown of those types.
		iki((fa*)c);
	}

	public static unsafe void itc(bm* c) {
		ikk((fb*)c);
	}

	public static unsafe void itd(xl* c) {
		itl(c);
	}

	public static unsafe an* itf(xm* c) {
		return (an*)c;
	}

	public static unsafe IPaperType** itg(xm* c) {
		return (IPaperType**)((ulong)c + (ulong)4);
	}

	public static unsafe void itl(xl* c) {
		// A zero array pointer means the array is already released. Clearing it after the free
		// makes a second call do nothing.
		if (*(int*)c != 0) {
			// Destroys the count stored at offset 8 of elements before iql frees their block.
			itm((an*)*(int*)c, *(int*)((ulong)c + (ulong)8));
			iql((an*)*(int*)c);
			*(int*)c = 0;
		}
	}

	/// <summary>
	/// Walks n 4-byte elements and tears each down with flag 0. Elements are not deleted one by
	/// one, because their block is freed as a whole by the caller. For n of zero or less, nothing
	/// happens.
	/// </summary>
	public static unsafe void itm(an* p, int n) {
		int temp1;
		an* temp2;
		while (true) {
			temp1 = n;
			n = n - 1;
			if (temp1 <= 0) {
				break;
			}

			temp2 = p;
			p = (an*)((ulong)p + (ulong)4);
			itn(temp2, 0);
		}
	}

	public static unsafe void* itn(an* c, uint e) {
		dci(c);
		if ((e & 1) != 0) {
			delete(c);
		}

		return c;
	}

	[SpecialName]
	public static unsafe PAPER_TYPE_FONT* iuu(PAPER_TYPE_FONT* c) {
		dch((an*)c);
		return c;
	}

	[SpecialName]
	public static unsafe xh* iir(xh* c, PAPER_TYPE_FONT* handle) {
		*(int*)c = (int)handle;
		ikx(c);
		return c;
	}

	[SpecialName]
	public static unsafe xh* iuy(xh* c, xh* r) {
		// ikw runs on the currently held value before it is overwritten with r's value; ikx then
		// runs on the new one.
		ikw(c);
		*(int*)c = *(int*)r;
		ikx(c);
		return c;
	}

	public static unsafe PAPER_TYPE_FONT* iuz(xh* c) {
		return (PAPER_TYPE_FONT*)*(int*)c;
	}

	public static unsafe void ivg(Scribble.CBox* c) {
	}

	public static unsafe void ivh(Scribble.CBox* c) {
	}

	public static unsafe void ivi(Scribble.CBox* c, IStream* pIStream) {
	}

	public static unsafe int ivj(Scribble.CBox* c) {
		return *(int*)((ulong)c + (ulong)4);
	}

	public static unsafe tagRECT* ivk(Scribble.CBox* c) {
		// Returns the address of the rectangle embedded at offset 12, not a copy, so writes
		// through it change the box.
		return (tagRECT*)((ulong)c + (ulong)12);
	}

	public static unsafe void ivl(Scribble.CBox* c, Scribble.CPage* pPage) {
		*(int*)((ulong)c + (ulong)8) = (int)pPage;
	}

	public static unsafe int ivm(Scribble.CBox* c) {
		int n = 0;
		return n;
	}

	public static unsafe an* ivr(Scribble.CTextBox.CTextRange* c, an* e) {
		uint temp1 = 0;
		// Copies c into e through dch and returns e.
		dch(e, (an*)c);
		temp1 |= 1;
		return e;
	}

	public static unsafe ib* ivs(Scribble.CTextBox.CTextRange* c) {
		return jba((jf*)((ulong)c + (ulong)4));
	}

	public static unsafe ia* ivt(Scribble.CTextBox.CTextRange* c) {
		return jbd((jg*)((ulong)c + (ulong)8));
	}

	public static unsafe int ivu(Scribble.CTextBox.CTextRange* c) {
		return dco((an*)c);
	}

	public static unsafe int ivv(Scribble.CTextBox* c) {
		// Yields 1 only when dco on the an at offset 40 reports exactly 1; ivw below returns that
		// same value minus one.
		return (dco((an*)((ulong)c + (ulong)40)) == 1) ? 1 : 0;
	}

	public static unsafe int ivw(Scribble.CTextBox* c) {
		return dco((an*)((ulong)c + (ulong)40)) - 1;
	}

	public static unsafe int ivx(Scribble.CTextBox* c) {
		// Element count of the jd array at offset 68.
		return jas((jd*)((ulong)c + (ulong)68));
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool iwc(uint c, uint* pcsType) {
		int temp1;
		// A -1 entry compares as 0xFFFFFFFF, larger than any other c, and so ends the scan. c =
		// 0xFFFFFFFF could never be stopped that way, so it is rejected up front.
		if (c == 0xFFFFFFFF) {
			temp1 = 0;
		}
		else {
			while (true) {
				if ((uint)(*(int*)pcsType) > c) {
					temp1 = 0;
					break;
				}

				pcsType = (uint*)((ulong)pcsType + (ulong)4);
				if ((uint)(*(int*)pcsType) >= c) {
					temp1 = 1;
					break;
				}

				pcsType = (uint*)((ulong)pcsType + (ulong)4);
			}
		}

		return temp1 != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool iwd(uint* pcsType) {
		// True when the entry is -1 (0xFFFFFFFF), the value that ends iwc's scan.
		byte temp1 = (byte)((*(int*)pcsType == -1) ? 1 : 0);
		return temp1 != 0;
	}

	/// <summary>
	/// Trims pEnd so the span [pStart, pEnd) holds whole UTF-16 units and does not end with a lone
	/// high surrogate. For example, pStart 0x100 and pEnd 0x107 gives 0x106. If the unit at 0x104
	/// is 0xD83D (masked with 0xFC00 it equals 0xD800), 0x104 is returned.
	/// </summary>
	public static unsafe byte* iwe(byte* pStart, byte* pEnd) {
		byte* temp1 = pEnd;
		if ((((ulong)temp1 - (ulong)pStart) & 1) != 0) {
			temp1 = (byte*)((ulong)temp1 - (ulong)1);
		}

		if ((ulong)temp1 > (ulong)pStart && (*(ushort*)((ulong)temp1 - (ulong)2) & 64512) == 55296) {
			temp1 = (byte*)((ulong)temp1 - (ulong)2);
		}

		return temp1;
	}

	/// <summary>
	/// Writes code point c as UTF-16 at pb and returns the byte count. With pb null it only
	/// measures, so callers can size a buffer first.
	/// </summary>
	public static unsafe uint iwf(uint c, byte* pb) {
		int temp1;
		if (c < 55296 || (c >= 56576 && c < 65536)) {
			if (pb != null) {
				*(ushort*)pb = (ushort)c;
			}

			temp1 = 2;
		}
		else if (c < 1048576) {
			if (pb != null) {
				*(ushort*)pb = (ushort)((ushort)((c - 65536) >> 10) | 55296);
				*(ushort*)((ulong)pb + (ulong)2) = (ushort)((ushort)c & 1023 | 56320);
			}

			temp1 = 4;
		}
		else {
			// Code points of 0x100000 or more are replaced by U+FFFD in one 2-byte unit.
			if (pb != null) {
				*(ushort*)pb = (ushort)0xFFFD;
			}

			temp1 = 2;
		}

		return (uint)temp1;
	}

	public static uint iwg(uint l) {
		// Only ASCII a–z (97–122) are uppercased by subtracting 32, for example 113 'q' becomes 81
		// 'Q'. Every other value passes through unchanged.
		return (l >= 97 && l <= 122) ? l - 32 : l;
	}

	[SpecialName]
	public static unsafe Scribble.CTextBox.FONT* ixk(Scribble.CTextBox.FONT* c) {
		// Constructs the an object embedded at offset 80 of the font.
		dch((an*)((ulong)c + (ulong)80));
		return c;
	}

	public static unsafe void ixt(Scribble.CTextBox* c) {
	}

	public static unsafe void ixu(Scribble.CTextBox* c) {
		*(sbyte*)((ulong)c + (ulong)36) = 0;
		iya(c);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool ixv(INKPLUSFONT* tFont1, INKPLUSFONT* tFont2) {
		int temp1;
		// Fonts match when their names compare equal ignoring case through wcsicmp and the float
		// at 64 and the ints at 68 and 72 are identical. The float test is exact equality, so NaN
		// sizes never match.
		if (wcsicmp((ushort*)tFont1, (ushort*)tFont2) == 0 && *(float*)((ulong)tFont1 + (ulong)64) == *(float*)((ulong)tFont2 + (ulong)64) && *(int*)((ulong)tFont1 + (ulong)68) == *(int*)((ulong)tFont2 + (ulong)68) && *(int*)((ulong)tFont1 + (ulong)72) == *(int*)((ulong)tFont2 + (ulong)72)) {
			temp1 = 1;
		}
		else {
			temp1 = 0;
		}

		byte temp2 = (byte)temp1;
		return temp2 != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool ixy(Scribble.CTextBox* c) {
		int temp1 = 0;
		// The count is read again on each pass. An empty paragraph array gives false.
		for (int n = 0; n < jak((ia*)((ulong)c + (ulong)56)); n = n + 1) {
			if (*(int*)((ulong)jbh(kva((ia*)((ulong)c + (ulong)56), n)) + (ulong)8) != 0) {
				temp1 = 1;
				break;
			}
		}

		return temp1 != 0;
	}

	public static unsafe void ixz(Scribble.CTextBox* c, [MarshalAs(UnmanagedType.U1)] bool bSuspend) {
		// The byte at offset 100 is a plain suspend flag, not a counter. Clearing it runs the
		// deferred iya once, and two suspends are undone by a single resume.
		if (*(byte*)((ulong)c + (ulong)100) != 0 && !bSuspend) {
			*(sbyte*)((ulong)c + (ulong)100) = 0;
			iya(c);
		}
		else {
			*(bool*)((ulong)c + (ulong)100) = bSuspend;
		}
	}

	/// <summary>
	/// Maps cpCursor to a font-run index by adding run lengths until a run's end passes the cursor,
	/// and writes the offset within that run. For example, lengths {5,3,4} with cp 6 give index 1
	/// and offset 1. A cursor past the end stops at the last run, so cp 20 gives index 2 and offset
	/// 12. An empty array gives index 0 and offset cpCursor.
	/// </summary>
	public static unsafe int iyf(Scribble.CTextBox* c, int cpCursor, int* pcpFont) {
		int temp1;
		int cpSum = 0;
		for (temp1 = 0; temp1 < jad((ib*)((ulong)c + (ulong)44)); temp1 = temp1 + 1) {
			if (cpCursor < (cpSum + *(int*)jbk(kux((ib*)((ulong)c + (ulong)44), temp1))) || temp1 == jad((ib*)((ulong)c + (ulong)44)) - 1) {
				break;
			}

			cpSum = cpSum + *(int*)jbk(kux((ib*)((ulong)c + (ulong)44), temp1));
		}

		if (pcpFont != null) {
			*(int*)pcpFont = cpCursor - cpSum;
		}

		return temp1;
	}

	/// <summary>
	/// Same search as iyf over the paragraph array at offset 56, using the int at offset 0 of each
	/// PARA as its length.
	/// </summary>
	public static unsafe int iyg(Scribble.CTextBox* c, int cpCursor, int* pcpPara) {
		int temp1;
		int cpSum = 0;
		for (temp1 = 0; temp1 < jak((ia*)((ulong)c + (ulong)56)); temp1 = temp1 + 1) {
			if (cpCursor < (cpSum + *(int*)jbh(kva((ia*)((ulong)c + (ulong)56), temp1))) || temp1 == jak((ia*)((ulong)c + (ulong)56)) - 1) {
				break;
			}

			cpSum = cpSum + *(int*)jbh(kva((ia*)((ulong)c + (ulong)56), temp1));
		}

		if (pcpPara != null) {
			*(int*)pcpPara = cpCursor - cpSum;
		}

		return temp1;
	}

	/// <summary>
	/// Sums the int at offset 0 of the first nLine LINE entries. For example, {12,14,12} with nLine
	/// 2 gives 26, and nLine 0 gives 0. There is no bound check against the line count.
	/// </summary>
	public static unsafe int iyh(Scribble.CTextBox* c, int nLine) {
		int temp1;
		int yOffset = 0;
		for (temp1 = 0; temp1 < nLine; temp1 = temp1 + 1) {
			yOffset = yOffset + *(int*)jbo(kvd((jd*)((ulong)c + (ulong)68), temp1));
		}

		return yOffset;
	}

	public static unsafe int iys(CNoteData* c, HDC__* hdc, tagRECT* rcBox1, tagRECT* rcBox2, int eAspect, int nPage) {
		// Forwards to iwz, treating the note data as an ic.
		int nDx = iwz((ic*)c, hdc, rcBox1, rcBox2, eAspect, nPage);
		return nDx;
	}

	public static unsafe an* ktz(an* c, ushort* ch) {
		// Forwards to kua with a third argument of 1.
		an* temp1 = kua(c, ch, 1);
		return temp1;
	}

	[SpecialName]
	public static unsafe dn* iyv(dn* c, HDC__* hdc, float fltScale) {
		// These constructors set up the base part through hdu or hdw with the device context and
		// scale, then return c.
		hdu((fc*)c, hdc, fltScale);
		return c;
	}

	public static unsafe int iyw(dn* c, int n) {
		int temp1 = jcy((fc*)c, n);
		return temp1;
	}

	[SpecialName]
	public static unsafe dp* iyx(dp* c, HDC__* hdc, float fltScale) {
		hdw((fd*)c, hdc, fltScale);
		return c;
	}

	public static unsafe int iyy(dp* c, int n) {
		int temp1 = jcz((fd*)c, n);
		return temp1;
	}

	public static unsafe int iyz(dr* c, int n) {
		int temp1 = jda((fd*)c, n);
		return temp1;
	}

	[SpecialName]
	public static unsafe yk* iza(yk* c) {
		*(int*)c = 0;
		return c;
	}

	public static unsafe void izb(yk* c) {
		izc(c);
	}

	public static unsafe void izc(yk* c) {
		// jgj runs only when jgi returns 0. The slot is cleared either way, so a repeated call
		// does nothing.
		if (*(int*)c != 0) {
			if (jgi(*(int*)c) == 0) {
				jgj(*(int*)c);
			}

			*(int*)c = 0;
		}
	}

	public static unsafe void izd(tt* c) {
		// Runs hea before hdz.
		hea(c);
		hdz(c);
	}

	public static unsafe tagRECT* ize(tt* c, tagRECT* rValue) {
		// Passes jdc(c) as the position to jdb.
		tagRECT* temp1 = jdb(c, jdc(c), rValue);
		return temp1;
	}

	public static unsafe int izf(tt* c) {
		return *(int*)((ulong)c + (ulong)8);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool izg(tt* c) {
		byte temp1 = (byte)((*(int*)((ulong)c + (ulong)8) == 0) ? 1 : 0);
		// True when the count at offset 8 is zero.
		return temp1 != 0;
	}

	public static unsafe tagRECT* izh(tt* c, int nIndex) {
		// Rectangles are 16 bytes apart, for example nIndex 2 gives base+32.
		return (tagRECT*)(*(int*)c + nIndex * 16);
	}

	[SpecialName]
	public static unsafe hv* eab(hv* c) {
		eff((jb*)c);
		return c;
	}

	[SpecialName]
	public static unsafe hv* izi(hv* c, hv* r) {
		// efd runs on r's held value before jdd copies it into c.
		efd(*(int*)r);
		jdd((jb*)c, *(int*)r);
		return c;
	}

	[SpecialName]
	public static unsafe hz* eah(hz* c) {
		*(int*)c = 0;
		return c;
	}

	public static unsafe void izj(hz* c) {
		izl(c);
	}

	[SpecialName]
	public static unsafe hz* izk(hz* c, jy* handle) {
		// The current value is released through izl before the new handle is stored; efj then runs
		// on the new value.
		izl(c);
		*(int*)c = (int)handle;
		efj(c);
		return c;
	}

	[SpecialName]
	public static unsafe hz* izk(hz* c, hz* r) {
		izl(c);
		*(int*)c = *(int*)r;
		efj(c);
		return c;
	}

	public static unsafe void izl(hz* c) {
		if (*(int*)c != 0) {
			if (jgk(*(int*)c) == 0) {
				jgl(*(int*)c);
			}

			*(int*)c = 0;
		}
	}

	public static unsafe jy* izm(hz* c) {
		return (jy*)*(int*)c;
	}

	[SpecialName]
	public static unsafe jc* izn(jc* c) {
		jde(c);
		return c;
	}

	public static unsafe void izo(jc* c) {
		jdf(c);
	}

	public static unsafe hx* izp(jc* c, hx* rValue) {
		// Uses the end pointer from izt, so the position is the one just past the last element.
		hx* temp1 = izq(c, izt(c), rValue);
		return temp1;
	}

	public static unsafe hx* izq(jc* c, int nPos, hx* rValue) {
		// Turns the index into base + nPos*4 (nPos 3 gives base+12) and calls the pointer
		// overload.
		hx* temp1 = izq(c, (hx*)((ulong)izs(c) + (ulong)nPos * 4), rValue);
		return temp1;
	}

	public static unsafe hx* izr(jc* c, int nIndex) {
		return (hx*)(*(int*)c + nIndex * 4);
	}

	public static unsafe hx* kuw(jc* c, int nIndex) {
		return (hx*)(*(int*)c + nIndex * 4);
	}

	public static unsafe hx* izs(jc* c) {
		return (hx*)*(int*)c;
	}

	public static unsafe hx* izt(jc* c) {
		// End pointer is base + count*4, for example a count of 5 gives base+20.
		return (hx*)(*(int*)c + *(int*)((ulong)c + (ulong)8) * 4);
	}

	[SpecialName]
	public static unsafe hx* izu(hx* c) {
		*(int*)c = 0;
		return c;
	}

	[SpecialName]
	public static unsafe hx* izu(hx* c, Scribble.CBox* handle) {
		*(int*)c = (int)handle;
		// jdh runs after the handle is stored, on the new value.
		jdh(c);
		return c;
	}

	[SpecialName]
	public static unsafe hx* izu(hx* c, hx* r) {
		*(int*)c = *(int*)r;
		jdh(c);
		return c;
	}

	public static unsafe void izv(hx* c) {
		jdg(c);
	}

	[SpecialName]
	public static unsafe hx* izw(hx* c, Scribble.CBox* handle) {
		// jdg runs on the old value before the new handle replaces it.
		jdg(c);
		*(int*)c = (int)handle;
		jdh(c);
		return c;
	}

	public static unsafe Scribble.CBox* izx(hx* c) {
		return (Scribble.CBox*)*(int*)c;
	}

	public static unsafe Scribble.CBox* izy(hx* c) {
		return (Scribble.CBox*)*(int*)c;
	}

	[SpecialName]
	public static unsafe ib* izz(ib* c) {
		jdi(c);
		return c;
	}

	public static unsafe ji* jaa(ib* c, ji* rValue) {
		ji* temp1 = jab(c, kuz(c), rValue);
		return temp1;
	}

	public static unsafe ji* jab(ib* c, int nPos, ji* rValue) {
		ji* temp1 = jab(c, (ji*)((ulong)kuy(c) + (ulong)nPos * 4), rValue);
		return temp1;
	}

	public static unsafe int jac(ib* c, int nPos, int nLen) {
		// Converts the index range [nPos, nPos+nLen) to element pointers, calls the pointer
		// overload, and turns the returned pointer back into an index. For example, base 0x1000
		// and result 0x100C give (0xC >> 2) = 3.
		ulong temp1 = ((ulong)jac(c, (ji*)((ulong)kuy(c) + (ulong)nPos * 4), (ji*)((ulong)kuy(c) + (ulong)(nPos * 4 + nLen * 4))) - (ulong)kuy(c)) >> 2;
		return (int)temp1;
	}

	public static unsafe int jad(ib* c) {
		return *(int*)((ulong)c + (ulong)8);
	}

	public static unsafe ji* jae(ib* c, int nIndex) {
		return (ji*)(*(int*)c + nIndex * 4);
	}

	public static unsafe ji* kux(ib* c, int nIndex) {
		return (ji*)(*(int*)c + nIndex * 4);
	}

	public static unsafe ji* jaf(ib* c) {
		return (ji*)*(int*)c;
	}

	public static unsafe ji* jag(ib* c) {
		// End pointer, base + count*4.
		return (ji*)(*(int*)c + *(int*)((ulong)c + (ulong)8) * 4);
	}

	[SpecialName]
	public static unsafe ia* jah(ia* c) {
		jdj(c);
		return c;
	}

	public static unsafe jh* jai(ia* c, jh* rValue) {
		// Uses the end position from kvc.
		jh* temp1 = jaj(c, kvc(c), rValue);
		return temp1;
	}

	public static unsafe jh* jaj(ia* c, int nPos, jh* rValue) {
		// Index-to-pointer form of jaj, using stride 4 from kvb's base.
		jh* temp1 = jaj(c, (jh*)((ulong)kvb(c) + (ulong)nPos * 4), rValue);
		return temp1;
	}

	public static unsafe int jak(ia* c) {
		return *(int*)((ulong)c + (ulong)8);
	}

	public static unsafe jh* jal(ia* c, int nIndex) {
		return (jh*)(*(int*)c + nIndex * 4);
	}

	public static unsafe jh* kva(ia* c, int nIndex) {
		return (jh*)(*(int*)c + nIndex * 4);
	}

	public static unsafe jh* jam(ia* c) {
		return (jh*)*(int*)c;
	}

	public static unsafe jh* jan(ia* c) {
		return (jh*)(*(int*)c + *(int*)((ulong)c + (ulong)8) * 4);
	}

	[SpecialName]
	public static unsafe jd* jao(jd* c) {
		jdk(c);
		return c;
	}

	public static unsafe void jap(jd* c) {
		jdl(c);
	}

	public static unsafe void jaq(jd* c) {
		// Runs jdl and then jdk.
		jdl(c);
		jdk(c);
	}

	public static unsafe jj* jar(jd* c, jj* rValue) {
		// Uses the end position from kve.
		jj* temp1 = jdm(c, kve(c), rValue);
		return temp1;
	}

	public static unsafe int jas(jd* c) {
		return *(int*)((ulong)c + (ulong)8);
	}

	public static unsafe jj* jat(jd* c, int nIndex) {
		return (jj*)(*(int*)c + nIndex * 4);
	}

	public static unsafe jj* kvd(jd* c, int nIndex) {
		return (jj*)(*(int*)c + nIndex * 4);
	}

	public static unsafe jj* jau(jd* c) {
		return (jj*)*(int*)c;
	}

	public static unsafe jj* jav(jd* c) {
		return (jj*)(*(int*)c + *(int*)((ulong)c + (ulong)8) * 4);
	}

	public static unsafe void jaw(je* c) {
		goy(c);
		gox(c);
	}

	public static unsafe int* jax(je* c, int* rValue) {
		// Uses the end pointer from jay, which is base + count*4.
		int* temp1 = jdn(c, jay(c), rValue);
		return temp1;
	}

	public static unsafe int* jay(je* c) {
		return (int*)(*(int*)c + *(int*)((ulong)c + (ulong)8) * 4);
	}

	[SpecialName]
	public static unsafe jf* jaz(jf* c, ib* handle) {
		*(int*)c = (int)handle;
		// efl runs after the handle is stored.
		efl(c);
		return c;
	}

	public static unsafe ib* jba(jf* c) {
		return (ib*)*(int*)c;
	}

	public static unsafe ib* jbb(jf* c) {
		return (ib*)*(int*)c;
	}

	[SpecialName]
	public static unsafe jg* jbc(jg* c, ia* handle) {
		*(int*)c = (int)handle;
		efn(c);
		return c;
	}

	public static unsafe ia* jbd(jg* c) {
		return (ia*)*(int*)c;
	}

	public static unsafe ia* jbe(jg* c) {
		return (ia*)*(int*)c;
	}

	[SpecialName]
	public static unsafe jh* jbf(jh* c, Scribble.CTextBox.PARA* handle) {
		*(int*)c = (int)handle;
		// Each of these holders stores its handle in the first slot and then runs its own hook on
		// the new value.
		jdo(c);
		return c;
	}

	public static unsafe Scribble.CTextBox.PARA* jbg(jh* c) {
		return (Scribble.CTextBox.PARA*)*(int*)c;
	}

	public static unsafe Scribble.CTextBox.PARA* jbh(jh* c) {
		return (Scribble.CTextBox.PARA*)*(int*)c;
	}

	[SpecialName]
	public static unsafe ji* jbi(ji* c, Scribble.CTextBox.FONT* handle) {
		*(int*)c = (int)handle;
		jdp(c);
		return c;
	}

	public static unsafe Scribble.CTextBox.FONT* jbj(ji* c) {
		return (Scribble.CTextBox.FONT*)*(int*)c;
	}

	public static unsafe Scribble.CTextBox.FONT* jbk(ji* c) {
		return (Scribble.CTextBox.FONT*)*(int*)c;
	}

	[SpecialName]
	public static unsafe jj* jbl(jj* c, Scribble.CTextBox.LINE* handle) {
		*(int*)c = (int)handle;
		jdr(c);
		return c;
	}

	public static unsafe void jbm(jj* c) {
		jdq(c);
	}

	public static unsafe Scribble.CTextBox.LINE* jbn(jj* c) {
		return (Scribble.CTextBox.LINE*)*(int*)c;
	}

	public static unsafe Scribble.CTextBox.LINE* jbo(jj* c) {
		return (Scribble.CTextBox.LINE*)*(int*)c;
	}

	public static unsafe jv* kui(ic* c, int nIndex) {
		// Element at base + nIndex*4, with no range check.
		return (jv*)(*(int*)c + nIndex * 4);
	}

	public static unsafe IInkStrokes* jbp(jo* c) {
		// Hands back the held pointer and refills the slot with ejc's result, so the holder no
		// longer refers to the returned value.
		IInkStrokes* temp1 = (IInkStrokes*)(*(int*)c);
		*(int*)c = ejc();
		return temp1;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool jbq(jy* c) {
		// True when the int at offset 8 is zero.
		byte temp1 = (byte)((*(int*)((ulong)c + (ulong)8) == 0) ? 1 : 0);
		return temp1 != 0;
	}

	[SpecialName]
	public static unsafe jv* ejd(jv* c, Scribble.CPage* handle) {
		*(int*)c = (int)handle;
		// ejs runs after the page handle is stored.
		ejs(c);
		return c;
	}

	public static unsafe IPaperElement* jbr(kc* c) {
		return (IPaperElement*)*(int*)c;
	}

	public static unsafe IPaperElementBox* jbs(mz* c) {
		return (IPaperElementBox*)*(int*)c;
	}

	[SpecialName]
	public static unsafe yl* jbt(yl* c, Scribble.CTextBox.CTextRange* handle) {
		*(int*)c = (int)handle;
		// jdt runs after the range handle is stored.
		jdt(c);
		return c;
	}

	public static unsafe void jbu(yl* c) {
		jds(c);
	}

	public static unsafe Scribble.CTextBox.CTextRange* jbv(yl* c) {
		return (Scribble.CTextBox.CTextRange*)*(int*)c;
	}

	[SpecialName]
	public static unsafe yo* jbw(yo* c) {
		*(int*)c = 0;
		return c;
	}

	public static unsafe void jbx(yo* c) {
		// Release is delegated to jdu.
		jdu(c);
	}
}
