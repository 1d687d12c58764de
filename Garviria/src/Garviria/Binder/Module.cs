/*
 * Static helpers for a binder layer that work on raw pointers and fixed struct offsets. Column
 * comparers compare one value and move both buffer cursors, so callers can walk keys made of
 * several columns. Readers take fixed-size, byte-reversed or order-encoded values from a buffer
 * and return the moved cursor. A length-prefixed integer format is shared by the writers and
 * readers. Other helpers hold a SAFEARRAY lock or a byte buffer in a wrapper's first field, access
 * native objects at fixed byte offsets, and check or rewrite Link arrays against a Database and
 * its root item.
 */
using System;
using System.Runtime.CompilerServices;

using Garviria.Data;

namespace Garviria.Binder
{
	//============================================================		::

	internal partial class Module
	{
		/// <summary>
		/// Compares one 16-bit string column and moves each cursor past its own terminator. The
		/// compare covers the shorter length plus one unit, so the shorter string's zero is
		/// included. A prefix therefore sorts first: "ab" against "abc" compares three units and
		/// stops at the zero.
		/// </summary>
		public static unsafe int TableCompareV (_WXSTRW** typeTag, byte** pabyBuffer1, byte** pabyBuffer2)
		{
			uint length1 = wcslen ((ushort*)*pabyBuffer1);
			uint length2 = wcslen ((ushort*)*pabyBuffer2);
			uint count = length1 < length2 ? length1 : length2;
			byte* start1 = *pabyBuffer1;
			int result = wmemcmp ((ushort*)start1, (ushort*)*pabyBuffer2, count + 1);
			*pabyBuffer1 = start1 + (length1 * 2 + 2);
			*pabyBuffer2 = *pabyBuffer2 + (length2 * 2 + 2);
			return result;
		}

		/// <summary>
		/// Compares the buffers whose pointers sit at the start of each argument, over the shorter
		/// eib length plus one byte.
		/// </summary>
		public static unsafe int TableStringCompare (dn* astr1, dn* astr2)
		{
			int length1 = eib (astr1);
			int length2 = eib (astr2);
			int count = length1 < length2 ? length1 : length2;
			return memcmp (*(void**)astr1, *(void**)astr2, (uint)(count + 1));
		}

		/// <summary>
		/// For "ab" against "abc", three bytes are compared, 0 meets 'c', and memcmp returns a
		/// negative value.
		/// </summary>
		public static unsafe int TableStringCompare (sbyte* psz1, sbyte* psz2)
		{
			uint length1 = strlen (psz1);
			uint length2 = strlen (psz2);
			uint count = length1 < length2 ? length1 : length2;
			return memcmp ((void*)psz1, (void*)psz2, count + 1);
		}

		/// <summary>
		/// count * 2 + 2 covers count 16-bit units plus one more, compared as raw bytes.
		/// </summary>
		public static unsafe int TableStringCompare (dq* str1, dq* str2)
		{
			int length1 = ebn (str1);
			int length2 = ebn (str2);
			int count = length1 < length2 ? length1 : length2;
			return memcmp (*(void**)str1, *(void**)str2, (uint)(count * 2 + 2));
		}

		/// <summary>
		/// Compares 16-bit strings as raw bytes rather than as units, as the wmemcmp overload does,
		/// and does not move the pointers.
		/// </summary>
		public static unsafe int TableStringCompare (ushort* pwz1, ushort* pwz2)
		{
			uint length1 = wcslen (pwz1);
			uint length2 = wcslen (pwz2);
			uint count = length1 < length2 ? length1 : length2;
			return memcmp ((void*)pwz1, (void*)pwz2, count * 2 + 2);
		}

		/// <summary>
		/// Returns -1, 0 or 1 from two comparisons rather than a difference, so no subtraction can
		/// overflow.
		/// </summary>
		public static unsafe int CompareValues (da* comparer, ulong* r1, ulong* r2)
		{
			if (*r1 < *r2)
				return -1;
			return *r2 < *r1 ? 1 : 0;
		}

