/*
 * Holds an editable rich-text block on a page as a raw character buffer plus three run-length
 * lists: formatting runs, paragraphs and laid-out lines. The code keeps each list's lengths adding
 * up to the buffer length, and keeps the buffer ending in a paragraph break. Edits such as Insert,
 * Delete, ShiftColumn or ApplyCharacterRange first splice the runs and paragraphs at the cursor,
 * then splice the buffer, then call Format. Format measures characters through GDI, word-wraps
 * them into lines, stacks paragraphs into side-by-side columns and resizes the bounding box. Draw
 * and the point hit tests replay Format's column-stacking walk, while the caret and box queries
 * read the paragraph boxes and lines Format stored, so all of them depend on the layout from the
 * last Format. Save writes the whole state to XML and the XML constructor rebuilds it, reusing the
 * saved lines only when every list still matches the text length.
 */
namespace Garviria.Ink
{
    using Garviria.Ink.Scribble;
    using Microsoft.Ink;
    using System;
    using System.Collections;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Text;
    using System.Xml;

    using Math = System.Math;

    using Garviria.Common;
    using System.Drawing.Text;
    using System.Web;
    using System.Globalization;


    /// <summary>
    /// Coordinates are layout units, of which Hi2Px treats 2540 as one inch, so 1270 is half an
    /// inch. A cursor is a character offset into fText. Public members lock SyncRoot, while the
    /// private helpers and many internal ones take no lock of their own.
    /// </summary>
    public class TextElement : DrawElement
    {
        /// <summary>
        /// Ends every paragraph, including the one that always closes fText. PlainTextToRawText
        /// maps CR, LF and their pairs onto this character.
        /// </summary>
        public const char ParagraphBreak = '\r';
        /// <summary>
        /// Ends a line without ending the paragraph. Format closes a Line at it, SaveData writes it
        /// as an lb element, and RawTextToPlainText turns it into CRLF just like a paragraph break.
        /// </summary>
        public const char LineBreak = (char)0x0C;

        /// <summary>
        /// Height of the band between the element box's top and the first text row. Format and
        /// every geometry query add it to BoundingBox.Y to find where paragraph rows start.
        /// </summary>
        internal const int HeaderHeight = 317;
        internal const int FooterHeight = 0;

        /// <summary>
        /// Space kept before each column's list margin and text; the matching right margin follows
        /// the text, and every column-offset sum adds both.
        /// </summary>
        internal const int DefaultLeftMargin = 100;
        internal const int DefaultRightMargin = 100;

        /// <summary>
        /// Marker width given to a list paragraph read from XML without a saved listWidth, so its
        /// column margin is non-zero before FormatLists measures the real marker.
        /// </summary>
        internal const int ListWidth = 508;
        /// <summary>
        /// Gap added after the measured marker glyphs in FormatLists, so a marker whose glyphs
        /// measure 400 units gets a ListWidth of 654.
        /// </summary>
        internal const int ListSeparator = 254;
        /// <summary>
        /// Horizontal indent per paragraph Level. A level-2 paragraph starts 2540 units further
        /// right than a level-0 one in the same column.
        /// </summary>
        internal const int IndentWidth = 1270;
        /// <summary>
        /// Inner width given to a newly added column, and the smallest inner width Format allows
        /// for any column after the first.
        /// </summary>
        internal const int ColumnWidth = 5080;
        /// <summary>
        /// Gap between one column's right margin and the next column's left margin.
        /// </summary>
        internal const int Separator = 500;
        /// <summary>
        /// Smallest inner width of column 0, and the floor used by SetColumnWidth and the
        /// BoundingBox setter.
        /// </summary>
        internal const int MinWidth = 1270;
        internal const int PageHorizontalMargin = 1270;
        internal const int PageVerticalMargin = 317;

        /// <summary>
        /// Shrink factor for superscript and subscript fonts. LineSpacing also uses it as the
        /// ascent's share when splitting a spacing value.
        /// </summary>
        internal const float BaselineScale = 0.75f;
        /// <summary>
        /// Size factor for the bullet glyph font, relative to the size of the run at the
        /// paragraph's start.
        /// </summary>
        internal const float BulletScale = 0.75f;

        /// <summary>
        /// Number of characters after which SaveData tries to wrap a long text node at the next
        /// space.
        /// </summary>
        private const int LineWidth = 100;

        /// <summary>
        /// One formatting run: Length consecutive characters of fText that share font, colour, link
        /// and baseline. fCharacters holds these runs in text order, and InsertCharacters merges
        /// adjacent runs that Match says are equal.
        /// </summary>
        private class Character
        {
            public int Length;
            public Font Font;
            public Color Color;
            public string Link;
            public Garviria.Ink.Baseline Baseline;

            public Character(int length, Font font, Color color, string link, Baseline baseline)
            {
                this.Length = length;
                this.Font = font;
                this.Color = color;
                this.Link = link;

                if (link == null)
                {
                    link = string.Empty;
                }

                this.Baseline = baseline;
            }

            /// <summary>
            /// Copies every field; the Font object is shared with the source run rather than
            /// recreated.
            /// </summary>
            public Character(Character character) : this(character.Length, character.Font, character.Color, character.Link, character.Baseline)
            {
            }

            /// <summary>
            /// Compares runs by font name, size and style flags rather than by Font instance. Two
            /// identical fonts created separately therefore count as one format, and their runs can
            /// be merged.
            /// </summary>
            public static bool Match(Character op1, Character op2)
            {
                return op1.Font.Name == op2.Font.Name && op1.Font.SizeInPoints == op2.Font.SizeInPoints && op1.Font.Bold == op2.Font.Bold &&
                       op1.Font.Italic == op2.Font.Italic && op1.Font.Underline == op2.Font.Underline && op1.Font.Strikeout == op2.Font.Strikeout &&
                       op1.Color == op2.Color && op1.Link == op2.Link && op1.Baseline == op2.Baseline;
            }
        }

        /// <summary>
        /// A paragraph as a run. Length counts its characters including the closing ParagraphBreak.
        /// Column places it beside earlier paragraphs, and Level indents it by IndentWidth.
        /// ListWidth is its measured marker width, and BoundingBox is its box relative to the
        /// element's text origin, filled in by Format.
        /// </summary>
        private class Paragraph
        {
            public int Length;
            public Alignment Alignment;
            public Garviria.Ink.ListFormat ListFormat;
            public int Column;
            public int Level;
            public Flags Flags;
            public int ListWidth;

            public Rectangle BoundingBox;

            public Paragraph(int length, Alignment alignment, Garviria.Ink.ListFormat listFormat, int column, int level, Flags flags, int listWidth, Rectangle boundingBox)
            {
                this.Length = length;
                this.Alignment = alignment;
                this.ListFormat = listFormat;
                this.Column = column;
                this.Level = level;
                // Each paragraph gets a Flags collection of its own, filled from the given one.
                // Reassigning or adding to one paragraph's collection therefore leaves the source
                // collection object untouched.
                this.Flags = new Flags();
                this.Flags.AddRange(flags);
                this.ListWidth = listWidth;

                this.BoundingBox = boundingBox;
            }

            /// <summary>
            /// Copies every field including BoundingBox and ListWidth. The TextElement copy
            /// constructor and InsertParagraphs use it.
            /// </summary>
            public Paragraph(Paragraph prototype) : this(prototype.Length, prototype.Alignment, prototype.ListFormat, prototype.Column, prototype.Level, prototype.Flags, prototype.ListWidth, prototype.BoundingBox)
            {
            }

            // Constructor intended for creating a new paragraph from scratch, CreateTextRangeFromRawText...
            public Paragraph(int length, Alignment alignment, Garviria.Ink.ListFormat listFormat, int column, int level, Flags flags)
                : this(length, alignment, listFormat, column, level, flags, 0, Rectangle.Empty)
            {
            }

            // Convenience constructor for working with a different column or level..
            public Paragraph(Paragraph prototype, int column, int level) : this(prototype.Length, prototype.Alignment, prototype.ListFormat, column, level, prototype.Flags)
            {
            }

            public int X
            {
                get { return this.BoundingBox.X; }
            }

            public int Y
            {
                get { return this.BoundingBox.Y; }
            }

            public int Width
            {
                get { return this.BoundingBox.Width; }
            }

            public int Height
            {
                get { return this.BoundingBox.Height; }
            }
        }

        /// <summary>
        /// One laid-out line made of three consecutive segments. A is the leading whitespace, B
        /// runs from the first word's start to the last word's end, and C is the trailing
        /// whitespace including any break character. Widths are in layout units, and Ascent plus
        /// Descent give the line height. For example, two spaces, then "ab cd", then a space and
        /// the paragraph break split into lengths 2, 5 and 2.
        /// </summary>
        private class Line
        {
            public int LengthA;
            public int LengthB;
            public int LengthC;
            public int WidthA;
            public int WidthB;
            public int WidthC;
            public int Ascent;
            public int Descent;

            public Line(int lengthA, int lengthB, int lengthC)
            {
                this.LengthA = lengthA;
                this.LengthB = lengthB;
                this.LengthC = lengthC;
                this.WidthA = 0;
                this.WidthB = 0;
                this.WidthC = 0;
                this.Ascent = 0;
                this.Descent = 0;
            }

            public Line(Line line)
            {
                this.LengthA = line.LengthA;
                this.LengthB = line.LengthB;
                this.LengthC = line.LengthC;
                this.WidthA = line.WidthA;
                this.WidthB = line.WidthB;
                this.WidthC = line.WidthC;
                this.Ascent = line.Ascent;
                this.Descent = line.Descent;
            }

            public int Length
            {
                get { return this.LengthA + this.LengthB + this.LengthC; }
            }

            public int Width
            {
                get { return this.WidthA + this.WidthB + this.WidthC; }
            }

            public int Height
            {
                get { return this.Ascent + this.Descent; }
            }
        }

        /// <summary>
        /// Creates an empty element: fText holds only the closing ParagraphBreak. One run, one
        /// paragraph and one line cover that single character, and the line puts the break in its C
        /// segment. A width of 0 switches AutoWidth on.
        /// </summary>
        public TextElement(Page page, int x, int y, int width, TextAttributes attributes)
            : base(page, Rectangle.Empty)
        {
            this.fLineSpacingAscent = attributes.LineSpacingAscent;
            this.fLineSpacingDescent = attributes.LineSpacingDescent;

            this.fAutoWidth = width == 0;
            this.fColumns = new ArrayList();
            // Column 0 starts at the default inner width, and its list margin starts at zero until
            // FormatLists measures markers.
            this.fColumns.Add(ColumnWidth);
            this.fMargins = new ArrayList();
            this.fMargins.Add(0);
            this.fListWidths = new ArrayList();
            this.fSuspend = false;

            this.fText = new StringBuilder();
            this.fCharacters = new ArrayList();
            this.fParagraphs = new ArrayList();
            this.fLines = new ArrayList();

            this.fText.Append(ParagraphBreak);

            this.fCharacters.Add(new Character(1, attributes.Font, attributes.Color, null, Baseline.Normal));
            this.fParagraphs.Add(new Paragraph(1, attributes.Alignment, attributes.ListFormat, 0, 0, new Flags()));
            this.fLines.Add(new Line(0, 0, 1));

            // The box starts DefaultLeftMargin left of x and HeaderHeight above y, so text begins
            // at (x, y). Widths below MinWidth are raised to it, so a width of 0 gives a box 100 +
            // 1270 + 100 = 1470 units wide and HeaderHeight tall.
            base.BoundingBox = new Rectangle(new Point(x - DefaultLeftMargin, y - HeaderHeight), new Size(DefaultLeftMargin + Math.Max(width, MinWidth) + DefaultRightMargin, HeaderHeight));
            this.fBoundingBoxWithAdornments = base.BoundingBox;

            this.fCurrentColumns = 1;
        }

        /// <summary>
        /// Deep-copies the text, the three run lists, the column lists and the list widths, so
        /// editing the clone leaves the source intact. Font objects inside the runs are shared, and
        /// fSuspend keeps its default of false.
        /// </summary>
        private TextElement(TextElement text)
            : base(text.Page, text.BoundingBox)
        {
            this.fAutoWidth = text.fAutoWidth;
            this.fColumns = new ArrayList(text.fColumns);
            this.fMargins = new ArrayList(text.fMargins);
            this.fListWidths = new ArrayList();
            // Each column's per-level width list is copied on its own; copying only the outer
            // ArrayList would leave both elements sharing the inner lists.
            foreach (ArrayList a in text.fListWidths)
            {
                this.fListWidths.Add(new ArrayList(a));
            }

            this.fLineSpacingAscent = text.fLineSpacingAscent;
            this.fLineSpacingDescent = text.fLineSpacingDescent;

            this.fText = new StringBuilder(text.fText.ToString());
            this.fCharacters = new ArrayList();
            foreach (Character c in text.fCharacters)
            {
                this.fCharacters.Add(new Character(c));
            }

            this.fLines = new ArrayList();
            foreach (Line l in text.fLines)
            {
                this.fLines.Add(new Line(l));
            }

            this.fParagraphs = new ArrayList();
            foreach (Paragraph p in text.fParagraphs)
            {
                this.fParagraphs.Add(new Paragraph(p));
            }

            this.fBoundingBoxWithAdornments = text.fBoundingBoxWithAdornments;

            this.fCurrentColumns = text.fCurrentColumns;
        }

        /// <summary>
        /// Rebuilds an element from a text element, with the reader on its start tag. Attributes
        /// give the box, line spacing and AutoWidth; child elements give columns, runs, paragraphs,
        /// lines and the raw text. It then either trusts the saved lines and derives paragraph
        /// boxes from them, or rebuilds plain formatting and lays the text out again with Format.
        /// </summary>
        private TextElement(Page page, XmlReader xml)
            : base(page, Rectangle.Empty)
        {
            Rectangle boundingBox = Rectangle.Empty;

            this.fLineSpacingAscent = 0;
            this.fLineSpacingDescent = 0;

            // AutoWidth is on unless the file says otherwise. This matches Save, which writes the
            // attribute only when it is off.
            this.fAutoWidth = true;

            while (xml.MoveToNextAttribute())
            {
                switch (xml.Name)
                {
                    case "x":
                        boundingBox.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "y":
                        boundingBox.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "width":
                        boundingBox.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "height":
                        boundingBox.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "lineSpacingAscent":
                        this.fLineSpacingAscent = int.Parse(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "lineSpacingDescent":
                        this.fLineSpacingDescent = int.Parse(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "autoWidth":
                        this.fAutoWidth = bool.Parse(xml.Value);
                        break;
                }
            }
            // Returns from the attributes to the element node, so that IsEmptyElement and Read
            // below act on the element itself.
            xml.MoveToElement();

            base.BoundingBox = boundingBox;

            this.fColumns = new ArrayList();
            this.fMargins = new ArrayList();
            this.fListWidths = new ArrayList();
            this.fCharacters = new ArrayList();
            this.fParagraphs = new ArrayList();
            this.fLines = new ArrayList();

            // Stays empty when there is no data element; the closing break is appended further
            // down in any case.
            string data = string.Empty;

            if (!xml.IsEmptyElement)
            {
                xml.Read(); // move to Element

                while (xml.NodeType != XmlNodeType.EndElement)
                {
                    switch (xml.Name)
                    {
                        case "column":
                            // Saved column values are full widths, including margins and
                            // separator. They are reduced to inner widths further down, once the
                            // list margins are known.
                            fColumns.Add(Convert.ToInt32(xml.ReadElementString(), CultureInfo.InvariantCulture));
                            break;

                        case "character":
                            this.fCharacters.Add(ReadCharacter(xml));
                            break;

                        case "paragraph":
                            this.fParagraphs.Add(ReadParagraph(xml));
                            break;

                        case "line":
                            this.fLines.Add(ReadLine(xml));
                            break;

                        case "data":
                            data = ReadData(xml);
                            break;

                        // Unknown child elements are skipped whole, so the reader always moves
                        // forward and the loop ends at the end tag.
                        default:
                            xml.Skip();
                            break;
                    }
                }
            }

            // Moves past the end tag, or past the empty element, so the caller's reader sits on
            // the next node.
            xml.Read();

            this.fText = new StringBuilder(data);

            // Restores the rule that fText ends in a ParagraphBreak, even when the data is empty
            // or ends without one.
            if (this.fText.Length < 1 || this.fText[this.fText.Length - 1] != ParagraphBreak)
            {
                this.fText.Append(ParagraphBreak);
            }

            // Sums the run lengths. Together with the paragraph sum p and the line sum l, this
            // decides whether the saved layout still matches the text.
            int c = 0;
            foreach (Character character in this.fCharacters)
            {
                c += character.Length;
            }

            int p = 0;
            foreach (Paragraph paragraph in this.fParagraphs)
            {
                p += paragraph.Length;
            }

            int l = 0;
            foreach (Line line in this.fLines)
            {
                l += line.Length;
            }

            // Derives the column state from the paragraphs: the highest Column seen, one margin
            // per column, and, per column and level, the widest saved ListWidth among list
            // paragraphs.
            this.fCurrentColumns = 0;
            foreach (Paragraph p2 in this.fParagraphs)
            {
                this.fCurrentColumns = Math.Max(p2.Column, this.fCurrentColumns);

                while (this.fMargins.Count <= p2.Column)
                {
                    this.fMargins.Add(0);
                }

                while (this.fListWidths.Count <= p2.Column)
                {
                    this.fListWidths.Add(new ArrayList());
                }

                ArrayList widths = this.fListWidths[p2.Column] as ArrayList;

                while (widths.Count <= p2.Level)
                {
                    widths.Add(0);
                }

                if (p2.ListFormat != Garviria.Ink.ListFormat.None)
                {
                    widths[p2.Level] = Math.Max(p2.ListWidth, (int)widths[p2.Level]);
                    // The margin is how far a level's marker reaches left of the column start. A
                    // level-0 marker of 762 units gives a margin of 762. A level-1 marker of the
                    // same width is already covered by the 1270 indent and leaves the margin
                    // unchanged.
                    this.fMargins[p2.Column] = Math.Max((int)widths[p2.Level] - p2.Level * IndentWidth, (int)this.fMargins[p2.Column]);
                }
            }
            // Turns the highest column index into a column count.
            this.fCurrentColumns++;

            // Pads the margins so there is one per saved column, because the subtraction below
            // indexes fMargins for every column.
            while (this.fMargins.Count < this.fColumns.Count)
            {
                this.fMargins.Add(0);
            }

            // Converts saved full widths back to inner widths. A saved 5780 with no list margin
            // gives 5780 - 100 - 0 - 100 - 500 = 5080.
            for (int i = 0; i < this.fColumns.Count; i++)
            {
                this.fColumns[i] = (int)this.fColumns[i] - DefaultLeftMargin - (int)this.fMargins[i] - DefaultRightMargin - Separator;
            }

            // Columns used by paragraphs but not listed in the file get the default inner width.
            while (this.fColumns.Count < this.fCurrentColumns)
            {
                this.fColumns.Add(ColumnWidth);
            }

            // The saved lines are reused only when runs, paragraphs and lines each cover exactly
            // the text, so loading then needs no measuring.
            if (c == this.fText.Length && p == this.fText.Length && l == this.fText.Length)
            {
                // stack holds the bottoms of paragraphs still open, one entry per column depth,
                // and top is the y where the next paragraph starts. This is the same stacking walk
                // Format uses.
                Stack stack = new Stack();
                int top = 0;
                int li = 0;

                for (int cp = 0; cp < this.fParagraphs.Count; cp++)
                {
                    Paragraph p2 = this.fParagraphs[cp] as Paragraph;

                    // offset is the x of the column's text start: the full widths of all earlier
                    // columns plus this column's left margin and list margin. With two default
                    // columns and no lists, column 1 starts at 5780 + 100 = 5880.
                    int offset = 0;
                    for (int column = 0; column < p2.Column; column++)
                    {
                        offset += DefaultLeftMargin + (int)this.fMargins[column] + (int)this.fColumns[column] + DefaultRightMargin + Separator;
                    }
                    offset += DefaultLeftMargin + (int)this.fMargins[p2.Column];

                    // The box's x steps back over the left margin and this level's list width,
                    // then moves right by the Level indent.
                    p2.BoundingBox.X = offset - DefaultLeftMargin - (int)(fListWidths[p2.Column] as ArrayList)[p2.Level] + p2.Level * IndentWidth;
                    p2.BoundingBox.Y = top;

                    int px = 0;
                    Line l2;

                    // Consumes saved lines until their lengths cover the paragraph. A paragraph
                    // break always ends a line, so paragraph and line boundaries coincide.
                    do
                    {
                        l2 = this.fLines[li] as Line;

                        p2.BoundingBox.Width = Math.Max(l2.Width, p2.BoundingBox.Width);
                        p2.BoundingBox.Height += l2.Height;

                        px += l2.Length;

                        li++;
                    } while (px < p2.Length);

                    // Records this paragraph's bottom for its column depth.
                    stack.Push(top + p2.Height);

                    // When the next paragraph moves to a higher column, it sits beside this one at
                    // the same top. The stack is padded to that column's depth and top stays as it
                    // is.
                    if (cp != this.fParagraphs.Count - 1 && (this.fParagraphs[cp + 1] as Paragraph).Column > p2.Column)
                    {
                        while (stack.Count < (this.fParagraphs[cp + 1] as Paragraph).Column)
                        {
                            stack.Push(0);
                        }
                    }
                    else
                    {
                        // Otherwise the column depths above the next paragraph's column are
                        // closed, and top becomes the lowest bottom among them. For a column-0
                        // paragraph of height 100, a column-1 paragraph of height 300 and another
                        // column-0 paragraph, the third starts at 300.
                        int column2 = cp < this.fParagraphs.Count - 1 ? (this.fParagraphs[cp + 1] as Paragraph).Column : 0;

                        while (stack.Count > column2)
                        {
                            top = Math.Max((int)stack.Peek(), top);
                            stack.Pop();
                        }
                    }
                }
            }
            else
            {
                // Used when the saved layout does not fit the text. All formatting collapses to
                // one black, fixed 10-point run, and every paragraph becomes left-aligned,
                // non-list and in column 0. Format then measures everything from scratch.
                this.fCharacters.Clear();
                this.fCharacters.Add(new Character(this.fText.Length, new Font("Tahoma", 10), Color.Black, null, Baseline.Normal));

                this.fParagraphs.Clear();

                int i = 0;
                string text = this.fText.ToString();
                int index;

                // Splits at each ParagraphBreak. Because fText ends with one, the paragraph
                // lengths cover the whole text.
                while ((index = text.IndexOf(ParagraphBreak, i)) >= 0)
                {
                    int plength = index - i + 1;
                    this.fParagraphs.Add(new Paragraph(plength, Alignment.Left, ListFormat.None, 0, 0, new Flags()));
                    i += plength;
                }

                while (this.fMargins.Count < this.fColumns.Count)
                {
                    this.fMargins.Add(0);
                }

                // Format reads the first line's ascent before it clears the list, so at least one
                // line has to exist.
                if (this.fLines.Count == 0)
                {
                    this.fLines.Add(new Line(0, 0, 1));
                }

                this.Format();
            }

            // The adornment box starts from the saved box and grows to take in every paragraph's
            // flag area.
            this.fBoundingBoxWithAdornments = boundingBox;
            for (int i = 0; i < this.fParagraphs.Count; i++)
            {
                this.fBoundingBoxWithAdornments = Rectangle.Union(this.fBoundingBoxWithAdornments, this.GetParagraphBoundingBoxWithAdornments(i));
            }
        }

        #region - Customized -
        /// <summary>
        /// Assigning a box of a different width recomputes the inner width of the last column in
        /// use from the new width, never below MinWidth, and turns AutoWidth off. Every assignment
        /// reformats, so Format can still adjust the stored box afterwards.
        /// </summary>
        public override Rectangle BoundingBox
        {
            get
            {
                return base.BoundingBox;
            }
            set
            {
                lock (this.SyncRoot)
                {
                    Rectangle bb = base.BoundingBox;

                    base.BoundingBox = value;

                    // Only a width change reflows the columns; a pure move keeps their widths.
                    if (value.Width != bb.Width)
                    {
                        // offset sums the full widths of every column before the last one in use.
                        int offset = 0;
                        int column = 0;
                        for (; column < this.fCurrentColumns - 1; column++)
                        {
                            offset += DefaultLeftMargin + (int)this.fMargins[column] + (int)this.fColumns[column] + DefaultRightMargin + Separator;
                        }

                        this.fColumns[column] = Math.Max(value.Width - offset - DefaultLeftMargin + (int)this.fMargins[column] - DefaultRightMargin, MinWidth);
                        this.fAutoWidth = false;
                    }

                    this.Format();
                }
            }
        }

        /// <summary>
        /// The element box widened to the left by the flag icons that reach past the text area.
        /// Format and the XML constructor set it.
        /// </summary>
        private Rectangle fBoundingBoxWithAdornments;

        public override Rectangle BoundingBoxWithAdornments
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.fBoundingBoxWithAdornments;
                }
            }
        }

