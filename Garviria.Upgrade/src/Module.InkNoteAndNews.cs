/*
 * Low-level helpers that back the module's ink note, news and container code by working directly
 * on 32-bit memory layouts. Several handle types hold one pointer at offset 0 to an object whose
 * reference count sits in an 8-byte-aligned header just before it. Construction and copying add a
 * reference; release drops one, and when none remain it destroys and frees the object. Vector
 * types keep a data pointer at offset 0 and an element count at offset 8, and share one insert
 * pattern: save the index, grow, rebuild the position, shift the tail with memmove and fill the
 * gap. Other methods forward COM-style calls to a contained object at offset 8, step from CNews
 * interior pointers back to its vy part, and decode 7-bit variable-length integers.
 */
using System.Drawing.Imaging;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using System.Windows.Forms;
using Garviria.Binder.UI;
using Garviria.Data;
using Garviria.Data.Items;
using Garviria.Ink;
using Garviria.PlugIn;
using Garviria.Sync;
using Biz;
using Odb;
using Microsoft.Win32;
using Microsoft.Ink;
#pragma warning disable 626

internal partial class Module
{
	/// <summary>
	/// Returns the ve vector's data pointer, which is its first INKNOTEGUIDE element; after hig or
	/// hih it is null.
	/// </summary>
	public static unsafe INKNOTEGUIDE* hbl(ve* c)
	{
		int num = *(int*)c;
		return (INKNOTEGUIDE*)num;
	}

	/// <summary>
	/// Wraps a raw INKNOTEDATA pointer and takes a reference through hem; a null pointer is stored
	/// as is and hem skips the count.
	/// </summary>
	[SpecialName]
	public static unsafe uf* hbm(uf* c, INKNOTEDATA* handle)
	{
		*(int*)c = (int)handle;
		uf* result = c;
		Module.hem(result);
		return result;
	}

	/// <summary>
	/// Copy construction: shares r's object and adds a reference, so both handles must later be
	/// released with hbn.
	/// </summary>
	[SpecialName]
	public static unsafe uf* hbm(uf* c, uf* r)
	{
		*(int*)c = *(int*)r;
		uf* result = c;
		Module.hem(result);
		return result;
	}

	/// <summary>
	/// hel drops the reference and zeroes the slot, so calling this twice on one handle releases
	/// only once.
	/// </summary>
	public static unsafe void hbn(uf* c)
	{
		Module.hel(c);
	}

	/// <summary>
	/// Assignment order matters: the new pointer is referenced before the old one is released and
	/// the new one stored. The overload that copies from another handle still releases first. If
	/// both handles hold the same object with a count of one, the object is freed before the copy.
	/// </summary>
	[SpecialName]
	public static unsafe uf* hbo(uf* c, INKNOTEDATA* handle)
	{
		if (handle != null)
		{
			Module.hkp(handle);
		}
		Module.hel(c);
		*(int*)c = (int)handle;
		uf* result = c;
		return result;
	}

	[SpecialName]
	public static unsafe uf* hbo(uf* c, uf* r)
	{
		Module.hel(c);
		*(int*)c = *(int*)r;
		uf* result = c;
		Module.hem(result);
		return result;
	}

	/// <summary>
	/// hbp and hbq read the same slot without changing the count, so the returned pointer stays
	/// valid only while some handle still holds a reference.
	/// </summary>
	public static unsafe INKNOTEDATA* hbp(uf* c)
	{
		int num = *(int*)c;
		return (INKNOTEDATA*)num;
	}

	public static unsafe INKNOTEDATA* hbq(uf* c)
	{
		int num = *(int*)c;
		return (INKNOTEDATA*)num;
	}

	/// <summary>
	/// Ignores c and returns the interface map from hfx; hco, hnj and hpr have the same shape with
	/// their own map sources.
	/// </summary>
	public static unsafe WXINTERFACEMAPENTRY* hbr(vf* c)
	{
		WXINTERFACEMAPENTRY* result = Module.hfx();
		return result;
	}

	/// <summary>
	/// Nonzero fLock calls cvv and zero calls cvw; the result is 0 on both paths, as in hcq and
	/// hpt.
	/// </summary>
	public static unsafe int hbt(vf* c, int fLock)
	{
		if (fLock != 0)
		{
			Module.cvv();
		}
		else
		{
			Module.cvw();
		}
		return 0;
	}

	/// <summary>
	/// The data pointer, the field at offset 4 and the count all start at zero.
	/// </summary>
	[SpecialName]
	public static unsafe uh* hbv(uh* c)
	{
		Module.heo(c);
		return c;
	}

	/// <summary>
	/// Appends by inserting rValue at the end position from hca, and returns where it landed.
	/// </summary>
	public static unsafe ug* hbw(uh* c, ug* rValue)
	{
		ug* result = Module.hep(c, Module.hca(c), rValue);
		return result;
	}

	public static unsafe int hbx(uh* c)
	{
		int result = *(int*)((int)c + 8);
		return result;
	}

	/// <summary>
	/// Callers must keep nIndex below the count from hbx; nIndex 3 yields data + 12.
	/// </summary>
	public static unsafe ug* hby(uh* c, int nIndex)
	{
		int num = *(int*)c;
		return (ug*)(num + nIndex * 4);
	}

	public static unsafe ug* hbz(uh* c)
	{
		int num = *(int*)c;
		return (ug*)num;
	}

	/// <summary>
	/// One past the last element: data at 1000 with count 5 gives 1020.
	/// </summary>
	public static unsafe ug* hca(uh* c)
	{
		int num = *(int*)c + *(int*)((int)c + 8) * 4;
		return (ug*)num;
	}

	/// <summary>
	/// Builds a ug handle from a raw INKNOTEPAGE pointer; her adds a reference only when it is
	/// non-null.
	/// </summary>
	[SpecialName]
	public static unsafe ug* hcb(ug* c, INKNOTEPAGE* handle)
	{
		*(int*)c = (int)handle;
		ug* result = c;
		Module.her(result);
		return result;
	}