		/// <summary>
		/// If fewer than 4 bytes remain, copies what is there, zeroes the rest of the target and
		/// returns pabyBufferEnd. With 3 bytes left, bytes 0 to 2 are copied and byte 3 becomes 0.
		/// The cursor must not be past pabyBufferEnd, because the remaining count is cast to uint.
		/// </summary>
		public static unsafe byte* ReadValue (int* pnValue, byte* pabyBuffer, byte* pabyBufferEnd)
		{
			byte* next = pabyBuffer + 4;
			if (next <= pabyBufferEnd) {
				memcpy ((void*)pnValue, (void*)pabyBuffer, 4);
				return next;
			}
			uint available = (uint)(pabyBufferEnd - pabyBuffer);
			memcpy ((void*)pnValue, (void*)pabyBuffer, available);
			memset ((void*)((byte*)pnValue + available), 0, 4 - available);
			return pabyBufferEnd;
		}

		/// <summary>
		/// 8-byte form of the same short-read rule: with 5 bytes left, 5 are copied and 3 are
		/// zeroed. Any later read then returns all zeros.
		/// </summary>
		public static unsafe byte* ReadValue (long* pnValue, byte* pabyBuffer, byte* pabyBufferEnd)
		{
			byte* next = pabyBuffer + 8;
			if (next <= pabyBufferEnd) {
				memcpy ((void*)pnValue, (void*)pabyBuffer, 8);
				return next;
			}
			uint available = (uint)(pabyBufferEnd - pabyBuffer);
			memcpy ((void*)pnValue, (void*)pabyBuffer, available);
			memset ((void*)((byte*)pnValue + available), 0, 8 - available);
			return pabyBufferEnd;
		}

		public static unsafe byte* ReadValue (ushort* pnValue, byte* pabyBuffer, byte* pabyBufferEnd)
		{
			byte* next = pabyBuffer + 2;
			if (next <= pabyBufferEnd) {
				memcpy ((void*)pnValue, (void*)pabyBuffer, 2);
				return next;
			}
			uint available = (uint)(pabyBufferEnd - pabyBuffer);
			memcpy ((void*)pnValue, (void*)pabyBuffer, available);
			memset ((void*)((byte*)pnValue + available), 0, 2 - available);
			return pabyBufferEnd;
		}

		public static unsafe byte* ReadValue (uint* pnValue, byte* pabyBuffer, byte* pabyBufferEnd)
		{
			byte* next = pabyBuffer + 4;
			if (next <= pabyBufferEnd) {
				memcpy ((void*)pnValue, (void*)pabyBuffer, 4);
				return next;
			}
			uint available = (uint)(pabyBufferEnd - pabyBuffer);
			memcpy ((void*)pnValue, (void*)pabyBuffer, available);
			memset ((void*)((byte*)pnValue + available), 0, 4 - available);
			return pabyBufferEnd;
		}

