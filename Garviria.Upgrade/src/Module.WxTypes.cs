internal partial class Module
{
/// <summary>
/// Hands the string pointer to SysFreeString. BstrHolderClose reaches it only when the held pointer
/// differs from the dht() value.
/// </summary>
public static unsafe void FreeBstr(global::System.UInt16 * handle)
{
global::Module.SysFreeString(handle);
return;
}

/// <summary>
/// Takes the string pointer out of the wrapper's first pointer-sized field and stores null there.
/// The caller then owns the returned pointer and the wrapper no longer refers to it.
/// </summary>
public static unsafe global::System.UInt16 * DetachBstr(global::CWxBstr * c)
{
global::System.UInt16 * e = *((global::System.UInt16 **)c);
*((global::System.UInt16 **)c) = null;

global::System.UInt16 * f = e;

return f;
}

/// <summary>
/// Passes the array descriptor to SafeArrayDestroy. SafeArrayHolderClose calls it only for a handle
/// that differs from the dhu() value, and then resets the field.
/// </summary>
public static unsafe void DestroySafeArray(global::tagSAFEARRAY * handle)
{
global::Module.SafeArrayDestroy(handle);
return;
}

/// <summary>
/// Has an empty body, so calling it has no effect; EmptyHookSecond below is the same.
/// </summary>
public static unsafe void EmptyHook()
{
return;
}

public static unsafe void EmptyHookSecond()
{
return;
}

/// <summary>
/// Atomically adds one to the 32-bit count at byte offset 4 of the object. It returns the value
/// WxInterlockedAdd yields plus one.
/// </summary>
public static unsafe global::System.UInt32 ComObjectAddRef(global::CWxComObjectRoot * c)
{
global::System.UInt32 e = global::Module.WxInterlockedAdd((global::System.UInt32*)((global::System.IntPtr)c + 4), 1) + 1;

return e;
}

/// <summary>
/// Reports true for any object; the argument is not read.
/// </summary>
[return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]
public static unsafe global::System.Boolean ComObjectCheck(global::CWxComObjectRoot * c)
{
global::System.Boolean e = true;

return e;
}

/// <summary>
/// Passes the pointer through UnknownIdentity, which returns its argument, and discards that
/// result. The method then returns the original pointer, so the result is always c.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::ISupportErrorInfo * SupportErrorInfoIdentity(global::ISupportErrorInfo * c)
{
global::Module.UnknownIdentity((global::IUnknown *)c);
return c;
}

/// <summary>
/// Casts the wrapper to its base layout dd and lets ErrorInfoPtrBaseDestroy do the release.
/// UnknownPtrDestroy and the other ...PtrDestroy methods below follow the same cast-and-forward
/// pattern, each with its own base type.
/// </summary>
public static unsafe void ErrorInfoPtrDestroy(global::k * c)
{
global::Module.ErrorInfoPtrBaseDestroy((global::dd *)c);
return;
}

public static unsafe void UnknownPtrDestroy(global::m * c)
{
global::Module.UnknownPtrBaseDestroy((global::de *)c);
return;
}

/// <summary>
/// Returns the same pointer; no reference count changes here.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::IUnknown * UnknownIdentity(global::IUnknown * c)
{
return c;
}

/// <summary>
/// Compares up to _N 16-bit units as unsigned values and returns -1 or 1 at the first unit that
/// differs, or 0 when all match. For "ab" against "ac" with _N 2, the second units differ and 'b'
/// is below 'c', so the result is -1. With _N zero the loop never runs and the result is 0.
/// </summary>
public static unsafe global::System.Int32 wmemcmp(global::System.UInt16 * _S1, global::System.UInt16 * _S2, global::System.UInt32 _N)
{
while ((0) < (_N))
{
if ((*(_S1)) != (*(_S2)))
{
global::System.Int32 c = -1;
// The units are already known to differ here, so >= acts as > and flips the sign to 1.
if ((*(_S1)) >= (*(_S2)))
{
c = -c;
}
return c;
}
// Each step advances both pointers by 2 bytes, which is one UInt16.
_S1 = (global::System.UInt16*)((global::System.IntPtr)_S1 + 2);
_S2 = (global::System.UInt16*)((global::System.IntPtr)_S2 + 2);
_N = _N - 1;
}
return 0;
}

/// <summary>
/// Folds each code unit of the zero-terminated key into a 32-bit value that starts at unSeed, using
/// a multiply-add mix. An empty key returns the seed unchanged, and c is not read.
/// </summary>
public static unsafe global::System.UInt32 HashKey(global::ag * c, global::System.UInt16 * pwzKey, global::System.UInt32 unSeed)
{
global::System.UInt32 e = unSeed;
global::System.UInt16 * f = pwzKey;
while (0 != (*f))
{
// In an unchecked context the unsigned arithmetic wraps modulo 2^32. With seed 0 and key "A" (65):
// 0*214013+2531011 = 2531011, XOR (0<<5) leaves 2531011, and XOR 65 gives 2530946.
e = (((e) * 214013 + 2531011) ^ ((e) << 5)) ^ (*(f));
f = (global::System.UInt16*)((global::System.IntPtr)f + 2);
}
global::System.UInt32 l = e;


return l;
}

/// <summary>
/// Copies a single byte; CopyWideChar below does the same for one 16-bit unit.
/// </summary>
public static unsafe void CopyAnsiChar(global::System.SByte * cDst, global::System.SByte * cSrc)
{
*(cDst) = *(cSrc);
return;
}

/// <summary>
/// Returns strlen of the zero-terminated byte string, cast to Int32.
/// </summary>
public static unsafe global::System.Int32 AnsiLength(global::System.SByte * p)
{
global::System.UInt32 c = global::Module.strlen(p);
return (global::System.Int32)c;
}

/// <summary>
/// Keeps only the low 8 bits of the int as a signed byte when unchecked, so 300 (0x12C) becomes 44.
/// </summary>
public static unsafe global::System.SByte IntToAnsiChar(global::System.Int32 * n)
{
global::System.SByte c = (global::System.SByte)(*(n));
return c;
}

public static unsafe void CopyWideChar(global::System.UInt16 * cDst, global::System.UInt16 * cSrc)
{
*(cDst) = *(cSrc);
return;
}

/// <summary>
/// Forwards to wmemcmp with n reinterpreted as unsigned, so the sign of the result follows the
/// first differing unit within n units.
/// </summary>
public static unsafe global::System.Int32 CompareWide(global::System.UInt16 * p1, global::System.UInt16 * p2, global::System.Int32 n)
{
global::System.Int32 c = global::Module.wmemcmp(p1, p2, (global::System.UInt32)n);
return c;
}

/// <summary>
/// Returns the wcslen result cast to Int32.
/// </summary>
public static unsafe global::System.Int32 WideLength(global::System.UInt16 * p)
{
global::System.UInt32 c = global::Module.wcslen(p);


return (global::System.Int32)c;
}

/// <summary>
/// Copies n 16-bit units with wmemcpy and returns whatever that call returns.
/// </summary>
public static unsafe global::System.UInt16 * CopyWide(global::System.UInt16 * pDst, global::System.UInt16 * pSrc, global::System.Int32 n)
{
global::System.UInt16 * c = global::Module.wmemcpy(pDst, pSrc, (global::System.UInt32)n);
return c;
}

/// <summary>
/// Keeps the low 16 bits when unchecked, so 65601 (0x10041) becomes 65.
/// </summary>
public static unsafe global::System.UInt16 IntToWideChar(global::System.Int32 * n)
{
global::System.UInt16 c = (global::System.UInt16)(*(n));
return c;
}

/// <summary>
/// Writes formatted text into pszBuffer through _vsnwprintf, using cchBuffer as the limit in 16-bit
/// units. args is the raw argument-list pointer, and the return value is passed through unchanged.
/// </summary>
public static unsafe global::System.Int32 FormatWide(global::System.UInt16 * pszBuffer, global::System.Int32 cchBuffer, global::System.UInt16 * pszFormat, global::System.SByte * args)
{
global::System.Int32 c = global::Module._vsnwprintf(pszBuffer, (global::System.UInt32)cchBuffer, pszFormat, args);
return c;
}

/// <summary>
/// Converts the 64-bit FILETIME count of 100-ns ticks to a day-based double. It subtracts the fixed
/// offset and divides by 8.64E+11 ticks per day. It then rounds to the nearest millisecond by
/// scaling by 8.64E+07, adding 0.5, flooring and scaling back. For a day value of 1.0000000057,
/// scaling gives 86400000.49 and the floor after +0.5 gives 86400000, so the result is exactly 1.0.
/// </summary>
public static unsafe global::System.Double WxDateFromFiletime(global::_FILETIME * pFiletime)
{
global::System.Double c = global::Module.floor((double)(((((((*((global::System.Int64*)(pFiletime)))) - (94353120000000000))) / (8.64E+11)) * (8.64E+07)) + (0.5))) / (8.64E+07);
return c;
}

/// <summary>
/// Works the other way: days times 8.64E+11 ticks, cast to long (truncating toward zero), plus the
/// offset constant. The &amp; -16 then clears the low four bits, so the stored count is always a
/// multiple of 16.
/// </summary>
public static unsafe void WxFiletimeFromDate(global::_FILETIME * pFiletime, global::System.Double Date)
{
*((global::System.Int64*)(pFiletime)) = ((((long)((Date) * (8.64E+11))) + (94353120000000007)) & -16);
}

/// <summary>
/// Copies the one double that makes up the span. No cxd call runs here, unlike the other two
/// overloads.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxTimeSpan * TimeSpanInit(global::CWxTimeSpan * c, global::CWxTimeSpan * r)
{
*((global::System.Double*)(c)) = *((global::System.Double*)(r));
return c;
}

/// <summary>
/// Stores the day count and then calls Module.cxd on the span, as TimeSpanSet also does.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxTimeSpan * TimeSpanInit(global::CWxTimeSpan * c, global::System.Double dblSpanSrc)
{
*((global::System.Double*)(c)) = dblSpanSrc;
global::Module.cxd(c);
return c;
}

/// <summary>
/// Delegates to TimeSpanSet, so the same fraction-of-a-day sum and the same cxd call apply.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxTimeSpan * TimeSpanInit(global::CWxTimeSpan * c, global::System.Int32 lDays, global::System.Int32 nHours, global::System.Int32 nMins, global::System.Int32 nSecs)
{
global::Module.TimeSpanSet(c, lDays, nHours, nMins, nSecs);
return c;
}

/// <summary>
/// Adds Module.anr with the same sign as the span, then multiplies by 1440 minutes per day. The
/// cast to int truncates toward zero, so spans of equal size and opposite sign give results of
/// equal size and opposite sign. The int result is returned widened to double.
/// </summary>
public static unsafe global::System.Double TimeSpanTotalMinutes(global::CWxTimeSpan * c)
{
global::System.Double e;
// Only a strictly negative span takes -anr; zero counts as non-negative and gets +anr.
if ((*((global::System.Double*)(c))) < (0))
{
e = -global::Module.anr;
}
else
{
e = global::Module.anr;
}
global::System.Double f = (int)(((*((global::System.Double*)(c))) + (e)) * (1440));
return f;
}

/// <summary>
/// Compares the raw stored doubles directly; no DateToLinear mapping is applied for spans.
/// </summary>
[return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]
public static unsafe global::System.Boolean TimeSpanIsGreater(global::CWxTimeSpan * c, global::CWxTimeSpan * dateSpan)
{
global::System.Int32 e;
if ((*((global::System.Double*)(c))) > (*((global::System.Double*)(dateSpan))))
{
e = 1;
}
else
{
e = 0;
}
global::System.Byte f = (global::System.Byte)(e);

return f != 0;
}

public static unsafe global::System.Double TimeSpanValue(global::CWxTimeSpan * c)
{
global::System.Double e = *((global::System.Double*)(c));

return e;
}

/// <summary>
/// Sums the parts as fractions of a day: 1 day, 12 hours, 30 minutes and 0 seconds give 1 + 0.5 +
/// 0.0208333 = 1.5208333. The parts are not range-checked, so 36 hours adds 1.5 days and negative
/// parts subtract. cxd is then called on the result.
/// </summary>
public static unsafe void TimeSpanSet(global::CWxTimeSpan * c, global::System.Int32 lDays, global::System.Int32 nHours, global::System.Int32 nMins, global::System.Int32 nSecs)
{
*((global::System.Double*)(c)) = ((lDays + ((nHours) / (24.0))) + ((nMins) / (1440.0))) + ((nSecs) / (86400.0));
global::Module.cxd(c);
return;
}

/// <summary>
/// Maps a stored date to a value that grows with time. For negative values the integer part counts
/// days backward while the fraction still counts forward, so the fraction is reflected around the
/// ceiling. For example, -1.25 gives ceil -1 and -1 - (-0.25) = -0.75, while -1.75 gives -0.25.
/// Non-negative values pass through unchanged.
/// </summary>
public static global::System.Double DateToLinear(global::System.Double date)
{
global::System.Double e;
if ((date) >= (0))
{
e = date;
}
else
{
global::System.Double c = global::Module.ceil(date);
e = c - ((date) - (c));
}
return e;
}

/// <summary>
/// Inverts DateToLinear using floor: -0.75 gives floor -1 and -1 + (-0.25) = -1.25, so values
/// round-trip. Whole negative numbers such as -2 map to themselves in both directions.
/// </summary>
public static global::System.Double LinearToDate(global::System.Double f)
{
global::System.Double e;
if ((f) >= (0))
{
e = f;
}
else
{
global::System.Double c = global::Module.floor(f);
e = c + ((c) - (f));
}
return e;
}

/// <summary>
/// A default time holds 0, which TimeStatus reports as 2.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxTime * TimeInit(global::CWxTime * c)
{
*((global::System.Double*)(c)) = 0;
return c;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxTime * TimeInit(global::CWxTime * c, global::CWxTime * r)
{
*((global::System.Double*)(c)) = *((global::System.Double*)(r));
return c;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxTime * TimeInit(global::CWxTime * c, global::System.Double dtSrc)
{
*((global::System.Double*)(c)) = dtSrc;
return c;
}

/// <summary>
/// Zeroes the stored value before handing the variant to cxp. The SYSTEMTIME overload follows the
/// same order.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxTime * TimeInit(global::CWxTime * c, global::tagVARIANT * varSrc)
{
*((global::System.Double*)(c)) = 0;
global::Module.cxp(c, varSrc);
return c;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxTime * TimeInit(global::CWxTime * c, global::_SYSTEMTIME * systimeSrc)
{
*((global::System.Double*)(c)) = 0;
global::Module.cxp(c, systimeSrc);
return c;
}

/// <summary>
/// Passes the six parts straight to cxw with a trailing 0 and does no checking of its own.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxTime * TimeInit(global::CWxTime * c, global::System.Int32 nYear, global::System.Int32 nOneBasedMonth, global::System.Int32 nOneBasedDay, global::System.Int32 nHour, global::System.Int32 nMin, global::System.Int32 nSec)
{
global::Module.cxw(c, nYear, nOneBasedMonth, nOneBasedDay, nHour, nMin, nSec, 0);
return c;
}

/// <summary>
/// Classifies the stored value: exactly 0 gives 2, NaN or any negative value gives 1, and anything
/// else gives 0. The zero test runs first and NaN fails it, so 0 is never reported as 1.
/// </summary>
public static unsafe global::System.Int32 TimeStatus(global::CWxTime * c)
{
global::System.Int32 e;
if ((*((global::System.Double*)(c))) == 0)
{
e = 2;
}
else if ((0 != ((global::Module._isnan((*((global::System.Double*)(c)))))))
|| ((*((global::System.Double*)(c))) < (0)))
{
e = 1;
}
else
{
e = 0;
}
return e;
}

/// <summary>
/// Converts only when TimeStatus is not 1, so a zero value (status 2) is still passed to
/// WxVariantTimeToSystemTime. The &amp;&amp; short-circuits, so sysTime is not written for status
/// 1. Returns false when either check fails.
/// </summary>
[return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]
public static unsafe global::System.Boolean TimeToSystemTime(global::CWxTime * c, global::_SYSTEMTIME * sysTime)
{
global::System.Int32 e;
if ((!((global::Module.TimeStatus(c))==(1))) && (global::Module.WxVariantTimeToSystemTime((*((global::System.Double*)(c))), sysTime)))
{
e = 1;
}
else
{
e = 0;
}
global::System.Byte f = (global::System.Byte)(e);

return f != 0;
}

/// <summary>
/// Uses raw double equality, so a NaN value never equals anything, even itself, and TimeNotEquals
/// reports true for it.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
[return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]
public static unsafe global::System.Boolean TimeEquals(global::CWxTime * c, global::CWxTime * date)
{
global::System.Int32 e;
if ((*((global::System.Double*)(c))) == (*((global::System.Double*)(date))))
{
e = 1;
}
else
{
e = 0;
}
global::System.Byte f = (global::System.Byte)(e);

return f != 0;
}

[return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]
public static unsafe global::System.Boolean TimeNotEquals(global::CWxTime * c, global::CWxTime * date)
{
global::System.Int32 e;
if ((*((global::System.Double*)(c))) != (*((global::System.Double*)(date))))
{
e = 1;
}
else
{
e = 0;
}
global::System.Byte f = (global::System.Byte)(e);

return f != 0;
}

/// <summary>
/// Compares through DateToLinear so that negative dates order by time within a day. -1.75 (linear
/// -0.25) is greater than -1.25 (linear -0.75), although the raw doubles order the other way.
/// </summary>
[return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]
public static unsafe global::System.Boolean TimeIsGreater(global::CWxTime * c, global::CWxTime * date)
{
global::System.Int32 e;
if ((global::Module.DateToLinear((*((global::System.Double*)(c))))) > (global::Module.DateToLinear((*((global::System.Double*)(date))))))
{
e = 1;
}
else
{
e = 0;
}
global::System.Byte f = (global::System.Byte)(e);

return f != 0;
}

/// <summary>
/// Writes c plus the span into the caller-supplied e and returns e. The sum is taken in linear form
/// and mapped back. For c = -1.25 and a span of 1.0, linear -0.75 + 1.0 = 0.25, which maps back to
/// 0.25.
/// </summary>
public static unsafe global::CWxTime * TimeAdd(global::CWxTime * c, global::CWxTime * e, global::CWxTimeSpan * dateSpan)
{
global::Module.TimeInit(e, global::Module.LinearToDate((global::Module.DateToLinear((*((global::System.Double*)(c))))) + (global::Module.TimeSpanValue(dateSpan))));
global::CWxTime * f = e;


return f;
}

/// <summary>
/// Works like TimeAdd but subtracts the span; c itself is not changed.
/// </summary>
public static unsafe global::CWxTime * TimeSubtract(global::CWxTime * c, global::CWxTime * e, global::CWxTimeSpan * dateSpan)
{
global::Module.TimeInit(e, global::Module.LinearToDate((global::Module.DateToLinear((*((global::System.Double*)(c))))) - (global::Module.TimeSpanValue(dateSpan))));
global::CWxTime * f = e;


return f;
}

/// <summary>
/// Returns the difference of two times as a span in days, computed on the linear forms. For
/// example, -1.25 minus -1.75 gives -0.75 - (-0.25) = -0.5.
/// </summary>
public static unsafe global::CWxTimeSpan * TimeSubtract(global::CWxTime * c, global::CWxTimeSpan * e, global::CWxTime * date)
{
global::Module.TimeSpanInit(e, (global::Module.DateToLinear((*((global::System.Double*)(c))))) - (global::Module.DateToLinear((*((global::System.Double*)(date))))));
global::CWxTimeSpan * f = e;


return f;
}

public static unsafe global::System.Double TimeValue(global::CWxTime * c)
{
global::System.Double e = *((global::System.Double*)(c));

return e;
}

/// <summary>
/// Rebuilds a time in e from the three values cxk, cxl and cxm return for c, passed in the year,
/// month and day positions. Hour, minute and second are set to 0.
/// </summary>
public static unsafe global::CWxTime * TimeDateOnly(global::CWxTime * c, global::CWxTime * e)
{
global::Module.TimeInit(e, global::Module.cxk(c), global::Module.cxl(c), global::Module.cxm(c), 0, 0, 0);
global::CWxTime * f = e;


return f;
}

/// <summary>
/// Applies the same single mixing step as HashKey to a variant type code, in int arithmetic, then
/// reinterprets the result as unsigned. For vt 8: 8*214013+2531011 = 4243115, and XOR 256 gives
/// 4243371.
/// </summary>
public static global::System.UInt32 VariantTypeHash(global::System.UInt16 vt)
{
global::System.Int32 c = (((vt) * 214013 + 2531011) ^ ((vt) << 5));


return (global::System.UInt32)c;
}

/// <summary>
/// True only when the 32-bit value at byte offset 4 of the VARIANT equals VariantTypeHash of the
/// 16-bit type code at offset 0.
/// </summary>
[return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]
public static unsafe global::System.Boolean VariantTagMatches(global::tagVARIANT * pvt)
{
global::System.Byte c = (global::System.Byte)(((((*((global::System.Int32*)((global::System.IntPtr)pvt + 4)))) == ((global::System.Int32)global::Module.VariantTypeHash(*((global::System.UInt16*)pvt))))
?1:0));


return c != 0;
}

[return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]
public static unsafe global::System.Boolean VariantIsTagged(global::tagVARIANT * pvt)
{
global::System.Boolean c;
c = global::Module.VariantTagMatches(pvt);


return c;
}

/// <summary>
/// For a tagged variant, four type codes get 0x10000 added: 8 becomes 65544, 30 becomes 65566, 72
/// becomes 65608 and 4095 becomes 69631. Other codes, and every untagged variant, return the plain
/// 16-bit type.
/// </summary>
public static unsafe global::System.UInt32 VariantExtendedType(global::tagVARIANT * pvt)
{
global::System.Int32 e;
if (global::Module.VariantIsTagged(pvt))
{
global::System.Int32 c = *((global::System.UInt16*)pvt);
switch (c)
{
case 8:
e = 65544;
break;

case 30:
e = 65566;
break;

case 72:
e = 65608;
break;

case 4095:
e = 69631;
break;

default:
e = c;
break;
}
}
else
{
e = *((global::System.UInt16*)pvt);
}

return (global::System.UInt32)e;
}

/// <summary>
/// Each constructor first calls jth on the raw VARIANT, then fills it with a jti overload. The copy
/// form uses jtj with the source instead.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxVariant * VariantInit(global::CWxVariant * c)
{
global::Module.jth((global::tagVARIANT *)c);
global::Module.jti((global::tagVARIANT *)c);
return c;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxVariant * VariantInit(global::CWxVariant * c, global::CWxVariant * rv)
{
global::Module.jth((global::tagVARIANT *)c);
global::Module.jtj((global::tagVARIANT *)c, (global::tagVARIANT *)rv);
return c;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxVariant * VariantInit(global::CWxVariant * c, global::System.Int32 lVal, global::System.UInt16 vt)
{
global::Module.jth((global::tagVARIANT *)c);
global::Module.jti((global::tagVARIANT *)c, lVal, vt);
return c;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxVariant * VariantInit(global::CWxVariant * c, global::CWxTime * rtVal)
{
global::Module.jth((global::tagVARIANT *)c);
// Type code 7 is VT_DATE; the time's stored double is passed as the value.
global::Module.jti((global::tagVARIANT *)c, global::Module.TimeValue(rtVal), (global::System.UInt16)7);
return c;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxVariant * VariantInit(global::CWxVariant * c, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)] global::System.Boolean bVal)
{
global::Module.jth((global::tagVARIANT *)c);
global::Module.jti((global::tagVARIANT *)c, bVal);
return c;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxVariant * VariantInit(global::CWxVariant * c, global::an * wstr)
{
global::Module.jth((global::tagVARIANT *)c);
global::Module.jti((global::tagVARIANT *)c, global::Module.WideStringHandle(wstr));
return c;
}

/// <summary>
/// jtk is the clear step. Every VariantAssign overload calls it on the old contents before writing
/// the new value, so assignment runs the same clean-up as destruction.
/// </summary>
public static unsafe void VariantDestroy(global::CWxVariant * c)
{
global::Module.jtk((global::tagVARIANT *)c);
return;
}

public static unsafe global::CWxVariant * VariantAssign(global::CWxVariant * c, global::CWxVariant * rv)
{
global::Module.jtk((global::tagVARIANT *)c);
global::Module.jtj((global::tagVARIANT *)c, (global::tagVARIANT *)rv);
global::CWxVariant * e = c;


return e;
}

/// <summary>
/// This overload and VariantAssignInt have identical bodies: jtk, then jti with the value and the
/// given type code.
/// </summary>
public static unsafe global::CWxVariant * VariantAssign(global::CWxVariant * c, global::System.Int32 lVal, global::System.UInt16 vt)
{
global::Module.jtk((global::tagVARIANT *)c);
global::Module.jti((global::tagVARIANT *)c, lVal, vt);
global::CWxVariant * e = c;


return e;
}

public static unsafe global::CWxVariant * VariantAssignInt(global::CWxVariant * c, global::System.Int32 nVal, global::System.UInt16 vt)
{
global::Module.jtk((global::tagVARIANT *)c);
global::Module.jti((global::tagVARIANT *)c, nVal, vt);
global::CWxVariant * e = c;


return e;
}

public static unsafe global::CWxVariant * VariantAssign(global::CWxVariant * c, global::CWxTime * rtVal)
{
global::Module.jtk((global::tagVARIANT *)c);
global::Module.jti((global::tagVARIANT *)c, global::Module.TimeValue(rtVal), (global::System.UInt16)7);
global::CWxVariant * e = c;


return e;
}

public static unsafe global::CWxVariant * VariantAssign(global::CWxVariant * c, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)] global::System.Boolean bVal)
{
global::Module.jtk((global::tagVARIANT *)c);
global::Module.jti((global::tagVARIANT *)c, bVal);
global::CWxVariant * e = c;


return e;
}

public static unsafe global::CWxVariant * VariantAssign(global::CWxVariant * c, global::an * str)
{
global::Module.jtk((global::tagVARIANT *)c);
global::Module.jti((global::tagVARIANT *)c, global::Module.WideStringHandle(str));
global::CWxVariant * e = c;


return e;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxVariant * VariantSet(global::CWxVariant * c, global::CWxVariant * rv)
{
global::CWxVariant * e = global::Module.VariantAssign(c, rv);


return e;
}

/// <summary>
/// Type code 3 is VT_I4; plain int assignments go through the typed overloads with that code.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxVariant * VariantSet(global::CWxVariant * c, global::System.Int32 lVal)
{
global::CWxVariant * e = global::Module.VariantAssign(c, lVal, (global::System.UInt16)3);


return e;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxVariant * VariantSetInt(global::CWxVariant * c, global::System.Int32 nVal)
{
global::CWxVariant * e = global::Module.VariantAssignInt(c, nVal, (global::System.UInt16)3);


return e;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxVariant * VariantSet(global::CWxVariant * c, global::CWxTime * rtVal)
{
global::CWxVariant * e = global::Module.VariantAssign(c, rtVal);


return e;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxVariant * VariantSet(global::CWxVariant * c, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)] global::System.Boolean bVal)
{
global::CWxVariant * e = global::Module.VariantAssign(c, bVal);


return e;
}

/// <summary>
/// Unlike the other setters, this one hands the raw wide pointer to cyh, whose result is returned.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxVariant * VariantSet(global::CWxVariant * c, global::System.UInt16 * pwzVal)
{
global::CWxVariant * e = global::Module.cyh(c, pwzVal);


return e;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::CWxVariant * VariantSet(global::CWxVariant * c, global::an * wstrVal)
{
global::CWxVariant * e = global::Module.VariantAssign(c, wstrVal);


return e;
}

/// <summary>
/// The int value comes from cyj; no type check is made here.
/// </summary>
public static unsafe global::System.Int32 VariantIntValue(global::CWxVariant * c)
{
global::System.Int32 e = global::Module.cyj(c);

return e;
}

/// <summary>
/// The type code is the first 16 bits of the VARIANT.
/// </summary>
public static unsafe global::System.UInt16 VariantType(global::CWxVariant * c)
{
global::System.UInt16 e = *((global::System.UInt16*)(c));

return e;
}

public static unsafe global::System.UInt32 VariantFullType(global::CWxVariant * c)
{
global::System.UInt32 e = global::Module.VariantExtendedType((global::tagVARIANT *)c);

return e;
}

/// <summary>
/// True only for type code 1, VT_NULL. VT_EMPTY (0) returns false here but true in
/// VariantIsEmptyOrNull.
/// </summary>
[return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]
public static unsafe global::System.Boolean VariantIsNull(global::CWxVariant * c)
{
global::System.Byte e = (global::System.Byte)(((((*((global::System.UInt16*)(c)))) == (((global::System.UInt16)(1))))
?1:0));


return e != 0;
}

/// <summary>
/// True for type codes 0 and 1, false for every other code.
/// </summary>
[return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]
public static unsafe global::System.Boolean VariantIsEmptyOrNull(global::CWxVariant * c)
{
global::System.Int32 e;
if (((1) != (*((global::System.UInt16*)(c))))
&& ((0) != ((*((global::System.UInt16*)(c))))))
{
e = 0;
}
else
{
e = 1;
}
global::System.Byte f = (global::System.Byte)(e);

return f != 0;
}

public static unsafe void BstrDestroy(global::CWxBstr * c)
{
global::Module.BstrHolderDestroy((global::db *)c);
return;
}

public static unsafe void RecurrenceRulePtrDestroy(global::bt * c)
{
global::Module.RecurrenceRulePtrBaseDestroy((global::dv *)c);
return;
}

public static unsafe void ValuesetPtrDestroy(global::bu * c)
{
global::Module.ValuesetPtrBaseDestroy((global::dw *)c);
return;
}

public static unsafe void PropsetPtrDestroy(global::bz * c)
{
global::Module.PropsetPtrBaseDestroy((global::dy *)c);
return;
}

public static unsafe void MimeFolderPtrDestroy(global::ca * c)
{
global::Module.MimeFolderPtrBaseDestroy((global::dz *)c);
return;
}

public static unsafe void ObjPropPtrDestroy(global::cc * c)
{
global::Module.ObjPropPtrBaseDestroy((global::ea *)c);
return;
}

public static unsafe void StreamPtrDestroy(global::ci * c)
{
global::Module.StreamPtrBaseDestroy((global::ec *)c);
return;
}

public static unsafe void InkNotePtrDestroy(global::cl * c)
{
global::Module.InkNotePtrBaseDestroy((global::ed *)c);
return;
}

public static unsafe void InterfacePtrDestroy(global::cm * c)
{
global::Module.der((global::ee *)c);
return;
}

/// <summary>
/// Ignores c and returns the table that czy provides.
/// </summary>
public static unsafe global::WXINTERFACEMAPENTRY * ApptInterfaceMap(global::CAppt * c)
{
global::WXINTERFACEMAPENTRY * e = global::Module.czy();


return e;
}

/// <summary>
/// Steps back 8 bytes from the given pointer to reach the enclosing object before calling dae. The
/// pointer passed in must therefore sit 8 bytes into that object.
/// </summary>
public static unsafe void ApptThunk(global::CAppt * c)
{
global::Module.dae((global::CAppt *)((global::System.IntPtr)c - 8));
return;
}

[return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]
public static unsafe global::System.Boolean ApptCheck(global::CAppt * c)
{
global::System.Boolean e = true;

return e;
}

/// <summary>
/// These getters adjust the pointer by -156 + 8, that is 148 bytes back, to reach the Biz.en part.
/// dgd here, and dge, dgf, dgg, dgk and dgl in the following getters, fill the caller's e, which is
/// then returned.
/// </summary>
public static unsafe global::CWxTime * ApptGetFirstTime(global::CAppt * c, global::CWxTime * e)
{
global::Module.dgd((global::Biz.en*)((global::System.IntPtr)c - 156 + 8), e);
global::CWxTime * f = e;


return f;
}

public static unsafe global::CWxTime * ApptGetSecondTime(global::CAppt * c, global::CWxTime * e)
{
global::Module.dge((global::Biz.en*)((global::System.IntPtr)c - 156 + 8), e);
global::CWxTime * f = e;


return f;
}

public static unsafe global::CWxTime * ApptGetThirdTime(global::CAppt * c, global::CWxTime * e)
{
global::Module.dgf((global::Biz.en*)((global::System.IntPtr)c - 156 + 8), e);
global::CWxTime * f = e;


return f;
}

public static unsafe global::bu * ApptGetValueset(global::CAppt * c, global::bu * e)
{
global::Module.dgg((global::Biz.en*)((global::System.IntPtr)c - 156 + 8), e);
global::bu * l = e;


return l;
}

public static unsafe global::cu * ApptGetInk(global::CAppt * c, global::cu * e)
{
global::Module.dgk((global::Biz.en*)((global::System.IntPtr)c - 156 + 8), e);
global::cu * l = e;


return l;
}

public static unsafe global::cl * ApptGetInkNote(global::CAppt * c, global::cl * e)
{
global::Module.dgl((global::Biz.en*)((global::System.IntPtr)c - 156 + 8), e);
global::cl * l = e;


return l;
}

public static unsafe void InkPlusPtrDestroy(global::cu * c)
{
global::Module.InkPlusPtrBaseDestroy((global::du *)c);
return;
}

public static unsafe void HolderDestroyA(global::cw * c)
{
global::Module.dgu((global::er *)c);
return;
}

public static unsafe void HolderDestroyB(global::cx * c)
{
global::Module.dgy((global::es *)c);
return;
}

public static unsafe void HolderDestroyC(global::cv * c)
{
global::Module.dhd((global::et *)c);
return;
}

/// <summary>
/// Copies the handle from *handle into the holder without changing the source. Both then hold the
/// same pointer.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::db * BstrHolderInit(global::db * c, global::System.UInt16 ** handle)
{
*((global::System.UInt16 **)c) = *(handle);
return c;
}

public static unsafe void BstrHolderDestroy(global::db * c)
{
global::Module.BstrHolderClose(c);
return;
}

/// <summary>
/// Frees only when the held pointer differs from the dht() value, then stores that value back. A
/// second Close, or the destructor after a Close, therefore skips the free.
/// </summary>
public static unsafe void BstrHolderClose(global::db * c)
{
if (!(((*((global::System.UInt16 **)c))) == ((global::System.UInt16 *)(global::Module.dht()))))
{
global::Module.FreeBstr((*((global::System.UInt16 **)c)));
*((global::System.UInt16 **)c) = (global::System.UInt16 *)global::Module.dht();
}
return;
}

/// <summary>
/// Follows the same pattern as BstrHolderInit, for a SAFEARRAY handle.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::dc * SafeArrayHolderInit(global::dc * c, global::tagSAFEARRAY ** handle)
{
*((global::tagSAFEARRAY **)c) = *(handle);
return c;
}

public static unsafe void SafeArrayHolderDestroy(global::dc * c)
{
global::Module.SafeArrayHolderClose(c);
return;
}

/// <summary>
/// Uses the same guard with dhu() as the empty value. The reset makes a repeated close skip the
/// destroy.
/// </summary>
public static unsafe void SafeArrayHolderClose(global::dc * c)
{
if (!(((*((global::tagSAFEARRAY **)c))) == ((global::tagSAFEARRAY *)(global::Module.dhu()))))
{
global::Module.DestroySafeArray((*((global::tagSAFEARRAY **)c)));
*((global::tagSAFEARRAY **)c) = (global::tagSAFEARRAY *)global::Module.dhu();
}
return;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::k * ErrorInfoPtrInit(global::k * c)
{
global::Module.dhv((global::dd *)c);
return c;
}

/// <summary>
/// Reads the first field through an Int32** cast, so it is a pointer-sized field, and returns it
/// with no reference-count call.
/// </summary>
public static unsafe global::ISupportErrorInfo * ErrorInfoPtrGet(global::k * c)
{
global::ISupportErrorInfo * e = (global::ISupportErrorInfo *)(*((global::System.Int32 **)c));

return e;
}

public static unsafe void ErrorInfoPtrBaseDestroy(global::dd * c)
{
global::Module.dhw(c);
return;
}

/// <summary>
/// Releases via dhw, the same call the destructor uses, before handing out the field's address. A
/// callee that writes a new interface pointer there then does not overwrite one still held.
/// </summary>
public static unsafe global::ISupportErrorInfo ** ErrorInfoPtrAddressOf(global::dd * c)
{
global::Module.dhw(c);
global::dd * e = c;


return (global::ISupportErrorInfo **)e;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::m * UnknownPtrInit(global::m * c)
{
global::Module.dhy((global::de *)c);
return c;
}

public static unsafe void UnknownPtrBaseDestroy(global::de * c)
{
global::Module.dhz(c);
return;
}

/// <summary>
/// Same release-then-address order, here with dhz.
/// </summary>
public static unsafe global::IUnknown ** UnknownPtrAddressOf(global::de * c)
{
global::Module.dhz(c);
global::de * e = c;


return (global::IUnknown **)e;
}

/// <summary>
/// A null buffer pointer is the empty state.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::al * AnsiStringInit(global::al * c)
{
*((global::System.SByte **)c) = null;
return c;
}

/// <summary>
/// Copies the buffer pointer from str, then runs dic on it; AnsiStringGetBuffer also runs dic after
/// storing a new buffer.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::al * AnsiStringInit(global::al * c, global::al * str)
{
*((global::System.SByte **)c) = *((global::System.SByte **)str);
global::Module.dic(c);
return c;
}

public static unsafe void AnsiStringDestroy(global::al * c)
{
global::Module.did(c);
return;
}

/// <summary>
/// Drops the current buffer with did, stores a new one from dia(cch), runs dic, and returns the new
/// buffer. The old contents are not copied over.
/// </summary>
public static unsafe global::System.SByte * AnsiStringGetBuffer(global::al * c, global::System.Int32 cch)
{
global::Module.did(c);
*((global::System.SByte **)c) = global::Module.dia(cch);
global::Module.dic(c);
global::System.SByte * e = (*((global::System.SByte **)c));


return e;
}

public static unsafe global::System.SByte * AnsiStringChars(global::al * c)
{
global::System.SByte * e = (*((global::System.SByte **)c));


return e;
}

/// <summary>
/// A null handle is the empty state, which WideStringLength reports as length 0.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::an * WideStringInit(global::an * c)
{
*((global::_WXSTRW **)c) = null;
return c;
}

/// <summary>
/// Copies the handle, then runs dih, as is also done after WideStringGetBuffer stores a new buffer.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::an * WideStringInit(global::an * c, global::an * str)
{
*((global::_WXSTRW **)c) = *((global::_WXSTRW **)str);
global::Module.dih(c);
return c;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::an * WideStringInit(global::an * c, global::_WXSTRW * str)
{
*((global::_WXSTRW **)c) = str;
global::Module.dih(c);
return c;
}

public static unsafe void WideStringDestroy(global::an * c)
{
global::Module.dii(c);
return;
}

/// <summary>
/// Takes the handle out and leaves null in the field; the caller now holds the returned handle.
/// </summary>
public static unsafe global::_WXSTRW * WideStringDetach(global::an * c)
{
global::_WXSTRW * e = *((global::_WXSTRW **)c);
*((global::_WXSTRW **)c) = null;

global::_WXSTRW * f = e;


return f;
}

/// <summary>
/// Follows the same order as AnsiStringGetBuffer: dii on the old handle, die(cch) for the new one,
/// dih, then the character pointer. The handle field is read as UInt16* here and in
/// WideStringChars, so the handle itself addresses the characters.
/// </summary>
public static unsafe global::System.UInt16 * WideStringGetBuffer(global::an * c, global::System.Int32 cch)
{
global::Module.dii(c);
*((global::System.UInt16 **)c) = global::Module.die(cch);
global::Module.dih(c);
global::System.UInt16 * e = (*((global::System.UInt16 **)c));


return e;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::an * WideStringSet(global::an * c, global::an * str)
{
global::an * e = global::Module.dij(c, str);


return e;
}

/// <summary>
/// Passes -1 as the count argument to dij.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::an * WideStringSet(global::an * c, global::System.UInt16 * psz)
{
global::an * e = global::Module.dij(c, psz, -1);


return e;
}

/// <summary>
/// Calls dii first so that a write through the returned address replaces no live handle.
/// </summary>
public static unsafe global::_WXSTRW ** WideStringAddressOf(global::an * c)
{
global::Module.dii(c);
global::an * e = c;


return (global::_WXSTRW **)e;
}

/// <summary>
/// A null handle has length 0; otherwise dig supplies the length.
/// </summary>
public static unsafe global::System.Int32 WideStringLength(global::an * c)
{
global::System.Int32 e;
if (null != (*((global::_WXSTRW **)c)))
{
e = global::Module.dig((*((global::_WXSTRW **)c)));
}
else
{
e = 0;
}
return e;
}

[return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)]
public static unsafe global::System.Boolean WideStringIsEmpty(global::an * c)
{
// A null handle also counts as empty, since its length is 0.
global::System.Byte e = (global::System.Byte)(((((global::Module.WideStringLength(c))) == (0))
?1:0));


return e != 0;
}

/// <summary>
/// Returns the stored handle with no ownership change.
/// </summary>
public static unsafe global::_WXSTRW * WideStringHandle(global::an * c)
{
global::_WXSTRW * e = *((global::_WXSTRW **)c);
return e;
}

public static unsafe global::System.UInt16 * WideStringChars(global::an * c)
{
global::System.UInt16 * e = (*((global::System.UInt16 **)c));


return e;
}

/// <summary>
/// Clamps nPos to 0..Length and nCount to Length - nPos; a negative nCount means the rest of the
/// string. With length 10, nPos 4 and nCount 3, units 4 to 6 are copied through dch. nPos 12 clamps
/// to 10 and nCount to 0. When the clamped range is the whole string, e is built from c with
/// WideStringInit instead of copying.
/// </summary>
public static unsafe global::an * WideStringMid(global::an * c, global::an * e, global::System.Int32 nPos, global::System.Int32 nCount)
{
global::System.Int32 n;
if ((nPos) <= (0))
{
n = 0;
}
else
{
n = nPos;
}
nPos = n;
global::System.Int32 p;
if ((nPos) < (global::Module.WideStringLength(c)))
{
p = nPos;
}
else
{
p = global::Module.WideStringLength(c);
}
nPos = p;
global::System.Int32 r;
if ((nCount) < (0))
{
r = global::Module.WideStringLength(c);
}
else
{
r = nCount;
}
global::System.Int32 l;
// r can be below the remaining length only for a non-negative nCount, since a negative nCount
// makes r the full length. So s here is always nCount.
if ((r) < ((global::Module.WideStringLength(c)) - (nPos)))
{
global::System.Int32 s;
if ((nCount) < (0))
{
s = global::Module.WideStringLength(c);
}
else
{
s = nCount;
}
l = s;
}
else
{
l = (global::Module.WideStringLength(c)) - (nPos);
}
nCount = l;
global::an * x;
if ((0 == (nPos))
&& (global::Module.WideStringLength(c)) == (nCount))
{
global::Module.WideStringInit(e, c);
x = e;
}
else
{
global::Module.dch(e, (*((global::System.UInt16 **)c)) + (nPos), nCount);
x = e;
}

return x;
}

/// <summary>
/// Returns 0 when dil reports a match. When dik is false for both, the first Length(s1) units are
/// compared and a tie is broken by the length difference: "ab" against "abc" compares 2 units,
/// ties, and returns 2 - 3 = -1. Otherwise, if dik holds for s1 the result is -1, else if it holds
/// for s2 the result is 1.
/// </summary>
public static unsafe global::System.Int32 WideStringCompare(global::an * s1, global::an * s2)
{
global::System.Int32 e;
if (global::Module.dil(s1, s2))
{
e = 0;
}
else if ((!global::Module.dik(s1))
&& (!global::Module.dik(s2)))
{
global::System.Int32 c = global::Module.CompareWide(global::Module.WideStringChars(s1), global::Module.WideStringChars(s2), global::Module.WideStringLength(s1));
if ((c) != (0))
{
e = c;
}
else
{
e = (global::Module.WideStringLength(s1)) - (global::Module.WideStringLength(s2));
}
}
else if (global::Module.dik(s1))
{
e = -1;
}
else if (global::Module.dik(s2))
{
e = 1;
}
else
{
e = 0;
}
return e;
}

public static unsafe void HolderDestroyD(global::ds * c)
{
global::Module.dip(c);
return;
}

/// <summary>
/// dit sets up the base part of the pointer wrapper; the other ...PtrInit methods below do the same
/// with their own calls.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::cu * InkPlusPtrInit(global::cu * c)
{
global::Module.dit((global::du *)c);
return c;
}

public static unsafe void InkPlusPtrBaseDestroy(global::du * c)
{
global::Module.diu(c);
return;
}

/// <summary>
/// Releases with diu before returning the address, like every other AddressOf method here.
/// </summary>
public static unsafe global::IInkPlus ** InkPlusPtrAddressOf(global::du * c)
{
global::Module.diu(c);
global::du * e = c;


return (global::IInkPlus **)e;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::bt * RecurrenceRulePtrInit(global::bt * c)
{
global::Module.diw((global::dv *)c);
return c;
}

/// <summary>
/// Get and Deref read the same pointer field and return it unchanged.
/// </summary>
public static unsafe global::Wxi.IRecurrenceRule * RecurrenceRulePtrGet(global::bt * c)
{
global::Wxi.IRecurrenceRule * e = (global::Wxi.IRecurrenceRule *)(*((global::System.Int32 **)c));

return e;
}

public static unsafe global::Wxi.IRecurrenceRule * RecurrenceRulePtrDeref(global::bt * c)
{
global::Wxi.IRecurrenceRule * e = (global::Wxi.IRecurrenceRule *)(*((global::System.Int32 **)c));

return e;
}

public static unsafe void RecurrenceRulePtrBaseDestroy(global::dv * c)
{
global::Module.dix(c);
return;
}

public static unsafe global::Wxi.IRecurrenceRule ** RecurrenceRulePtrAddressOf(global::dv * c)
{
global::Module.dix(c);
global::dv * e = c;


return (global::Wxi.IRecurrenceRule **)e;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::bu * ValuesetPtrInit(global::bu * c)
{
global::Module.diz((global::dw *)c);
return c;
}

public static unsafe global::Odb.IValueset * ValuesetPtrGet(global::bu * c)
{
global::Odb.IValueset * e = (global::Odb.IValueset *)(*((global::System.Int32 **)c));

return e;
}

public static unsafe global::Odb.IValueset * ValuesetPtrDeref(global::bu * c)
{
global::Odb.IValueset * e = (global::Odb.IValueset *)(*((global::System.Int32 **)c));

return e;
}

public static unsafe void ValuesetPtrBaseDestroy(global::dw * c)
{
global::Module.dja(c);
return;
}

public static unsafe global::Odb.IValueset ** ValuesetPtrAddressOf(global::dw * c)
{
global::Module.dja(c);
global::dw * e = c;


return (global::Odb.IValueset **)e;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::bz * PropsetPtrInit(global::bz * c)
{
global::Module.djb((global::dy *)c);
return c;
}

public static unsafe global::Odb.IPropset * PropsetPtrGet(global::bz * c)
{
global::Odb.IPropset * e = (global::Odb.IPropset *)(*((global::System.Int32 **)c));

return e;
}

public static unsafe void PropsetPtrBaseDestroy(global::dy * c)
{
global::Module.djc(c);
return;
}

public static unsafe global::Odb.IPropset ** PropsetPtrAddressOf(global::dy * c)
{
global::Module.djc(c);
global::dy * e = c;


return (global::Odb.IPropset **)e;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::ca * MimeFolderPtrInit(global::ca * c)
{
global::Module.dje((global::dz *)c);
return c;
}

public static unsafe global::Odb.IMimeFolder * MimeFolderPtrGet(global::ca * c)
{
global::Odb.IMimeFolder * e = (global::Odb.IMimeFolder *)(*((global::System.Int32 **)c));

return e;
}

public static unsafe global::Odb.IMimeFolder * MimeFolderPtrDeref(global::ca * c)
{
global::Odb.IMimeFolder * e = (global::Odb.IMimeFolder *)(*((global::System.Int32 **)c));

return e;
}

public static unsafe void MimeFolderPtrBaseDestroy(global::dz * c)
{
global::Module.djf(c);
return;
}

/// <summary>
/// Unlike DetachBstr and WideStringDetach, this resets the field to the djg() value rather than to
/// null.
/// </summary>
public static unsafe global::Odb.IMimeFolder * MimeFolderPtrDetach(global::dz * c)
{
global::Odb.IMimeFolder * e = (global::Odb.IMimeFolder *)(*((global::System.Int32 **)c));
*((global::System.Int32 **)c) = (global::System.Int32 *)global::Module.djg();

global::Odb.IMimeFolder * f = e;


return f;
}

public static unsafe global::Odb.IMimeFolder ** MimeFolderPtrAddressOf(global::dz * c)
{
global::Module.djf(c);
global::dz * e = c;


return (global::Odb.IMimeFolder **)e;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::cc * ObjPropPtrInit(global::cc * c)
{
global::Module.dji((global::ea *)c);
return c;
}

public static unsafe global::Odb.IObjProp * ObjPropPtrGet(global::cc * c)
{
global::Odb.IObjProp * e = (global::Odb.IObjProp *)(*((global::System.Int32 **)c));

return e;
}

public static unsafe global::Odb.IObjProp * ObjPropPtrDeref(global::cc * c)
{
global::Odb.IObjProp * e = (global::Odb.IObjProp *)(*((global::System.Int32 **)c));

return e;
}

public static unsafe void ObjPropPtrBaseDestroy(global::ea * c)
{
global::Module.djj(c);
return;
}

public static unsafe global::Odb.IObjProp ** ObjPropPtrAddressOf(global::ea * c)
{
global::Module.djj(c);
global::ea * e = c;


return (global::Odb.IObjProp **)e;
}

/// <summary>
/// djk sets up the list and djl in EntryListDestroy tears it down.
/// </summary>
[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::cf * EntryListInit(global::cf * c)
{
global::Module.djk(c);
return c;
}

public static unsafe void EntryListDestroy(global::cf * c)
{
global::Module.djl(c);
return;
}

/// <summary>
/// Appends through djm at the position djn gives and returns djm's result.
/// </summary>
public static unsafe global::cj * EntryListAdd(global::cf * c, global::cj * rValue)
{
global::cj * e = global::Module.djm(c, global::Module.djn(c), rValue);


return e;
}

/// <summary>
/// The element count is the Int32 at byte offset 8.
/// </summary>
public static unsafe global::System.Int32 EntryListCount(global::cf * c)
{
global::System.Int32 e = *((global::System.Int32*)((global::System.IntPtr)c + 8));

return e;
}

/// <summary>
/// Elements are 8 bytes each, in the buffer whose pointer is at offset 0. nIndex is not
/// range-checked, so the caller must keep 0 &lt;= nIndex &lt; EntryListCount.
/// </summary>
public static unsafe global::cj * EntryListItem(global::cf * c, global::System.Int32 nIndex)
{
global::cj * e = (global::cj *)((*((global::System.Byte **)c)) + (nIndex) * 8);


return e;
}

/// <summary>
/// An entry begins with its wide string, which is the only part destroyed here; the flag at byte 4
/// has no clean-up step.
/// </summary>
public static unsafe void EntryDestroy(global::cj * c)
{
global::Module.WideStringDestroy((global::an *)c);
return;
}

/// <summary>
/// The name is the entry's first field, so the entry pointer itself is returned.
/// </summary>
public static unsafe global::an * EntryName(global::cj * c)
{
global::an * e = (global::an *)c;


return e;
}

/// <summary>
/// The flag is the byte at offset 4 of the 8-byte entry.
/// </summary>
public static unsafe global::System.Boolean * EntryFlag(global::cj * c)
{
global::System.Boolean * e = (global::System.Boolean *)((global::System.IntPtr)c + 4);


return e;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::ci * StreamPtrInit(global::ci * c)
{
global::Module.djp((global::ec *)c);
return c;
}

/// <summary>
/// Unlike the other Get methods, this one reads through an IWxStream** cast directly; the result is
/// the same stored pointer.
/// </summary>
public static unsafe global::Stm.IWxStream * StreamPtrGet(global::ci * c)
{
global::Stm.IWxStream * e = (*((global::Stm.IWxStream **)c));

return e;
}

public static unsafe void StreamPtrBaseDestroy(global::ec * c)
{
global::Module.djq(c);
return;
}

public static unsafe global::Stm.IWxStream ** StreamPtrAddressOf(global::ec * c)
{
global::Module.djq(c);
global::ec * e = c;


return (global::Stm.IWxStream **)e;
}

[global::System.Runtime.CompilerServices.SpecialName]
public static unsafe global::cl * InkNotePtrInit(global::cl * c)
{
global::Module.dju((global::ed *)c);
return c;
}

public static unsafe global::IInkNote2 * InkNotePtrGet(global::cl * c)
{
global::IInkNote2 * e = (global::IInkNote2 *)(*((global::System.Int32 **)c));

return e;
}

public static unsafe void InkNotePtrBaseDestroy(global::ed * c)
{
global::Module.djv(c);
return;
}

/// <summary>
/// Releases with djv, then returns the address, like the other AddressOf methods.
/// </summary>
public static unsafe global::IInkNote2 ** InkNotePtrAddressOf(global::ed * c)
{
global::Module.djv(c);
global::ed * e = c;


return (global::IInkNote2 **)e;
}

}