	public static unsafe void hcc(ug* c)
	{
		Module.heq(c);
	}

	public static unsafe INKNOTEPAGE* hcd(ug* c)
	{
		int num = *(int*)c;
		return (INKNOTEPAGE*)num;
	}

	/// <summary>
	/// uj handles mirror uf: raw-pointer or copy construction, then a reference through het.
	/// </summary>
	[SpecialName]
	public static unsafe uj* hce(uj* c, ui* handle)
	{
		*(int*)c = (int)handle;
		uj* result = c;
		Module.het(result);
		return result;
	}

	[SpecialName]
	public static unsafe uj* hce(uj* c, uj* r)
	{
		*(int*)c = *(int*)r;
		uj* result = c;
		Module.het(result);
		return result;
	}

	public static unsafe void hcf(uj* c)
	{
		Module.hes(c);
	}

	public static unsafe ui* hcg(uj* c)
	{
		int num = *(int*)c;
		return (ui*)num;
	}

	/// <summary>
	/// Zeroes all three fields of the ui vector through heu.
	/// </summary>
	[SpecialName]
	public static unsafe ui* hch(ui* c)
	{
		Module.heu(c);
		return c;
	}

	/// <summary>
	/// Appends rValue at the end position from hew, through the general insert hev.
	/// </summary>
	public static unsafe ir* hci(ui* c, ir* rValue)
	{
		ir* result = Module.hev(c, Module.hew(c), rValue);
		return result;
	}

	public unsafe static WXINTERFACEMAPENTRY* hco(vl* c)
	{
		WXINTERFACEMAPENTRY* result = Module.hgt();
		return result;
	}

	public static unsafe int hcq(vl* c, int fLock)
	{
		if (fLock != 0)
		{
			Module.cvv();
		}
		else
		{
			Module.cvw();
		}
		return 0;
	}

	/// <summary>
	/// Stores the CInkPage pointer and then calls hez, which passes it to hil.
	/// </summary>
	[SpecialName]
	public static unsafe um* hcs(um* c, CInkPage* pIFace)
	{
		*(int*)c = (int)pIFace;
		um* result = c;
		Module.hez(result);
		return result;
	}

	public static unsafe void hct(um* c)
	{
		Module.hfa(c);
	}

	public static unsafe CInkPage* hcu(um* c)
	{
		int num = *(int*)c;
		return (CInkPage*)num;
	}

	public static unsafe CInkPage* hcv(um* c)
	{
		int num = *(int*)c;
		return (CInkPage*)num;
	}

	/// <summary>
	/// hdh, hdk and hdn reinterpret the holder as vq, vr or vs and release through it. Each of
	/// those resets the slot to its null value, so repeating the call does nothing.
	/// </summary>
	public static unsafe void hdh(vc* c)
	{
		Module.hfe((vq*)c);
	}

	public static unsafe void hdk(vj* c)
	{
		Module.hga((vr*)c);
	}

	public static unsafe void hdn(vo* c)
	{
		Module.hgw((vs*)c);
	}

	/// <summary>
	/// Stores the GetDeviceCaps result for index 88 as an int at offset 0 and the scale as a float
	/// at offset 4; hdv reads both back.
	/// </summary>
	[SpecialName]
	public static unsafe fc* hdu(fc* c, HDC__* hdc, float fltScale)
	{
		*(int*)c = Module.GetDeviceCaps(hdc, 88);
		*(float*)((int)c + 4) = fltScale;
		return c;
	}

	/// <summary>
	/// Divides n by the scale and by the stored device value, multiplies by 2540 and adds 0.5
	/// before truncating, so non-negative results round half up. Example: n 192, scale 2, device
	/// value 96 gives 192/2/96*2540 + 0.5 = 2540.5, returned as 2540.
	/// </summary>
	public static unsafe int hdv(fc* c, int n)
	{
		return (int)((double)((float)n / *(float*)((int)c + 4) / (float)(*(int*)c) * 2540f + 0.5f));
	}

	/// <summary>
	/// Same two-field layout as fc, filled from GetDeviceCaps index 90 instead of 88.
	/// </summary>
	[SpecialName]
	public static unsafe fd* hdw(fd* c, HDC__* hdc, float fltScale)
	{
		*(int*)c = Module.GetDeviceCaps(hdc, 90);
		*(float*)((int)c + 4) = fltScale;
		return c;
	}

	[SpecialName]
	public static unsafe ds* dio(ds* c)
	{
		*(int*)c = Module.dnb();
		return c;
	}

	/// <summary>
	/// Releases the uh object held by an un handle. When hki reports that no references remain, hkj
	/// destroys the vector's contents and frees it. The slot is zeroed either way, so a later call
	/// does nothing.
	/// </summary>
	public static unsafe void hdx(un* c)
	{
		if (*(int*)c != 0)
		{
			if (Module.hki((uh*)(*(int*)c)) == 0u)
			{
				Module.hkj((uh*)(*(int*)c));
			}
			*(int*)c = 0;
		}
	}

	/// <summary>
	/// Adds a reference and leaves the slot unchanged; a null slot is skipped.
	/// </summary>
	public static unsafe void hdy(un* c)
	{
		if (*(int*)c != 0)
		{
			Module.hkk((uh*)(*(int*)c));
		}
	}

	/// <summary>
	/// A tt vector starts with null data, zero at offset 4 and a zero count.
	/// </summary>
	public static unsafe void hdz(tt* c)
	{
		*(int*)c = 0;
		*(int*)((int)c + 4) = 0;
		*(int*)((int)c + 8) = 0;
	}

	/// <summary>
	/// Walks the tagRECT elements with hhy, which does no per-element work, frees the block with
	/// dua, then clears the data pointer.
	/// </summary>
	public static unsafe void hea(tt* c)
	{
		if (*(int*)c != 0)
		{
			Module.hhy((tagRECT*)(*(int*)c), *(int*)((int)c + 8));
			Module.hhz((tagRECT*)(*(int*)c));
			*(int*)c = 0;
		}
	}