		/// <summary>
		/// Writes a signed value as a run of prefix bits followed by a big-endian payload. The run
		/// is ones for a non-negative value and zeros for a negative one, with one bit per output
		/// byte, and a single opposite stop bit ends it. Examples: 5 gives 0x85, 64 gives 0xC0
		/// 0x40, -1 gives 0x7F and -65 gives 0x3F 0xBF. One byte covers -64 to 63.
		/// </summary>
		public static unsafe byte* WriteCompressed (long nValue, byte* pabyBuffer)
		{
			if (nValue >= 0) {
				uint count = 1;
				// count is the number of output bytes. Each extra byte costs one prefix bit, so
				// count grows by one for every 7 further value bits. For 64, the -64 mask keeps 64
				// at shift 0 and nothing at shift 7, so count is 2.
				for (int shift = 0; ((nValue >> shift) & -64L) > 0; shift += 7)
					count++;
				uint remaining = count - 1;
				uint bits = count;
				// Every 8 prefix bits fill a whole byte. Each such byte lowers the prefix bits
				// still needed and the number of payload bytes left.
				for (uint i = count >> 3; i > 0; i--) {
					*pabyBuffer++ = 0xFF;
					remaining--;
					bits -= 8;
				}
				// unused is the number of value bits left in the prefix byte. 0xFF << unused << 1
				// sets the run of ones above them and leaves the stop bit clear.
				int unused = 7 - (int)bits;
				long high;
				// C# masks a long shift count to its low 6 bits, so a shift by 64 would leave the
				// value as it is. This guard supplies the sign fill instead.
				if (remaining * 8 >= 64)
					high = nValue > 0 ? 0L : -1L;
				else
					high = nValue >> ((int)remaining * 8);
				*pabyBuffer++ = (byte)((byte)(0xFF << unused << 1) | (byte)high);
				// Whole 0xFF bytes are already written, so they are removed from count. The loop
				// then writes count - 1 payload bytes, most significant first, with shift falling
				// to 0.
				count -= count >> 3;
				if (count > 1) {
					int shift = (int)count * 8 - 16;
					for (uint i = count - 1; i > 0; i--) {
						*pabyBuffer++ = (byte)(nValue >> shift);
						shift -= 8;
					}
				}
			} else {
				uint count = 1;
				// The value keeps growing count while, shifted right, it is still below -64. So
				// -64 fits in one byte and -65 needs two.
				for (int shift = 0; ((nValue >> shift) & -64L) < -64L; shift += 7)
					count++;
				uint remaining = count - 1;
				uint bits = count;
				for (uint i = count >> 3; i > 0; i--) {
					*pabyBuffer++ = 0;
					remaining--;
					bits -= 8;
				}
				int unused = 7 - (int)bits;
				long high;
				if (remaining * 8 >= 64)
					high = -1L;
				else
					high = nValue >> ((int)remaining * 8);
				// marker is the stop bit set to one. (marker + 255) cut to a byte equals marker -
				// 1, so the AND keeps only the value bits. For -65: marker is 32, the mask is 31
				// and the first byte is 0x3F.
				uint marker = 1u << unused;
				*pabyBuffer++ = (byte)(((marker + 255u) & (byte)high) | marker);
				count -= count >> 3;
				if (count > 1) {
					int shift = (int)count * 8 - 16;
					for (uint i = count - 1; i > 0; i--) {
						*pabyBuffer++ = (byte)(nValue >> shift);
						shift -= 8;
					}
				}
			}
			return pabyBuffer;
		}

		/// <summary>
		/// Unsigned 16-bit form of the same layout without a sign. count is the number of payload
		/// bytes after the first byte. 0x7F stays the single byte 0x7F, while 0x80 becomes 0x80
		/// 0x80.
		/// </summary>
		public static unsafe byte* WriteCompressed (ushort unValue, byte* pabyBuffer)
		{
			uint count = 0;
			for (int shift = 0; ((unValue >> shift) & 0xFF80) > 0; shift += 7)
				count++;
			uint remaining = count;
			uint bits = count;
			for (uint i = count >> 3; i > 0; i--) {
				*pabyBuffer++ = 0xFF;
				remaining--;
				bits -= 8;
			}
			int unused = 7 - (int)bits;
			uint shiftBits = remaining * 8;
			int high;
			if (shiftBits >= 16)
				high = unValue == 0 ? -1 : 0;
			else
				high = unValue >> (int)shiftBits;
			*pabyBuffer++ = (byte)(0xFF << unused << 1 | high);
			count -= count >> 3;
			if (count > 0) {
				int shift = (int)count * 8 - 8;
				for (uint i = count; i > 0; i--) {
					*pabyBuffer++ = (byte)(unValue >> shift);
					shift -= 8;
				}
			}
			return pabyBuffer;
		}

		/// <summary>
		/// 64-bit unsigned form. count reaches 9 for values at or above 2^63; a whole 0xFF byte
		/// then holds eight prefix bits, and the shift guard supplies zero.
		/// </summary>
		public static unsafe byte* WriteCompressed (ulong unValue, byte* pabyBuffer)
		{
			uint count = 0;
			for (int shift = 0; ((unValue >> shift) & 0xFFFFFFFFFFFFFF80UL) > 0; shift += 7)
				count++;
			uint remaining = count;
			uint bits = count;
			for (uint i = count >> 3; i > 0; i--) {
				*pabyBuffer++ = 0xFF;
				remaining--;
				bits -= 8;
			}
			int unused = 7 - (int)bits;
			ulong high;
			if (remaining * 8 >= 64)
				high = unValue > 0 ? 0UL : ulong.MaxValue;
			else
				high = unValue >> ((int)remaining * 8);
			*pabyBuffer++ = (byte)((byte)(0xFF << unused << 1) | (byte)high);
			count -= count >> 3;
			if (count > 0) {
				int shift = (int)count * 8 - 8;
				for (uint i = count; i > 0; i--) {
					*pabyBuffer++ = (byte)(unValue >> shift);
					shift -= 8;
				}
			}
			return pabyBuffer;
		}

