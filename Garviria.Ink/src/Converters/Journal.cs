/*
 * Imports documents serialized in Journal's XML form into the program's Note and Scribble document
 * models. Each public import loads the JournalReader assembly through reflection and has it turn
 * the input stream into an XML stream. That XML is then walked forward-only with one shared
 * XmlTextReader. The root's default page size and any Stationery element feed the page parsers,
 * which descend through paragraphs, lines, words, drawings, text and images. Ink strokes are
 * deserialized per element and pasted into the target's Ink object, so the elements built here
 * hold stroke ids into that shared Ink.
 */
namespace Garviria.Ink.Converters
{
    using System;
    using System.Collections;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Globalization;
    using System.IO;
    using System.Reflection;
    using System.Text;
    using System.Windows.Forms;
    using System.Xml;
    using Microsoft.Ink;
    using Note = Ink.Note;
    using Scribble = Ink.Scribble;

    /// <summary>
    /// Journal import static class.
    /// </summary>
    /// <remarks>
    /// This class loads the Microsoft.Ink.JournalReader assembly at run time.
    /// </remarks>
    public sealed class Journal
    {
        //-----------------------------------------------------
        // Private
        private Journal()
        {
        }

        #region ImportNote

        /// <summary>
        /// Import a Journal note (from the stream)
        /// </summary>
        public static Note.Document ImportNote(
            Stream stream,
            ProgressCallback progressCallback
            )
        {
            // A note holds a single page, so this one document is filled from the whole stream.
            // The root Stationery element sets its stationery, and only the first JournalPage
            // supplies its size and content.
            Note.Document ret = new Note.Document();
            // Binding through reflection leaves no compile-time reference to the reader assembly.
            // LoadWithPartialName returns null when nothing matches, which is why an explicit
            // FileNotFoundException is raised below instead.
            Assembly assembly = Assembly.LoadWithPartialName(@"Microsoft.Ink.JournalReader");
            if (null == assembly)
                throw new FileNotFoundException("Unable to load Microsoft.Ink.JournalReader assembly.", @"Microsoft.Ink.JournalReader");
            // GetType with true throws TypeLoadException when the type is absent. ReadFromStream
            // is invoked as a static method with the input stream as its only argument, and its
            // result is the XML parsed below. An exception raised inside it reaches the caller
            // wrapped in TargetInvocationException.
            Type type = assembly.GetType(@"Microsoft.Ink.JournalReader", true);
            MethodInfo method = type.GetMethod("ReadFromStream");
            Stream xmlStream = (Stream)method.Invoke(type, new object[]{ stream });

            // The try starts only once the XML stream exists, so the finally disposes it on every
            // exit below, including an early null return on cancellation and any parse exception.
            try
            {
                // The callback is asked at 50 and again at 100. A true result cancels the import,
                // and the method returns null instead of a document.
                if (null != progressCallback && progressCallback(50))
                    return null;

                // Whitespace nodes are suppressed, so every loop below sees only elements, text
                // and end tags. The null resolver stops the reader from fetching any external DTD
                // or entity the XML refers to.
                XmlTextReader xml = new XmlTextReader(xmlStream);
                xml.WhitespaceHandling = WhitespaceHandling.None;
                xml.XmlResolver = null;

                // Read JournalMetaMetrics attributes
                int defaultPageWidth = 0;
                // Both defaults stay 0 when the root lacks these attributes. A value that is not
                // an integer makes Convert.ToInt32 throw FormatException, and the invariant
                // culture keeps parsing independent of the user's locale.
                int defaultPageHeight = 0;
                // MoveToContent skips the declaration and comments and lands on the root element.
                // The root's DefaultPageWidth and DefaultPageHeight become the minimum size of any
                // stationery parsed at root level.
                xml.MoveToContent();
                while( xml.MoveToNextAttribute() )
                {
                    switch( xml.Name )
                    {
                        case @"DefaultPageWidth": defaultPageWidth = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                        case @"DefaultPageHeight": defaultPageHeight = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    }
                }
                // The reader has to return from the last attribute to the element node before
                // IsEmptyElement and Read are used, because both act on the element rather than on
                // an attribute.
                xml.MoveToElement();// Assumes no Attributes
                int pageCount = 0;
                if( !xml.IsEmptyElement )
                {
                    xml.Read();
                    // Every helper called from this loop, and every Skip, leaves the reader on the
                    // node after the element it handled. As a result, the loop advances until it
                    // meets an end tag at root level.
                    while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                    {
                        if  ( xml.NodeType == XmlNodeType.Element )
                        {
                            switch( xml.Name )
                            {
                                // The root-level stationery replaces the document's stationery and
                                // is sized by the root defaults. ParsePage later compares it
                                // against the page's own size.
                                case @"Stationery": ret.Stationery = ParseStationery(xml, defaultPageWidth, defaultPageHeight); break;
                                case @"JournalPage":
                                    // pageCount counts every JournalPage, and the post-increment
                                    // makes the test true only for the first. Three pages give
                                    // counts 0, 1 and 2, so only the page read at 0 is parsed and
                                    // the others are skipped whole.
                                    if( pageCount++ == 0 )
                                        ParsePage(ret, xml);
                                    else
                                        xml.Skip();
                                    break;
                                default:
                                    xml.Skip();
                                    break;
                            }
                        }
                        else xml.Skip();
                    }
                }
                // For an empty root element this Read steps past the root itself. Otherwise it
                // consumes the end tag that stopped the loop.
                xml.Read();// Read EndElement
            }
            finally
            {
                // xmlStream is the object returned by ReadFromStream. Disposing it here releases
                // it whether parsing finished, was cancelled or threw.
                if( null != xmlStream )
                    ((IDisposable)xmlStream).Dispose();
            }

            // A true result at 100 discards the fully built document and returns null.
            if( null != progressCallback && progressCallback(100) )
                return null;

            return ret;
        }
        #endregion

        #region ImportScribble

        /// <summary>
        /// Import a Journal scribble (from the stream)
        /// </summary>
        public static Scribble.Document ImportScribble(
            Stream stream,
            ProgressCallback progressCallback
            )
        {
            // Unlike ImportNote, every JournalPage becomes its own Scribble page. Each page is
            // built with the stationery that is current when that page is reached in the XML.
            Scribble.Document ret = new Scribble.Document();
            Assembly assembly = Assembly.LoadWithPartialName(@"Microsoft.Ink.JournalReader");
            if (null == assembly)
                throw new FileNotFoundException("Unable to load Microsoft.Ink.JournalReader assembly.", @"Microsoft.Ink.JournalReader");
            Type type = assembly.GetType(@"Microsoft.Ink.JournalReader", true);
            MethodInfo method = type.GetMethod("ReadFromStream");
            // Failures inside ReadFromStream surface as TargetInvocationException, and a missing
            // assembly or type throws before any parsing starts.
            Stream xmlStream = (Stream)method.Invoke(type, new object[]{ stream });

            try
            {
                if( null != progressCallback && progressCallback(50) )
                    return null;

                // The XML stream is rewound so the reader starts at its first byte. Seek needs a
                // seekable stream, and a stream without seeking support throws
                // NotSupportedException here.
                xmlStream.Seek(0, SeekOrigin.Begin);

                XmlTextReader xml = new XmlTextReader(xmlStream);
                xml.WhitespaceHandling = WhitespaceHandling.None;
                xml.XmlResolver = null;

                // Read JournalMetaMetrics attributes
                int defaultPageWidth = 0;
                int defaultPageHeight = 0;
                // defaultStationery starts as a fresh Stationery and is replaced by each
                // root-level Stationery element, so document order matters. Pages before the first
                // Stationery element get the plain default, and later pages get the parsed one.
                // ParsePage works from a clone, so no page holds this instance itself.
                Stationery defaultStationery = new Stationery();
                xml.MoveToContent();
                while( xml.MoveToNextAttribute() )
                {
                    switch( xml.Name )
                    {
                        case @"DefaultPageWidth": defaultPageWidth = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                        case @"DefaultPageHeight": defaultPageHeight = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    }
                }
                xml.MoveToElement();// Assumes no Attributes
                if( !xml.IsEmptyElement )
                {
                    xml.Read();
                    while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                    {
                        if  ( xml.NodeType == XmlNodeType.Element )
                        {
                            switch( xml.Name )
                            {
                                case @"Stationery": defaultStationery = ParseStationery(xml, defaultPageWidth, defaultPageHeight); break;
                                // Pages are appended in the order their JournalPage elements
                                // appear.
                                case @"JournalPage": ret.Pages.Add(ParsePage(ret, xml, defaultStationery)); break;
                                default: xml.Skip(); break;
                            }
                        }
                        else xml.Skip();
                    }
                }
                // Consumes the root end tag, or steps past an empty root, leaving ret with no
                // pages in that case.
                xml.Read();// Read EndElement
            }
            finally
            {
                if( null != xmlStream )
                    ((IDisposable)xmlStream).Dispose();
            }

            if( null != progressCallback && progressCallback(100) )
                return null;

            return ret;
        }
        #endregion