	/// <summary>
	/// Same release pattern as hdx, applied to tf objects through hkl and hkm.
	/// </summary>
	public static unsafe void heb(uo* c)
	{
		if (*(int*)c != 0)
		{
			if (Module.hkl((tf*)(*(int*)c)) == 0u)
			{
				Module.hkm((tf*)(*(int*)c));
			}
			*(int*)c = 0;
		}
	}

	/// <summary>
	/// Assignment for iq: hia empties the target, then egp inserts the range ksu to ksv at the end
	/// reported by edn, so the result holds only rVector's elements.
	/// </summary>
	public static unsafe iq* hec(iq* c, iq* rVector)
	{
		Module.hia(c);
		Module.egp(c, Module.edn(c), Module.ksu(rVector), Module.ksv(rVector));
		iq* result = c;
		return result;
	}

	/// <summary>
	/// Fills n bytes at pDst with the value at r, using one placement new per byte; n of zero or
	/// less writes nothing, and the start pointer is returned in every case.
	/// </summary>
	public static unsafe byte* hed(byte* pDst, byte* r, int n)
	{
		byte* result = pDst;
		while (true)
		{
			int num = n;
			n--;
			if (num <= 0)
			{
				break;
			}
			byte* ptr = pDst;
			void* ptr2 = Module.@new(1u, (void*)ptr);
			// pDst advances even when @new returns null, so a null result skips that byte rather
			// than shifting later writes.
			pDst++;
			if (ptr2 != null)
			{
				*(sbyte*)ptr2 = (sbyte)(*r);
			}
		}
		return result;
	}

	public static unsafe byte* kuk(byte* pDst, byte* pSrc, int n)
	{
		byte* result = pDst;
		while (true)
		{
			int num = n;
			n--;
			if (num <= 0)
			{
				break;
			}
			byte* ptr = pDst;
			void* ptr2 = Module.@new(1u, (void*)ptr);
			pDst++;
			if (ptr2 != null)
			{
				*(sbyte*)ptr2 = (sbyte)(*pSrc);
				pSrc++;
			}
		}
		return result;
	}

	/// <summary>
	/// Zeroes the data pointer, offset 4 and the count of a jy byte vector.
	/// </summary>
	public static unsafe void hef(jy* c)
	{
		*(int*)c = 0;
		*(int*)((int)c + 4) = 0;
		*(int*)((int)c + 8) = 0;
	}

	/// <summary>
	/// hib walks the bytes without per-byte work, then hid frees the block through dua, and the
	/// data pointer is cleared.
	/// </summary>
	public static unsafe void heg(jy* c)
	{
		if (*(int*)c != 0)
		{
			Module.hib((byte*)(*(int*)c), *(int*)((int)c + 8));
			Module.hid((byte*)(*(int*)c));
			*(int*)c = 0;
		}
	}

	/// <summary>
	/// Frees the guide buffer through hih and then zeroes all three fields with hig, so the ve ends
	/// with count 0.
	/// </summary>
	public static unsafe void hei(ve* c)
	{
		Module.hih(c);
		Module.hig(c);
	}

	public static unsafe INKNOTEGUIDE* hej(ve* c, INKNOTEGUIDE* it, INKNOTEGUIDE* rValue)
	{
		INKNOTEGUIDE* result = Module.hej(c, it, rValue, 1);
		return result;
	}

	/// <summary>
	/// Inserts nRepeat copies of rValue before it in a vector of 32-byte INKNOTEGUIDE elements, and
	/// returns a pointer to the first copy. Example: data at 1000, count 4 and it at 1064 give
	/// index 2. After growth, the 64-byte tail moves up by nRepeat*32, hie fills the gap, and the
	/// count becomes 4 + nRepeat.
	/// </summary>
	public static unsafe INKNOTEGUIDE* hej(ve* c, INKNOTEGUIDE* it, INKNOTEGUIDE* rValue, int nRepeat)
	{
		// The index is saved before hif so that the iterator can be rebuilt from it against the
		// data pointer read after hif returns.
		int num = (int)((int)it - *(int*)c >> 5);
		Module.hif(c, Module.hbj(c) + nRepeat);
		it = (INKNOTEGUIDE*)(*(int*)c + num * 32);
		// hek still uses the old count here, because offset 8 is updated only after the fill, so
		// the moved length covers exactly the elements from it to the old end.
		Module.memmove((void*)((int)it + nRepeat * 32), (void*)it, (uint)(((int)Module.hek(c) - (int)it >> 5) * 32));
		Module.hie(it, rValue, nRepeat);
		*(int*)((int)c + 8) = Module.hbj(c) + nRepeat;
		int num2 = *(int*)c + num * 32;
		return (INKNOTEGUIDE*)num2;
	}

	public static unsafe INKNOTEGUIDE* hek(ve* c)
	{
		int num = *(int*)c + *(int*)((int)c + 8) * 32;
		return (INKNOTEGUIDE*)num;
	}

	/// <summary>
	/// Drops one reference on the INKNOTEDATA. If none remain, hko runs hky with flag 0 and then
	/// deletes the memory. The slot is cleared in both cases.
	/// </summary>
	public static unsafe void hel(uf* c)
	{
		if (*(int*)c != 0)
		{
			if (Module.hkn((INKNOTEDATA*)(*(int*)c)) == 0u)
			{
				Module.hko((INKNOTEDATA*)(*(int*)c));
			}
			*(int*)c = 0;
		}
	}

	/// <summary>
	/// Takes a reference on a non-null INKNOTEDATA without changing the slot.
	/// </summary>
	public static unsafe void hem(uf* c)
	{
		if (*(int*)c != 0)
		{
			Module.hkp((INKNOTEDATA*)(*(int*)c));
		}
	}

	public static unsafe void heo(uh* c)
	{
		*(int*)c = 0;
		*(int*)((int)c + 4) = 0;
		*(int*)((int)c + 8) = 0;
	}

