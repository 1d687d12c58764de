/*
 * Reads and updates a native buffered stream through raw fields at fixed byte offsets. GetBuffer
 * returns the 32-bit values at offsets 44 and 40 as a pointer pair, or two nulls when offset 44
 * holds zero, and SetWritten stores a new value at offset 44.
 */
using System.Runtime.CompilerServices;

internal partial class Module
{
    public static unsafe short IsEndOfStream(Stm.CBufferedStream* stream)
    {
        short result;
        // Returns 1 only when the byte at offset 36 is nonzero and the value at offset 28 has
        // reached the value at offset 32.
        if (*((byte*)stream + 36) != 0 && *(uint*)((byte*)stream + 28) >= *(uint*)((byte*)stream + 32)) {
            result = 1;
        } else {
            result = 0;
        }
        return result;
    }

    public static unsafe void GetBuffer(Stm.CBufferedStream* stream, void** ppvData, void** ppvEnd)
    {
        uint start = *(uint*)((byte*)stream + 44);
        if (start == 0) {
            *ppvData = null;
            *ppvEnd = null;
        } else {
            *ppvData = (void*)start;
            *ppvEnd = (void*)*(uint*)((byte*)stream + 40);
        }
    }

    public static unsafe void SetWritten(Stm.CBufferedStream* stream, void* pvEndOfWritten)
    {
        uint start = *(uint*)((byte*)stream + 44);
        uint end = *(uint*)((byte*)stream + 40);
        uint written = (uint)pvEndOfWritten;
        // A pointer inside the range is stored as given. One past the end is clamped: start 100,
        // end 200 and written 250 stores 200. One below start changes nothing.
        if (written >= start && written <= end) {
            *(uint*)((byte*)stream + 44) = written;
        } else if (written >= end) {
            *(uint*)((byte*)stream + 44) = end;
        }
    }
}
