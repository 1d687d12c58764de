/*
 * Removes every occurrence of a given set of characters from a string, and reads a fixed number of
 * ASCII-decoded characters from a stream; the private constructor leaves both as static calls
 * only.
 */
using System;
using System.IO;
using System.Text;
/////////////////////////////////////////////////////////////////////////////
// NAMESPACE
/////////////////////////////////////////////////////////////////////////////
namespace Garviria.Common
{
    /////////////////////////////////////////////////////////////////////////
    // CLASS
    /////////////////////////////////////////////////////////////////////////

    internal class StringTools
    {
        public static string StripChars(string str, char[] strippers)
        {
            // The result can only shrink, so the input length is an upper bound for the capacity.
            StringBuilder buff = new StringBuilder(str.Length);
            char ch;
            bool addChar;

            foreach (char curCh in str)
            {
                ch = curCh;
                addChar = false;

                foreach (char stripper in strippers)
                {
                    if (ch == stripper)
                    {
                        // A match marks the character to be dropped, despite the flag's name; the
                        // first hit ends the inner scan.
                        addChar = true;
                        break;
                    }
                }

                if (!addChar)
                {
                    buff.Append(ch);
                }
            }

            return(buff.ToString());
        }

        public static String ReadAsciiString(Stream stream, int length)
        {
 
            // Read it as ascii...
            BinaryReader rdr = new BinaryReader(stream, System.Text.Encoding.ASCII);
            
            // Read in the exact number of bytes...
            char[] chars = rdr.ReadChars(length);

            // ReadChars returns fewer characters when the stream ends early, so the string may be
            // shorter than length.
            string result = new String(chars);
            
            return result;
        }  

        private StringTools()
        {
        }
    }
}