	public static unsafe ug* hep(uh* c, ug* it, ug* rValue)
	{
		ug* result = Module.hep(c, it, rValue, 1);
		return result;
	}

	/// <summary>
	/// heq and her do for INKNOTEPAGE handles what hel and hem do for INKNOTEDATA.
	/// </summary>
	public static unsafe void heq(ug* c)
	{
		if (*(int*)c != 0)
		{
			if (Module.hkq((INKNOTEPAGE*)(*(int*)c)) == 0u)
			{
				Module.hkr((INKNOTEPAGE*)(*(int*)c));
			}
			*(int*)c = 0;
		}
	}

	public static unsafe void her(ug* c)
	{
		if (*(int*)c != 0)
		{
			Module.hks((INKNOTEPAGE*)(*(int*)c));
		}
	}

	/// <summary>
	/// The same release and add-reference pair for ui objects, through hkt, hku and hkv.
	/// </summary>
	public static unsafe void hes(uj* c)
	{
		if (*(int*)c != 0)
		{
			if (Module.hkt((ui*)(*(int*)c)) == 0u)
			{
				Module.hku((ui*)(*(int*)c));
			}
			*(int*)c = 0;
		}
	}

	public static unsafe void het(uj* c)
	{
		if (*(int*)c != 0)
		{
			Module.hkv((ui*)(*(int*)c));
		}
	}

	public static unsafe void heu(ui* c)
	{
		*(int*)c = 0;
		*(int*)((int)c + 4) = 0;
		*(int*)((int)c + 8) = 0;
	}

	public static unsafe ir* hev(ui* c, ir* it, ir* rValue)
	{
		ir* result = Module.hev(c, it, rValue, 1);
		return result;
	}

	public static unsafe ir* hew(ui* c)
	{
		int num = *(int*)c + *(int*)((int)c + 8) * 4;
		return (ir*)num;
	}

	public static unsafe void hey(iy* c)
	{
		Module.hik(*(int*)c);
	}

	/// <summary>
	/// Copies the IInkPage pointer stored at handle without adding a reference; hin, hit and hiz do
	/// the same for their types.
	/// </summary>
	[SpecialName]
	public static unsafe jn* egu(jn* c, IInkPage** handle)
	{
		*(int*)c = *(int*)handle;
		return c;
	}

	public static unsafe void hez(um* c)
	{
		Module.hil(*(int*)c);
	}

	public static unsafe uz* hfd(vc* c)
	{
		int num = *(int*)c;
		return (uz*)num;
	}

	public static unsafe void hfe(vq* c)
	{
		Module.hio(c);
	}

	/// <summary>
	/// The contained object sits 8 bytes into uz; hfl, hfm and hfn pass it to cwe, cwf and cwg as a
	/// CWxComObjectRoot. The same arrangement repeats for vg, vm and wd.
	/// </summary>
	public static unsafe uz.CContainedObject* hfk(uz* c)
	{
		int num = (int)c + 8;
		return (uz.CContainedObject*)num;
	}

	public static unsafe int hfl(uz.CContainedObject* c, _GUID* riid, void** ppvObj)
	{
		int result = Module.cwe((CWxComObjectRoot*)c, riid, ppvObj);
		return result;
	}

	public static unsafe uint hfm(uz.CContainedObject* c)
	{
		uint result = Module.cwf((CWxComObjectRoot*)c);
		return result;
	}

	public static unsafe uint hfn(uz.CContainedObject* c)
	{
		uint result = Module.cwg((CWxComObjectRoot*)c);
		return result;
	}

	/// <summary>
	/// Stores the va pointer, then calls hiq, which passes it to hjp; hgl and hhh follow the same
	/// pattern.
	/// </summary>
	[SpecialName]
	public static unsafe vb* hfp(vb* c, va* pIFace)
	{
		*(int*)c = (int)pIFace;
		vb* result = c;
		Module.hiq(result);
		return result;
	}

	public static unsafe void hfq(vb* c)
	{
		Module.hir(c);
	}

	public static unsafe va* hfr(vb* c)
	{
		int num = *(int*)c;
		return (va*)num;
	}

	public static unsafe vg* hfz(vj* c)
	{
		int num = *(int*)c;
		return (vg*)num;
	}

	public static unsafe void hga(vr* c)
	{
		Module.hiu(c);
	}

	public static unsafe vg.CContainedObject* hgg(vg* c)
	{
		int num = (int)c + 8;
		return (vg.CContainedObject*)num;
	}

	public static unsafe int hgh(vg.CContainedObject* c, _GUID* riid, void** ppvObj)
	{
		int result = Module.cwe((CWxComObjectRoot*)c, riid, ppvObj);
		return result;
	}

	public static unsafe uint hgi(vg.CContainedObject* c)
	{
		uint result = Module.cwf((CWxComObjectRoot*)c);
		return result;
	}

	public static unsafe uint hgj(vg.CContainedObject* c)
	{
		uint result = Module.cwg((CWxComObjectRoot*)c);
		return result;
	}

	[SpecialName]
	public static unsafe vi* hgl(vi* c, vh* pIFace)
	{
		*(int*)c = (int)pIFace;
		vi* result = c;
		Module.hiw(result);
		return result;
	}

	public static unsafe void hgm(vi* c)
	{
		Module.hix(c);
	}

	public static unsafe vh* hgn(vi* c)
	{
		int num = *(int*)c;
		return (vh*)num;
	}

	public static unsafe vm* hgv(vo* c)
	{
		int num = *(int*)c;
		return (vm*)num;
	}

	public static unsafe void hgw(vs* c)
	{
		Module.hja(c);
	}

	public static unsafe vm.CContainedObject* hhc(vm* c)
	{
		int num = (int)c + 8;
		return (vm.CContainedObject*)num;
	}

	public static unsafe int hhd(vm.CContainedObject* c, _GUID* riid, void** ppvObj)
	{
		int result = Module.cwe((CWxComObjectRoot*)c, riid, ppvObj);
		return result;
	}

	public static unsafe uint hhe(vm.CContainedObject* c)
	{
		uint result = Module.cwf((CWxComObjectRoot*)c);
		return result;
	}

