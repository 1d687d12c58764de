using System;
using System.Collections;
using System.Drawing;

namespace Garviria.Ink
{
    /// <summary>
    /// Represents an index into a collection of items
    /// </summary>
    public struct TextIndex
    {
        /// <summary>
        /// Position of the item within its owning collection.
        /// </summary>
        private int fIndex;
        /// <summary>
        /// Position inside the item identified by fIndex.
        /// </summary>
        private int fOffset;

        /// <summary>
        /// Creates a TextIndex
        /// </summary>
        public TextIndex(int index, int offset)
        {
            fIndex = index;
            fOffset = offset;
        }

        /// <summary>
        /// Index of an item inside a collection of items
        /// </summary>
        public int Index
        {
            get
            {
                return fIndex;
            }
            set {
                fIndex = value;
            }
        }

        /// <summary>
        /// Offset inside the item
        /// </summary>
        public int Offset
        {
            get
            {
                return fOffset;
            }
            set
            {
                fOffset = value;
            }
        }
    }

    /// <summary>
    /// A span of text given as a start cursor and a character count. Two ranges are equal only when
    /// both cursor and length match.
    /// </summary>
    public struct CursorRange
    {
        private int fCursor;
        private int fLength;

        public CursorRange(int cursor, int length)
        {
            fCursor = cursor;
            fLength = length;
        }

        public int Cursor
        {
            get
            {
                return fCursor;
            }
            set
            {
                fCursor = value;
            }
        }

        public int Length
        {
            get
            {
                return fLength;
            }
            set
            {
                fLength = value;
            }
        }

        /// <summary>
        /// Value equality on both fields. Boxed objects of any other type, and null, compare
        /// unequal.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj is CursorRange)
            {
                CursorRange t = (CursorRange)obj;
                return t.fCursor == fCursor && t.fLength == fLength;
            }
            return false;
        }

        /// <summary>
        /// Routes through Equals so that == and Equals always agree for CursorRange.
        /// </summary>
        public static bool operator ==(CursorRange a, CursorRange b)
        {
            return a.Equals(b);
        }

        public static bool operator !=(CursorRange a, CursorRange b)
        {
            return !a.Equals(b);
        }