        /// <summary>
        /// Checks paragraphs in text order and returns the first flag whose icon square contains
        /// the point, or null when none does.
        /// </summary>
        public override Flag HitTestFlag(Point location)
        {
            lock (this.SyncRoot)
            {
                for (int i = 0; i < this.fParagraphs.Count; i++)
                {
                    Rectangle bb = this.GetParagraphBoundingBoxWithAdornments(i);

                    if (bb.Contains(location))
                    {
                        Flag flag = this.HitTestParagraphFlag(i, location);
                        if (flag != null)
                        {
                            return flag;
                        }
                    }
                }
                return null;
            }
        }

        public override Rectangle GetSnapRectangle()
        {
            lock (this.SyncRoot)
            {
                Rectangle bound = this.BoundingBox;
                // Spans horizontally from the text's left edge (box left plus left margin and
                // column-0 list margin) to the box's right less the right margin. Vertically it
                // spans from TopOfText to BottomOfText.
                return Rectangle.FromLTRB(bound.Left + DefaultLeftMargin + (int)this.fMargins[0], TopOfText(), bound.Right - DefaultRightMargin, BottomOfText());
            }
        }

        /// <summary>
        /// The box top plus HeaderHeight, raised by the first line's descent.
        /// </summary>
        private int TopOfText()
        {
            return BoundingBox.Top + HeaderHeight - (GetLineDescent(0));
        }

        /// <summary>
        /// Scans all paragraph boxes and keeps the one with the smallest Bottom. It then adds the
        /// ascent of the line holding that paragraph's last character to the element box's bottom.
        /// </summary>
        private int BottomOfText()
        {
            int i = 0;
            Rectangle bb = GetParagraphBoundingBox(i);

            for (int p = 1; p < this.fParagraphs.Count; p++)
            {
                Rectangle n = GetParagraphBoundingBox(p);

                if (n.Bottom < bb.Bottom)
                {
                    i = p;
                    bb = n;
                }
            }

            return BoundingBox.Bottom + GetLineAscent(GetCursorLine(GetEndOfParagraphCursor(i)).Index);
        }