		/// <summary>
		/// Reads the signed layout. Bit 7 of the first byte gives the run's polarity, and the run's
		/// length gives the byte count. Bits below the stop bit are sign-extended before the
		/// payload bytes are shifted in.
		/// </summary>
		public static unsafe byte* ReadCompressed (long* pnValue, byte* pabyBuffer)
		{
			byte first = *pabyBuffer;
			byte* next;
			long value;
			if ((first & 0x80) != 0) {
				uint count = 1;
				// When bit 6 matches bit 7 the run continues. The loop tests bit 7 - (count & 7)
				// of byte count >> 3 until it meets the stop bit; for 0xC0 0x40, count ends at 2.
				if ((first & 0x40) != 0) {
					do {
						count++;
					} while (((1 << (7 - ((int)count & 7))) & pabyBuffer[count >> 3]) != 0);
				}
				uint index = count >> 3;
				// Keeps the bits below the stop bit. index is the number of whole prefix bytes,
				// and count - index - 1 payload bytes follow.
				value = ((1 << (8 - ((int)count & 7))) - 1) & pabyBuffer[index];
				next = pabyBuffer + index + 1;
				for (uint i = count - index - 1; i > 0; i--)
					value = value << 8 | *next++;
			} else {
				uint count = 1;
				if ((first & 0x40) == 0) {
					do {
						count++;
					} while (((1 << (7 - ((int)count & 7))) & pabyBuffer[count >> 3]) == 0);
				}
				int bitsLeft = 8 - ((int)count & 7);
				uint index = count >> 3;
				// OR-ing ones above the kept bits and narrowing through sbyte sign-extends the
				// value. 0x7F gives -1. 0x3F 0xBF gives -1, then -65 once the payload byte is
				// shifted in.
				value = (sbyte)((((1 << bitsLeft) - 1) & pabyBuffer[index]) | (-1 << bitsLeft));
				next = pabyBuffer + index + 1;
				for (uint i = count - index - 1; i > 0; i--)
					value = value << 8 | *next++;
			}
			*pnValue = value;
			return next;
		}

		/// <summary>
		/// Reads the unsigned layout: the number of leading one bits is also the payload byte
		/// count. For 0x80 0x80, count is 1, the first byte gives 0 and the payload gives 0x80.
		/// </summary>
		public static unsafe byte* ReadCompressed (ushort* punValue, byte* pabyBuffer)
		{
			uint count = 0;
			if ((*pabyBuffer & 0x80) != 0) {
				do {
					count++;
				} while (((1 << (7 - ((int)count & 7))) & pabyBuffer[count >> 3]) != 0);
			}
			// Adding 65535 makes the low 16 bits equal to the power of two minus 1, so the AND
			// keeps only the bits below the stop bit.
			ushort value = (ushort)(((1u << (7 - ((int)count & 7))) + 65535u) & pabyBuffer[count >> 3]);
			pabyBuffer = pabyBuffer + (count >> 5) + 1;
			for (uint i = count; i > 0; i--)
				value = (ushort)(value << 8 | *pabyBuffer++);
			*punValue = value;
			return pabyBuffer;
		}

		public static unsafe byte* ReadCompressed (ulong* punValue, byte* pabyBuffer)
		{
			uint count = 0;
			if ((*pabyBuffer & 0x80) != 0) {
				do {
					count++;
				} while (((1 << (7 - ((int)count & 7))) & pabyBuffer[count >> 3]) != 0);
			}
			ulong value = (ulong)(((1 << (7 - ((int)count & 7))) - 1) & pabyBuffer[count >> 3]);
			pabyBuffer = pabyBuffer + (count >> 5) + 1;
			for (uint i = count; i > 0; i--)
				value = value << 8 | *pabyBuffer++;
			*punValue = value;
			return pabyBuffer;
		}

