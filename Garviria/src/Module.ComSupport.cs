/*
 * Manipulates COM and heap memory through fixed offsets: an allocator that puts an 8-byte header
 * before each block, a counted string buffer on top of it, BSTR, SAFEARRAY and VARIANT helpers, a
 * timed lock, weekday arithmetic and stream field accessors. itb and itc allocate a string through
 * ive. itd and ite change the count in the allocator header's first word, and ite frees the block
 * through ivf when that count reaches zero. Header fields are found at negative offsets from the
 * caller's pointer, so pointers passed here must come from the matching allocator.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Security;
using Garviria.Palm;
using System.Windows.Forms;
using System.Diagnostics;
using System.Reflection;
using System.Drawing.Text;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.CodeDom.Compiler;
internal unsafe partial class Module
{
/// <summary>
/// Allocates a string buffer, plus 8 bytes that hold its capacity and a length of zero, and returns
/// the start of those 8 bytes. The capacity is the smallest power of two that is at least 16 and
/// greater than cbLength + 2.
/// </summary>
public static unsafe WxSysString.CSysString* itb(int cbLength)
{
// Example: cbLength 14 gives 16 >> 4 = 1, one shift empties it, so dwLog2 is 1 and the capacity is
// 1 << 5 = 32; cbLength 10 gives 0, the loop is skipped and the capacity is 16.
uint cbAlloc = ((uint)cbLength + 2) >> 4;
int dwLog2 = 0;
if (cbAlloc != 0) {
do {
cbAlloc >>= 1;
++dwLog2;
} while (cbAlloc != 0);
}
cbAlloc = (1u << (dwLog2 + 4));
WxSysString.CSysString* pszz = (WxSysString.CSysString*)(ive(cbAlloc + 8u, null));
WxSysString.CSysString* pss = pszz;
bool FUNCTION_BLOCK_RETVAL = false;
// The finally block frees the allocation only if writing the header throws before the flag is set;
// on the normal path the buffer goes back to the caller.
try {
if (pss != null) {
*(int*)(pss) = (int)(cbAlloc);
*(int*)((byte*)pss + 4) = 0;
}
FUNCTION_BLOCK_RETVAL = true;
} finally { if (!FUNCTION_BLOCK_RETVAL)
delete((void*)pszz,(_WXMEMINFO*)pss); }
return pss;}
/// <summary>
/// Returns the first character position, 8 bytes past itb's header, so itf, itg and ith find the
/// capacity at -8 and the length at -4 from this pointer.
/// </summary>
public static unsafe void* itc(int cbLength)
{
return (void*)(((nint)(itb(cbLength)) + 8));}
/// <summary>
/// Adds one to the count in the word found by rounding pstr - 16 down to a multiple of 8, which is
/// the first header word that ive zeroes.
/// </summary>
public static unsafe uint itd(void* pstr)
{
return (WxInterlockedAdd((uint*)(((nint)pstr - 16) & -8), 1) + 1u);
}
public static unsafe uint ite(void* pstr)
{
uint cRef = (WxInterlockedAdd((uint*)(((nint)pstr - 16) & -8), -1) - 1u);
        // At zero the block is freed from pstr - 8, the address ive returned; an address with bit
        // 2 set is first moved back 4 bytes, the same step iwd, jba and jdy take.
        if (cRef == 0) {
void* pBuf = (void*)((nint)pstr - 8);
if (((nint)pBuf & 4) != 0) {
pBuf = (void*)((nint)pBuf - 4);
}
ivf(pBuf, null);
}
return (cRef);}
/// <summary>
/// Reads the capacity in bytes that itb stored, not the current length.
/// </summary>
public static unsafe int itf(void* pstr)
{
return *(int*)((byte*)pstr - 8);
}
public static unsafe int itg(void* pstr, int cbLength)
{
*(int*)((byte*)pstr - 8 + 4) = cbLength;
return cbLength;
}
/// <summary>
/// Reads the length word at pstr - 4, the same word itg writes.
/// </summary>
public static unsafe int ith(void* pstr)
{
return *((int*)pstr - 1);}
/// <summary>
/// Copies handle into a new BSTR before freeing the slot's old one, so giving a slot the text of
/// its own string still copies from live memory; a null handle leaves the slot zero.
/// </summary>
[SpecialName]
public static unsafe CWxBstr* iti(CWxBstr* b, ushort* handle)
{
uint bstrOld;
int bstrNew=0;
bstrNew = handle != null ? SysAllocString(handle) : 0;
bstrOld = (uint)(*(int*)(b));
if (bstrOld != 0) {
SysFreeString(bstrOld);
*((int*)(b)) = (int)(0);
}*((int*)(b)) = (int)(bstrNew);
return (b);}
/// <summary>
/// Orders two SAFEARRAYs with memcmp over the smaller of the two sizes from iuh, starting at each
/// data pointer at offset 12. When that prefix matches, the size difference decides: sizes 12 and
/// 20 with an equal prefix give -8, so the shorter one sorts first.
/// </summary>
public static unsafe int itj(tagSAFEARRAY* pArray1, tagSAFEARRAY* pArray2)
{
int nCompare;
uint cElements1 = iuh(pArray1);
uint cElements2 = iuh(pArray2);
nCompare = memcmp(*(int*)((byte*)pArray1 + 12), *(int*)((byte*)pArray2 + 12), (cElements1 < cElements2? cElements1 : cElements2));
if (nCompare != 0) {
return (nCompare);}
return ((int)(cElements1 - cElements2));}
/// <summary>
/// Sets the tag to VT_NULL and zeroes the 4 bytes at offset 4; the value bytes from offset 8 are
/// left as they were.
/// </summary>
public static unsafe void itl(tagVARIANT* pv)
{
*(short*)pv = 1 /* VT_NULL */;
*(int*)((byte*)pv + 4) = 0;}
/// <summary>
/// Each numeric itl overload forwards to the converter for its source type, which casts the value
/// into the field that vt names.
/// </summary>
public static unsafe void itl(tagVARIANT* pv, int lVal, ushort vt)
{
its(pv, lVal, vt);
}
public static unsafe void itl(tagVARIANT* pv, uint ulVal, ushort vt)
{
itt(pv, ulVal, vt);
}
public static unsafe void itl(tagVARIANT* pv, double dblVal, ushort vt)
{
itu(pv, dblVal, vt);
}
public static unsafe void itl(tagVARIANT* pv, long llVal, ushort vt)
{
itv(pv, llVal, vt);
}
public static unsafe void itl(tagVARIANT* pv, ulong ullVal, ushort vt)
{
itw(pv, ullVal, vt);
}
/// <summary>
/// VT_BOOL keeps true as -1 (VARIANT_TRUE) and false as 0 in the 2 bytes at offset 8.
/// </summary>
public static unsafe void itl(tagVARIANT* pv, [MarshalAs(UnmanagedType.U1)] bool bVal)
{
*(int*)((byte*)pv + 4) = 0;
*(short*)pv = 11 /* VT_BOOL */;
*(short*)((byte*)pv + 8) = (bVal? (short)(-1) : (short)0);
}
public static unsafe void itl(tagVARIANT* pv, ushort* bstrVal, ushort vt)
{
*(int*)((byte*)pv + 4) = 0;
// A vt of 18 stores the pointer as a by-reference unsigned short (0x4000 | 18); any other vt
// stores it as VT_BSTR. The pointer itself is kept, not the text.
if (vt == 18) {
*(short*)pv = 0x4012;
*(int*)((byte*)pv + 8) = (int)(bstrVal);
} else {
*(short*)pv = 8 /* VT_BSTR */;
*(int*)((byte*)pv + 8) = (int)(bstrVal);
}}
public static unsafe dq* eck(dq* b, _WXSTRW* str)
{
uint bstrOld;
// The new one takes its own reference before the old value is released and the new pointer is
// stored, so assigning a slot its own string keeps the count above zero.
bstrOld = (uint)(*(int*)(b));
// A null str takes no reference, so the slot ends up zero once the old string is released.
if (str != null) {
itd((void*)str);}
if (bstrOld != 0) {
ite((void*)bstrOld);
*((int*)(b)) = (int)(0);
}*((int*)(b)) = (int)(str);
return (b);}
/// <summary>
/// Converts a signed 32-bit value into the VARIANT type that vt names: the tag goes to offset 0 and
/// the value to offset 8 at that type's width. A vt outside the listed cases leaves the tag and
/// value untouched, and only the bytes at offset 4 are zeroed.
/// </summary>
public static unsafe void its(tagVARIANT* pv, int zVal, ushort vt)
{
*(int*)((byte*)pv + 4) = 0;
switch ((vt)) {case   2 /* VT_I2 */:
*(short*)pv = 2;
*(short*)((byte*)pv + 8) = (short)(zVal);
break;
case   3 /* VT_I4 */:
*(short*)pv = 3;
*(int*)((byte*)pv + 8) = zVal;
break;
// Values above 2^24 lose precision in a float: 16777217 is stored as 16777216.
case   4 /* VT_R4 */:
*(short*)pv = 4;
*(float*)((byte*)pv + 8) = zVal;
break;
case   5 /* VT_R8 */:
*(short*)pv = 5;
*(double*)((byte*)pv + 8) = zVal;
break;
case   7 /* VT_DATE */:
*(short*)pv = 7;
*(double*)((byte*)pv + 8) = zVal;
break;
case  10 /* VT_ERROR */:
*(short*)pv = 10;
*(int*)((byte*)pv + 8) = zVal;
break;
// Any nonzero value becomes -1 (VARIANT_TRUE), so 2 and -5 both read as true.
case  11 /* VT_BOOL */:
*(short*)pv = 11;
*(short*)((byte*)pv + 8) = (zVal != 0? (short)(-1) : (short)0);
break;
// Narrow targets keep only the low bits: 300 stored as VT_I1 becomes 44.
case  16 /* VT_I1 */:
*(short*)pv = 16;
*(sbyte*)((byte*)pv + 8) = (sbyte)(zVal);
break;
case  17 /* VT_UI1 */:
*(short*)pv = 17;
*(sbyte*)((byte*)pv + 8) = (sbyte)(zVal);
break;
case  18 /* VT_UI2 */:
*(short*)pv = 18;
*(short*)((byte*)pv + 8) = (short)(zVal);
break;
case  19 /* VT_UI4 */:
*(short*)pv = 19;
*(int*)((byte*)pv + 8) = zVal;
break;
case  20 /* VT_I8 */:
*(short*)pv = 20;
*(long*)((byte*)pv + 8) = zVal;
break;
case  21 /* VT_UI8 */:
*(short*)pv = 21;
*(long*)((byte*)pv + 8) = zVal;
break;
case  22 /* VT_INT */:
*(short*)pv = 22;
*(int*)((byte*)pv + 8) = zVal;
break;
case  23 /* VT_UINT */:
*(short*)pv = 23;
*(int*)((byte*)pv + 8) = zVal;
break;
}
}
/// <summary>
/// Follows the same mapping as its for an unsigned source. Casts to signed targets reinterpret the
/// bits, so 0x80000000 as VT_I4 reads back as int.MinValue, while the 64-bit cases zero-extend.
/// </summary>
public static unsafe void itt(tagVARIANT* pv, uint zVal, ushort vt)
{
*(int*)((byte*)pv + 4) = 0;
switch ((vt)) {case   2 /* VT_I2 */:
*(short*)pv = 2;
*(short*)((byte*)pv + 8) = (short)(zVal);
break;
case   3 /* VT_I4 */:
*(short*)pv = 3;
*(int*)((byte*)pv + 8) = (int)(zVal);
break;
// The uint is widened to double and then narrowed to float, rounding to float precision.
case   4 /* VT_R4 */:
*(short*)pv = 4;
*(float*)((byte*)pv + 8) = (float)(double)zVal;
break;
case   5 /* VT_R8 */:
*(short*)pv = 5;
*(double*)((byte*)pv + 8) = zVal;
break;
case   7 /* VT_DATE */:
*(short*)pv = 7;
*(double*)((byte*)pv + 8) = zVal;
break;
case  10 /* VT_ERROR */:
*(short*)pv = 10;
*(int*)((byte*)pv + 8) = (int)(zVal);
break;
case  11 /* VT_BOOL */:
*(short*)pv = 11;
*(short*)((byte*)pv + 8) = (zVal != 0u? (short)(-1) : (short)0);
break;
case  16 /* VT_I1 */:
*(short*)pv = 16;
*(sbyte*)((byte*)pv + 8) = (sbyte)(zVal);
break;
case  17 /* VT_UI1 */:
*(short*)pv = 17;
*(sbyte*)((byte*)pv + 8) = (sbyte)(zVal);
break;
case  18 /* VT_UI2 */:
*(short*)pv = 18;
*(short*)((byte*)pv + 8) = (short)(zVal);
break;
case  19 /* VT_UI4 */:
*(short*)pv = 19;
*(int*)((byte*)pv + 8) = (int)(zVal);
break;
case  20 /* VT_I8 */:
*(short*)pv = 20;
*(ulong*)((byte*)pv + 8) = zVal;
break;
case  21 /* VT_UI8 */:
*(short*)pv = 21;
*(ulong*)((byte*)pv + 8) = zVal;
break;
case  22 /* VT_INT */:
*(short*)pv = 22;
*(int*)((byte*)pv + 8) = (int)(zVal);
break;
case  23 /* VT_UINT */:
*(short*)pv = 23;
*(int*)((byte*)pv + 8) = (int)(zVal);
break;
}
}
/// <summary>
/// Follows the same mapping for a double source. Integer targets truncate toward zero, so 2.9 as
/// VT_I4 is 2 and -2.9 is -2. Results outside the target's range are unspecified under C#'s
/// unchecked conversion.
/// </summary>
public static unsafe void itu(tagVARIANT* pv, double zVal, ushort vt)
{
*(int*)((byte*)pv + 4) = 0;
switch ((vt)) {case   2 /* VT_I2 */:
*(short*)pv = 2;
*(short*)((byte*)pv + 8) =    (short)(int)zVal;
break;
case   3 /* VT_I4 */:
*(short*)pv = 3;
*(int*)((byte*)pv + 8) =    (int)zVal;
break;
case   4 /* VT_R4 */:
*(short*)pv = 4;
*(float*)((byte*)pv + 8) = (float)zVal;
break;
case   5 /* VT_R8 */:
*(short*)pv = 5;
*(double*)((byte*)pv + 8) = zVal;
break;
case   7 /* VT_DATE */:
*(short*)pv = 7;
*(double*)((byte*)pv + 8) = zVal;
break;
case  10 /* VT_ERROR */:
*(short*)pv = 10;
*(int*)((byte*)pv + 8) =    (int)zVal;
break;
case  11 /* VT_BOOL */:
*(short*)pv = 11;
*(short*)((byte*)pv + 8) = (zVal != 0d? (short)(-1) : (short)0);
break;
case  16 /* VT_I1 */:
*(short*)pv = 16;
*(sbyte*)((byte*)pv + 8) =    (sbyte)(int)zVal;
break;
// VT_UI1 goes through uint and keeps the low byte: 300.7 truncates to 300, and 300 & 255 = 44.
case  17 /* VT_UI1 */:
*(short*)pv = 17;
*(sbyte*)((byte*)pv + 8) =    (sbyte)((int)(uint)zVal & 255);
break;
case  18 /* VT_UI2 */:
*(short*)pv = 18;
*(short*)((byte*)pv + 8) = (short)((int)(uint)zVal & 65535);
break;
case  19 /* VT_UI4 */:
*(short*)pv = 19;
*(uint*)((byte*)pv + 8) =    (uint)(zVal);
break;
case  20 /* VT_I8 */:
*(short*)pv = 20;
*(long*)((byte*)pv + 8) = (long)zVal;
break;
case  21 /* VT_UI8 */:
*(short*)pv = 21;
*(long*)((byte*)pv + 8) =    (long)zVal;
break;
case  22 /* VT_INT */:
*(short*)pv = 22;
*(int*)((byte*)pv + 8) =    (int)zVal;
break;
case  23 /* VT_UINT */:
*(short*)pv = 23;
*(uint*)((byte*)pv + 8) = (uint)zVal;
break;
}
}
/// <summary>
/// Follows the same mapping for a 64-bit source. 32-bit and narrower targets keep the low bits, so
/// 0x100000005 as VT_I4 is 5. VT_R4 and VT_R8 round values wider than their mantissa.
/// </summary>
public static unsafe void itv(tagVARIANT* pv, long zVal, ushort vt)
{
*(int*)((byte*)pv + 4) = 0;
switch ((vt)) {case   2 /* VT_I2 */:
*(short*)pv = 2;
*(short*)((byte*)pv + 8) =    (short)(int)zVal;
break;
case   3 /* VT_I4 */:
*(short*)pv = 3;
*(int*)((byte*)pv + 8) =    (int)zVal;
break;
case   4 /* VT_R4 */:
*(short*)pv = 4;
*(float*)((byte*)pv + 8) =    zVal;
break;
case   5 /* VT_R8 */:
*(short*)pv = 5;
*(double*)((byte*)pv + 8) = zVal;
break;
case   7 /* VT_DATE */:
*(short*)pv = 7;
*(double*)((byte*)pv + 8) = zVal;
break;
case  10 /* VT_ERROR */:
*(short*)pv = 10;
*(int*)((byte*)pv + 8) =    (int)zVal;
break;
case  11 /* VT_BOOL */:
*(short*)pv = 11;
*(short*)((byte*)pv + 8) = (zVal != 0L? (short)(-1) : (short)0);
break;
case  16 /* VT_I1 */:
*(short*)pv = 16;
*(sbyte*)((byte*)pv + 8) =    (sbyte)(int)zVal;
break;
case  17 /* VT_UI1 */:
*(short*)pv = 17;
*(sbyte*)((byte*)pv + 8) =    (sbyte)(int)zVal;
break;
case  18 /* VT_UI2 */:
*(short*)pv = 18;
*(short*)((byte*)pv + 8) = (short)((int)zVal);
break;
case  19 /* VT_UI4 */:
*(short*)pv = 19;
*(int*)((byte*)pv + 8) =    (int)(zVal);
break;
case  20 /* VT_I8 */:
*(short*)pv = 20;
*(long*)((byte*)pv + 8) = zVal;
break;
case  21 /* VT_UI8 */:
*(short*)pv = 21;
*(long*)((byte*)pv + 8) = zVal;
break;
case  22 /* VT_INT */:
*(short*)pv = 22;
*(int*)((byte*)pv + 8) =    (int)zVal;
break;
case  23 /* VT_UINT */:
*(short*)pv = 23;
*(int*)((byte*)pv + 8) = (int)zVal;
break;
}
}
/// <summary>
/// Two GUIDs are equal when all 16 bytes match.
/// </summary>
[return: MarshalAs(UnmanagedType.U1)]
public static unsafe bool itx(dc* pThis, _GUID* guid1, _GUID* guid2)
{
return (memcmp((void*)(guid1), (void*)(guid2), 16u) == 0);
}
public static unsafe uint iuc(CWxExternalConnection* pThis)
{
return (WxInterlockedAdd((uint*)((byte*)pThis + 4), 1) + 1u);
}
public static unsafe uint iud(CWxExternalConnection* pThis)
{
uint cRef = (WxInterlockedAdd((uint*)((byte*)pThis + 4), -1) - 1u);
// At zero, itz runs before delete returns the memory, so the teardown still sees a valid object.
if (cRef == 0) {
        itz(pThis);
delete((void*)(pThis),null);
}
return (cRef);}
/// <summary>
/// Connections are counted in COM's server-process count, not in this object; each added connection
/// raises it through CoAddRefServerProcess.
/// </summary>
public static unsafe uint iue(CWxExternalConnection* pThis, uint extconn, uint reserved)
{
return CoAddRefServerProcess();}
/// <summary>
/// Releases one server-process reference. Only when that count reaches zero and fLastReleaseCloses
/// is nonzero does WxOnZeroAppReferences post its message.
/// </summary>
public static unsafe uint iuf(CWxExternalConnection* pThis, uint extconn, uint reserved, int fLastReleaseCloses)
{
uint cRef = CoReleaseServerProcess();
if (cRef == 0 && fLastReleaseCloses != 0) {
        WxOnZeroAppReferences();
}
return (cRef);}
/// <summary>
/// Multiplies the element size at offset 4 (cbElements) by the count in each bound, read 8 bytes
/// apart from offset 16, to give the data size in bytes. For example, two dimensions of 3 and 4
/// with 8-byte elements give 96. With no dimensions the element size alone comes back, and products
/// wrap modulo 2^32.
/// </summary>
public static unsafe uint iuh(tagSAFEARRAY* psa)
{
uint cElements = (uint)(*(int*)((byte*)psa + 4));
byte* pBound = (byte*)psa + 16;
ushort cBounds = *(ushort*)psa;
while((cBounds > 0))        {cElements *= *(uint*)pBound;
pBound += 8;
--cBounds;
}
return (cElements);}
/// <summary>
/// Frees the BSTR and zeroes the slot, so a second call finds zero and does nothing; iul does the
/// same.
/// </summary>
public static unsafe void iuk(CWxErrBstr* b)
{
uint bstrOld = (uint)(*(int*)(b));
if (bstrOld != 0) {
SysFreeString(bstrOld);
*((int*)(b)) = (int)(0);
}}
public static unsafe void iul(CWxErrBstr* b)
{
uint bstrOld = (uint)(*(int*)(b));
if (bstrOld != 0) {
SysFreeString(bstrOld);
*((int*)(b)) = (int)(0);
}
}
/// <summary>
/// Shrinks the BSTR to the length of its text up to the first null character, so a 255-character
/// buffer holding "abc" is reallocated to 3 characters. A null slot, or one already that short, is
/// left alone; false comes only from a failed reallocation.
/// </summary>
[return: MarshalAs(UnmanagedType.U1)]
public static unsafe bool iun(CWxErrBstr* b)
{
uint cchBuf;
uint cchLen;
uint bstr = (uint)(*(int*)(b));
if (bstr == 0) {/* Fine as is*/   return (true); }
cchBuf = SysStringLen(bstr) + 1;
cchLen = wcslen(*(int*)(b));
if (cchLen < cchBuf - 1 && SysReAllocStringLen((ushort**)(b), *(int*)(b), cchLen) == 0)
{
return (false);
}
return (true);}
/// <summary>
/// Grows the BSTR to a multiple of 256 characters, terminator included. cchMin 300 asks for 512,
/// and cchMin 0 asks for the next multiple above *cchBuf, so 256 becomes 512. A buffer that is
/// already large enough is left as it is.
/// </summary>
[return: MarshalAs(UnmanagedType.U1)]
public static unsafe bool iuo(CWxErrBstr* b, uint* cchBuf, uint cchMin)
{
ushort* bstrNew;
uint cchNewBuf;
cchNewBuf = (uint)(cchMin != 0 ? ((cchMin - 1) / 0x100 + 1) * 0x100 : ((*(uint*)(cchBuf) / 0x100) + 1) * 0x100);
if (cchNewBuf <= *cchBuf)
{ return (true); }
// The new string holds cchNewBuf - 1 characters plus the terminator SysAllocStringLen adds; its
// contents are undefined until the copy or the zero below.
bstrNew = (ushort*)(SysAllocStringLen(0, cchNewBuf - 1));
// On allocation failure the old string and *cchBuf stay as they were.
if (bstrNew == null)
{ return (false); }
uint bstrOld = (uint)(*(int*)(b));
if (bstrOld != 0)
{
wcscpy(bstrNew , (ushort*)(bstrOld));
SysFreeString((uint)(*(int*)(b)));
}
else {
*((short*)(bstrNew)) = (short)(0);
}*((int*)(b)) = (int)(bstrNew);
*(int*)(cchBuf) =    (int)(cchNewBuf);
return (true);}
public static unsafe void iux(CWxErrorInfo* err, uint nPopStackFunctions)
{
}
/// <summary>
/// System.Diagnostics.Trace is named in full because Garviria.Palm, imported above, has its own
/// Trace class; the text is read up to its first null character.
/// </summary>
public static unsafe void WxOutputDebugString(ushort* wzMsg)
{
System.Diagnostics.Trace.Write(new string((char*)wzMsg));
}
/// <summary>
/// Clears the held pointer, so a later ivc returns null until something is stored.
/// </summary>
[SpecialName]
public static unsafe aiv* ivb(aiv* pErrInfo)
{
*(int*)(pErrInfo) = 0;
return (pErrInfo);}
public static unsafe IErrorInfo* ivc(aiv* pErrInfo)
{
return ((IErrorInfo*)(* (int*)(pErrInfo)));}
/// <summary>
/// Takes size + 8 bytes from the heap whose handle sits at offset 32 of the process globals and
/// returns the address past an 8-byte header. The header's first word starts at zero and is the
/// count that itd, ite and ivx change. The second word gets a fixed value whose low 12 bits delete
/// uses. ive is the same allocator.
/// </summary>
public static unsafe void* @new(uint size, _WXMEMINFO* memInfo)
{
_WXMEMINFO* pmi = (_WXMEMINFO*)(HeapAlloc(*(int*)((byte*)g_pWxLibProcessGlobals + 32), 0u, size + 8u));
// The raw allocation result is tested before the header is written.
if (pmi == null) {
ThrowOutOfMemory(size, 0, 0u);
}
*((int*)(pmi)) = (int)(0);
*(int*)((byte*)pmi + 4) = -1520828416;
void* pv = (void*)((byte*)pmi + 8);
return (pv);}
/// <summary>
/// Finds the header by rounding p - 8 down to a multiple of 8, then moves back by the low 12 bits
/// of the header's second word before freeing on the same heap.
/// </summary>
public static unsafe void delete(void* p, _WXMEMINFO* memInfo)
{
_WXMEMINFO* pmi = (_WXMEMINFO*)(((nint)p - 8) & -8);
HeapFree(*(int*)((byte*)g_pWxLibProcessGlobals + 32), 0u, (void*)((nint)(pmi) - (*(int*)((byte*)pmi + 4) & 4095)));}
public static unsafe void* ive(uint size, _WXMEMINFO* memInfo)
{
_WXMEMINFO* pmi = (_WXMEMINFO*)(HeapAlloc(*(int*)((byte*)g_pWxLibProcessGlobals + 32), 0u, size + 8u));
if (pmi == null) {
ThrowOutOfMemory(size, 0, 0u);
}
*((int*)(pmi)) = (int)(0);
*(int*)((byte*)pmi + 4) = -1520828416;
void* pv = (void*)((byte*)pmi + 8);
return (pv);}
/// <summary>
/// Performs the same release as delete, for blocks from ive.
/// </summary>
public static unsafe void ivf(void* p, _WXMEMINFO* memInfo)
{
_WXMEMINFO* pmi = (_WXMEMINFO*)(((nint)p - 8) & -8);
HeapFree(*(int*)((byte*)g_pWxLibProcessGlobals + 32), 0u, (void*)((nint)(pmi) - (*(int*)((byte*)pmi + 4) & 4095)));}
/// <summary>
/// Waits for the critical section embedded at offset 8. 0xffffffff blocks without limit; otherwise
/// it retries every 10 ms until ulTimeout milliseconds have passed since the start tick kept in
/// ulEndWait, and zero makes a single attempt. The unsigned difference survives GetTickCount
/// wrapping: a start of 0xFFFFFFF0 and a now of 0x10 give 32.
/// </summary>
[return: MarshalAs(UnmanagedType.U1)]
public static unsafe bool ivg(CWxCriticalSection* pThis, uint ulTimeout)
{
if (ulTimeout == 0xffffffff)
{EnterCriticalSection((_RTL_CRITICAL_SECTION*)((byte*)pThis + 8)); return (true);}
uint ulEndWait = GetTickCount();
_RTL_CRITICAL_SECTION* pcs = (_RTL_CRITICAL_SECTION*)((byte*)pThis + 8);
while (TryEnterCriticalSection(pcs) == 0) {
if (GetTickCount() - ulEndWait >= ulTimeout) {
return (false);
}
Sleep(10u);
}
return (true);}
/// <summary>
/// Leaves the section that ivg entered; one call must follow each successful ivg.
/// </summary>
public static unsafe void ivh(CWxCriticalSection* pThis)
{
LeaveCriticalSection((_RTL_CRITICAL_SECTION*)((byte*)pThis + 8));}
public static unsafe void ivi(CWxRegistryKey* pThis)
{
ivn((ajk*)(pThis));
}
/// <summary>
/// Nulls the handle after FreeLibrary, so a second call does nothing.
/// </summary>
public static unsafe void ivl(_LoadLanguageDLL* pThis)
{
if (g_hLanguageDLL != null)
{
FreeLibrary(g_hLanguageDLL);
g_hLanguageDLL = null;
}}
public static unsafe void ivm(ajk* pThis)
{
ivn((ajk*)(pThis));}
/// <summary>
/// Reads up to nMaxLen decimal digits, leaves *ppStr at the first character not consumed and
/// reports the digit count. "123456" with nMaxLen 4 returns 1234, with the pointer on "5". With no
/// leading digit it returns 0, a count of 0 and an unmoved pointer; more than nine digits can
/// overflow int.
/// </summary>
public static unsafe int ivo(ushort** ppStr, uint nMaxLen, uint* pnLen)
{
ushort* p=*(ushort**) ppStr;
uint n=0;
int nRet=0;
while ((p[0]>='0') && (p[0]<='9' ) && n < nMaxLen) {
nRet=p[0] - '0' + nRet*10; ++p; ++n;
}
*(int*)(ppStr) = (int)(p);
if (pnLen != null) {*(uint*)(pnLen) = n;}
return (nRet);}
/// <summary>
/// Returns 1 when bap is nonzero; when it is zero, WxLibrary.Terminate runs before 0 is returned.
/// </summary>
public static int _WxDllCanUnloadNow()
{
int bCanUnload = bap != 0? 1 : 0;
if (bCanUnload == 0)
{
WxLibrary.Terminate();
}
return (bCanUnload);}
public static unsafe IClassFactory* ivt(ahq* p)
{
return ((IClassFactory*)(*(int*)(p)));}
/// <summary>
/// Posts the message id kept at offset 44 of the process globals to the thread id at offset 40,
/// with both parameters zero; the post does not wait for the thread.
/// </summary>
public static unsafe void WxOnZeroAppReferences()
{
uint threadId = (uint)(*(int*)((byte*)g_pWxLibProcessGlobals + 40));
uint message = (uint)(*(int*)((byte*)g_pWxLibProcessGlobals + 44));
PostThreadMessageW(threadId, message, 0u, 0);}
/// <summary>
/// Destroys the SAFEARRAY and zeroes the slot, so repeated calls free it only once.
/// </summary>
public static unsafe void ivw(CWxSafeArray* b)
{
uint psaOld = (uint)(*(int*)(b));
if (psaOld != 0) {
SafeArrayDestroy(psaOld);
*((int*)(b)) = (int)(0);
}}
[SpecialName]
public static unsafe CWxRegistryKey* ivx(CWxRegistryKey* pThis, HKEY__* hKey)
{
ajh* pImpl;
ajh* pImpl_1;
pImpl_1 = (ajh*)(@new(4u, null));
bool FUNCTION_BLOCK_RETVAL = false;
try {if (pImpl_1 != null) { *(int*)(pImpl_1) = (int)(hKey);
pImpl = pImpl_1; }
else { pImpl = null; }
FUNCTION_BLOCK_RETVAL = true;
} finally { if (!FUNCTION_BLOCK_RETVAL)
delete((void*)pImpl_1,null); }
*(int*)(pThis) = (int)(pImpl);
if (pImpl != null) {WxInterlockedAdd((uint*)(((nint)pImpl - 8) & -8), 1);}
return (pThis);}
public static void _WxDeadlockPreventTerminateProcess()
{
}
/// <summary>
/// Swaps the registrar slot at offset 64 to null and tears down only the value it took, so a later
/// call finds null and does nothing; iwa runs before delete frees the memory.
/// </summary>
public static unsafe void _WxGlobalObjectRegistrarTerminateProcess()
{
CGlobalObjectRegistrar* pGOR = (CGlobalObjectRegistrar*)(WxInterlockedExchange((void**)((byte*)g_pWxLibProcessGlobals + 64), null));
if (pGOR != null) {
iwa(pGOR);
delete((void*)pGOR,null);
}}
/// <summary>
/// Frees the buffer, stepping back 4 bytes when bit 2 of its address is set as ite does, then
/// zeroes the slot.
/// </summary>
public static unsafe void iwd(aky* pThis)
{
int pBuf;
uint p = (uint)(*(int*)(pThis));
if (p != 0)
{
pBuf = (int)p;
if ((pBuf & 4) != 0) pBuf = (pBuf - 4);
ivf((void*)(pBuf),null);
*(int*)(pThis) = (int)(0);
}}
/// <summary>
/// Finds the day of the month for the nWeek-th unWeekday, counting from the first day for positive
/// nWeek and from the last day otherwise; 0xffffffff means there is no such day. Weekday numbers
/// follow iwi, taken modulo 7.
/// </summary>
public static uint iwj(int nYear, uint unOneBasedMonth, uint unWeekday, int nWeek)
{
uint nDayInMonth = iwh(nYear, unOneBasedMonth);
if (nWeek > 0) {
uint nDay;
 {
uint nDayOfWeekOfMonthFirst = iwi(nYear, unOneBasedMonth, 1u);
// Example: the 1st falls on weekday 3 and weekday 1 is wanted with nWeek 2. The offset is (1 - 3 +
// 7) % 7 = 5, giving day 7 + 5 + 1 = 13.
nDay = (uint)(((nWeek- 1) * 7 + ((unWeekday - (nDayOfWeekOfMonthFirst % 7) + 7) % 7)) + 1);
}
if (nDay > nDayInMonth) {return (0xffffffff);
}return (nDay);}
else {
uint nDayOfWeekOfMonthLast = iwi(nYear, unOneBasedMonth, nDayInMonth);
// Example: a 31-day month ends on weekday 2, weekday 5 is wanted and nWeek is -1. (2 + 7 - 5) % 7
// = 4, giving day 27. nWeek 0 also lands here, and its -7 wraps the unsigned sum past the month
// length, so it returns 0xffffffff.
uint nDay = (((nDayOfWeekOfMonthLast % 7) + 7 - unWeekday) % 7 + (uint)((-nWeek- 1) * 7));
if (nDay >= nDayInMonth) {return (0xffffffff);
}return (nDayInMonth - nDay);}}
/// <summary>
/// Zeroes the first word at pStrm and returns it, so iwm and iwn then read a null IStream pointer.
/// </summary>
[SpecialName]
public static unsafe fe* iwl(fe* pStrm)
{
*(int*)(pStrm) = (int)(0);
return (pStrm);}
public static unsafe IStream* iwm(fe* pStrm)
{
return ((IStream*)(* (int*)(pStrm)));}
public static unsafe IStream* iwn(fe* pThis)
{
return ((IStream*)(* (int*)(pThis)));}
public static unsafe WXINTERFACEMAPENTRY* iww(Stm.CFileOnMemory* pThis)
{
return (iwv());}
/// <summary>
/// Zeroes the field at offset 20 and always reports S_OK.
/// </summary>
public static unsafe int ixb(Stm.CFileOnMemory* pThis)
{
*(int*)((byte*)pThis + 20) = 0;
return (0 /* S_OK */);}
/// <summary>
/// Byte-range locking and unlocking are not supported: every call returns E_NOTIMPL.
/// </summary>
public static unsafe int ixd(Stm.CFileOnMemory* pThis, ulong ullOffset, ulong ullBytes, uint ulLockType)
{
return (-2147467263 /* E_NOTIMPL */);}
public static unsafe int ixe(Stm.CFileOnMemory* pThis, ulong ullOffset, ulong ullBytes, uint ulLockType)
{
return (-2147467263 /* E_NOTIMPL */);}
public static unsafe WXINTERFACEMAPENTRY* ixu(Stm.CBufferedStream* pThis)
{
return(ixt());}
public static unsafe int iyd(Stm.CBufferedStream* pThis)
{
return (*(int*)((byte*)pThis + 20));}
/// <summary>
/// Reports the read pointer at offset 28 and the end of the readable data at offset 32.
/// </summary>
public static unsafe void iyq(Stm.CBufferedStream* pThis, void** ppvData, void** ppvEnd)
{
*(int*)(ppvData) = (int)(*(int*)((byte*)pThis + 28));*(int*)(ppvEnd) = (int)(*(int*)((byte*)pThis + 32));}
/// <summary>
/// Moves the read pointer to pvData when it lies between the current pointer and the end,
/// inclusive. Any other value, including one behind the current pointer, jumps to the end, so the
/// rest counts as consumed.
/// </summary>
public static unsafe void iyr(Stm.CBufferedStream* pThis, void* pvData)
{
if((((nuint)pvData >= (uint)(*(int*)((byte*)pThis + 28))) && ((nuint)pvData <= (uint)(*(int*)((byte*)pThis + 32)))))
{ *(int*)((byte*)pThis + 28) = (int)(pvData);}
else { *(int*)((byte*)pThis + 28) = (int)(*(int*)((byte*)pThis + 32));}}
/// <summary>
/// Returns 1 only when the flag byte at offset 36 is set and the read pointer has reached the end;
/// data still in the window, or a clear flag, gives 0.
/// </summary>
public static unsafe short iyt(Stm.CBufferedStream* pThis)
{
return (short)((((*((byte*)pThis + 36)) != 0) && ((uint)(*(int*)((byte*)pThis + 28)) >= (uint)(*(int*)((byte*)pThis + 32))))? 1 : 0);
}
/// <summary>
/// Reports the writable window, from the pointer at offset 44 to the end at offset 40, or two nulls
/// when offset 44 holds null.
/// </summary>
public static unsafe void iyu(Stm.CBufferedStream* pThis, void** ppvData, void** ppvEnd)
{
uint pvWritten = *(uint*)((byte*)pThis + 44);
if((pvWritten != 0))        {*(int*)(ppvData) =    (int)(pvWritten);
*(int*)(ppvEnd) = (int)(*(int*)((byte*)pThis + 40));}
else {
*(int*)(ppvData) = (int)(0);
*(int*)(ppvEnd) = (int)(0);
}}
/// <summary>
/// Accepts a new written end between the current write pointer and the end, inclusive. A value past
/// the end clamps to the end, and one before the current pointer leaves it unchanged, so the
/// pointer never moves backward.
/// </summary>
public static unsafe void iyv(Stm.CBufferedStream* pThis, void* pvEndOfWritten)
{
if((((nuint)pvEndOfWritten >= (uint)(*(int*)((byte*)pThis + 44))) && ((nuint)pvEndOfWritten <= (uint)(*(int*)((byte*)pThis + 40)))))
{
*(int*)((byte*)pThis + 44) = (int)(pvEndOfWritten);}
else {
uint pE = (uint)(*(int*)((byte*)pThis + 40));
if((!((nuint)pvEndOfWritten < pE)))
{*(int*)((byte*)pThis + 44) = (int)(pE);}
}
}
public static unsafe WXINTERFACEMAPENTRY* izv(Stm.CTempFile* pThis)
{
return(izu());}
public static unsafe int jaf(Stm.CTempFile* pThis, ulong libOffset, ulong cb, uint dwLockType)
{
return (-2147467263 /* E_NOTIMPL */);}
public static unsafe int jag(Stm.CTempFile* pThis, ulong libOffset, ulong cb, uint dwLockType)
{
return (-2147467263 /* E_NOTIMPL */);}
/// <summary>
/// Hands the seek to jbd with the position kept at offset 28 and, as the IFile, the object 4 bytes
/// before pThis.
/// </summary>
public static unsafe int jak(Stm.CTempFile* pThis, long llMove, uint ulOrigin, ulong* pullNewPosition)
{
Stm.CTempFile* pFile;
if ((nint)pThis - 12 != 0) {
pFile = (Stm.CTempFile*)((byte*)pThis - 4);
} else {
pFile = null;
}
return jbd((uint*)((byte*)pThis + 28), (Stm.IFile*)pFile, llMove, ulOrigin, pullNewPosition);
}
public static unsafe int jan(Stm.CTempFile* pThis)
{
return (-2147467263 /* E_NOTIMPL */);}
public static unsafe void jar(anp* pThis)
{
jba(pThis);
}
/// <summary>
/// Passes each 4-byte element, with the count at offset 8, to esk, then frees the array with the
/// same bit-2 step as iwd and zeroes the slot. A count of zero or less skips esk but still frees.
/// </summary>
public static unsafe void jba(anp* pThis)
{
int pBuf;
if(*(int*)(pThis) != 0)        {int cElements = *(int*)((byte*)pThis + 8);
int pwzElement = (int)(*(int*)(pThis));
if((cElements > 0))        {uint remaining = (uint)cElements;
do {esk(pwzElement);
pwzElement = pwzElement + 4;
} while((--remaining > 0));}
pBuf = *(int*)(pThis);
if((pBuf & 4) != 0) pBuf = (pBuf - 4);
ivf((void*)(pBuf),null);
*(int*)(pThis) = (int)(0);}}
public static unsafe WXINTERFACEMAPENTRY* jbr(Stm.CFileOnFile* pThis)
{
return(jbq());}
public static unsafe WXINTERFACEMAPENTRY* jcd(Stm.CStreamOnFileObject* pThis)
{
return (jcc());}
/// <summary>
/// Forwards to jdl with the value at offset 4 and the 64-bit position at offset 32.
/// </summary>
public static unsafe int jcj(Stm.CStreamOnFileObject* pThis, long llMove, uint ulOrigin, ulong* pullNewPosition)
{
int pFile = *(int*)((byte*)pThis + 4);
return jdl((ulong*)((byte*)pThis + 32), pFile, llMove, ulOrigin, pullNewPosition);
}
/// <summary>
/// Frees the name with CoTaskMemFree and zeroes it, so jdu then returns null and a second call does
/// nothing.
/// </summary>
public static unsafe void jdt(Stm.CFileStat* pThis)
{
uint pwzName = (uint)(*(int*)(pThis));
if (pwzName != 0) {CoTaskMemFree(pwzName); *(int*)(pThis) = (int)(0);}
}
public static unsafe ushort* jdu(Stm.CFileStat* pThis)
{
return ((ushort*)(*(int*)(pThis)));}
public static unsafe void jdw(Stm.CZLIBInit* pThis)
{
}
/// <summary>
/// Acts as an allocation callback in zlib's shape (opaque, items, size), asking ive for items *
/// size bytes; that product wraps modulo 2^32.
/// </summary>
public static unsafe void* jdx(void* opaque, uint items, uint size)
{
return(ive(items * size, null));}
/// <summary>
/// Acts as the matching free callback: it steps back 4 bytes when bit 2 of the address is set, then
/// releases through ivf.
/// </summary>
public static unsafe void jdy(void* opaque, void* address)
{
void* p = address;
if (((nint)address & 4) != 0) p = (void*)(((nint)address - 4));
ivf(p,null);}
public static unsafe WXINTERFACEMAPENTRY* jeb(Stm.CDeflateStream* pThis)
{
return (jea());}
public static unsafe WXINTERFACEMAPENTRY* jem(Stm.CInflateStream* pThis)
{
return (jel());}
}
