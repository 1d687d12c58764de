/*
 * Describes a flag with a type name, two icon indices, a checked state and foreground and
 * background colours. Save writes one flag element whose attributes Load reads back in any order,
 * so a saved flag can be restored from XML. The copy constructor and Clone both produce a separate
 * Flag holding the same six values.
 */
using System;
using System.Drawing;
using System.Xml;
using System.Globalization;

namespace Garviria.Ink.Scribble
{

    public class Flag : ICloneable
    {
        // name of this flag (e.g. "email", "todo", "call", etc.)
        private string fType;
        /// <summary>
        /// Default for both icon fields, so a flag built with the parameterless constructor has
        /// equal indices and reports IsCheckable as false.
        /// </summary>
        public const int NoImage = 80;
        private int fIconIndex = NoImage;
        private int fCheckedIconIndex = NoImage;
        private bool fChecked;
        private Color fForeColor;
        private Color fBackColor;

        // Default constructor
        public Flag() { }

        /// <summary>
        /// Stores all six values as given, with no validation of the icon indices.
        /// </summary>
        public Flag(string type, int iconIndex, int checkedIconIndex, bool check, Color foreColor, Color backColor)
        {
            fType = type;
            fIconIndex = iconIndex;
            fCheckedIconIndex = checkedIconIndex;
            fChecked = check;
            fForeColor = foreColor;
            fBackColor = backColor;
        }

        /// <summary>
        /// Copies each value through the source's properties; a null source throws
        /// NullReferenceException on the first access.
        /// </summary>
        public Flag(Flag flag)
        {
            fType = flag.TypeName; fIconIndex = flag.IconIndex;
            fCheckedIconIndex = flag.CheckedIconIndex;
            fChecked = flag.Checked;
            fForeColor = flag.ForeColor;
            fBackColor = flag.BackColor;
        }

        public string TypeName
        {
            get { return fType; }
            set { fType = value; }
        }

        public int IconIndex
        {
            get { return fIconIndex; }
            set { fIconIndex = value; }
        }

        public int CheckedIconIndex
        {
            get { return fCheckedIconIndex; }
            set { fCheckedIconIndex = value; }
        }

        // whether it is shown (ckecked)
        public bool Checked
        {
            get { return fChecked; }
            set { fChecked = value; }
        }

        // if the icon can change (the CheckedIconIndex differs from the IconIndex)
        public bool IsCheckable
        {
            // For example, indices 3 and 4 give true, while two equal indices, as with both left
            // at NoImage, give false.
            get { return (fIconIndex != fCheckedIconIndex); }
        }

        public Color ForeColor
        {
            get { return fForeColor; }
            set { fForeColor = value; }
        }

        public Color BackColor
        {
            get { return fBackColor; }
            set { fBackColor = value; }
        }

        // Save flag to XML file
        internal void Save(XmlWriter writer)
        {
            writer.WriteStartElement("flag");

            writer.WriteAttributeString("type", TypeName);

            writer.WriteAttributeString("iconindex", IconIndex.ToString(CultureInfo.InvariantCulture));
            writer.WriteAttributeString("checkediconindex", CheckedIconIndex.ToString(CultureInfo.InvariantCulture));

            // Boolean.ToString writes True or False, which bool.Parse in Load accepts back.
            writer.WriteAttributeString("checked", Checked.ToString());

            // ColorTranslator.ToHtml writes a known colour by name and other colours as a #RRGGBB
            // string; FromHtml in Load parses either form.
            writer.WriteAttributeString("backcolor", System.Drawing.ColorTranslator.ToHtml(BackColor));
            writer.WriteAttributeString("forecolor", System.Drawing.ColorTranslator.ToHtml(ForeColor));

            writer.WriteEndElement();
        }

        /// <summary>
        /// Expects the reader on a flag element. Attributes it does not recognise are skipped, and
        /// missing ones keep the parameterless defaults. A malformed number or boolean makes
        /// int.Parse or bool.Parse throw FormatException.
        /// </summary>
        internal static Flag Load(XmlReader xml)
        {
            Flag flag = new Flag();

            while (xml.MoveToNextAttribute())
            {
                switch (xml.Name)
                {
                    case "type":
                        flag.TypeName = xml.Value; break;
                    case "iconindex":
                        flag.IconIndex = int.Parse(xml.Value, CultureInfo.InvariantCulture); break;
                    case "checkediconindex":
                        flag.CheckedIconIndex = int.Parse(xml.Value, CultureInfo.InvariantCulture); break;
                    case "checked":
                        flag.Checked = bool.Parse(xml.Value); break;
                    case "backcolor":
                        flag.BackColor = ColorTranslator.FromHtml(xml.Value); break;
                    case "forecolor":
                        flag.ForeColor = ColorTranslator.FromHtml(xml.Value); break;
                }
            }

            // Moves off the attribute nodes to the node that follows, so the caller's read loop
            // continues from there.
            xml.Read();

            return flag;
        }

        public Object Clone()
        {
            // Builds a new Flag from the current values; Color is a value type and strings are
            // immutable, so changing the copy never alters the original.
            return new Flag(TypeName, IconIndex, CheckedIconIndex, Checked, ForeColor, BackColor);
        }


    }
}