        /// <summary>
        /// Equal ranges always hash alike, as Equals requires. Packs cursor into the upper 16 bits
        /// and ORs in length; for example, cursor 2 and length 5 give (2 &lt;&lt; 16) | 5 = 131077.
        /// A length of 65536 or more, or a negative one, overlaps the cursor bits, so different
        /// ranges can then share a hash.
        /// </summary>
        public override int GetHashCode()
        {
            return (fCursor << 16) | fLength;
        }
    }

    /// <summary>
    /// Attributes for a range of text
    /// </summary>
    public struct TextAttributes
    {
        /// <summary>
        /// Share of a total line spacing placed above the baseline. The rest goes below it.
        /// </summary>
        internal const float LineSpacingAscentPercent = .75f;
        /// <summary>
        /// Matches 1 - LineSpacingAscentPercent. The code derives the descent by subtraction rather
        /// than from this constant.
        /// </summary>
        internal const float LineSpacingDescentPercent = .25f;

        /// <summary>
        /// Stored as a reference, so attributes built from a prototype share the same Font
        /// instance.
        /// </summary>
        private Font fFont; 
        private Color fColor;
        private string fLink;
        private Baseline fBaseline;
        private Alignment fAlignment;
        private ListFormat fListFormat;
        private int fLineSpacingAscent;
        private int fLineSpacingDescent;

        /// <summary>
        /// Creates a new TextAttributes based upon prototype but with a different font
        /// </summary>
        /// <param name="prototype">The base attributes to copy</param>
        /// <param name="font">The font to use</param>
        public TextAttributes(TextAttributes prototype, Font font)
            : this(font, prototype.Color, prototype.Link, prototype.Baseline, prototype.Alignment, prototype.ListFormat, prototype.LineSpacingAscent, prototype.LineSpacingDescent)
        {
        }

        /// <summary>
        /// Creates a new TextAttributes based upon prototype but with a different font and color
        /// </summary>
        /// <param name="prototype">The base attributes to copy</param>
        /// <param name="font">The font to use</param>
        /// <param name="color">The color to use</param>
        public TextAttributes(TextAttributes prototype, Font font, Color color)
            : this(font, color, prototype.Link, prototype.Baseline, prototype.Alignment, prototype.ListFormat, prototype.LineSpacingAscent, prototype.LineSpacingDescent)
        {
        }

        /// <summary>
        /// Creates a new TextAttributes based upon default attributes but with a different font
        /// </summary>
        /// <param name="font">The font to use</param>
        public TextAttributes(Font font)
            : this(Default, font)
        {
        }

        /// <summary>
        /// Creates a new TextAttributes based upon default attributes but with a different font and color
        /// </summary>
        /// <param name="font">The font to use</param>
        /// <param name="color">The color to use</param>
        public TextAttributes(Font font, Color color)
            : this(Default, font, color)
        {
        }

        /// <summary>
        /// Creates a new TextAttributes with explicitly specified values.
        /// Line spacing is split into ascent (75%) and descent (25%).
        /// </summary>
        public TextAttributes(Font font, Color color, string link, Baseline baseline, Alignment alignment, ListFormat listFormat, int lineSpacing)
            : this(font, color, link, baseline, alignment, listFormat, (int)(lineSpacing * LineSpacingAscentPercent), lineSpacing - (int)(lineSpacing * LineSpacingAscentPercent))
        {
        }

        /// <summary>
        /// Creates a new TextAttributes with explicitly specified values
        /// </summary>
        public TextAttributes(Font font, Color color, string link, Baseline baseline, Alignment alignment, ListFormat listFormat, int lineSpacingAscent, int lineSpacingDescent)
        {
            // All eight values are stored as given; only a null link is changed.
            fFont = font;
            fColor = color;
            fLink = link;
            // A null link is stored as an empty string, so Link never returns null from this
            // constructor.
            if (link == null)
            {
                fLink = string.Empty;
            }
            fBaseline = baseline;
            fAlignment = alignment;
            fListFormat = listFormat;
            fLineSpacingAscent = lineSpacingAscent;
            fLineSpacingDescent = lineSpacingDescent;
        }

        /// <summary>
        /// Gets a TextAttributes object that represents common document defaults
        /// </summary>
        public static TextAttributes Default
        {
            get
            {
                // Builds a new Font on every read, so each call returns a distinct Font instance.
                // Zero ascent and descent make LineSpacing 0.
                return new TextAttributes(new Font("Tahoma", 10f, GraphicsUnit.Point), Color.FromKnownColor(KnownColor.Black), null, Baseline.Normal, Alignment.Left, ListFormat.None, 0, 0);
            }
        }

        /// <summary>
        /// Gets or sets the font to render the text in
        /// </summary>
        public Font Font
        {
            get
            {
                return fFont;
            }

            set
            {
                fFont = value;
            }
        }

        /// <summary>
        /// Gets or sets the color to render the text in
        /// </summary>
        public Color Color
        {
            get
            {
                return fColor;
            }

            set
            {
                fColor = value;
            }
        }

        /// <summary>
        /// Get or sets the hyperlink for the text (if any)
        /// </summary>
        public string Link
        {
            get
            {
                return fLink;
            }
            set 
            {
                fLink = value;
                // Same normalisation as the constructor: a null link is stored as an empty string.
                if (value == null)
                {
                    fLink = string.Empty;
                }
            }
        }

        /// <summary>
        /// Gets or sets the baseline location of the text (normal, super, sub)
        /// </summary>
        public Baseline Baseline
        {
            get
            {
                return fBaseline;
            }
            set
            {
                fBaseline = value;
            }
        }

        /// <summary>
        /// Gets or sets the alignment of a single paragraph
        /// </summary>
        public Alignment Alignment
        {
            get
            {
                return fAlignment;
            }
            set
            {
                fAlignment = value;
            }
        }

        /// <summary>
        /// Gets or sets the list formatting of a single paragraph
        /// </summary>
        public ListFormat ListFormat
        {
            get
            {
                return fListFormat;
            }
            set
            {
                fListFormat = value;
            }
        }

        /// <summary>
        /// Gets or sets the line spacing of a single paragraph,
        /// divided into a 75% ascent and 25% descent ratio.
        /// </summary>
        public int LineSpacing
        {
            // The total is the sum of the parts, so a LineSpacing set followed by a get returns
            // the same value.
            get
            {
                return fLineSpacingAscent + fLineSpacingDescent;
            }
            set
            {
                // Ascent is truncated toward zero and descent takes the remainder, so the two
                // always add back to value. For example, 10 gives ascent 7 (7.5 truncated) and
                // descent 3.
                fLineSpacingAscent = (int) (value * LineSpacingAscentPercent);
                fLineSpacingDescent = value - fLineSpacingAscent;
            }
        }

        /// <summary>
        /// Gets or sets the vertical space above baseline for a single paragraph (positive numbers).
        /// </summary>
        public int LineSpacingAscent
        {
            get
            {
                return fLineSpacingAscent;
            }
            set
            {
                // Set on its own, this changes LineSpacing without keeping the 75/25 ratio.
                fLineSpacingAscent = value;
            }
        }

        /// <summary>
        /// Gets or sets the vertical space below baseline for a single paragraph (positive numbers).
        /// </summary>
        public int LineSpacingDescent
        {
            get
            {
                return fLineSpacingDescent;
            }
            set
            {
                fLineSpacingDescent = value;
            }
        }
    }

    /// <summary>
    /// A logical representation of a block of raw text.
    /// </summary>
    internal class TextRange
    {
        /// <summary>
        /// Raw text that still carries markup. Length counts these raw characters, markup included.
        /// </summary>
        private string fText;
        private ArrayList fCharacters;
        private ArrayList fParagraphs;

        internal TextRange(string text, ArrayList characters, ArrayList paragraphs) 
        {
            fText = text;
            fCharacters = characters;
            fParagraphs = paragraphs;
        }

        /// <summary>
        /// Length of the raw text, not of PlainText.
        /// </summary>
        internal int Length
        {
            get
            {
                return fText.Length;
            }
        }

        /// <summary>
        /// Raw text, unstripped of markup
        /// </summary>
        internal String RawText
        {
            get
            {
                return fText;
            }
        }

        /// <summary>
        /// Gets the stripped plain text
        /// </summary>
        internal String PlainText
        {
            get
            {
                // Re-strips on every read, so PlainText allocates a new string each time.
                return TextElement.RawTextToPlainText(fText);
            }
        }

        /// <summary>
        /// Gets the character ranges that partition this block, each of
        /// which has its own character attributes
        /// </summary>
        internal ArrayList Characters
        {
            get
            {
                return fCharacters;
            }
        }

        /// <summary>
        /// Gets the paragraphs ranges that cover this block, each of
        /// which has its own paragraph attributes
        /// </summary>
        internal ArrayList Paragraphs
        {
            get
            {
                return fParagraphs;
            }
        }
    }

    internal class CharacterRange 
    {
        /// <summary>
        /// Starts empty so the parameterless constructor yields an empty range rather than null
        /// Characters.
        /// </summary>
        private ArrayList fCharacters = new ArrayList();
        private int fCursor;
        private int fLength;

        internal CharacterRange()
        {
        }

        /// <summary>
        /// Create a new character range
        /// </summary>
        internal CharacterRange(ArrayList characters, int cursor, int length)
        {
            fCharacters = characters;
            fCursor = cursor;
            fLength = length;
        }

        /// <summary>
        /// Gets the inner character collection
        /// </summary>
        internal ArrayList Characters
        {
            get
            {
                return fCharacters;
            }
        }

        /// <summary>
        /// Get the range starting cursor
        /// </summary>
        internal int Cursor
        {
            get
            {
                return fCursor;
            }
        }

        /// <summary>
        /// Gets the range's length
        /// </summary>
        internal int Length
        {
            get
            {
                return fLength;
            }
        }
    }

    internal class ParagraphRange
    {
        /// <summary>
        /// Starts empty so the parameterless constructor yields an empty range rather than null
        /// Paragraphs.
        /// </summary>
        private ArrayList fParagraphs = new ArrayList();
        private int fCursor;
        private int fLength;

        internal ParagraphRange()
        {
        }

        internal ParagraphRange(ArrayList paragraphs, int cursor, int length)
        {
            fParagraphs = paragraphs;
            fCursor = cursor;
            fLength = length;
        }

        /// <summary>
        /// Gets the inner paragraph collection
        /// </summary>
        internal ArrayList Paragraphs
        {
            get
            {
                return fParagraphs;
            }
        }

        /// <summary>
        /// Get the range starting cursor
        /// </summary>
        internal int Cursor
        {
            get
            {
                return fCursor;
            }
        }

        /// <summary>
        /// Gets the range's length
        /// </summary>
        internal int Length
        {
            get
            {
                return fLength;
            }
        }
    }
}