	public static unsafe uint hhf(vm.CContainedObject* c)
	{
		uint result = Module.cwg((CWxComObjectRoot*)c);
		return result;
	}

	[SpecialName]
	public static unsafe vn* hhh(vn* c, ul* pIFace)
	{
		*(int*)c = (int)pIFace;
		vn* result = c;
		Module.hjc(result);
		return result;
	}

	public static unsafe void hhi(vn* c)
	{
		Module.hjd(c);
	}

	public static unsafe ul* hhj(vn* c)
	{
		int num = *(int*)c;
		return (ul*)num;
	}

	/// <summary>
	/// Advances p over n 16-byte tagRECT elements with no per-element action; n of zero or less
	/// does nothing.
	/// </summary>
	public static unsafe void hhy(tagRECT* p, int n)
	{
		while (true)
		{
			int num = n;
			n--;
			if (num <= 0)
			{
				break;
			}
			p = (tagRECT*)((int)p + 16);
		}
	}

	public static unsafe void hhz(tagRECT* p)
	{
		Module.dua((byte*)p);
	}

	public static unsafe void hia(iq* c)
	{
		Module.elw(c);
		Module.ego(c);
	}

	public static unsafe void hib(byte* p, int n)
	{
		while (true)
		{
			int num = n;
			n--;
			if (num <= 0)
			{
				break;
			}
			p++;
		}
	}

	/// <summary>
	/// Allocates nLen bytes through juw with a second argument of 0; hjf, hjy and hka do the same,
	/// scaled by 32 or 4 bytes per element.
	/// </summary>
	public static unsafe byte* hic(int nLen)
	{
		void* num = Module.juw((uint)nLen, 0);
		return (byte*)num;
	}

	public static unsafe void hid(byte* p)
	{
		Module.dua(p);
	}

	public static unsafe void hig(ve* c)
	{
		*(int*)c = 0;
		*(int*)((int)c + 4) = 0;
		*(int*)((int)c + 8) = 0;
	}

	/// <summary>
	/// Runs hje over the counted elements and frees them with hjg; only the data pointer is cleared
	/// here, and hig resets the rest.
	/// </summary>
	public static unsafe void hih(ve* c)
	{
		if (*(int*)c != 0)
		{
			Module.hje((INKNOTEGUIDE*)(*(int*)c), *(int*)((int)c + 8));
			Module.hjg((INKNOTEGUIDE*)(*(int*)c));
			*(int*)c = 0;
		}
	}

	[SpecialName]
	public static unsafe ve* hii(ve* c)
	{
		Module.hig(c);
		return c;
	}

	public static unsafe void hij(ve* c)
	{
		Module.hih(c);
	}

	/// <summary>
	/// The default uf handle holds null, which hel and hem both skip.
	/// </summary>
	[SpecialName]
	public static unsafe uf* hbm(uf* c)
	{
		*(int*)c = 0;
		return c;
	}

	/// <summary>
	/// Same insert as the INKNOTEGUIDE one but for 4-byte ug handle elements, with a shift of 2
	/// turning byte distance into an index. Example: data 2000, count 3, it 2008 gives index 2. One
	/// element moves from 2008 to 2012, hjh writes rValue at 2008, and the count becomes 4.
	/// </summary>
	public static unsafe ug* hep(uh* c, ug* it, ug* rValue, int nRepeat)
	{
		int num = (int)((int)it - *(int*)c >> 2);
		Module.hji(c, Module.hbx(c) + nRepeat);
		it = (ug*)(*(int*)c + num * 4);
		Module.memmove((void*)((int)it + nRepeat * 4), (void*)it, (uint)(((int)Module.hca(c) - (int)it >> 2) * 4));
		Module.hjh(it, rValue, nRepeat);
		*(int*)((int)c + 8) = Module.hbx(c) + nRepeat;
		int num2 = *(int*)c + num * 4;
		return (ug*)num2;
	}

	/// <summary>
	/// The same insert for ir elements, using hjk to grow, hjl for the count and hjj to fill.
	/// </summary>
	public static unsafe ir* hev(ui* c, ir* it, ir* rValue, int nRepeat)
	{
		int num = (int)((int)it - *(int*)c >> 2);
		Module.hjk(c, Module.hjl(c) + nRepeat);
		it = (ir*)(*(int*)c + num * 4);
		Module.memmove((void*)((int)it + nRepeat * 4), (void*)it, (uint)(((int)Module.hew(c) - (int)it >> 2) * 4));
		Module.hjj(it, rValue, nRepeat);
		*(int*)((int)c + 8) = Module.hjl(c) + nRepeat;
		int num2 = *(int*)c + num * 4;
		return (ir*)num2;
	}

	public static unsafe void him(vc* c)
	{
		Module.hjm(*(int*)c);
	}

	[SpecialName]
	public static unsafe vq* hin(vq* c, uz** handle)
	{
		*(int*)c = *(int*)handle;
		return c;
	}

	/// <summary>
	/// Releases through hjn only when the slot differs from hjo's null value, then resets it to
	/// that value, so repeated calls do nothing; hiu and hja do the same for vg and vm.
	/// </summary>
	public static unsafe void hio(vq* c)
	{
		if (*(int*)c != (int)Module.hjo())
		{
			Module.hjn(*(int*)c);
			*(int*)c = (int)Module.hjo();
		}
	}

	public static unsafe void hiq(vb* c)
	{
		Module.hjp(*(int*)c);
	}

	public static unsafe void his(vj* c)
	{
		Module.hjq(*(int*)c);
	}

	[SpecialName]
	public static unsafe vr* hit(vr* c, vg** handle)
	{
		*(int*)c = *(int*)handle;
		return c;
	}

	public static unsafe void hiu(vr* c)
	{
		if (*(int*)c != (int)Module.hjs())
		{
			Module.hjr(*(int*)c);
			*(int*)c = (int)Module.hjs();
		}
	}

