/*
 * Attribute that names a MAPI named property by namespace GUID plus either a string name or a
 * numeric id, together with a property type. Only one form is active at a time: setting Id drops
 * the name, and setting Name zeroes the id. ToString builds a dot-separated text key and escapes
 * the name with EncodeName. DecodeName reverses that escaping. Equals and GetHashCode follow the
 * active form and ignore the property type.
 */
using System;
using System.Text;
using System.Globalization;

namespace Garviria.Mapi
{
    internal class MapiNamedPropertyAttribute : Attribute
    {
        Guid fNamespace;
        /// <summary>
        /// A non-null fName means the string form, with fId held at zero. A null fName means the
        /// numeric form.
        /// </summary>
        string fName;
        uint fId;
        /// <summary>
        /// Appears in ToString but not in Equals or GetHashCode, so two attributes that differ only
        /// in this type compare equal.
        /// </summary>
        ushort fPropType;

        /// <summary>
        /// Copies runs of letters and digits unchanged and turns every other character into its hex
        /// code between underscores: two digits below 256 and four digits otherwise. For example,
        /// "Due Date" becomes "Due_20_Date" and "x_y" becomes "x_5F_y". Because the underscore
        /// itself is escaped, the output can be decoded without ambiguity.
        /// </summary>
        static string EncodeName(string name)
        {
            StringBuilder encoded = new StringBuilder();
            uint c;
            int start;
            int end;

            end = name.Length;
            start = 0;

            // An empty name skips the loop and yields an empty string.
            if (start < end)
            {
                do
                {
                    int last = start;

                    if (start >= end)
                    {
                        break;
                    }

                    // The inner loops check for the end of the string on their own, because the
                    // outer do-while only tests after a full pass.
                    while (Char.IsLetterOrDigit(name, start))
                    {
                        start++;
                        if (start >= end)
                        {
                            break;
                        }
                    }

                    if (last < start)
                    {
                        encoded.Append(name, last, start - last);
                    }

                    if (start >= end)
                    {
                        break;
                    }

                    while (!Char.IsLetterOrDigit(name, start))
                    {
                        c = name[start];
                        start++;

                        if (c < 256)
                        {
                            encoded.AppendFormat("_{0:X2}_", c);
                        }
                        else
                        {
                            encoded.AppendFormat("_{0:X4}_", c);
                        }

                        if (start >= end)
                        {
                            break;
                        }
                    }
                }
                while (start < end);
            }

            return encoded.ToString();
        }

        /// <summary>
        /// Reverses EncodeName: plain text up to an underscore is copied, and each hex run wrapped
        /// in underscores becomes one character. For example, "a_20__41_" gives "a A".
        /// </summary>
        static string DecodeName(string name)
        {
            StringBuilder decoded = new StringBuilder();
            uint c;
            int start;
            int end;

            end = name.Length;
            start = 0;

            if (start < end)
            {
                do
                {
                    int last = start;

                    if (start >= end)
                    {
                        break;
                    }

                    while (name[start] != '_')
                    {
                        start++;
                        if (start >= end)
                        {
                            break;
                        }
                    }

                    if (last < start)
                    {
                        decoded.Append(name, last, start - last);
                    }

                    if (start >= end)
                    {
                        break;
                    }

                    // Adjacent escapes are read here one after another without going back to plain
                    // copying.
                    while (name[start] == '_')
                    {
                        int first;

                        start++;
                        first = start;

                        if (start < end)
                        {
                            while (name[start] != '_')
                            {
                                start++;
                                if (start >= end)
                                {
                                    break;
                                }
                            }
                        }

                        // An empty run such as "__" makes uint.Parse throw FormatException. A run
                        // with no closing underscore is read to the end of the string, so "a_20"
                        // still gives "a ".
                        c = uint.Parse(name.Substring(first, start - first), NumberStyles.HexNumber);
                        decoded.Append((char)c);

                        start++;
                        if (start >= end)
                        {
                            break;
                        }
                    }
                }
                while (start < end);
            }

            return decoded.ToString();
        }

        public MapiNamedPropertyAttribute(Guid nameSpace, string name, ushort propType)
        {
            fNamespace = nameSpace;
            fName = name;
            fId = 0;
            fPropType = propType;
        }

        public MapiNamedPropertyAttribute(Guid nameSpace, uint id, ushort propType)
        {
            fNamespace = nameSpace;
            fName = null;
            fId = id;
            fPropType = propType;
        }

        public bool IsId
        {
            get
            {
                return (fName == null);
            }
        }

        public bool IsName
        {
            get
            {
                return (fName != null);
            }
        }

        public Guid Namespace
        {
            get
            {
                return fNamespace;
            }
            set
            {
                fNamespace = value;
            }
        }

        public uint Id
        {
            get
            {
                return fId;
            }
            set
            {
                // Setting Id switches to the numeric form by discarding any name.
                fName = null;
                fId = value;
            }
        }

        public string Name
        {
            get
            {
                return fName;
            }
            set
            {
                // The id is zeroed first, so setting Name to null leaves the numeric form with id
                // 0.
                fId = 0;
                fName = value;
            }
        }

        public ushort PropType
        {
            get
            {
                return fPropType;
            }
            set
            {
                fPropType = value;
            }
        }

        public override string ToString()
        {
            if (fName == null)
            {
                // For example, id 0x8005 gives "id.<guid>.00008005.<type>", with the GUID in
                // hyphenated D format.
                return string.Format("id.{0:D}.{1:X8}.{2}", fNamespace, fId, MapiFields.StringFromPropType(fPropType));
            }
            else
            {
                // The name goes through EncodeName, so dots or spaces in it cannot blur the
                // dot-separated parts.
                return string.Format("string.{0:D}.{1}.{2}", fNamespace, EncodeName(fName), MapiFields.StringFromPropType(fPropType));
            }
        }

        public override int GetHashCode()
        {
            if (fName == null)
            {
                // The hash mirrors Equals: namespace and id here, name and namespace in the other
                // branch.
                return fNamespace.GetHashCode() ^ (int)fId;
            }
            else
            {
                return fName.GetHashCode() ^ fNamespace.GetHashCode();
            }
        }

        public override bool Equals(object obj)
        {
            MapiNamedPropertyAttribute other = obj as MapiNamedPropertyAttribute;

            if (other == null)
            {
                return false;
            }

            if (fNamespace != other.fNamespace)
            {
                return false;
            }

            if (fName == null)
            {
                return ((other.fName == null) && (fId == other.fId));
            }
            else
            {
                // Names compare ordinally and case-sensitively, and a named attribute never equals
                // a numeric one.
                return (other.fName != null && fName.Equals(other.fName));
            }
        }
    }
}
