/*
 * Static helpers that work on raw 32-bit memory layouts, each reading and writing fields at fixed
 * byte offsets of the object passed as self. Several growable arrays share one layout: a data
 * pointer at +0, a capacity at +4 and an element count at +8. The grow routines (fva, gdy, gea,
 * gen, gep) reallocate to a power of two; the insert routines (gcx, gda, gei, gel) shift the tail
 * and fill the gap; the clear routines destroy elements before freeing the block. Shared handles
 * keep a counter 8 bytes before the stored pointer: the add-ref helpers raise it, and the release
 * helpers lower it and destroy the object when the decrement reports zero. Other helpers compare
 * variant values, slice a UTF-16 string, hash a key and set up iterators, query expressions and a
 * parser input buffer.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Garviria.Ink;
using Garviria.PlugIn;
using Microsoft.VisualC;

internal class Module
{
	/// <summary>
	/// Makes the array at self able to hold nLen 4-byte entries. It does nothing when a buffer
	/// exists and nLen fits the capacity at +4. Otherwise the new capacity is the smallest power of
	/// two above max(nLen, count), with a minimum of 16. For example, nLen 15 gives 16, nLen 16 or
	/// 31 gives 32, and nLen 32 gives 64. The count entries are copied, the old block goes to fuv,
	/// and the new pointer and capacity are stored. The count itself is not changed.
	/// </summary>
	public static unsafe void fva(ui* self, int nLen)
	{
		// A null buffer forces an allocation even for a small nLen, so the first call on an empty
		// array yields 16 slots.
		if (*(int*)self == 0 || nLen > *(int*)((nint)self + 4))
		{
			int count = *(int*)((nint)self + 8);
			// The array never shrinks below the current element count, so every existing entry
			// fits in the new block.
			if (nLen <= count)
			{
				nLen = count;
			}
			int rest = nLen >> 4;
			int bits = 0;
			if (rest != 0)
			{
				do
				{
					rest = (int)((uint)rest >> 1);
					bits++;
				}
				while (rest != 0);
			}
			// The shift count is bits + 4, because + binds tighter than <<.
			nLen = 1 << bits + 4;
			tx.CBucket** buffer = (tx.CBucket**)Module.ive((uint)(nLen << 2), 0u);
			// Only count*4 bytes are copied; the remaining slots of the new block stay as ive
			// returned them.
			memcpy(buffer, *(int*)self, (uint)(*(int*)((nint)self + 8) << 2));
			uint oldBuffer = (uint)(*(int*)self);
			if (oldBuffer != 0u)
			{
				Module.fuv(oldBuffer);
			}
			*(int*)self = (int)buffer;
			*(int*)((nint)self + 4) = nLen;
		}
	}

	/// <summary>
	/// Passes the member at offset 12 of the node to ftf.
	/// </summary>
	public static unsafe void fvb(tv.CNode* self)
	{
		tv.CNode* value = (tv.CNode*)((nint)self + 12);
		Module.ftf((ud*)value);
	}

	/// <summary>
	/// Passes the member at offset 12 of the node to dsi.
	/// </summary>
	public static unsafe void fvc(tx.CNode* self)
	{
		tx.CNode* value = (tx.CNode*)((nint)self + 12);
		Module.dsi((dq*)value);
	}

	/// <summary>
	/// Stops the timer. When the start value at +0 is nonzero, fvw(self) minus that start is added
	/// to the running total at +8 and the start is zeroed. A second call without a new start
	/// therefore adds nothing.
	/// </summary>
	public static unsafe void fvx(CWxHighResolutionTimer* self)
	{
		if (*(long*)self != 0L)
		{
			*(long*)((nint)self + 8) += (long)Module.fvw(self) - *(long*)self;
			*(long*)self = 0L;
		}
	}

	public static unsafe void fvy(CWxHighResolutionTimer* self)
	{
	}

	/// <summary>
	/// Reads the timer pointer held at +0 and stops that timer through fvx.
	/// </summary>
	public static unsafe void fvz(CWxHighResolutionTimerStartStop* self)
	{
		Module.fvx((CWxHighResolutionTimer*)(*(int*)self));
	}

	/// <summary>
	/// Resets the variant with itp, then stores dblVal through itl with type argument 5, and
	/// returns self so assignments can chain.
	/// </summary>
	[SpecialName]
	public static unsafe CWxVariant* eab(CWxVariant* self, double dblVal)
	{
		Module.itp((tagVARIANT*)self);
		Module.itl((tagVARIANT*)self, dblVal, 5);
		return self;
	}

	public static unsafe WXINTERFACEMAPENTRY* fwd(CObjFolder* self)
	{
		return Module.fwc();
	}

	public static unsafe WXINTERFACEMAPENTRY* fwf(CObjFolder.CResultset* self)
	{
		return Module.fwe();
	}

	/// <summary>
	/// Turns the three-way result of fwi into 0 or 1 according to nOperator. 32 gives 1 when fwi is
	/// negative, 33 when it is not positive, 34 when positive, 35 when not negative, 36 when zero
	/// and 37 when nonzero; any other operator yields 0. For example, fwi -1 with operator 33 gives
	/// 1, and with operator 34 gives 0.
	/// </summary>
	public static unsafe int fwh(CWxVariant* vt1, int nOperator, CWxVariant* vt2)
	{
		int result;
		switch (nOperator)
		{
		case 32:
			result = ((Module.fwi(vt1, vt2) >= 0) ? 0 : 1);
			break;
		case 33:
			result = ((Module.fwi(vt1, vt2) <= 0) ? 1 : 0);
			break;
		case 34:
			result = ((Module.fwi(vt1, vt2) > 0) ? 1 : 0);
			break;
		case 35:
			result = ((Module.fwi(vt1, vt2) < 0) ? 0 : 1);
			break;
		case 36:
			result = ((Module.fwi(vt1, vt2) != 0) ? 0 : 1);
			break;
		case 37:
			result = ((Module.fwi(vt1, vt2) == 0) ? 0 : 1);
			break;
		default:
			result = 0;
			break;
		}
		return result;
	}

	/// <summary>
	/// Orders two variants by the 16-bit type tag at their start. Tag 1 sorts before every other
	/// tag and equals another tag 1. So v1 tag 1 against v2 tag 3 gives -1, the reverse gives 1,
	/// and two tag-1 values give 0. Only when neither tag is 1 does itr compare the values.
	/// </summary>
	public static unsafe int fwi(CWxVariant* v1, CWxVariant* v2)
	{
		int result;
		if (*(ushort*)v1 == 1)
		{
			int order = 0;
			if (*(ushort*)v2 != 1)
			{
				// ~0 is -1, so v1 sorts first.
				order = ~order;
			}
			result = order;
		}
		else if (*(ushort*)v2 == 1)
		{
			result = 1;
		}
		else
		{
			result = Module.itr((tagVARIANT*)v1, (tagVARIANT*)v2);
		}
		return result;
	}

	/// <summary>
	/// Stores the folder pointer at +0, fhe(pFolder) at +4 and the cursor at +8, so fwp runs with
	/// all three fields in place.
	/// </summary>
	[SpecialName]
	public static unsafe CObjFolder.CIterator* fwq(CObjFolder.CIterator* self, CInode* pFolder, uint dwCursor)
	{
		*(int*)self = (int)pFolder;
		*(int*)((nint)self + 4) = (int)Module.fhe(pFolder);
		*(int*)((nint)self + 8) = (int)dwCursor;
		Module.fwp(self);
		return self;
	}

	/// <summary>
	/// Advances the cursor at +8 by the 16-bit step at +12, reading the step left from the previous
	/// fwp call, then runs fwp from the new position.
	/// </summary>
	public static unsafe void fws(CObjFolder.CIterator* self)
	{
		*(int*)((nint)self + 8) += (int)(*(ushort*)((nint)self + 12));
		Module.fwp(self);
	}

	/// <summary>
	/// Replaces the list handle at +12. The old handle is released through gbo, which also zeroes
	/// the field; then pList is stored and gbp raises its count.
	/// </summary>
	public static unsafe void fwv(CObjFolder.CResultset* self, hm* pList)
	{
		CObjFolder.CResultset* list = (CObjFolder.CResultset*)((nint)self + 12);
		Module.gbo((wa*)list);
		*(int*)list = (int)pList;
		Module.gbp((wa*)list);
	}

	/// <summary>
	/// Sets the property name at +8 through eck and the operator code at +12. The variant at +16 is
	/// reset by itp before ito copies vtPropValue into it.
	/// </summary>
	public static unsafe void fxb(CObjFolder.CQueryProcessor.CCompExpr* self, dq* strPropName, int nOperator, CWxVariant* vtPropValue)
	{
		Module.eck((dq*)((nint)self + 8), strPropName);
		*(int*)((nint)self + 12) = nOperator;
		CObjFolder.CQueryProcessor.CCompExpr* value = (CObjFolder.CQueryProcessor.CCompExpr*)((nint)self + 16);
		Module.itp((tagVARIANT*)value);
		Module.ito((tagVARIANT*)value, (tagVARIANT*)vtPropValue);
	}

	/// <summary>
	/// Clears the members: the array at +4 through fzs, which frees it and zeroes its fields, +16
	/// through dsi, +20 through fzq, and the array at +24 through fzv.
	/// </summary>
	public static unsafe void fxp(CObjFolder.CQueryProcessor* self)
	{
		Module.fzs((wb*)((nint)self + 4));
		Module.dsi((dq*)((nint)self + 16));
		Module.fzq((lw*)((nint)self + 20));
		Module.fzv((lv*)((nint)self + 24));
	}

	/// <summary>
	/// Zeroes the five words at +4 through efh and the word at +24, so the object starts with no
	/// parser input and an empty +24 field.
	/// </summary>
	[SpecialName]
	public static unsafe vc* fxv(vc* self)
	{
		Module.efh((Prs.jr*)((nint)self + 4));
		*(int*)((nint)self + 24) = 0;
		return self;
	}

	public static unsafe void fxw(vc* self)
	{
		Module.dsi((dq*)((nint)self + 24));
	}

	public static unsafe void fyb(CObjProp* self)
	{
		Module.fbf((mq*)self);
	}

	public static unsafe void fyr(vp* self)
	{
		Module.gce((wc*)self);
	}

	/// <summary>
	/// Copies a range of the UTF-16 string self into target. nPos is clamped to 0..ebn(self), and a
	/// negative nCount means "to the end". The copy length is the smaller of the request and the
	/// characters after nPos. With length 10, nPos 3 and nCount -1 give 7 characters, nPos 3 and
	/// nCount 4 give 4, and nPos 12 clamps to 10 and gives 0.
	/// </summary>
	public static unsafe dq* fzc(dq* self, dq* target, int nPos, int nCount)
	{
		if (nPos <= 0)
		{
			nPos = 0;
		}
		if (nPos >= Module.ebn(self))
		{
			nPos = Module.ebn(self);
		}
		int requested;
		if (nCount < 0)
		{
			requested = Module.ebn(self);
		}
		else
		{
			requested = nCount;
		}
		int length;
		if (requested < Module.ebn(self) - nPos)
		{
			if (nCount < 0)
			{
				nCount = Module.ebn(self);
			}
			length = nCount;
		}
		else
		{
			length = Module.ebn(self) - nPos;
		}
		dq* result;
		// The whole string is copied with the dq overload of dqt. Any other range is built from a
		// pointer nPos*2 bytes into the character data at +0, at 2 bytes per character, plus the
		// length.
		if (nPos == 0 && length == Module.ebn(self))
		{
			Module.dqt(target, self);
			result = target;
		}
		else
		{
			Module.dqt(target, nPos * 2 + *(int*)self, length);
			result = target;
		}
		return result;
	}

	/// <summary>
	/// Runs fht on self, copies the word from other, then runs fhu on self.
	/// </summary>
	[SpecialName]
	public static unsafe sg* fzd(sg* self, sg* other)
	{
		Module.fht(self);
		*(int*)self = *(int*)other;
		Module.fhu(self);
		return self;
	}

	public static unsafe void fzf(vx* self)
	{
		Module.gbh((vk*)self);
	}

	public static unsafe void fzg(vm* self)
	{
		Module.fzi((uu*)self);
	}

	/// <summary>
	/// Copies the leading word from x, then constructs the member at +4 from y through fzj.
	/// </summary>
	[SpecialName]
	public static unsafe uu* fzh(uu* self, CPageMgr** x, ut* y)
	{
		*(int*)self = *(int*)x;
		Module.fzj((ut*)((nint)self + 4), y);
		return self;
	}

	public static unsafe void fzi(uu* self)
	{
		Module.fzk((ut*)((nint)self + 4));
	}

	/// <summary>
	/// Copies the leading word from x and builds the string at +4 from y with dqt.
	/// </summary>
	[SpecialName]
	public static unsafe ut* fzj(ut* self, uint* x, dq* y)
	{
		*(int*)self = *(int*)x;
		Module.dqt((dq*)((nint)self + 4), y);
		return self;
	}

	public static unsafe void fzk(ut* self)
	{
		Module.dsi((dq*)((nint)self + 4));
	}

	public static unsafe void fzm(vz* self)
	{
		Module.gbk((vg*)self);
	}

	public static unsafe void fzn(vi* self)
	{
		Module.gbm((vj*)((nint)self + 8));
	}

	public static unsafe void fzo(vj* self)
	{
		Module.gbm(self);
	}

	public static unsafe void fzp(lw* self)
	{
		Module.fzq(self);
	}

	public static unsafe void fzr(wb* self)
	{
		Module.gbr(self);
	}

	/// <summary>
	/// Unlike gbr alone, this also zeroes the data pointer, capacity and count. The array is left
	/// empty, and the next grow takes the null-buffer path.
	/// </summary>
	public static unsafe void fzs(wb* self)
	{
		Module.gbr(self);
		*(int*)self = 0;
		*(int*)((nint)self + 4) = 0;
		*(int*)((nint)self + 8) = 0;
	}

	/// <summary>
	/// Appends one copy of rValue. The insertion point is the end (data + count*4), so gcx moves no
	/// existing entries.
	/// </summary>
	public static unsafe dq* fzt(wb* self, dq* rValue)
	{
		int end = *(int*)((nint)self + 8) * 4 + *(int*)self;
		return Module.gcx(self, (dq*)end, rValue, 1);
	}

	public static unsafe void fzu(lv* self)
	{
		Module.gbs(self);
	}

	public static unsafe void fzv(lv* self)
	{
		Module.gbs(self);
		*(int*)self = 0;
		*(int*)((nint)self + 4) = 0;
		*(int*)((nint)self + 8) = 0;
	}

	/// <summary>
	/// Appends one copy for 8-byte elements, with the end at data + count*8.
	/// </summary>
	public static unsafe uv* fzw(lv* self, uv* rValue)
	{
		int end = *(int*)((nint)self + 8) * 8 + *(int*)self;
		return Module.gda(self, (uv*)end, rValue, 1);
	}

	/// <summary>
	/// Appends one copy of rValue at the end of the 4-byte array through edj.
	/// </summary>
	public static unsafe fb* fzx(hm* self, fb* rValue)
	{
		int end = *(int*)((nint)self + 8) * 4 + *(int*)self;
		return Module.edj(self, (fb*)end, rValue, 1);
	}

	[SpecialName]
	public static unsafe fb* ecg(fb* self)
	{
		*(int*)self = 0;
		return self;
	}

	/// <summary>
	/// Runs edl on the new handle and ecv on self before storing the new handle at +0.
	/// </summary>
	[SpecialName]
	public static unsafe fb* fzy(fb* self, Odb.IPropset* handle)
	{
		Module.edl(handle);
		Module.ecv((fo*)self);
		*(int*)self = (int)handle;
		return self;
	}

	/// <summary>
	/// Returns the raw handle at +0 without changing its count.
	/// </summary>
	public static unsafe Odb.IPropset* fzz(fb* self)
	{
		return (Odb.IPropset*)(*(int*)self);
	}

	public static unsafe void gaa(uv* self)
	{
		Module.dsi((dq*)self);
	}

	public static unsafe void gab(uw* self)
	{
		Module.gbt(self);
	}

	public static unsafe void gac(ux* self)
	{
		Module.gbv(self);
	}

	public static unsafe void gad(uy* self)
	{
		Module.gbx(self);
	}

	public static unsafe void gae(vb* self)
	{
		Module.gbz(self);
	}

	/// <summary>
	/// Zeroes all five 32-bit words of the structure.
	/// </summary>
	[SpecialName]
	public static unsafe Prs.jr* efh(Prs.jr* self)
	{
		*(int*)self = 0;
		*(int*)((nint)self + 4) = 0;
		*(int*)((nint)self + 8) = 0;
		*(int*)((nint)self + 12) = 0;
		*(int*)((nint)self + 16) = 0;
		return self;
	}

	public static unsafe void gaf(vd* self)
	{
		Module.gag(self);
	}

	public static unsafe void gai(uz* self)
	{
		Module.gcc(self);
	}

	public static unsafe void gal(ve* self)
	{
		Module.fte((tt*)self);
	}

	public static unsafe void gan(vl* self)
	{
		Module.fzi((uu*)self);
	}

	public static unsafe void gao(vn* self)
	{
		Module.gcd(self);
	}

	public static unsafe void gaq(vr* self)
	{
		Module.gcf(self);
	}

	/// <summary>
	/// Copies the word at +0 from other and copy-builds the string at +4 from other's string at +4.
	/// </summary>
	[SpecialName]
	public static unsafe ut* fzj(ut* self, ut* other)
	{
		*(int*)self = *(int*)other;
		Module.dqt((dq*)((nint)self + 4), (dq*)((nint)other + 4));
		return self;
	}

	/// <summary>
	/// Releases the handle at +0 and leaves a null handle alone. Otherwise the counter at the
	/// rounded address is decremented. When WxInterlockedAdd's return value minus one is zero, the
	/// object is destroyed with gfi and deleted. The field is zeroed either way, so a second call
	/// finds null and does nothing.
	/// </summary>
	public static unsafe void gbm(vj* self)
	{
		uint value = (uint)(*(int*)self);
		if (value != 0u)
		{
			// The mask clears the low three bits: a pointer 0x1010 gives counter address 0x1008,
			// and 0x100C gives 0x1000.
			if (Module.WxInterlockedAdd(value - 8u & 4294967288u, -1) - 1u == 0u)
			{
				int obj = *(int*)self;
				Module.gfi((CWxThreadManager.CThreadContext*)obj);
				Module.delete((void*)obj, null);
			}
			*(int*)self = 0;
		}
	}

	/// <summary>
	/// Add-ref counterpart of gbm: increments the same counter and skips a null handle.
	/// </summary>
	public static unsafe void gbn(vj* self)
	{
		uint value = (uint)(*(int*)self);
		if (value != 0u)
		{
			Module.WxInterlockedAdd(value - 8u & 4294967288u, 1);
		}
	}

	/// <summary>
	/// Uses the same release scheme as gbm, destroying the object with ecs when the decrement
	/// reports zero.
	/// </summary>
	public static unsafe void gbo(wa* self)
	{
		uint value = (uint)(*(int*)self);
		if (value != 0u)
		{
			if (Module.WxInterlockedAdd(value - 8u & 4294967288u, -1) - 1u == 0u)
			{
				int obj = *(int*)self;
				Module.ecs((CWxString*)obj);
				Module.delete((void*)obj, null);
			}
			*(int*)self = 0;
		}
	}

	/// <summary>
	/// Increments the counter 8 bytes before the handle, rounded down to 8, and skips null.
	/// </summary>
	public static unsafe void gbp(wa* self)
	{
		uint value = (uint)(*(int*)self);
		if (value != 0u)
		{
			Module.WxInterlockedAdd(value - 8u & 4294967288u, 1);
		}
	}

	public static unsafe void gbq(lw* self)
	{
		uint value = (uint)(*(int*)self);
		if (value != 0u)
		{
			Module.WxInterlockedAdd(value - 8u & 4294967288u, 1);
		}
	}

	/// <summary>
	/// Destroys the count elements at +8 with gcv, frees the block through gcw and nulls the data
	/// pointer. Capacity and count keep their values.
	/// </summary>
	public static unsafe void gbr(wb* self)
	{
		uint data = (uint)(*(int*)self);
		if (data != 0u)
		{
			Module.gcv((dq*)data, *(int*)((nint)self + 8));
			Module.gcw((dq*)(*(int*)self));
			*(int*)self = 0;
		}
	}

	/// <summary>
	/// Does the same for 8-byte elements, using gcy and gcz.
	/// </summary>
	public static unsafe void gbs(lv* self)
	{
		uint data = (uint)(*(int*)self);
		if (data != 0u)
		{
			Module.gcy((uv*)data, *(int*)((nint)self + 8));
			Module.gcz((uv*)(*(int*)self));
			*(int*)self = 0;
		}
	}

	public static unsafe void gbu(uw* self)
	{
		uint value = (uint)(*(int*)self);
		if (value != 0u)
		{
			Module.WxInterlockedAdd(value - 8u & 4294967288u, 1);
		}
	}

	public static unsafe void gbw(ux* self)
	{
		uint value = (uint)(*(int*)self);
		if (value != 0u)
		{
			Module.WxInterlockedAdd(value - 8u & 4294967288u, 1);
		}
	}

	public static unsafe void gby(uy* self)
	{
		uint value = (uint)(*(int*)self);
		if (value != 0u)
		{
			Module.WxInterlockedAdd(value - 8u & 4294967288u, 1);
		}
	}

	public static unsafe void gbz(vb* self)
	{
		uint value = (uint)(*(int*)self);
		if (value != 0u)
		{
			if (Module.WxInterlockedAdd(value - 8u & 4294967288u, -1) - 1u == 0u)
			{
				int obj = *(int*)self;
				Module.ecs((CWxString*)obj);
				Module.delete((void*)obj, null);
			}
			*(int*)self = 0;
		}
	}

	public static unsafe void gca(vb* self)
	{
		uint value = (uint)(*(int*)self);
		if (value != 0u)
		{
			Module.WxInterlockedAdd(value - 8u & 4294967288u, 1);
		}
	}

	/// <summary>
	/// Allocates 28 bytes and constructs a node from rValue through geb. If geb throws, constructed
	/// stays false and the finally block deletes the raw block. A null allocation returns null
	/// without construction.
	/// </summary>
	public static unsafe vk.CNode* gcg(vm* rValue)
	{
		vk.CNode* result;
		vk.CNode* node = (vk.CNode*)Module.@new(28u, null);
		bool constructed = false;
		try
		{
			if (node != null)
			{
				result = Module.geb(node, rValue);
				constructed = true;
			}
			else
			{
				result = null;
				constructed = true;
			}
		}
		finally
		{
			if (!constructed)
			{
				Module.delete((void*)node, null);
			}
		}
		return result;
	}

	/// <summary>
	/// Runs gck first, then the members at +24, +56 and +44, in that order.
	/// </summary>
	public static unsafe void gci(vk* self)
	{
		Module.gck(self);
		Module.gdi((wi*)((nint)self + 24));
		Module.gdn((wf*)((nint)self + 56));
		Module.gdk((we*)((nint)self + 44));
	}

	public static unsafe void gcn(wf* self)
	{
		Module.gdl(self);
	}

	public static unsafe vg.CNode* gco(vi* rValue)
	{
		vg.CNode* result;
		vg.CNode* node = (vg.CNode*)Module.@new(24u, null);
		bool constructed = false;
		try
		{
			if (node != null)
			{
				result = Module.gec(node, rValue);
				constructed = true;
			}
			else
			{
				result = null;
				constructed = true;
			}
		}
		finally
		{
			if (!constructed)
			{
				Module.delete((void*)node, null);
			}
		}
		return result;
	}

	public static unsafe void gcq(vg* self)
	{
		Module.gdp(self);
		Module.gdr((wj*)((nint)self + 24));
		Module.gdw((wh*)((nint)self + 56));
		Module.gdt((wg*)((nint)self + 44));
	}

	public static unsafe void gcu(wh* self)
	{
		Module.gdu(self);
	}

	/// <summary>
	/// Runs dsi on n consecutive 4-byte elements starting at p; an n of zero or less does nothing.
	/// </summary>
	public static unsafe void gcv(dq* p, int n)
	{
		if (n > 0)
		{
			uint remaining = (uint)n;
			for (;;)
			{
				dq* item = p;
				p = (dq*)((nint)p + 4);
				Module.dsi(item);
				remaining -= 1u;
				if (remaining <= 0u)
				{
					break;
				}
			}
		}
	}

	/// <summary>
	/// An address with bit 2 set is passed to ivf 4 bytes lower; other addresses pass unchanged.
	/// </summary>
	public static unsafe void gcw(dq* p)
	{
		dq* block = p;
		if (((nint)p & 4u) != 0u)
		{
			block = (dq*)((nint)p - 4);
		}
		Module.ivf((void*)block, 0u);
	}

	/// <summary>
	/// Inserts nRepeat copies of rValue before it. The index is computed before gdy because growth
	/// can move the buffer. The tail is shifted up by nRepeat slots, gdx fills the gap, and count
	/// grows. For example, with count 5, it at index 2 and nRepeat 2, entries 2..4 move to 4..6 and
	/// slots 2 and 3 receive copies.
	/// </summary>
	public static unsafe dq* gcx(wb* self, dq* it, dq* rValue, int nRepeat)
	{
		int index = (int)((uint)((nint)it - *(int*)self) >> 2);
		Module.gdy(self, nRepeat + *(int*)((nint)self + 8));
		int data = *(int*)self;
		dq* position = (dq*)(index * 4 + (nint)data);
		// Moves count*4 minus the byte offset of position, rounded down to a multiple of 4.
		// memmove handles the overlap, and an insert at the end moves 0 bytes.
		memmove((void*)(nRepeat * 4 + (nint)position), position, (uint)((int)((*(int*)((nint)self + 8) << 2) - (nint)position + data) >> 2 << 2));
		Module.gdx(position, rValue, nRepeat);
		*(int*)((nint)self + 8) = *(int*)((nint)self + 8) + nRepeat;
		// Rebuilds the result from the current buffer, since the one seen by the caller may have
		// been freed.
		return (dq*)(index * 4 + *(int*)self);
	}

	public static unsafe void gcy(uv* p, int n)
	{
		if (n > 0)
		{
			uint remaining = (uint)n;
			for (;;)
			{
				uv* item = p;
				p = (uv*)((nint)p + 8);
				Module.gaa(item);
				remaining -= 1u;
				if (remaining <= 0u)
				{
					break;
				}
			}
		}
	}

	public static unsafe void gcz(uv* p)
	{
		uv* block = p;
		if (((nint)p & 4u) != 0u)
		{
			block = (uv*)((nint)p - 4);
		}
		Module.ivf((void*)block, 0u);
	}

	/// <summary>
	/// Works like gcx for 8-byte elements: the index uses &gt;&gt;3, growth goes through gea and
	/// copies through gdz.
	/// </summary>
	public static unsafe uv* gda(lv* self, uv* it, uv* rValue, int nRepeat)
	{
		int index = (int)((uint)((nint)it - *(int*)self) >> 3);
		Module.gea(self, nRepeat + *(int*)((nint)self + 8));
		int data = *(int*)self;
		uv* position = (uv*)(index * 8 + (nint)data);
		memmove((void*)(nRepeat * 8 + (nint)position), position, (uint)((int)((*(int*)((nint)self + 8) << 3) - (nint)position + data) >> 3 << 3));
		Module.gdz(position, rValue, nRepeat);
		*(int*)((nint)self + 8) = *(int*)((nint)self + 8) + nRepeat;
		return (uv*)(index * 8 + *(int*)self);
	}

	/// <summary>
	/// Allocates a 28-byte bucket and empties the header at +8: both link words point back at the
	/// header itself and the following word is zero. A null allocation returns null.
	/// </summary>
	public static unsafe vk.CBucket* gde()
	{
		vk.CBucket* list;
		vk.CBucket* bucket = (vk.CBucket*)Module.@new(28u, null);
		bool constructed = false;
		vk.CBucket* result;
		try
		{
			if (bucket != null)
			{
				list = (vk.CBucket*)((nint)bucket + 8);
				*(int*)((nint)list + 4) = (int)list;
				*(int*)list = (int)list;
				*(int*)((nint)list + 8) = 0;
				result = bucket;
				constructed = true;
			}
			else
			{
				result = null;
				constructed = true;
			}
		}
		finally
		{
			if (!constructed)
			{
				Module.delete((void*)bucket, null);
			}
		}
		return result;
	}

	/// <summary>
	/// Frees the bucket-pointer block through geh without touching elements, then nulls the data
	/// pointer.
	/// </summary>
	public static unsafe void gdl(wf* self)
	{
		uint data = (uint)(*(int*)self);
		if (data != 0u)
		{
			Module.geh((vk.CBucket**)data);
			*(int*)self = 0;
		}
	}

	/// <summary>
	/// Replaces the content with nLength copies of rValue. After gdn the end computes to address 0
	/// and index 0, so gei allocates fresh storage; for example, nLength 3 gives 16 slots and count
	/// 3.
	/// </summary>
	public static unsafe wf* gdm(wf* self, int nLength, vk.CBucket** rValue)
	{
		Module.gdn(self);
		Module.gei(self, (vk.CBucket**)(*(int*)((nint)self + 8) * 4 + *(int*)self), rValue, nLength);
		return self;
	}

	/// <summary>
	/// Frees the block and zeroes pointer, capacity and count.
	/// </summary>
	public static unsafe void gdn(wf* self)
	{
		Module.gdl(self);
		*(int*)self = 0;
		*(int*)((nint)self + 4) = 0;
		*(int*)((nint)self + 8) = 0;
	}

	/// <summary>
	/// Does the same as gde for the vg bucket type: a 28-byte block whose header at +8 points to
	/// itself and holds zero.
	/// </summary>
	public static unsafe vg.CBucket* gdo()
	{
		vg.CBucket* list;
		vg.CBucket* bucket = (vg.CBucket*)Module.@new(28u, null);
		bool constructed = false;
		vg.CBucket* result;
		try
		{
			if (bucket != null)
			{
				list = (vg.CBucket*)((nint)bucket + 8);
				*(int*)((nint)list + 4) = (int)list;
				*(int*)list = (int)list;
				*(int*)((nint)list + 8) = 0;
				result = bucket;
				constructed = true;
			}
			else
			{
				result = null;
				constructed = true;
			}
		}
		finally
		{
			if (!constructed)
			{
				Module.delete((void*)bucket, null);
			}
		}
		return result;
	}

	/// <summary>
	/// Frees the vg bucket-pointer block through gek and nulls the data pointer.
	/// </summary>
	public static unsafe void gdu(wh* self)
	{
		uint data = (uint)(*(int*)self);
		if (data != 0u)
		{
			Module.gek((vg.CBucket**)data);
			*(int*)self = 0;
		}
	}

	/// <summary>
	/// Empties the array through gdw, then fills it with nLength copies of rValue through gel.
	/// </summary>
	public static unsafe wh* gdv(wh* self, int nLength, vg.CBucket** rValue)
	{
		Module.gdw(self);
		Module.gel(self, (vg.CBucket**)(*(int*)((nint)self + 8) * 4 + *(int*)self), rValue, nLength);
		return self;
	}

	public static unsafe void gdw(wh* self)
	{
		Module.gdu(self);
		*(int*)self = 0;
		*(int*)((nint)self + 4) = 0;
		*(int*)((nint)self + 8) = 0;
	}

	/// <summary>
	/// Copy-constructs n values from r into consecutive 4-byte slots and returns the first slot. A
	/// null slot address is skipped. If dqt throws, the finally block passes that slot to delete.
	/// </summary>
	public static unsafe dq* gdx(dq* pDst, dq* r, int n)
	{
		dq* result = pDst;
		if (n > 0)
		{
			uint remaining = (uint)n;
			for (;;)
			{
				dq* item = pDst;
				pDst = (dq*)((nint)pDst + 4);
				dq* place = item;
				bool constructed = false;
				try
				{
					if (item == null)
					{
						constructed = true;
					}
					else
					{
						Module.dqt(item, r);
						constructed = true;
					}
				}
				finally
				{
					if (!constructed)
					{
						Module.delete((void*)place, (void*)item);
					}
				}
				remaining -= 1u;
				if (remaining <= 0u)
				{
					break;
				}
			}
		}
		return result;
	}

	/// <summary>
	/// Applies the same growth rule as fva, with the old block freed through gcw.
	/// </summary>
	public static unsafe void gdy(wb* self, int nLen)
	{
		if (*(int*)self == 0 || nLen > *(int*)((nint)self + 4))
		{
			int count = *(int*)((nint)self + 8);
			if (nLen <= count)
			{
				nLen = count;
			}
			int rest = nLen >> 4;
			int bits = 0;
			if (rest != 0)
			{
				do
				{
					rest = (int)((uint)rest >> 1);
					bits++;
				}
				while (rest != 0);
			}
			nLen = 1 << bits + 4;
			dq* buffer = (dq*)Module.ive((uint)(nLen << 2), 0u);
			memcpy((void*)buffer, *(int*)self, (uint)(*(int*)((nint)self + 8) << 2));
			uint oldBuffer = (uint)(*(int*)self);
			if (oldBuffer != 0u)
			{
				Module.gcw((dq*)oldBuffer);
			}
			*(int*)self = (int)buffer;
			*(int*)((nint)self + 4) = nLen;
		}
	}

	/// <summary>
	/// Does the same as gdx for 8-byte slots, constructing each one from r through ged.
	/// </summary>
	public static unsafe uv* gdz(uv* pDst, uv* r, int n)
	{
		uv* result = pDst;
		if (n > 0)
		{
			uint remaining = (uint)n;
			for (;;)
			{
				uv* item = pDst;
				pDst = (uv*)((nint)pDst + 8);
				uv* place = item;
				bool constructed = false;
				try
				{
					if (item == null)
					{
						constructed = true;
					}
					else
					{
						Module.ged(item, r);
						constructed = true;
					}
				}
				finally
				{
					if (!constructed)
					{
						Module.delete((void*)place, (void*)item);
					}
				}
				remaining -= 1u;
				if (remaining <= 0u)
				{
					break;
				}
			}
		}
		return result;
	}

	/// <summary>
	/// Applies the same growth rule for 8-byte elements: nLen&lt;&lt;3 bytes are allocated,
	/// count&lt;&lt;3 bytes are copied and the old block goes to gcz.
	/// </summary>
	public static unsafe void gea(lv* self, int nLen)
	{
		if (*(int*)self == 0 || nLen > *(int*)((nint)self + 4))
		{
			int count = *(int*)((nint)self + 8);
			if (nLen <= count)
			{
				nLen = count;
			}
			int rest = nLen >> 4;
			int bits = 0;
			if (rest != 0)
			{
				do
				{
					rest = (int)((uint)rest >> 1);
					bits++;
				}
				while (rest != 0);
			}
			nLen = 1 << bits + 4;
			uv* buffer = (uv*)Module.ive((uint)(nLen << 3), 0u);
			memcpy((void*)buffer, *(int*)self, (uint)(*(int*)((nint)self + 8) << 3));
			uint oldBuffer = (uint)(*(int*)self);
			if (oldBuffer != 0u)
			{
				Module.gcz((uv*)oldBuffer);
			}
			*(int*)self = (int)buffer;
			*(int*)((nint)self + 4) = nLen;
		}
	}

	/// <summary>
	/// Constructs the payload at +12 from rValue through gee.
	/// </summary>
	[SpecialName]
	public static unsafe vk.CNode* geb(vk.CNode* self, vm* rValue)
	{
		Module.gee((vm*)((nint)self + 12), rValue);
		return self;
	}

	/// <summary>
	/// Constructs the payload at +12 from rValue through gef.
	/// </summary>
	[SpecialName]
	public static unsafe vg.CNode* gec(vg.CNode* self, vi* rValue)
	{
		Module.gef((vi*)((nint)self + 12), rValue);
		return self;
	}

	[SpecialName]
	public static unsafe uu* fzh(uu* self, uu* other)
	{
		*(int*)self = *(int*)other;
		Module.fzj((ut*)((nint)self + 4), (ut*)((nint)other + 4));
		return self;
	}

	/// <summary>
	/// An address with bit 2 set is passed to ivf 4 bytes lower.
	/// </summary>
	public static unsafe void geh(vk.CBucket** p)
	{
		vk.CBucket** block = p;
		if (((nint)p & 4u) != 0u)
		{
			block = (vk.CBucket**)((nint)p - 4);
		}
		Module.ivf((void*)block, 0u);
	}

	/// <summary>
	/// Works like gcx for bucket pointers: it grows through gen and fills the gap with gem.
	/// </summary>
	public static unsafe vk.CBucket** gei(wf* self, vk.CBucket** it, vk.CBucket** rValue, int nRepeat)
	{
		int index = (int)((uint)((nint)it - *(int*)self) >> 2);
		Module.gen(self, nRepeat + *(int*)((nint)self + 8));
		int data = *(int*)self;
		vk.CBucket** position = (vk.CBucket**)(index * 4 + (nint)data);
		memmove((void*)(nRepeat * 4 + (nint)position), position, (uint)((int)((*(int*)((nint)self + 8) << 2) - (nint)position + data) >> 2 << 2));
		Module.gem(position, rValue, nRepeat);
		*(int*)((nint)self + 8) = *(int*)((nint)self + 8) + nRepeat;
		return (vk.CBucket**)(index * 4 + *(int*)self);
	}

	public static unsafe void gek(vg.CBucket** p)
	{
		vg.CBucket** block = p;
		if (((nint)p & 4u) != 0u)
		{
			block = (vg.CBucket**)((nint)p - 4);
		}
		Module.ivf((void*)block, 0u);
	}

	public static unsafe vg.CBucket** gel(wh* self, vg.CBucket** it, vg.CBucket** rValue, int nRepeat)
	{
		int index = (int)((uint)((nint)it - *(int*)self) >> 2);
		Module.gep(self, nRepeat + *(int*)((nint)self + 8));
		int data = *(int*)self;
		vg.CBucket** position = (vg.CBucket**)(index * 4 + (nint)data);
		memmove((void*)(nRepeat * 4 + (nint)position), position, (uint)((int)((*(int*)((nint)self + 8) << 2) - (nint)position + data) >> 2 << 2));
		Module.geo(position, rValue, nRepeat);
		*(int*)((nint)self + 8) = *(int*)((nint)self + 8) + nRepeat;
		return (vg.CBucket**)(index * 4 + *(int*)self);
	}

	/// <summary>
	/// Stores the pointer value *r into n consecutive slots and skips null slot addresses; no
	/// constructor runs.
	/// </summary>
	public static unsafe vk.CBucket** gem(vk.CBucket** pDst, vk.CBucket** r, int n)
	{
		vk.CBucket** result = pDst;
		if (n > 0)
		{
			uint remaining = (uint)n;
			for (;;)
			{
				vk.CBucket** item = pDst;
				pDst = (vk.CBucket**)((nint)pDst + 4);
				if (item != null)
				{
					*(int*)item = *(int*)r;
				}
				remaining -= 1u;
				if (remaining <= 0u)
				{
					break;
				}
			}
		}
		return result;
	}

	/// <summary>
	/// Applies the same growth rule as fva, with the old block freed through geh.
	/// </summary>
	public static unsafe void gen(wf* self, int nLen)
	{
		if (*(int*)self == 0 || nLen > *(int*)((nint)self + 4))
		{
			int count = *(int*)((nint)self + 8);
			if (nLen <= count)
			{
				nLen = count;
			}
			int rest = nLen >> 4;
			int bits = 0;
			if (rest != 0)
			{
				do
				{
					rest = (int)((uint)rest >> 1);
					bits++;
				}
				while (rest != 0);
			}
			nLen = 1 << bits + 4;
			vk.CBucket** buffer = (vk.CBucket**)Module.ive((uint)(nLen << 2), 0u);
			memcpy((void*)buffer, *(int*)self, (uint)(*(int*)((nint)self + 8) << 2));
			uint oldBuffer = (uint)(*(int*)self);
			if (oldBuffer != 0u)
			{
				Module.geh((vk.CBucket**)oldBuffer);
			}
			*(int*)self = (int)buffer;
			*(int*)((nint)self + 4) = nLen;
		}
	}

	public static unsafe vg.CBucket** geo(vg.CBucket** pDst, vg.CBucket** r, int n)
	{
		vg.CBucket** result = pDst;
		if (n > 0)
		{
			uint remaining = (uint)n;
			for (;;)
			{
				vg.CBucket** item = pDst;
				pDst = (vg.CBucket**)((nint)pDst + 4);
				if (item != null)
				{
					*(int*)item = *(int*)r;
				}
				remaining -= 1u;
				if (remaining <= 0u)
				{
					break;
				}
			}
		}
		return result;
	}

	/// <summary>
	/// Applies the same growth rule, with the old block freed through gek.
	/// </summary>
	public static unsafe void gep(wh* self, int nLen)
	{
		if (*(int*)self == 0 || nLen > *(int*)((nint)self + 4))
		{
			int count = *(int*)((nint)self + 8);
			if (nLen <= count)
			{
				nLen = count;
			}
			int rest = nLen >> 4;
			int bits = 0;
			if (rest != 0)
			{
				do
				{
					rest = (int)((uint)rest >> 1);
					bits++;
				}
				while (rest != 0);
			}
			nLen = 1 << bits + 4;
			vg.CBucket** buffer = (vg.CBucket**)Module.ive((uint)(nLen << 2), 0u);
			memcpy((void*)buffer, *(int*)self, (uint)(*(int*)((nint)self + 8) << 2));
			uint oldBuffer = (uint)(*(int*)self);
			if (oldBuffer != 0u)
			{
				Module.gek((vg.CBucket**)oldBuffer);
			}
			*(int*)self = (int)buffer;
			*(int*)((nint)self + 4) = nLen;
		}
	}

	/// <summary>
	/// Hashes the 4 bytes of the value tKey points at, starting from unSeed; self is not read. Each
	/// byte sets result to ((result*214013 + 2531011) XOR (result&lt;&lt;5)) XOR byte, in wrapping
	/// uint arithmetic. With seed 0 and first byte b, the first step gives 2531011 XOR b.
	/// </summary>
	public static unsafe uint geq(wl* self, CPageMgr** tKey, uint unSeed)
	{
		byte* current = (byte*)tKey;
		byte* end = (byte*)((nint)tKey + 4);
		uint result = unSeed;
		if ((nint)tKey != (nint)end)
		{
			do
			{
				// + binds tighter than << and ^, and << binds tighter than ^, so both terms use
				// the previous result.
				result = result * 214013u + 2531011u ^ result << 5 ^ *current;
				current++;
			}
			while (current != end);
		}
		return result;
	}

	public static unsafe uv* geu(uv* self, dq* x, bool* y)
	{
		Module.ged(self, x, y);
		return self;
	}

	/// <summary>
	/// Records the builder at +32 and sets up the parser input at +4 through gfp, then calls the
	/// one-argument gev once both fields are in place.
	/// </summary>
	public static unsafe void gev(vc* self, CObjFolder.CQueryProcessor* pBuilder, ushort* pwzSqlQuery)
	{
		*(int*)((nint)self + 32) = (int)pBuilder;
		Module.gfp((Prs.jr*)((nint)self + 4), pwzSqlQuery);
		Module.gev(self);
	}

	public static unsafe ve* gex(ve* self, tt* x, int* y)
	{
		Module.gfk(self, x, y);
		return self;
	}

	public static unsafe dq* exj(dq* self, ushort* psz, dq* str)
	{
		Module.exl(self, psz, str);
		return self;
	}

	public static unsafe vf* gez(vf* self, tt* x, dq* y)
	{
		Module.gfj(self, x, y);
		return self;
	}

	public static unsafe vh* gfa(vh* self, sa* x, vj* y)
	{
		Module.gfl(self, x, y);
		return self;
	}

	/// <summary>
	/// Copies the two leading words and the handle at +8 from rPair, then raises the handle's count
	/// with gbn so the copy owns a reference.
	/// </summary>
	[SpecialName]
	public static unsafe vi* gfb(vi* self, vh* rPair)
	{
		*(int*)self = *(int*)rPair;
		*(int*)((nint)self + 4) = *(int*)((nint)rPair + 4);
		vi* handle = (vi*)((nint)self + 8);
		*(int*)handle = *(int*)((nint)rPair + 8);
		Module.gbn((vj*)handle);
		return self;
	}

	public static unsafe vl* gfc(vl* self, uu* x, uint* y)
	{
		Module.gfn(self, x, y);
		return self;
	}

	[SpecialName]
	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool gfh(uu* x, uu* y)
	{
		// Equal only when the words at +0 match and gfq reports the members at +4 equal; gfq is
		// skipped when the words differ.
		return *(int*)x == *(int*)y && Module.gfq((ut*)((nint)x + 4), (ut*)((nint)y + 4));
	}

	/// <summary>
	/// The handle is read after edl runs on r's handle and before ecv runs on self, and that saved
	/// value is stored.
	/// </summary>
	[SpecialName]
	public static unsafe fb* fzy(fb* self, fb* r)
	{
		Module.edl((Odb.IPropset*)(*(int*)r));
		int handle = *(int*)r;
		Module.ecv((fo*)self);
		*(int*)self = handle;
		return self;
	}

	public static unsafe void gfm(vk.CNode* self)
	{
		vk.CNode* value = (vk.CNode*)((nint)self + 12);
		// Hands the payload at +12 to fzi, which disposes the string at +16 of the node.
		Module.fzi((uu*)value);
	}

	public static unsafe void gfo(vg.CNode* self)
	{
		// Hands the payload at +12 to fzn, which releases the handle at +20 of the node.
		Module.fzn((vi*)((nint)self + 12));
	}

	/// <summary>
	/// Scans for the terminating zero character; an empty string leaves end equal to pBuf. The
	/// start pointer goes to +8 without copying the text, eem of the byte range goes to +4, and +12
	/// and +16 are zeroed.
	/// </summary>
	public static unsafe Prs.jr* gfp(Prs.jr* self, ushort* pBuf)
	{
		ushort* end = pBuf;
		if (*pBuf != 0)
		{
			do
			{
				end++;
			}
			while (*end != 0);
		}
		*(int*)((nint)self + 8) = (int)pBuf;
		*(int*)((nint)self + 4) = Module.eem((byte*)pBuf, (byte*)end);
		*(int*)((nint)self + 12) = 0;
		*(int*)((nint)self + 16) = 0;
		return self;
	}
}
