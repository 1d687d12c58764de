/*
 * Attribute carrying a static MAPI property tag; its text, hash and equality all come from that
 * tag alone.
 */
using System;

namespace Garviria.Mapi
{
    internal class MapiPropertyAttribute : Attribute
    {
        uint fPropTag;

        public MapiPropertyAttribute(uint propTag)
        {
            // Tags with the high bit set are the named-property tags that FieldMap resolves
            // separately, so they are rejected here. For example, 0x8005001F throws.
            if ((propTag & 0x80000000) != 0)
            {
                throw new ArgumentException("Static PropTag must have high bit clear.");
            }

            fPropTag = propTag;
        }

        public uint PropTag
        {
            get
            {
                return fPropTag;
            }
        }

        public override string ToString()
        {
            // The tag is shown as eight hex digits, for example "proptag:0037001F".
            return string.Format("proptag:{0:X8}", fPropTag);
        }

        public override int GetHashCode()
        {
            // The constructor keeps the high bit clear, so this cast never gives a negative hash.
            return (int)fPropTag;
        }

        public override bool Equals(object obj)
        {
            MapiPropertyAttribute other = obj as MapiPropertyAttribute;

            if (other == null)
            {
                return false;
            }

            return this.fPropTag == other.fPropTag;
        }
    }
}