	public static unsafe void hiw(vi* c)
	{
		Module.hjt(*(int*)c);
	}

	public static unsafe void hiy(vo* c)
	{
		Module.hju(*(int*)c);
	}

	[SpecialName]
	public static unsafe vs* hiz(vs* c, vm** handle)
	{
		*(int*)c = *(int*)handle;
		return c;
	}

	public static unsafe void hja(vs* c)
	{
		if (*(int*)c != (int)Module.hjw())
		{
			Module.hjv(*(int*)c);
			*(int*)c = (int)Module.hjw();
		}
	}

	public static unsafe void hjc(vn* c)
	{
		Module.hjx(*(int*)c);
	}

	/// <summary>
	/// Inserts nLen 24-byte alternates copied from pStart before it, dividing by 24 to get the
	/// index; unlike the other inserts, it returns nothing. Example: data 3000, count 2, it 3024
	/// gives index 1. The one tail element moves to 3024 + nLen*24, and kta copies nLen items into
	/// the gap.
	/// </summary>
	public static unsafe void ktb(iq* c, INKPLUSALTERNATE* it, INKPLUSALTERNATE* pStart, int nLen)
	{
		int num = (int)((int)it - *(int*)c) / 24;
		Module.egn(c, Module.edl(c) + nLen);
		it = (INKPLUSALTERNATE*)(*(int*)c + num * 24);
		Module.memmove((void*)((int)it + nLen * 24), (void*)it, (uint)((int)((int)Module.edn(c) - (int)it) / 24 * 24));
		Module.kta(it, pStart, nLen);
		*(int*)((int)c + 8) = Module.edl(c) + nLen;
	}

	/// <summary>
	/// The same empty walk as hhy, over 32-byte INKNOTEGUIDE elements.
	/// </summary>
	public unsafe static void hje(INKNOTEGUIDE* p, int n)
	{
		while (true)
		{
			int num = n;
			n--;
			if (num <= 0)
			{
				break;
			}
			p = (INKNOTEGUIDE*)((int)p + 32);
		}
	}

	public unsafe static INKNOTEGUIDE* hjf(int nLen)
	{
		void* num = Module.juw((uint)(nLen * 32), 0);
		return (INKNOTEGUIDE*)num;
	}

	public unsafe static void hjg(INKNOTEGUIDE* p)
	{
		Module.dua((byte*)p);
	}

	public static unsafe int hjl(ui* c)
	{
		int result = *(int*)((int)c + 8);
		return result;
	}

	/// <summary>
	/// hjo, hjs and hjw supply the null pointer that the release routines compare against and reset
	/// to.
	/// </summary>
	public static unsafe uz* hjo()
	{
		int result = 0;
		return (uz*)result;
	}

	public static unsafe vg* hjs()
	{
		int result = 0;
		return (vg*)result;
	}

	public static unsafe vm* hjw()
	{
		int result = 0;
		return (vm*)result;
	}

	public unsafe static ug* hjy(int nLen)
	{
		void* num = Module.juw((uint)(nLen * 4), 0);
		return (ug*)num;
	}

	public unsafe static void hjz(ug* p)
	{
		Module.dua((byte*)p);
	}

	/// <summary>
	/// Copy construction of a ug handle: shares r's page and adds a reference through her.
	/// </summary>
	[SpecialName]
	public static unsafe ug* hcb(ug* c, ug* r)
	{
		*(int*)c = *(int*)r;
		her(c);
		return c;
	}

	public unsafe static ir* hka(int nLen)
	{
		void* num = Module.juw((uint)(nLen * 4), 0);
		return (ir*)num;
	}

	public unsafe static void hkb(ir* p)
	{
		Module.dua((byte*)p);
	}

	/// <summary>
	/// Decodes a low-group-first 7-bit variable-length value into a ushort and returns the pointer
	/// past the last byte read. Each byte with bit 7 set contributes ((byte + 1) &amp; 127),
	/// shifted 7 bits further per byte. The first byte without bit 7 adds its low 7 bits and ends
	/// the loop. Example: bytes 0x81 0x02 give 2, plus 2 &lt;&lt; 7 = 256, storing 258 and
	/// advancing two bytes.
	/// </summary>
	public static unsafe byte* hkd(ushort* punValue, byte* pabyBuffer)
	{
		ushort num = 0;
		uint num2 = 0u;
		while ((*pabyBuffer & 128) != 0)
		{
			num |= (ushort)((uint)((*pabyBuffer + 1) & 127) << (int)num2);
			pabyBuffer++;
			num2 += 7u;
		}
		num |= (ushort)((uint)((ushort)(*pabyBuffer & 127)) << (int)num2);
		pabyBuffer++;
		*punValue = num;
		return pabyBuffer;
	}

	/// <summary>
	/// The count lives in the 8-byte-aligned slot at or below p - 8: for p at 0x1010 that slot is
	/// 0x1008. hdx treats a result of 0 as the last reference.
	/// </summary>
	public static unsafe uint hki(uh* p)
	{
		uint result = Module.WxInterlockedAdd((uint*)((int)p - 8 & -8), -1) - 1u;
		return result;
	}

	/// <summary>
	/// Runs the destructor with flag 0, so hkw does not free, then frees the block itself with
	/// delete.
	/// </summary>
	public static unsafe void hkj(uh* p)
	{
		Module.hkw(p, 0u);
		Module.delete((void*)p, 0);
	}

	/// <summary>
	/// Increment counterpart of hki, on the same header slot.
	/// </summary>
	public static unsafe uint hkk(uh* p)
	{
		uint result = Module.WxInterlockedAdd((uint*)((int)p - 8 & -8), 1) + 1u;
		return result;
	}

	public static unsafe uint hkl(tf* p)
	{
		uint result = Module.WxInterlockedAdd((uint*)((int)p - 8 & -8), -1) - 1u;
		return result;
	}

	public static unsafe void hkm(tf* p)
	{
		Module.hkx(p, 0u);
		Module.delete((void*)p, 0);
	}

