internal partial class Module
{
	/// <summary>
	/// Two ut values are equal only when their first 32-bit fields match and ebo returns 0 for the
	/// dq parts starting at byte 4; the &amp;&amp; skips ebo when the first fields differ.
	/// </summary>
	[global::System.Runtime.CompilerServices.SpecialName]
	[return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]
	public static unsafe bool gfq(ut* x, ut* y)
	{
		int result;
		if (*(int*)x == *(int*)y && ebo((dq*)((nint)x + 4), (dq*)((nint)y + 4)) == 0)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	/// <summary>
	/// Passes the int stored at byte 24 of the vc object to fwa, together with the caller's error
	/// buffer.
	/// </summary>
	public static unsafe void gfy(vc* b, ushort* pwzError)
	{
		fwa(pwzError, *(int*)((nint)b + 24));
	}

	public static unsafe WXINTERFACEMAPENTRY* ggw(CObjProp.CPropStream* b)
	{
		return ggv();
	}

	/// <summary>
	/// Each of these stream methods returns the same fixed negative HRESULT without reading or
	/// changing its arguments, so callers always get a failure code from them.
	/// </summary>
	public static unsafe int ghb(CObjProp.CPropStream* b, IStream* pstm, _ULARGE_INTEGER cb, _ULARGE_INTEGER* pcbRead, _ULARGE_INTEGER* pcbWritten)
	{
		return -2147467263;
	}

	public static unsafe int ghc(CObjProp.CPropStream* b, uint grfCommitFlags)
	{
		return -2147467263;
	}

	public static unsafe int ghd(CObjProp.CPropStream* b)
	{
		return -2147467263;
	}

	public static unsafe int ghe(CObjProp.CPropStream* b, _ULARGE_INTEGER libOffset, _ULARGE_INTEGER cb, uint dwLockType)
	{
		return -2147467263;
	}

	public static unsafe int ghf(CObjProp.CPropStream* b, _ULARGE_INTEGER libOffset, _ULARGE_INTEGER cb, uint dwLockType)
	{
		return -2147467263;
	}

	public static unsafe int ghh(CObjProp.CPropStream* b, IStream** ppstm)
	{
		return -2147467263;
	}

	/// <summary>
	/// Stores the requested access value at byte 16 and clears the byte flag at 164, so setting a
	/// new access mode also resets that flag.
	/// </summary>
	public static unsafe void ghi(CObjProp* b, int fPropAccess)
	{
		*(int*)((nint)b + 16) = fPropAccess;
		*(sbyte*)((nint)b + 164) = 0;
	}

	public static unsafe void ghl(ww* b)
	{
		ghv(b);
	}

	public static unsafe WXINTERFACEMAPENTRY* gic(CObjStream* b)
	{
		return gib();
	}

	public static unsafe void gid(CInodeUserLock* b)
	{
		gif(b);
	}

	/// <summary>
	/// Drops any lock this object already holds before it tries for the new one, so a failed
	/// attempt leaves the object holding nothing.
	/// </summary>
	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	public static unsafe bool gie(CInodeUserLock* b, CInode* pObject, uint ulTimeout)
	{
		gif(b);
		// The inode pointer is stored only after fhi reports success; a zero field at offset 0
		// means no lock is held.
		if (fhi(pObject, ulTimeout))
		{
			*(int*)b = (int)pObject;
			return true;
		}
		return false;
	}

	/// <summary>
	/// Releases the held inode lock through fhj and zeroes the field, which makes a second call do
	/// nothing.
	/// </summary>
	public static unsafe void gif(CInodeUserLock* b)
	{
		uint val = (uint)(*(int*)b);
		if (val != 0)
		{
			fhj(val);
			*(int*)b = 0;
		}
	}

	public static unsafe WXINTERFACEMAPENTRY* gih(CLockBytesOnInode* b)
	{
		return gig();
	}

	public static unsafe int giw(CObjStream* b)
	{
		return -2147467263;
	}

	public static unsafe int gja(CObjStream* b, IStream** ppstm)
	{
		return -2147467263;
	}

	public static unsafe void gju(xm* b)
	{
		gkl((xa*)b);
	}

	public static unsafe void gjv(xc* b)
	{
		gkn((xd*)((nint)b + 8));
	}

	public static unsafe void gjw(xd* b)
	{
		gkn(b);
	}

	/// <summary>
	/// Releases one reference to a shared buffer. The count lives in front of the data: (val - 8)
	/// rounded down to a multiple of 8 is its address, so for val 0x1010 the count is at 0x1008.
	/// </summary>
	public static unsafe void gkn(xd* b)
	{
		int intPtr;
		uint val = (uint)(*(int*)b);
		if (val != 0)
		{
			// The code treats a result of 1 from WxInterlockedAdd as the last reference being
			// dropped; only then are glo and delete run on the block. The field is cleared in both
			// cases.
			if (WxInterlockedAdd(val - 8u & 0xFFFFFFF8u, -1) - 1u == 0u)
			{
				intPtr = *(int*)b;
				glo(intPtr);
				delete((void*)intPtr, 0);
			}
			*(int*)b = 0;
		}
	}

	/// <summary>
	/// Adds one reference to the same count that gkn decrements; a null buffer is left alone.
	/// </summary>
	public static unsafe void gko(xd* b)
	{
		uint val = (uint)(*(int*)b);
		if (val != 0)
		{
			WxInterlockedAdd(val - 8u & 0xFFFFFFF8u, 1);
		}
	}

	/// <summary>
	/// Allocates a 24-byte node and copies rValue into it at offset 12 through glf. If glf throws,
	/// flag stays false and the finally block frees the node, so the half-built node is not leaked.
	/// </summary>
	public static unsafe xa.CNode* gkp(xc* rValue)
	{
		xa.CNode* ptr = (xa.CNode*)@new(24u, 0);
		bool flag = false;
		xa.CNode* result;
		try
		{
			if (ptr != null)
			{
				result = glf(ptr, rValue);
			}
			else
			{
				result = null;
			}
			flag = true;
		}
		finally
		{
			if (!flag)
			{
				delete((void*)ptr, 0);
			}
		}
		return result;
	}

	/// <summary>
	/// Tears down the container in a fixed order: gkx first, then the parts at offsets 24, 56 and
	/// 44.
	/// </summary>
	public static unsafe void gkr(xa* b)
	{
		gkx(b);
		gkz((xr*)((nint)b + 24));
		gle((xq*)((nint)b + 56));
		glb((xp*)((nint)b + 44));
	}

	public static unsafe void gkv(xq* b)
	{
		glc(b);
	}

	/// <summary>
	/// Allocates a 28-byte bucket whose embedded list head at offset 8 has both links pointing at
	/// itself and a zero count at offset 16, which marks it as empty. The pointer returned is the
	/// start of the block, not the list head.
	/// </summary>
	public static unsafe xa.CBucket* gkw()
	{
		xa.CBucket* intPtr;
		xa.CBucket* ptr = (xa.CBucket*)@new(28u, 0);
		bool flag = false;
		xa.CBucket* result;
		try
		{
			if (ptr != null)
			{
				intPtr = (xa.CBucket*)((nint)ptr + 8);
				*(int*)((nint)intPtr + 4) = (int)intPtr;
				*(int*)intPtr = (int)intPtr;
				*(int*)((nint)intPtr + 8) = 0;
				result = ptr;
			}
			else
			{
				result = null;
			}
			// flag is set only after every step above succeeds, so the finally block frees the
			// block only when an exception left it unfinished.
			flag = true;
		}
		finally
		{
			if (!flag)
			{
				delete((void*)ptr, 0);
			}
		}
		return result;
	}

	/// <summary>
	/// Frees the buffer and clears only the data pointer; capacity and count are left as they were,
	/// which is why gle resets them afterwards.
	/// </summary>
	public static unsafe void glc(xq* b)
	{
		uint val = (uint)(*(int*)b);
		if (val != 0)
		{
			gli((xa.CBucket**)val);
			*(int*)b = 0;
		}
	}

	/// <summary>
	/// Replaces the contents with nLength copies of rValue: after gle the count is 0, so the insert
	/// position works out to the start of the array.
	/// </summary>
	public static unsafe xq* gld(xq* b, int nLength, xa.CBucket** rValue)
	{
		gle(b);
		glj(b, (xa.CBucket**)(*(int*)((nint)b + 8) * 4 + *(int*)b), rValue, nLength);
		return b;
	}

	public static unsafe void gle(xq* b)
	{
		glc(b);
		*(int*)b = 0;
		*(int*)((nint)b + 4) = 0;
		*(int*)((nint)b + 8) = 0;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public static unsafe xa.CNode* glf(xa.CNode* b, xc* rValue)
	{
		glg((xc*)((nint)b + 12), rValue);
		return b;
	}

	/// <summary>
	/// When the pointer's address has bit 2 set (an address that is 4 more than a multiple of 8),
	/// the block handed to ivf starts 4 bytes earlier.
	/// </summary>
	public static unsafe void gli(xa.CBucket** p)
	{
		xa.CBucket** ptr = p;
		if (((nint)p & 4) != 0)
		{
			ptr = (xa.CBucket**)((nint)p - 4);
		}
		ivf((void*)ptr, 0);
	}

	/// <summary>
	/// Inserts nRepeat copies of *rValue before position it in a pointer array laid out as data at
	/// offset 0, capacity at 4 and count at 8, and returns the new position of the first inserted
	/// slot.
	/// </summary>
	public static unsafe xa.CBucket** glj(xq* b, xa.CBucket** it, xa.CBucket** rValue, int nRepeat)
	{
		int num;
		xa.CBucket** ptr;
		// The position is turned into an index before gll runs, because growing can move the
		// buffer and make the old pointer stale.
		int num2 = (int)((nint)it - *(int*)b >> 2);
		gll(b, nRepeat + *(int*)((nint)b + 8));
		num = *(int*)b;
		ptr = (xa.CBucket**)(num2 * 4 + num);
		// Shifts the tail, from the insert point to the old end, up by nRepeat slots. The byte
		// count is (count*4 - offset of ptr) rounded down to 4 bytes; with count 5, index 2 and
		// nRepeat 3, 12 bytes move from slot 2 to slot 5.
		memmove((void*)(nRepeat * 4 + (nint)ptr), (void*)ptr, (uint)(int)((*(int*)((nint)b + 8) << 2) - (nint)ptr + num >> 2 << 2));
		glk(ptr, rValue, nRepeat);
		*(int*)((nint)b + 8) = *(int*)((nint)b + 8) + nRepeat;
		// The result is rebuilt from the index and the current buffer pointer, so it stays correct
		// even after a reallocation.
		return (xa.CBucket**)(num2 * 4 + *(int*)b);
	}

	/// <summary>
	/// Writes *r into each of n consecutive slots, skipping a slot whose address is null, and
	/// returns the first slot. n of 0 or less writes nothing.
	/// </summary>
	public static unsafe xa.CBucket** glk(xa.CBucket** pDst, xa.CBucket** r, int n)
	{
		uint num;
		xa.CBucket** ptr;
		xa.CBucket** result = pDst;
		if (n > 0)
		{
			num = (uint)n;
			do
			{
				ptr = pDst;
				pDst = (xa.CBucket**)((nint)pDst + 4);
				if (ptr != null)
				{
					*(int*)ptr = *(int*)r;
				}
				num = num - 1;
			}
			while (num > 0);
		}
		return result;
	}

	/// <summary>
	/// Grows only when there is no buffer yet or nLen exceeds the capacity. The new capacity is the
	/// smallest power of two above max(nLen, count), at least 16: 15 gives 16, 20 gives 32 and 32
	/// gives 64.
	/// </summary>
	public static unsafe void gll(xq* b, int nLen)
	{
		if (*(int*)b == 0 || nLen > *(int*)((nint)b + 4))
		{
			int value = *(int*)((nint)b + 8);
			if (nLen <= value)
			{
				nLen = value;
			}
			nLen = nLen >> 4;
			int num = 0;
			if (nLen != 0)
			{
				do
				{
					nLen = nLen >> 1;
					num++;
				}
				while (nLen != 0);
			}
			nLen = 1 << num + 4;
			xa.CBucket** ptr = (xa.CBucket**)ive((uint)(nLen << 2), 0);
			// Only the count live elements are copied into the new buffer before the old one is
			// freed; slots beyond the count are left as ive returned them.
			memcpy((void*)ptr, (void*)(*(int*)b), (uint)(*(int*)((nint)b + 8) << 2));
			uint val = (uint)(*(int*)b);
			if (val != 0)
			{
				gli((xa.CBucket**)val);
			}
			*(int*)b = (int)ptr;
			*(int*)((nint)b + 4) = nLen;
		}
	}

	public static unsafe xb* glm(xb* b, sa* x, xd* y)
	{
		glp(b, x, y);
		return b;
	}

	/// <summary>
	/// Copies the three fields of the pair. Because the third field is a shared, counted buffer,
	/// gko adds a reference so that both objects own it.
	/// </summary>
	[System.Runtime.CompilerServices.SpecialName]
	public static unsafe xc* gln(xc* b, xb* rPair)
	{
		*(int*)b = *(int*)rPair;
		*(int*)((nint)b + 4) = *(int*)((nint)rPair + 4);
		xc* ptr = (xc*)((nint)b + 8);
		*(int*)ptr = *(int*)((nint)rPair + 8);
		gko((xd*)ptr);
		return b;
	}

	public static unsafe void glq(xa.CNode* b)
	{
		gjv((xc*)((nint)b + 12));
	}

	/// <summary>
	/// True only when this span is strictly greater; a NaN on either side makes it false.
	/// </summary>
	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	public static unsafe bool gme(CWxTimeSpan* b, CWxTimeSpan* dateSpan)
	{
		int result;
		if (*(double*)b > *(double*)dateSpan)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	/// <summary>
	/// Builds a span in days from its parts: seconds count 1/86400 of a day, minutes 1/1440 and
	/// hours 1/24. For 1 day, 12 hours, 0 minutes and 0 seconds it stores 1.5.
	/// </summary>
	public static unsafe void gmf(CWxTimeSpan* b, int lDays, int nHours, int nMins, int nSecs)
	{
		double num = (double)nSecs * 1.1574074074074073E-05 + (double)nMins * 0.0006944444444444445 + (double)nHours * 0.041666666666666664 + (double)lDays;
		*(double*)b = num;
		// Any result outside plus or minus 3615897 days is replaced by NaN, so callers must expect
		// NaN and not a clamped value.
		if (num < -3615897.0 || num > 3615897.0)
		{
			*(double*)b = global::System.Double.NaN;
		}
	}

	/// <summary>
	/// Non-negative values pass through unchanged. A negative value keeps its integer part and has
	/// its fraction mirrored: -1.25 gives ceil -1, then -1 - (-0.25) = -0.75.
	/// </summary>
	public static double gmg(double date)
	{
		if (date >= 0.0)
		{
			return date;
		}
		double num = ceil(date);
		return num - (date - num);
	}

	/// <summary>
	/// If the system time cannot be converted, the stored value becomes NaN instead of being left
	/// as whatever was there before.
	/// </summary>
	[System.Runtime.CompilerServices.SpecialName]
	public static unsafe CWxTime* gia(CWxTime* b, _SYSTEMTIME* systimeSrc)
	{
		if (!WxSystemTimeToVariantTime(systimeSrc, (double*)b))
		{
			*(double*)b = global::System.Double.NaN;
		}
		return b;
	}

	/// <summary>
	/// Copies each 2048-byte page from the buffer pointed to at offset 48 into the buffer pointed
	/// to at offset 80, for the page count at offset 88; a count of zero copies nothing.
	/// </summary>
	public static unsafe void gms(CPageMgr* b)
	{
		uint num = 0u;
		if (num < (uint)(*(int*)((nint)b + 88)))
		{
			CPageMgr* ptr = (CPageMgr*)((nint)b + 80);
			CPageMgr* ptr2 = (CPageMgr*)((nint)b + 48);
			int num2 = 0;
			do
			{
				memcpy((void*)(*(int*)ptr + num2), (void*)(*(int*)ptr2 + num2), 2048u);
				num++;
				num2 += 2048;
			}
			while (num < (uint)(*(int*)((nint)b + 88)));
		}
	}

	/// <summary>
	/// Fills the buffer pointed to at offset 68 with zeros, 2048 bytes for each of the pages
	/// counted at offset 76.
	/// </summary>
	public static unsafe void gmt(CPageMgr* b)
	{
		uint num = 0u;
		if (num < (uint)(*(int*)((nint)b + 76)))
		{
			CPageMgr* ptr = (CPageMgr*)((nint)b + 68);
			int num2 = 0;
			do
			{
				memset((void*)(*(int*)ptr + num2), 0, 2048u);
				num++;
				num2 += 2048;
			}
			while (num < (uint)(*(int*)((nint)b + 76)));
		}
	}

	public static unsafe uint gmw(CPageMgr* b)
	{
		return (uint)(*(int*)((nint)b + 44));
	}

	public static unsafe uint gmx(CPageMgr* b)
	{
		return 196613u;
	}

	/// <summary>
	/// True for page 0 and for every page whose value minus one is a multiple of 0x4000, such as 1,
	/// 16385 and 32769; false for every other page.
	/// </summary>
	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	public static bool gna(uint unPage)
	{
		int result;
		if (unPage != 0 && 0u != (unPage - 1u & 0x3FFFu))
		{
			result = 0;
		}
		else
		{
			result = 1;
		}
		return (byte)result != 0;
	}

	/// <summary>
	/// Offsets are counted from the end of the 16-byte header that gok writes at the start of page
	/// 0, so offset 0 here lands at byte 16.
	/// </summary>
	public static unsafe void gnd(CPageMgr* b, uint dwOffset, void* pBuffer, uint cBuffer)
	{
		gnn(b, 0u, dwOffset + 16u, pBuffer, cBuffer);
	}

	/// <summary>
	/// Flushes when no threshold is given (0) or when the cached count at offset 108 is above it.
	/// It aims to bring the count down to half the threshold, and returns true if any batch call to
	/// gnj returned true.
	/// </summary>
	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	public static unsafe bool gnk(CPageMgr* b, uint ulFlushIfMoreCachedThanThis)
	{
		bool result = false;
		if (ulFlushIfMoreCachedThanThis == 0 || (uint)(*(int*)((nint)b + 108)) > ulFlushIfMoreCachedThanThis)
		{
			// The amount to flush is cached minus half the threshold. With 600 cached and a
			// threshold of 400 that is 400, done as batches of 248 and 152; with a threshold of 0
			// the whole cached count is flushed.
			int num = *(int*)((nint)b + 108) - (int)(ulFlushIfMoreCachedThanThis >> 1);
			if (num > 0)
			{
				do
				{
					uint num2;
					if ((uint)num < 248u)
					{
						num2 = (uint)num;
					}
					else
					{
						num2 = 248u;
					}
					if (gnj(b, num2))
					{
						result = true;
					}
					num -= 248;
				}
				while (num > 0);
			}
		}
		return result;
	}

	public static unsafe WXINTERFACEMAPENTRY* gnq(CPageImp* b)
	{
		return gnp();
	}

	public static unsafe uint gnt(CPageImp* b)
	{
		return 2048u;
	}

	public static unsafe uint gnu(CPageImp* b)
	{
		return (uint)(*(int*)((nint)b + 8));
	}

	public static unsafe byte* gnv(CPageImp* b)
	{
		return (byte*)(*(int*)((nint)b + 12));
	}

	/// <summary>
	/// Writes the 2048-byte buffer back through gnm only when the dirty byte at offset 16 is set.
	/// The byte then stays set only if the caller does not ask for the buffer to become read-only.
	/// </summary>
	public static unsafe void gnx(CPageImp* b, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)] bool bMakeBufferReadOnly)
	{
		if (*(byte*)((nint)b + 16) != 0)
		{
			gnm(*(int*)((nint)b + 4), (uint)(*(int*)((nint)b + 8)), 0u, *(int*)((nint)b + 12), 2048u);
			*(bool*)((nint)b + 16) = !bMakeBufferReadOnly;
		}
	}

	/// <summary>
	/// Writes back a dirty page, then releases the buffer at offset 12 and clears the owner at
	/// offset 4. gnz releases the same way but discards changes without writing, and goa hands a
	/// dirty page to gng instead.
	/// </summary>
	public static unsafe void gny(CPageImp* b)
	{
		if (*(byte*)((nint)b + 16) != 0)
		{
			gnm(*(int*)((nint)b + 4), (uint)(*(int*)((nint)b + 8)), 0u, *(int*)((nint)b + 12), 2048u);
			*(sbyte*)((nint)b + 16) = 0;
		}
		euo((mm*)((nint)b + 12));
		*(int*)((nint)b + 4) = 0;
	}

	public static unsafe void gnz(CPageImp* b)
	{
		*(sbyte*)((nint)b + 16) = 0;
		euo((mm*)((nint)b + 12));
		*(int*)((nint)b + 4) = 0;
	}

	public static unsafe void goa(CPageImp* b)
	{
		if (*(byte*)((nint)b + 16) != 0)
		{
			gng(*(int*)((nint)b + 4), (uint)(*(int*)((nint)b + 8)));
			*(sbyte*)((nint)b + 16) = 0;
		}
		euo((mm*)((nint)b + 12));
		*(int*)((nint)b + 4) = 0;
	}

	public static unsafe uint god(CPageMgr* b)
	{
		return 2048u;
	}

	public static unsafe CWxTime* goh(CPageMgr* b, CWxTime* c)
	{
		*(double*)c = *(double*)((nint)b + 192);
		return c;
	}

	/// <summary>
	/// Writes the 16-byte header at offset 0 of page 0; gnd's offsets start just past this area.
	/// </summary>
	public static unsafe void gok(CPageMgr* b, CPageMgr.ODBMASTERPAGE* pHeader, uint ulBytes)
	{
		gnn(b, 0u, 0u, (void*)pHeader, 16u);
	}

	/// <summary>
	/// The field at offset 96 is set to 1 only while gom runs with false, and is reset to 0 after
	/// it returns.
	/// </summary>
	public static unsafe void gon(CPageMgr* b)
	{
		*(int*)((nint)b + 96) = 1;
		gom(b, false);
		*(int*)((nint)b + 96) = 0;
	}

	/// <summary>
	/// Hands the exception to the shared crash-and-shutdown routine, naming the component and
	/// passing no assembly.
	/// </summary>
	public static void ApplicationShutdown(global::System.Exception pException)
	{
		global::Garviria.Base.Shutdown.SendCrashAndShutdown(pException, "Spitfire", (global::System.Reflection.Assembly)null);
	}

	public static unsafe void gov(yk* b)
	{
		gpo(b);
	}

	/// <summary>
	/// Removes nLen pages starting at index nPos and returns the index of the page that now follows
	/// the removed range. The shift by 11 divides by the 2048-byte page size.
	/// </summary>
	public static unsafe int gow(yk* b, int nPos, int nLen)
	{
		int data = *(int*)b;
		return (int)((nint)gow(b, (CPageMgr.ODBTABLEPAGE*)(nPos * 2048 + data), (CPageMgr.ODBTABLEPAGE*)((nPos + nLen) * 2048 + data)) - data >> 11);
	}

	/// <summary>
	/// Only grows: new slots from the old count up to unNewLength are filled with copies of rValue.
	/// A smaller or equal length leaves the array as it is.
	/// </summary>
	public static unsafe void gox(yk* b, int unNewLength, CPageMgr.ODBTABLEPAGE* rValue)
	{
		int count = *(int*)((nint)b + 8);
		if (unNewLength > count)
		{
			gpn(b, unNewLength);
			gpm((CPageMgr.ODBTABLEPAGE*)(count * 2048 + *(int*)b), rValue, unNewLength - count);
			*(int*)((nint)b + 8) = unNewLength;
		}
	}

	/// <summary>
	/// Inserts one value before index nPos; evd below removes the range [nPos, nPos+nLen) and
	/// returns the index where the range began, using 4-byte elements.
	/// </summary>
	public static unsafe uint* ets(ou* b, int nPos, uint* rValue)
	{
		int data = *(int*)b;
		return ets(b, (uint*)(nPos * 4 + data), rValue, 1);
	}

	public static unsafe int evd(ou* b, int nPos, int nLen)
	{
		int data = *(int*)b;
		return (int)((nint)evd(b, (uint*)(nPos * 4 + data), (uint*)((nPos + nLen) * 4 + data)) - data >> 2);
	}

	public static unsafe void goz(ym* b)
	{
		gpq((xz*)b);
	}

	public static unsafe void gpa(yf* b)
	{
		yf* ptr = (yf*)((nint)b + 4);
		euo((mm*)ptr);
	}

	/// <summary>
	/// The new value goes to gps before euz releases the current one, so assigning an object to
	/// itself does not release it while it is still in use.
	/// </summary>
	[System.Runtime.CompilerServices.SpecialName]
	public static unsafe oa* gpc(oa* b, oa* r)
	{
		gps(*(int*)r);
		int value = *(int*)r;
		euz((oz*)b);
		*(int*)b = value;
		return b;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public static unsafe ye* gpd(ye* b, uint* x, ls* y)
	{
		*(int*)b = *(int*)x;
		ett((ls*)((nint)b + 4), y);
		return b;
	}

	public static unsafe void gpe(ye* b)
	{
		ye* ptr = (ye*)((nint)b + 4);
		euo((mm*)ptr);
	}

	public static unsafe void gpf(yj* b)
	{
		gpt(b);
	}

	/// <summary>
	/// Same growth rule as gll, but each element is a 2048-byte page. A request for 40 pages gives
	/// 64, so 131072 bytes are allocated.
	/// </summary>
	public static unsafe void gpn(yk* b, int nLen)
	{
		if (*(int*)b == 0 || nLen > *(int*)((nint)b + 4))
		{
			int value = *(int*)((nint)b + 8);
			if (nLen <= value)
			{
				nLen = value;
			}
			nLen = nLen >> 4;
			int num = 0;
			if (nLen != 0)
			{
				do
				{
					nLen = nLen >> 1;
					num++;
				}
				while (nLen != 0);
			}
			nLen = 1 << num + 4;
			CPageMgr.ODBTABLEPAGE* ptr = (CPageMgr.ODBTABLEPAGE*)ive((uint)(nLen * 2048), 0);
			memcpy((void*)ptr, (void*)(*(int*)b), (uint)(*(int*)((nint)b + 8) * 2048));
			uint val = (uint)(*(int*)b);
			if (val != 0)
			{
				gpu((CPageMgr.ODBTABLEPAGE*)val);
			}
			*(int*)b = (int)ptr;
			*(int*)((nint)b + 4) = nLen;
		}
	}

	public static unsafe void gpo(yk* b)
	{
		uint val = (uint)(*(int*)b);
		if (val != 0)
		{
			gpu((CPageMgr.ODBTABLEPAGE*)val);
			*(int*)b = 0;
		}
	}

	/// <summary>
	/// Erases the pages in [first, last) by moving the tail down over them, and returns a pointer
	/// to the first page after the erased range, rebuilt from the current buffer.
	/// </summary>
	public static unsafe CPageMgr.ODBTABLEPAGE* gow(yk* b, CPageMgr.ODBTABLEPAGE* first, CPageMgr.ODBTABLEPAGE* last)
	{
		int num = (int)((nint)last - (nint)first >> 11);
		nint num2 = (nint)first - *(int*)b >> 11;
		// Because the requested length is smaller than the count, gpn allocates here only when no
		// buffer exists yet.
		gpn(b, *(int*)((nint)b + 8) - num);
		int num3 = (int)(num2 * 2048);
		int num4 = *(int*)b;
		CPageMgr.ODBTABLEPAGE* ptr = (CPageMgr.ODBTABLEPAGE*)(num3 + num4);
		// Moves the pages after last down to first. Their count is the pages from ptr to the end
		// minus the removed ones: with 10 pages, index 2 and 3 removed, 5 pages move.
		memmove((void*)ptr, (void*)(num * 2048 + (nint)ptr), (uint)(int)(((*(int*)((nint)b + 8) * 2048 - (nint)ptr + num4 >> 11) - num) * 2048));
		*(int*)((nint)b + 8) = *(int*)((nint)b + 8) - num;
		return (CPageMgr.ODBTABLEPAGE*)(num3 + *(int*)b);
	}

	public static unsafe void gpu(CPageMgr.ODBTABLEPAGE* p)
	{
		CPageMgr.ODBTABLEPAGE* ptr = p;
		if (((nint)p & 4) != 0)
		{
			ptr = (CPageMgr.ODBTABLEPAGE*)((nint)p - 4);
		}
		ivf((void*)ptr, 0);
	}

	/// <summary>
	/// Works like gkp for the other map type: it allocates a 20-byte node, builds the value at
	/// offset 12 through gqm, and frees the node if construction throws.
	/// </summary>
	public static unsafe xz.CNode* gpv(yf* rValue)
	{
		xz.CNode* ptr = (xz.CNode*)@new(20u, 0);
		bool flag = false;
		xz.CNode* result;
		try
		{
			if (ptr != null)
			{
				result = gqm(ptr, rValue);
			}
			else
			{
				result = null;
			}
			flag = true;
		}
		finally
		{
			if (!flag)
			{
				delete((void*)ptr, 0);
			}
		}
		return result;
	}

	/// <summary>
	/// Tears down in the same order as gkr: gqe first, then the parts at offsets 24, 56 and 44.
	/// </summary>
	public static unsafe void gpx(xz* b)
	{
		gqe(b);
		gqg((yp*)((nint)b + 24));
		gql((yo*)((nint)b + 56));
		gqi((yn*)((nint)b + 44));
	}

	public static unsafe void gqb(yo* b)
	{
		gqj(b);
	}

	/// <summary>
	/// Builds an empty bucket the same way as gkw, with a self-linked list head at offset 8 and a
	/// zero count.
	/// </summary>
	public static unsafe xz.CBucket* gqd()
	{
		xz.CBucket* ptr;
		xz.CBucket* ptr2 = (xz.CBucket*)@new(28u, 0);
		bool flag = false;
		xz.CBucket* result;
		try
		{
			if (ptr2 != null)
			{
				ptr = (xz.CBucket*)((nint)ptr2 + 8);
				*(int*)((nint)ptr + 4) = (int)ptr;
				*(int*)ptr = (int)ptr;
				*(int*)((nint)ptr + 8) = 0;
				result = ptr2;
			}
			else
			{
				result = null;
			}
			flag = true;
		}
		finally
		{
			if (!flag)
			{
				delete((void*)ptr2, 0);
			}
		}
		return result;
	}

	public static unsafe void gqj(yo* b)
	{
		uint val = (uint)(*(int*)b);
		if (val != 0)
		{
			gqp((xz.CBucket**)val);
			*(int*)b = 0;
		}
	}

	public static unsafe yo* gqk(yo* b, int nLength, xz.CBucket** rValue)
	{
		gql(b);
		gqq(b, (xz.CBucket**)(*(int*)((nint)b + 8) * 4 + *(int*)b), rValue, nLength);
		return b;
	}

	public static unsafe void gql(yo* b)
	{
		gqj(b);
		*(int*)b = 0;
		*(int*)((nint)b + 4) = 0;
		*(int*)((nint)b + 8) = 0;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public static unsafe xz.CNode* gqm(xz.CNode* b, yf* rValue)
	{
		gqn((yf*)((nint)b + 12), rValue);
		return b;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public static unsafe yf* gqn(yf* b, yf* c)
	{
		*(int*)b = *(int*)c;
		ett((ls*)((nint)b + 4), (ls*)((nint)c + 4));
		return b;
	}

	public static unsafe void gqp(xz.CBucket** p)
	{
		xz.CBucket** ptr = p;
		if (((nint)p & 4) != 0)
		{
			ptr = (xz.CBucket**)((nint)p - 4);
		}
		ivf((void*)ptr, 0);
	}

	/// <summary>
	/// Same insert as glj for the other bucket type: the index is taken before the growth step, the
	/// tail is moved up, the copies are filled in and the count is increased.
	/// </summary>
	public static unsafe xz.CBucket** gqq(yo* b, xz.CBucket** it, xz.CBucket** rValue, int nRepeat)
	{
		int num;
		xz.CBucket** ptr;
		int num2 = (int)((nint)it - *(int*)b >> 2);
		gqs(b, nRepeat + *(int*)((nint)b + 8));
		num = *(int*)b;
		ptr = (xz.CBucket**)(num2 * 4 + num);
		memmove((void*)(nRepeat * 4 + (nint)ptr), (void*)ptr, (uint)(int)((*(int*)((nint)b + 8) << 2) - (nint)ptr + num >> 2 << 2));
		gqr(ptr, rValue, nRepeat);
		*(int*)((nint)b + 8) = *(int*)((nint)b + 8) + nRepeat;
		return (xz.CBucket**)(num2 * 4 + *(int*)b);
	}

	public static unsafe xz.CBucket** gqr(xz.CBucket** pDst, xz.CBucket** r, int n)
	{
		uint num;
		xz.CBucket** ptr;
		xz.CBucket** result = pDst;
		if (n > 0)
		{
			num = (uint)n;
			do
			{
				ptr = pDst;
				pDst = (xz.CBucket**)((nint)pDst + 4);
				if (ptr != null)
				{
					*(int*)ptr = *(int*)r;
				}
				num = num - 1;
			}
			while (num > 0);
		}
		return result;
	}

	/// <summary>
	/// Growth rule is identical to gll: the smallest power of two above max(nLen, count), at least
	/// 16 slots of 4 bytes.
	/// </summary>
	public static unsafe void gqs(yo* b, int nLen)
	{
		if (*(int*)b == 0 || nLen > *(int*)((nint)b + 4))
		{
			int value = *(int*)((nint)b + 8);
			if (nLen <= value)
			{
				nLen = value;
			}
			nLen = nLen >> 4;
			int num = 0;
			if (nLen != 0)
			{
				do
				{
					nLen = nLen >> 1;
					num++;
				}
				while (nLen != 0);
			}
			nLen = 1 << num + 4;
			xz.CBucket** ptr = (xz.CBucket**)ive((uint)(nLen << 2), 0);
			memcpy((void*)ptr, (void*)(*(int*)b), (uint)(*(int*)((nint)b + 8) << 2));
			uint val = (uint)(*(int*)b);
			if (val != 0)
			{
				gqp((xz.CBucket**)val);
			}
			*(int*)b = (int)ptr;
			*(int*)((nint)b + 4) = nLen;
		}
	}

	[System.Runtime.CompilerServices.SpecialName]
	public static unsafe yf* gqu(yf* b, ye* rPair)
	{
		*(int*)b = *(int*)rPair;
		ett((ls*)((nint)b + 4), (ls*)((nint)rPair + 4));
		return b;
	}

	public static unsafe void gqv(xz.CNode* b)
	{
		gpa((yf*)((nint)b + 12));
	}

	/// <summary>
	/// Orders two backup-map entries by their first unsigned field only, returning -1, 0 or 1; the
	/// other fields are not compared.
	/// </summary>
	public static unsafe int gqw(yb* b, PAGEBACKUPMAP* r1, PAGEBACKUPMAP* r2)
	{
		uint num;
		uint num2 = (uint)(*(int*)r1);
		num = (uint)(*(int*)r2);
		if (num2 < num)
		{
			return -1;
		}
		return num < num2 ? 1 : 0;
	}

	/// <summary>
	/// Exact double equality; a NaN time never equals anything, itself included. grb below is the
	/// plain negation, so it returns true for NaN.
	/// </summary>
	[System.Runtime.CompilerServices.SpecialName]
	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	public static unsafe bool gra(CWxTime* b, CWxTime* date)
	{
		int result;
		if (*(double*)b == *(double*)date)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	public static unsafe bool grb(CWxTime* b, CWxTime* date)
	{
		int result;
		if (*(double*)b != *(double*)date)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public static unsafe CWxVariant* dqj(CWxVariant* b, _GUID guid)
	{
		itk((tagVARIANT*)b);
		itl((tagVARIANT*)b, guid);
		return b;
	}

	/// <summary>
	/// Works on the low 17 bits. Types 72, 30, 31 and 65 become 0x10048, 0x1001E, 0x10008 and
	/// 0x10FFF, bit 26 is cleared, and the other bits from 17 up are kept. Every other value is
	/// returned unchanged.
	/// </summary>
	public static uint ConvertFromLegacyIndexType(uint indextype)
	{
		uint num = indextype & 0x1FFFFu;
		if (num == 72)
		{
			return indextype & 0xFBFF0048u | 0x10048u;
		}
		if (num == 30)
		{
			return indextype & 0xFBFF001Eu | 0x1001Eu;
		}
		if (num == 31)
		{
			return indextype & 0xFBFF0008u | 0x10008u;
		}
		if (num == 65)
		{
			return indextype & 0xFBFF0FFFu | 0x10FFFu;
		}
		return indextype;
	}

	/// <summary>
	/// Reverses those four mappings: for example 0x10008 becomes 0x1F, so 31 converts out and back
	/// to 31. Bits from 17 up are kept as they are, and unmatched values pass through.
	/// </summary>
	public static uint ConvertToLegacyIndexType(uint indextype)
	{
		uint num = indextype & 0x1FFFFu;
		if (num == 65608)
		{
			return indextype & 0xFFFE0048u | 0x48u;
		}
		if (num == 65566)
		{
			return indextype & 0xFFFE001Eu | 0x1Eu;
		}
		if (num == 65544)
		{
			return indextype & 0xFFFE001Fu | 0x1Fu;
		}
		if (num == 69631)
		{
			return indextype & 0xFFFE0041u | 0x41u;
		}
		return indextype;
	}

	public static unsafe void grf(fa* b)
	{
		gzr((fn*)b);
	}

	/// <summary>
	/// Compares the two 32-byte handles byte by byte and returns true when they differ at all,
	/// false when they are identical.
	/// </summary>
	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	public static unsafe bool fpi(tagWXPFSTREAMHANDLE* rToCompare1, tagWXPFSTREAMHANDLE* rToCompare2)
	{
		int result;
		if (0 == memcmp((void*)rToCompare1, (void*)rToCompare2, 32u))
		{
			result = 0;
		}
		else
		{
			result = 1;
		}
		return result != 0;
	}

	/// <summary>
	/// pObjBase is passed to ftc before env handles the old pointer in the slot, so storing the
	/// same object that is already held is handled in a safe order.
	/// </summary>
	public static unsafe void grj(CObjBaseReference* b, CObjBase* pObjBase)
	{
		CObjBaseReference* ptr = (CObjBaseReference*)((nint)b + 4);
		ftc(pObjBase);
		env((mr*)ptr);
		*(int*)ptr = (int)pObjBase;
	}

	/// <summary>
	/// The stored pointer is turned into the address 8 bytes inside the object, with null staying
	/// null, before hdb runs and the result goes into offset 0.
	/// </summary>
	public static unsafe void grk(CObjBaseReference* b)
	{
		int num;
		int value = *(int*)((nint)b + 4);
		int num2;
		if (value == 0)
		{
			num2 = 0;
		}
		else
		{
			num2 = value + 8;
		}
		num = num2;
		hdb(num);
		gzr((fn*)b);
		*(int*)b = num;
	}

	/// <summary>
	/// Does nothing unless a cache is held at offset 0. Otherwise it calls hph, clears the first
	/// slot through hdc, then clears the second slot at offset 4 through dsk.
	/// </summary>
	public static unsafe void gro(CPropReadLock* b)
	{
		int value = *(int*)b;
		if (value != 0)
		{
			hph(value);
			hdc((lx*)b);
			*(int*)b = 0;
			CPropReadLock* ptr = (CPropReadLock*)((nint)b + 4);
			dsk((fq*)ptr);
			*(int*)ptr = 0;
		}
	}

	/// <summary>
	/// Stores the cache in the first slot and the address 8 bytes into the same cache in the second
	/// slot; a null cache puts null in both.
	/// </summary>
	public static unsafe void grp(CPropWriteLock* b, CPFPropCache* pProps)
	{
		hpg(pProps, false);
		eny(pProps);
		hdc((lx*)b);
		*(int*)b = (int)pProps;
		nint num;
		if ((nint)pProps == 0)
		{
			num = 0;
		}
		else
		{
			num = (nint)pProps + 8;
		}
		int num2 = (int)num;
		CPropWriteLock* ptr = (CPropWriteLock*)((nint)b + 4);
		hdd(num2);
		dsk((fq*)ptr);
		*(int*)ptr = num2;
	}

	public static unsafe void grs(CPropWriteLock* b)
	{
		int value = *(int*)b;
		if (value != 0)
		{
			hpi(value);
			hdc((lx*)b);
			*(int*)b = 0;
			CPropWriteLock* ptr = (CPropWriteLock*)((nint)b + 4);
			dsk((fq*)ptr);
			*(int*)ptr = 0;
		}
	}

	/// <summary>
	/// A null cache does nothing, and whatever the lock already held is kept.
	/// </summary>
	public static unsafe void grt(CPropContainerWriteLock* b, CPFPropCache* pProps)
	{
		if (pProps != null)
		{
			hpk(pProps);
			eny(pProps);
			hdc((lx*)b);
			*(int*)b = (int)pProps;
		}
	}

	public static unsafe void grw(CPropContainerWriteLock* b)
	{
		int num = *(int*)b;
		if (num != 0)
		{
			hpm(num);
			hdc((lx*)b);
			*(int*)b = 0;
		}
	}

	/// <summary>
	/// Copies the pointer stored at offset 212 into c and passes it to eny, so the caller receives
	/// it through c.
	/// </summary>
	public static unsafe lx* grx(CPFStream* b, lx* c)
	{
		int num2 = *(int*)((nint)b + 212);
		*(int*)c = num2;
		eny(num2);
		return c;
	}

	public static unsafe WXINTERFACEMAPENTRY* grz(CPFFolder* b)
	{
		return gry();
	}

	public static unsafe WXINTERFACEMAPENTRY* gsh(CPFFolder.CWxFileContainer* b)
	{
		return gsg();
	}

	public static unsafe WXINTERFACEMAPENTRY* gsj(CPFFolder.CWxPropertyContainer* b)
	{
		return gsi();
	}

	public static unsafe WXINTERFACEMAPENTRY* gsl(CPFFolder.CResultset* b)
	{
		return gsk();
	}

	/// <summary>
	/// VT_NULL (type 1) sorts before every other variant. Two nulls compare equal (0), a null on
	/// the left gives -1 and a null on the right gives 1; all other pairs go to itr.
	/// </summary>
	public static unsafe int gsn(CWxVariant* v1, CWxVariant* v2)
	{
		if (*(ushort*)v1 == 1)
		{
			int num = 0;
			if (*(ushort*)v2 != 1)
			{
				num = ~num;
			}
			return num;
		}
		if (*(ushort*)v2 == 1)
		{
			return 1;
		}
		return itr((tagVARIANT*)v1, (tagVARIANT*)v2);
	}

	/// <summary>
	/// b points 172 bytes into its folder, so it is moved back to the folder start before gwp runs.
	/// The result is 0 when gwp succeeds and 1 when it fails.
	/// </summary>
	public static unsafe int gsp(CPFFolder* b, uint unItemId)
	{
		int result;
		if (!gwp((CPFFolder*)((nint)b - 172), unItemId))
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
	/// The folder pointer is passed to hdr before enz handles the previous one at offset 12; the
	/// entry data is then copied in at offset 16 through gri.
	/// </summary>
	public static unsafe void gsx(CPFFolder.CWxFileContainer* b, CPFFolder* pFolder, CEntryData* pEntry)
	{
		CPFFolder.CWxFileContainer* ptr = (CPFFolder.CWxFileContainer*)((nint)b + 12);
		hdr(pFolder);
		enz((mv*)ptr);
		*(int*)ptr = (int)pFolder;
		gri((CEntryData*)((nint)b + 16), pEntry);
	}

	/// <summary>
	/// Returns the address of the embedded entry data at offset 8, not a copy, so callers see later
	/// changes to it.
	/// </summary>
	public static unsafe CEntryData* gsz(CPFFolder.CWxFileContainer* b)
	{
		return (CEntryData*)((nint)b + 8);
	}

	/// <summary>
	/// Forwards the pointer at offset 4 and the value at offset 12 to gvy, together with the
	/// handle.
	/// </summary>
	public static unsafe void gtb(CPFFolder.CWxFileContainer* b, tagWXPFSTREAMHANDLE handle)
	{
		gvy(*(int*)((nint)b + 4), handle, (uint)(*(int*)((nint)b + 12)));
	}
}