		/// <summary>
		/// Reverses an order-keeping float encoding, in which unsigned byte order follows numeric
		/// order. A set top bit marks a non-negative value, and only the sign bit is flipped back.
		/// A clear top bit marks a negative value, and every bit is inverted. The first stream byte
		/// goes to the float's highest address.
		/// </summary>
		public static unsafe byte* ReadOrdered (float* pflt, byte* pabyBuffer)
		{
			byte* target = (byte*)pflt + 3;
			byte first = *pabyBuffer;
			byte mask = (first & 0x80) == 0 ? (byte)0xFF : (byte)0;
			*target = (byte)((mask | 0x80) ^ first);
			pabyBuffer++;
			for (target--; target >= (byte*)pflt; target--)
				*target = (byte)(*pabyBuffer++ ^ mask);
			return pabyBuffer;
		}

		public static unsafe byte* ReadOrdered (double* pflt, byte* pabyBuffer)
		{
			byte* target = (byte*)pflt + 7;
			byte first = *pabyBuffer;
			byte mask = (first & 0x80) == 0 ? (byte)0xFF : (byte)0;
			*target = (byte)((mask | 0x80) ^ first);
			pabyBuffer++;
			for (target--; target >= (byte*)pflt; target--)
				*target = (byte)(*pabyBuffer++ ^ mask);
			return pabyBuffer;
		}

		/// <summary>
		/// Fills the int from its highest address down, so the stream is read most significant
		/// first. Bytes past pabyBufferEnd become zero and the cursor stops at the end. With AA BB
		/// left, the bytes from high to low are AA, BB, 0, 0.
		/// </summary>
		public static unsafe byte* ReadReversed (int* pnValue, byte* pabyBuffer, byte* pabyBufferEnd)
		{
			byte* target = (byte*)pnValue + 3;
			for (uint i = 4; i > 0; i--) {
				if (pabyBuffer < pabyBufferEnd)
					*target = *pabyBuffer++;
				else
					*target = 0;
				target--;
			}
			return pabyBuffer;
		}

		public static unsafe byte* ReadReversed (long* pnValue, byte* pabyBuffer, byte* pabyBufferEnd)
		{
			byte* target = (byte*)pnValue + 7;
			for (uint i = 8; i > 0; i--) {
				if (pabyBuffer < pabyBufferEnd)
					*target = *pabyBuffer++;
				else
					*target = 0;
				target--;
			}
			return pabyBuffer;
		}

		/// <summary>
		/// Compares 8 raw bytes, then moves both cursors by 8 whatever the result. The fixed-width
		/// overloads differ only in the width chosen by typeTag's pointer type.
		/// </summary>
		public static unsafe int TableCompareV (ulong* typeTag, byte** pabyBuffer1, byte** pabyBuffer2)
		{
			int result = memcmp ((void*)*pabyBuffer1, (void*)*pabyBuffer2, 8);
			*pabyBuffer1 += 8;
			*pabyBuffer2 += 8;
			return result;
		}

		public static unsafe int TableCompareV (short* typeTag, byte** pabyBuffer1, byte** pabyBuffer2)
		{
			int result = memcmp ((void*)*pabyBuffer1, (void*)*pabyBuffer2, 2);
			*pabyBuffer1 += 2;
			*pabyBuffer2 += 2;
			return result;
		}

		public static unsafe int TableCompareV (int* typeTag, byte** pabyBuffer1, byte** pabyBuffer2)
		{
			int result = memcmp ((void*)*pabyBuffer1, (void*)*pabyBuffer2, 4);
			*pabyBuffer1 += 4;
			*pabyBuffer2 += 4;
			return result;
		}

		public static unsafe int TableCompareV (long* typeTag, byte** pabyBuffer1, byte** pabyBuffer2)
		{
			int result = memcmp ((void*)*pabyBuffer1, (void*)*pabyBuffer2, 8);
			*pabyBuffer1 += 8;
			*pabyBuffer2 += 8;
			return result;
		}

		public static unsafe int TableCompareV (ushort* typeTag, byte** pabyBuffer1, byte** pabyBuffer2)
		{
			int result = memcmp ((void*)*pabyBuffer1, (void*)*pabyBuffer2, 2);
			*pabyBuffer1 += 2;
			*pabyBuffer2 += 2;
			return result;
		}