	public static unsafe uint hkn(INKNOTEDATA* p)
	{
		uint result = Module.WxInterlockedAdd((uint*)((int)p - 8 & -8), -1) - 1u;
		return result;
	}

	public static unsafe void hko(INKNOTEDATA* p)
	{
		Module.hky(p, 0u);
		Module.delete((void*)p, 0);
	}

	public static unsafe uint hkp(INKNOTEDATA* p)
	{
		uint result = Module.WxInterlockedAdd((uint*)((int)p - 8 & -8), 1) + 1u;
		return result;
	}

	public static unsafe uint hkq(INKNOTEPAGE* p)
	{
		uint result = Module.WxInterlockedAdd((uint*)((int)p - 8 & -8), -1) - 1u;
		return result;
	}

	public static unsafe void hkr(INKNOTEPAGE* p)
	{
		Module.hkz(p, 0u);
		Module.delete((void*)p, 0);
	}

	public static unsafe uint hks(INKNOTEPAGE* p)
	{
		uint result = Module.WxInterlockedAdd((uint*)((int)p - 8 & -8), 1) + 1u;
		return result;
	}

	public static unsafe uint hkt(ui* p)
	{
		uint result = Module.WxInterlockedAdd((uint*)((int)p - 8 & -8), -1) - 1u;
		return result;
	}

	public static unsafe void hku(ui* p)
	{
		Module.hla(p, 0u);
		Module.delete((void*)p, 0);
	}

	public static unsafe uint hkv(ui* p)
	{
		uint result = Module.WxInterlockedAdd((uint*)((int)p - 8 & -8), 1) + 1u;
		return result;
	}

	/// <summary>
	/// Bit 0 of e makes this free c after hle clears its contents; hkj, hkm, hko, hkr and hku all
	/// pass 0 and free separately.
	/// </summary>
	public static unsafe void* hkw(uh* c, uint e)
	{
		Module.hle(c);
		if ((e & 1u) != 0u)
		{
			Module.delete((void*)c);
		}
		uh* result = c;
		return (void*)result;
	}

	public static unsafe void* hkx(tf* c, uint e)
	{
		Module.hld(c);
		if ((e & 1u) != 0u)
		{
			Module.delete((void*)c);
		}
		tf* result = c;
		return (void*)result;
	}

	public static unsafe void* hky(INKNOTEDATA* c, uint e)
	{
		Module.hlb(c);
		if ((e & 1u) != 0u)
		{
			Module.delete((void*)c);
		}
		INKNOTEDATA* result = c;
		return (void*)result;
	}

	public static unsafe void* hkz(INKNOTEPAGE* c, uint e)
	{
		Module.hlc(c);
		if ((e & 1u) != 0u)
		{
			Module.delete((void*)c);
		}
		INKNOTEPAGE* result = c;
		return (void*)result;
	}

	public static unsafe void* hla(ui* c, uint e)
	{
		Module.hlf(c);
		if ((e & 1u) != 0u)
		{
			Module.delete((void*)c);
		}
		ui* result = c;
		return (void*)result;
	}

	public static unsafe void hld(tf* c)
	{
		Module.hlg(c);
	}

	public static unsafe void hle(uh* c)
	{
		Module.hlh(c);
	}

	public static unsafe void hlf(ui* c)
	{
		Module.hli(c);
	}

	/// <summary>
	/// If the key differs from the null value from hlj, gxb receives it and the slot is reset to
	/// that value, so a second call does nothing.
	/// </summary>
	public static unsafe void hlg(tf* c)
	{
		if (*(int*)c != (int)Module.hlj())
		{
			Module.gxb(*(int*)c);
			*(int*)c = (int)Module.hlj();
		}
	}

	/// <summary>
	/// Destroys each counted ug handle in place with hlk, frees the array with hjz, and clears the
	/// data pointer.
	/// </summary>
	public static unsafe void hlh(uh* c)
	{
		if (*(int*)c != 0)
		{
			Module.hlk((ug*)(*(int*)c), *(int*)((int)c + 8));
			Module.hjz((ug*)(*(int*)c));
			*(int*)c = 0;
		}
	}

	public static unsafe void hli(ui* c)
	{
		if (*(int*)c != 0)
		{
			Module.hll((ir*)(*(int*)c), *(int*)((int)c + 8));
			Module.hkb((ir*)(*(int*)c));
			*(int*)c = 0;
		}
	}

	public static unsafe HKEY__* hlj()
	{
		int result = 0;
		return (HKEY__*)result;
	}

	/// <summary>
	/// Calls hlm with flag 0 on each 4-byte ug slot, releasing its page reference without freeing
	/// the slot, which belongs to the array.
	/// </summary>
	public static unsafe void hlk(ug* p, int n)
	{
		while (true)
		{
			int num = n;
			n--;
			if (num <= 0)
			{
				break;
			}
			ug* p2 = p;
			p = (ug*)((int)p + 4);
			Module.hlm(p2, 0u);
		}
	}

	/// <summary>
	/// The same as hlk for ir slots, through hln, whose cleanup is dzw.
	/// </summary>
	public static unsafe void hll(ir* p, int n)
	{
		while (true)
		{
			int num = n;
			n--;
			if (num <= 0)
			{
				break;
			}
			ir* p2 = p;
			p = (ir*)((int)p + 4);
			Module.hln(p2, 0u);
		}
	}

	public static unsafe void* hlm(ug* c, uint e)
	{
		Module.hcc(c);
		if ((e & 1u) != 0u)
		{
			Module.delete((void*)c);
		}
		ug* result = c;
		return (void*)result;
	}

	public static unsafe void* hln(ir* c, uint e)
	{
		Module.dzw(c);
		if ((e & 1u) != 0u)
		{
			Module.delete((void*)c);
		}
		ir* result = c;
		return (void*)result;
	}

