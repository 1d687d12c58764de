/*
 * Flat static helpers that work on native objects through raw pointers and fixed byte offsets.
 * They fill COM VARIANTs, count references, manage BSTR buffers, allocate from a process heap,
 * take critical sections with a timeout, compute calendar positions for recurrence rules and back
 * several stream objects. Memory flows through WxAlloc, which puts an 8-byte header in front of
 * each block; the header's first word starts at zero and serves as a reference count that jvo
 * raises and kda lowers, freeing through jux at zero. The handle- and string-release helpers zero
 * the slot they free, so a second call finds zero and does nothing.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

internal partial class Module
{
	/// <summary>
	/// Writes an unsigned integer into the VARIANT at pv as the VARTYPE vt. The tag goes in the
	/// first 16 bits and the value, narrowed or widened to that type, goes at offset 8, after the
	/// four bytes at offset 4 are cleared. VT_BOOL (11) stores -1 for any nonzero value and 0 for
	/// zero. An unsupported vt leaves tag and value untouched, so only those four cleared bytes
	/// change.
	/// </summary>
	public unsafe static void jto(tagVARIANT* pv, uint zVal, ushort vt)
	{
		*(int*)((uint)pv + 4u) = 0;
		switch (vt)
		{
		case 2:
			*(short*)pv = 2;
			*(short*)((uint)pv + 8u) = (short)zVal;
			return;
		case 3:
			*(short*)pv = 3;
			*(int*)((uint)pv + 8u) = (int)zVal;
			return;
		case 4:
			*(short*)pv = 4;
			*(float*)((uint)pv + 8u) = (float)zVal;
			return;
		case 5:
			*(short*)pv = 5;
			*(double*)((uint)pv + 8u) = zVal;
			return;
		case 7:
			*(short*)pv = 7;
			*(double*)((uint)pv + 8u) = zVal;
			return;
		case 10:
			*(short*)pv = 10;
			*(int*)((uint)pv + 8u) = (int)zVal;
			return;
		case 11:
			*(short*)pv = 11;
			*(short*)((uint)pv + 8u) = (short)((zVal == 0u) ? 0 : -1);
			return;
		case 16:
			*(short*)pv = 16;
			*(sbyte*)((uint)pv + 8u) = (sbyte)zVal;
			return;
		case 17:
			*(short*)pv = 17;
			*(sbyte*)((uint)pv + 8u) = (sbyte)zVal;
			return;
		case 18:
			*(short*)pv = 18;
			*(short*)((uint)pv + 8u) = (short)zVal;
			return;
		case 19:
			*(short*)pv = 19;
			*(int*)((uint)pv + 8u) = (int)zVal;
			return;
		case 20:
			*(short*)pv = 20;
			*(ulong*)((uint)pv + 8u) = zVal;
			return;
		case 21:
			*(short*)pv = 21;
			*(ulong*)((uint)pv + 8u) = zVal;
			return;
		case 22:
			*(short*)pv = 22;
			*(int*)((uint)pv + 8u) = (int)zVal;
			return;
		case 23:
			*(short*)pv = 23;
			*(int*)((uint)pv + 8u) = (int)zVal;
			return;
		default:
			return;
		}
	}

	/// <summary>
	/// Does what jto does, but from a double. Integer types truncate toward zero through a C# cast,
	/// while VT_UI1 and VT_UI2 go through uint and keep only the low 8 or 16 bits. VT_BOOL stores
	/// -1 for anything not equal to 0.0, NaN included. Example: 300.7 with vt 17 becomes 300, then
	/// 300 &amp; 255 = 44.
	/// </summary>
	public unsafe static void jtp(tagVARIANT* pv, double zVal, ushort vt)
	{
		*(int*)((uint)pv + 4u) = 0;
		switch (vt)
		{
		case 2:
			*(short*)pv = 2;
			*(short*)((uint)pv + 8u) = (short)(int)zVal;
			return;
		case 3:
			*(short*)pv = 3;
			*(int*)((uint)pv + 8u) = (int)zVal;
			return;
		case 4:
			*(short*)pv = 4;
			*(float*)((uint)pv + 8u) = (float)zVal;
			return;
		case 5:
			*(short*)pv = 5;
			*(double*)((uint)pv + 8u) = zVal;
			return;
		case 7:
			*(short*)pv = 7;
			*(double*)((uint)pv + 8u) = zVal;
			return;
		case 10:
			*(short*)pv = 10;
			*(int*)((uint)pv + 8u) = (int)zVal;
			return;
		case 11:
			*(short*)pv = 11;
			*(short*)((uint)pv + 8u) = (short)((zVal == 0.0) ? 0 : -1);
			return;
		case 16:
			*(short*)pv = 16;
			*(sbyte*)((uint)pv + 8u) = (sbyte)(int)zVal;
			return;
		case 17:
			*(short*)pv = 17;
			*(sbyte*)((uint)pv + 8u) = (sbyte)((int)(uint)zVal & 255);
			return;
		case 18:
			*(short*)pv = 18;
			*(short*)((uint)pv + 8u) = (short)((int)(uint)zVal & 65535);
			return;
		case 19:
			*(short*)pv = 19;
			*(uint*)((uint)pv + 8u) = (uint)zVal;
			return;
		case 20:
			*(short*)pv = 20;
			*(long*)((uint)pv + 8u) = (long)zVal;
			return;
		case 21:
			*(short*)pv = 21;
			*(long*)((uint)pv + 8u) = (long)zVal;
			return;
		case 22:
			*(short*)pv = 22;
			*(int*)((uint)pv + 8u) = (int)zVal;
			return;
		case 23:
			*(short*)pv = 23;
			*(uint*)((uint)pv + 8u) = (uint)zVal;
			return;
		default:
			return;
		}
	}

	public unsafe static uint jtv(CWxExternalConnection* c)
	{
		// Atomically raises the count at offset 4. The +1 turns WxInterlockedAdd's result into the
		// new count, matching jtw's -1.
		return Module.WxInterlockedAdd((uint*)((uint)c + 4u), 1) + 1u;
	}

	public unsafe static uint jtw(CWxExternalConnection* c)
	{
		// When the count reaches zero, jts runs and the object is freed with delete, so the caller
		// must not touch c after a zero return.
		uint num = Module.WxInterlockedAdd((uint*)((uint)c + 4u), -1) - 1u;
		if (num == 0u)
		{
			Module.jts(c);
			Module.delete((void*)c, (_WXMEMINFO*)(void*)0);
		}
		return num;
	}

	public unsafe static uint jtx(CWxExternalConnection* c, uint extconn, uint reserved)
	{
		// Ignores its arguments and returns CoAddRefServerProcess's process-wide server count.
		return (uint)CoAddRefServerProcess();
	}

	public unsafe static uint jty(CWxExternalConnection* c, uint extconn, uint reserved, int fLastReleaseCloses)
	{
		// Only when the server count drops to zero and the caller asked for last-release close
		// does WxOnZeroAppReferences post its message.
		uint num = (uint)CoReleaseServerProcess();
		if (num == 0u && fLastReleaseCloses != 0)
		{
			Module.WxOnZeroAppReferences();
		}
		return num;
	}

	public unsafe static void juc(CWxErrBstr* c)
	{
		// Frees the BSTR held in the first word and zeroes the word; a null BSTR is left alone.
		uint num = (uint)(*(int*)c);
		if (num != 0u)
		{
			Module.SysFreeString(num);
			*(int*)c = 0;
		}
	}

	public unsafe static void jud(CWxErrBstr* c)
	{
		// Identical to juc.
		uint num = (uint)(*(int*)c);
		if (num != 0u)
		{
			Module.SysFreeString(num);
			*(int*)c = 0;
		}
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe static bool juf(CWxErrBstr* c)
	{
		// Shrinks the BSTR to its C-string length when an embedded NUL ends the text earlier than
		// the BSTR length says. Example: SysStringLen 10 and wcslen 4 gives 4 < 10, so the string
		// is reallocated to 4 characters. Returns false only if that reallocation fails; a null
		// BSTR counts as success.
		uint num = (uint)(*(int*)c);
		if (num == 0u)
		{
			return true;
		}
		uint num2 = Module.SysStringLen(num) + 1u;
		uint num3 = Module.wcslen(*(int*)c);
		if (num3 < num2 - 1u && 0 == Module.SysReAllocStringLen((ushort**)c, *(int*)c, num3))
		{
			return false;
		}
		return true;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe static bool jug(CWxErrBstr* c, uint* cchBuf, uint cchMin)
	{
		uint num;
		// Grows the BSTR in c to whole 256-character blocks and records the new capacity in
		// cchBuf. With cchMin set, the target is cchMin rounded up, and nothing changes if the
		// current capacity already covers it: 300 gives ((299 >> 8) + 1) * 256 = 512. With cchMin
		// 0, the target is the next block above the current capacity, so 256 becomes 512.
		if (cchMin != 0u)
		{
			num = ((cchMin - 1u >> 8) + 1u) * 256u;
			if (num <= (uint)(*(int*)cchBuf))
			{
				return true;
			}
		}
		else
		{
			num = (((uint)(*(int*)cchBuf) >> 8) + 1u) * 256u;
		}
		// Asks for num - 1 characters because SysAllocStringLen adds room for the terminator, for
		// num in total. On failure the old buffer and capacity stay and false is returned.
		ushort* ptr = Module.SysAllocStringLen(0, num - 1u);
		if (ptr == null)
		{
			return false;
		}
		uint num2 = (uint)(*(int*)c);
		if (num2 != 0u)
		{
			// Existing text is copied up to its terminator before the old BSTR is freed; a fresh
			// buffer gets an empty terminator instead.
			Module.wcscpy(ptr, num2);
			Module.SysFreeString(*(int*)c);
		}
		else
		{
			*(short*)ptr = 0;
		}
		*(int*)c = (int)ptr;
		*(int*)cchBuf = (int)num;
		return true;
	}

	/// <summary>
	/// Does nothing with either argument.
	/// </summary>
	public unsafe static void jup(CWxErrorInfo* c, uint nPopStackFunctions)
	{
	}

	/// <summary>
	/// Initialises the pointer slot to null.
	/// </summary>
	[SpecialName]
	public unsafe static abb* jut(abb* c)
	{
		*(int*)c = 0;
		return c;
	}

	/// <summary>
	/// Returns the interface pointer stored in the first word.
	/// </summary>
	public unsafe static IErrorInfo* juu(abb* c)
	{
		return (IErrorInfo*)(*(int*)c);
	}

	public unsafe static void* WxAlloc(uint size)
	{
		// Allocates size + 8 bytes from the heap whose handle sits at offset 32 of the process
		// globals; the extra 8 bytes form the header.
		_WXMEMINFO* info = (_WXMEMINFO*)Module.HeapAlloc(*(int*)((uint)Module.g_pWxLibProcessGlobals + 32u), 0u, size + 8u);
		// The raw allocation result is tested before the header is written.
		if (info == null)
		{
			Module.ThrowOutOfMemory(size, (UInt16*)null, 0u);
		}
		*(int*)info = 0;
		*(int*)((uint)info + 4u) = -1520828416;
		// The first header word, zeroed above, is the reference count that jvo raises and kda
		// lowers, and the second holds a fixed tag. The caller gets the address just past both
		// words.
		void* result = (void*)((uint)info + 8u);
		return result;
	}

	public unsafe static void WxFree(void* p)
	{
		// Finds the header by stepping back 8 bytes and rounding down to 8-byte alignment, so a
		// pointer moved forward by 4 still maps to it: 0x1008 and 0x100C both give 0x1000. The low
		// 12 bits of the header's second word are then subtracted to reach the address given to
		// HeapFree.
		_WXMEMINFO* info = (_WXMEMINFO*)(((uint)p - 8u) & 0xFFFFFFF8u);
		Module.HeapFree(*(int*)((uint)Module.g_pWxLibProcessGlobals + 32u), 0u, (void*)((uint)info - (uint)(*(int*)((uint)info + 4u) & 4095)));
	}

	public unsafe static void* @new(uint size, _WXMEMINFO* __unnamed001)
	{
		// Forwards to WxAlloc; the second argument is ignored.
		return Module.WxAlloc(size);
	}

	public unsafe static void delete(void* p, _WXMEMINFO* __unnamed001)
	{
		// Forwards to WxFree; the second argument is ignored.
		Module.WxFree(p);
	}

	public unsafe static void* juw(uint size, _WXMEMINFO* __unnamed001)
	{
		// Same as @new.
		return Module.WxAlloc(size);
	}

	public unsafe static void jux(void* p, _WXMEMINFO* __unnamed001)
	{
		// Same as delete; the free paths call this after removing any 4-byte offset.
		Module.WxFree(p);
	}

	public static int _WxDllCanUnloadNow()
	{
		// Returns 1 (S_FALSE) while anu is nonzero. Otherwise it runs WxLibrary.Terminate and
		// returns 0 (S_OK), the DllCanUnloadNow answer that allows unloading.
		int result = (Module.anu != 0u) ? 1 : 0;
		if (result == 0)
		{
			WxLibrary.Terminate();
		}
		return result;
	}

	/// <summary>
	/// Returns the class factory pointer stored in the first word.
	/// </summary>
	public unsafe static IClassFactory* juy(sr* c)
	{
		return (IClassFactory*)(*(int*)c);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe static bool jva(aa* c, _GUID* guid1, _GUID* guid2)
	{
		// Byte-wise equality of two 16-byte GUIDs; c is not used.
		return Module.memcmp(guid1, guid2, 16u) == 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe static bool jvb(CWxCriticalSection* c, uint ulTimeout)
	{
		// 0xFFFFFFFF waits forever through EnterCriticalSection. Otherwise the section at offset 8
		// is polled every 10 ms until it is taken or the elapsed ticks reach ulTimeout. Unsigned
		// subtraction keeps the elapsed time right across a GetTickCount wrap. A timeout of 0
		// tries once and returns false if the section is busy.
		if (ulTimeout != 4294967295u)
		{
			uint startTime = Module.GetTickCount();
			_RTL_CRITICAL_SECTION* section = (_RTL_CRITICAL_SECTION*)((uint)c + 8u);
			if (Module.TryEnterCriticalSection(section) == 0)
			{
				do
				{
					if (Module.GetTickCount() - startTime >= ulTimeout)
					{
						return false;
					}
					Module.Sleep(10u);
				}
				while (Module.TryEnterCriticalSection(section) == 0);
			}
			return true;
		}
		Module.EnterCriticalSection((_RTL_CRITICAL_SECTION*)((uint)c + 8u));
		return true;
	}

	/// <summary>
	/// Leaves the section; pair it only with a true result from jvb.
	/// </summary>
	public unsafe static void jvc(CWxCriticalSection* c)
	{
		Module.LeaveCriticalSection((_RTL_CRITICAL_SECTION*)((uint)c + 8u));
	}

	public unsafe static int jvd(ushort** ppStr, uint nMaxLen, uint* pnLen)
	{
		// Parses up to nMaxLen decimal digits, advances *ppStr past them and reports their count
		// through pnLen when it is non-null. A non-digit first character yields 0 and leaves the
		// pointer unchanged. Example: "2024x" with nMaxLen 2 returns 20 with count 2 and leaves
		// the pointer on the second "2".
		ushort* ptr = (ushort*)(*(int*)ppStr);
		uint count = 0u;
		int value = 0;
		ushort ch = *ptr;
		if (ch >= 48)
		{
			while (ch <= 57 && count < nMaxLen)
			{
				value = ch + value * 10 - 48;
				ptr++;
				count++;
				ch = *ptr;
				if (ch < 48)
				{
					break;
				}
			}
		}
		*(int*)ppStr = (int)ptr;
		if (pnLen != null)
		{
			*(int*)pnLen = (int)count;
		}
		return value;
	}

	public unsafe static void jvk(Crypt.COnDemandProviderHandle* c)
	{
		// Releases the crypto provider context and zeroes the handle.
		uint num = (uint)(*(int*)c);
		if (num != 0u)
		{
			Module.CryptReleaseContext(num, 0u);
			*(int*)c = 0;
		}
	}

	public unsafe static void jvm(qg* c)
	{
		// Same as jvk for this holder type.
		uint num = (uint)(*(int*)c);
		if (num != 0u)
		{
			Module.CryptReleaseContext(num, 0u);
			*(int*)c = 0;
		}
	}

	public unsafe static void jvn(aco* c)
	{
		// Destroys the hash handle and zeroes it.
		uint num = (uint)(*(int*)c);
		if (num != 0u)
		{
			Module.CryptDestroyHash(num);
			*(int*)c = 0;
		}
	}

	[SpecialName]
	public unsafe static CWxRegistryKey* jvo(CWxRegistryKey* c, HKEY__* hKey)
	{
		tf* ptr;
		// Wraps hKey in a 4-byte block from @new; the finally deletes the block only if the steps
		// in between threw.
		tf* block = (tf*)Module.@new(4u, null);
		bool constructed = false;
		try
		{
			if (block != null)
			{
				*(int*)block = (int)hKey;
				ptr = block;
			}
			else
			{
				ptr = null;
			}
			constructed = true;
		}
		finally
		{
			if (!constructed)
			{
				Module.delete((void*)block, null);
			}
		}
		*(int*)c = (int)ptr;
		// The count sits in the WxAlloc header, located the way WxFree and kda locate it, so it
		// goes from 0 to 1 here. A null block leaves c null and counts nothing.
		if (ptr != null)
		{
			Module.WxInterlockedAdd((uint*)(((uint)ptr - 8u) & 0xFFFFFFF8u), 1);
		}
		return c;
	}

	public unsafe static void jvt(_LoadLanguageDLL* c)
	{
		// Unloads the global language DLL and clears the global, so a second call does nothing; c
		// is ignored.
		if (Module.g_hLanguageDLL != null)
		{
			Module.FreeLibrary(Module.g_hLanguageDLL);
			Module.g_hLanguageDLL = null;
		}
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static bool WxIsBreakingWhitespace(ushort wc)
	{
		// True for the NUL character as well as for anything iswspace accepts.
		return (wc != 0 && Module.iswspace(wc) == 0) ? false : true;
	}

	public unsafe static void WxOnZeroAppReferences()
	{
		// Posts a message with zero wParam and lParam to the thread whose id is at offset 40 of
		// the globals, using the message number at offset 44.
		Module.PostThreadMessageW((uint)(*(int*)((uint)Module.g_pWxLibProcessGlobals + 40u)), (uint)(*(int*)((uint)Module.g_pWxLibProcessGlobals + 44u)), 0u, 0);
	}

	public static void _WxDeadlockPreventTerminateProcess()
	{
	}

	public unsafe static void _WxGlobalObjectRegistrarTerminateProcess()
	{
		// Atomically swaps the registrar at offset 64 for null, so only the caller that receives
		// the non-null pointer runs jvv and deletes it.
		CGlobalObjectRegistrar* ptr = (CGlobalObjectRegistrar*)Module.WxInterlockedExchange((void**)((uint)Module.g_pWxLibProcessGlobals + 64u), null);
		if (ptr != null)
		{
			Module.jvv(ptr);
			Module.delete((void*)ptr, null);
		}
	}

	public unsafe static void jvy(aei* c)
	{
		// Frees the buffer through jux after removing a 4-byte offset marked by bit 2, then zeroes
		// the slot. Unlike kda, it ignores any reference count.
		uint num = (uint)(*(int*)c);
		if (num != 0u)
		{
			int num2 = (int)num;
			if ((num2 & 4) != 0)
			{
				num2 -= 4;
			}
			Module.jux((void*)num2, null);
			*(int*)c = 0;
		}
	}

	public static uint jwe(int nYear, uint unOneBasedMonth, uint unWeekday, int nWeek)
	{
		// Returns the day of the month of the nWeek-th unWeekday, or 0xFFFFFFFF if there is none.
		// jwc's result is used as the month's last day and jwd's result mod 7 as a weekday.
		uint num = Module.jwc(nYear, unOneBasedMonth);
		if (nWeek > 0)
		{
			// Positive weeks count from the 1st. Example: 1st on weekday 3, unWeekday 1, nWeek 2:
			// (1 - 3 + 7) % 7 = 5, then 7 + 5 + 1 = 13. The unsigned wrap cancels inside the mod
			// while both weekdays are below 7.
			uint num2 = (uint)((nWeek - 1) * 7) + (unWeekday - Module.jwd(nYear, unOneBasedMonth, 1u) % 7u + 7u) % 7u + 1u;
			if (num2 > num)
			{
				return 4294967295u;
			}
			return num2;
		}
		// Zero or negative weeks count back from the last day. Example: a 30-day month ending on
		// weekday 2, unWeekday 5, nWeek -1: (2 - 5 + 7) % 7 = 4, offset 4 + 7 - 7 = 4, so day 26;
		// nWeek -2 gives 19. nWeek 0 wraps the offset to a huge value and returns 0xFFFFFFFF.
		uint num3 = (Module.jwd(nYear, unOneBasedMonth, num) % 7u - unWeekday + 7u) % 7u - (uint)(nWeek * 7) - 7u;
		if (num3 >= num)
		{
			return 4294967295u;
		}
		return num - num3;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe static bool jwi(CWxTime* c, CWxTime* date)
	{
		// Compares two OLE Automation dates, whose negative values count the fraction forward as
		// time of day. Each negative value is therefore remapped to 2 * ceil(v) - v before a plain
		// comparison. Example: -1.25 becomes -0.75 and -1.75 becomes -0.25, putting 06:00 before
		// 18:00 of that day.
		double value = *(double*)c;
		double left;
		if (value >= 0.0)
		{
			left = value;
		}
		else
		{
			double whole = Module.ceil(value);
			left = whole - (value - whole);
		}
		double other = *(double*)date;
		double right;
		if (other >= 0.0)
		{
			right = other;
		}
		else
		{
			double whole2 = Module.ceil(other);
			right = whole2 - (other - whole2);
		}
		return left < right;
	}

	public unsafe static an* jwl(an* c, an* e)
	{
		// Writes into e, through dcs, the text of c without leading and trailing spaces and tabs,
		// with start and length counted in characters; jtd's result is halved as a byte length.
		// Example: "  ab\t" gives start 2 and length 2. The trailing scan stops at the leading
		// cut, so an all-blank string yields length 0.
		int num = *(int*)c;
		ushort* ptr = (ushort*)num;
		while (true)
		{
			ushort num2 = *ptr;
			if (num2 != 32 && num2 != 9)
			{
				break;
			}
			ptr++;
		}
		int length;
		if (num != 0)
		{
			length = (int)((uint)Module.jtd(num) >> 1);
		}
		else
		{
			length = 0;
		}
		int num3 = *(int*)c;
		ushort* ptr2 = (ushort*)(length * 2 + num3);
		if (ptr2 > ptr)
		{
			do
			{
				ushort num4 = *(ptr2 - 1);
				if (num4 != 32 && num4 != 9)
				{
					break;
				}
				ptr2--;
			}
			while (ptr2 > ptr);
		}
		Module.dcs(c, e, ((int)ptr - num3) >> 1, ((int)ptr2 - (int)ptr) >> 1);
		return e;
	}

	[SpecialName]
	public unsafe static Prs.yr* jcb(Prs.yr* c, an* rString)
	{
		*(int*)c = 0;
		ushort* str = (ushort*)(*(int*)rString);
		*(int*)((uint)c + 8u) = (int)str;
		int num = *(int*)rString;
		int length;
		if (num != 0)
		{
			length = (int)((uint)Module.jtd(num) >> 1);
		}
		else
		{
			length = 0;
		}
		uint stringStart = (uint)(*(int*)((uint)c + 8u));
		byte* ptr = (byte*)(length * 2 + (int)str);
		// Keeps the end on a whole 2-byte code unit.
		if ((((int)ptr - (int)stringStart) & 1) != 0)
		{
			ptr--;
		}
		if ((uint)ptr > stringStart)
		{
			byte* ptr2 = ptr - 2;
			// A final UTF-16 high surrogate (0xD800 to 0xDBFF) is left out by moving the end
			// before it.
			if ((*(ushort*)ptr2 & 64512) == 55296)
			{
				ptr = ptr2;
			}
		}
		*(int*)((uint)c + 4u) = (int)ptr;
		*(int*)((uint)c + 12u) = 0;
		*(int*)((uint)c + 16u) = 0;
		return c;
	}

	/// <summary>
	/// Converts FILETIME 100-nanosecond ticks to a CWxTime day count. A fixed tick offset is
	/// subtracted, the two factors turn ticks into milliseconds, floor(x + 0.5) rounds to the
	/// nearest millisecond, and the last factor gives days. Example: the offset plus
	/// 864,000,000,000 ticks gives 86,400,000 ms, which is 1.0 day.
	/// </summary>
	[SpecialName]
	public unsafe static CWxTime* cxg(CWxTime* c, _FILETIME* filetimeSrc)
	{
		*(double*)c = 0.0;
		*(double*)c = Module.floor((*(long*)filetimeSrc - 94353120000000000L) * 1.1574074074074074E-12 * 86400000.0 + 0.5) * 1.1574074074074074E-08;
		return c;
	}

	public static uint jwt(int nYear, uint unWeekdayStart)
	{
		// Returns how many weeks starting on unWeekdayStart the year holds. A distance of 4 or
		// more from 1 January's weekday is replaced by 7 minus it. Example: 365 days, 1 January on
		// weekday 4, start 1: (1 - 4 + 7) % 7 = 4 becomes 3, and (365 - 3 + 6) / 7 = 52. A
		// distance of 0 gives 53.
		uint num = (unWeekdayStart - Module.jwd(nYear, 1u, 1u) % 7u + 7u) % 7u;
		int firstWeekDays;
		if (num >= 4u)
		{
			firstWeekDays = 7 - (int)num;
		}
		else
		{
			firstWeekDays = (int)num;
		}
		int daysInYear;
		// Gregorian leap rule: divisible by 4 and not by 100, or divisible by 400.
		if (nYear % 4 == 0 && nYear % 100 != 0 || nYear % 400 == 0)
		{
			daysInYear = 366;
		}
		else
		{
			daysInYear = 365;
		}
		return (uint)(daysInYear - firstWeekDays + 6) / 7u;
	}

	public static uint jwu(int nYear, uint unWeekdayStart, uint unWeekday, int nWeek)
	{
		// Returns a day offset in the year for the nWeek-th unWeekday in weeks starting on
		// unWeekdayStart, or 0xFFFFFFFF if it lies outside 0 through the year's day count.
		uint daysInYear;
		if (nYear % 4 == 0 && nYear % 100 != 0 || nYear % 400 == 0)
		{
			daysInYear = 366u;
		}
		else
		{
			daysInYear = 365u;
		}
		// The distance of unWeekday from the week's first day.
		uint num = (unWeekday - unWeekdayStart + 7u) % 7u;
		int num2;
		if (nWeek > 0)
		{
			uint num3 = (unWeekdayStart - Module.jwd(nYear, 1u, 1u) % 7u + 7u) % 7u;
			int firstWeekDays;
			if (num3 >= 4u)
			{
				firstWeekDays = 7 - (int)num3;
			}
			else
			{
				firstWeekDays = (int)num3;
			}
			// Example: firstWeekDays 3, start 1, unWeekday 3 (so num 2), nWeek 1: 7 + 3 + 2 = 12.
			num2 = nWeek * 7 + firstWeekDays + (int)num;
		}
		else
		{
			uint num4 = (unWeekdayStart - Module.jwd(nYear, 1u, 1u) % 7u + 7u) % 7u;
			uint num5;
			if (num4 >= 4u)
			{
				num5 = 7u - num4;
			}
			else
			{
				num5 = num4;
			}
			// For zero or negative nWeek, -nWeek * 7 and jwt's week count are added to the same
			// first-week and weekday terms.
			num2 = (int)num5 - nWeek * 7 + (int)(num + Module.jwt(nYear, unWeekdayStart));
		}
		if (num2 >= 0 && (uint)num2 <= daysInYear)
		{
			return (uint)num2;
		}
		return 4294967295u;
	}

	public unsafe static WXINTERFACEMAPENTRY* jww(Wxi.COccurenceList* c)
	{
		// Returns the interface map from jwv; c is unused, as in the other map getters below.
		return Module.jwv();
	}

	public unsafe static uint jwz(Wxi.COccurenceList* c)
	{
		// Returns the int at offset 12.
		return (uint)(*(int*)((uint)c + 12u));
	}

	public unsafe static WXINTERFACEMAPENTRY* jxg(Wxi.CRecurrenceRule* c)
	{
		return Module.jxf();
	}

	public unsafe static an* jxs(Wxi.CRecurrenceRule* c, an* e)
	{
		// Copies the value at offset 4 into e and, if it is nonzero, passes it to jsz before
		// returning e.
		int num = *(int*)((uint)c + 4u);
		*(int*)e = num;
		if (num != 0)
		{
			Module.jsz(num);
		}
		return e;
	}

	/// <summary>
	/// Stores minutes at offset 212, read back by jxy.
	/// </summary>
	public unsafe static void jxx(Wxi.CRecurrenceRule* c, uint ulMinutes)
	{
		*(int*)((uint)c + 212u) = (int)ulMinutes;
	}

	public unsafe static uint jxy(Wxi.CRecurrenceRule* c)
	{
		return (uint)(*(int*)((uint)c + 212u));
	}

	/// <summary>
	/// Stores the frequency at offset 188, read back by jya.
	/// </summary>
	public unsafe static void jxz(Wxi.CRecurrenceRule* c, int freq)
	{
		*(int*)((uint)c + 188u) = freq;
	}

	public unsafe static int jya(Wxi.CRecurrenceRule* c)
	{
		return *(int*)((uint)c + 188u);
	}

	public unsafe static int jyb(Wxi.CRecurrenceRule* c)
	{
		// Returns the end type at offset 200.
		return *(int*)((uint)c + 200u);
	}

	public unsafe static void jyc(Wxi.CRecurrenceRule* c, int type)
	{
		*(int*)((uint)c + 200u) = type;
		// Type 0 also clears the end date at 192 and resets the count at 204 to -1, the value jyh
		// treats as not yet computed.
		if (type == 0)
		{
			*(double*)((uint)c + 192u) = 0.0;
			*(int*)((uint)c + 204u) = -1;
		}
	}

	/// <summary>
	/// Selects end type 1 with a fixed count and clears the end date.
	/// </summary>
	public unsafe static void jyg(Wxi.CRecurrenceRule* c, uint ulCount)
	{
		*(int*)((uint)c + 200u) = 1;
		*(int*)((uint)c + 204u) = (int)ulCount;
		*(double*)((uint)c + 192u) = 0.0;
	}

	public unsafe static uint jyh(Wxi.CRecurrenceRule* c)
	{
		// For end type 2 the count is computed once: while 204 holds -1, jxh runs on the rule
		// address moved back 8 bytes, and its result is cached.
		if (*(int*)((uint)c + 200u) == 2 && *(int*)((uint)c + 204u) == -1)
		{
			*(int*)((uint)c + 204u) = (int)Module.jxh((Wxi.CRecurrenceRule*)((uint)c - 8u));
		}
		return (uint)(*(int*)((uint)c + 204u));
	}

	public unsafe static void jyi(Wxi.CRecurrenceRule* c, uint ulInterval)
	{
		uint num;
		// An interval of 0 is stored as 1.
		if (ulInterval > 0u)
		{
			num = ulInterval;
		}
		else
		{
			num = 1u;
		}
		*(int*)((uint)c + 208u) = (int)num;
	}

	public unsafe static uint jyj(Wxi.CRecurrenceRule* c)
	{
		return (uint)(*(int*)((uint)c + 208u));
	}

	/// <summary>
	/// Stores the week's first weekday at offset 456.
	/// </summary>
	public unsafe static void jyk(Wxi.CRecurrenceRule* c, int startweekday)
	{
		*(int*)((uint)c + 456u) = startweekday;
	}

	public unsafe static int jyl(Wxi.CRecurrenceRule* c)
	{
		return *(int*)((uint)c + 456u);
	}

	public unsafe static int jyq(Wxi.CRecurrenceRule* c, int day, int nWeek)
	{
		// Puts the day in the low 3 bits and the week above them; day must be 0 to 7. Example: day
		// 3, week -1 gives -8 | 3 = -5.
		return nWeek << 3 | day;
	}

	public unsafe static rl* jyr(Wxi.CRecurrenceRule* c, rl* e, int nWeekday)
	{
		// Reverses jyq; the arithmetic shift keeps the sign, so -5 yields week -1 and day -5 & 7 =
		// 3.
		int num = nWeekday >> 3;
		*(int*)e = (nWeekday & 7);
		*(int*)((uint)e + 4u) = num;
		return e;
	}

	public unsafe static WXINTERFACEMAPENTRY* jzp(afs* c)
	{
		return Module.kar();
	}

	public unsafe static WXINTERFACEMAPENTRY* kaf(afx* c)
	{
		return Module.kbd();
	}

	public unsafe static double* kby(afq* c, double* it, double* rValue, int nRepeat)
	{
		// Inserts nRepeat copies of *rValue before it, in a double vector with its data pointer at
		// offset 0 and count at offset 8. Saving the position as an index before kbz keeps it
		// valid if the storage moves.
		int index = ((int)it - *(int*)c) >> 3;
		Module.kbz(c, nRepeat + *(int*)((uint)c + 8u));
		int data = *(int*)c;
		double* ptr = (double*)(index * 8 + data);
		// Shifts the tail, from the insert position to the old end, up by nRepeat slots; the count
		// rises only after the fill.
		Module.memmove((void*)(nRepeat * 8 + (int)ptr), (void*)ptr, (uint)(((*(int*)((uint)c + 8u) << 3) - (int)ptr + data) >> 3 << 3));
		double* ptr2 = ptr;
		if (nRepeat > 0)
		{
			uint num = (uint)nRepeat;
			do
			{
				double* ptr3 = ptr2;
				ptr2++;
				// Each slot is tested for null before it is written.
				if (ptr3 != null)
				{
					*ptr3 = *rValue;
				}
				num -= 1u;
			}
			while (num > 0u);
		}
		*(int*)((uint)c + 8u) += nRepeat;
		// Rebuilt from the current data pointer, so it points at the first inserted copy.
		return (double*)(index * 8 + *(int*)c);
	}

	public unsafe static int kcs(ushort** ppStr, uint nMaxLen, uint* pnLen)
	{
		// Same digit parser as jvd, with the same limits and results.
		ushort* ptr = (ushort*)(*(int*)ppStr);
		uint count = 0u;
		int value = 0;
		ushort ch = *ptr;
		if (ch >= 48)
		{
			while (ch <= 57 && count < nMaxLen)
			{
				value = ch + value * 10 - 48;
				ptr++;
				count++;
				ch = *ptr;
				if (ch < 48)
				{
					break;
				}
			}
		}
		*(int*)ppStr = (int)ptr;
		if (pnLen != null)
		{
			*(int*)pnLen = (int)count;
		}
		return value;
	}

	public unsafe static void kcy(agn* c)
	{
		// Forwards to kda.
		Module.kda((agp*)c);
	}

	public unsafe static void kcz(agp* c)
	{
		// Forwards to kda.
		Module.kda(c);
	}

	public unsafe static void kda(agp* c)
	{
		// Drops one reference. The count is the WxAlloc header word, found as WxFree finds it, and
		// only a decrement to zero frees the block through jux, after removing the bit-2 offset.
		// The slot is zeroed either way.
		uint num = (uint)(*(int*)c);
		if (num != 0u)
		{
			int num2 = (int)num;
			if (Module.WxInterlockedAdd((uint*)((num2 - 8) & -8), -1) - 1u == 0u)
			{
				int num3 = num2;
				if ((num2 & 4) != 0)
				{
					num3 = num2 - 4;
				}
				Module.jux((void*)num3, null);
			}
			*(int*)c = 0;
		}
	}

	public unsafe static WXINTERFACEMAPENTRY* kdc(Stm.CTempFile* c)
	{
		return Module.kdb();
	}

	public unsafe static int kdm(Stm.CTempFile* c, ulong libOffset, ulong cb, uint dwLockType)
	{
		// Returns E_NOTIMPL.
		return -2147467263;
	}

	public unsafe static int kdn(Stm.CTempFile* c, ulong libOffset, ulong cb, uint dwLockType)
	{
		// Returns E_NOTIMPL.
		return -2147467263;
	}

	public unsafe static int kdr(Stm.CTempFile* c, long llMove, uint ulOrigin, ulong* pullNewPosition)
	{
		Stm.CTempFile* file;
		// Passes c - 4 as the file, or null only when c is 12, and lets kei seek using the
		// position at offset 28.
		if ((int)c - 12 != 0)
		{
			file = (Stm.CTempFile*)((uint)c - 4u);
		}
		else
		{
			file = null;
		}
		return Module.kei((uint*)((uint)c + 28u), (Stm.IFile*)file, llMove, ulOrigin, pullNewPosition);
	}

	public unsafe static int kdu(Stm.CTempFile* c)
	{
		// Returns E_NOTIMPL.
		return -2147467263;
	}

	public unsafe static void kdw(agy* c)
	{
		// Forwards to kef.
		Module.kef(c);
	}

	public unsafe static void kef(agy* c)
	{
		// Destroys an array whose data pointer is at offset 0 and count at offset 8. Each 4-byte
		// entry is released through kcy, then the array is freed through jux without its bit-2
		// offset and the slot is zeroed. A null data pointer skips everything.
		uint num = (uint)(*(int*)c);
		if (num != 0u)
		{
			int count = *(int*)((uint)c + 8u);
			int item = (int)num;
			if (count > 0)
			{
				uint remaining = (uint)count;
				do
				{
					int current = item;
					item += 4;
					Module.kcy((agn*)current);
					remaining -= 1u;
				}
				while (remaining > 0u);
			}
			int num5 = *(int*)c;
			if ((num5 & 4) != 0)
			{
				num5 -= 4;
			}
			Module.jux((void*)num5, null);
			*(int*)c = 0;
		}
	}

	/// <summary>
	/// Does nothing.
	/// </summary>
	public unsafe static void keu(Stm.CZLIBInit* c)
	{
	}

	public unsafe static void* kev(void* opaque, uint items, uint size)
	{
		// Allocation callback in zlib's alloc_func shape: opaque is ignored and items * size bytes
		// come from juw.
		return Module.juw(items * size, null);
	}

	public unsafe static void kew(void* opaque, void* address)
	{
		void* ptr = address;
		// Matching free callback, which removes the bit-2 offset before calling jux.
		if (((uint)address & 4u) != 0u)
		{
			ptr = (void*)((uint)address - 4u);
		}
		Module.jux(ptr, null);
	}

	public unsafe static WXINTERFACEMAPENTRY* kez(Stm.CInflateStream* c)
	{
		return Module.key();
	}

	public unsafe static WXINTERFACEMAPENTRY* kfx(Stm.CFileOnFile* c)
	{
		return Module.kfw();
	}

	public unsafe static WXINTERFACEMAPENTRY* kgj(Stm.CStreamOnFileObject* c)
	{
		return Module.kgi();
	}

	public unsafe static int kgp(Stm.CStreamOnFileObject* c, long llMove, uint ulOrigin, ulong* pullNewPosition)
	{
		// Passes the value at offset 4 and the position at offset 32 to kip for the seek.
		int offset = *(int*)((uint)c + 4u);
		return Module.kip((ulong*)((uint)c + 32u), offset, llMove, ulOrigin, pullNewPosition);
	}

	public unsafe static WXINTERFACEMAPENTRY* khb(Stm.CSubStream* c)
	{
		return Module.kha();
	}

	public unsafe static int khk(Stm.CSubStream* c, ulong ullBytes)
	{
		// Returns E_NOTIMPL.
		return -2147467263;
	}

	public unsafe static int kho(Stm.CSubStream* c, Stm.IWxStream** ppStream)
	{
		// Returns E_NOTIMPL.
		return -2147467263;
	}

	public unsafe static WXINTERFACEMAPENTRY* kja(Stm.CStreamOnFileSystemFile* c)
	{
		return Module.kiz();
	}

	public unsafe static void kjo(Stm.CStreamOnFileSystemFile* c, void* hFile, int bCloseOnDestroy)
	{
		// c - 8 + 12 and c - 8 + 17 are the handle and flag at offsets 4 and 9 written below. A
		// handle other than INVALID_HANDLE_VALUE is closed only if that flag marks it as owned;
		// then the new handle and ownership replace them.
		uint fileHandle = (uint)(*(int*)((uint)c - 8u + 12u));
		if (fileHandle != 4294967295u && *(byte*)((uint)c - 8u + 17u) != 0)
		{
			Module.CloseHandle(fileHandle);
		}
		*(int*)((uint)c - 8u + 12u) = -1;
		*(int*)((uint)c + 4u) = (int)hFile;
		sbyte closeOnDestroy;
		if (bCloseOnDestroy == 0)
		{
			closeOnDestroy = 0;
		}
		else
		{
			closeOnDestroy = 1;
		}
		*(sbyte*)((uint)c + 9u) = closeOnDestroy;
	}

	public unsafe static void* kjp(Stm.CStreamOnFileSystemFile* c)
	{
		// Returns the handle without changing ownership.
		return (void*)(*(int*)((uint)c + 4u));
	}

	public unsafe static void* kjq(Stm.CStreamOnFileSystemFile* c)
	{
		// Detaches the handle, leaving -1 so kjo will not close it; the flag at offset 9 stays as
		// it was.
		int num = *(int*)((uint)c + 4u);
		*(int*)((uint)c + 4u) = -1;
		return (void*)num;
	}

	public unsafe static short kjr(Stm.CStreamOnFileSystemFile* c)
	{
		short num;
		// 1 while a handle other than -1 is held, else 0.
		if (*(int*)((uint)c + 4u) == -1)
		{
			num = 0;
		}
		else
		{
			num = 1;
		}
		return num;
	}

	public unsafe static WXINTERFACEMAPENTRY* kkg(Stm.CFileOnMemory* c)
	{
		return Module.kkf();
	}

	/// <summary>
	/// Clears the int at offset 20 and returns S_OK.
	/// </summary>
	public unsafe static int kkl(Stm.CFileOnMemory* c)
	{
		*(int*)((uint)c + 20u) = 0;
		return 0;
	}

	public unsafe static int kkn(Stm.CFileOnMemory* c, ulong ullOffset, ulong ullBytes, uint ulLockType)
	{
		// Returns E_NOTIMPL.
		return -2147467263;
	}

	public unsafe static int kko(Stm.CFileOnMemory* c, ulong ullOffset, ulong ullBytes, uint ulLockType)
	{
		// Returns E_NOTIMPL.
		return -2147467263;
	}

	public unsafe static WXINTERFACEMAPENTRY* kld(Stm.CBufferedStream* c)
	{
		return Module.klc();
	}

	public unsafe static int klm(Stm.CBufferedStream* c)
	{
		// Returns the int at offset 20.
		return *(int*)((uint)c + 20u);
	}

	/// <summary>
	/// Hands out the unread range: the current pointer at offset 28 and the end at offset 32.
	/// </summary>
	public unsafe static void klz(Stm.CBufferedStream* c, void** ppvData, void** ppvEnd)
	{
		*(int*)ppvData = *(int*)((uint)c + 28u);
		*(int*)ppvEnd = *(int*)((uint)c + 32u);
	}

	public unsafe static void kma(Stm.CBufferedStream* c, void* pvData)
	{
		// Marks data up to pvData as consumed. A pointer within the range, ends included, becomes
		// the current position; any other value consumes everything by moving to the end.
		if ((uint)pvData >= (uint)(*(int*)((uint)c + 28u)) && (uint)pvData <= (uint)(*(int*)((uint)c + 32u)))
		{
			*(int*)((uint)c + 28u) = (int)pvData;
			return;
		}
		*(int*)((uint)c + 28u) = *(int*)((uint)c + 32u);
	}
}
