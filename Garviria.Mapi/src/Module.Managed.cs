using System;
using System.Text;

using Garviria.Data;
using Garviria.Mapi;

// Module's helper that turns a MAPI property problem array into a MapiException.
internal static unsafe partial class Module
{
    /// <summary>
    /// Builds one line per failed property and always throws, even when the array is empty. In that
    /// case the message has only its header.
    /// </summary>
    public static void ThrowPropProblems(FieldMap pFieldMap, _SPropProblemArray* pSPropProblemArray, string operation)
    {
        _SPropProblemArray* entry;

        StringBuilder message = new StringBuilder();
        message.AppendFormat("MAPI SetProps ({0}) had problems with the following properties:\r\n", operation);
        uint index = 0;

        // The first 32-bit value is the entry count. Entries begin at byte 8 and are 12 bytes
        // apart; each one holds a property tag at offset 0 and an error code at offset 4. For
        // example, entry 2 starts at byte 8 + 2*12 = 32.
        if (0 < (uint)*(int*)pSPropProblemArray)
        {
            entry = (_SPropProblemArray*) ((IntPtr)pSPropProblemArray + 8);
            do
            {
                // Properties with a known field are reported by name. Any other property falls
                // back to its hex tag so that it is still listed.
                FieldId fieldId = pFieldMap.PropTagToFieldId((uint)*(int*)entry);
                if (fieldId != null)
                {
                    message.AppendFormat("{0}: 0x{1:X8}\r\n", fieldId.Name, *(int*)(((IntPtr)(entry) + 4)));
                }
                else
                {
                    message.AppendFormat("mapi:proptag_{0:X8}: 0x{1:X8}\r\n", *(uint*)entry, *(int*)((IntPtr)(entry) + 4));
                }

                index++;
                entry = (_SPropProblemArray*)((IntPtr)entry + 0xc);
            }
            while ( index < (uint)*(int*)pSPropProblemArray);
        }

        throw new MapiException(message.ToString(), 0x80004005);
    }
}