	/// <summary>
	/// Same decoding as hkd, but into an int, so more 7-bit groups fit before bits shift out.
	/// </summary>
	public static unsafe byte* hlo(int* punValue, byte* pabyBuffer)
	{
		int num = 0;
		uint num2 = 0u;
		while ((*pabyBuffer & 128) != 0)
		{
			num |= (int)((*pabyBuffer + 1 & 127) << (int)num2);
			pabyBuffer++;
			num2 += 7u;
		}
		num |= (int)((*pabyBuffer & 127) << (int)num2);
		pabyBuffer++;
		*punValue = num;
		return pabyBuffer;
	}

	[SpecialName]
	public static unsafe CWxTimeSpan* cwy(CWxTimeSpan* c)
	{
		*(double*)c = 0.0;
		return c;
	}

	public static unsafe WXINTERFACEMAPENTRY* hnj(CNews* c)
	{
		WXINTERFACEMAPENTRY* result = Module.hni();
		return result;
	}

	/// <summary>
	/// The CNews pointer is taken to sit 152 bytes into its object; subtracting 152 and adding 8
	/// reaches the vy part. hnl through hnq forward to it this way and return e.
	/// </summary>
	public static unsafe CWxTime* hnl(CNews* c, CWxTime* e)
	{
		Module.hou((vy*)((int)c - 152 + 8), e);
		CWxTime* result = e;
		return result;
	}

	public static unsafe CWxTime* hnm(CNews* c, CWxTime* e)
	{
		Module.hov((vy*)((int)c - 152 + 8), e);
		CWxTime* result = e;
		return result;
	}

	public static unsafe CWxTime* hnn(CNews* c, CWxTime* e)
	{
		Module.how((vy*)((int)c - 152 + 8), e);
		CWxTime* result = e;
		return result;
	}

	public static unsafe bu* hno(CNews* c, bu* e)
	{
		Module.hox((vy*)((int)c - 152 + 8), e);
		bu* result = e;
		return result;
	}

	public static unsafe cu* hnp(CNews* c, cu* e)
	{
		Module.hpb((vy*)((int)c - 152 + 8), e);
		cu* result = e;
		return result;
	}

	public static unsafe cl* hnq(CNews* c, cl* e)
	{
		Module.hpc((vy*)((int)c - 152 + 8), e);
		cl* result = e;
		return result;
	}

	/// <summary>
	/// Reads the ef at object offset 60, the same ef that hnx, hny and hob reach at vy offset 52.
	/// It picks entry 9 with det and converts it through cyl.
	/// </summary>
	public static unsafe int hnr(CNews* c)
	{
		int result = Module.cyl(Module.det((ef*)((int)c - 152 + 60), 9));
		return result;
	}

	/// <summary>
	/// Calls cyi with entries 2 and 1 of that ef; hny uses entries 3 and 2, and hob uses entry 6
	/// with the constant 1.
	/// </summary>
	public static unsafe void hnx(vy* c)
	{
		Module.cyi(Module.det((ef*)((int)c + 52), 2), Module.det((ef*)((int)c + 52), 1));
	}

	public static unsafe void hny(vy* c)
	{
		Module.cyi(Module.det((ef*)((int)c + 52), 3), Module.det((ef*)((int)c + 52), 2));
	}

	public static unsafe void hob(vy* c)
	{
		Module.cyi(Module.det((ef*)((int)c + 52), 6), 1);
	}

	/// <summary>
	/// hof, hoq and hos do nothing, and hot reports false for every vy.
	/// </summary>
	public unsafe static void hof(vy* c)
	{
	}

	public static unsafe void hog(vy* c)
	{
		Module.hpz(c);
	}

	public unsafe static void hoq(vy* c, IObjProp* pIObjProp)
	{
	}

	public unsafe static void hos(vy* c)
	{
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe static bool hot(vy* c)
	{
		bool result = false;
		return result;
	}

	/// <summary>
	/// Stores the coordinator in the eg at offset 8 and the path in the an at offset 12, then
	/// clears the byte flags at offsets 49 and 140.
	/// </summary>
	public static unsafe void hpd(vy* c, IPersistCoordinator* pIPersistCoordinator, ushort* pwzPath)
	{
		Module.djz((eg*)((int)c + 8), pIPersistCoordinator);
		Module.dcm((an*)((int)c + 12), pwzPath);
		*(sbyte*)((int)c + 49) = 0;
		*(sbyte*)((int)c + 140) = 0;
	}

	/// <summary>
	/// hpl and hqc treat the whole value as an an and pass it to dci.
	/// </summary>
	public unsafe static void hpl(vx* c)
	{
		Module.dci((an*)c);
	}

	public static unsafe WXINTERFACEMAPENTRY* hpr(wb* c)
	{
		WXINTERFACEMAPENTRY* result = Module.hqd();
		return result;
	}

	public static unsafe int hpt(wb* c, int fLock)
	{
		if (fLock != 0)
		{
			Module.cvv();
		}
		else
		{
			Module.cvw();
		}
		return 0;
	}

	/// <summary>
	/// Reinterprets wg as wh, whose cleanup runs through hqg and then hrj.
	/// </summary>
	public static unsafe void hpw(wg* c)
	{
		Module.hqg((wh*)c);
	}

	public static unsafe void hqc(vz* c)
	{
		Module.dci((an*)c);
	}

	public static unsafe wd* hqf(wg* c)
	{
		int num = *(int*)c;
		return (wd*)num;
	}

	public static unsafe void hqg(wh* c)
	{
		Module.hrj(c);
	}

	public static unsafe wd.CContainedObject* hqm(wd* c)
	{
		int num = (int)c + 8;
		return (wd.CContainedObject*)num;
	}

	public static unsafe int hqn(wd.CContainedObject* c, _GUID* riid, void** ppvObj)
	{
		int result = Module.cwe((CWxComObjectRoot*)c, riid, ppvObj);
		return result;
	}

	public static unsafe uint hqo(wd.CContainedObject* c)
	{
		uint result = Module.cwf((CWxComObjectRoot*)c);
		return result;
	}

	public static unsafe uint hqp(wd.CContainedObject* c)
	{
		uint result = Module.cwg((CWxComObjectRoot*)c);
		return result;
	}
}