        #region Helpers

        #region ParseStationery

        /// <summary>
        /// Parse Journal Xml Stationery into a Stationery instance.
        /// </summary>
        private static Stationery ParseStationery(XmlReader xml, int minWidth, int minHeight)
        {
            // Builds a Stationery from one Stationery element, and the reader must start on that
            // element's start tag. minWidth and minHeight come from the caller, either the root
            // defaults or a page size. The Background, LineLayout and Title children fill colors,
            // line rules and the title area, and any other child is skipped. Properties whose
            // attributes are absent keep whatever the Stationery constructor gives them.
            Stationery stationery = new Stationery();
            stationery.MinWidth = minWidth;
            stationery.MinHeight = minHeight;

            if( !xml.IsEmptyElement )
            {
                xml.Read();
                while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                {
                    if  ( xml.NodeType == XmlNodeType.Element )
                    {
                        switch( xml.Name )
                        {
                            case @"Background":
                                // Background's Style names a StationeryColorStyle member, matched
                                // without regard to case. An unknown name makes Enum.Parse throw
                                // ArgumentException.
                                while( xml.MoveToNextAttribute() )
                                {
                                    switch( xml.Name )
                                    {
                                        case @"Style": stationery.BackgroundColorStyle = (StationeryColorStyle)Enum.Parse(typeof(StationeryColorStyle), xml.Value, true); break;
                                        // ColorTranslator.FromHtml accepts forms such as #RRGGBB
                                        // or a known color name, and it throws for text it cannot
                                        // read as a color.
                                        case @"Color": stationery.BackgroundColor = ColorTranslator.FromHtml(xml.Value); break;
                                    }
                                }
                                xml.MoveToElement();// Assumes no Attributes
                                if( !xml.IsEmptyElement )
                                {
                                    xml.Read();
                                    while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                                    {
                                        // Only Image children of Background are read; any other
                                        // child is skipped with its content.
                                        if  ( xml.NodeType == XmlNodeType.Element && xml.Name == @"Image" )
                                        {
                                            while( xml.MoveToNextAttribute() )
                                            {
                                                switch( xml.Name )
                                                {
                                                    case @"Style":
                                                        // Style is parsed case-insensitively into
                                                        // StationeryImageStyle, and a name that is not a
                                                        // member throws ArgumentException.
                                                        stationery.BackgroundImageStyle = (StationeryImageStyle)Enum.Parse(typeof(StationeryImageStyle), xml.Value, true);
                                                        // Journal always uses this style (we want to constraing the the minimum size).
                                                        stationery.AlignImageWithMinSize = true;
                                                        break;
                                                    case @"Fade":
                                                        int value = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                                                        // Fade runs from 0 to 255 and is inverted into a
                                                        // transparency between 0 and 1. A Fade of 255 gives
                                                        // 0.0, 0 gives 1.0, and 128 gives 1 - 128/255, about
                                                        // 0.498.
                                                        stationery.BackgroundImageTransparency = 1.0f - (value / 255.0f);
                                                        break;
                                                }
                                            }
                                            xml.MoveToElement();// Assumes no Attributes
                                            if( !xml.IsEmptyElement )
                                            {
                                                xml.Read();
                                                while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                                                {
                                                    if  ( xml.NodeType == XmlNodeType.Element && xml.Name == @"Bitmap" )
                                                    {
                                                        // ReadElementString returns the text and moves past
                                                        // the Bitmap element, so no Skip is needed
                                                        // afterwards. A leading seven-character base64:
                                                        // prefix is removed before decoding, and malformed
                                                        // base64 throws FormatException.
                                                        string base64Bitmap = xml.ReadElementString();
                                                        byte[] byteBitmap;
                                                        if (0 == string.Compare(base64Bitmap, 0, "base64:", 0, 7))
                                                        {
                                                            byteBitmap = Convert.FromBase64String(base64Bitmap.Substring(7));
                                                        }
                                                        else
                                                        {
                                                            byteBitmap = Convert.FromBase64String(base64Bitmap);
                                                        }
                                                        Stream stream = new MemoryStream(byteBitmap);
                                                        stationery.BackgroundImageData = stream;
                                                        stream.Close();
                                                    }
                                                    else xml.Skip();
                                                }
                                            }
                                            // Consumes the Image end tag, or steps past the Image
                                            // element when it had no content.
                                            xml.Read();// Read EndElement
                                        }
                                        else xml.Skip();
                                    }
                                }
                                // Consumes the Background end tag, or steps past an empty
                                // Background after its attributes were applied.
                                xml.Read();// Read EndElement
                                break;
                            case @"LineLayout":
                                // LineLayout children carry everything in attributes. After each
                                // child's attributes are read, Skip moves past the child together
                                // with any content it has.
                                if( !xml.IsEmptyElement )
                                {
                                    xml.Read();
                                    while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                                    {
                                        if  ( xml.NodeType == XmlNodeType.Element )
                                        {
                                            switch( xml.Name )
                                            {
                                                case @"Horizontal":
                                                    while( xml.MoveToNextAttribute() )
                                                    {
                                                        switch( xml.Name )
                                                        {
                                                            // Horizontal and Vertical each map Style, Color,
                                                            // SpacingBefore and SpacingBetween onto matching
                                                            // properties. Margin, below, has a single Spacing
                                                            // instead of the pair.
                                                            case @"Style": stationery.HorizontalLineStyle = (StationeryLineStyle)Enum.Parse(typeof(StationeryLineStyle), xml.Value, true); break;
                                                            case @"Color": stationery.HorizontalLineColor = ColorTranslator.FromHtml(xml.Value); break;
                                                            case @"SpacingBefore": stationery.HorizontalLineSpaceBefore = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                                                            case @"SpacingBetween": stationery.HorizontalLineSpaceBetween = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                                                        }
                                                    }
                                                    xml.MoveToElement();// Assumes no Attributes
                                                    xml.Skip();
                                                    break;
                                                case @"Vertical":
                                                    while( xml.MoveToNextAttribute() )
                                                    {
                                                        switch( xml.Name )
                                                        {
                                                            // Style goes through the same case-insensitive
                                                            // Enum.Parse as the horizontal rule, so an unknown
                                                            // name throws ArgumentException.
                                                            case @"Style": stationery.VerticalLineStyle = (StationeryLineStyle)Enum.Parse(typeof(StationeryLineStyle), xml.Value, true); break;
                                                            case @"Color": stationery.VerticalLineColor = ColorTranslator.FromHtml(xml.Value); break;
                                                            case @"SpacingBefore": stationery.VerticalLineSpaceBefore = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                                                            case @"SpacingBetween": stationery.VerticalLineSpaceBetween = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                                                        }
                                                    }
                                                    xml.MoveToElement();// Assumes no Attributes
                                                    xml.Skip();
                                                    break;
                                                case @"Margin":
                                                    while( xml.MoveToNextAttribute() )
                                                    {
                                                        switch( xml.Name )
                                                        {
                                                            case @"Style": stationery.LeftMarginLineStyle = (StationeryLineStyle)Enum.Parse(typeof(StationeryLineStyle), xml.Value, true); break;
                                                            case @"Color": stationery.LeftMarginLineColor = ColorTranslator.FromHtml(xml.Value); break;
                                                            case @"Spacing": stationery.LeftMarginLineSpacing = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                                                        }
                                                    }
                                                    xml.MoveToElement();// Assumes no Attributes
                                                    xml.Skip();
                                                    break;
                                                default:
                                                    xml.Skip();
                                                    break;
                                            }
                                        }
                                        else xml.Skip();
                                    }
                                }
                                // Consumes the LineLayout end tag, or steps past an empty
                                // LineLayout, leaving the line properties as constructed.
                                xml.Read();// Read EndElement
                                break;
                            case @"Title":
                                while( xml.MoveToNextAttribute() )
                                {
                                    switch( xml.Name )
                                    {
                                        case @"Style":
                                            // Title styles are mapped by hand because the XML uses
                                            // shortened names, so SolidRoundRect becomes
                                            // SolidRoundRectangle. An unrecognised value falls
                                            // back to SolidSquare instead of throwing, unlike the
                                            // attributes parsed with Enum.Parse.
                                            switch( xml.Value )
                                            {
                                                case "SolidSquare": stationery.TitleRectangleStyle = StationeryRectangleStyle.SolidSquare; break;
                                                case "OutlineSquare": stationery.TitleRectangleStyle = StationeryRectangleStyle.OutlineSquare; break;
                                                case "SolidRoundRect": stationery.TitleRectangleStyle = StationeryRectangleStyle.SolidRoundRectangle; break;
                                                case "OutlineRoundRect": stationery.TitleRectangleStyle = StationeryRectangleStyle.OutlineRoundRectangle; break;
                                                case "SolidRoundRectDottedBaseline": stationery.TitleRectangleStyle = StationeryRectangleStyle.SolidRoundRectangleDottedBaseline; break;
                                                default: stationery.TitleRectangleStyle = StationeryRectangleStyle.SolidSquare; break;
                                            }
                                            break;
                                        // DateStyle must name a StationeryDateStyle member,
                                        // compared without regard to case.
                                        case @"DateStyle": stationery.TitleDateStyle = (StationeryDateStyle)Enum.Parse(typeof(StationeryDateStyle), xml.Value, true); break;
                                        case @"Color": stationery.TitleForegroundColor = ColorTranslator.FromHtml(xml.Value); break;
                                    }
                                }
                                xml.MoveToElement();// Assumes no Attributes
                                // The title background copies BackgroundColor as it stands at this
                                // point. It therefore reflects the Background element only when
                                // Background precedes Title in the XML.
                                stationery.TitleBackgroundColor = stationery.BackgroundColor;
                                // Every Title gets the localized NoteTitle text and a
                                // TitleBaselineSpaceAfter of 550 before its children are read. A
                                // Text child then replaces the text.
                                stationery.TitleText = Strings.Load( "NoteTitle");
                                stationery.TitleBaselineSpaceAfter = 550;
                                if( !xml.IsEmptyElement )
                                {
                                    xml.Read();
                                    while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                                    {
                                        if  ( xml.NodeType == XmlNodeType.Element )
                                        {
                                            switch( xml.Name )
                                            {
                                                case @"Text":
                                                    // ReadElementString with a name checks that the
                                                    // current element is Text and advances past it.
                                                    stationery.TitleText = xml.ReadElementString("Text");
                                                    break;
                                                case @"TitleArea":
                                                    // TitleArea attributes build the title rectangle,
                                                    // and any that are absent stay 0. A TitleArea with
                                                    // only Left set to 100 gives a rectangle at (100, 0)
                                                    // with zero size.
                                                    Rectangle r = Rectangle.Empty;
                                                    while( xml.MoveToNextAttribute() )
                                                    {
                                                        switch( xml.Name )
                                                        {
                                                            case @"Left": r.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                                                            case @"Top": r.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                                                            case @"Width": r.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                                                            case @"Height": r.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                                                        }
                                                    }
                                                    stationery.TitleRectangle = r;
                                                    xml.MoveToElement();// Assumes no Attributes
                                                    xml.Skip();
                                                    break;
                                                default:
                                                    xml.Skip();
                                                    break;
                                            }
                                        }
                                        else xml.Skip();
                                    }
                                }
                                // Consumes the Title end tag, or steps past an empty Title that
                                // only set styles and defaults.
                                xml.Read();// Read EndElement
                                break;
                            default:
                                xml.Skip();
                                break;
                        }
                    }
                    else xml.Skip();
                }
            }
            // Consumes the Stationery end tag. For an empty Stationery it steps past the element
            // and returns a stationery carrying only the minimum size.
            xml.Read();// Read EndElement

            return stationery;
        }
        #endregion