		public static unsafe int TableCompareV (uint* typeTag, byte** pabyBuffer1, byte** pabyBuffer2)
		{
			int result = memcmp ((void*)*pabyBuffer1, (void*)*pabyBuffer2, 4);
			*pabyBuffer1 += 4;
			*pabyBuffer2 += 4;
			return result;
		}

		public static unsafe int TableCompareV (float* typeTag, byte** pabyBuffer1, byte** pabyBuffer2)
		{
			int result = memcmp ((void*)*pabyBuffer1, (void*)*pabyBuffer2, 4);
			*pabyBuffer1 += 4;
			*pabyBuffer2 += 4;
			return result;
		}

		public static unsafe int TableCompareV (double* typeTag, byte** pabyBuffer1, byte** pabyBuffer2)
		{
			int result = memcmp ((void*)*pabyBuffer1, (void*)*pabyBuffer2, 8);
			*pabyBuffer1 += 8;
			*pabyBuffer2 += 8;
			return result;
		}

		public static unsafe int TableCompareV (_FILETIME* typeTag, byte** pabyBuffer1, byte** pabyBuffer2)
		{
			int result = memcmp ((void*)*pabyBuffer1, (void*)*pabyBuffer2, 8);
			*pabyBuffer1 += 8;
			*pabyBuffer2 += 8;
			return result;
		}

		public static unsafe int CompareValues (afk* comparer, long* r1, long* r2)
		{
			if (*r1 < *r2)
				return -1;
			return *r2 < *r1 ? 1 : 0;
		}

		/// <summary>
		/// Both tests are false when either value is NaN, so NaN compares equal here.
		/// </summary>
		public static unsafe int CompareValues (afl* comparer, float* r1, float* r2)
		{
			if (*r1 < *r2)
				return -1;
			return *r2 < *r1 ? 1 : 0;
		}

		/// <summary>
		/// Keeps psa in the first field only when SafeArrayLock returns 0. On failure the field
		/// stays null, so Unlock never calls SafeArrayUnlock on an array this wrapper did not lock.
		/// </summary>
		public static unsafe CWxSafeArrayLock* Construct (CWxSafeArrayLock* self, tagSAFEARRAY* psa)
		{
			*(tagSAFEARRAY**)self = null;
			if (SafeArrayLock (psa) == 0)
				*(tagSAFEARRAY**)self = psa;
			return self;
		}

		public static unsafe void Destroy (CWxSafeArrayLock* self)
		{
			Unlock (self);
		}

		/// <summary>
		/// Clearing the field makes a second Unlock, or a Destroy after Unlock, do nothing.
		/// </summary>
		public static unsafe void Unlock (CWxSafeArrayLock* self)
		{
			tagSAFEARRAY* psa = *(tagSAFEARRAY**)self;
			if (psa != null) {
				SafeArrayUnlock (psa);
				*(tagSAFEARRAY**)self = null;
			}
		}

		/// <summary>
		/// The field is set to null after ite, so repeated Free calls pass each buffer to ite at
		/// most once.
		/// </summary>
		public static unsafe void Free (CWxBytes* self)
		{
			byte* bytes = *(byte**)self;
			if (bytes != null) {
				ite (bytes);
				*(byte**)self = null;
			}
		}

		public static unsafe void Destroy (CWxBytes* self)
		{
			Free (self);
		}

		/// <summary>
		/// Frees any earlier buffer first. If itc returns null, the field stays null, null is
		/// returned and itd is skipped.
		/// </summary>
		public static unsafe byte* Allocate (CWxBytes* self, uint unBytes)
		{
			Free (self);
			byte* bytes = (byte*)itc ((int)unBytes);
			*(byte**)self = bytes;
			if (bytes != null)
				itd (bytes);
			return *(byte**)self;
		}

		/// <summary>
		/// With no buffer held the size is 0.
		/// </summary>
		public static unsafe uint GetSize (CWxBytes* self)
		{
			byte* bytes = *(byte**)self;
			if (bytes != null)
				return (uint)ith (bytes);
			return 0;
		}

