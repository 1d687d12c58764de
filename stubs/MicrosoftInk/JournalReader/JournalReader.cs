// Stand-in for Microsoft.Ink.JournalReader (Tablet PC SDK): turns a Journal note into its XML form.
// The Journal's binary note format can't be read here; a note already in the Journal XML form is
// passed through as it is.
using System;
using System.IO;

namespace Microsoft.Ink
{
    public sealed class JournalReader
    {
        private JournalReader()
        {
        }

        /// <summary>
        /// The XML form of the Journal note in the stream.
        /// </summary>
        public static Stream ReadFromStream(Stream stream)
        {
            MemoryStream xml = new MemoryStream();
            stream.CopyTo(xml);
            xml.Position = 0;
            int first;
            while ((first = xml.ReadByte()) != -1 && (first == 0xEF || first == 0xBB || first == 0xBF || char.IsWhiteSpace((char)first)))
            {
            }
            if (first != '<')
                throw new NotSupportedException("Only Journal notes in XML form can be read here.");
            xml.Position = 0;
            return xml;
        }
    }
}