        #endregion

        #region Implementation

        #region ParsePage - Note

        /// <summary>
        /// Reads the single JournalPage of a note into doc, starting with the reader on the page's
        /// start tag. Width and Height attributes set the document size. Stationery, Content and
        /// DocImage children are then parsed, and anything else is skipped. The reader ends on the
        /// node after the page.
        /// </summary>
        private static void ParsePage(Garviria.Ink.Note.Document doc, XmlReader xml)
        {
            while( xml.MoveToNextAttribute() )
            {
                switch( xml.Name )
                {
                    case @"Width": doc.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Height": doc.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                }
            }
            xml.MoveToElement();// Assumes no Attributes

            // We use stationery dimensions to layout ink. It must fit.
            if (Math.Abs(doc.Stationery.MinWidth - doc.Width) > 1 || Math.Abs(doc.Stationery.MinHeight - doc.Height) > 1) {
                // The stationery is cloned before resizing, so the instance taken from root level
                // is not edited in place. A difference of one unit is tolerated: MinWidth 21000
                // against Width 21001 keeps the stationery, while 21002 replaces both minimums
                // with the page size.
                doc.Stationery = doc.Stationery.Clone() as Stationery;
                doc.Stationery.MinWidth = doc.Width;
                doc.Stationery.MinHeight = doc.Height;
            }

            if( !xml.IsEmptyElement )
            {
                xml.Read();
                while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                {
                    if  ( xml.NodeType == XmlNodeType.Element )
                    {
                        switch( xml.Name )
                        {
                            // A page-level Stationery replaces whatever the resize above produced.
                            // It takes the page size as its minimum, so it already matches the
                            // page.
                            case @"Stationery": doc.Stationery = ParseStationery(xml, doc.Width, doc.Height); break;
                            // Content children are appended directly into the document's element
                            // list.
                            case @"Content": ParseNodes(doc, doc.Elements, xml); break;
                            // The image is attached to the stationery current at this moment. A
                            // Stationery element appearing later on the same page replaces that
                            // stationery, image included.
                            case @"DocImage": ParseDocumentImage(doc, xml); break;
                            default: xml.Skip(); break;
                        }
                    }
                    else xml.Skip();
                }
            }
            xml.Read();// Read EndElement
        }

        /// <summary>
        /// Decodes a DocImage element's base64 content and installs it as a top-left background
        /// image on the document's current stationery. The reader must be on the DocImage start tag
        /// and ends past the element.
        /// </summary>
        private static void ParseDocumentImage( Garviria.Ink.Note.Document doc, XmlReader xml )
        {
            if( !xml.IsEmptyElement )
            {
                byte[] rawData = null;
                // The text may carry a seven-character base64: prefix, which is cut off before
                // decoding. Text that is not valid base64 throws FormatException.
                string base64Data = xml.ReadElementString();
                if (0 == string.Compare(base64Data, 0, "base64:", 0, 7))
                {
                    rawData = Convert.FromBase64String(base64Data.Substring(7));
                }
                else
                {
                    rawData = Convert.FromBase64String(base64Data);
                }

                if( null != rawData )
                {
                    // setup default stationery background
                    doc.Stationery.BackgroundImageStyle = StationeryImageStyle.TopLeft;
                    // The MemoryStream wraps rawData directly and is handed to the stationery
                    // still open.
                    doc.Stationery.BackgroundImageData = new MemoryStream(rawData);
                }
            }
            else xml.Read();// Started BlockStart, but didn't receive BlockEnd
        }

        /// <summary>
        /// Walks the children of a Content or GroupNode element and adds one element per Paragraph,
        /// InkWord or Drawing. The reader must start on the container's start tag and ends past its
        /// end tag.
        /// </summary>
        private static void ParseNodes( Garviria.Ink.Note.Document doc, Garviria.Ink.Elements elements, XmlReader xml )
        {
            if( !xml.IsEmptyElement )
            {
                xml.Read();
                while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                {
                    if  ( xml.NodeType == XmlNodeType.Element )
                    {
                        switch( xml.Name )
                        {
                            // ParseGroup recurses back into ParseNodes, and AddRange merges its
                            // result here. Nested groups of any depth therefore flatten into this
                            // one list, and no group object is kept for a note.
                            case @"GroupNode": elements.AddRange(ParseGroup(doc, xml)); break;
                            case @"Paragraph": elements.Add(ParseParagraph(doc, xml)); break;
                            case @"InkWord": elements.Add(ParseWord(doc, xml)); break;
                            case @"Drawing": elements.Add(ParseDrawing(doc, xml)); break;
                            default: xml.Skip(); break;
                        }
                    }
                    else xml.Skip();
                }
            }
            // Consumes the container's end tag, or steps past it when the container was empty.
            xml.Read();// Read EndElement
        }

        /// <summary>
        /// Collects a GroupNode's children into a fresh element list for its caller to merge. Left,
        /// Top, Width and Height are read into rectangleGroup, but only the children are returned.
        /// </summary>
        private static Garviria.Ink.Elements ParseGroup( Garviria.Ink.Note.Document doc, XmlReader xml )
        {
            Garviria.Ink.Elements elements = new Garviria.Ink.Elements(doc, typeof(Garviria.Ink.InkElement));
            Rectangle rectangleGroup = Rectangle.Empty;

            while( xml.MoveToNextAttribute() )
            {
                switch( xml.Name )
                {
                    case @"Left": rectangleGroup.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Top": rectangleGroup.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Width": rectangleGroup.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Height": rectangleGroup.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                }
            }
            xml.MoveToElement();// Assumes no Attributes

            ParseNodes(doc, elements, xml);

            return elements;
        }

        /// <summary>
        /// Turns a Drawing element into an InkDrawingElement whose strokes come from its InkObject
        /// child, scaled to the drawing's Left, Top, Width and Height rectangle. If several
        /// InkObject children occur, each is pasted into doc.Ink, and the strokes of the last one
        /// are used.
        /// </summary>
        private static Garviria.Ink.InkDrawingElement ParseDrawing( Garviria.Ink.Note.Document doc, XmlReader xml )
        {
            Rectangle rectangleDrawing = Rectangle.Empty;
            while( xml.MoveToNextAttribute() )
            {
                switch( xml.Name )
                {
                    case @"Left": rectangleDrawing.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Top": rectangleDrawing.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Width": rectangleDrawing.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Height": rectangleDrawing.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                }
            }
            xml.MoveToElement();// Assumes no Attributes

            Strokes strokes = null;
            if( !xml.IsEmptyElement )
            {
                xml.Read();
                while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                {
                    if  ( xml.NodeType == XmlNodeType.Element && xml.Name == @"InkObject" )
                    {
                        strokes = ParseInkObject(xml, rectangleDrawing, doc.Ink);
                    }
                    else xml.Skip();
                }
            }
            xml.Read();// Read EndElement

            // CreateStrokeIds turns the pasted strokes into ids held by the element; the strokes
            // themselves were pasted into doc.Ink by ParseInkObject.
            return new Garviria.Ink.InkDrawingElement(doc, rectangleDrawing, doc.InkIds.CreateStrokeIds(strokes));
        }

        /// <summary>
        /// Builds an InkParagraphElement from a Paragraph's rectangle, its Line children and a
        /// rotation matrix derived from each Baseline inside ParagraphLineMetrics.
        /// </summary>
        private static Garviria.Ink.InkParagraphElement ParseParagraph( Garviria.Ink.Note.Document doc, XmlReader xml )
        {
            Garviria.Ink.Elements elements = new Garviria.Ink.Elements(doc, typeof(Garviria.Ink.InkLineElement));
            Rectangle rectangleParagraph = Rectangle.Empty;
            // The matrix starts as the identity, and every Baseline adds a rotation about the
            // paragraph centre. Two baselines at 10 degrees each therefore combine into a 20
            // degree rotation.
            Matrix matrix = new Matrix();

            while( xml.MoveToNextAttribute() )
            {
                switch( xml.Name )
                {
                    case @"Left": rectangleParagraph.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Top": rectangleParagraph.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Width": rectangleParagraph.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Height": rectangleParagraph.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                }
            }
            xml.MoveToElement();// Assumes no Attributes

            if( !xml.IsEmptyElement )
            {
                xml.Read();
                while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                {
                    if  ( xml.NodeType == XmlNodeType.Element )
                    {
                        switch( xml.Name )
                        {
                            case @"ParagraphLineMetrics":
                                if( !xml.IsEmptyElement )
                                {
                                    xml.Read();
                                    while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                                    {
                                        if  ( xml.NodeType == XmlNodeType.Element && xml.Name == @"Baseline" )
                                        {
                                            double startX = 0.0d, startY = 0.0d, endX = 0.0d, endY = 0.0d;
                                            while( xml.MoveToNextAttribute() )
                                            {
                                                switch( xml.Name )
                                                {
                                                    case @"StartX": startX = Convert.ToDouble(xml.Value, CultureInfo.InvariantCulture); break;
                                                    case @"StartY": startY = Convert.ToDouble(xml.Value, CultureInfo.InvariantCulture); break;
                                                    case @"EndX": endX = Convert.ToDouble(xml.Value, CultureInfo.InvariantCulture); break;
                                                    case @"EndY": endY = Convert.ToDouble(xml.Value, CultureInfo.InvariantCulture); break;
                                                }
                                            }
                                            double xDiff = endX - startX;
                                            double yDiff = endY - startY;
                                            // The angle is the baseline slope in degrees. Start
                                            // (0,0) and end (100,100) give Atan(1) = 45, and end
                                            // (100,-100) gives -45. A vertical baseline avoids
                                            // division by zero: a yDiff of 0 or more gives 90, and
                                            // a negative one gives 270. Atan maps right-to-left
                                            // lines onto the same range, so end (-100,0) gives 0.
                                            double angle = (0.0d == xDiff ? (yDiff>=0.0d ? 90.0d : 270.0d) : Math.Atan(yDiff / xDiff) * 180.0d / Math.PI);
                                            // The centre uses integer division before the
                                            // conversion to float. Left 101 and Right 302 give 403
                                            // / 2 = 201, not 201.5.
                                            matrix.RotateAt((float)angle, new PointF((rectangleParagraph.Left + rectangleParagraph.Right) / 2, (rectangleParagraph.Top + rectangleParagraph.Bottom) / 2));
                                            xml.MoveToElement();// Assumes no Attributes
                                            xml.Skip();
                                        }
                                        else xml.Skip();
                                    }
                                }
                                // Consumes the ParagraphLineMetrics end tag, or steps past it when
                                // it was empty.
                                xml.Read();// Read EndElement
                                break;

                            case @"Line":
                                // Lines are kept in document order inside the paragraph's own
                                // element list rather than the document's.
                                Garviria.Ink.InkLineElement element = ParseLine(doc, xml);
                                elements.Add(element);
                                break;
                            default:
                                xml.Skip();
                                break;
                        }
                    }
                    else xml.Skip();
                }
            }
            xml.Read();// Read EndElement

            // The paragraph receives the accumulated matrix together with its rectangle and lines.
            return new Garviria.Ink.InkParagraphElement(doc, rectangleParagraph, doc.InkIds, matrix, elements);
        }

        /// <summary>
        /// Builds an InkLineElement from the InkWord children of a Line. The Line's own attributes
        /// are not read, so its rectangle comes only from its words.
        /// </summary>
        private static Garviria.Ink.InkLineElement ParseLine( Garviria.Ink.Note.Document doc, XmlReader xml )
        {
            Strokes strokes = doc.Ink.CreateStrokes();
            Garviria.Ink.Elements elements = new Garviria.Ink.Elements(doc, typeof(Garviria.Ink.InkWordElement));
            Rectangle rectangleLine = Rectangle.Empty;

            if( !xml.IsEmptyElement )
            {
                xml.Read();
                while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                {
                    if  ( xml.NodeType == XmlNodeType.Element && xml.Name == @"InkWord" )
                    {
                        Garviria.Ink.InkWordElement element = ParseWord(doc, xml);
                        strokes.Add(element.GetStrokes());
                        elements.Add(element);
                        // The first word sets the box, and later words widen it. Words at
                        // (0,0,100,50) and (120,10,80,50) give (0,0,200,60). A word whose box is
                        // all zero leaves the line box empty, so the next word replaces it
                        // outright.
                        if( rectangleLine.IsEmpty ) rectangleLine = element.BoundingBox; else rectangleLine = Rectangle.Union(rectangleLine, element.BoundingBox);
                    }
                    else xml.Skip();
                }
            }
            xml.Read();// Read EndElement

            return new Garviria.Ink.InkLineElement(doc, rectangleLine, doc.InkIds, elements);
        }

        /// <summary>
        /// Builds an InkWordElement from an InkWord's rectangle, recognition alternates, confidence
        /// and InkObject strokes. It then applies the bold and italic styling recorded in each
        /// stroke's extended properties.
        /// </summary>
        private static Garviria.Ink.InkWordElement ParseWord( Garviria.Ink.Note.Document doc, XmlReader xml )
        {
            Rectangle rectangleWord = Rectangle.Empty;
            while( xml.MoveToNextAttribute() )
            {
                switch( xml.Name )
                {
                    case @"Left": rectangleWord.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Top": rectangleWord.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Width": rectangleWord.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Height": rectangleWord.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                }
            }
            xml.MoveToElement();// Assumes no Attributes

            Strokes strokes = null;
            // Confidence defaults to Strong when no Confidence element appears. Children may come
            // in any order, because the alternates are built only after the loop.
            RecognitionConfidence confidence = RecognitionConfidence.Strong;
            ArrayList alternatesArrayList = new ArrayList();

            if( !xml.IsEmptyElement )
            {
                xml.Read();
                while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                {
                    if  ( xml.NodeType == XmlNodeType.Element )
                    {
                        switch( xml.Name )
                        {
                            case @"AlternateList": ParseAlternates(doc, alternatesArrayList, xml); break;
                            // The element's integer text is cast directly onto
                            // RecognitionConfidence's numeric values, and text that is not an
                            // integer throws FormatException.
                            case @"Confidence": confidence = (RecognitionConfidence)Convert.ToInt32(xml.ReadElementString("Confidence"), CultureInfo.InvariantCulture); break;
                            case @"InkObject": strokes = ParseInkObject(xml, rectangleWord, doc.Ink); break;
                            default: xml.Skip(); break;
                        }
                    }
                    else xml.Skip();
                }
            }
            xml.Read();// Read EndElement

            Garviria.Ink.Alternates alternates = new Garviria.Ink.Alternates(doc);
            // Only the first alternate carries the parsed confidence, and each later one is marked
            // Poor. Alternates hello, hallo and hells with an Intermediate confidence yield
            // Intermediate, Poor and Poor.
            foreach( string s in alternatesArrayList )
            {
                alternates.Add( new Garviria.Ink.Alternate(doc, s, confidence));
                confidence = RecognitionConfidence.Poor;
            }

            // The bounds of all the word's strokes are taken once, before any stroke changes, so
            // every italic stroke in the word is sheared about the same corner.
            Rectangle strokesBoundingBox = strokes.GetBoundingBox();
            foreach (Stroke stroke in strokes) {
                FormatFlags flags = FormatFlags.None;
                FormatFlags mask = FormatFlags.Bold | FormatFlags.Italic;

                foreach( ExtendedProperty item in stroke.DrawingAttributes.ExtendedProperties )
                {
                    // Each property's Data is treated as a byte array, and only its first byte is
                    // tested. Any nonzero first byte counts as set.
                    if( item.Id == GUID_INK_STYLE_BOLD && Convert.ToBoolean(((byte[])item.Data)[0]) )
                    {
                        // Bold widens the pen by half: a drawing width of 53 becomes 79.5, and the
                        // height is scaled the same way.
                        flags |= FormatFlags.Bold;
                        stroke.DrawingAttributes.Width *= 1.5f;		// This might not work, but at least attempt it.
                        stroke.DrawingAttributes.Height *= 1.5f;	// This might not work, but at least attempt it.
                    }
                    if( item.Id == GUID_INK_STYLE_ITALICS && Convert.ToBoolean(((byte[])item.Data)[0]) )
                    {
                        flags |= FormatFlags.Italic;
                        float shearAmount = -0.35f;
                        float distance = strokesBoundingBox.Left;
                        float height = strokesBoundingBox.Bottom;
                        // The stroke is moved so the bottom-left corner of the word bounds sits at
                        // the origin, then sheared horizontally by -0.35 and moved back. Points on
                        // that bottom edge stay fixed, and others shift sideways by 0.35 times
                        // their vertical distance from it, for example 350 units at a distance of
                        // 1000.
                        stroke.Move(-distance, -height);
                        stroke.Shear(shearAmount, 0.0f);
                        stroke.Move(distance, height);
                    }
                }

                // The mask always covers Bold and Italic, while flags holds only the styles found
                // set. Format is therefore given both bits for every stroke, including bits that
                // are clear.
                Format.SetMask(stroke.DrawingAttributes, mask);
                Format.SetStyle(stroke.DrawingAttributes, flags);
            }

            // The element holds ids for the strokes that ParseInkObject pasted into doc.Ink and
            // now carry the styling above.
            return new Garviria.Ink.InkWordElement(doc, rectangleWord, doc.InkIds.CreateStrokeIds(strokes), alternates);
        }

        /// <summary>
        /// Collects the text of each Alternate child of an AlternateList into strings in document
        /// order. Other children are skipped, and the reader ends past the AlternateList.
        /// </summary>
        private static void ParseAlternates(Garviria.Ink.Note.Document doc, ArrayList strings, XmlReader xml )
        {
            if( !xml.IsEmptyElement )
            {
                xml.Read();
                while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                {
                    if  ( xml.NodeType == XmlNodeType.Element && xml.Name == @"Alternate" )
                    {
                        // ReadElementString returns the alternate's text and advances past it. An
                        // Alternate holding child elements rather than plain text makes it throw
                        // XmlException.
                        string alternate = xml.ReadElementString();
                        strings.Add(alternate);
                    }
                    else xml.Skip();
                }
            }
            xml.Read();// Read EndElement
        }

        /// <summary>
        /// Deserializes the base64 ink in an InkObject element into strokes owned by the target
        /// ink, scaled to fill box. The data is loaded into a scratch Ink, copied out as an
        /// InkSerializedFormat data object and pasted into ink. If load or copy fails, an empty
        /// Strokes collection of ink is returned instead.
        /// </summary>
        private static Strokes ParseInkObject(XmlReader xml, System.Drawing.Rectangle box, Microsoft.Ink.Ink ink)
        {
            // ReadElementString with a name checks that the reader is on InkObject and leaves it
            // past the element.
            string base64 = xml.ReadElementString(@"InkObject");
            // What's with the "\r\n" in the base64 string?
            base64 = base64.Replace("\r\n", "");
            Microsoft.Ink.Ink scratch = new Microsoft.Ink.Ink();
            // Ink.Load accepts base64 text when it carries the base64: prefix. The line breaks
            // inside the element text are removed first, and the prefixed string is then passed to
            // Load as UTF-8 bytes.
            base64 = @"base64:" + base64;
            IDataObject data = null;
            try 
            {
                scratch.Load( System.Text.Encoding.UTF8.GetBytes(base64));
                // ExtractOnly builds the data object without placing it on the system clipboard,
                // so the user's clipboard is untouched.
                data = scratch.ClipboardCopy(InkClipboardFormats.InkSerializedFormat, InkClipboardModes.ExtractOnly);
            }
            catch(System.Exception)
            {
                // It seems to work anyway... Something is wrong with this scratch load/clipboardcopy. This is a hack. Let's just use an empty Ink object.
            }
            if(null != data)
            {
                // The strokes are pasted at (0,0), and ScaleToRectangle then maps their bounds
                // onto box. The element's Left, Top, Width and Height therefore decide where the
                // ink lands, whatever its stored coordinates were.
                Strokes strokes = ink.ClipboardPaste(new Point(0, 0), data);
                strokes.ScaleToRectangle(box);
                return strokes;
            }
            // Callers receive an empty collection from ink rather than null whenever the scratch
            // load or copy failed.
            return ink.CreateStrokes();
        }
        #endregion

        #region ParsePage - Scribble

        /// <summary>
        /// Builds one Scribble page, starting with its own clone of the current default stationery.
        /// It reads Width and Height, resizes the stationery with the same one-unit tolerance as
        /// the note parser, then parses Stationery, DocImage and Content children. Each Content
        /// child goes through ParseNode, and every non-null result is sorted into one of the page's
        /// two element lists.
        /// </summary>
        private static Scribble.Page ParsePage( Garviria.Ink.Scribble.Document doc, XmlReader xml, Stationery stationery )
        {
            Scribble.Page page = new Scribble.Page(doc, stationery.Clone() as Stationery);

            // Read page attributes
            while( xml.MoveToNextAttribute() )
            {
                switch( xml.Name )
                {
                    case @"Width": page.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Height": page.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                }
            }
            xml.MoveToElement();// Assumes no Attributes

            // We use stationery dimensions to layout ink. It must fit.
            if (Math.Abs(page.Stationery.MinWidth - page.Width) > 1 || Math.Abs(page.Stationery.MinHeight - page.Height) > 1) {
                // A second clone is taken and resized, then assigned back whole through the page's
                // Stationery property.
                Stationery sized = page.Stationery.Clone() as Stationery;
                sized.MinWidth = page.Width;
                sized.MinHeight = page.Height;
                page.Stationery = sized;
            }

            if( !xml.IsEmptyElement )
            {
                xml.Read();
                while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                {
                    if  ( xml.NodeType == XmlNodeType.Element )
                    {
                        switch( xml.Name )
                        {
                            // A page-level Stationery element replaces the page's stationery
                            // outright, sized to the page.
                            case @"Stationery": page.Stationery = ParseStationery(xml, page.Width, page.Height); break;
                            case @"DocImage": ParseDocumentImage(page, xml); break;
                            case @"Content":
                                if( !xml.IsEmptyElement )
                                {
                                    xml.Read();
                                    while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                                    {
                                        if  ( xml.NodeType == XmlNodeType.Element )
                                        {
                                            // ParseNode returns null for unknown children and for
                                            // empty Text or Image elements, and those are dropped.
                                            // Elements derived from InkElement go to InkElements,
                                            // and every other kind goes to DrawElements.
                                            Garviria.Ink.Element node = ParseNode(page, xml);
                                            if( null != node )
                                            {
                                                if( node is Garviria.Ink.InkElement )
                                                {
                                                    page.InkElements.Add(node);
                                                }
                                                else page.DrawElements.Add(node);
                                            }
                                        }
                                        else xml.Skip();
                                    }
                                }
                                // Consumes the Content end tag, or steps past an empty Content
                                // that added nothing.
                                xml.Read();// Read EndElement
                                break;
                            default:
                                xml.Skip();// Skip uknown nodes
                                break;
                        }
                    }
                    else xml.Skip();
                }
            }
            xml.Read();// Read EndElement

            return page;
        }

        /// <summary>
        /// Decodes a page DocImage and imports it through Image.ImportEmf into page.IBinder only
        /// when the bytes form a metafile. Other image formats change nothing on the page, and
        /// bytes that are not an image make Image.FromStream throw ArgumentException.
        /// </summary>
        private static void ParseDocumentImage(Scribble.Page page, XmlReader xml )
        {
            if( !xml.IsEmptyElement )
            {
                byte[] rawData = null;
                string base64Data = xml.ReadElementString();
                if (0 == string.Compare(base64Data, 0, "base64:", 0, 7))
                {
                    rawData = Convert.FromBase64String(base64Data.Substring(7));
                }
                else
                {
                    rawData = Convert.FromBase64String(base64Data);
                }

                if( null != rawData )
                {
                    // create a stream of the bitmap
                    Stream xmlBitmapStream = new MemoryStream(rawData);
                    // The decoded image serves only for the metafile test; ImportEmf is given the
                    // raw bytes, not this object.
                    System.Drawing.Image xmlImage = System.Drawing.Image.FromStream(xmlBitmapStream);

                    if( xmlImage is System.Drawing.Imaging.Metafile )
                    {
                        page.IBinder = Image.ImportEmf( rawData, null );
                    }
                }
            }
            else xml.Read();// Started BlockStart, but didn't receive BlockEnd
        }

        /// <summary>
        /// Dispatches a Content or group child to its parser by element name. Unknown names are
        /// skipped and yield null, so every caller tests the result before adding it.
        /// </summary>
        private static Garviria.Ink.Element ParseNode( Garviria.Ink.Scribble.Page page, XmlReader xml )
        {
            switch( xml.Name )
            {
                case @"GroupNode": return ParseGroup(page, xml);
                case @"Paragraph": return ParseParagraph(page, xml);
                case @"InkWord": return ParseWord(page, xml);
                case @"Drawing": return ParseDrawing(page, xml);
                case @"Text": return ParseText(page, xml);
                case @"Image": return ParseImage(page, xml);
                case @"Flag": return ParseFlag(page, xml);
                default:
                    xml.Skip();// Skip uknown nodes
                    return null;
            }
        }

        /// <summary>
        /// Unlike the note parser, keeps groups as objects: children go through ParseNode into a
        /// list typed for any Element, and the group's rectangle is stored on the GroupElement.
        /// Nested groups recurse through ParseNode.
        /// </summary>
        private static Garviria.Ink.GroupElement ParseGroup(Garviria.Ink.Scribble.Page page, XmlReader xml )
        {
            Garviria.Ink.Elements elements = new Garviria.Ink.Elements(page.Document, typeof(Garviria.Ink.Element));

            Rectangle rectangleGroup = Rectangle.Empty;
            while( xml.MoveToNextAttribute() )
            {
                switch( xml.Name )
                {
                    case @"Left": rectangleGroup.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Top": rectangleGroup.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Width": rectangleGroup.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Height": rectangleGroup.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                }
            }
            xml.MoveToElement();// Assumes no Attributes

            if( !xml.IsEmptyElement )
            {
                xml.Read();
                while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                {
                    if  ( xml.NodeType == XmlNodeType.Element )
                    {
                        Garviria.Ink.Element node = ParseNode(page, xml);
                        // Unknown or empty children come back as null and are left out of the
                        // group.
                        if( null != node ) elements.Add(node);
                    }
                    else xml.Skip();
                }
            }
            xml.Read();// Read EndElement

            return new Garviria.Ink.GroupElement(page, rectangleGroup, elements);
        }

        /// <summary>
        /// Converts a Text element whose content is RTF into a TextElement placed at the Left and
        /// Top attributes with the given Width. An empty Text element yields null after the reader
        /// steps past it.
        /// </summary>
        private static Garviria.Ink.TextElement ParseText(Garviria.Ink.Scribble.Page page, XmlReader xml )
        {
            Garviria.Ink.TextElement element = null;
            Rectangle rectangleText = Rectangle.Empty;
            while( xml.MoveToNextAttribute() )
            {
                switch( xml.Name )
                {
                    case @"Left": rectangleText.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Top": rectangleText.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Width": rectangleText.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Height": rectangleText.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                }
            }
            xml.MoveToElement();// Assumes no Attributes

            if( !xml.IsEmptyElement )
            {
                RichTextBox richTextBox = new RichTextBox();
                // A RichTextBox parses the RTF, and assigning text that is not valid RTF throws
                // ArgumentException. The default font is only the element's starting attributes;
                // each character below brings its own font.
                richTextBox.Rtf = xml.ReadElementString();
                Font fontDefault = new Font("Times New Roman", 10);
                element = new Garviria.Ink.TextElement(page, rectangleText.X, rectangleText.Y, rectangleText.Width, new Garviria.Ink.TextAttributes(fontDefault));

                // Formatting is suspended while the text is copied one character at a time. Each
                // character carries the font and color the RichTextBox reports for it alone, so
                // mixed formatting survives, while baseline, alignment and list format are fixed
                // to Normal, Left and None. For a two-letter string, two inserts run, at lengths 0
                // and 1.
                element.SuspendFormatter = true;
                for( int i=0; i<richTextBox.TextLength; i++)
                {
                    richTextBox.Select(i, 1);
                    element.Insert(element.Length, richTextBox.SelectedText, new Garviria.Ink.TextAttributes(richTextBox.SelectionFont, richTextBox.SelectionColor, null, Baseline.Normal, Alignment.Left, ListFormat.None, 0, 0));
                }
                element.SuspendFormatter = false;
                // The bounding box is read after formatting resumes, and only its Y is replaced,
                // offset from the Top attribute by the constant below. X, width and height stay as
                // the formatter computed them.
                Rectangle bbox = element.BoundingBox;
                bbox.Y = rectangleText.Y - 317; // Fix half spacing problem
                element.BoundingBox = bbox;
            }
            else xml.Read();// Started BlockStart, but didn't receive BlockEnd

            return element;
        }

        /// <summary>
        /// Builds a PictureElement from an Image element's rectangle and its base64 content, with
        /// or without the base64: prefix. An empty element yields null after the reader steps past
        /// it, and invalid base64 throws FormatException.
        /// </summary>
        private static Garviria.Ink.PictureElement ParseImage( Garviria.Ink.Scribble.Page page, XmlReader xml )
        {
            Garviria.Ink.PictureElement element = null;
            Rectangle rectangleImage = Rectangle.Empty;
            while( xml.MoveToNextAttribute() )
            {
                switch( xml.Name )
                {
                    case @"Left": rectangleImage.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Top": rectangleImage.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Width": rectangleImage.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Height": rectangleImage.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                }
            }
            xml.MoveToElement();// Assumes no Attributes

            if( !xml.IsEmptyElement )
            {
                byte[] rawData = null;
                string base64 = xml.ReadElementString();
                if (0 == string.Compare(base64, 0, "base64:", 0, 7))
                {
                    rawData = Convert.FromBase64String(base64.Substring(7));
                }
                else
                {
                    rawData = Convert.FromBase64String(base64);
                }

                if( null != rawData )
                {
                    element = new Garviria.Ink.PictureElement(page, rectangleImage, rawData);
                }
            }
            else xml.Read();// Started BlockStart, but didn't receive BlockEnd

            return element;
        }

        private static Garviria.Ink.PictureElement ParseFlag(Garviria.Ink.Scribble.Page page, XmlReader xml)
        {
            // A Flag element is parsed exactly like an Image element and reuses its rectangle and
            // base64 handling.
            Garviria.Ink.PictureElement element = ParseImage(page, xml);

            if (element != null)
            {
                // The picture gets a Flags collection with one entry named Journal Flag, built
                // from the fixed arguments shown. A null picture from an empty element stays null
                // and is dropped by the caller.
                Scribble.Flags flags = new Scribble.Flags();
                flags.Add(new Scribble.Flag( "Journal Flag", 80, 80, false, System.Drawing.Color.Empty, System.Drawing.Color.Empty));
                element.SetFlags(flags);
            }

            return element;
        }

        /// <summary>
        /// Follows the note drawing parser. The strokes are pasted into page.Ink and their ids come
        /// from page.InkIds, while the element belongs to page.Document.
        /// </summary>
        private static Garviria.Ink.InkDrawingElement ParseDrawing(Garviria.Ink.Scribble.Page page, XmlReader xml )
        {
            Rectangle rectangleDrawing = Rectangle.Empty;
            while( xml.MoveToNextAttribute() )
            {
                switch( xml.Name )
                {
                    case @"Left": rectangleDrawing.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Top": rectangleDrawing.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Width": rectangleDrawing.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Height": rectangleDrawing.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                }
            }
            xml.MoveToElement();// Assumes no Attributes

            Strokes strokes = null;
            if( !xml.IsEmptyElement )
            {
                xml.Read();
                while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                {
                    if  ( xml.NodeType == XmlNodeType.Element && xml.Name == @"InkObject" )
                    {
                        strokes = ParseInkObject(xml, rectangleDrawing, page.Ink);
                    }
                    else xml.Skip();
                }
            }
            xml.Read();// Read EndElement

            return new Garviria.Ink.InkDrawingElement(page.Document, rectangleDrawing, page.InkIds.CreateStrokeIds(strokes));
        }

        /// <summary>
        /// Mirrors the note paragraph parser against page.Ink, page.InkIds and page.Document, with
        /// identical rotation and centre arithmetic.
        /// </summary>
        private static Garviria.Ink.InkParagraphElement ParseParagraph(Garviria.Ink.Scribble.Page page, XmlReader xml )
        {
            Garviria.Ink.Elements elements = new Garviria.Ink.Elements(page.Document, typeof(Garviria.Ink.InkLineElement));
            Rectangle rectangleParagraph = Rectangle.Empty;
            Matrix matrix = new Matrix();

            while( xml.MoveToNextAttribute() )
            {
                switch( xml.Name )
                {
                    case @"Left": rectangleParagraph.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Top": rectangleParagraph.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Width": rectangleParagraph.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Height": rectangleParagraph.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                }
            }
            xml.MoveToElement();// Assumes no Attributes

            if( !xml.IsEmptyElement )
            {
                xml.Read();
                while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                {
                    if  ( xml.NodeType == XmlNodeType.Element )
                    {
                        switch( xml.Name )
                        {
                            case @"ParagraphLineMetrics":
                                if( !xml.IsEmptyElement )
                                {
                                    xml.Read();
                                    while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                                    {
                                        if  ( xml.NodeType == XmlNodeType.Element && xml.Name == @"Baseline" )
                                        {
                                            double startX = 0.0d, startY = 0.0d, endX = 0.0d, endY = 0.0d;
                                            while( xml.MoveToNextAttribute() )
                                            {
                                                switch( xml.Name )
                                                {
                                                    case @"StartX": startX = Convert.ToDouble(xml.Value, CultureInfo.InvariantCulture); break;
                                                    case @"StartY": startY = Convert.ToDouble(xml.Value, CultureInfo.InvariantCulture); break;
                                                    case @"EndX": endX = Convert.ToDouble(xml.Value, CultureInfo.InvariantCulture); break;
                                                    case @"EndY": endY = Convert.ToDouble(xml.Value, CultureInfo.InvariantCulture); break;
                                                }
                                            }
                                            double xDiff = endX - startX;
                                            double yDiff = endY - startY;
                                            // Start (10,50) and end (110,40) give Atan(-10/100),
                                            // about -5.71 degrees, so the paragraph is rotated
                                            // slightly counter to the y axis.
                                            double angle = (0.0d == xDiff ? (yDiff>=0.0d ? 90.0d : 270.0d) : Math.Atan(yDiff / xDiff) * 180.0d / Math.PI);
                                            matrix.RotateAt((float)angle, new PointF((rectangleParagraph.Left + rectangleParagraph.Right) / 2, (rectangleParagraph.Top + rectangleParagraph.Bottom) / 2));
                                            xml.MoveToElement();// Assumes no Attributes
                                            xml.Skip();
                                        }
                                        else xml.Skip();
                                    }
                                }
                                xml.Read();// Read EndElement
                                break;

                            case @"Line":
                                Garviria.Ink.InkLineElement element = ParseLine(page, xml);
                                elements.Add(element);
                                break;
                            default:
                                xml.Skip();
                                break;
                        }
                    }
                    else xml.Skip();
                }
            }
            xml.Read();// Read EndElement

            return new Garviria.Ink.InkParagraphElement(page.Document, rectangleParagraph, page.InkIds, matrix, elements);
        }

        /// <summary>
        /// Builds a line from its InkWord children alone. The rectangle is the union of the word
        /// boxes, exactly as in the note line parser, and no separate stroke collection is
        /// gathered.
        /// </summary>
        private static Garviria.Ink.InkLineElement ParseLine(Garviria.Ink.Scribble.Page page, XmlReader xml )
        {
            Garviria.Ink.Elements elements = new Garviria.Ink.Elements(page.Document, typeof(Garviria.Ink.InkWordElement));
            Rectangle rectangleLine = Rectangle.Empty;

            if( !xml.IsEmptyElement )
            {
                xml.Read();
                while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                {
                    if  ( xml.NodeType == XmlNodeType.Element && xml.Name == @"InkWord" )
                    {
                        Garviria.Ink.InkWordElement element = ParseWord(page, xml);
                        elements.Add(element);
                        if( rectangleLine.IsEmpty ) rectangleLine = element.BoundingBox; else rectangleLine = Rectangle.Union(rectangleLine, element.BoundingBox);
                    }
                    else xml.Skip();
                }
            }
            xml.Read();// Read EndElement

            return new Garviria.Ink.InkLineElement(page.Document, rectangleLine, page.InkIds, elements);
        }

        /// <summary>
        /// Follows the same steps as the note word parser. Ink is pasted into page.Ink, and the
        /// alternates, stroke ids and element are tied to page.Document and page.InkIds.
        /// </summary>
        private static Garviria.Ink.InkWordElement ParseWord(Garviria.Ink.Scribble.Page page, XmlReader xml )
        {
            Rectangle rectangleWord = Rectangle.Empty;
            while( xml.MoveToNextAttribute() )
            {
                switch( xml.Name )
                {
                    case @"Left": rectangleWord.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Top": rectangleWord.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Width": rectangleWord.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                    case @"Height": rectangleWord.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
                }
            }
            xml.MoveToElement();// Assumes no Attributes

            Strokes strokes = null;
            RecognitionConfidence confidence = RecognitionConfidence.Strong;
            ArrayList alternatesArrayList = new ArrayList();

            if( !xml.IsEmptyElement )
            {
                xml.Read();
                while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                {
                    if  ( xml.NodeType == XmlNodeType.Element )
                    {
                        switch( xml.Name )
                        {
                            case @"AlternateList": ParseAlternates(alternatesArrayList, xml); break;
                            case @"Confidence": confidence = (RecognitionConfidence)Convert.ToInt32(xml.ReadElementString("Confidence"), CultureInfo.InvariantCulture); break;
                            case @"InkObject": strokes = ParseInkObject(xml, rectangleWord, page.Ink); break;
                            default: xml.Skip(); break;
                        }
                    }
                    else xml.Skip();
                }
            }
            xml.Read();// Read EndElement

            Garviria.Ink.Alternates alternates = new Garviria.Ink.Alternates(page.Document);
            foreach( string s in alternatesArrayList )
            {
                alternates.Add( new Garviria.Ink.Alternate(page.Document, s, confidence));
                confidence = RecognitionConfidence.Poor;
            }

            // Each stroke is styled from its own extended properties, with every italic shear
            // taken about the corner of these shared bounds.
            Rectangle strokesBoundingBox = strokes.GetBoundingBox();
            foreach (Stroke stroke in strokes) {
                FormatFlags flags = FormatFlags.None;
                FormatFlags mask = FormatFlags.Bold | FormatFlags.Italic;

                foreach( ExtendedProperty item in stroke.DrawingAttributes.ExtendedProperties )
                {
                    if( item.Id == GUID_INK_STYLE_BOLD && Convert.ToBoolean(((byte[])item.Data)[0]) )
                    {
                        flags |= FormatFlags.Bold;
                        stroke.DrawingAttributes.Width *= 1.5f;		// This might not work, but at least attempt it.
                        stroke.DrawingAttributes.Height *= 1.5f;	// This might not work, but at least attempt it.
                    }

                    if( item.Id == GUID_INK_STYLE_ITALICS && Convert.ToBoolean(((byte[])item.Data)[0]) )
                    {
                        flags |= FormatFlags.Italic;
                        float shearAmount = -0.35f;
                        float distance = strokesBoundingBox.Left;
                        float height = strokesBoundingBox.Bottom;
                        stroke.Move(-distance, -height);
                        stroke.Shear(shearAmount, 0.0f);
                        stroke.Move(distance, height);
                    }
                }

                Format.SetMask(stroke.DrawingAttributes, mask);
                Format.SetStyle(stroke.DrawingAttributes, flags);
            }

            return new Garviria.Ink.InkWordElement(page.Document, rectangleWord, page.InkIds.CreateStrokeIds(strokes), alternates);
        }

        /// <summary>
        /// Collects each Alternate child's text into strings in document order, skipping other
        /// children and leaving the reader past the AlternateList.
        /// </summary>
        private static void ParseAlternates(ArrayList strings, XmlReader xml )
        {
            if( !xml.IsEmptyElement )
            {
                xml.Read();
                while( xml.NodeType != XmlNodeType.EndElement /* Microsoft.Ink.JournalReader does not write a EndElement node*/ )
                {
                    if  ( xml.NodeType == XmlNodeType.Element && xml.Name == @"Alternate" )
                    {
                        string alternate = xml.ReadElementString();
                        strings.Add(alternate);
                    }
                    else xml.Skip();
                }
            }
            xml.Read();// Read EndElement
        }
        #endregion

        #region HighlighterGuid

        // Jot highlighter marker
        private static Guid GUID_HIGHLIGHTER = new Guid("{9B6267B8-3968-4048-AB74-F490406A2DFA}");
        // Jot bold style is enabled or not flag. Byte values = {0,1}
        private static Guid GUID_INK_STYLE_BOLD = new Guid("{E02FB5C1-9693-4312-A434-00DE7F3AD493}");
        // Jot italic style is enabled or not flag. Byte values = {0,1}
        private static Guid GUID_INK_STYLE_ITALICS = new Guid("{05253B51-49C6-4a04-8993-64DD9ABD842A}");
        #endregion

        #endregion
    }
}