		/// <summary>
		/// Four codes map to the same code plus 0x10000, for example 72 to 65608. Every other code
		/// is returned unchanged.
		/// </summary>
		public static uint ToExtendedType (ushort type)
		{
			if (type == 72)
				return 65608u;
			if (type == 30)
				return 65566u;
			if (type == 8)
				return 65544u;
			if (type == 4095)
				return 69631u;
			return type;
		}

		public static unsafe void Destroy (aft* self)
		{
			inf ((afx*)self);
		}

		public static unsafe uint GetCount (CValueset* self)
		{
			return *(uint*)((byte*)self + 24);
		}

		/// <summary>
		/// Runs ecn on the member at offset 16 and sets the byte at offset 28 to 1.
		/// </summary>
		public static unsafe void Clear (CValueset* self)
		{
			ecn ((jj*)((byte*)self + 16));
			*((byte*)self + 28) = 1;
		}

		/// <summary>
		/// 0xFFFF is returned as it is. Any other value has its 0x8000 bit cleared, so 0x8008 reads
		/// as 8.
		/// </summary>
		public static unsafe ushort GetValueType (CValueset* self)
		{
			ushort type = *(ushort*)((byte*)self + 12);
			if (type == 0xFFFF)
				return 0xFFFF;
			return (ushort)(type & ~0x8000);
		}

		public static unsafe int IsEmpty (CValueset* self)
		{
			return *(uint*)((byte*)self + 24) == 0 ? 1 : 0;
		}

		/// <summary>
		/// Stores the type unmasked, so a 0x8000 bit is kept in memory but hidden by GetValueType.
		/// The byte at offset 36 is reset on every call.
		/// </summary>
		public static unsafe void SetValueType (CValueset* self, ushort vtType)
		{
			*(ushort*)((byte*)self + 12) = vtType;
			*((byte*)self + 36) = 0;
		}

		public static unsafe WXINTERFACEMAPENTRY* GetInterfaceMap (CBlobReference* self)
		{
			return imc ();
		}

		/// <summary>
		/// The slot is at offset 36. drb is applied to the new pointer before dqv is applied to the
		/// slot, even when the two pointers are the same. Always returns 0.
		/// </summary>
		public static unsafe int SetOpenedBlob (CBlobReference* self, IUnknown* pOpenedBlob)
		{
			IUnknown** slot = (IUnknown**)((byte*)self + 36);
			drb (pOpenedBlob);
			dqv ((ej*)slot);
			*slot = pOpenedBlob;
			return 0;
		}

		/// <summary>
		/// ecn runs first. The end position is then computed from the element pointer and the int
		/// at offset 8, so it reflects the state ecn leaves.
		/// </summary>
		public static unsafe jj* Assign (jj* self, int nLength, CWxVariant* rValue)
		{
			ecn (self);
			CWxVariant* begin = *(CWxVariant**)self;
			ecx (self, begin + *(int*)((byte*)self + 8), rValue, nLength);
			return self;
		}

		/// <summary>
		/// Returns the index of the pointer ecy gives back, counted from the start read before the
		/// call. For nPos 2 and nLen 3, the range passed is elements 2 to 5, with 5 excluded.
		/// </summary>
		public static unsafe int EraseRange (jj* self, int nPos, int nLen)
		{
			CWxVariant* begin = *(CWxVariant**)self;
			CWxVariant* next = (CWxVariant*)ecy (self, begin + nPos, begin + nPos + nLen);
			return (int)(next - begin);
		}

		public static unsafe WXINTERFACEMAPENTRY* GetInterfaceMap (afz* self)
		{
			return ini ();
		}

		public static unsafe void Destroy (afw* self)
		{
			inh (self);
		}

		public static unsafe void Destroy (agc* self)
		{
			inj ((agd*)self);
		}

		/// <summary>
		/// Linear search over the half-open range from first to last. Returns the first element
		/// that itr matches against rKey with 0, or last when there is none or the range is empty.
		/// </summary>
		public static unsafe CWxVariant* FindVariant (CWxVariant* rKey, CWxVariant* first, CWxVariant* last, ji* zAcc, afu* zPred)
		{
			for (CWxVariant* current = first; current != last; current++) {
				if (itr ((tagVARIANT*)rKey, (tagVARIANT*)current) == 0)
					return current;
			}
			return last;
		}

