/*
 * Packs and unpacks integers in several byte formats, compares packed values, does day-count date
 * arithmetic, orders folder index entries, and manages holder slots and growable pointer arrays.
 * The integer packers return the pointer just past what they wrote, and the unpackers the pointer
 * past what they read, so calls chain along one buffer. The two Table compare functions likewise
 * move both cursors past the values they compared. The prefixed formats keep the byte count in a
 * run of leading bits, which _TablePackedBytesV reads back without decoding the value. Arrays keep
 * their element pointer at offset 0 and count at offset 8, and for qu the capacity at offset 4.
 * Holder slots for files, cursors and handles are replaced by running one helper on the incoming
 * pointer, another on the held slot, and then storing.
 */
using Ink.Ink_GarviriaInk;
using Manifold;
using Microsoft.VisualC;
using System.Runtime.InteropServices;
internal partial class Module {
    /// <summary>
    /// When bit 2 of the address is set, the real block starts 4 bytes earlier, and that start is
    /// what ivf receives. FreeBTreePageArray and FreePoBlock follow the same pattern.
    /// </summary>
    public static unsafe void FreeBTreeEntryArray(BTREEENTRY* p) {
        BTREEENTRY* block = p;
        if (((nint)p & 4) != 0) {
            block = (BTREEENTRY*)((nint)p - 4);
        }
        ivf((void*)block, 0);
    }
    /// <summary>
    /// Runs erk on n consecutive pages laid 44 bytes apart, in ascending address order. When n is
    /// zero or less, nothing is touched.
    /// </summary>
    public static unsafe void DestructBTreePages(CWxBTreePage* p, int n) {
        if (n > 0) {
            uint remaining = (uint)n;
            do {
                CWxBTreePage* page = p;
                p = (CWxBTreePage*)((nint)p + 44);
                erk(page);
                remaining = remaining - 1u;
            } while (remaining > 0u);
        }
    }
    public static unsafe void FreeBTreePageArray(CWxBTreePage* p) {
        CWxBTreePage* block = p;
        if (((nint)p & 4) != 0) {
            block = (CWxBTreePage*)((nint)p - 4);
        }
        ivf((void*)block, 0);
    }
    /// <summary>
    /// Removes the pages in [first, last) from the array and closes the gap. It returns a pointer
    /// to the slot now at first's old index. Example: with a count of 5, first at index 1 and last
    /// at index 3, count is 2. Pages 1 and 2 are destructed, the two trailing pages move from index
    /// 3 to index 1, and the count becomes 3.
    /// </summary>
    public static unsafe CWxBTreePage* RemoveBTreePageRange(oy* self, CWxBTreePage* first, CWxBTreePage* last) {
        int count = (int)(((nint)last - (nint)first) / 44);
        nint index = ((nint)first - *(int*)self) / 44;
        // eux receives the new count before any element moves. The position is then rebuilt from
        // the stored base rather than reusing first, so it follows whatever base is stored after
        // that call.
        eux(self, *(int*)((nint)self + 8) - count);
        CWxBTreePage* position;
        int offset = (int)(index * 44);
        position = offset + *(int*)self;
        DestructBTreePages(position, count);
        // The byte count is the number of pages after the removed range times 44: the elements
        // from position to the end, minus the ones being removed. memmove is used because source
        // and destination overlap.
        memmove((void*)position, (void*)(count * 44 + (nint)position), (uint)(int)(((*(int*)((nint)self + 8) * 44 - (nint)position + *(int*)self) / 44 - count) * 44));
        *(int*)((nint)self + 8) = *(int*)((nint)self + 8) - count;
        return offset + *(int*)self;
    }
    /// <summary>
    /// Each byte with bit 7 set supplies seven low bits stored one less than their real value, so
    /// (current + 1) &amp; 127 restores them. The first byte with bit 7 clear supplies the last
    /// group unchanged. Example: bytes AB 02 give 0xAC &amp; 127 = 44, then 2 &lt;&lt; 7 = 256, for
    /// a total of 300. The result is the pointer just past that final byte.
    /// </summary>
    public static unsafe byte* UnpackVarUInt32(uint* punValue, byte* pabyBuffer) {
        byte current;
        uint shift;
        uint value = 0u;
        shift = 0u;
        current = *pabyBuffer;
        if ((byte)(current & 128) != 0) {
            do {
                value = value | (current + 1u & 127u) << (int)shift;
                pabyBuffer = (byte*)((nint)pabyBuffer + 1);
                shift = shift + 7u;
                current = *pabyBuffer;
            } while ((byte)(current & 128) != 0);
        }
        *(int*)punValue = (*pabyBuffer & 127) << (int)shift | (int)value;
        return (byte*)((nint)pabyBuffer + 1);
    }
    /// <summary>
    /// Writes seven bits per byte, low group first, and sets bit 7 on every byte but the last. Each
    /// continued group is stored minus one, because adding 255 lowers the low byte by one. Example:
    /// 300 has a low group of 44, written as 43 | 128 = 0xAB. Then 300 &gt;&gt; 7 = 2 is written as
    /// 0x02. Values under 128 take one byte, and a 32-bit value takes at most five.
    /// </summary>
    public static unsafe byte* PackVarUInt32(uint unValue, byte* pabyBuffer) {
        if (unValue >= 128u) {
            do {
                *(sbyte*)pabyBuffer = (sbyte)((int)unValue + 255 | 128);
                pabyBuffer = (byte*)((nint)pabyBuffer + 1);
                unValue = unValue >> 7;
            } while (unValue >= 128u);
        }
        *(sbyte*)pabyBuffer = (sbyte)unValue;
        return (byte*)((nint)pabyBuffer + 1);
    }
    /// <summary>
    /// Uses the same encoding as PackVarUInt32 for 64-bit values, in up to ten bytes. When the low
    /// byte is 0, the subtraction gives -1, whose low seven bits are 127, matching the wrap of the
    /// 32-bit version.
    /// </summary>
    public static unsafe byte* PackVarUInt64(ulong unValue, byte* pabyBuffer) {
        if (unValue >= 128ul) {
            do {
                *(sbyte*)pabyBuffer = (sbyte)((byte)(uint)unValue - 1 | 128);
                pabyBuffer = (byte*)((nint)pabyBuffer + 1);
                unValue = unValue >> 7;
            } while (unValue >= 128ul);
        }
        *(sbyte*)pabyBuffer = (sbyte)(uint)unValue;
        return (byte*)((nint)pabyBuffer + 1);
    }
    /// <summary>
    /// The result starts at 1 as a marker bit. Each round shifts in the next low bit of n1, then
    /// the next low bit of n2, until both are exhausted. Example: n1 = 1 and n2 = 2 give 0b11, then
    /// 0b110, then 0b1100, then 0b11001, which is 25. Two zeros give 1.
    /// </summary>
    public static ulong InterleaveBits(uint n1, uint n2) {
        ulong result = 1ul;
        while (n1 > 0u || n2 > 0u) {
            result = n1 & 1u | result << 1;
            n1 = n1 >> 1;
            result = n2 & 1u | result << 1;
            n2 = n2 >> 1;
        }
        return result;
    }
    /// <summary>
    /// Takes bits from the low end, n2's bit first, and shifts them into the accumulators, which
    /// undoes the order InterleaveBits used. The loop stops when only the marker bit 1 is left.
    /// Example: 25 yields second = 1 then 2, and first = 0 then 1. Inputs of 0 and 1 both give two
    /// zeros.
    /// </summary>
    public static unsafe void DeinterleaveBits(uint* pn1, uint* pn2, ulong nInterleaved) {
        uint second;
        uint first = 0u;
        second = 0u;
        if (nInterleaved > 1ul) {
            do {
                second = (uint)nInterleaved & 1u | second << 1;
                nInterleaved = nInterleaved >> 1;
                first = (uint)nInterleaved & 1u | first << 1;
                nInterleaved = nInterleaved >> 1;
            } while (nInterleaved > 1ul);
        }
        *(int*)pn1 = (int)first;
        *(int*)pn2 = (int)second;
    }
    /// <summary>
    /// Shifts the 100-nanosecond tick count by a fixed offset and scales it to milliseconds. Adding
    /// 0.5 and flooring rounds to the nearest millisecond, and the final factor divides by
    /// 86,400,000 to give days.
    /// </summary>
    public static unsafe double WxDateFromFiletime(_FILETIME* pFiletime) {
        return floor((*(long*)pFiletime - 94353120000000000L) * 1.1574074074074074e-12 * 8.64e+07 + 0.5) * 1.1574074074074074e-08;
    }
    /// <summary>
    /// For a negative date, the fraction counts forward from the whole day, so -1.25 lies between
    /// -1 and -0.5 on a continuous axis. The first branch maps it there: ceil gives -1, and -1 +
    /// 0.25 = -0.75. The span is added on that axis, and a negative sum is mapped back. Example:
    /// -1.25 plus 0.5 gives -0.25, then floor gives -1, and -1 + 0.25 - 1 = -1.75.
    /// </summary>
    public static unsafe CWxTime* AddTimeSpan(CWxTime* self, CWxTime* result, CWxTimeSpan* dateSpan) {
        double sum;
        double date = *(double*)self;
        double wholeSum, value, whole, linear;
        if (date >= 0d) {
            linear = date;
        } else {
            whole = ceil(date);
            linear = whole - (date - whole);
        }
        sum = *(double*)dateSpan + linear;
        if (sum >= 0d) {
            value = sum;
        } else {
            wholeSum = floor(sum);
            value = wholeSum - sum + wholeSum;
        }
        *(double*)result = value;
        return result;
    }
    /// <summary>
    /// Maps both dates onto the continuous axis as AddTimeSpan does, so the difference is a plain
    /// distance in days. A difference beyond ±3,615,897 days is replaced by NaN.
    /// </summary>
    public static unsafe CWxTimeSpan* SubtractTime(CWxTime* self, CWxTimeSpan* result, CWxTime* date) {
        double other;
        double current = *(double*)self;
        double difference, wholeOther, linearOther, wholeCurrent, linearCurrent;
        if (current >= 0d) {
            linearCurrent = current;
        } else {
            wholeCurrent = ceil(current);
            linearCurrent = wholeCurrent - (current - wholeCurrent);
        }
        other = *(double*)date;
        if (other >= 0d) {
            linearOther = other;
        } else {
            wholeOther = ceil(other);
            linearOther = wholeOther - (other - wholeOther);
        }
        difference = linearCurrent - linearOther;
        *(double*)result = difference;
        if (difference < -3.615897e+06 || difference > 3.615897e+06) {
            *(double*)result = double.NaN;
        }
        return result;
    }
    /// <summary>
    /// Maps a three-way comparison result onto 0, 1 and 2: negative gives 0, zero gives 1, and
    /// positive gives 2.
    /// </summary>
    public static int WxBTRet(int nRet) {
        if (nRet == 0) {
            return 1;
        }
        if (nRet > 0) {
            return 2;
        }
        return 0;
    }
    /// <summary>
    /// Counts the run of set bits from bit 7 of the first byte onward, crossing into later bytes,
    /// and adds one. That gives the byte length of a PackPrefixedUInt32 encoding. Example: 0x81 has
    /// one leading 1, so the length is 2. A first byte below 0x80 gives 1.
    /// </summary>
    public static unsafe uint _TablePackedBytesV(byte* pabyBuffer) {
        uint count = 0u;
        // Bit number count lives in byte count >> 3, at position 7 - (count & 7), so the test
        // walks bits most significant first.
        if ((byte)(*pabyBuffer & 128) != 0) {
            do {
                count = count + 1u;
            } while ((1 << 7 - ((int)count & 7) & *(byte*)((int)(count >> 3) + (nint)pabyBuffer)) != 0);
        }
        return count + 1u;
    }
    /// <summary>
    /// Compares two packed values through cursor pointers and moves each cursor past its own value,
    /// so successive calls compare consecutive values in the two buffers. Only the shorter length
    /// goes to memcmp, and the result is memcmp's sign.
    /// </summary>
    public static unsafe int _TableCompareV(byte** pabyBuffer1, byte** pabyBuffer2) {
        uint size2;
        uint size1 = _TablePackedBytesV((byte*)*(int*)pabyBuffer1);
        size2 = _TablePackedBytesV((byte*)*(int*)pabyBuffer2);
        uint shorter;
        if (size1 < size2) {
            shorter = size1;
        } else {
            shorter = size2;
        }
        int result = memcmp(*(int*)pabyBuffer1, *(int*)pabyBuffer2, shorter);
        *(int*)pabyBuffer1 = *(int*)pabyBuffer1 + (int)size1;
        *(int*)pabyBuffer2 = *(int*)pabyBuffer2 + (int)size2;
        return result;
    }
    /// <summary>
    /// Copies the characters and the terminating zero, so the packed string ends where strlen in
    /// TableCompareV expects. It returns the pointer past the zero.
    /// </summary>
    public static unsafe byte* TablePackV(dn* rstrValue, byte* pabyBuffer) {
        uint size;
        sbyte* text = (sbyte*)*(int*)rstrValue;
        size = strlen(text) + 1u;
        memcpy((void*)pabyBuffer, (void*)text, size);
        return (byte*)((int)size + (nint)pabyBuffer);
    }
    public static unsafe void DestructPu(pu* self) {
        ewv(self);
    }
    /// <summary>
    /// Both values are read as unsigned, so 0xFFFFFFFF sorts after 1.
    /// </summary>
    public static unsafe int CompareUInt32(px* self, uint* r1, uint* r2) {
        uint value2;
        uint value1 = (uint)(*(int*)r1);
        value2 = (uint)(*(int*)r2);
        if (value1 < value2) {
            return -1;
        }
        return value2 < value1 ? 1 : 0;
    }
    public static unsafe void DestructPs(ps* self) {
        eww(self);
    }
    /// <summary>
    /// Reads eight raw bytes in memory order but never past pabyBufferEnd. When fewer remain, the
    /// available bytes are copied, the rest of the destination is zeroed, and the returned pointer
    /// stops at the end. Example: with three bytes left, three are copied and five are zeroed.
    /// </summary>
    public static unsafe byte* UnpackUInt64(ulong* pnValue, byte* pabyBuffer, byte* pabyBufferEnd) {
        byte* next = (byte*)((nint)pabyBuffer + 8);
        if ((nuint)(nint)next <= (nuint)(nint)pabyBufferEnd) {
            memcpy((void*)pnValue, (void*)pabyBuffer, 8u);
            return next;
        }
        memcpy((void*)pnValue, (void*)pabyBuffer, (uint)(int)((nint)pabyBufferEnd - (nint)pabyBuffer));
        // The address reduces to pnValue plus the bytes already copied, and the length to eight
        // minus that count.
        memset((void*)((nint)pnValue - (nint)pabyBuffer + (nint)pabyBufferEnd), 0, (uint)(int)((nint)pabyBuffer - (nint)pabyBufferEnd + 8));
        return pabyBufferEnd;
    }
    /// <summary>
    /// The header's leading bits repeat a sign flag, 1 for non-negative and 0 for negative, once
    /// per byte used, followed by the opposite bit and then the value's bits big-endian. One byte
    /// holds -64 to 63, and each further byte adds seven bits.
    /// </summary>
    public static unsafe byte* PackPrefixedInt32(int nValue, byte* pabyBuffer) {
        uint negCount;
        uint count;
        uint negRemaining;
        uint remaining;
        uint negLeft;
        int negShiftBits;
        uint negPrefixBytes;
        uint negBits;
        int negShift;
        uint left;
        int shiftBits;
        uint prefixBytes;
        uint bits;
        int shift;
        uint marker;
        int negHigh;
        int high;
        uint negPrefixShift;
        if (nValue >= 0) {
            count = 1u;
            // (nValue & -64) > 0 means some bit above bit 5 is set. For 100 it is 64, so count
            // becomes 2, and 100 >> 7 = 0 stops the loop.
            if ((nValue & -64) > 0) {
                shift = 0;
                do {
                    count = count + 1u;
                    shift = shift + 7;
                } while ((nValue >> shift & -64) > 0);
            }
            remaining = count - 1u;
            bits = count;
            if (count >= 8u) {
                prefixBytes = count >> 3;
                do {
                    *(sbyte*)pabyBuffer = unchecked((sbyte)255);
                    pabyBuffer = (byte*)((nint)pabyBuffer + 1);
                    remaining = remaining - 1u;
                    bits = bits - 8u;
                    prefixBytes = prefixBytes - 1u;
                } while (prefixBytes > 0u);
            }
            // 255 shifted left by 8 - bits sets one top header bit per byte used. For 100, with
            // count 2 and high 0, the header is 0xC0, and the value's own zero sign bit ends the
            // run.
            uint prefixShift = 7u - bits;
            // C# uses only the low five bits of an int shift count, so nValue >> 32 would return
            // nValue itself. When every value bit goes into trailing bytes, the header carries
            // only sign fill, zero here.
            if (remaining * 8u >= 32u) {
                int fill = 0;
                if (nValue <= 0) {
                    fill = ~fill;
                }
                high = fill;
            } else {
                high = nValue >> (int)remaining * 8;
            }
            *(sbyte*)pabyBuffer = (sbyte)(255 << (int)prefixShift << 1 | high);
            pabyBuffer = (byte*)((nint)pabyBuffer + 1);
            count = count - (count >> 3);
            if (count > 1u) {
                // Trailing bytes are written most significant first, the first holding bits from
                // (count - 2) * 8 upward. So 100 adds the single byte 0x64, giving C0 64.
                shiftBits = (int)count * 8 - 16;
                left = count - 1u;
                do {
                    *(sbyte*)pabyBuffer = (sbyte)(nValue >> shiftBits);
                    pabyBuffer = (byte*)((nint)pabyBuffer + 1);
                    shiftBits = shiftBits - 8;
                    left = left - 1u;
                } while (left > 0u);
            }
        } else {
            // The mirror test for negatives: (nValue & -64) below -64 means the value is under -64
            // and needs another byte.
            negCount = 1u;
            if ((nValue & -64) < -64) {
                negShift = 0;
                do {
                    negCount = negCount + 1u;
                    negShift = negShift + 7;
                } while ((nValue >> negShift & -64) < -64);
            }
            negRemaining = negCount - 1u;
            negBits = negCount;
            if (negCount >= 8u) {
                negPrefixBytes = negCount >> 3;
                do {
                    *(sbyte*)pabyBuffer = 0;
                    pabyBuffer = (byte*)((nint)pabyBuffer + 1);
                    negRemaining = negRemaining - 1u;
                    negBits = negBits - 8u;
                    negPrefixBytes = negPrefixBytes - 1u;
                } while (negPrefixBytes > 0u);
            }
            negPrefixShift = 7u - negBits;
            if (negRemaining * 8u >= 32u) {
                negHigh = -1;
            } else {
                negHigh = nValue >> (int)negRemaining * 8;
            }
            // marker + 255 truncates to marker - 1, which masks the bits below the marker. The
            // header is therefore a zero per byte used, the marker bit, then the low bits of
            // negHigh. Example: -5 takes one byte with marker 64, and the header is 0x40 | (63 &
            // -5) = 0x7B.
            marker = 1u << (int)negPrefixShift;
            *(sbyte*)pabyBuffer = (sbyte)((int)marker + 255 & negHigh | (int)marker);
            pabyBuffer = (byte*)((nint)pabyBuffer + 1);
            negCount = negCount - (negCount >> 3);
            if (negCount > 1u) {
                negShiftBits = (int)negCount * 8 - 16;
                negLeft = negCount - 1u;
                do {
                    *(sbyte*)pabyBuffer = (sbyte)(nValue >> negShiftBits);
                    pabyBuffer = (byte*)((nint)pabyBuffer + 1);
                    negShiftBits = negShiftBits - 8;
                    negLeft = negLeft - 1u;
                } while (negLeft > 0u);
            }
        }
        return pabyBuffer;
    }
    /// <summary>
    /// Header bits after the zero terminator hold the value's high bits, and the rest follow
    /// big-endian. Example: 300 gives count 1, header 0x80 | (300 &gt;&gt; 8) = 0x81, then 0x2C.
    /// Values below 128 are written as themselves in one byte. Values of 2^28 and up use header
    /// 0xF0 and four full bytes.
    /// </summary>
    public static unsafe byte* PackPrefixedUInt32(uint unValue, byte* pabyBuffer) {
        uint count = 0u;
        uint left, shiftBits, prefixBytes, bits, remaining, shift;
        if ((unValue & 4294967168u) > 0u) {
            shift = 0u;
            do {
                count = count + 1u;
                shift = shift + 7u;
            } while ((unValue >> (int)shift & 4294967168u) > 0u);
        }
        remaining = count;
        bits = count;
        if (count >= 8u) {
            prefixBytes = count >> 3;
            do {
                *(sbyte*)pabyBuffer = unchecked((sbyte)255);
                pabyBuffer = (byte*)((nint)pabyBuffer + 1);
                remaining = remaining - 1u;
                bits = bits - 8u;
                prefixBytes = prefixBytes - 1u;
            } while (prefixBytes > 0u);
        }
        uint high, highShift;
        uint prefixShift = 7u - bits;
        highShift = remaining * 8u;
        // A shift of 32 would be masked to zero by C#, so in that case the header carries no value
        // bits.
        if (highShift >= 32u) {
            int fill = 0;
            if (unValue <= 0u) {
                fill = ~fill;
            }
            high = (uint)fill;
        } else {
            high = unValue >> (int)highShift;
        }
        *(sbyte*)pabyBuffer = (sbyte)(255 << (int)prefixShift << 1 | (int)high);
        pabyBuffer = (byte*)((nint)pabyBuffer + 1);
        count = count - (count >> 3);
        if (count > 0u) {
            // The first trailing byte takes bits from (count - 1) * 8 upward, and each later byte
            // eight bits lower.
            shiftBits = count * 8u - 8u;
            left = count;
            do {
                *(sbyte*)pabyBuffer = (sbyte)((int)unValue >>> (int)shiftBits);
                pabyBuffer = (byte*)((nint)pabyBuffer + 1);
                shiftBits = shiftBits - 8u;
                left = left - 1u;
            } while (left > 0u);
        }
        return pabyBuffer;
    }
    /// <summary>
    /// Bit 7 of the first byte gives the sign, and the length of the run of that bit gives the byte
    /// count. The remaining header bits are sign-extended before the trailing bytes are shifted in.
    /// </summary>
    public static unsafe byte* UnpackPrefixedInt32(int* pnValue, byte* pabyBuffer) {
        uint negCount;
        uint count;
        byte* next;
        int value;
        uint negLeft;
        uint negPrefixBytes;
        uint left;
        uint prefixBytes;
        byte first = *pabyBuffer;
        if ((byte)(first & 128) != 0) {
            count = 1u;
            if ((byte)(first & 64) != 0) {
                do {
                    count = count + 1u;
                } while ((1 << 7 - ((int)count & 7) & *(byte*)((int)(count >> 3) + (nint)pabyBuffer)) != 0);
            }
            prefixBytes = count >> 3;
            // The mask keeps the bits after the prefix run. For C0 64, count is 2, so 0x3F & 0xC0
            // = 0, and the one trailing byte then gives 100.
            value = (1 << 8 - ((int)count & 7)) - 1 & *(byte*)((nint)pabyBuffer + (int)prefixBytes);
            next = (byte*)((nint)pabyBuffer + (int)prefixBytes + 1);
            // uint.MaxValue - prefixBytes + count wraps to count - prefixBytes - 1, the number of
            // trailing bytes. For a count of 1 it wraps to 0.
            count = uint.MaxValue - prefixBytes + count;
            if (count > 0u) {
                left = count;
                do {
                    value = value << 8 | *next;
                    next = (byte*)((nint)next + 1);
                    left = left - 1u;
                } while (left > 0u);
            }
        } else {
            negCount = 1u;
            if ((byte)(first & 64) == 0) {
                do {
                    negCount = negCount + 1u;
                } while ((1 << 7 - ((int)negCount & 7) & *(byte*)((int)(negCount >> 3) + (nint)pabyBuffer)) == 0);
            }
            int valueBits = 8 - ((int)negCount & 7);
            negPrefixBytes = negCount >> 3;
            // Masking to valueBits keeps the marker bit, and or-ing with -1 << valueBits fills
            // everything above it with ones. Example: 0x7B has valueBits 7, and 123 | -128 = -5.
            value = (sbyte)((1 << valueBits) - 1) & (sbyte)(*(byte*)((nint)pabyBuffer + (int)negPrefixBytes)) | (sbyte)(-1 << valueBits);
            next = (byte*)((nint)pabyBuffer + (int)negPrefixBytes + 1);
            negCount = uint.MaxValue - negPrefixBytes + negCount;
            if (negCount > 0u) {
                negLeft = negCount;
                do {
                    value = value << 8 | *next;
                    next = (byte*)((nint)next + 1);
                    negLeft = negLeft - 1u;
                } while (negLeft > 0u);
            }
        }
        *pnValue = value;
        return next;
    }
    /// <summary>
    /// Counts the header's leading set bits as _TablePackedBytesV does, masks off the run and its
    /// zero terminator, and appends count trailing bytes. Example: 81 2C gives count 1 and 63 &amp;
    /// 0x81 = 1, then (1 &lt;&lt; 8) | 0x2C = 300.
    /// </summary>
    public static unsafe byte* UnpackPrefixedUInt32(uint* punValue, byte* pabyBuffer) {
        uint count = 0u;
        if ((byte)(*pabyBuffer & 128) != 0) {
            do {
                count = count + 1u;
            } while ((1 << 7 - ((int)count & 7) & *(byte*)((int)(count >> 3) + (nint)pabyBuffer)) != 0);
        }
        uint left;
        uint value = (1u << 7 - ((int)count & 7)) - 1u & *(byte*)((int)(count >> 3) + (nint)pabyBuffer);
        pabyBuffer = (byte*)((int)(count >> 5) + (nint)pabyBuffer + 1);
        if (count > 0u) {
            left = count;
            do {
                value = value << 8 | *pabyBuffer;
                pabyBuffer = (byte*)((nint)pabyBuffer + 1);
                left = left - 1u;
            } while (left > 0u);
        }
        *(int*)punValue = (int)value;
        return pabyBuffer;
    }
    /// <summary>
    /// Fills the destination from its last byte backwards, so on a little-endian host the first
    /// buffer byte becomes the most significant. Past the buffer end, the remaining low-order bytes
    /// are zeroed and the pointer stops advancing. Example: bytes 01 02 before the end give
    /// 0x0102000000000000.
    /// </summary>
    public static unsafe byte* UnpackUInt64BigEndian(ulong* pnValue, byte* pabyBuffer, byte* pabyBufferEnd) {
        ulong* target = (ulong*)((nint)pnValue + 7);
        uint left = 8u;
        do {
            if ((nuint)(nint)pabyBuffer < (nuint)(nint)pabyBufferEnd) {
                *(byte*)target = *pabyBuffer;
                pabyBuffer = (byte*)((nint)pabyBuffer + 1);
            } else {
                *(sbyte*)target = 0;
            }
            target = (ulong*)((nint)target - 1);
            left = left - 1u;
        } while (left > 0u);
        return pabyBuffer;
    }
    /// <summary>
    /// Adding one to the shorter length brings that string's zero terminator into memcmp. A proper
    /// prefix then compares below the longer string, because zero is less than any other byte. Each
    /// cursor moves past its own terminator.
    /// </summary>
    public static unsafe int TableCompareV(_WXSTRA** __unnamed000, byte** pabyBuffer1, byte** pabyBuffer2) {
        uint length2;
        uint length1;
        uint shorter;
        int text2;
        int text1 = *(int*)pabyBuffer1;
        length1 = strlen(text1);
        text2 = *(int*)pabyBuffer2;
        length2 = strlen(text2);
        if (length1 < length2) {
            shorter = length1;
        } else {
            shorter = length2;
        }
        int result = memcmp(text1, text2, shorter + 1u);
        *(int*)pabyBuffer1 = *(int*)pabyBuffer1 + ((int)length1 + 1);
        *(int*)pabyBuffer2 = *(int*)pabyBuffer2 + ((int)length2 + 1);
        return result;
    }
    public static unsafe dq* ConcatWideString(dq* result, dq* str, ushort* psz) {
        exl(result, str, psz);
        return result;
    }
    public static unsafe qg* ConstructPair(qg* result, dq* x, dq* y) {
        exm(result, x, y);
        return result;
    }
    public static unsafe dq* ConcatWideString(dq* result, dq* str1, dq* str2) {
        exl(result, str1, str2);
        return result;
    }
    /// <summary>
    /// itk prepares the storage before itl stores ulVal with type vt, and self is returned for
    /// chaining.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe CWxVariant* ConstructVariant(CWxVariant* self, uint ulVal, ushort vt) {
        itk((tagVARIANT*)self);
        itl((tagVARIANT*)self, ulVal, vt);
        return self;
    }
    /// <summary>
    /// itp runs on the current contents before ito copies rv in.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe CWxVariant* AssignVariant(CWxVariant* self, CWxVariant* rv) {
        itp((tagVARIANT*)self);
        ito((tagVARIANT*)self, (tagVARIANT*)rv);
        return self;
    }
    /// <summary>
    /// Type 3 is VT_I4 in the VARIANT type numbering. itp runs on the old contents first.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe CWxVariant* AssignVariant(CWxVariant* self, int lVal) {
        itp((tagVARIANT*)self);
        itl((tagVARIANT*)self, lVal, (ushort)3);
        return self;
    }
    /// <summary>
    /// Reads the leading type field and compares it with 1, which is VT_NULL in the VARIANT
    /// numbering.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static unsafe bool IsVariantNull(CWxVariant* self) {
        return *(ushort*)self == 1;
    }
    public static unsafe void DestructFileHolder(fy* self) {
        ent((fz*)self);
    }
    public static unsafe void DestructIndexRead(Odb.CIndexRead* self) {
        dsl((fr*)self);
    }
    public static unsafe WXINTERFACEMAPENTRY* GetCursorInterfaceMap(Odb.CQDISetCursor* self) {
        return eya();
    }
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static unsafe bool IsCursorEmpty(Odb.CQDISetCursor* self) {
        return *(int*)((nint)self + 12) == 0;
    }
    public static unsafe WXINTERFACEMAPENTRY* GetQdiSetInterfaceMap(Odb.CQDISet* self) {
        return eyh();
    }
    /// <summary>
    /// Same order as ConstructFileHolder: ens on the incoming file, ent on the slot at offset 16,
    /// then the store.
    /// </summary>
    public static unsafe void SetIndexData(Odb.CQDISet* self, Stm.IFile* pIndexData) {
        Odb.CQDISet* indexData = (Odb.CQDISet*)((nint)self + 16);
        ens(pIndexData);
        ent((fz*)indexData);
        *(int*)indexData = pIndexData;
    }
    /// <summary>
    /// Runs ens on the file held at offset 16 before handing it out, and returns 0 in every case.
    /// </summary>
    public static unsafe int GetIndexData(Odb.CQDISet* self, Stm.IFile** ppFile) {
        int handle = *(int*)((nint)self + 16);
        Stm.IFile* file = handle;
        ens(handle);
        *(int*)ppFile = file;
        return 0;
    }
    /// <summary>
    /// Empty means no pointer at offset 8, or exu reporting less than 12 for it.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static unsafe bool IsIndexDataEmpty(Odb.CQDISet* self) {
        int isEmpty;
        int data = *(int*)((nint)self + 8);
        if (data != 0 && exu(data) >= 12ul) {
            isEmpty = 0;
        } else {
            isEmpty = 1;
        }
        return (byte)isEmpty != 0;
    }
    public static unsafe void DestructPo(po* self) {
        ewv((pu*)self);
    }
    /// <summary>
    /// The bit count at offset 4 is rounded up to whole 32-bit words and multiplied by 4 bytes.
    /// Example: 33 bits give (33 + 31) &gt;&gt;&gt; 5 = 2 words, so 8 bytes are zeroed.
    /// </summary>
    public static unsafe void ClearBitSet(CWxBitSet* self) {
        memset(*(int*)self, 0, (uint)(*(int*)((nint)self + 4) + 31 >>> 5 << 2));
    }
    /// <summary>
    /// A key is empty when ejd says so, or when dre reports type 8, 65544 or 65566 and the pointer
    /// at offset 8 is zero.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static unsafe bool IsEmptyKey(CWxVariant* rvtKey) {
        if (ejd(rvtKey)) {
            return true;
        }
        uint type = dre((tagVARIANT*)rvtKey);
        if (type == 8u) {
            return *(int*)((nint)rvtKey + 8) == 0;
        }
        if (type == 65544u || type == 65566u) {
            if (*(int*)((nint)rvtKey + 8) == 0) {
                return true;
            }
        }
        return false;
    }
    /// <summary>
    /// Delegates to CompareIndexKeys on the variants at offset 8, passing self's flag byte at
    /// offset 36.
    /// </summary>
    public static unsafe int CompareKeys(CFolderIndex* self, uint keytype, CFolderIndex* rToCompare) {
        return CompareIndexKeys(keytype, *(byte*)((nint)self + 36) != 0, (CWxVariant*)((nint)self + 8), (CWxVariant*)((nint)rToCompare + 8));
    }
    /// <summary>
    /// Orders by key, then, when keytype bit 0x800000 is set, by the unsigned folder number at
    /// offset 24, then by the unsigned entry number at offset 28. Example: with equal keys and the
    /// flag set, folders 3 and 7 return -1 whatever the entries.
    /// </summary>
    public static unsafe int CompareEntries(CFolderIndex* self, uint keytype, CFolderIndex* rToCompare) {
        int result = CompareKeys(self, keytype, rToCompare);
        if (result == 0) {
            uint otherEntry;
            uint entry;
            if ((keytype & 8388608u) != 0u) {
                uint otherFolder;
                uint folder = (uint)(*(int*)((nint)self + 24));
                otherFolder = (uint)(*(int*)((nint)rToCompare + 24));
                if (folder != otherFolder) {
                    int folderOrder = 1;
                    if (folder <= otherFolder) {
                        folderOrder = -folderOrder;
                    }
                    return folderOrder;
                }
            }
            entry = (uint)(*(int*)((nint)self + 28));
            otherEntry = (uint)(*(int*)((nint)rToCompare + 28));
            if (entry == otherEntry) {
                result = 0;
            } else {
                int entryOrder = 1;
                if (entry <= otherEntry) {
                    entryOrder = -entryOrder;
                }
                result = entryOrder;
            }
        }
        return result;
    }
    /// <summary>
    /// Unless keytype bit 0x4000000 is set, a presence byte precedes the value. A zero byte leaves
    /// the key variant cleared with itp and consumes only that byte. Otherwise TableUnpackVariant
    /// decodes the value using the low 17 bits of keytype and the flag byte at offset 36.
    /// </summary>
    public static unsafe byte* UnpackFolderIndex(CFolderIndex* self, uint keytype, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bVariableEncode, byte* pabyBuffer, byte* pabyBufferEnd) {
        bool isNull = false;
        if ((keytype & 67108864u) == 0u) {
            byte present = *pabyBuffer;
            pabyBuffer = (byte*)((nint)pabyBuffer + 1);
            isNull = present == 0;
        }
        if (isNull) {
            itp((tagVARIANT*)((nint)self + 8));
            return pabyBuffer;
        }
        return TableUnpackVariant((tagVARIANT*)((nint)self + 8), keytype & 131071u, bVariableEncode, *(byte*)((nint)self + 36) != 0, pabyBuffer, pabyBufferEnd);
    }
    /// <summary>
    /// Copies the key variant through itp and ito, then the three integers at offsets 24, 28 and
    /// 32.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe void CopyFolderIndex(CFolderIndex* self, CFolderIndex* rToCopy) {
        CFolderIndex* variant = (CFolderIndex*)((nint)self + 8);
        itp((tagVARIANT*)variant);
        ito((tagVARIANT*)variant, (tagVARIANT*)((nint)rToCopy + 8));
        *(int*)((nint)self + 24) = *(int*)((nint)rToCopy + 24);
        *(int*)((nint)self + 28) = *(int*)((nint)rToCopy + 28);
        *(int*)((nint)self + 32) = *(int*)((nint)rToCopy + 32);
    }
    /// <summary>
    /// True when the test key sorts before the reference, or equals it and bIncludeReferenceItem is
    /// set. Only keys are compared here, not folder or entry numbers.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static unsafe bool IsLessThan(CFolderIndex* rTestItem, CFolderIndex* rReferenceItem, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bIncludeReferenceItem, uint keytype) {
        int comparison = CompareKeys(rTestItem, keytype, rReferenceItem);
        return comparison < 0 || (bIncludeReferenceItem && comparison == 0);
    }
    /// <summary>
    /// Mirror of IsLessThan: true when the test key sorts after the reference, or equals it and
    /// inclusion is requested.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    public static unsafe bool IsGreaterThan(CFolderIndex* rTestItem, CFolderIndex* rReferenceItem, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bIncludeReferenceItem, uint keytype) {
        int comparison = CompareKeys(rTestItem, keytype, rReferenceItem);
        return comparison > 0 || (bIncludeReferenceItem && comparison == 0);
    }
    public static unsafe WXINTERFACEMAPENTRY* GetIndexerInterfaceMap(CIndexer* self) {
        return ezy();
    }
    /// <summary>
    /// fdc runs on the new cursor before evb runs on the slot at offset 12 and the pointer is
    /// stored. The index type goes to offset 16, the folder id to 20 and the entry number to 24.
    /// </summary>
    public static unsafe void InitializeIndexer(CIndexer* self, IWxBTreeCursor* pBTree, uint indextype, uint unEntry, uint idFolder) {
        CIndexer* cursorHolder = (CIndexer*)((nint)self + 12);
        fdc(pBTree);
        evb((pf*)cursorHolder);
        *(int*)cursorHolder = pBTree;
        *(int*)((nint)self + 16) = (int)indextype;
        *(int*)((nint)self + 20) = (int)idFolder;
        *(int*)((nint)self + 24) = (int)unEntry;
    }
    /// <summary>
    /// Passes _AddIndex the fields at offsets 4 and 8, the index type from 16, and the cursor
    /// pointer from 12 as a 32-bit value. RemoveIndexEntry passes _RemoveIndex the same arguments.
    /// </summary>
    public static unsafe int AddIndexEntry(CIndexer* self, CWxVariant* rvtValue) {
        return _AddIndex(*(int*)((nint)self + 4), (uint)(*(int*)((nint)self + 8)), rvtValue, (uint)(*(int*)((nint)self + 16)), (uint)(*(int*)((nint)self + 12)));
    }
    public static unsafe int RemoveIndexEntry(CIndexer* self, CWxVariant* rvtValue) {
        return _RemoveIndex(*(int*)((nint)self + 4), (uint)(*(int*)((nint)self + 8)), rvtValue, (uint)(*(int*)((nint)self + 16)), (uint)(*(int*)((nint)self + 12)));
    }
    public static unsafe void DestructQr(qr* self) {
        fdf((rf*)self);
    }
    public static unsafe void DestructQx(qx* self) {
        fdi((rg*)self);
    }
    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe fy* ConstructFileHolder(fy* self) {
        *(int*)self = 0;
        return self;
    }
    /// <summary>
    /// The slot is zeroed before ent runs on it, so ent sees an empty slot rather than leftover
    /// memory. ens runs on handle before it is stored.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe fy* ConstructFileHolder(fy* self, Stm.IFile* handle) {
        *(int*)self = 0;
        ens(handle);
        ent((fz*)self);
        *(int*)self = handle;
        return self;
    }
    public static unsafe Stm.IFile* GetFile(fy* self) {
        return *(int*)self;
    }
    public static unsafe Stm.IFile* ToFile(fy* self) {
        return *(int*)self;
    }
    /// <summary>
    /// Runs ent on the slot and returns its address, so a caller can write a new file pointer
    /// straight into it.
    /// </summary>
    public static unsafe Stm.IFile** ReleaseAndGetAddress(fz* self) {
        ent(self);
        return (Stm.IFile**)self;
    }
    /// <summary>
    /// The end address is the base plus count times 4, with the count at offset 8. ets inserts one
    /// copy of rValue there.
    /// </summary>
    public static unsafe uint* AppendUInt32(ou* self, uint* rValue) {
        int end = *(int*)((nint)self + 8) * 4 + *(int*)self;
        return ets(self, end, rValue, 1);
    }
    /// <summary>
    /// The same append with 16-byte elements, through ecx.
    /// </summary>
    public static unsafe CWxVariant* AppendVariant(jj* self, CWxVariant* rValue) {
        int end = *(int*)((nint)self + 8) * 16 + *(int*)self;
        return ecx(self, end, rValue, 1);
    }
    public static unsafe WXINTERFACEMAPENTRY* GetMqInterfaceMap(mq* self) {
        return fdk();
    }
    public static unsafe void DestructPq(pq* self) {
        fda(self);
    }
    public static unsafe IWxBTreeCursor* GetBTreeCursor(ol* self) {
        return *(int*)self;
    }
    public static unsafe void DestructQp(qp* self) {
        fdd(self);
    }
    /// <summary>
    /// Only the fields at offsets 4 and 8 are taken from r. Offsets 0, 12 and 16 start at zero in
    /// the copy.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe Prs.jr* CopyJr(Prs.jr* self, Prs.jr* r) {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = *(int*)((nint)r + 4);
        *(int*)((nint)self + 8) = *(int*)((nint)r + 8);
        *(int*)((nint)self + 12) = 0;
        *(int*)((nint)self + 16) = 0;
        return self;
    }
    public static unsafe void DestructQt(qt* self) {
        fdg(self);
    }
    public static unsafe void DestructQu(qu* self) {
        ClearPoArray(self);
    }
    /// <summary>
    /// InsertPo at the end position can grow and move the block, so the returned pointer is the one
    /// to use.
    /// </summary>
    public static unsafe po* AppendPo(qu* self, po* rValue) {
        int end = *(int*)((nint)self + 8) * 4 + *(int*)self;
        return InsertPo(self, (po*)end, rValue, 1);
    }
    public static unsafe void DestructRe(re* self) {
        fdj(self);
    }
    public static unsafe dn* CopyString(dn* self, dn* result) {
        dqs(result, *(int*)self, eib(self));
        return result;
    }
    public static unsafe dq* CopyWideString(dq* self, dq* result) {
        dqt(result, *(int*)self, ebn(self));
        return result;
    }
    public static unsafe void DestructNc(nc* self) {
        fdm((nd*)self);
    }
    /// <summary>
    /// dwr runs on the incoming handle before dws runs on the slot self holds, and only then is the
    /// handle stored.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public static unsafe hb* AssignHb(hb* self, hb* r) {
        dwr(*(int*)r);
        int handle = *(int*)r;
        dws((hn*)self);
        *(int*)self = handle;
        return self;
    }
    /// <summary>
    /// With no block, nothing happens. Otherwise each of the count elements is destroyed, the block
    /// is freed through FreePoBlock, and the pointer is nulled.
    /// </summary>
    public static unsafe void ClearPoArray(qu* self) {
        uint items = (uint)(*(int*)self);
        if (items != 0u) {
            DestructPoRange((po*)items, *(int*)((nint)self + 8));
            FreePoBlock((po*)*(int*)self);
            *(int*)self = 0;
        }
    }
    /// <summary>
    /// Runs DestructPo on n four-byte elements in ascending order. When n is zero or less, nothing
    /// happens.
    /// </summary>
    public static unsafe void DestructPoRange(po* p, int n) {
        if (n > 0) {
            uint remaining = (uint)n;
            do {
                po* item = p;
                p = (po*)((nint)p + 4);
                DestructPo(item);
                remaining = remaining - 1u;
            } while (remaining > 0u);
        }
    }
    public static unsafe void FreePoBlock(po* p) {
        po* block = p;
        if (((nint)p & 4) != 0) {
            block = (po*)((nint)p - 4);
        }
        ivf((void*)block, 0);
    }
    /// <summary>
    /// The index is taken before GrowPoArray because that call can move the array to a new block.
    /// That is why position and the return value are rebuilt from the stored base. Example: with 3
    /// elements, index 1 and nRepeat 2, capacity becomes 16, elements 1 and 2 move to slots 3 and
    /// 4, slots 1 and 2 get copies, and the count becomes 5.
    /// </summary>
    public static unsafe po* InsertPo(qu* self, po* it, po* rValue, int nRepeat) {
        po* position;
        int items;
        int index = (int)((nint)it - *(int*)self >> 2);
        GrowPoArray(self, nRepeat + *(int*)((nint)self + 8));
        items = *(int*)self;
        position = index * 4 + items;
        // Moves the tail right by nRepeat slots. The byte count is (count - index) * 4, and
        // memmove handles the overlap.
        memmove((void*)(nRepeat * 4 + (nint)position), (void*)position, (uint)(int)((*(int*)((nint)self + 8) << 2) - (nint)position + items >> 2 << 2));
        ConstructPoRange(position, rValue, nRepeat);
        *(int*)((nint)self + 8) = *(int*)((nint)self + 8) + nRepeat;
        return index * 4 + *(int*)self;
    }
    /// <summary>
    /// fea runs on the object itself first, then the members at offsets 24, 56 and 44, in that
    /// order.
    /// </summary>
    public static unsafe void DestructNd(nd* self) {
        fea(self);
        feb((nj*)((nint)self + 24));
        fee((ni*)((nint)self + 56));
        fec((nh*)((nint)self + 44));
    }
    public static unsafe void DestructNi(ni* self) {
        ClearNi(self);
    }
    /// <summary>
    /// Builds n copies of r in consecutive four-byte slots with ewk and returns the first slot. If
    /// ewk throws, the finally block passes that slot to delete before the exception continues.
    /// </summary>
    public static unsafe po* ConstructPoRange(po* pDst, po* r, int n) {
        uint remaining;
        po* start = pDst;
        if (n > 0) {
            remaining = (uint)n;
            do {
                po* item = pDst;
                pDst = (po*)((nint)pDst + 4);
                if (item != null) {
                    bool constructed = false;
                    try {
                        ewk(item, r);
                        constructed = true;
                    } finally {
                        if (!constructed) {
                            delete((void*)item, (void*)item);
                        }
                    }
                }
                remaining = remaining - 1u;
            } while (remaining > 0u);
        }
        return start;
    }
    /// <summary>
    /// Reallocates only when there is no block or nLen exceeds the capacity at offset 4. The new
    /// capacity is the smallest power of two of at least 16 that is greater than max(nLen, count).
    /// nLen &gt;&gt; 4 is reduced to its bit length b, and the capacity is 1 &lt;&lt; (b + 4).
    /// Example: 5 gives 16, 16 gives 32, and 31 gives 32.
    /// </summary>
    public static unsafe void GrowPoArray(qu* self, int nLen) {
        if (*(int*)self == 0 || nLen > *(int*)((nint)self + 4)) {
            int bits;
            uint oldItems;
            po* newItems;
            int size = *(int*)((nint)self + 8);
            if (nLen <= size) {
                nLen = size;
            }
            nLen = nLen >> 4;
            bits = 0;
            if (nLen != 0) {
                do {
                    nLen = nLen >> 1;
                    bits = bits + 1;
                } while (nLen != 0);
            }
            nLen = 1 << bits + 4;
            newItems = (po*)ive((uint)(nLen << 2), 0);
            // Only the count of elements is copied, as raw bytes. The old block is then freed with
            // FreePoBlock and replaced by the new one.
            memcpy((void*)newItems, *(int*)self, (uint)(*(int*)((nint)self + 8) << 2));
            oldItems = (uint)(*(int*)self);
            if (oldItems != 0u) {
                FreePoBlock((po*)oldItems);
            }
            *(int*)self = newItems;
            *(int*)((nint)self + 4) = nLen;
        }
    }
    /// <summary>
    /// With no pointer, nothing happens. Otherwise fei runs on the items and the pointer is nulled.
    /// </summary>
    public static unsafe void ClearNi(ni* self) {
        uint items = (uint)(*(int*)self);
        if (items != 0u) {
            fei(items);
            *(int*)self = 0;
        }
    }
}