        /// <summary>
        /// True when fText holds only the closing break.
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.fText.Length == 1;
                }
            }
        }
        #endregion

        #region - Framework Override -
        /// <summary>
        /// Every handle is removed, and East is put back only if the caller had offered it, so the
        /// text can be resized only from the right.
        /// </summary>
        public override void UpdateSizeHandles(ArrayList sizeHandles)
        {
            lock (this.SyncRoot)
            {
                bool both = sizeHandles.Contains(SelectionHitResult.East);

                sizeHandles.Clear();

                if (both)
                {
                    sizeHandles.Add(SelectionHitResult.East);
                }
            }
        }
        #endregion

        #region - Private Fields -
        /// <summary>
        /// Line-spacing grid in layout units. When either value is positive, Format rounds ascents
        /// and descents up so that baselines fall on multiples of the sum; both zero means natural
        /// spacing.
        /// </summary>
        private int fLineSpacingAscent;
        private int fLineSpacingDescent;

        /// <summary>
        /// When true, Format derives the width from the content and the page's wrap limit. Setting
        /// the box width, or widening into another element, turns it off.
        /// </summary>
        private bool fAutoWidth;
        /// <summary>
        /// Inner text width of each column, excluding both margins, the list margin and the
        /// separator.
        /// </summary>
        private ArrayList fColumns;
        /// <summary>
        /// Per column, the list-marker overhang left of the column's text start; FormatLists
        /// rebuilds it.
        /// </summary>
        private ArrayList fMargins;
        /// <summary>
        /// Per column, an ArrayList indexed by Level that holds the widest marker ListWidth at that
        /// level; FormatLists rebuilds it.
        /// </summary>
        private ArrayList fListWidths;

        /// <summary>
        /// While true, Format returns at once. Clearing it through SuspendFormatter runs one
        /// Format.
        /// </summary>
        private bool fSuspend;
        /// <summary>
        /// Raw text made of characters, ParagraphBreak and LineBreak. It ends with a ParagraphBreak
        /// that Length does not count.
        /// </summary>
        private StringBuilder fText;
        /// <summary>
        /// Formatting runs in text order; their lengths add up to fText.Length.
        /// </summary>
        private ArrayList fCharacters;
        /// <summary>
        /// Paragraphs in text order. Each ends with its ParagraphBreak, so their lengths add up to
        /// fText.Length.
        /// </summary>
        private ArrayList fParagraphs;
        /// <summary>
        /// Lines rebuilt by every Format. The closing break always ends a line, so the list is
        /// never left empty.
        /// </summary>
        private ArrayList fLines;

        /// <summary>
        /// Number of columns in use: the highest paragraph Column plus one.
        /// </summary>
        private int fCurrentColumns;
        #endregion

        #region - Public Properties -
        public bool AutoWidth
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.fAutoWidth;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.fAutoWidth = value;
                }
            }
        }

        /// <summary>
        /// Lets a caller batch edits. While it is true, edits skip layout; switching it from true
        /// to false formats once with all the accumulated changes.
        /// </summary>
        public bool SuspendFormatter
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.fSuspend;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    if (this.fSuspend && !value)
                    {
                        this.fSuspend = false;
                        this.Format();
                    }
                    else
                    {
                        this.fSuspend = value;
                    }
                }
            }
        }


        /// <summary>
        /// Text length without the closing break, so an empty element reports 0.
        /// </summary>
        public int Length
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.fText.Length - 1;
                }
            }
        }

        public int Characters
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.fCharacters.Count;
                }
            }
        }

        public int Paragraphs
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.fParagraphs.Count;
                }
            }
        }

        public int Lines
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.fLines.Count;
                }
            }
        }

        public int Columns
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.fCurrentColumns;
                }
            }
        }


        /// <summary>
        /// Setting splits the value by BaselineScale: 400 gives an ascent of 300 and a descent of
        /// 100, and the getter returns their sum. Each setter reformats.
        /// </summary>
        public int LineSpacing
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.fLineSpacingAscent + this.fLineSpacingDescent;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.fLineSpacingAscent = (int)(value * BaselineScale);
                    this.fLineSpacingDescent = value - this.fLineSpacingAscent;
                    this.Format();
                }
            }
        }

        /// <summary>
        /// Setting either part alone reformats with the other part unchanged.
        /// </summary>
        public int LineSpacingAscent
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.fLineSpacingAscent;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.fLineSpacingAscent = value;
                    this.Format();
                }
            }
        }

        public int LineSpacingDescent
        {
            get
            {
                lock (this.SyncRoot)
                {
                    return this.fLineSpacingDescent;
                }
            }
            set
            {
                lock (this.SyncRoot)
                {
                    this.fLineSpacingDescent = value;
                    this.Format();
                }
            }
        }

        /// <summary>
        /// Reads fText directly without taking SyncRoot. Index fText.Length - 1 is the closing
        /// break.
        /// </summary>
        internal char this[int index]
        {
            get { return this.fText[index]; }
        }
        #endregion

        /// <summary>
        /// Writes a text element whose attributes and children match what the XML constructor
        /// reads. Lines are saved as well, so reloading unchanged text can skip measuring.
        /// </summary>
        public override void Save(XmlWriter xml)
        {
            lock (this.SyncRoot)
            {
                xml.WriteStartElement("text");

                xml.WriteAttributeString("x", this.BoundingBox.X.ToString(CultureInfo.InvariantCulture));
                xml.WriteAttributeString("y", this.BoundingBox.Y.ToString(CultureInfo.InvariantCulture));
                xml.WriteAttributeString("width", this.BoundingBox.Width.ToString(CultureInfo.InvariantCulture));
                xml.WriteAttributeString("height", this.BoundingBox.Height.ToString(CultureInfo.InvariantCulture));

                // Zero spacing is what the loader assumes, so it is left out.
                if (this.fLineSpacingAscent > 0)
                {
                    xml.WriteAttributeString("lineSpacingAscent", this.fLineSpacingAscent.ToString(CultureInfo.InvariantCulture));
                }
                if (this.fLineSpacingDescent > 0)
                {
                    xml.WriteAttributeString("lineSpacingDescent", this.fLineSpacingDescent.ToString(CultureInfo.InvariantCulture));
                }

                // Only false is written, since the loader defaults AutoWidth to true.
                if (!this.fAutoWidth)
                {
                    xml.WriteAttributeString("autoWidth", this.fAutoWidth.ToString(CultureInfo.InvariantCulture));
                }

                // Column widths are written only when there is more than one column, or when an
                // auto-width element's single column is not at the default. Each is written as a
                // full width, which the loader reduces back to the inner width.
                if (this.fColumns.Count > 1 || (this.fAutoWidth && (int)fColumns[0] != TextElement.ColumnWidth))
                {
                    for (int c = 0; c < this.fColumns.Count; c++)
                    {
                        // An inner width of 5080 with no list margin is written as 5780.
                        xml.WriteElementString("column", (DefaultLeftMargin + (int)this.fMargins[c] + (int)this.fColumns[c] + DefaultRightMargin + Separator).ToString(CultureInfo.InvariantCulture));
                    }
                }

                foreach (Character character in this.fCharacters)
                {
                    SaveCharacter(xml, character);
                }

                foreach (Paragraph paragraph in this.fParagraphs)
                {
                    SaveParagraph(xml, paragraph);
                }

                foreach (Line line in this.fLines)
                {
                    SaveLine(xml, line);
                }

                SaveData(xml, this.fText.ToString());

                xml.WriteEndElement();
            }
        }

        /// <summary>
        /// Factory over the private XML constructor; the reader must sit on the text element's
        /// start tag.
        /// </summary>
        public static TextElement FromXml(Page page, XmlReader xml)
        {
            return new TextElement(page, xml);
        }

        /// <summary>
        /// Reads one paragraph element. Length and properties come from attributes, and the only
        /// child read is a flags element, handled by LoadFlags. The returned paragraph has an empty
        /// box until layout.
        /// </summary>
        private static Paragraph ReadParagraph(XmlReader xml)
        {
            int length = 0;
            Alignment alignment = Alignment.Left;
            Garviria.Ink.ListFormat format = Garviria.Ink.ListFormat.None;
            int column = 0;
            int level = 0;
            int listWidth = 0;

            Flags flags = new Flags();

            while (xml.MoveToNextAttribute())
            {
                switch (xml.Name)
                {
                    case "length":
                        length = int.Parse(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "alignment":
                        alignment = (Alignment)Enum.Parse(typeof(Alignment), xml.Value);
                        break;

                    // Accepts either attribute name. A value that is not a ListFormat name still
                    // makes a list: one containing "{" is taken as Numbered, anything else as
                    // Bullet.
                    case "list":
                    case "listFormat":
                        try
                        {
                            format = (Garviria.Ink.ListFormat)Enum.Parse(typeof(Garviria.Ink.ListFormat), xml.Value);
                        }
                        catch (ArgumentException)
                        {
                            if (xml.Value.IndexOf("{") != -1)
                            {
                                format = Garviria.Ink.ListFormat.Numbered;
                            }
                            else
                            {
                                format = Garviria.Ink.ListFormat.Bullet;
                            }
                        }
                        break;

                    case "level":
                        level = int.Parse(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "column":
                        column = int.Parse(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "listWidth":
                        listWidth = int.Parse(xml.Value, CultureInfo.InvariantCulture);
                        break;
                }
            }

            // A list paragraph saved without a marker width gets the ListWidth default, so margins
            // are non-zero before FormatLists measures the real marker.
            if (format != Garviria.Ink.ListFormat.None && listWidth == 0)
            {
                listWidth = TextElement.ListWidth;
            }

            xml.MoveToElement();

            if (!xml.IsEmptyElement)
            {
                xml.Read(); // move to Element

                while (xml.NodeType != XmlNodeType.EndElement)
                {
                    if (xml.NodeType == XmlNodeType.Element && xml.Name == "flags")
                    {
                        flags = LoadFlags(xml);
                    }
                    else
                    {
                        xml.Skip();
                    }
                }
            }

            // Steps past the paragraph's end tag, or past the empty element.
            xml.Read();

            return new Paragraph(length, alignment, format, column, level, flags, listWidth, Rectangle.Empty);
        }

        #region - LoadLine -
        /// <summary>
        /// Reads one line element's lengths, widths and metrics from its attributes. It then steps
        /// once past the element, which SaveLine writes with no content.
        /// </summary>
        private static Line ReadLine(XmlReader xml)
        {
            int ascent = 0;
            int descent = 0;
            int lengthA = 0;
            int lengthB = 0;
            int lengthC = 0;
            int widthA = 0;
            int widthB = 0;
            int widthC = 0;

            while (xml.MoveToNextAttribute())
            {
                switch (xml.Name)
                {
                    case "lengthA":
                        lengthA = int.Parse(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "lengthB":
                        lengthB = int.Parse(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "lengthC":
                        lengthC = int.Parse(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "widthA":
                        widthA = int.Parse(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "widthB":
                        widthB = int.Parse(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "widthC":
                        widthC = int.Parse(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "ascent":
                        ascent = int.Parse(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "descent":
                        descent = int.Parse(xml.Value, CultureInfo.InvariantCulture);
                        break;
                }
            }

            xml.MoveToElement();
            xml.Read();

            Line line = new Line(lengthA, lengthB, lengthC);
            line.WidthA = widthA;
            line.WidthB = widthB;
            line.WidthC = widthC;
            line.Ascent = ascent;
            line.Descent = descent;
            return line;
        }
        #endregion
        #region - LoadCharacter -
        /// <summary>
        /// Reads one run. Absent attributes fall back to the Windows Forms default font name and
        /// size, regular style, black, no link and the normal baseline. Style attributes act by
        /// presence only, and their values are not read.
        /// </summary>
        private static Character ReadCharacter(XmlReader xml)
        {
            Font font;

            int length = 0;
            string link = "";
            string fontName = System.Windows.Forms.Control.DefaultFont.FontFamily.Name;
            float fontSize = System.Windows.Forms.Control.DefaultFont.SizeInPoints;
            FontStyle fontStyle = FontStyle.Regular;
            Color color = Color.Black;
            Baseline baseline = Baseline.Normal;

            while (xml.MoveToNextAttribute())
            {
                switch (xml.Name)
                {
                    case "length":
                        length = int.Parse(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "font":
                        fontName = xml.Value;
                        break;

                    case "size":
                        fontSize = float.Parse(xml.Value, CultureInfo.InvariantCulture);
                        break;

                    case "bold":
                        fontStyle |= FontStyle.Bold;
                        break;

                    case "italic":
                        fontStyle |= FontStyle.Italic;
                        break;

                    case "underline":
                        fontStyle |= FontStyle.Underline;
                        break;

                    case "strikeout":
                        fontStyle |= FontStyle.Strikeout;
                        break;

                    case "color":
                        color = ColorTranslator.FromHtml(xml.Value);
                        break;

                    case "link":
                        link = xml.Value;
                        break;

                    case "baseline":
                        baseline = (Baseline)Enum.Parse(typeof(Baseline), xml.Value);
                        break;
                }
            }

            xml.MoveToElement();
            xml.Read();

            FontFamily fontFamily;

            // A font name the system does not have falls back to the generic sans-serif family
            // instead of failing the load.
            try
            {
                fontFamily = new FontFamily(fontName);
            }
            catch (ArgumentException)
            {
                fontFamily = new FontFamily(GenericFontFamilies.SansSerif);
            }

            // The requested style is passed through GetSafeFontStyle for the chosen family before
            // the font is built.
            font = new Font(fontFamily, fontSize, Garviria.Ink.Format.GetSafeFontStyle(fontFamily, fontStyle));

            return new Character(length, font, color, link, baseline);
        }
        #endregion
        #region - LoadData -
        /// <summary>
        /// Rebuilds raw text from a data element. pb and lb child elements become ParagraphBreak
        /// and LineBreak, and text nodes are appended with every CR and LF removed. This discards
        /// the newlines SaveData writes only for layout.
        /// </summary>
        private static string ReadData(XmlReader xml)
        {
            StringBuilder sb = new StringBuilder();

            if (!xml.IsEmptyElement)
            {
                xml.Read();

                while (xml.NodeType != XmlNodeType.EndElement)
                {
                    if (xml.NodeType == XmlNodeType.Element)
                    {
                        switch (xml.Name)
                        {
                            case "pb":
                                sb.Append(ParagraphBreak);
                                break;

                            case "lb":
                                sb.Append(LineBreak);
                                break;
                        }

                        // Moves past the pb or lb element; any other element is passed over the
                        // same way.
                        xml.Read();
                    }
                    else
                    {
                        sb.Append(xml.ReadString().Replace("\r", "").Replace("\n", ""));
                    }
                }
            }

            xml.Read();

            return sb.ToString();
        }
        #endregion

        #region - SaveCharacter -
        /// <summary>
        /// Font name and size are always written; style, colour, link and baseline only when they
        /// differ from ReadCharacter's defaults, which restore them on load.
        /// </summary>
        private static void SaveCharacter(XmlWriter xml, Character character)
        {
            xml.WriteStartElement("character");

            xml.WriteAttributeString("length", character.Length.ToString(CultureInfo.InvariantCulture));
            xml.WriteAttributeString("font", character.Font.Name);
            xml.WriteAttributeString("size", character.Font.SizeInPoints.ToString(CultureInfo.InvariantCulture));

            if (character.Font.Bold)
            {
                xml.WriteAttributeString("bold", character.Font.Bold.ToString(CultureInfo.InvariantCulture));
            }

            if (character.Font.Italic)
            {
                xml.WriteAttributeString("italic", character.Font.Italic.ToString(CultureInfo.InvariantCulture));
            }

            if (character.Font.Underline)
            {
                xml.WriteAttributeString("underline", character.Font.Underline.ToString(CultureInfo.InvariantCulture));
            }

            if (character.Font.Strikeout)
            {
                xml.WriteAttributeString("strikeout", character.Font.Strikeout.ToString(CultureInfo.InvariantCulture));
            }

            // Colours are compared by ARGB value, so any opaque black is left out, even one that
            // is not the named colour.
            if (character.Color.ToArgb() != Color.Black.ToArgb())
            {
                xml.WriteAttributeString("color", ColorTranslator.ToHtml(character.Color));
            }

            if (character.Link != null && character.Link.Length > 0)
            {
                xml.WriteAttributeString("link", character.Link);
            }

            if (character.Baseline != Baseline.Normal)
            {
                xml.WriteAttributeString("baseline", character.Baseline.ToString(CultureInfo.InvariantCulture));
            }

            xml.WriteEndElement();
        }
        #endregion

        #region - SaveParagraph -
        /// <summary>
        /// Writes the length always and the other properties only when they are not the defaults.
        /// Flags go into a nested flags element, and each Flag writes itself.
        /// </summary>
        private static void SaveParagraph(XmlWriter xml, Paragraph paragraph)
        {
            xml.WriteStartElement("paragraph");

            xml.WriteAttributeString("length", paragraph.Length.ToString(CultureInfo.InvariantCulture));

            if (paragraph.Alignment != Alignment.Left)
            {
                xml.WriteAttributeString("alignment", paragraph.Alignment.ToString(CultureInfo.InvariantCulture));
            }

            if (paragraph.ListFormat != Garviria.Ink.ListFormat.None)
            {
                xml.WriteAttributeString("listFormat", paragraph.ListFormat.ToString(CultureInfo.InvariantCulture));
            }

            if (paragraph.Column != 0)
            {
                xml.WriteAttributeString("column", paragraph.Column.ToString(CultureInfo.InvariantCulture));
            }

            if (paragraph.Level != 0)
            {
                xml.WriteAttributeString("level", paragraph.Level.ToString(CultureInfo.InvariantCulture));
            }

            if (paragraph.ListWidth > 0)
            {
                xml.WriteAttributeString("listWidth", paragraph.ListWidth.ToString(CultureInfo.InvariantCulture));
            }


            if (paragraph.Flags.Count > 0)
            {
                xml.WriteStartElement("flags");

                foreach (Flag flag in paragraph.Flags)
                {
                    flag.Save(xml);
                }

                xml.WriteEndElement();
            }

            xml.WriteEndElement();
        }
        #endregion

        #region - SaveLine -
        /// <summary>
        /// Writes every Line field as an attribute, so the XML constructor can restore the layout
        /// without measuring.
        /// </summary>
        private static void SaveLine(XmlWriter xml, Line line)
        {
            xml.WriteStartElement("line");
            xml.WriteAttributeString("lengthA", line.LengthA.ToString(CultureInfo.InvariantCulture));
            xml.WriteAttributeString("lengthB", line.LengthB.ToString(CultureInfo.InvariantCulture));
            xml.WriteAttributeString("lengthC", line.LengthC.ToString(CultureInfo.InvariantCulture));
            xml.WriteAttributeString("widthA", line.WidthA.ToString(CultureInfo.InvariantCulture));
            xml.WriteAttributeString("widthB", line.WidthB.ToString(CultureInfo.InvariantCulture));
            xml.WriteAttributeString("widthC", line.WidthC.ToString(CultureInfo.InvariantCulture));
            xml.WriteAttributeString("ascent", line.Ascent.ToString(CultureInfo.InvariantCulture));
            xml.WriteAttributeString("descent", line.Descent.ToString(CultureInfo.InvariantCulture));
            xml.WriteEndElement();
        }
        #endregion
        #region - SaveData -
        /// <summary>
        /// Writes raw text into a data element. Plain text becomes escaped text nodes, and each
        /// ParagraphBreak or LineBreak becomes a pb or lb element followed by CRLF. Runs longer
        /// than LineWidth are wrapped after a space with a CRLF whitespace node, and ReadData
        /// strips CR and LF, so this whitespace does not alter the text on reload.
        /// </summary>
        private static void SaveData(XmlWriter xml, string data)
        {
            xml.WriteStartElement("data");

            for (int i = 0; i < data.Length; )
            {
                // Finds the next break from i. The text before it is written first; the break
                // itself is handled on a later pass of the loop.
                int index = data.IndexOfAny(new char[] { ParagraphBreak, LineBreak }, i);

                if (index == -1)
                {
                    xml.WriteString(data.Substring(i));
                    i = data.Length;
                }
                else if (index > i)
                {
                    int space = -1;

                    // For a run of more than 100 characters, the wrap point is just after the
                    // first space at or beyond i + 100.
                    if (index - i > LineWidth)
                    {
                        space = data.IndexOf(' ', i + LineWidth) + 1;
                    }

                    // space is 0 when IndexOf finds nothing, which this test rejects, and a space
                    // past the next break is rejected too. Example: at i = 0, with the first space
                    // after position 100 at 104, the first 105 characters are written and i
                    // becomes 105.
                    if (space >= LineWidth && space < index)
                    {
                        xml.WriteString(data.Substring(i, space - i));
                        xml.WriteWhitespace("\r\n");
                        i = space;
                    }
                    else
                    {
                        xml.WriteString(data.Substring(i, index - i));
                        i = index;
                    }
                }
                else
                {
                    // Here index equals i, so the character at i is a break. It is written raw as
                    // an element and i moves past it.
                    switch (data[i++])
                    {
                        case ParagraphBreak:
                            xml.WriteRaw("<pb/>\r\n");
                            break;

                        case LineBreak:
                            xml.WriteRaw("<lb/>\r\n");
                            break;
                    }
                }
            }

            xml.WriteEndElement();
        }
        #endregion

        #region - SaveTextRange -
        /// <summary>
        /// Writes a text range (paragraphs, runs and raw text, but no lines) as a textrange
        /// element, which LoadTextRange reads back.
        /// </summary>
        internal static void SaveTextRange(XmlWriter xml, TextRange range)
        {
            xml.WriteStartElement("textrange");

            foreach (Paragraph paragraph in range.Paragraphs)
            {
                SaveParagraph(xml, paragraph);
            }

            foreach (Character c in range.Characters)
            {
                SaveCharacter(xml, c);
            }

            SaveData(xml, range.RawText);

            xml.WriteEndElement();
        }
        #endregion
        #region - LoadTextRange -
        /// <summary>
        /// Reads a textrange element. Children are matched by name, so their order does not matter,
        /// and unknown ones are skipped.
        /// </summary>
        internal static TextRange LoadTextRange(XmlReader xml)
        {
            // This assumes xml.NodeType == XmlNodeType.Element.

            string data = string.Empty;
            ArrayList characters = new ArrayList();
            ArrayList paragraphs = new ArrayList();

            xml.MoveToElement();

            if (!xml.IsEmptyElement)
            {
                xml.Read(); // move to Element

                while (xml.NodeType != XmlNodeType.EndElement)
                {
                    switch (xml.Name)
                    {
                        case "paragraph":
                            paragraphs.Add(ReadParagraph(xml));
                            break;

                        case "character":
                            characters.Add(ReadCharacter(xml));
                            break;

                        case "data":
                            data = ReadData(xml);
                            break;

                        default:
                            xml.Skip();
                            break;
                    }
                }
            }

            xml.Read();

            return new TextRange(data, characters, paragraphs);
        }
        #endregion

        /// <summary>
        /// Converts plain text to raw text first, so CRLF and similar pairs become single
        /// ParagraphBreaks, then builds the range.
        /// </summary>
        internal static TextRange CreateTextRangeFromPlainText(string plainText, TextAttributes attributes, int column, int level)
        {
            return CreateTextRangeFromRawText(PlainTextToRawText(plainText), attributes, column, level);
        }

        /// <summary>
        /// Builds a range with one run covering all of rawText and one paragraph per
        /// ParagraphBreak, all with the given attributes, column and level. The final paragraph
        /// holds the text after the last break and may be empty: "ab", break, "cd" gives lengths 3
        /// and 2, while "ab", break gives 3 and 0.
        /// </summary>
        internal static TextRange CreateTextRangeFromRawText(string rawText, TextAttributes attributes, int column, int level)
        {
            ArrayList characters = new ArrayList();
            ArrayList paragraphs = new ArrayList();

            characters.Add(new Character(rawText.Length, attributes.Font, attributes.Color, attributes.Link, attributes.Baseline));

            int i = 0;
            int index;
            while ((index = rawText.IndexOf(ParagraphBreak, i)) >= 0)
            {
                int length = index - i + 1;
                paragraphs.Add(new Paragraph(length, attributes.Alignment, attributes.ListFormat, column, level, new Flags()));
                i += length;
            }
            // This trailing paragraph has no break of its own; InsertParagraphs merges it with the
            // live paragraph at the insertion point.
            paragraphs.Add(new Paragraph(rawText.Length - i, attributes.Alignment, attributes.ListFormat, column, level, new Flags()));

            return new TextRange(rawText, characters, paragraphs);
        }

        /// <summary>
        /// Copies a range so that its first paragraph lands on the given column and level, while
        /// the others keep their offsets from it, clamped at 0. Moving from column 2 level 1 to
        /// column 0 level 0 sends a paragraph at column 3 level 0 to column 1 level 0.
        /// </summary>
        internal static TextRange CreateRelativeRange(TextRange range, int column, int level)
        {
            int cDelta = column - (range.Paragraphs[0] as Paragraph).Column;
            int pDelta = level - (range.Paragraphs[0] as Paragraph).Level;

            ArrayList characters = new ArrayList();
            foreach (Character sourceCharacter in range.Characters)
            {
                characters.Add(new Character(sourceCharacter));
            }

            ArrayList paragraphs = new ArrayList();
            foreach (Paragraph sourceParagraph in range.Paragraphs)
            {
                // This Paragraph constructor leaves the box empty and ListWidth at 0; Format
                // recomputes both.
                paragraphs.Add(new Paragraph(sourceParagraph, Math.Max(sourceParagraph.Column + cDelta, 0), Math.Max(sourceParagraph.Level + pDelta, 0)));
            }

            return new TextRange(range.RawText, characters, paragraphs);
        }

        internal static string GetRawTextFromTextRange(TextRange range)
        {
            return range.RawText;
        }

        internal static string GetPlainTextFromTextRange(TextRange range)
        {
            return range.PlainText;
        }

        /// <summary>
        /// Clamps cursor to the closing-break position and length to the remaining text, so a range
        /// can include the closing break. The text is copied along with matching run and paragraph
        /// slices.
        /// </summary>
        internal TextRange GetTextRange(int cursor, int length)
        {
            cursor = Math.Min(cursor, this.fText.Length - 1);
            length = Math.Min(length, this.fText.Length - cursor);

            return new TextRange(this.fText.ToString(cursor, length), CharactersFromSpan(cursor, length), ParagraphsFromSpan(cursor, length));
        }

        /// <summary>
        /// Inserts plain text with the given attributes, placing the new paragraphs in the column
        /// and level of the paragraph that holds the cursor. Returns the cursor just after the
        /// inserted text.
        /// </summary>
        public int Insert(int cursor, string newText, TextAttributes attributes)
        {
            lock (SyncRoot)
            {
                Paragraph paragraph = this.fParagraphs[this.GetCursorParagraph(cursor).Index] as Paragraph;
                return this.Insert(cursor, CreateTextRangeFromPlainText(newText, attributes, paragraph.Column, paragraph.Level));
            }
        }

        /// <summary>
        /// Same as above, but every new paragraph takes the given column and level.
        /// </summary>
        public int Insert(int cursor, string newText, TextAttributes attributes, int column, int level)
        {
            lock (SyncRoot)
            {
                return this.Insert(cursor, CreateTextRangeFromPlainText(newText, attributes, column, level));
            }
        }

        private bool Balanced()
        {
            int p = 0;
            foreach (Paragraph paragraph in this.fParagraphs)
            {
                p += paragraph.Length;
            }

            if (p != this.fText.Length)
            {
                return false;
            }

            p = 0;
            foreach (Character character in this.fCharacters)
            {
                p += character.Length;
            }

            if (p != this.fText.Length)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Splices runs and paragraphs before the text itself, because InsertCharacters and
        /// InsertParagraphs find the cursor against the current lengths and fText.Length. This
        /// method takes no lock; the public overloads hold SyncRoot when they call it.
        /// </summary>
        internal int Insert(int cursor, TextRange range)
        {
            // A cursor beyond the text is clamped to its length.
            cursor = Math.Min(cursor, this.fText.Length);

            this.InsertCharacters(cursor, range.Characters);
            this.InsertParagraphs(cursor, range.Paragraphs);

            this.fText.Insert(cursor, range.RawText);

            // If the insert left characters after the final break, the last run and paragraph grow
            // by one and a break is appended, so fText again ends in a ParagraphBreak.
            if (this.fText[this.fText.Length - 1] != ParagraphBreak)
            {
                ((Character)this.fCharacters[this.fCharacters.Count - 1]).Length++;
                ((Paragraph)this.fParagraphs[this.fParagraphs.Count - 1]).Length++;
                this.fText.Append(ParagraphBreak);
            }

            this.Format();

            // The returned cursor is the given cursor advanced by range.Length.
            return cursor + range.Length;
        }

        /// <summary>
        /// Removes length characters at cursor from the runs, the paragraphs and the text, then
        /// reformats. The closing break normally survives, because the length is cut to stop before
        /// it.
        /// </summary>
        public void Delete(int cursor, int length)
        {
            lock (this.SyncRoot)
            {
                cursor = Math.Min(cursor, this.fText.Length - 1);

                // At a paragraph start the break just before the cursor can take over as the final
                // one, so the last break may go too. With "ab" and two breaks, cursor 3 and length
                // 1 remove the last break; cursor 1 and length 5 remove only "b" and the first
                // break.
                if (cursor > 0 && this.fText[cursor - 1] == ParagraphBreak)
                {
                    length = Math.Min(length, this.fText.Length - cursor);
                }
                else
                {
                    length = Math.Min(length, this.fText.Length - 1 - cursor);
                }

                this.RemoveCharacters(cursor, length);
                this.RemoveParagraphs(cursor, length);

                this.fText.Remove(cursor, length);

                this.Format();
            }
        }

        /// <summary>
        /// Full width of a column, including both margins, its list margin and the separator. A
        /// column not yet defined reports the default 100 + 5080 + 100 + 500 = 5780.
        /// </summary>
        public int GetColumnWidth(int column)
        {
            lock (SyncRoot)
            {
                if (column < this.fColumns.Count)
                {
                    return DefaultLeftMargin + (int)this.fMargins[column] + (int)this.fColumns[column] + DefaultRightMargin + Separator;
                }

                return DefaultLeftMargin + ColumnWidth + DefaultRightMargin + Separator;
            }
        }

        /// <summary>
        /// Sets a column's full width by changing its inner width, which cannot fall below
        /// MinWidth. Columns not yet present are first created at the default width. For a
        /// fixed-width element the box changes by the same delta, through the BoundingBox setter.
        /// </summary>
        public void SetColumnWidth(int column, int width)
        {
            lock (SyncRoot)
            {
                while (this.fColumns.Count <= column)
                {
                    this.fColumns.Add(ColumnWidth);
                    this.fMargins.Add(0);
                }

                int delta = width - this.GetColumnWidth(column);
                // Clamps the change so the inner width stays at least MinWidth. Asking an
                // inner-5080 column for a full width of 1000 gives delta max(1270 - 5080, 1000 -
                // 5780) = -3810, leaving 1270.
                delta = Math.Max(MinWidth - (int)this.fColumns[column], delta);

                this.fColumns[column] = (int)this.fColumns[column] + delta;

                if (!this.fAutoWidth)
                {
                    Rectangle bb = this.BoundingBox;
                    bb.Width += delta;
                    this.BoundingBox = bb;
                }

                this.Format();
            }
        }

        /// <summary>
        /// Moves every paragraph from the one at cursor to the one at cursor + length by delta
        /// columns, never below column 0. It then grows the column lists to cover the new highest
        /// column and reformats.
        /// </summary>
        public void ShiftColumn(int cursor, int length, int delta)
        {
            lock (SyncRoot)
            {
                int c0 = this.GetCursorParagraph(cursor).Index;
                int c1 = this.GetCursorParagraph(cursor + length).Index;

                for (int i = c0; i <= c1; i++)
                {
                    Paragraph paragraph = this.fParagraphs[i] as Paragraph;
                    paragraph.Column = Math.Max(paragraph.Column + delta, 0);
                }

                this.fCurrentColumns = this.CurrentColumns();

                while (this.fColumns.Count < this.fCurrentColumns)
                {
                    this.fColumns.Add(ColumnWidth);
                    this.fMargins.Add(0);
                }

                this.Format();
            }
        }

        /// <summary>
        /// Changes the indent level of the same span of paragraphs, never below 0. List numbering
        /// and margins follow on the next Format.
        /// </summary>
        public void ShiftLevel(int cursor, int length, int delta)
        {
            lock (SyncRoot)
            {
                int c0 = this.GetCursorParagraph(cursor).Index;
                int c1 = this.GetCursorParagraph(cursor + length).Index;

                for (int i = c0; i <= c1; i++)
                {
                    Paragraph paragraph = this.fParagraphs[i] as Paragraph;
                    paragraph.Level = Math.Max(paragraph.Level + delta, 0);
                }

                this.Format();
            }
        }

        #region - Drawing Helpers -
        /// <summary>
        /// Logical pixels per inch of the device context, read with GetDeviceCaps.
        /// </summary>
        private static int DpiX(IntPtr hdc)
        {
            return Win32.GetDeviceCaps(hdc, Win32.LOGPIXELSX);
        }

        private static int DpiY(IntPtr hdc)
        {
            return Win32.GetDeviceCaps(hdc, Win32.LOGPIXELSY);
        }
        /// <summary>
        /// Converts layout units to pixels at a zoom, rounding to the nearest pixel. At 96 DPI and
        /// scale 1, 2540 units give 96 pixels and 1270 units give 48.
        /// </summary>
        private static int Hi2Px(IntPtr hdc, int x, float scale)
        {
            return (int)Math.Round(x * scale * DpiX(hdc) / 2540f);
        }

        /// <summary>
        /// Inverse of Hi2Px. Dividing by scale turns pixels measured at a zoom back into unzoomed
        /// layout units.
        /// </summary>
        private static int Px2Hi(IntPtr hdc, int x, float scale)
        {
            return (int)Math.Round(x * 2540f / DpiX(hdc) / scale);
        }

        /// <summary>
        /// Unzoomed forms of the two conversions above, used by Format and FormatLists, which
        /// measure at scale 1.
        /// </summary>
        private static int Hi2Px(IntPtr hdc, int x)
        {
            return (int)Math.Round(x * (float)DpiX(hdc) / 2540f);
        }

        private static int Px2Hi(IntPtr hdc, int x)
        {
            return (int)Math.Round(x * 2540f / DpiX(hdc));
        }

        /// <summary>
        /// Vertical counterparts of the conversions above, using the device's vertical DPI.
        /// </summary>
        private static int Hi2Py(IntPtr hdc, int y, float scale)
        {
            return (int)Math.Round(y * scale * DpiY(hdc) / 2540f);
        }

        private static int Py2Hi(IntPtr hdc, int y, float scale)
        {
            return (int)Math.Round(y * 2540f / DpiY(hdc) / scale);
        }

        private static int Hi2Py(IntPtr hdc, int y)
        {
            return (int)Math.Round(y * (float)DpiY(hdc) / 2540f);
        }

        private static int Py2Hi(IntPtr hdc, int y)
        {
            return (int)Math.Round(y * 2540f / DpiY(hdc));
        }

        /// <summary>
        /// Builds a GDI font for a Font at a zoom. A negative lfHeight requests that character
        /// height in pixels, so 12 pt at 96 DPI and scale 1 gives -16. The caller owns the handle;
        /// callers here delete each font as SelectObject hands it back when the next font replaces
        /// it.
        /// </summary>
        internal static IntPtr CreateFont(IntPtr hdc, Font font, float scaleX, float scaleY)
        {
            Win32.LOGFONT logfont = new Win32.LOGFONT();

            logfont.lfHeight = -(int)(font.SizeInPoints * DpiY(hdc) / 72f * scaleX);
            logfont.lfWeight = font.Bold ? Win32.FW_BOLD : Win32.FW_NORMAL;
            logfont.lfItalic = (byte)(font.Italic ? 1 : 0);
            logfont.lfUnderline = (byte)(font.Underline ? 1 : 0);
            logfont.lfStrikeOut = (byte)(font.Strikeout ? 1 : 0);
            logfont.lfFaceName = font.Name;
            logfont.lfQuality = 5; // CLEARTYPE_QUALITY
            logfont.lfCharSet = Win32.DEFAULT_CHARSET;

            return Win32.CreateFontIndirect(ref logfont);
        }

        internal static IntPtr CreateFont(IntPtr hdc, Font font)
        {
            return CreateFont(hdc, font, 1, 1);
        }

        /// <summary>
        /// Width in pixels of one character in the font currently selected into hdc.
        /// </summary>
        internal static int GetCharWidth(IntPtr hdc, char c)
        {
            int[] widths = new int[1];
            Win32.GetCharWidth32(hdc, c, c, widths);
            return widths[0];
        }

        /// <summary>
        /// Start x of a line's text within width for its alignment, ignoring trailing whitespace.
        /// With width 5000, WidthA 200 and WidthB 3000, Right gives 1800 so segment B ends at 5000,
        /// and Center gives 800 so B spans 1000 to 4000.
        /// </summary>
        private int GetLineOffset(Line line, Alignment alignment, int width)
        {
            switch (alignment)
            {
                case Alignment.Right:
                    return width - line.WidthB - line.WidthA;
                case Alignment.Center:
                    return ((width - line.WidthB) / 2) - line.WidthA;
                default: // Left...
                    return 0;
            }
        }

        /// <summary>
        /// Measures each character of one line in device pixels at the given zoom, switching fonts
        /// as the runs change. Superscript and subscript runs use the reduced font. If the rounded
        /// pixel widths add up to more than the line's layout width converted to pixels, the excess
        /// is removed, so the drawn text stays within the width Format laid out.
        /// </summary>
        private int[] GetLineCharWidths(IntPtr hdc, int index, float scaleX, float scaleY)
        {
            // Finds the line's first cursor by adding up the lengths of the lines before it.
            int cursor = 0;
            for (int l = 0; l < index; l++)
            {
                cursor += (this.fLines[l] as Line).Length;
            }

            TextIndex ct = this.GetCursorCharacter(cursor);
            Character character = this.fCharacters[ct.Index] as Character;

            // oldFont is the font the DC held before this call, restored at the end. Each later
            // SelectObject returns the font created for the previous run, and that font is deleted
            // at once.
            IntPtr oldFont;
            if (character.Baseline != Baseline.Normal)
            {
                oldFont = Win32.SelectObject(hdc, CreateFont(hdc, character.Font, scaleX * BaselineScale, scaleY * BaselineScale));
            }
            else
            {
                oldFont = Win32.SelectObject(hdc, CreateFont(hdc, character.Font, scaleX, scaleY));
            }

            Line line = this.fLines[index] as Line;

            int[] widths = new int[line.Length];
            int sum = 0;
            for (int co = 0; co < line.Length; co++)
            {
                char c = this.fText[cursor];
                widths[co] = GetCharWidth(hdc, c);
                sum += widths[co];

                cursor++;
                ct.Offset++;
                // At the end of a run the next run's font is selected. The last run is never
                // stepped past, because it covers the closing break.
                if (ct.Offset == character.Length && ct.Index < this.fCharacters.Count - 1)
                {
                    ct.Offset = 0;
                    ct.Index++;
                    character = this.fCharacters[ct.Index] as Character;

                    if (character.Baseline != Baseline.Normal)
                    {
                        Win32.DeleteObject(Win32.SelectObject(hdc, CreateFont(hdc, character.Font, scaleX * BaselineScale, scaleY * BaselineScale)));
                    }
                    else
                    {
                        Win32.DeleteObject(Win32.SelectObject(hdc, CreateFont(hdc, character.Font, scaleX, scaleY)));
                    }
                }
            }

            // Puts back the DC's earlier font and deletes the last font created here.
            Win32.DeleteObject(Win32.SelectObject(hdc, oldFont));

            int width = Hi2Px(hdc, line.Width, scaleX);
            int extra = sum - width;

            // Spreads the excess over the line: every width loses extra / count pixels, and the
            // remainder comes one pixel each off the last characters. With 10 characters totalling
            // 105 pixels against 100, adjust is 0 and the last 5 characters lose one pixel each.
            if (extra > 0)
            {
                int adjust = extra / widths.Length;
                if (adjust > 0)
                {
                    for (int lw = 0; lw < widths.Length; lw++)
                    {
                        widths[lw] -= adjust;
                    }
                }

                int pixels = extra % widths.Length;
                if (pixels > 0)
                {
                    for (int p = 0; p < pixels; p++)
                    {
                        widths[widths.Length - p - 1]--;
                    }
                }
            }

            return widths;
        }
        #endregion

        #region - Cursory Management -
        /// <summary>
        /// Splices copies of the given runs into fCharacters at cursor. The cursor's run is split
        /// if the cursor falls mid-run, and the new runs go in back to front, each merging into the
        /// run after it when Match finds them equal. Finally the run before the insertion point
        /// absorbs the one after it if they match. When the cursor is at or past the end of the
        /// text, the copies are simply appended.
        /// </summary>
        private void InsertCharacters(int cursor, ArrayList characters)
        {
            TextIndex ct;

            if (cursor < this.fText.Length && this.fCharacters.Count > 0)
            {
                ct = this.GetCursorCharacter(cursor);
                Character current = this.fCharacters[ct.Index] as Character;

                if (ct.Offset == 0 || (current.Length - ct.Offset) > 0)
                {
                    // Splitting: one run of 6 with the cursor at 2 becomes runs of 2 and 4, and
                    // the new runs go in before the run of 4.
                    if (ct.Offset > 0)
                    {
                        Character ch0 = this.fCharacters[ct.Index] as Character;
                        Character ch1 = new Character(ch0.Length - ct.Offset, ch0.Font, ch0.Color, ch0.Link, ch0.Baseline);

                        ch0.Length = ct.Offset;

                        ct.Index++;
                        this.fCharacters.Insert(ct.Index, ch1);
                    }

                    // Walking the new runs backwards at a fixed index leaves them in their given
                    // order, and lets each one compare with the run that will follow it.
                    for (int i = characters.Count - 1; i >= 0; i--)
                    {
                        Character ch0 = characters[i] as Character;
                        Character ch1 = this.fCharacters[ct.Index] as Character;

                        if (!Character.Match(ch0, ch1))
                        {
                            Character ch2 = new Character(ch0);
                            this.fCharacters.Insert(ct.Index, ch2);
                        }
                        else
                        {
                            ch1.Length += ch0.Length;
                        }
                    }

                    // Only the left edge still needs a merge check; each right edge was handled
                    // inside the loop.
                    if (ct.Index > 0)
                    {
                        Character ch0 = this.fCharacters[ct.Index - 1] as Character;
                        Character ch1 = this.fCharacters[ct.Index] as Character;

                        if (Character.Match(ch0, ch1))
                        {
                            ch0.Length += ch1.Length;
                            this.fCharacters.RemoveAt(ct.Index);
                        }
                    }

                    return;
                }
            }

            // The cursor is at or past the end, so the copies are appended without merging.
            ct = new TextIndex(this.fCharacters.Count, 0);

            for (int i = characters.Count - 1; i >= 0; i--)
            {
                Character ch0 = characters[i] as Character;
                Character ch1 = new Character(ch0);

                this.fCharacters.Insert(ct.Index, ch1);
            }
        }

        /// <summary>
        /// Shortens runs from cursor onward until length characters are gone, removing any run that
        /// reaches zero. Only the first run is cut from its offset; later runs are cut from their
        /// start. Runs of 3 and 4 with cursor 2 and length 3 become 2 and 2.
        /// </summary>
        private void RemoveCharacters(int cursor, int length)
        {
            TextIndex ct = this.GetCursorCharacter(cursor);

            while (length > 0)
            {
                Character ch0 = this.fCharacters[ct.Index] as Character;

                int extra = Math.Min(ch0.Length - ct.Offset, length);

                ch0.Length -= extra;

                if (ch0.Length == 0)
                {
                    this.fCharacters.RemoveAt(ct.Index);
                }
                else
                {
                    ct.Index++;
                }

                length -= extra;
                ct.Offset = 0;
            }
        }

        /// <summary>
        /// Returns new runs describing the formatting of the span, with the first cut at the
        /// cursor's offset and the last cut at the span's end. Their Font objects are the live
        /// runs' own.
        /// </summary>
        private ArrayList CharactersFromSpan(int cursor, int length)
        {
            ArrayList characters = new ArrayList();
            TextIndex ct = this.GetCursorCharacter(cursor);

            while (length > 0)
            {
                Character ch0 = this.fCharacters[ct.Index] as Character;

                int extra = Math.Min(ch0.Length - ct.Offset, length);
                Character ch1 = new Character(extra, ch0.Font, ch0.Color, ch0.Link, ch0.Baseline);

                characters.Add(ch1);

                ct.Index++;
                ct.Offset = 0;
                length -= extra;
            }

            return characters;
        }
        #endregion

        #region - Text Encoders -
        /// <summary>
        /// Both break kinds become CRLF, so converting back with PlainTextToRawText turns line
        /// breaks into paragraph breaks.
        /// </summary>
        internal static string RawTextToPlainText(string text)
        {
            StringBuilder sb = new StringBuilder();

            for (int i = 0; i < text.Length; i++)
            {
                char c = text[i];

                if (c == ParagraphBreak || c == LineBreak)
                {
                    sb.Append('\r');
                    sb.Append('\n');
                }
                else
                {
                    sb.Append(text[i]);
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Each CR, LF, CRLF or LFCR becomes one ParagraphBreak, and any other control character,
        /// tab included, becomes a space. "a", CR, LF, "b", tab, "c" becomes "a", break, "b c".
        /// </summary>
        internal static string PlainTextToRawText(string text)
        {
            StringBuilder sb = new StringBuilder();

            for (int i = 0; i < text.Length; i++)
            {
                char c = text[i];

                if (c < ' ')
                {
                    switch (c)
                    {
                        case '\n':
                            sb.Append(TextElement.ParagraphBreak);
                            if (i + 1 < text.Length && text[i + 1] == '\r')
                            {
                                i++;
                            }
                            break;

                        case '\r':
                            sb.Append(TextElement.ParagraphBreak);
                            if (i + 1 < text.Length && text[i + 1] == '\n')
                            {
                                i++;
                            }
                            break;

                        default:
                            sb.Append(' ');
                            break;
                    }
                }
                else
                {
                    sb.Append(c);
                }
            }

            return sb.ToString();
        }
        #endregion

        #region - Internal Query Methods -
        /// <summary>
        /// The returned string includes the closing break.
        /// </summary>
        public string GetRawText()
        {
            lock (SyncRoot)
            {
                return this.fText.ToString();
            }
        }

        /// <summary>
        /// Unlocked slices of fText; positions must lie within fText.Length.
        /// </summary>
        internal string GetRawText(int cursor, int length)
        {
            return this.fText.ToString(cursor, length);
        }

        internal char GetRawText(int cursor)
        {
            return this.fText[cursor];
        }

        public string GetPlainText()
        {
            lock (SyncRoot)
            {
                return RawTextToPlainText(this.fText.ToString());
            }
        }

        internal string GetPlainText(int cursor, int length)
        {
            return RawTextToPlainText(this.fText.ToString(cursor, length));
        }

        /// <summary>
        /// Builds a CharacterRange over the span with the Format applied to copied runs; the
        /// element itself is unchanged until ApplyCharacterRange. Only properties whose Valid flag
        /// is set are changed. Style bits are merged afterwards: bits inside format.Mask take
        /// format.Style, and the rest keep the run's style.
        /// </summary>
        internal CharacterRange GetCharacterRange(int cursor, int length, Format format)
        {
            ArrayList characters = this.CharactersFromSpan(cursor, length);

            if (format.FontNameValid)
            {
                FontFamily fontFamily;

                // A font family the system does not have falls back to generic sans serif, as on
                // load.
                foreach (Character character in characters)
                {
                    try
                    {
                        fontFamily = new FontFamily(format.FontName);
                    }
                    catch (ArgumentException)
                    {
                        fontFamily = new FontFamily(GenericFontFamilies.SansSerif);
                    }

                    character.Font = new Font(fontFamily, character.Font.SizeInPoints, Garviria.Ink.Format.GetSafeFontStyle(fontFamily, character.Font.Style));
                }
            }

            if (format.FontSizeValid)
            {
                foreach (Character character in characters)
                {
                    character.Font = new Font(character.Font.FontFamily, format.FontSize, character.Font.Style);
                }
            }

            if (format.ColorValid)
            {
                foreach (Character character in characters)
                {
                    character.Color = format.Color;
                }
            }

            if (format.LinkValid)
            {
                foreach (Character character in characters)
                {
                    character.Link = format.Link;
                }
            }

            if (format.BaselineValid)
            {
                foreach (Character character in characters)
                {
                    character.Baseline = format.Baseline;
                }
            }

            FormatFlags ff;
            foreach (Character character in characters)
            {
                ff = format.Style;
                // A bold italic run given Style Underline and Mask Bold|Underline becomes italic
                // underline: bold is masked off, and italic lies outside the mask.
                ff = (FormatFlags)(((int)(ff & format.Mask)) | (((int)character.Font.Style) & ~((int)format.Mask)));
                character.Font = new Font(character.Font, Garviria.Ink.Format.GetSafeFontStyle(character.Font.FontFamily, (FontStyle)ff));
            }

            return new CharacterRange(characters, cursor, length);
        }

        internal CharacterRange GetCharacterRange(int cursor, int length)
        {
            return new CharacterRange(this.CharactersFromSpan(cursor, length), cursor, length);
        }

        /// <summary>
        /// Replaces the formatting over the range's span with the range's runs, and
        /// InsertCharacters merges them with equal neighbours. The text itself is not touched.
        /// </summary>
        internal void ApplyCharacterRange(CharacterRange range)
        {
            this.RemoveCharacters(range.Cursor, range.Length);
            this.InsertCharacters(range.Cursor, range.Characters);
            this.Format();
        }

        /// <summary>
        /// Copies the paragraphs under the span and sets alignment and list format where the Format
        /// marks them valid. Nothing changes in the element until ApplyParagraphRange.
        /// </summary>
        internal ParagraphRange GetParagraphRange(int cursor, int length, Format format)
        {
            ArrayList paragraphs = this.ParagraphsFromSpan(cursor, length);

            if (format.AlignmentValid)
            {
                foreach (Paragraph paragraph in paragraphs)
                {
                    paragraph.Alignment = format.Alignment;
                }
            }

            if (format.ListFormatValid)
            {
                foreach (Paragraph paragraph in paragraphs)
                {
                    paragraph.ListFormat = format.ListFormat;
                }
            }

            return new ParagraphRange(paragraphs, cursor, length);
        }

        /// <summary>
        /// Adds the flag to each copied paragraph that has no flag of the same TypeName. It does so
        /// by building a new Flags collection with the old flags followed by the new one.
        /// </summary>
        internal ParagraphRange GetParagraphRangeWithFlag(int cursor, int length, Flag flag)
        {
            ArrayList paragraphs = this.ParagraphsFromSpan(cursor, length);

            foreach (Paragraph paragraph in paragraphs)
            {
                bool alreadyFlagged = false;
                foreach (Flag f in paragraph.Flags)
                {
                    if (f.TypeName == flag.TypeName)
                    {
                        alreadyFlagged = true;
                        break;
                    }
                }

                if (!alreadyFlagged)
                {
                    Flags flags = new Flags();
                    for (int i = 0; i < paragraph.Flags.Count; i++)
                    {
                        flags.Add(paragraph.Flags[i]);
                    }
                    flags.Add(flag);

                    paragraph.Flags = flags;
                }
            }

            return new ParagraphRange(paragraphs, cursor, length);
        }

        /// <summary>
        /// Drops the first flag with a matching TypeName from each copied paragraph, keeping the
        /// other flags in order.
        /// </summary>
        internal ParagraphRange GetParagraphRangeWithoutFlag(int cursor, int length, Flag flag)
        {
            ArrayList paragraphs = this.ParagraphsFromSpan(cursor, length);

            foreach (Paragraph paragraph in paragraphs)
            {
                for (int i = 0; i < paragraph.Flags.Count; i++)
                {
                    if (paragraph.Flags[i].TypeName == flag.TypeName)
                    {
                        Flags flags = new Flags();
                        for (int j = 0; j < i; j++)
                        {
                            flags.Add(paragraph.Flags[j]);
                        }

                        for (int j = i + 1; j < paragraph.Flags.Count; j++)
                        {
                            flags.Add(paragraph.Flags[j]);
                        }

                        paragraph.Flags = flags;
                        break;
                    }
                }
            }

            return new ParagraphRange(paragraphs, cursor, length);
        }

        /// <summary>
        /// Sets Checked on every flag with a matching TypeName in the copied paragraphs.
        /// </summary>
        internal ParagraphRange GetParagraphRange(int cursor, int length, Flag flag, bool checkedState)
        {
            ArrayList paragraphs = this.ParagraphsFromSpan(cursor, length);

            foreach (Paragraph paragraph in paragraphs)
            {
                foreach (Flag f in paragraph.Flags)
                {
                    if (f.TypeName == flag.TypeName)
                    {
                        f.Checked = checkedState;
                    }
                }
            }

            return new ParagraphRange(paragraphs, cursor, length);
        }

        internal ParagraphRange GetParagraphRange(int cursor, int length)
        {
            return new ParagraphRange(this.ParagraphsFromSpan(cursor, length), cursor, length);
        }

        /// <summary>
        /// Copies alignment, list format and flags from the range onto live paragraphs, starting
        /// with the one that holds range.Cursor. Columns, levels and lengths stay as they are.
        /// </summary>
        internal void ApplyParagraphRange(ParagraphRange range)
        {
            int cp = this.GetCursorParagraph(range.Cursor).Index;

            for (int i = 0; i < range.Paragraphs.Count; i++)
            {
                Paragraph clone = (Paragraph)range.Paragraphs[i];
                // The last entry from ParagraphsFromSpan is the partial or empty tail after the
                // span. A zero-length tail is skipped unless it is the only entry, so the
                // paragraph after the span keeps its properties.
                if (range.Paragraphs.Count == 1 || i < range.Paragraphs.Count - 1 || clone.Length > 0)
                {
                    Paragraph paragraph = (Paragraph)this.fParagraphs[cp];
                    paragraph.Alignment = clone.Alignment;
                    paragraph.ListFormat = clone.ListFormat;
                    paragraph.Flags = new Flags();
                    paragraph.Flags.AddRange(clone.Flags);
                }
                cp++;
            }

            this.Format();
        }
        #endregion

        #region - Formatter Helpers -
        /// <summary>
        /// Splices the range's paragraphs into fParagraphs at cursor. The range's last paragraph
        /// holds the text after its final break and has no break of its own, so it merges with the
        /// live paragraph around the cursor.
        /// </summary>
        private void InsertParagraphs(int cursor, ArrayList paragraphs)
        {
            if (cursor < this.fText.Length)
            {
                TextIndex pt = this.GetCursorParagraph(cursor);

                // Mid-paragraph case: the head keeps its properties and absorbs the first new
                // paragraph's length, the other new paragraphs follow, and the cut-off tail joins
                // the last of them. A host of 10 with the cursor at offset 4 and new lengths 3 and
                // 2 becomes 7 and 8.
                if (pt.Offset > 0)
                {
                    Paragraph p0 = this.fParagraphs[pt.Index] as Paragraph;
                    Paragraph p1 = paragraphs[0] as Paragraph;

                    int extra = p0.Length - pt.Offset;

                    p0.Length -= extra;
                    p0.Length += p1.Length;

                    int i = 1;
                    for (; i < paragraphs.Count; i++)
                    {
                        p1 = paragraphs[i] as Paragraph;

                        Paragraph p2 = new Paragraph(p1);

                        this.fParagraphs.Insert(pt.Index + i, p2);
                    }

                    p0 = this.fParagraphs[pt.Index + i - 1] as Paragraph;
                    p0.Length += extra;
                }
                else
                {
                    // Paragraph-start case: every new paragraph but the last goes before it, and
                    // the last one's length is added to the paragraph at the cursor, which keeps
                    // its properties. New lengths 3 and 2 before a paragraph of 10 give 3 and 12.
                    Paragraph p0 = this.fParagraphs[pt.Index] as Paragraph;
                    Paragraph p1;

                    int i = 0;
                    for (; i < paragraphs.Count - 1; i++)
                    {
                        p1 = paragraphs[i] as Paragraph;

                        Paragraph p2 = new Paragraph(p1);

                        this.fParagraphs.Insert(pt.Index, p2);

                        pt.Index++;
                    }

                    p1 = paragraphs[i] as Paragraph;
                    p0 = this.fParagraphs[pt.Index] as Paragraph;
                    p0.Length += p1.Length;
                }
            }
            else
            {
                // At the end of the text, every new paragraph except the trailing one is appended.
                int index = this.fParagraphs.Count;

                for (int i = 0; i < paragraphs.Count - 1; i++)
                {
                    Paragraph p1 = paragraphs[i] as Paragraph;
                    Paragraph p2 = new Paragraph(p1);

                    this.fParagraphs.Insert(index, p2);
                    index++;
                }
            }

            // Inserted paragraphs can use higher columns, so the column lists are grown to match.
            this.fCurrentColumns = this.CurrentColumns();

            while (this.fColumns.Count < this.fCurrentColumns)
            {
                this.fColumns.Add(ColumnWidth);
                this.fMargins.Add(0);
            }
        }

        /// <summary>
        /// Removes length characters at cursor from the paragraph lengths. When a deletion takes
        /// out a paragraph's closing break, the next paragraph merges into it and the earlier
        /// paragraph's properties win. Paragraphs [5, 5] with cursor 3 and length 3 become [7].
        /// </summary>
        private void RemoveParagraphs(int cursor, int length)
        {
            TextIndex pt = this.GetCursorParagraph(cursor);

            while (length > 0)
            {
                Paragraph p0 = this.fParagraphs[pt.Index] as Paragraph;

                if (pt.Offset > 0)
                {
                    int extra = Math.Min(p0.Length - pt.Offset, length);

                    p0.Length -= extra;

                    // This paragraph's break was removed, so the next paragraph's characters now
                    // belong to it. The loop continues at the same offset in the merged paragraph.
                    if (p0.Length == pt.Offset)
                    {
                        Paragraph p1 = this.fParagraphs[pt.Index + 1] as Paragraph;
                        p0.Length += p1.Length;
                        this.fParagraphs.RemoveAt(pt.Index + 1);
                    }

                    length -= extra;
                }
                else
                {
                    // From a paragraph start, a deletion that covers the whole paragraph removes
                    // it; a shorter one only shortens it.
                    if (length >= p0.Length - pt.Offset)
                    {
                        if (pt.Index < this.fParagraphs.Count - 1)
                        {
                            Paragraph p1 = this.fParagraphs[pt.Index + 1] as Paragraph;
                            p1.Length += pt.Offset;
                        }

                        length -= p0.Length - pt.Offset;

                        this.fParagraphs.RemoveAt(pt.Index);
                    }
                    else
                    {
                        p0.Length -= length;
                        length = 0;
                    }
                }
            }

            this.fCurrentColumns = this.CurrentColumns();

            while (this.fColumns.Count < this.fCurrentColumns)
            {
                this.fColumns.Add(ColumnWidth);
                this.fMargins.Add(0);
            }
        }

        /// <summary>
        /// Returns copies of the paragraphs a span touches. There is one per paragraph whose
        /// remaining part lies fully inside the span, sized to that part. Then comes one for the
        /// partly covered paragraph (possibly of length 0), or an empty default paragraph when the
        /// span runs past the last paragraph. Paragraphs [5, 5] with cursor 2 and length 4 give
        /// lengths 3 and 1.
        /// </summary>
        private ArrayList ParagraphsFromSpan(int cursor, int length)
        {
            ArrayList paragraphs = new ArrayList();
            TextIndex pt = this.GetCursorParagraph(cursor);

            while (pt.Index < this.fParagraphs.Count && length >= (this.fParagraphs[pt.Index] as Paragraph).Length - pt.Offset)
            {
                Paragraph paragraph = this.fParagraphs[pt.Index] as Paragraph;
                int extra = paragraph.Length - pt.Offset;

                // These copies have no box and a ListWidth of 0.
                Paragraph sample = new Paragraph(extra, paragraph.Alignment, paragraph.ListFormat, paragraph.Column, paragraph.Level, paragraph.Flags);

                paragraphs.Add(sample);

                pt.Index++;
                pt.Offset = 0;
                length -= extra;
            }

            if (pt.Index < this.fParagraphs.Count)
            {
                Paragraph paragraph = this.fParagraphs[pt.Index] as Paragraph;
                Paragraph sample = new Paragraph(length, paragraph.Alignment, paragraph.ListFormat, paragraph.Column, paragraph.Level, paragraph.Flags);

                paragraphs.Add(sample);
            }
            else
            {
                Paragraph p = new Paragraph(0, Alignment.Left, Garviria.Ink.ListFormat.None, 0, 0, new Flags());

                paragraphs.Add(p);
            }

            return paragraphs;
        }

        /// <summary>
        /// The highest Column among the paragraphs, plus one.
        /// </summary>
        private int CurrentColumns()
        {
            int columns = 0;
            foreach (Paragraph paragraph in this.fParagraphs)
            {
                columns = Math.Max(paragraph.Column, columns);
            }
            return columns + 1;
        }

        /// <summary>
        /// Measures every list marker and rebuilds fListWidths and fMargins before layout. It first
        /// folds the old margins back into the box and into the previous columns' widths, then
        /// recomputes the margins, then takes the new margins back out. A wider marker therefore
        /// grows the element to the left instead of pushing text to the right. Returns the adjusted
        /// box.
        /// </summary>
        private Rectangle FormatLists(IntPtr hdc, Rectangle box)
        {
            // Column 0's old margin goes back into the box. Column i's old margin is added to
            // column i - 1's inner width, which leaves column i's text start where it was.
            box.X += (int)this.fMargins[0];
            box.Width -= (int)this.fMargins[0];
            this.fMargins[0] = 0;

            for (int i = 1; i < this.fColumns.Count; i++)
            {
                this.fColumns[i - 1] = (int)this.fColumns[i - 1] + (int)this.fMargins[i];
                this.fMargins[i] = 0;
            }

            this.fListWidths.Clear();

            int cc = 0;
            int pc = 0;
            // character tracks the run at the start of each paragraph, and the marker is measured
            // in that run's font.
            Character character = this.fCharacters[pc] as Character;
            Font font = character.Font;
            if (font.Style != FontStyle.Regular)
            {
                font = new Font(font, Garviria.Ink.Format.GetSafeFontStyle(font.FontFamily, FontStyle.Regular));
            }

            IntPtr oldFont = Win32.SelectObject(hdc, CreateFont(hdc, font));

            int i0 = 0;
            Paragraph paragraph = this.fParagraphs[i0] as Paragraph;
            // style holds, per column, a stack of counters per level. It follows the same rules as
            // the numbering in Draw, so measured and drawn markers agree.
            Stack style = new Stack();

            while (true)
            {
                // A paragraph that is not a list ends with a ListWidth of 0.
                paragraph.ListWidth = 0;
                if (paragraph.ListFormat != Garviria.Ink.ListFormat.None)
                {
                    string text;

                    if (paragraph.ListFormat == Garviria.Ink.ListFormat.Numbered)
                    {
                        // Moving to a lower column drops the counters of the columns above it;
                        // reaching a new column starts fresh counters.
                        while (style.Count > paragraph.Column + 1)
                        {
                            style.Pop();
                        }
                        while (style.Count <= paragraph.Column)
                        {
                            style.Push(new Stack());
                        }

                        Stack stack = style.Peek() as Stack;
                        // Leaving a deeper level drops its counter, so a later return to that
                        // depth restarts at 1. Paragraphs that are not numbered leave the counters
                        // alone. Numbered levels 0, 0, 1, 0 give the markers 1., 2., a., 3.
                        while (stack.Count > paragraph.Level + 1)
                        {
                            stack.Pop();
                        }
                        while (stack.Count <= paragraph.Level)
                        {
                            stack.Push(0);
                        }

                        stack.Push((int)stack.Pop() + 1);

                        // The marker style depends on level plus column, so a paragraph at column
                        // 1 level 0 uses the second style.
                        text = FormatList(paragraph.Level + paragraph.Column, (int)stack.Peek());
                    }
                    else
                    {
                        text = FormatBullet(paragraph.Level + paragraph.Column);
                    }

                    IntPtr tempFont = IntPtr.Zero;
                    // Bullets are measured in the bullet symbol font at BulletScale of the run's
                    // size, and numbers in the run's font made regular.
                    if (paragraph.ListFormat == Garviria.Ink.ListFormat.Bullet)
                    {
                        tempFont = Win32.SelectObject(hdc, CreateFont(hdc, new Font("Wingdings", character.Font.Size * BulletScale)));
                    }
                    else if (character.Font.Style != FontStyle.Regular)
                    {
                        tempFont = Win32.SelectObject(hdc, CreateFont(hdc, new Font(character.Font, Garviria.Ink.Format.GetSafeFontStyle(character.Font.FontFamily, FontStyle.Regular))));
                    }

                    foreach (char ch in text)
                    {
                        // Each glyph's width is converted from pixels to layout units and added
                        // up; ListSeparator is added after the last glyph.
                        paragraph.ListWidth += Px2Hi(hdc, GetCharWidth(hdc, ch));
                    }

                    paragraph.ListWidth += ListSeparator;

                    if (tempFont != IntPtr.Zero)
                    {
                        Win32.DeleteObject(Win32.SelectObject(hdc, tempFont));
                    }
                }

                while (this.fListWidths.Count <= paragraph.Column)
                {
                    this.fListWidths.Add(new ArrayList());
                }

                ArrayList widths = this.fListWidths[paragraph.Column] as ArrayList;
                while(widths.Count <= paragraph.Level)
                {
                    widths.Add(0);
                }

                if (paragraph.ListFormat != Garviria.Ink.ListFormat.None)
                {
                    // Keeps the widest marker per column and level, and updates the column margin
                    // the same way as the XML constructor.
                    widths[paragraph.Level] = Math.Max(paragraph.ListWidth, (int)widths[paragraph.Level]);
                    this.fMargins[paragraph.Column] = Math.Max((int)widths[paragraph.Level] - paragraph.Level * IndentWidth, (int)this.fMargins[paragraph.Column]);
                }

                int px = paragraph.Length;

                i0++;
                if (i0 == this.fParagraphs.Count)
                {
                    break;
                }

                paragraph = this.fParagraphs[i0] as Paragraph;

                // Moves character past this paragraph's characters, so the next paragraph's marker
                // uses the run where that paragraph starts.
                while (px > 0)
                {
                    int extra = Math.Min(character.Length - cc, px);
                    cc += extra;

                    if (cc == character.Length)
                    {
                        cc = 0;
                        pc++;
                        character = this.fCharacters[pc] as Character;
                    }

                    px -= extra;
                }
            }

            Win32.DeleteObject(Win32.SelectObject(hdc, oldFont));

            // Takes the new column-0 margin back out, so the box's left edge moves left by it and
            // the text keeps its x.
            box.X -= (int)this.fMargins[0];
            box.Width += (int)this.fMargins[0];

            for (int i = 1; i < this.fColumns.Count; i++)
            {
                this.fColumns[i - 1] = (int)this.fColumns[i - 1] - (int)this.fMargins[i];
            }

            return box;
        }

        /// <summary>
        /// Lays the text out again. It measures each character through the screen DC and breaks
        /// lines at break characters, and at word boundaries where text would pass the column width
        /// (mid-word when one word is too wide). It snaps line heights to the spacing grid and
        /// stacks paragraphs into columns. Finally it sets the bounding box and the adornment box,
        /// and reruns once if widening collided with another element.
        /// </summary>
        private void Format()
        {
            if (this.fSuspend)
            {
                return;
            }
            bool changed = false;

            using (Graphics graphics = Graphics.FromHwnd(IntPtr.Zero))
            {
                IntPtr hdc = graphics.GetHdc();

                // FormatLists has to run first, because the column margins and list widths feed
                // every offset below.
                Rectangle box = this.FormatLists(hdc, this.BoundingBox);

                int width;

                // Auto width applies while every paragraph fits on one line. The layout width then
                // reaches to the page's wrap limit less MinWidth and box.X, at least MinWidth:
                // with a limit of 20000 and box.X 3000 it is 15730. Once text has wrapped, the
                // current box width is used.
                if (this.fAutoWidth && (this.fLines.Count <= this.fParagraphs.Count))
                {
                    if (box.X < Math.Max(Page.Stationery.MinWidth, Page.WrapSize.Width))
                    {
                        width = Math.Max(Math.Max(Page.Stationery.MinWidth, Page.WrapSize.Width) - MinWidth - box.X, MinWidth);
                    }
                    else
                    {
                        width = 7620;
                    }
                }
                else
                {
                    width = box.Width;
                }
                // The old first line's ascent is added here and the new one is subtracted at the
                // end, so the first baseline stays put when the first line's height changes.
                box.Y += ((Line)this.fLines[0]).Ascent;

                this.fLines.Clear();

                int tc = 0;
                int end = this.fText.Length;

                int characterOffset = 0;
                int characterIndex = 0;
                Character character = this.fCharacters[characterIndex] as Character;

                IntPtr hOldFont = Win32.SelectObject(hdc, CreateFont(hdc, character.Font));
                Win32.TEXTMETRIC metrics = new Win32.TEXTMETRIC();
                // metrics comes from the full-size font even for superscript and subscript runs.
                // Those runs therefore keep a normal line height, while their widths are measured
                // in the reduced font selected next.
                Win32.GetTextMetrics(hdc, ref metrics);

                if (character.Baseline != Baseline.Normal)
                {
                    Win32.DeleteObject(Win32.SelectObject(hdc, CreateFont(hdc, character.Font, BaselineScale, BaselineScale)));
                }

                int paragraphOffset = 0;
                int index = 0;
                Paragraph paragraph = this.fParagraphs[index] as Paragraph;
                // offsetV is the indent for the paragraph's level.
                int offsetV = paragraph.Level * IndentWidth;

                paragraph.BoundingBox = Rectangle.Empty;

                // The same column-stacking stack as in the XML constructor and Draw.
                Stack tempStack = new Stack();

                int offset = 0;
                for (int tempColumn = 0; tempColumn < paragraph.Column; tempColumn++)
                {
                    offset += DefaultLeftMargin + (int)this.fMargins[tempColumn] + (int)this.fColumns[tempColumn] + DefaultRightMargin + Separator;
                }
                offset += DefaultLeftMargin + (int)this.fMargins[paragraph.Column];
                // columnWidth is what remains of width after this column's text start.
                int columnWidth = width - DefaultLeftMargin - offset;

                // If that is below MinWidth for column 0, or below ColumnWidth for later columns,
                // an auto-width element uses that minimum and a fixed one its stored width. width
                // then grows to fit.
                if (columnWidth < (paragraph.Column > 0 ? ColumnWidth : MinWidth))
                {
                    columnWidth = this.fAutoWidth ? (paragraph.Column > 0 ? ColumnWidth : MinWidth) : (int)this.fColumns[paragraph.Column];
                    width = offset + columnWidth + DefaultLeftMargin;
                }

                // A column followed by a higher column, or a middle column, keeps its stored inner
                // width; only the last column stretches to the remaining width.
                if ((index < this.fParagraphs.Count - 1 && (this.fParagraphs[index + 1] as Paragraph).Column > paragraph.Column) || (paragraph.Column > 0 && paragraph.Column < this.fCurrentColumns - 1))
                {
                    columnWidth = (int)this.fColumns[paragraph.Column];
                }

                // A flag whose IconIndex is 80 takes no room; every other flag adds FLAG_SIZE.
                int flagsWidth = 0;
                foreach (Flag flag in paragraph.Flags)
                {
                    if (flag.IconIndex != 80)
                    {
                        flagsWidth += TextElement.FLAG_SIZE;
                    }
                }

                // adornmentWidth is how far the flags reach beyond the space left of the text,
                // meaning the left margin and the list width. The widest value over all paragraphs
                // is kept for fBoundingBoxWithAdornments.
                int adornmentWidth = Math.Max(flagsWidth - (offset - DefaultLeftMargin - (int)(this.fListWidths[paragraph.Column] as ArrayList)[paragraph.Level]), 0);

                // Word state holds the start, width and metrics of the word being read. Line state
                // holds lineStart, lineEnd (just after the last whitespace), la and lb (first word
                // start and last word end), and the A, B and C widths.
                int wordStart = -1;
                int wordWidth = 0;
                int wordAscent = 0;
                int wordDescent = 0;
                int lineStart = 0;
                int lineEnd = lineStart;
                int la = -1;
                int lb = -1;
                int widthA = 0;
                int widthB = 0;
                int widthC = 0;
                int lineAscent = 0;
                int lineDescent = 0;
                int maxWidth = 0;
                // top is the y of the current paragraph row, relative to the text origin.
                // lastDescent is the previous line's descent, used for line spacing.
                int top = 0;
                int lastDescent = 0;

                while (true)
                {
                    // Handles the text in chunks that end at the end of the current run or
                    // paragraph, whichever comes first, so font and paragraph state stay fixed
                    // within a chunk.
                    int extra = end;
                    extra = Math.Min(tc + character.Length - characterOffset, extra);
                    extra = Math.Min(tc + paragraph.Length - paragraphOffset, extra);

                    int length = extra - tc;

                    for (; tc < extra; tc++)
                    {
                        char ch = this.fText[tc];
                        // Character widths are measured in pixels and converted to layout units.
                        int w = Px2Hi(hdc, GetCharWidth(hdc, ch));
                        // Control characters count as whitespace, so break characters also close
                        // words.
                        bool ws = ch < ' ' || Char.IsWhiteSpace(ch);

                        if (ws)
                        {
                            // Whitespace ends a pending word. The first word sets la and turns the
                            // whitespace seen so far into WidthA; later words add the whitespace
                            // between words to WidthB. The word's width and metrics then join the
                            // line.
                            if (wordStart != -1)
                            {
                                if (la == -1)
                                {
                                    la = wordStart;
                                    widthA = widthC;
                                }
                                else
                                {
                                    widthB += widthC;
                                }

                                widthC = 0;
                                lb = tc;

                                widthB += wordWidth;
                                lineAscent = Math.Max(wordAscent, lineAscent);
                                lineDescent = Math.Max(wordDescent, lineDescent);

                                wordStart = -1;
                                wordWidth = 0;
                                wordAscent = 0;
                                wordDescent = 0;
                            }

                            lineEnd = tc + 1;

                            widthC += w;
                            // A break character sets the line height only when the line has none
                            // yet. An empty line therefore takes the height of its break's font,
                            // while a break never enlarges a line that holds text.
                            if ((ch != ParagraphBreak && ch != LineBreak) || lineAscent == 0 || lineDescent == 0)
                            {
                                lineAscent = Math.Max(metrics.tmAscent, lineAscent);
                                lineDescent = Math.Max(metrics.tmDescent, lineDescent);
                            }
                        }

                        // A line ends at a LineBreak or ParagraphBreak. It also ends before a
                        // non-whitespace character that would push the line past columnWidth less
                        // the indent, unless that character is the line's first.
                        if (tc == end || ch == LineBreak || ch == ParagraphBreak || (!ws && (widthA + widthB + widthC + wordWidth + w) > (columnWidth - offsetV) && tc > lineStart))
                        {
                            // Overflow inside a word that began at the line start leaves no space
                            // to break at. The word is cut here and its first part closes the
                            // line.
                            if (tc != end && ch != LineBreak && ch != ParagraphBreak && wordStart == lineStart)
                            {
                                lineEnd = tc;
                                if (la == -1)
                                {
                                    la = wordStart;
                                    widthA = widthC;
                                }
                                else
                                {
                                    widthB += widthC;
                                }

                                widthC = 0;
                                lb = tc;

                                widthB += wordWidth;
                                lineAscent = Math.Max(wordAscent, lineAscent);
                                lineDescent = Math.Max(wordDescent, lineDescent);

                                wordStart = -1;
                                wordWidth = 0;
                                wordAscent = 0;
                                wordDescent = 0;
                            }

                            // A line without words has la and lb at its start, so all of it falls
                            // into segment C.
                            if (la == -1)
                            {
                                la = lineStart;
                            }

                            if (lb == -1)
                            {
                                lb = lineStart;
                            }

                            // Line metrics are in pixels and are converted to layout units.
                            int ascent = Py2Hi(hdc, lineAscent);
                            int descent = Py2Hi(hdc, lineDescent);

                            if (this.fLineSpacingAscent > 0 || this.fLineSpacingDescent > 0)
                            {
                                // First line: the ascent rounds up to a multiple of the spacing
                                // ascent, so 380 with a spacing ascent of 300 becomes 600.
                                if (this.fLines.Count == 0 && this.fLineSpacingAscent > 0)
                                {
                                    ascent = ((ascent + this.fLineSpacingAscent - 1) / this.fLineSpacingAscent) * this.fLineSpacingAscent;
                                }
                                else if (this.fLines.Count > 0)
                                {
                                    // Later lines: the ascent is chosen so that the previous
                                    // descent plus this ascent, the baseline-to-baseline distance,
                                    // is a multiple of the spacing. With lastDescent 100, ascent
                                    // 350 and spacing 400, the ascent becomes 700.
                                    int spacing = this.fLineSpacingAscent + this.fLineSpacingDescent;
                                    ascent = ((lastDescent + ascent + spacing - 1) / spacing) * spacing - lastDescent;
                                }

                                if (this.fLineSpacingDescent > 0)
                                {
                                    // The descent rounds up to a multiple of the spacing descent.
                                    descent = ((descent + this.fLineSpacingDescent - 1) / this.fLineSpacingDescent) * this.fLineSpacingDescent;
                                }
                            }

                            // Segments come from the marks: leading whitespace, then words, then
                            // trailing whitespace up to lineEnd. After a normal overflow lineEnd
                            // is where the unfinished word starts, and the word state is kept, so
                            // that word carries over to the next line.
                            Line line = new Line(la - lineStart, lb - la, lineEnd - lb);

                            line.WidthA = widthA;
                            line.WidthB = widthB;
                            line.WidthC = widthC;
                            line.Ascent = ascent;
                            line.Descent = descent;

                            this.fLines.Add(line);

                            lineStart = lineEnd;
                            la = -1;
                            lb = -1;
                            widthA = 0;
                            widthB = 0;
                            widthC = 0;
                            lineAscent = 0;
                            lineDescent = 0;

                            lastDescent = descent;

                            // The paragraph's box grows by each line's height, and its width is
                            // that of its widest line.
                            paragraph.BoundingBox.Width = Math.Max(line.Width, paragraph.Width);
                            paragraph.BoundingBox.Height += line.Height;

                            // At the paragraph's break its box is positioned, and the column stack
                            // is updated as in the XML constructor.
                            if (ch == ParagraphBreak)
                            {
                                paragraph.BoundingBox.X = offset - DefaultLeftMargin - (int)(this.fListWidths[paragraph.Column] as ArrayList)[paragraph.Level] + paragraph.Level * IndentWidth;
                                paragraph.BoundingBox.Y = top;

                                tempStack.Push(top + paragraph.Height);

                                if (index != this.fParagraphs.Count - 1 && (this.fParagraphs[index + 1] as Paragraph).Column > paragraph.Column)
                                {
                                    while (tempStack.Count < (this.fParagraphs[index + 1] as Paragraph).Column)
                                    {
                                        tempStack.Push(0);
                                    }
                                }
                                else
                                {
                                    // Only a paragraph not followed by a higher column adds to the
                                    // content width used by auto width: its column offset, indent,
                                    // widest line and right margin.
                                    maxWidth = Math.Max(offset + offsetV + paragraph.Width + DefaultRightMargin, maxWidth);

                                    int column = index < this.fParagraphs.Count - 1 ? (this.fParagraphs[index + 1] as Paragraph).Column : 0;

                                    while (tempStack.Count > column)
                                    {
                                        top = Math.Max((int)tempStack.Peek(), top);
                                        tempStack.Pop();
                                    }
                                }

                                // With line spacing, lastDescent is recomputed from the grid
                                // anchored at the first line, because top may have moved back for
                                // a side-by-side column or forward to the tallest bottom. With
                                // spacing 400 and a first ascent of 300, top 0 gives 100, so the
                                // next baseline lands on the grid.
                                if (this.fLineSpacingAscent > 0 || this.fLineSpacingDescent > 0)
                                {
                                    int spacing = this.fLineSpacingAscent + this.fLineSpacingDescent;
                                    Line first = this.fLines[0] as Line;
                                    if (top == 0)
                                    {
                                        lastDescent = ((first.Ascent + spacing - 1) / spacing) * spacing - first.Ascent;
                                    }
                                    else
                                    {
                                        lastDescent = spacing - first.Ascent + (top - (top / spacing) * spacing);
                                    }
                                }
                            }
                        }

                        // A non-whitespace character starts or extends the pending word, whose
                        // height uses the full-size metrics.
                        if (!ws)
                        {
                            if (wordStart == -1)
                            {
                                wordStart = tc;
                            }

                            wordWidth += w;
                            wordAscent = Math.Max(metrics.tmAscent, wordAscent);
                            wordDescent = Math.Max(metrics.tmDescent, wordDescent);
                        }
                    }

                    // The closing break is the last character, so the loop ends right after the
                    // final line is made.
                    if (tc == end)
                    {
                        break;
                    }

                    paragraphOffset += length;
                    // Entering the next paragraph recomputes its indent, column start, column
                    // width and flag overhang, the same way as for the first paragraph.
                    if (paragraphOffset == paragraph.Length)
                    {
                        paragraphOffset = 0;
                        index++;
                        paragraph = this.fParagraphs[index] as Paragraph;
                        offsetV = paragraph.Level * IndentWidth;
                        paragraph.BoundingBox = Rectangle.Empty;

                        offset = 0;
                        for (int tempColumn = 0; tempColumn < paragraph.Column; tempColumn++)
                        {
                            offset += DefaultLeftMargin + (int)this.fMargins[tempColumn] + (int)this.fColumns[tempColumn] + DefaultRightMargin + Separator;
                        }
                        offset += DefaultLeftMargin + (int)this.fMargins[paragraph.Column];

                        columnWidth = width - DefaultLeftMargin - offset;

                        if (columnWidth < (paragraph.Column > 0 ? ColumnWidth : MinWidth))
                        {
                            columnWidth = this.fAutoWidth ? (paragraph.Column > 0 ? ColumnWidth : MinWidth) : (int)this.fColumns[paragraph.Column];
                            width = offset + columnWidth + DefaultLeftMargin;
                        }

                        if ((index < this.fParagraphs.Count - 1 && (this.fParagraphs[index + 1] as Paragraph).Column > paragraph.Column) || (paragraph.Column > 0 && paragraph.Column < this.fCurrentColumns - 1))
                        {
                            columnWidth = (int)this.fColumns[paragraph.Column];
                        }

                        flagsWidth = 0;
                        foreach (Flag flag in paragraph.Flags)
                        {
                            if (flag.IconIndex != 80)
                            {
                                flagsWidth += TextElement.FLAG_SIZE;
                            }
                        }

                        adornmentWidth = Math.Max(flagsWidth - (offset - DefaultLeftMargin - (int)(this.fListWidths[paragraph.Column] as ArrayList)[paragraph.Level]), adornmentWidth);
                    }

                    characterOffset += length;
                    // Entering the next run selects its font and reads its metrics. The font being
                    // replaced is deleted as it is swapped out.
                    if (characterOffset == character.Length)
                    {
                        characterOffset = 0;
                        characterIndex++;
                        character = this.fCharacters[characterIndex] as Character;

                        Win32.DeleteObject(Win32.SelectObject(hdc, CreateFont(hdc, character.Font)));
                        Win32.GetTextMetrics(hdc, ref metrics);

                        if (character.Baseline != Baseline.Normal)
                        {
                            Win32.DeleteObject(Win32.SelectObject(hdc, CreateFont(hdc, character.Font, BaselineScale, BaselineScale)));
                        }
                    }
                }

                Win32.DeleteObject(Win32.SelectObject(hdc, hOldFont));

                // bb starts from the list-adjusted box; its Y is corrected after the width is
                // settled.
                Rectangle bb = box;
                bb.Y += HeaderHeight;

                if (this.fAutoWidth)
                {
                    // When every paragraph is one line, the width shrinks to the content
                    // (maxWidth), but never below the margins plus MinWidth.
                    if (this.fLines.Count <= this.fParagraphs.Count)
                    {
                        bb.Width = Math.Max(DefaultLeftMargin + (int)this.fMargins[0] + MinWidth + DefaultRightMargin, maxWidth);

                        // check horizontal enclosure...
                        if (bb.Right > box.Right)
                        {
                            // If the content now reaches further right than before, it stops at
                            // any other element that overlaps it vertically and whose left edge
                            // lies between the old and new right edges. The width then ends at
                            // that edge, AutoWidth is turned off and Format runs again.
                            foreach (Element element in Page.DrawElements)
                            {
                                if (element != this)
                                {
                                    Rectangle eb = element.BoundingBox;

                                    // The two vertical spans overlap when the one that starts
                                    // lower begins before the other one ends.
                                    if (((bb.Y < eb.Y) ? (eb.Y < bb.Bottom) : (bb.Y < eb.Bottom)) && (eb.Left >= box.Right && eb.Left <= bb.Right))
                                    {
                                        bb.Width = eb.Left - bb.X;
                                        this.fAutoWidth = false;
                                        changed = true;
                                    }
                                }
                            }
                        }

                        if (bb.Left < box.Left)
                        {
                            foreach (Element element in Page.DrawElements)
                            {
                                if (element != this)
                                {
                                    Rectangle eb = element.BoundingBox;

                                    if (((bb.Y < eb.Y) ? (eb.Y < bb.Bottom) : (bb.Y < eb.Bottom)) && (eb.Right <= box.Left && eb.Right >= bb.Left))
                                    {
                                        bb.X = eb.Right;
                                        this.fAutoWidth = false;
                                        changed = true;
                                    }
                                }
                            }
                        }
                        // end check...
                    }
                    else
                    {
                        // Wrapped text keeps the full layout width.
                        bb.Width = Math.Max(DefaultLeftMargin + (int)this.fMargins[0] + MinWidth + DefaultRightMargin, width);
                    }
                }
                else
                {
                    // A fixed width never shrinks below the current box width, but it can grow
                    // when a column's minimum forced width up.
                    bb.Width = Math.Max(box.Width, width);
                }

                // bb.Y ends at the previous top plus the old first ascent minus the new one. The
                // height is the header plus the bottom of the last paragraph row.
                bb.Y -= ((Line)this.fLines[0]).Ascent + HeaderHeight;
                bb.Height = HeaderHeight + top;

                base.BoundingBox = bb;
                // The adornment box extends left by adornmentWidth.
                this.fBoundingBoxWithAdornments = bb;
                this.fBoundingBoxWithAdornments.X -= adornmentWidth;
                this.fBoundingBoxWithAdornments.Width += adornmentWidth;

                graphics.ReleaseHdc(hdc);
            }

            // Reruns at most once per collision: AutoWidth is now false, so the rerun skips the
            // auto-width branch and its collision checks.
            if (changed)
            {
                this.Format();
            }
        }
        #endregion

        #region - Clone -
        public override object Clone()
        {
            return new TextElement(this);
        }
        #endregion
        #region - Draw -
        /// <summary>
        /// Draws selection, list markers, flags and text with GDI in device pixels. The Graphics is
        /// switched to an identity transform; each line's start is mapped through the saved
        /// transform, and characters are spaced by GetLineCharWidths. The text is walked in
        /// segments that never cross a run, line or selection boundary. GDI calls are skipped for
        /// lines outside the clip area, but the walk still moves through them.
        /// </summary>
        public override void Draw(DrawElementArgs args)
        {
            lock (this.SyncRoot)
            {
                this.DrawSelection(args.Graphics, args.ClipRectangle, args.Selection, args.HighlightElementColor);

                Graphics g = args.Graphics;
                Matrix m = g.Transform;
                g.Transform = new Matrix();

                // scaleX and scaleY are the zoom relative to real size. With a transform that maps
                // 2540 layout units to one inch of device pixels, both are 1.
                float scaleX = m.Elements[0] * 2540 / g.DpiX;
                float scaleY = m.Elements[3] * 2540 / g.DpiY;

                IntPtr hdc = g.GetHdc();

                // Transparent background and baseline alignment: y0 is the baseline, and text does
                // not paint its own background.
                int prevMode = Win32.SetBkMode(hdc, Win32.TRANSPARENT);
                uint prevAlign = Win32.SetTextAlign(hdc, Win32.TA_BASELINE | Win32.TA_NOUPDATECP);

                #region - Begin Selection Ranges -
                // Finds this element's entry in an element selection, so that its character ranges
                // can be highlighted.
                ElementSelectionElement elementSelection = null;

                if (args.Selection is ElementSelection)
                {
                    ElementSelection sel = args.Selection as ElementSelection;

                    foreach (ElementSelectionPage page in sel)
                    {
                        if (page.Page == this.Page)
                        {
                            foreach (ElementSelectionElement ese in page)
                            {
                                if (ese.Element == this)
                                {
                                    elementSelection = ese;
                                    break;
                                }
                            }
                        }

                        if (elementSelection != null)
                        {
                            break;
                        }
                    }
                }

                // s0 to s1 is the next selected range to meet, starting with the one that has the
                // smallest start; int.MaxValue means no range.
                int s0 = int.MaxValue;
                int s1 = int.MaxValue;

                if (elementSelection != null)
                {
                    foreach (ElementSelectionRange range in elementSelection)
                    {
                        int r0 = Math.Min(range.Anchor, range.Cursor);
                        int r1 = Math.Max(range.Anchor, range.Cursor);

                        if (r0 < s0)
                        {
                            s0 = r0;
                            s1 = r1;
                        }
                    }
                }

                #endregion


                // Paragraph positions are relative to the element box, and box is the area to
                // repaint, both in layout units.
                Rectangle clipRectangle = this.BoundingBox;
                Rectangle box = args.ClipRectangle;
                int cursor = 0;
                int end = this.fText.Length;
                int paragraphOffset = 0;
                int paragraphIndex = 0;
                Paragraph paragraph = this.fParagraphs[paragraphIndex] as Paragraph;
                int offsetV = paragraph.Level * IndentWidth;
                int lineOffset = 0;
                int lineIndex = 0;
                Line line = this.fLines[lineIndex] as Line;
                int characterOffset = 0;
                int characterIndex = 0;
                Character character = this.fCharacters[characterIndex] as Character;
                Font font = character.Font;
                Color color = character.Color;
                // Linked runs are drawn underlined in pure blue, whatever their own colour.
                if (character.Link != null && character.Link.Length > 0)
                {
                    font = new Font(font, Garviria.Ink.Format.GetSafeFontStyle(font.FontFamily, font.Style | FontStyle.Underline));
                    color = Color.FromArgb(0, 0, 255);
                }
                IntPtr hOldFont = Win32.SelectObject(hdc, CreateFont(hdc, font, scaleX, scaleY));


                Win32.TEXTMETRIC metrics = new Win32.TEXTMETRIC();
                Win32.GetTextMetrics(hdc, ref metrics);

                // realMetrics keeps the full-size metrics, while metrics switches to the reduced
                // font for superscript and subscript; both are needed to shift the baseline.
                Win32.TEXTMETRIC realMetrics = metrics;
                if (character.Baseline != Baseline.Normal)
                {
                    Win32.DeleteObject(Win32.SelectObject(hdc, CreateFont(hdc, font, scaleX * BaselineScale, scaleY * BaselineScale)));
                    Win32.GetTextMetrics(hdc, ref metrics);
                }

                Stack stack = new Stack();

                int left = clipRectangle.X;
                for (int column = 0; column < paragraph.Column; column++)
                {
                    left += DefaultLeftMargin + (int)this.fMargins[column] + (int)this.fColumns[column] + DefaultRightMargin + Separator;
                }
                left += DefaultLeftMargin + (int)this.fMargins[paragraph.Column];

                // top is the y of the current paragraph row; the first row starts below the
                // header.
                int top = clipRectangle.Y + HeaderHeight;
                // Width from the column's text start to the box's right edge less a margin. Middle
                // columns, and columns followed by a higher one, use their stored width, as in
                // Format.
                int width = clipRectangle.Right - DefaultLeftMargin - left;

                if ((paragraphIndex < this.fParagraphs.Count - 1 && (this.fParagraphs[paragraphIndex + 1] as Paragraph).Column > paragraph.Column) || (paragraph.Column > 0 && paragraph.Column < this.fCurrentColumns - 1))
                {
                    width = (int)this.fColumns[paragraph.Column];
                }

                int x = left + offsetV;
                int y = top;

                int x0 = 0;
                int y0 = 0;

                int[] widths = null;

                Stack list = new Stack();

                while (true)
                {
                    // At each line start, visibility is decided. A line overlapping the clip area
                    // vertically gets its device baseline start, alignment offset included, and
                    // its pixel widths; otherwise widths stays null and nothing is drawn for that
                    // line.
                    if (lineOffset == 0)
                    {
                        if (y + line.Height > box.Y && y < box.Bottom)
                        {
                            Point[] p = new Point[] { new Point(x + GetLineOffset(line, paragraph.Alignment, width - offsetV), y + line.Ascent) };
                            m.TransformPoints(p);

                            x0 = p[0].X;
                            y0 = p[0].Y;

                            widths = this.GetLineCharWidths(hdc, lineIndex, scaleX, scaleY);
                        }
                        else
                        {
                            widths = null;
                        }
                    }

                    // At each paragraph start the list marker is drawn left of the text.
                    if (paragraphOffset == 0)
                    {
                        if (paragraph.ListFormat != Garviria.Ink.ListFormat.None)
                        {
                            string text;

                            if (paragraph.ListFormat == Garviria.Ink.ListFormat.Numbered)
                            {
                                // Counters follow the same rules as FormatLists and advance even
                                // for paragraphs that are not drawn, so numbers after scrolled-off
                                // paragraphs stay correct.
                                while (list.Count > paragraph.Column + 1)
                                {
                                    list.Pop();
                                }
                                while (list.Count <= paragraph.Column)
                                {
                                    list.Push(new Stack());
                                }

                                Stack stack2 = list.Peek() as Stack;
                                while (stack2.Count > paragraph.Level + 1)
                                {
                                    stack2.Pop();
                                }

                                while (stack2.Count <= paragraph.Level)
                                {
                                    stack2.Push(0);
                                }

                                stack2.Push((int)stack2.Pop() + 1);

                                text = FormatList(paragraph.Level + paragraph.Column, (int)stack2.Peek());
                            }
                            else
                            {
                                text = FormatBullet(paragraph.Level + paragraph.Column);
                            }

                            if (widths != null)
                            {
                                IntPtr tempFont = IntPtr.Zero;
                                if (paragraph.ListFormat == Garviria.Ink.ListFormat.Bullet)
                                {
                                    tempFont = Win32.SelectObject(hdc, CreateFont(hdc, new Font("Wingdings", character.Font.Size * BulletScale), scaleX, scaleY));
                                }
                                else if (character.Font.Style != FontStyle.Regular)
                                {
                                    tempFont = Win32.SelectObject(hdc, CreateFont(hdc, new Font(character.Font, Garviria.Ink.Format.GetSafeFontStyle(character.Font.FontFamily, FontStyle.Regular)), scaleX, scaleY));
                                }

                                uint prevColor = Win32.SetTextColor(hdc, (uint)ColorTranslator.ToWin32(color));

                                // Bullets start at the level's widest marker width left of the
                                // text, so bullets of one level line up. Numbers start at their
                                // own ListWidth, so each ends ListSeparator before the text and
                                // numbers are right-aligned.
                                if (paragraph.ListFormat == Garviria.Ink.ListFormat.Bullet)
                                {
                                    Win32.TextOut(hdc, x0 - Hi2Px(hdc, (int)((ArrayList)this.fListWidths[paragraph.Column])[paragraph.Level], scaleX), y0, text.ToCharArray(0, text.Length), text.Length);
                                }
                                else
                                {
                                    Win32.TextOut(hdc, x0 - Hi2Px(hdc, paragraph.ListWidth, scaleX), y0, text.ToCharArray(0, text.Length), text.Length);
                                }

                                Win32.SetTextColor(hdc, prevColor);
                                
                                if (tempFont != IntPtr.Zero)
                                {
                                    Win32.DeleteObject(Win32.SelectObject(hdc, tempFont));
                                }
                            }
                        }

                        // Flags are drawn through the Graphics object. The DC is released and the
                        // transform restored first, and afterwards the identity transform and the
                        // DC are taken back.
                        if (paragraph.Flags.Count > 0 && args.DrawFlags && widths != null)
                        {
                            g.ReleaseHdc(hdc);
                            g.Transform = m;

                            // Icons sit on the first line's baseline, left of the left margin and
                            // list width, and are stacked leftwards from the last flag. A flag
                            // with IconIndex 80 takes no place.
                            Point flagLocation = new Point(x, y + line.Ascent);
                            flagLocation.X -= DefaultLeftMargin + (int)((ArrayList)this.fListWidths[paragraph.Column])[paragraph.Level];
                            flagLocation.Y -= FLAG_SIZE;

                            // flags are stacked from the paragraph outwards, last flag closest to the text
                            for (int i = paragraph.Flags.Count - 1; i >= 0; i--)
                            {
                                Flag flag = paragraph.Flags[i];
                                if (flag.IconIndex != 80)
                                {
                                    flagLocation.X -= FLAG_SIZE;
                                    this.DrawFlag(g, args.ClipRectangle, flag, flagLocation);
                                }
                            }

                            g.Transform = new Matrix();
                            hdc = g.GetHdc();
                        }
                    }

                    #region - Begin Selection Range Scan -
                    // A segment ends at the next selection start or end, the end of the run or the
                    // end of the line, whichever comes first. With selection 5 to 9, a run of 20
                    // and a line of 12, the segment from 0 ends at 5, and 5 to 9 is then drawn
                    // selected. Paragraph ends need no check, since a paragraph break always ends
                    // a line.
                    int e = end;

                    if (cursor < s0)
                    {
                        e = Math.Min(s0, e);
                    }

                    if (cursor < s1)
                    {
                        e = Math.Min(s1, e);
                    }
                    #endregion

                    bool selected = false;
                    if (s0 <= cursor && cursor < s1)
                    {
                        selected = true;
                    }

                    e = Math.Min(cursor + character.Length - characterOffset, e);
                    e = Math.Min(cursor + line.Length - lineOffset, e);
                    int ex = e - cursor;
                    if (widths != null)
                    {
                        string drawText = this.fText.ToString(cursor, ex);

                        // Pixel widths for this segment alone, taken from the line's widths at the
                        // current line offset.
                        int[] widths2 = new int[ex];
                        int sum = 0;
                        for (int i = 0; i < ex; i++)
                        {
                            widths2[i] = widths[lineOffset + i];
                            sum += widths2[i];
                        }

                        uint textColor;

                        // Selected text gets a highlight-coloured block covering the font's ascent
                        // and descent, and is drawn in the highlight text colour.
                        if (selected)
                        {
                            IntPtr tempBrush = Win32.SelectObject(hdc, Win32.CreateSolidBrush((uint)ColorTranslator.ToWin32(Color.FromKnownColor(KnownColor.Highlight))));

                            Win32.PatBlt(hdc, x0, y0 - metrics.tmAscent, sum, metrics.tmAscent + metrics.tmDescent, Win32.PATCOPY);

                            Win32.DeleteObject(Win32.SelectObject(hdc, tempBrush));

                            textColor = (uint)ColorTranslator.ToWin32(Color.FromKnownColor(KnownColor.HighlightText));
                        }
                        else
                        {
                            textColor = (uint)ColorTranslator.ToWin32(color);

                            #region - Highlighting -
                            // Otherwise each flag with a BackColor paints behind the text, and a
                            // ForeColor replaces the text colour; with several flags, the last one
                            // wins.
                            if (args.DrawFlags)
                            {
                                foreach (Flag flag in paragraph.Flags)
                                {
                                    if (flag.BackColor != Color.Empty)
                                    {
                                        IntPtr tempBrush = Win32.SelectObject(hdc, Win32.CreateSolidBrush((uint)ColorTranslator.ToWin32(flag.BackColor)));

                                        Win32.PatBlt(hdc, x0, y0 - metrics.tmAscent, sum, metrics.tmAscent + metrics.tmDescent, Win32.PATCOPY);

                                        Win32.DeleteObject(Win32.SelectObject(hdc, tempBrush));
                                    }

                                    if (flag.ForeColor != Color.Empty)
                                    {
                                        textColor = (uint)ColorTranslator.ToWin32(flag.ForeColor);
                                    }
                                }
                            }
                            #endregion
                        }

                        textColor = Win32.SetTextColor(hdc, textColor);

                        Win32.RECT rect = new Win32.RECT();
                        int ty = y0;

                        // Superscript lines up the small font's top with the full font's top, and
                        // subscript lines up their bottoms. A full ascent of 20 and a reduced one
                        // of 15 raise the baseline by 5 pixels.
                        if (character.Baseline == Baseline.Superscript)
                        {
                            ty = y0 - realMetrics.tmAscent + metrics.tmAscent;
                        }
                        else if (character.Baseline == Baseline.Subscript)
                        {
                            ty = y0 + realMetrics.tmDescent - metrics.tmDescent;
                        }

                        // A trailing control character, such as a break, is left out of the count,
                        // so it is never drawn.
                        Win32.ExtTextOut(hdc, x0, ty, 0, ref rect, drawText.ToCharArray(0, drawText.Length), (uint)(drawText[ex - 1] < ' ' ? ex - 1 : ex), widths2);

                        Win32.SetTextColor(hdc, textColor);

                        x0 += sum;
                    }

                    // The last segment ends at the closing break.
                    if (cursor + ex == end)
                    {
                        break;
                    }

                    lineOffset += ex;
                    // Next line: y moves down by the line height.
                    if (lineOffset == line.Length)
                    {
                        y += line.Height;
                        lineOffset = 0;
                        lineIndex++;
                        line = this.fLines[lineIndex] as Line;
                    }

                    paragraphOffset += ex;
                    // Next paragraph: column stacking as in Format, then a new start x and width
                    // for that paragraph's column.
                    if (paragraphOffset == paragraph.Length)
                    {
                        stack.Push(top + paragraph.Height);

                        if (paragraphIndex != this.fParagraphs.Count - 1 && (this.fParagraphs[paragraphIndex + 1] as Paragraph).Column > paragraph.Column)
                        {
                            while (stack.Count < (this.fParagraphs[paragraphIndex + 1] as Paragraph).Column)
                            {
                                stack.Push(0);
                            }
                        }
                        else
                        {
                            int col = paragraphIndex < this.fParagraphs.Count - 1 ? (this.fParagraphs[paragraphIndex + 1] as Paragraph).Column : 0;

                            while (stack.Count > col)
                            {
                                top = Math.Max((int)stack.Peek(), top);
                                stack.Pop();
                            }
                        }

                        paragraphOffset = 0;
                        paragraphIndex++;
                        paragraph = this.fParagraphs[paragraphIndex] as Paragraph;
                        offsetV = paragraph.Level * IndentWidth;
                        left = clipRectangle.X;
                        for (int column = 0; column < paragraph.Column; column++)
                        {
                            left += DefaultLeftMargin + (int)this.fMargins[column] + (int)this.fColumns[column] + DefaultRightMargin + Separator;
                        }
                        left += DefaultLeftMargin + (int)this.fMargins[paragraph.Column];
                        width = clipRectangle.Right - DefaultLeftMargin - left;

                        if ((paragraphIndex < this.fParagraphs.Count - 1 && (this.fParagraphs[paragraphIndex + 1] as Paragraph).Column > paragraph.Column) || (paragraph.Column > 0 && paragraph.Column < this.fCurrentColumns - 1))
                        {
                            width = (int)this.fColumns[paragraph.Column];
                        }

                        x = left + offsetV;
                        y = top;
                    }

                    characterOffset += ex;
                    // Next run: its font, link styling and metrics are selected the same way as at
                    // the start.
                    if (characterOffset == character.Length)
                    {
                        characterOffset = 0;
                        characterIndex++;
                        character = this.fCharacters[characterIndex] as Character;
                        font = character.Font;
                        color = character.Color;
                        if (character.Link != null && character.Link.Length > 0)
                        {
                            font = new Font(font, Garviria.Ink.Format.GetSafeFontStyle(font.FontFamily, font.Style | FontStyle.Underline));
                            color = Color.FromArgb(0, 0, 255);
                        }

                        Win32.DeleteObject(Win32.SelectObject(hdc, CreateFont(hdc, font, scaleX, scaleY)));
                        Win32.GetTextMetrics(hdc, ref metrics);

                        realMetrics = metrics;
                        if (character.Baseline != Baseline.Normal)
                        {
                            Win32.DeleteObject(Win32.SelectObject(hdc, CreateFont(hdc, font, scaleX * BaselineScale, scaleY * BaselineScale)));
                            Win32.GetTextMetrics(hdc, ref metrics);
                        }
                    }

                    cursor += ex;

                    #region - Selection Update (selected cursors are positions) -
                    // When the cursor reaches the end of the current selected range, the next
                    // range that starts at or after the cursor becomes s0 to s1.
                    if (elementSelection != null)
                    {
                        if (cursor == s1)
                        {
                            s0 = int.MaxValue;
                            s1 = int.MaxValue;
                            foreach (ElementSelectionRange range in elementSelection)
                            {
                                int r0 = Math.Min(range.Anchor, range.Cursor);
                                int r1 = Math.Max(range.Anchor, range.Cursor);

                                if (r0 >= cursor && r0 < s0)
                                {
                                    s0 = r0;
                                    s1 = r1;
                                }
                            }
                        }
                    }
                    #endregion
                }

                // Restores the DC's earlier font, text alignment and background mode, releases the
                // DC and puts back the caller's transform.
                Win32.DeleteObject(Win32.SelectObject(hdc, hOldFont));
                Win32.SetTextAlign(hdc, prevAlign);
                Win32.SetBkMode(hdc, prevMode);
                g.ReleaseHdc(hdc);
                g.Transform = m;
            }
        }
        #endregion

        #region - Format Format -
        /// <summary>
        /// Format of one run, with the index clamped to the last run; only the value fields are
        /// set.
        /// </summary>
        public Format GetCharacterFormat(int index)
        {
            lock (SyncRoot)
            {
                index = Math.Min(index, this.fCharacters.Count - 1);
                Character character = (Character)this.fCharacters[index];

                Format format = new Format();
                format.Style = (FormatFlags)character.Font.Style;
                format.Color = character.Color;
                format.FontName = character.Font.Name;
                format.FontSize = character.Font.SizeInPoints;
                format.Link = character.Link;
                format.Baseline = character.Baseline;

                return format;
            }
        }
        #endregion
        #region - Format TextAttributes -
        /// <summary>
        /// Attributes that typing at the cursor would use. The font comes from the run of the
        /// character before the cursor, or of the character at the cursor when it starts a
        /// paragraph. Alignment and list format come from that paragraph, and line spacing from the
        /// element.
        /// </summary>
        public TextAttributes GetCursorAttributes(int cursor)
        {
            lock (SyncRoot)
            {
                cursor = Math.Min(cursor, Length);

                TextIndex st = GetCursorParagraph(cursor);
                if (st.Offset > 0)
                {
                    cursor--;
                }
                Character character = this.fCharacters[this.GetCursorCharacter(cursor).Index] as Character;
                Paragraph paragraph = this.fParagraphs[st.Index] as Paragraph;

                return new TextAttributes(character.Font, character.Color, character.Link, character.Baseline, paragraph.Alignment, paragraph.ListFormat, this.fLineSpacingAscent, this.fLineSpacingDescent);
            }
        }
        #endregion
        #region - Format Format -
        /// <summary>
        /// Describes a span's formatting as one Format. Values come from the first run and
        /// paragraph, and a property's Mask bit is cleared when any later run or paragraph in the
        /// span differs. Style is ANDed across runs, so a style shows as set only when every run
        /// has it.
        /// </summary>
        public Format GetCursorFormat(int cursor, int length)
        {
            lock (SyncRoot)
            {
                TextIndex st = GetCursorParagraph(cursor);
                int offset = st.Offset;
                int p0 = st.Index;

                TextIndex sn = GetCursorParagraph(cursor + length);
                int pn = sn.Index;

                int i = cursor;
                int j = cursor + length - 1;

                // An empty span looks at the character before the cursor, or at the one at the
                // cursor when it starts a paragraph.
                if (length == 0)
                {
                    i = Math.Max(cursor - offset, cursor - 1);
                    j = i;
                }

                TextIndex ct0 = GetCursorCharacter(i);
                int n0 = ct0.Index;

                TextIndex ct1 = GetCursorCharacter(j);
                int n1 = ct1.Index;

                int n2 = GetCursorCharacter(cursor).Index;

                Character character = (Character)this.fCharacters[n0];

                Format format = new Format();
                format.Style = (FormatFlags)character.Font.Style;
                format.Color = character.Color;
                format.FontName = character.Font.Name;
                format.FontSize = character.Font.SizeInPoints;
                format.Baseline = character.Baseline;
                // The link is read from the run at the cursor itself, not from the span's first
                // run.
                format.Link = ((Character)this.fCharacters[n2]).Link;

                // n0++ increments after the test, so the loop visits runs n0 + 1 through n1.
                while (n0++ != n1)
                {
                    character = (Character)this.fCharacters[n0];

                    FormatFlags m0 = (FormatFlags)character.Font.Style;
                    // pm collects the style bits that differ between the merged style and this
                    // run.
                    FormatFlags pm = (format.Style ^ m0) & FormatFlags.AllStyles;

                    FormatFlags mm = format.Mask & FormatFlags.AllStyles;

                    format.Style &= m0;
                    format.Mask = (format.Mask & FormatFlags.AllProperties) | mm;

                    if (character.Font.Name != format.FontName)
                    {
                        pm |= FormatFlags.FontName;
                    }

                    if (character.Font.SizeInPoints != format.FontSize)
                    {
                        pm |= FormatFlags.FontSize;
                    }

                    if (character.Color != format.Color)
                    {
                        pm |= FormatFlags.Color;
                    }

                    if (character.Link != format.Link)
                    {
                        pm |= FormatFlags.Link;
                    }

                    if (character.Baseline != format.Baseline)
                    {
                        pm |= FormatFlags.Baseline;
                    }

                    // Clears the Mask bits of every property that differs in this run.
                    format.Mask &= ~pm;
                }

                Paragraph paragraph = (Paragraph)this.fParagraphs[p0];

                format.Alignment = paragraph.Alignment;
                format.ListFormat = paragraph.ListFormat;

                // The same merge for paragraph alignment and list format, from the cursor's
                // paragraph to the span end's paragraph.
                while (p0++ != pn)
                {
                    paragraph = (Paragraph)this.fParagraphs[p0];

                    FormatFlags m = FormatFlags.None;

                    if (paragraph.Alignment != format.Alignment)
                    {
                        m |= FormatFlags.Alignment;
                    }

                    if (paragraph.ListFormat != format.ListFormat)
                    {
                        m |= FormatFlags.ListFormat;
                    }

                    format.Mask &= ~m;
                }

                return format;
            }
        }
        #endregion
        #region - Query Position Accessors -
        /// <summary>
        /// Maps a cursor to a run index and an offset within that run, by a linear scan. The last
        /// run takes any cursor past its start, so the cursor at fText.Length gives the last run
        /// with an offset equal to its length. With runs of 3 and 4, cursor 3 gives (1, 0) and
        /// cursor 7 gives (1, 4).
        /// </summary>
        public TextIndex GetCursorCharacter(int cursor)
        {
            lock (SyncRoot)
            {
                cursor = Math.Min(cursor, this.fText.Length);

                int p0 = 0;

                int i = 0;
                for (; i < this.fCharacters.Count; i++)
                {
                    Character character = this.fCharacters[i] as Character;

                    if (cursor < p0 + character.Length || i == this.fCharacters.Count - 1)
                    {
                        break;
                    }

                    p0 += character.Length;
                }

                return new TextIndex(i, cursor - p0);
            }
        }

        /// <summary>
        /// The same mapping over paragraphs.
        /// </summary>
        public TextIndex GetCursorParagraph(int cursor)
        {
            lock (SyncRoot)
            {
                cursor = Math.Min(cursor, this.fText.Length);

                int p0 = 0;

                int i = 0;
                for (; i < this.fParagraphs.Count; i++)
                {
                    Paragraph paragraph = this.fParagraphs[i] as Paragraph;

                    if (cursor < p0 + paragraph.Length || i == this.fParagraphs.Count - 1)
                    {
                        break;
                    }

                    p0 += paragraph.Length;
                }

                return new TextIndex(i, cursor - p0);
            }
        }

        /// <summary>
        /// The same mapping over lines.
        /// </summary>
        public TextIndex GetCursorLine(int cursor)
        {
            lock (SyncRoot)
            {
                cursor = Math.Min(cursor, this.fText.Length);

                int p0 = 0;

                int i = 0;
                for (; i < this.fLines.Count; i++)
                {
                    Line line = this.fLines[i] as Line;

                    if (cursor < p0 + line.Length || i == this.fLines.Count - 1)
                    {
                        break;
                    }

                    p0 += line.Length;
                }

                return new TextIndex(i, cursor - p0);
            }
        }
        #endregion

        #region - Words -
        private bool IsWordSeparator(char ch)
        {
            // Whitespace, punctuation, NUL and both break characters all end a word.
            return ch == '\0' || ch == ParagraphBreak || ch == LineBreak || Char.IsWhiteSpace(ch) || Char.IsPunctuation(ch);
        }

        /// <summary>
        /// Handles a cursor inside a run of separators. It scans forward from the cursor over
        /// separators to p1, and backwards to p2, noting the earliest punctuation as p0 (or the
        /// cursor itself when it sits on a separator). If such a start was found and the separator
        /// run reaches beyond the cursor, the range from p0 to p1 is returned.
        /// </summary>
        private bool IsOnSeparatorWord(int cursor, ref CursorRange range)
        {
            int p0 = -1;
            int p1 = cursor;
            char ch;

            for (; p1 < this.fText.Length - 1; p1++)
            {
                ch = this.fText[p1];

                if (!IsWordSeparator(ch))
                {
                    break;
                }

                if (p1 == cursor)
                {
                    p0 = cursor;
                }
            }

            int p2 = cursor;

            for (; p2 > 0; p2--)
            {
                ch = this.fText[p2];

                if (!IsWordSeparator(ch))
                {
                    p2++;
                    break;
                }

                if (Char.IsPunctuation(ch))
                {
                    p0 = p2;
                }
            }

            if (p0 != -1 && (p2 != cursor || p1 != cursor))
            {
                range.Cursor = p0;
                range.Length = p1 - range.Cursor;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Finds the word around the cursor: the run of non-separators at the cursor plus any
        /// trailing whitespace, extended back to the word's start. Forward scans stop before the
        /// closing break. For "ab cd" and a break, with the cursor on "d" at 4, the result is
        /// cursor 3 with length 2.
        /// </summary>
        public CursorRange GetCursorWord(int cursor)
        {
            lock (SyncRoot)
            {
                CursorRange range = new CursorRange(cursor, 0);

                if (this.IsOnSeparatorWord(cursor, ref range))
                {
                    return range;
                }

                while (range.Cursor + range.Length < this.fText.Length - 1 && !IsWordSeparator(this.fText[range.Cursor + range.Length]))
                {
                    range.Length++;
                }

                while (range.Cursor + range.Length < this.fText.Length - 1 && char.IsWhiteSpace(this.fText[range.Cursor + range.Length]))
                {
                    range.Length++;
                }

                // Steps back one place. If the cursor's own character was a separator, it first
                // walks back over the separators before it, then over the word before them; the
                // final step forward lands on the word's first character.
                if (range.Cursor > 0)
                {
                    range.Cursor--;
                    range.Length++;

                    if (range.Cursor < this.fText.Length - 1 && IsWordSeparator(this.fText[range.Cursor + 1]))
                    {
                        while (range.Cursor >= 0 && IsWordSeparator(this.fText[range.Cursor]))
                        {
                            range.Cursor--;
                            range.Length++;
                        }
                    }

                    while (range.Cursor >= 0 && !IsWordSeparator(this.fText[range.Cursor]))
                    {
                        range.Cursor--;
                        range.Length++;
                    }

                    range.Cursor++;
                    range.Length--;
                }

                return range;
            }
        }
        #endregion

        #region - Cursor Management -
        /// <summary>
        /// Cursor of a run's first character: the sum of the earlier runs' lengths. An index past
        /// the end is clamped to the last run.
        /// </summary>
        public int GetStartOfCharacterCursor(int index)
        {
            lock (SyncRoot)
            {
                index = Math.Min(index, this.fCharacters.Count - 1);

                int cursor = 0;

                for (int i = 0; i < index; i++)
                {
                    cursor += (this.fCharacters[i] as Character).Length;
                }

                return cursor;
            }
        }

        /// <summary>
        /// Cursor of the run's last character.
        /// </summary>
        public int GetEndOfCharacterCursor(int index)
        {
            lock (SyncRoot)
            {
                index = Math.Min(index, this.fCharacters.Count - 1);

                return (this.GetStartOfCharacterCursor(index) + (this.fCharacters[index] as Character).Length) - 1;
            }
        }

        public int GetStartOfParagraphCursor(int index)
        {
            lock (SyncRoot)
            {
                index = Math.Min(index, this.fParagraphs.Count - 1);

                int cursor = 0;

                for (int i = 0; i < index; i++)
                {
                    cursor += (this.fParagraphs[i] as Paragraph).Length;
                }

                return cursor;
            }
        }

        /// <summary>
        /// For a paragraph this is the position of its ParagraphBreak.
        /// </summary>
        public int GetEndOfParagraphCursor(int index)
        {
            lock (SyncRoot)
            {
                index = Math.Min(index, this.fParagraphs.Count - 1);

                return this.GetStartOfParagraphCursor(index) + (this.fParagraphs[index] as Paragraph).Length - 1;
            }
        }

        public int GetStartOfLineCursor(int index)
        {
            lock (SyncRoot)
            {
                index = Math.Min(index, this.fLines.Count - 1);

                int cursor = 0;

                for (int i = 0; i < index; i++)
                {
                    cursor += (this.fLines[i] as Line).Length;
                }

                return cursor;
            }
        }

        /// <summary>
        /// Cursor of the line's last character.
        /// </summary>
        public int GetEndOfLineCursor(int index)
        {
            lock (SyncRoot)
            {
                index = Math.Min(index, this.fLines.Count - 1);

                return this.GetStartOfLineCursor(index) + (this.fLines[index] as Line).Length - 1;
            }
        }
        #endregion

        #region - Query Format -
        public int GetCharacterLength(int index)
        {
            lock (SyncRoot)
            {
                return (this.fCharacters[index] as Character).Length;
            }
        }

        public int GetParagraphLength(int index)
        {
            lock (SyncRoot)
            {
                return (this.fParagraphs[index] as Paragraph).Length;
            }
        }
        #endregion

        #region - Query Geometry -
        /// <summary>
        /// Absolute box of a paragraph: its stored position added to the element's top-left below
        /// the header. The width covers the left margin, the level's list width, the column's text
        /// width (worked out as in Format) and the right margin. The height is the paragraph's
        /// laid-out height.
        /// </summary>
        public Rectangle GetParagraphBoundingBox(int index)
        {
            lock (SyncRoot)
            {
                index = Math.Min(index, this.fParagraphs.Count - 1);

                Rectangle bb = this.BoundingBox;

                Paragraph paragraph = this.fParagraphs[index] as Paragraph;

                int offset = 0;
                for (int column = 0; column < paragraph.Column; column++)
                {
                    offset += DefaultLeftMargin + (int)this.fMargins[column] + (int)this.fColumns[column] + DefaultRightMargin + Separator;
                }
                offset += DefaultLeftMargin + (int)this.fMargins[paragraph.Column];

                int columnWidth = bb.Width - DefaultLeftMargin - offset;

                if ((index < this.fParagraphs.Count - 1 && (this.fParagraphs[index + 1] as Paragraph).Column > paragraph.Column) || (paragraph.Column > 0 && paragraph.Column < this.fCurrentColumns - 1))
                {
                    columnWidth = (int)this.fColumns[paragraph.Column];
                }

                return new Rectangle(bb.X + paragraph.BoundingBox.X, bb.Y + HeaderHeight + paragraph.BoundingBox.Y, DefaultLeftMargin + ((int)((ArrayList)this.fListWidths[paragraph.Column])[paragraph.Level]) + columnWidth + DefaultRightMargin, paragraph.Height);
            }
        }

        /// <summary>
        /// Extends the paragraph box left by FLAG_SIZE for every flag that takes room, meaning
        /// IconIndex is not 80.
        /// </summary>
        public Rectangle GetParagraphBoundingBoxWithAdornments(int index)
        {
            lock (SyncRoot)
            {
                index = Math.Min(index, this.fParagraphs.Count - 1);

                Rectangle bb = this.GetParagraphBoundingBox(index);
                Paragraph paragraph = (Paragraph)this.fParagraphs[index];

                int flagCount = 0;
                foreach (Flag flag in paragraph.Flags)
                {
                    flagCount += flag.IconIndex == 80 ? 0 : 1;
                }

                if (flagCount > 0)
                {
                    int width = TextElement.FLAG_SIZE * flagCount;
                    bb.X -= width;
                    bb.Width += width;
                }

                return bb;
            }
        }

        /// <summary>
        /// Tests one paragraph's flag squares, placed as Draw places them: bottoms on the first
        /// line's baseline, starting at the paragraph box's left and stepping left one FLAG_SIZE
        /// per flag from the last. Returns the flag under the point, or null.
        /// </summary>
        public Flag HitTestParagraphFlag(int index, Point location)
        {
            lock (SyncRoot)
            {
                index = Math.Min(index, this.fParagraphs.Count - 1);
                Paragraph paragraph = (Paragraph)this.fParagraphs[index];

                int cursor = this.GetCursorLine(this.GetStartOfParagraphCursor(index)).Index;
                Line line = (Line)this.fLines[cursor];

                if (paragraph.Flags != null && paragraph.Flags.Count > 0)
                {
                    Rectangle rectangle = Rectangle.Empty;
                    rectangle.Location = this.GetParagraphBoundingBox(index).Location;
                    rectangle.Width = TextElement.FLAG_SIZE;
                    rectangle.Height = TextElement.FLAG_SIZE;

                    Rectangle absolute = this.GetLineBoundingBox(cursor);

                    rectangle.Y = absolute.Bottom - TextElement.FLAG_SIZE - line.Descent;

                    for (int i = paragraph.Flags.Count - 1; i >= 0; i--)
                    {
                        Flag flag = paragraph.Flags[i];

                        if (flag.IconIndex != 80)
                        {
                            rectangle.Offset(-TextElement.FLAG_SIZE, 0);
                            if (rectangle.Contains(location))
                            {
                                return flag;
                            }
                        }
                    }
                }

                return null;
            }
        }

        /// <summary>
        /// Gives every paragraph a new collection holding the given flags; no reformat is done
        /// here.
        /// </summary>
        public override void SetFlags(Flags flags)
        {
            lock (SyncRoot)
            {
                foreach (Paragraph paragraph in this.fParagraphs)
                {
                    paragraph.Flags = new Flags();
                    paragraph.Flags.AddRange(flags);
                }
            }
        }

        /// <summary>
        /// Flag boxes of all paragraphs, in paragraph order.
        /// </summary>
        public override Rectangle[] GetFlagBoundingBoxes()
        {
            ArrayList results = new ArrayList();

            lock (SyncRoot)
            {
                for (int i = 0; i < this.fParagraphs.Count; i++)
                {
                    results.AddRange(this.GetParagraphFlagBoundingBoxes(i));
                }
            }

            return (Rectangle[])results.ToArray(typeof(Rectangle));
        }

        /// <summary>
        /// Uses the same geometry as HitTestParagraphFlag. Each box is inserted at the front while
        /// walking backwards, so the result lines up index by index with paragraph.Flags, with
        /// Rectangle.Empty for flags that are not drawn.
        /// </summary>
        public Rectangle[] GetParagraphFlagBoundingBoxes(int index)
        {
            ArrayList results = new ArrayList();

            lock (SyncRoot)
            {
                Paragraph paragraph = (Paragraph)this.fParagraphs[index];
                int cursor = this.GetCursorLine(this.GetStartOfParagraphCursor(index)).Index;
                Line line = (Line)this.fLines[cursor];

                if (paragraph.Flags != null && paragraph.Flags.Count > 0)
                {
                    Rectangle rectangle = Rectangle.Empty;
                    rectangle.Location = this.GetParagraphBoundingBox(index).Location;
                    rectangle.Width = TextElement.FLAG_SIZE;
                    rectangle.Height = TextElement.FLAG_SIZE;

                    Rectangle absolute = this.GetLineBoundingBox(cursor);

                    rectangle.Y = absolute.Bottom - TextElement.FLAG_SIZE - line.Descent;

                    // walked from last to first like the drawing, so the last flag sits closest to the text
                    for (int i = paragraph.Flags.Count - 1; i >= 0; i--)
                    {
                        Flag flag = paragraph.Flags[i];

                        if (flag.IconIndex != 80)
                        {
                            rectangle.X -= TextElement.FLAG_SIZE;
                            results.Insert(0, rectangle);
                        }
                        else
                        {
                            results.Insert(0, Rectangle.Empty);
                        }
                    }
                }
            }

            return (Rectangle[])results.ToArray(typeof(Rectangle));
        }

        /// <summary>
        /// Flags shared by every paragraph. It starts from clones of the first paragraph's flags
        /// and keeps, in that order, only those whose TypeName appears in each later paragraph.
        /// </summary>
        public override Flags GetFlags()
        {
            lock (SyncRoot)
            {
                Flags common = null;

                foreach (Paragraph paragraph in this.fParagraphs)
                {
                    if (common == null)
                    {
                        common = new Flags();

                        foreach (Flag f in paragraph.Flags)
                        {
                            common.Add((Flag)f.Clone());
                        }
                    }
                    else
                    {
                        Flags newer = new Flags();
                        foreach (Flag cf in common)
                        {
                            foreach (Flag pf in paragraph.Flags)
                            {
                                if (pf.TypeName == cf.TypeName)
                                {
                                    newer.Add(cf);
                                    break;
                                }
                            }
                        }
                        common = newer;
                    }
                }

                if (common == null)
                {
                    return new Flags();
                }
                return common;
            }
        }

        public int GetParagraphLevel(int index)
        {
            lock (SyncRoot)
            {
                index = Math.Min(index, this.fParagraphs.Count - 1);
                return (this.fParagraphs[index] as Paragraph).Level;
            }
        }

        public int GetParagraphColumn(int index)
        {
            lock (SyncRoot)
            {
                index = Math.Min(index, this.fParagraphs.Count - 1);
                return (this.fParagraphs[index] as Paragraph).Column;
            }
        }

        public int GetLineLength(int index)
        {
            lock (SyncRoot)
            {
                return (this.fLines[index] as Line).Length;
            }
        }

        /// <summary>
        /// Unlocked copy of one paragraph's flag list.
        /// </summary>
        internal Flags GetParagraphFlags(int index)
        {
            Paragraph paragraph = this.fParagraphs[index] as Paragraph;
            Flags flags = new Flags();

            for (int i = 0; i < paragraph.Flags.Count; i++)
            {
                flags.Add(paragraph.Flags[i]);
            }

            return flags;
        }

        /// <summary>
        /// Absolute box of a line. The paragraph holding the line's first character gives x and
        /// width, and y is that paragraph's top plus the heights of its earlier lines.
        /// </summary>
        public Rectangle GetLineBoundingBox(int index)
        {
            lock (SyncRoot)
            {
                index = Math.Min(index, this.fLines.Count - 1);

                int index2 = this.GetCursorParagraph(this.GetStartOfLineCursor(index)).Index;
                Rectangle paragraphBB = this.GetParagraphBoundingBox(index2);

                int li0 = this.GetCursorLine(this.GetStartOfParagraphCursor(index2)).Index;
                Line line = this.fLines[index] as Line;

                int y = paragraphBB.Y;
                for (int li = li0; li < index; li++)
                {
                    y += (this.fLines[li] as Line).Height;
                }
                
                return new Rectangle(paragraphBB.X, y, paragraphBB.Width, line.Height);            
            }
        }

        public int GetLineAscent(int line)
        {
            lock (SyncRoot)
            {
                return (this.fLines[line] as Line).Ascent;
            }
        }

        public int GetLineDescent(int line)
        {
            lock (SyncRoot)
            {
                return (this.fLines[line] as Line).Descent;
            }
        }
        #endregion
        #region - Query Cursor -
        /// <summary>
        /// Caret for a cursor at a zoom. x is the line's text start (after left margin, list width
        /// and alignment offset) plus the measured widths of the characters before the cursor,
        /// converted back to layout units. y is the baseline, moved for superscript or subscript.
        /// Ascent and descent come from the font of the character before the cursor, or the one at
        /// the cursor at a paragraph start.
        /// </summary>
        public CaretPlacement GetCursorCaret(int cursor, float scaleX, float scaleY)
        {
            lock (SyncRoot)
            {
                // Clamps to the closing-break position, so the caret can sit before the closing
                // break but never after it.
                cursor = Math.Min(cursor, this.fText.Length - 1);

                using (Graphics graphics = Graphics.FromHwnd(IntPtr.Zero))
                {
                    IntPtr hdc = graphics.GetHdc();

                    TextIndex st = this.GetCursorParagraph(cursor);

                    Paragraph paragraph = this.fParagraphs[st.Index] as Paragraph;

                    TextIndex si = this.GetCursorLine(cursor);

                    Line line = this.fLines[si.Index] as Line;
                    Rectangle lineBox = this.GetLineBoundingBox(si.Index);

                    // Insets the line box to the text area; lineBox.X then includes the level
                    // indent, as the paragraph box X does.
                    lineBox = Rectangle.FromLTRB(lineBox.X + DefaultLeftMargin + (int)((ArrayList)this.fListWidths[paragraph.Column])[paragraph.Level], lineBox.Y, lineBox.Right - DefaultRightMargin, lineBox.Bottom);

                    int y = lineBox.Y + line.Ascent;

                    int[] lineWidths = this.GetLineCharWidths(hdc, si.Index, scaleX, scaleY);
                    int s0 = si.Offset;
                    int x = lineBox.X + this.GetLineOffset(line, paragraph.Alignment, lineBox.Width);

                    for (int s1 = 0; s1 < s0; s1++)
                    {
                        x += Px2Hi(hdc, lineWidths[s1], scaleX);
                    }

                    int n0 = this.GetCursorCharacter(Math.Max(cursor - 1, cursor - st.Offset)).Index;
                    Character ch = this.fCharacters[n0] as Character;

                    IntPtr hOldFont = Win32.SelectObject(hdc, CreateFont(hdc, ch.Font, scaleX, scaleY));
                    Win32.TEXTMETRIC metrics = new Win32.TEXTMETRIC();
                    Win32.GetTextMetrics(hdc, ref metrics);

                    if (ch.Baseline != Baseline.Normal)
                    {
                        Win32.TEXTMETRIC realMetrics = metrics;
                        Win32.DeleteObject(Win32.SelectObject(hdc, CreateFont(hdc, ch.Font, scaleX * BaselineScale, scaleY * BaselineScale)));
                        Win32.GetTextMetrics(hdc, ref metrics);

                        if (ch.Baseline == Baseline.Superscript)
                        {
                            y = y - realMetrics.tmAscent + metrics.tmAscent;
                        }
                        else if (ch.Baseline == Baseline.Subscript)
                        {
                            y = y + realMetrics.tmDescent - metrics.tmDescent;
                        }
                    }

                    Win32.DeleteObject(Win32.SelectObject(hdc, hOldFont));

                    int cAscent = Py2Hi(hdc, metrics.tmAscent, scaleY);
                    int cDescent = Py2Hi(hdc, metrics.tmDescent, scaleY);

                    graphics.ReleaseHdc(hdc);

                    return new CaretPlacement(x, y, cAscent, cDescent);
                }
            }
        }
        #endregion

        #region - Hit Test -
        /// <summary>
        /// Maps a point in layout units to the nearest cursor. It replays Format's column stacking
        /// to find the paragraph whose column and height contain the point, or the last paragraph.
        /// It then finds the line by y and the character by x, rounding at character midpoints.
        /// </summary>
        public int GetPointCursor(Point pt, float scaleX, float scaleY)
        {
            lock (SyncRoot)
            {
                using (Graphics graphics = Graphics.FromHwnd(IntPtr.Zero))
                {
                    IntPtr hdc = graphics.GetHdc();

                    Rectangle bb = this.BoundingBox;

                    int cursor = 0;
                    int index = 0;
                    Paragraph paragraph = this.fParagraphs[index] as Paragraph;
                    Stack stack = new Stack();

                    int x0 = bb.X;
                    for (int column = 0; column < paragraph.Column; column++)
                    {
                        x0 += DefaultLeftMargin + (int)this.fMargins[column] + (int)this.fColumns[column] + DefaultRightMargin + Separator;
                    }
                    x0 += DefaultLeftMargin + (int)this.fMargins[paragraph.Column];

                    int y0 = bb.Y + HeaderHeight;

                    int tempWidth = bb.Right - DefaultLeftMargin - x0;

                    if ((index < this.fParagraphs.Count - 1 && (this.fParagraphs[index + 1] as Paragraph).Column > paragraph.Column) || (paragraph.Column > 0 && paragraph.Column < this.fCurrentColumns - 1))
                    {
                        tempWidth = (int)this.fColumns[paragraph.Column];
                    }

                    bool above = false;

                    while (true)
                    {
                        // If the walk reaches a paragraph whose top lies below the point, the
                        // cursor goes to the end of the nearest earlier paragraph in the same or a
                        // lower column.
                        if (pt.Y < y0 && index > 0)
                        {
                            do
                            {
                                index--;
                            } while ((this.fParagraphs[index] as Paragraph).Column > paragraph.Column && index > 0);

                            cursor = this.GetEndOfParagraphCursor(index);
                            above = true;
                            break;
                        }

                        // Stops at a paragraph whose column text area extends right of the point
                        // and whose bottom lies below it.
                        if ((pt.X < x0 + tempWidth && pt.Y < y0 + paragraph.Height) || index == this.fParagraphs.Count - 1)
                        {
                            break;
                        }

                        stack.Push(y0 + paragraph.Height);

                        if (index != this.fParagraphs.Count - 1 && (this.fParagraphs[index + 1] as Paragraph).Column > paragraph.Column)
                        {
                            while (stack.Count < (this.fParagraphs[index + 1] as Paragraph).Column)
                            {
                                stack.Push(0);
                            }
                        }
                        else
                        {
                            int col = index < this.fParagraphs.Count - 1 ? (this.fParagraphs[index + 1] as Paragraph).Column : 0;

                            while (stack.Count > col)
                            {
                                y0 = Math.Max((int)stack.Peek(), y0);
                                stack.Pop();
                            }
                        }

                        cursor += paragraph.Length;
                        index++;
                        paragraph = this.fParagraphs[index] as Paragraph;

                        x0 = bb.X;
                        for (int column = 0; column < paragraph.Column; column++)
                        {
                            x0 += DefaultLeftMargin + (int)this.fMargins[column] + (int)this.fColumns[column] + DefaultRightMargin + Separator;
                        }
                        x0 += DefaultLeftMargin + (int)this.fMargins[paragraph.Column];

                        tempWidth = bb.Right - DefaultLeftMargin - x0;

                        if ((index < this.fParagraphs.Count - 1 && (this.fParagraphs[index + 1] as Paragraph).Column > paragraph.Column) || (paragraph.Column > 0 && paragraph.Column < this.fCurrentColumns - 1))
                        {
                            tempWidth = (int)this.fColumns[paragraph.Column];
                        }
                    }

                    if (!above)
                    {
                        int pc = 0;
                        int li = this.GetCursorLine(cursor).Index;
                        Line line = this.fLines[li] as Line;
                        // Finds the line by adding up line heights; the last line takes any point
                        // below it.
                        while (!(pt.Y < y0 + line.Height || li == this.fLines.Count - 1))
                        {
                            y0 += line.Height;

                            cursor += line.Length;
                            li++;
                            line = this.fLines[li] as Line;
                        }

                        x0 = x0 + this.GetLineOffset(line, paragraph.Alignment, tempWidth - paragraph.Level * IndentWidth) + paragraph.Level * IndentWidth;
                        int[] widths = this.GetLineCharWidths(hdc, li, scaleX, scaleY);
                        int rb = cursor + line.Length;

                        // Stops before a break, so the cursor never lands after a line's break. A
                        // point left of a character's midpoint stays before that character: with a
                        // 200-wide character starting at 1000, x 1090 stays before it and 1110
                        // goes after.
                        while (cursor < rb)
                        {
                            char ch = this.fText[cursor];
                            if (ch == ParagraphBreak || ch == LineBreak)
                            {
                                break;
                            }

                            int width = Px2Hi(hdc, widths[pc], scaleX);

                            if (pt.X <= x0 + width / 2)
                            {
                                break;
                            }

                            x0 += width;
                            cursor++;
                            pc++;
                        }
                    }

                    graphics.ReleaseHdc(hdc);

                    return cursor;
                }
            }
        }

        /// <summary>
        /// Finds the link under a point with the same walk as GetPointCursor, but tests whole
        /// character widths instead of midpoints and leaves out the line's last character. Returns
        /// the Link of the run found, or an empty string when the point is on no character.
        /// </summary>
        public string GetPointLink(Point pt, float scaleX, float scaleY)
        {
            lock (SyncRoot)
            {
                string result = string.Empty;

                using (Graphics graphics = Graphics.FromHwnd(IntPtr.Zero))
                {
                    IntPtr hdc = graphics.GetHdc();

                    Rectangle bb = BoundingBox;

                    int cursor = 0;
                    int index = 0;
                    Paragraph paragraph = (Paragraph)fParagraphs[index];
                    Stack stack = new Stack();

                    int left = bb.X;
                    for (int column = 0; column < paragraph.Column; column++)
                    {
                        left += DefaultLeftMargin + (int)fMargins[column] + (int)fColumns[column] + DefaultRightMargin + Separator;
                    }
                    left += DefaultLeftMargin + (int)fMargins[paragraph.Column];

                    int top = bb.Y + HeaderHeight;

                    int width = bb.Right - DefaultLeftMargin - left;

                    if ((index < fParagraphs.Count - 1 && ((Paragraph)fParagraphs[index + 1]).Column > paragraph.Column) || (paragraph.Column > 0 && paragraph.Column < fCurrentColumns - 1))
                    {
                        width = (int)fColumns[paragraph.Column];
                    }

                    bool above = false;

                    while (true)
                    {
                        if (pt.Y < top && index > 0)
                        {
                            do
                            {
                                index--;
                            } while (((Paragraph)fParagraphs[index]).Column > paragraph.Column && index > 0);

                            cursor = GetEndOfParagraphCursor(index);
                            above = true;
                            break;
                        }

                        if ((pt.X < left + width && pt.Y < top + paragraph.Height) || index == fParagraphs.Count - 1)
                        {
                            break;
                        }

                        stack.Push(top + paragraph.Height);

                        if (index != fParagraphs.Count - 1 && ((Paragraph)fParagraphs[index + 1]).Column > paragraph.Column)
                        {
                            while (stack.Count < ((Paragraph)fParagraphs[index + 1]).Column)
                            {
                                stack.Push(0);
                            }
                        }
                        else
                        {
                            int col = index < fParagraphs.Count - 1 ? ((Paragraph)fParagraphs[index + 1]).Column : 0;

                            while (stack.Count > col)
                            {
                                top = Math.Max((int)stack.Peek(), top);
                                stack.Pop();
                            }
                        }

                        cursor += paragraph.Length;
                        index++;
                        paragraph = (Paragraph)fParagraphs[index];

                        left = bb.X;
                        for (int column = 0; column < paragraph.Column; column++)
                        {
                            left += DefaultLeftMargin + (int)fMargins[column] + (int)fColumns[column] + DefaultRightMargin + Separator;
                        }
                        left += DefaultLeftMargin + (int)fMargins[paragraph.Column];

                        width = bb.Right - DefaultLeftMargin - left;

                        if ((index < fParagraphs.Count - 1 && ((Paragraph)fParagraphs[index + 1]).Column > paragraph.Column) || (paragraph.Column > 0 && paragraph.Column < fCurrentColumns - 1))
                        {
                            width = (int)fColumns[paragraph.Column];
                        }
                    }

                    if (!above)
                    {
                        int length = 0;
                        int line = GetCursorLine(cursor).Index;
                        Line l = (Line)fLines[line];
                        while (!(pt.Y < top + l.Height || line == fLines.Count - 1))
                        {
                            top += l.Height;

                            cursor += l.Length;
                            line++;
                            l = (Line)fLines[line];
                        }

                        left = left + GetLineOffset(l, paragraph.Alignment, width - paragraph.Level * IndentWidth) + paragraph.Level * IndentWidth;
                        int[] widths = GetLineCharWidths(hdc, line, scaleX, scaleY);
                        int rightBound = cursor + l.Length - 1;
                        if (pt.X >= left && pt.Y >= top && pt.Y < top + l.Height)
                        {
                            while (cursor < rightBound)
                            {
                                int pw = Px2Hi(hdc, widths[length], scaleX);
                                if (pt.X < left + pw)
                                {
                                    int chnum = GetCursorCharacter(cursor).Index;
                                    result = ((Character)fCharacters[chnum]).Link;
                                    break;
                                }
                                else
                                {
                                    left += pw;
                                    cursor++;
                                    length++;
                                }
                            }
                        }
                    }

                    graphics.ReleaseHdc(hdc);
                }

                return result;
            }            
        }
        #endregion

        #region - Private Representation -
        /// <summary>
        /// Pairs a Roman numeral piece with its value, for ToRoman's greedy conversion.
        /// </summary>
        private struct RomanDigit
        {
            private string fRoman;
            private int fArabic;

            public RomanDigit(string roman, int arabic)
            {
                this.fRoman = roman;
                this.fArabic = arabic;
            }

            public string Roman
            {
                get { return this.fRoman; }
            }

            public int Arabic
            {
                get { return this.fArabic; }
            }
        }

        /// <summary>
        /// Ordered largest first and including the subtractive pairs such as CM and IV, so greedy
        /// subtraction gives standard numerals.
        /// </summary>
        private static RomanDigit[] sDigits = new RomanDigit[]
        {
            new RomanDigit("M", 1000),
            new RomanDigit("CM", 900),
            new RomanDigit("D", 500),
            new RomanDigit("CD", 400),
            new RomanDigit("C", 100),
            new RomanDigit("XC", 90),
            new RomanDigit("L", 50),
            new RomanDigit("XL", 40),
            new RomanDigit("X", 10),
            new RomanDigit("IX", 9),
            new RomanDigit("V", 5),
            new RomanDigit("IV", 4),
            new RomanDigit("I", 1),
        };

        /// <summary>
        /// Numbering patterns indexed by level plus column, clamped to the last entry. {D} is
        /// replaced by the decimal number, {a} by letters and {r} by lowercase Roman numerals, each
        /// followed by a dot or a parenthesis.
        /// </summary>
        private static string[] sNumbers = new string[]
        {
                "{D}.",
                "{a}.",
                "{r}.",
                "{D})",
                "{a})",
                "{r})",
                "{D}.",
        };

        /// <summary>
        /// Bullet glyph codes indexed by level plus column and drawn in the bullet symbol font;
        /// deeper levels reuse the last entry.
        /// </summary>
        private static string[] sBullets = new string[]
        {
                "l",
                "¢",
                "n",
                "p",
                "u",
                "v",
                "l",
        };

        /// <summary>
        /// 1994 gives M, CM, XC and IV, that is MCMXCIV; zero gives an empty string.
        /// </summary>
        private string ToRoman(int number)
        {
            StringBuilder sb = new StringBuilder();
            foreach (RomanDigit digit in sDigits)
            {
                while (number >= digit.Arabic)
                {
                    sb.Append(digit.Roman);
                    number -= digit.Arabic;
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Letters repeat after Z, up to ten copies: 1 gives A, 26 gives Z, 27 gives AA and 28
        /// gives BB.
        /// </summary>
        private string ToAlpha(int number)
        {
            number--;
            char c = (char)(65 + (number % 26));
            int n = Math.Min(1 + number / 26, 10);
            string s = "..........";
            s = s.Replace('.', c);
            return s.Substring(0, n);
        }

        /// <summary>
        /// Picks the pattern for the level and fills in the number: level 2 with number 4 gives
        /// "iv.", and level 1 with number 2 gives "b.".
        /// </summary>
        private string FormatList(int level, int number)
        {
            level = Math.Min(level, sNumbers.Length - 1);
            string format = sNumbers[level];

            if (format.IndexOf("{D}") != -1)
            {
                format = format.Replace("{D}", number.ToString(CultureInfo.CurrentCulture));
            }
            else if (format.IndexOf("{R}") != -1)
            {
                format = format.Replace("{R}", ToRoman(number));
            }
            else if (format.IndexOf("{r}") != -1)
            {
                format = format.Replace("{r}", ToRoman(number).ToLower(CultureInfo.InvariantCulture));
            }
            else if (format.IndexOf("{A}") != -1)
            {
                format = format.Replace("{A}", ToAlpha(number));
            }
            else if (format.IndexOf("{a}") != -1)
            {
                format = format.Replace("{a}", ToAlpha(number).ToLower(CultureInfo.InvariantCulture));
            }

            return format;
        }

        /// <summary>
        /// Bullet glyph for a level, clamped to the last entry.
        /// </summary>
        private string FormatBullet(int level)
        {
            level = Math.Min(level, sBullets.Length - 1);
            return sBullets[level];
        }
        #endregion
    }
}