		public static unsafe CWxVariant* Assign (CWxVariant* self, IUnknown* punkVal)
		{
			itk ((tagVARIANT*)self);
			itl ((tagVARIANT*)self, punkVal);
			return self;
		}

		public static unsafe Disposer* Construct (Disposer* self, IDisposable pDisposable)
		{
			ipq ((m*)self, pDisposable);
			return self;
		}

		/// <summary>
		/// Rewrites each link whose target belongs to another Database, compared by reference, to
		/// the item with the same GlobalItemId in pDatabase. Type, tag and sort key are kept. The
		/// array is changed in place; null does nothing, and links whose id is not found stay as
		/// they are.
		/// </summary>
		public static void TranslateLinks (Database pDatabase, Link[] links)
		{
			if (links == null)
				return;
			for (int i = 0; i < links.Length; i++) {
				if ((object)pDatabase != (object)(links[i].ItemId.Database as Database)) {
					ItemId itemId = pDatabase.GetItemId (links[i].ItemId.GlobalItemId);
					if ((object)itemId != null)
						links[i] = new Link (links[i].LinkType, links[i].Tag, links[i].SortKey, itemId);
				}
			}
		}

		/// <summary>
		/// Throws at the first broken rule, checking the self-link before the root rules. A link to
		/// the root item must be a Parent link with no non-empty SortKey. A null array passes.
		/// </summary>
		public static void ValidateLinks (ItemId pItemId, Link[] links)
		{
			if (links == null)
				return;
			for (int i = 0; i < links.Length; i++) {
				if (object.Equals (links[i].ItemId, pItemId))
					throw new ApplicationException (string.Format ("Self-referencing links are not allowed for item {0}.", pItemId));
				if ((object)links[i].ItemId == (object)pItemId.Database.RootItem) {
					if (links[i].LinkType != LinkType.Parent)
						throw new ApplicationException (string.Format ("Only children of the root item may link to the root item! Item {0} attempted to make a link of type {1}.", pItemId, links[i].LinkType.ToString ()));
					if ((object)links[i].SortKey != null && links[i].SortKey.ToString ().Length > 0)
						throw new ApplicationException (string.Format ("Links to the root item may not have SortKeys! Item {0} attempted to make a link with a SortKey of {1}.", pItemId, links[i].SortKey));
				}
			}
		}

		/// <summary>
		/// Returns true for the first active, strong, superior link that is not the automatic root
		/// link. That link must have the AutomaticRootLinkTag tag (ordinal compare), type Parent,
		/// and its own database's root item as target. Unlike the methods above, links must not be
		/// null.
		/// </summary>
		public static bool NonAutomaticActiveStrongLinksToItemExist (Link[] links)
		{
			for (int i = 0; i < links.Length; i++) {
				if (links[i].IsActiveStrong && links[i].IsSuperior
					&& (string.CompareOrdinal (links[i].Tag, Garviria.Base.Internal.AutomaticRootLinkTag) != 0
						|| links[i].LinkType != LinkType.Parent
						|| (object)links[i].ItemId != (object)links[i].ItemId.Database.RootItem))
					return true;
			}
			return false;
		}

		public static unsafe CPFFolder* GetFolder (CSpitfireConnector* self)
		{
			return *(CPFFolder**)((byte*)self + 16);
		}

		/// <summary>
		/// DBNull.Value becomes null, so callers see only one form of a missing value.
		/// </summary>
		public static object GetFieldValue (Row row, FieldId fieldId, ValueInstance instance)
		{
			object value = row[fieldId, instance];
			if (value == (object)DBNull.Value)
				value = null;
			return value;
		}

		/// <summary>
		/// Calls iov once per index that IndexTracker reports for the type; an empty result adds
		/// nothing.
		/// </summary>
		public static unsafe void AddIndexesForType (Garviria.PlugIn.DottedType pType, Odb.IObjFolder* pFolder)
		{
			Garviria.Base.IndexInformation[] indexes = Garviria.Base.IndexTracker.IndexesForDottedType (pType);
			for (int i = 0; i < indexes.Length; i++)
				iov (pFolder, indexes[i].FieldId);
		}
	}
}
