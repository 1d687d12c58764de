/*
 * Packages a selection spanning one or more pages as a clipboard data object and parses the
 * companion position metadata back. The constructor copies each selected page into a PageData: its
 * own Ink holding the selected strokes, trimmed copies of selected text, clones of the other
 * elements, and group strokes remapped into that Ink. The constructor declares the offered
 * formats, and GetDelayedData builds each one only when asked: element XML, metadata XML, HTML,
 * bitmap, ink serialized format or encoded ink strings. ExportToHtml writes temporary JPEG files
 * that the finalizer later deletes; the constructor disables finalization and RegisterFinalize
 * turns it back on once the first file exists.
 */
using System;
using System.IO;
using System.Text;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using System.Xml;
using System.Web;

using Microsoft.Ink;

using Garviria.Common;

namespace Garviria.Ink.Scribble
{
    /// <summary>
    /// Derives from Data and overrides GetDelayedData, so nothing is rendered or serialized until a
    /// consumer asks for a format that the constructor declared with AddFormat.
    /// </summary>
    internal class ElementData : Data
    {
        /// <summary>
        /// Holds the copy of one selected page; IComparable lets ArrayList.Sort order copies by
        /// Index in GetDelayedData and ExportToHtml.
        /// </summary>
        private class PageData : IComparable
        {
            /// <summary>
            /// Set from fPageData.Count just before the copy is added, so the pages get 0, 1, 2 …
            /// in the order the constructor saw them.
            /// </summary>
            public int Index = 0;

            public int CompareTo(object obj)
            {
                // obj must be a PageData; any other type fails the cast with InvalidCastException,
                // and null throws NullReferenceException when Index is read.
                return Index.CompareTo(((PageData)obj).Index);
            }

            /// <summary>
            /// Filled by the constructor with trimmed TextElements and clones of every other
            /// selected element.
            /// </summary>
            public Element[] Elements = null;
            /// <summary>
            /// An Ink private to this copy; it receives the page's selected strokes and the strokes
            /// that RemapStrokesToInk pastes for group elements.
            /// </summary>
            public Microsoft.Ink.Ink Ink = null;
            public InkIds InkIds = null;
            /// <summary>
            /// The pasted strokes that belong to group elements; SerializeElements takes them out
            /// of the loose &lt;strokes&gt; block so they are not also written as page strokes.
            /// </summary>
            public Microsoft.Ink.Strokes GroupStrokes = null;
        }

        /// <summary>
        /// Position data that SerializeMetaData writes under MetaDataFormat and FromString reads
        /// back, using the same element and attribute names.
        /// </summary>
        public struct MetaData
        {
            public Rectangle BoundingBox;
            public Point OriginalPoint;
            public Size LineOffset;

            /// <summary>
            /// Any element or attribute it does not recognize is skipped, and any attribute that is
            /// absent leaves that field at zero. A value that is not an integer makes
            /// Convert.ToInt32 throw FormatException, which propagates to the caller.
            /// </summary>
            public static MetaData FromString(string data)
            {
                TextReader trdr = new StringReader(data);
                XmlTextReader xmlrdr = new XmlTextReader(trdr);
                // A null XmlResolver stops the reader from resolving external entities or DTDs
                // named in the input.
                xmlrdr.XmlResolver = null;

                // Skips the XML declaration, comments and whitespace so the reader rests on the
                // root element.
                xmlrdr.MoveToContent();

                MetaData metaData = new MetaData();

                // A root that is empty or not named elementmetadata yields an all-zero MetaData.
                // The test uses Name only, so the xmlns attribute is never checked.
                if (!xmlrdr.IsEmptyElement && (xmlrdr.Name == "elementmetadata"))
                {
                    // Steps from the root onto its first child; the loop then runs until it
                    // reaches the root's end tag.
                    xmlrdr.Read();

                    while (xmlrdr.NodeType != XmlNodeType.EndElement)
                    {
                        if (xmlrdr.NodeType == XmlNodeType.Element)
                        {
                            switch (xmlrdr.Name)
                            {
                                case "boundingbox":
                                    // Visits each attribute in turn; names other than x, y, width
                                    // and height are ignored.
                                    while (xmlrdr.MoveToNextAttribute())
                                    {
                                        switch (xmlrdr.Name)
                                        {
                                            case "x":
                                                metaData.BoundingBox.X = Convert.ToInt32(xmlrdr.Value, NumberFormatInfo.InvariantInfo);
                                                break;
                                            case "y":
                                                metaData.BoundingBox.Y = Convert.ToInt32(xmlrdr.Value, NumberFormatInfo.InvariantInfo);
                                                break;
                                            case "width":
                                                metaData.BoundingBox.Width = Convert.ToInt32(xmlrdr.Value, NumberFormatInfo.InvariantInfo);
                                                break;
                                            case "height":
                                                metaData.BoundingBox.Height = Convert.ToInt32(xmlrdr.Value, NumberFormatInfo.InvariantInfo);
                                                break;
                                        }
                                    }

                                    // Returns from the last attribute to the element node so that
                                    // the following Read moves past the element. For an empty
                                    // element, as SerializeMetaData writes it, Read lands on the
                                    // next sibling.
                                    xmlrdr.MoveToElement();

                                    xmlrdr.Read();
                                    break;
                                case "originalpoint":
                                    while (xmlrdr.MoveToNextAttribute())
                                    {
                                        switch (xmlrdr.Name)
                                        {
                                            case "x":
                                                metaData.OriginalPoint.X = Convert.ToInt32(xmlrdr.Value, NumberFormatInfo.InvariantInfo);
                                                break;
                                            case "y":
                                                metaData.OriginalPoint.Y = Convert.ToInt32(xmlrdr.Value, NumberFormatInfo.InvariantInfo);
                                                break;
                                        }
                                    }

                                    xmlrdr.MoveToElement();

                                    xmlrdr.Read();
                                    break;
                                case "lineoffset":
                                    while (xmlrdr.MoveToNextAttribute())
                                    {
                                        switch (xmlrdr.Name)
                                        {
                                            case "width":
                                                metaData.LineOffset.Width = Convert.ToInt32(xmlrdr.Value, NumberFormatInfo.InvariantInfo);
                                                break;
                                            case "height":
                                                metaData.LineOffset.Height = Convert.ToInt32(xmlrdr.Value, NumberFormatInfo.InvariantInfo);
                                                break;
                                        }
                                    }

                                    xmlrdr.MoveToElement();

                                    xmlrdr.Read();
                                    break;
                                default:
                                    // Skip moves past an unknown element together with its whole
                                    // subtree.
                                    xmlrdr.Skip();
                                    break;
                            }
                        }
                        else
                        {
                            // Text, whitespace and comments between the known elements are passed
                            // over.
                            xmlrdr.Skip();
                        }
                    }
                }

                return metaData;
            }
        }

        //--------------------------------------------------------------------------
        public static DataFormats.Format ClipboardFormat
        {
            // DataFormats.GetFormat registers the name with the Windows clipboard on first use and
            // returns the same format id on later calls.
            get { return DataFormats.GetFormat("Garviria.Ink.Scribble.Element"); }
        }

        internal static DataFormats.Format MetaDataFormat
        {
            get { return DataFormats.GetFormat("Garviria.Ink.Scribble.Element.MetaData"); }
        }

        //--------------------------------------------------------------------------
        private ArrayList fPageData = new ArrayList();
        /// <summary>
        /// fPageData gets one PageData for each selected page, in constructor order. fMetaData is
        /// copied in by the constructor and only read again by SerializeMetaData.
        /// </summary>
        private MetaData fMetaData = new MetaData();

        //--------------------------------------------------------------------------
        public ElementData(ElementSelectionPage[] pages, MetaData metaData)
        {
            // Finalization is only needed once temporary files exist, so it is switched off here;
            // RegisterFinalize switches it back on after ExportToHtml writes its first file.
            GC.SuppressFinalize(this);

            fMetaData = metaData;

            // Despite its name, this flag becomes true when any page's selected strokes produce
            // ink clipboard data, and it decides whether the ink serialized format is offered.
            bool hasText = false;

            foreach (ElementSelectionPage page in pages)
            {
                PageData pageData = new PageData();
                pageData.Index = fPageData.Count;

                Strokes strokes = page.GetStrokes();
                // Copies only the selected strokes in ISF. ExtractOnly leaves the document's ink
                // untouched, and the null check below covers the case where no data object comes
                // back.
                IDataObject inkData = strokes.Ink.ClipboardCopy(strokes, InkClipboardFormats.InkSerializedFormat, InkClipboardModes.ExtractOnly);

                // A fresh Ink for each page makes the copy independent of the document ink, and
                // the InkIds is built over that new Ink.
                pageData.Ink = new Microsoft.Ink.Ink();
                pageData.InkIds = new InkIds(pageData.Ink);

                pageData.GroupStrokes = pageData.Ink.CreateStrokes();

                if (inkData != null)
                {
                    hasText = true;

                    // Pasting at the selection's bounding-box location keeps the strokes at their
                    // original coordinates in the new Ink.
                    pageData.Ink.ClipboardPaste(strokes.GetBoundingBox().Location, inkData);
                }

                ArrayList pageElements = new ArrayList();

                foreach (ElementSelectionElement selectionElem in page)
                {
                    // A text element with at least one selected range is rebuilt from just those
                    // ranges. Every other element, including a text element with no ranges, is
                    // cloned whole.
                    if ((selectionElem.Count > 0) && (selectionElem.Element is TextElement))
                    {
                        TextElement textElem = selectionElem.Element as TextElement;
                        TextElement tElement = null;
                        int insert = 0;
                        
                        foreach (ElementSelectionRange selectionRange in selectionElem)
                        {
                            // Anchor comes after Cursor when the selection was made backwards, so
                            // Min gives the range start. For example, Anchor 12 and Cursor 5 give
                            // start 5 and length 7 below, and the attributes are taken at position
                            // 5.
                            TextAttributes txy = textElem.GetCursorAttributes(Math.Min(selectionRange.Anchor, selectionRange.Cursor));

                            if (tElement == null)
                            {
                                // The first range creates the new element at the source element's
                                // top-left, with width 0 and the attributes of that range's start.
                                tElement = new TextElement(page.Page, textElem.BoundingBox.X, textElem.BoundingBox.Y, 0, txy);
                            }
                            else
                            {
                                // Each later range is separated by a '\r' inserted at the end. For
                                // ranges "abc" and "de": "abc" goes in at 0 and insert becomes 3,
                                // '\r' goes in at 3 and insert becomes 4, then "de" goes in at 4
                                // and insert becomes 6, giving "abc\rde".
                                tElement.Insert(insert++, '\r'.ToString(), txy);
                            }

                            TextRange txyr = textElem.GetTextRange(Math.Min(selectionRange.Anchor, selectionRange.Cursor), Math.Abs(selectionRange.Anchor - selectionRange.Cursor));
                        
                            tElement.Insert(insert, txyr);

                            insert += txyr.Length;
                        }

                        // tElement is created on the first pass through the range loop, so it is
                        // set whenever that loop ran at least once.
                        pageElements.Add(tElement);
                    }
                    else
                    {
                        // clone
                        Element elem = (Element)selectionElem.Element.Clone();

                        // remap group strokes into the page ink
                        if (elem is GroupElement)
                        {
                            // The clone's ink children are re-pointed at strokes pasted into this
                            // page's Ink, and the strokes returned are recorded so
                            // SerializeElements can keep them out of the loose stroke block.
                            pageData.GroupStrokes.Add(RemapStrokesToInk(elem, pageData.Ink, pageData.InkIds));
                        }

                        pageElements.Add(elem);
                    }
                }

                pageData.Elements = (Element[])pageElements.ToArray(typeof(Element));

                fPageData.Add(pageData);
            }


            // The two private formats, HTML, Bitmap and the InkString format are always declared;
            // ISF is declared only when some page yielded ink.
            AddFormat(ClipboardFormat.Name);
            AddFormat(MetaDataFormat.Name);
            AddFormat(DataFormats.Html);
            AddFormat(DataFormats.Bitmap);

            if (hasText)
            {
                AddFormat(Microsoft.Ink.Ink.InkSerializedFormat);
            }

            AddFormat(InkString.ClipboardFormat);
        }

        /// <summary>
        /// Deletes every JPEG that ExportToHtml recorded, after passing each name through
        /// HttpUtility.UrlDecode. A failure on one file is ignored so the loop still goes on to the
        /// rest.
        /// </summary>
        ~ElementData()
        {
            foreach (string filename in fTempFilenames)
            {
                try
                {
                    string fnfrmt = HttpUtility.UrlDecode(filename);
                    File.Delete(fnfrmt);
                }
                catch {}
            }
        }

        //--------------------------------------------------------------------------
        private Strokes RemapStrokesToInk(Element element, Microsoft.Ink.Ink ink, InkIds inkIds)
        {
            // Works recursively: it returns every stroke pasted into the target ink for this
            // element's subtree. Each ink word or ink drawing child is replaced in place by a new
            // element whose StrokeIds refer to the pasted strokes.
            Strokes strokes = ink.CreateStrokes();

            // An element with no children returns an empty collection, which ends the recursion.
            if (element.Elements.Count > 0)
            {
                for (int i = 0; i < element.Elements.Count; ++i)
                {
                    Element elem = element.Elements[i];

                    // group children
                    strokes.Add(RemapStrokesToInk(elem, ink, inkIds));

                    // Only these two kinds carry their own strokes; other children contribute
                    // nothing except through their own children.
                    if ((elem is InkWordElement) || (elem is InkDrawingElement))
                    {
                        InkElement inkElem = elem as InkElement;
                        Strokes tmpStrokes = inkElem.GetStrokes();

                        // Extracts the element's strokes from the ink they currently live in,
                        // leaving that ink untouched.
                        IDataObject data = tmpStrokes.Ink.ClipboardCopy(tmpStrokes, InkClipboardFormats.InkSerializedFormat, InkClipboardModes.ExtractOnly);

                        if (data != null)
                        {
                            // Pasting at the strokes' own bounding-box location keeps their
                            // coordinates the same in the target ink.
                            Microsoft.Ink.Strokes newStrokes = ink.ClipboardPaste(tmpStrokes.GetBoundingBox().Location, data);
                            strokes.Add(newStrokes);

                            // RemoveAt followed by Insert at the same index keeps the child count
                            // and order unchanged, so index i and the loop bound stay valid.
                            element.Elements.RemoveAt(i);

                            Element newElem;

                            if (inkElem is InkWordElement)
                            {
                                InkWordElement inkWordElem = inkElem as InkWordElement;

                                // The alternates are rebuilt as new Alternate objects that carry
                                // the same text and confidence, so the new word element does not
                                // hold the old list.
                                Alternates alts = new Alternates(inkWordElem.SyncRoot);

                                foreach (Alternate alt in inkWordElem.Alternates)
                                {
                                    Alternate newAlt = new Alternate(alt.SyncRoot, alt.Text, alt.Confidence);
                                    alts.Add(newAlt);
                                }

                                // The bounding box is kept and only the stroke references change,
                                // now built from the target InkIds and the newly pasted strokes.
                                newElem = new InkWordElement(inkElem.SyncRoot, inkElem.BoundingBox, new StrokeIds(inkIds, newStrokes), alts);
                            }
                            else
                            {
                                newElem = new InkDrawingElement(inkElem.SyncRoot, inkElem.BoundingBox, new StrokeIds(inkIds, newStrokes));
                            }

                            element.Elements.Insert(i, newElem);
                        }
                    }
                }
            }

            return strokes;
        }

        //--------------------------------------------------------------------------
        public override object GetDelayedData(string format, bool autoConvert)
        {
            // Builds the requested format from scratch on each call and returns null for any
            // format it does not recognize. HTML is the one exception: after the first export it
            // reuses the temporary image files.
            if (format == ClipboardFormat.Name)
            {
                // Invariant culture keeps number formatting in the XML independent of the user's
                // locale.
                TextWriter writer = new StringWriter(CultureInfo.InvariantCulture);
                SerializeElements(writer);

                return writer.ToString();
            }
            else if (format == MetaDataFormat.Name)
            {
                TextWriter writer = new StringWriter(CultureInfo.InvariantCulture);
                SerializeMetaData(writer);

                return writer.ToString();
            }
            else if (format == DataFormats.Html.ToString())
            {
                Stream stream = new MemoryStream();
                ExportToHtml(stream);

                // ExportToHtml leaves the stream at its end, so it is rewound before being read
                // back.
                stream.Position = 0;

                System.IO.StreamReader strdr = new System.IO.StreamReader(stream, new ASCIIEncoding());

                return strdr.ReadToEnd();
            }
            else if (format == DataFormats.Bitmap.ToString())
            {
                return GetBitmap();
            }
            else if (format == Microsoft.Ink.Ink.InkSerializedFormat)
            {
                // Returns the pages' ink merged and stacked by GetInk, saved as ISF bytes inside a
                // memory stream.
                Microsoft.Ink.Ink ink = GetInk();

                byte[] data = ink.Save(PersistenceFormat.InkSerializedFormat);

                Stream stream = new MemoryStream();
                stream.Write(data, 0, data.Length);

                return stream;
            }
            else if (format == InkString.ClipboardFormat)
            {
                // Text elements are converted without a recognizer. Strokes need a recognizer
                // context, so when none is installed the context stays null and ink is left out of
                // the result.
                RecognizerContext context = null;

                try
                {
                    Recognizers recognizers = new Recognizers();

                    if ((recognizers != null) && (recognizers.Count > 0))
                    {
                        try
                        {
                            // If the default recognizer cannot be obtained, the code falls back to
                            // the first recognizer installed.
                            context = recognizers.GetDefaultRecognizer().CreateRecognizerContext();
                        }
                        catch (InvalidOperationException)
                        {
                            context = recognizers[0].CreateRecognizerContext();
                        }
                    }

                    ArrayList pages = new ArrayList();
                    // Sorts a copy of the page list by Index, leaving fPageData itself in place.
                    pages.AddRange(fPageData);
                    pages.Sort();

                    StringBuilder inkStrings = new StringBuilder();

                    foreach (PageData pd in pages)
                    {
                        StringBuilder text = new StringBuilder();

                        // All text elements on a page are joined with no separator and encoded as
                        // a single ink string for that page.
                        foreach (Element elem in pd.Elements)
                        {
                            if (elem is TextElement)
                            {
                                TextElement textElement = (TextElement)elem;
                                text.Append(textElement.GetPlainText());
                            }
                        }

                        if (text.Length > 0)
                        {
                            // Convert to encoded ink string
                            inkStrings.Append(InkString.FromPlainText(text.ToString()).ToEncodedText());
                        }

                        if ((context != null) && (pd.Ink.Strokes.Count > 0))
                        {
                            // Convert to encoded ink string
                            inkStrings.Append(InkString.FromStrokes(pd.Ink.Strokes, context).ToEncodedText());
                            // Only ink strings are followed by "\r\n"; a page that has text but no
                            // recognized ink gets no separator.
                            inkStrings.Append("\r\n");
                        }
                    }

                    return inkStrings.ToString();
                }
                finally
                {
                    // The context is disposed even if recognition or encoding throws.
                    if (context != null)
                    {
                        context.Dispose();
                    }
                }
            }

            return null;
        }

        //--------------------------------------------------------------------------
        private Microsoft.Ink.Ink GetInk()
        {
            // With one page, that page's ink is copied as it is. With several pages, each page is
            // pasted below the bottom of the one before it in a combined Ink. The result is pasted
            // at (0,0) into a new Ink, which places the bounding box of the strokes at the origin.
            Microsoft.Ink.Ink ink = new Microsoft.Ink.Ink();

            IDataObject combinedData = null;

            if (fPageData.Count == 1)
            {
                combinedData = ((PageData)fPageData[0]).Ink.ClipboardCopy(InkClipboardFormats.InkSerializedFormat, InkClipboardModes.ExtractOnly);
            }
            else
            {
                Microsoft.Ink.Ink combinedInk = new Microsoft.Ink.Ink();

                int height = 0;

                foreach (PageData pageData in fPageData)
                {
                    IDataObject pageInk = pageData.Ink.ClipboardCopy(InkClipboardFormats.InkSerializedFormat, InkClipboardModes.ExtractOnly);

                    // A page that gives no ink data is skipped, and height is not advanced for it.
                    if (pageInk != null)
                    {
                        // Stacking example: page 1 ink ends with bottom 3000, so height becomes
                        // 3000, and page 2 ink with top-left (50,400) is pasted at (50,3400).
                        Point pt = pageData.Ink.GetBoundingBox().Location;

                        Strokes newStrokes = combinedInk.ClipboardPaste(new Point(pt.X, pt.Y + height), pageInk);

                        Rectangle rect =  newStrokes.GetBoundingBox();
                        height = rect.Bottom;
                    }
                }

                // CopyMask requests every clipboard format Ink supports for the combined strokes.
                combinedData = combinedInk.ClipboardCopy(InkClipboardFormats.CopyMask, InkClipboardModes.ExtractOnly);
            }

            if (combinedData != null)
            {
                ink.ClipboardPaste(new Point(0, 0), combinedData);
            }

            return ink;
        }

        //--------------------------------------------------------------------------
        private Bitmap GetBitmap()
        {
            // Works in two passes over the pages, stacking each page below the previous one's
            // bottom. The first pass measures the union of all pages to size the bitmap; the
            // second draws elements and strokes offset into that bitmap.
            int height = 0;
            Rectangle rect = Rectangle.Empty;

            foreach (PageData pageData in fPageData)
            {
                Rectangle pageRect = Rectangle.Empty;

                foreach (Element elem in pageData.Elements)
                {
                    if (elem is DrawElement)
                    {
                        // The size pass includes adornments, so decorations drawn outside an
                        // element's plain bounds still fit in the bitmap.
                        Rectangle elemRect = (elem as DrawElement).BoundingBoxWithAdornments;
                        elemRect.Offset(0, height);

                        pageRect = pageRect.IsEmpty ? elemRect : Rectangle.Union(pageRect, elemRect);
                    }
                }

                Strokes strokes = pageData.Ink.Strokes;

                if ((strokes != null) && (strokes.Count > 0))
                {
                    Rectangle strokeRect = strokes.GetBoundingBox();
                    strokeRect.Offset(0, height);

                    pageRect = pageRect.IsEmpty ? strokeRect : Rectangle.Union(pageRect, strokeRect);
                }

                rect = rect.IsEmpty ? pageRect : Rectangle.Union(rect, pageRect);
                // The next page is shifted down by this page's bottom, which already includes the
                // shift applied to it. For example, if page 1's union ends at 4000, page 2's
                // content moves down 4000.
                height = pageRect.Bottom;
            }

            // The margin added on every side, in the same units as the element and stroke
            // rectangles.
            int padding = 350;

            Size sz;
            using (Graphics graphics = Graphics.FromHwnd(IntPtr.Zero))
            {
                new RectangleMap(graphics);
                // Converts the padded extent to pixel dimensions with H2P on the screen's
                // Graphics. For example, a width of 10000 becomes 10000 + 700 = 10700 before
                // conversion.
                sz = new Size(
                    new PixelMapX(graphics, 1f).H2P(rect.Width + (padding * 2)),
                    new PixelMapY(graphics, 1f).H2P(rect.Height + (padding * 2)));
            }

            // Creates a memory DC compatible with the screen and selects a new bitmap into it.
            // SelectObject returns the DC's previous bitmap, which is held in hDIB until the swap
            // below.
            IntPtr hScreenDC = Win32.GetDC(IntPtr.Zero);
            IntPtr hDC = Win32.CreateCompatibleDC(hScreenDC);
            IntPtr hDIB = Win32.CreateCompatibleBitmap(hScreenDC, sz.Width, sz.Height);
            Win32.ReleaseDC(IntPtr.Zero, hScreenDC);
            hDIB = Win32.SelectObject(hDC, hDIB);

            using (Graphics graphicsDC = Graphics.FromHdc(hDC))
            {
                graphicsDC.FillRectangle(Brushes.White, 0, 0 , sz.Width, sz.Height);

                // After this scale, one drawing unit is 1/2540 inch on this device, so element and
                // stroke rectangles can be used without further conversion.
                graphicsDC.ScaleTransform(graphicsDC.DpiX / 2540.0f, graphicsDC.DpiY / 2540.0f);

                graphicsDC.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
                graphicsDC.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;

                height = 0;

                // The clip is read after scaling, so it is expressed in the scaled units that
                // DrawElementArgs receives.
                Rectangle clip = Rectangle.Round(graphicsDC.ClipBounds);

                graphicsDC.FillRectangle(Brushes.White, clip);

                foreach (PageData pageData in fPageData)
                {
                    Rectangle pageRect = Rectangle.Empty;

                    foreach (Element elem in pageData.Elements)
                    {
                        if (elem is DrawElement)
                        {
                            // Unlike the size pass, the page bottom here is accumulated from
                            // BoundingBox without adornments.
                            Rectangle elemRect = elem.BoundingBox;
                            Rectangle tmpRect = elemRect;

                            DrawElement element = elem as DrawElement;
                            tmpRect.Offset(0, height);

                            if (pageRect.IsEmpty)
                            {
                                pageRect = tmpRect;
                            }
                            else
                            {
                                pageRect = Rectangle.Union(pageRect, tmpRect);
                            }

                            // Shifts by padding minus the union origin so the union's top-left
                            // lands at (padding, padding). For example, with rect.X 1200 the shift
                            // is 350 - 1200 = -850, and an element at x 1200 is drawn at x 350.
                            tmpRect.Offset((padding - rect.X), (padding - rect.Y));

                            // The bounding box is swapped only for the duration of Draw and then
                            // restored, so the stored element keeps its real position.
                            element.BoundingBox = tmpRect;
                            element.Draw(new DrawElementArgs(graphicsDC, clip));
                            element.BoundingBox = elemRect;
                        }
                    }

                    Strokes strokes = pageData.Ink.Strokes;

                    if ((strokes != null) && (strokes.Count > 0))
                    {
                        Rectangle strokesRect = strokes.GetBoundingBox();
                        Rectangle tmpRect = strokesRect;

                        tmpRect.Offset(0, height);

                        if (pageRect.IsEmpty)
                        {
                            pageRect = tmpRect;
                        }
                        else
                        {
                            pageRect = Rectangle.Union(pageRect, tmpRect);
                        }

                        Microsoft.Ink.Renderer renderer = new Microsoft.Ink.Renderer();
                        // Moving the renderer's view applies the same padding and page offset to
                        // the strokes without changing the strokes themselves.
                        renderer.Move((padding - rect.X), (padding - rect.Y) + height);
                        renderer.Draw(graphicsDC, strokes);
                    }

                    height = pageRect.Bottom;
                }
            }

            // Selecting the old object back releases the drawn bitmap from the DC and returns its
            // handle. Image.FromHbitmap makes a GDI+ copy, which is why the GDI bitmap can be
            // deleted immediately after.
            hDIB = Win32.SelectObject(hDC, hDIB);

            Bitmap bitmap = System.Drawing.Image.FromHbitmap(hDIB);
            Win32.DeleteObject(hDIB);
            Win32.DeleteDC(hDC);

            return bitmap;
        }

        //--------------------------------------------------------------------------
        private void SerializeElements(TextWriter writer)
        {
            //save out all of the element info out
            XmlTextWriter xmlWriter = new XmlTextWriter(writer);
            // Writes an <elements> root, then each page's elements followed by a <strokes> block
            // for its remaining ink. Pages are stacked vertically, with each page's draw elements
            // shifted down by the previous bottom plus 500.
            xmlWriter.Formatting = Formatting.Indented;

            xmlWriter.WriteStartElement("elements");
            xmlWriter.WriteAttributeString("xmlns", "http://www.garviria.com/namespace/ink");
            xmlWriter.WriteAttributeString("version", "1.0");

            int height = 0;

            foreach (PageData pageData in fPageData)
            {
                Rectangle pageRect = Rectangle.Empty;

                Strokes strokes = pageData.Ink.Strokes;
                if ((strokes != null) && (pageData.GroupStrokes != null))
                {
                    // Takes the group-owned strokes out of this collection so the <strokes> block
                    // below holds only strokes that no group element owns.
                    strokes.Remove(pageData.GroupStrokes);
                }

                foreach (Element elem in pageData.Elements)
                {
                    Rectangle elemRect = elem.BoundingBox;

                    if (elem is DrawElement)
                    {
                        Rectangle tmpRect = elemRect;
                        tmpRect.Offset(0, height);

                        // Draw elements are saved at their shifted position, and their real
                        // bounding box is put back after Save. Other elements are saved unshifted
                        // but still count toward the page's extent.
                        elem.BoundingBox = tmpRect;

                        pageRect = pageRect.IsEmpty ? tmpRect : Rectangle.Union(pageRect, tmpRect);
                    }
                    else
                    {
                        pageRect = pageRect.IsEmpty ? elemRect : Rectangle.Union(pageRect, elemRect);
                    }

                    elem.Save(xmlWriter);

                    if (elem is DrawElement)
                    {
                        elem.BoundingBox = elemRect;
                    }
                }

                // Loose strokes are written with their bounding box shifted by the same page
                // offset, and InkElement.SaveInk writes the ink itself inside the <strokes>
                // element.
                if ((strokes != null) && (strokes.Count > 0))
                {
                    Rectangle strokesRect = strokes.GetBoundingBox();
                    strokesRect.Offset(0, height);

                    xmlWriter.WriteStartElement("strokes");
                    xmlWriter.WriteAttributeString("x", strokesRect.X.ToString(NumberFormatInfo.InvariantInfo));
                    xmlWriter.WriteAttributeString("y", strokesRect.Y.ToString(NumberFormatInfo.InvariantInfo));
                    xmlWriter.WriteAttributeString("width", strokesRect.Width.ToString(NumberFormatInfo.InvariantInfo));
                    xmlWriter.WriteAttributeString("height", strokesRect.Height.ToString(NumberFormatInfo.InvariantInfo));

                    InkElement.SaveInk(xmlWriter, strokes, strokesRect);

                    xmlWriter.WriteEndElement();

                    if (pageRect.IsEmpty)
                    {
                        pageRect = strokesRect;
                    }
                    else
                    {
                        pageRect = Rectangle.Union(pageRect, strokesRect);
                    }
                }

                // Offset for the next page. For example, if this page's union ends at 6000, the
                // next page's draw elements and strokes move down 6500.
                height = pageRect.Bottom + 500;
            }
            xmlWriter.WriteEndElement();

            xmlWriter.Flush();
        }

        //--------------------------------------------------------------------------
        private ArrayList fTempFilenames = new ArrayList();

        //--------------------------------------------------------------------------
        private void ExportToHtml(Stream stream)
        {
            StringBuilder builder = new StringBuilder();
            StringWriter writer = new StringWriter(builder, CultureInfo.InvariantCulture);

            int filecount = 0;

            int padding = 350;

            // Files exist from an earlier export once any name has been recorded.
            bool preExisting = (fTempFilenames.Count > 0);

            ArrayList pages = new ArrayList();
            pages.AddRange(fPageData);
            pages.Sort();

            foreach (PageData pageData in pages)
            {
                foreach (Element elem in pageData.Elements)
                {
                    if (elem is DrawElement)
                    {
                        DrawElement element = elem as DrawElement;

                        if (elem is TextElement)
                        {
                            writer.Write(TextData.GetHtmlFromTextElement(elem as TextElement));
                        }
                        else
                        {
                            if (!preExisting)
                            {
                                // GetTempFileName creates a unique .tmp file. It is deleted at
                                // once and its base name reused with .jpg in the temp folder, so
                                // "tmp1A.tmp" becomes "tmp1A.jpg".
                                string filename = System.IO.Path.GetTempFileName();
                                File.Delete(filename);
                                filename = System.IO.Path.GetTempPath() + System.IO.Path.GetFileNameWithoutExtension(filename) + ".jpg";
                                FileStream fstrm = File.Create(filename);

                                Size sz;
                                using (Graphics graphics = Graphics.FromHwnd(IntPtr.Zero))
                                {
                                    new RectangleMap(graphics);
                                    // The image is sized to the element plus the padding on each
                                    // side, in pixels via H2P.
                                    sz = new Size(
                                        new PixelMapX(graphics, 1f).H2P(elem.BoundingBox.Width + (padding * 2)),
                                        new PixelMapY(graphics, 1f).H2P(elem.BoundingBox.Height + (padding * 2)));
                                }

                                IntPtr hScreenDC = Win32.GetDC(IntPtr.Zero);
                                IntPtr hDC = Win32.CreateCompatibleDC(hScreenDC);
                                IntPtr hDIB = Win32.CreateCompatibleBitmap(hScreenDC, sz.Width, sz.Height);
                                Win32.ReleaseDC(IntPtr.Zero, hScreenDC);
                                hDIB = Win32.SelectObject(hDC, hDIB);

                                using (Graphics graphicsDC = Graphics.FromHdc(hDC))
                                {
                                    graphicsDC.FillRectangle(Brushes.White, 0, 0 , sz.Width, sz.Height);

                                    graphicsDC.ScaleTransform(graphicsDC.DpiX / 2540.0f, graphicsDC.DpiY / 2540.0f);

                                    graphicsDC.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
                                    graphicsDC.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;

                                    Rectangle clip = Rectangle.Round(graphicsDC.ClipBounds);

                                    graphicsDC.FillRectangle(Brushes.White, clip);

                                    Rectangle elemRect = element.BoundingBox;
                                    Rectangle tmpRect = elemRect;

                                    // Moves the element so its top-left lands at (padding,
                                    // padding) inside its own image.
                                    tmpRect.Offset((padding - tmpRect.X), (padding - tmpRect.Y));

                                    element.BoundingBox = tmpRect;
                                    element.Draw(new DrawElementArgs(graphicsDC, clip));
                                    element.BoundingBox = elemRect;
                                }

                                hDIB = Win32.SelectObject(hDC, hDIB);

                                Bitmap bitmap = System.Drawing.Image.FromHbitmap(hDIB);
                                Win32.DeleteObject(hDIB);
                                Win32.DeleteDC(hDC);

                                bitmap.Save(fstrm, System.Drawing.Imaging.ImageFormat.Jpeg);

                                fstrm.Flush();
                                fstrm.Close();

                                // Recording the name lets the finalizer delete the file and lets
                                // later exports reuse it, and RegisterFinalize arms the finalizer.
                                fTempFilenames.Add(filename);

                                RegisterFinalize();
                            }

                            string fn = "file:///" + fTempFilenames[filecount++];
                            fn = fn.Replace('\\', '/');
                            writer.Write("<img src=\"" + fn + "\"/>");
                        }

                        // A line break follows every draw element, whether it was written as text
                        // or as an image.
                        writer.Write("<br/>");
                    }
                }

                // All of a page's strokes go into one image that follows that page's elements.
                if ((pageData.Ink != null) && (pageData.Ink.Strokes.Count > 0))
                {
                    if (!preExisting)
                    {
                        string filename = System.IO.Path.GetTempFileName();
                        File.Delete(filename);
                        filename = System.IO.Path.GetTempPath() + System.IO.Path.GetFileNameWithoutExtension(filename) + ".jpg";
                        FileStream fstrm = File.Create(filename);

                        Rectangle rect = pageData.Ink.Strokes.GetBoundingBox();

                        Size sz;
                        using (Graphics graphics = Graphics.FromHwnd(IntPtr.Zero))
                        {
                            new RectangleMap(graphics);
                            sz = new Size(
                                new PixelMapX(graphics, 1f).H2P(rect.Width + (padding * 2)),
                                new PixelMapY(graphics, 1f).H2P(rect.Height + (padding * 2)));
                        }

                        IntPtr hScreenDC = Win32.GetDC(IntPtr.Zero);
                        IntPtr hDC = Win32.CreateCompatibleDC(hScreenDC);
                        IntPtr hDIB = Win32.CreateCompatibleBitmap(hScreenDC, sz.Width, sz.Height);
                        Win32.ReleaseDC(IntPtr.Zero, hScreenDC);
                        hDIB = Win32.SelectObject(hDC, hDIB);

                        using (Graphics graphicsDC = Graphics.FromHdc(hDC))
                        {
                            graphicsDC.FillRectangle(Brushes.White, 0, 0 , sz.Width, sz.Height);
                            graphicsDC.ScaleTransform(graphicsDC.DpiX / 2540.0f, graphicsDC.DpiY / 2540.0f);

                            graphicsDC.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
                            graphicsDC.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;

                            Microsoft.Ink.Renderer renderer = new Microsoft.Ink.Renderer();
                            // Moves the view so the strokes' bounding-box top-left lands at
                            // (padding, padding) in the image.
                            renderer.Move((padding - rect.X), (padding - rect.Y));
                            renderer.Draw(graphicsDC, pageData.Ink.Strokes);
                        }

                        hDIB = Win32.SelectObject(hDC, hDIB);

                        Bitmap bitmap = System.Drawing.Image.FromHbitmap(hDIB);
                        Win32.DeleteObject(hDIB);
                        Win32.DeleteDC(hDC);

                        bitmap.Save(fstrm, System.Drawing.Imaging.ImageFormat.Jpeg);

                        fstrm.Flush();
                        fstrm.Close();

                        fTempFilenames.Add(filename);

                        RegisterFinalize();
                    }

                    string fn = "file:///" + fTempFilenames[filecount++];
                    fn = fn.Replace('\\', '/');
                    writer.Write("<img src=\"" + fn + "\"/>");
                    writer.Write("<br/>");
                }
            }

            // The fragment built in builder is passed to TextData.ApplyHtmlFragmentHeader, which
            // writes into the stream that GetDelayedData then reads back.
            TextData.ApplyHtmlFragmentHeader(stream, builder.ToString());
        }

        //--------------------------------------------------------------------------
        private void SerializeMetaData(TextWriter writer)
        {
            //save out the metadata
            XmlTextWriter xmlWriter = new XmlTextWriter(writer);
            // Writes an elementmetadata root with three empty child elements whose names and
            // attributes match what MetaData.FromString reads.
            xmlWriter.Formatting = Formatting.Indented;

            xmlWriter.WriteStartElement("elementmetadata");
            xmlWriter.WriteAttributeString("xmlns", "http://www.garviria.com/namespace/ink");
            xmlWriter.WriteAttributeString("version", "1.0");

            xmlWriter.WriteStartElement("boundingbox");
            xmlWriter.WriteAttributeString("x", fMetaData.BoundingBox.X.ToString(NumberFormatInfo.InvariantInfo));
            xmlWriter.WriteAttributeString("y", fMetaData.BoundingBox.Y.ToString(NumberFormatInfo.InvariantInfo));
            xmlWriter.WriteAttributeString("width", fMetaData.BoundingBox.Width.ToString(NumberFormatInfo.InvariantInfo));
            xmlWriter.WriteAttributeString("height", fMetaData.BoundingBox.Height.ToString(NumberFormatInfo.InvariantInfo));
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("originalpoint");
            xmlWriter.WriteAttributeString("x", fMetaData.OriginalPoint.X.ToString(NumberFormatInfo.InvariantInfo));
            xmlWriter.WriteAttributeString("y", fMetaData.OriginalPoint.Y.ToString(NumberFormatInfo.InvariantInfo));
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("lineoffset");
            xmlWriter.WriteAttributeString("width", fMetaData.LineOffset.Width.ToString(NumberFormatInfo.InvariantInfo));
            xmlWriter.WriteAttributeString("height", fMetaData.LineOffset.Height.ToString(NumberFormatInfo.InvariantInfo));
            xmlWriter.WriteEndElement();

            xmlWriter.WriteEndElement();

            xmlWriter.Flush();
        }

        //--------------------------------------------------------------------------
        private void RegisterFinalize()
        {
            // ReRegisterForFinalize undoes the constructor's SuppressFinalize. The flag limits it
            // to one call, because each call adds another registration and the finalizer could
            // then run more than once.
            if (!fRegisteredForFinalize)
            {
                GC.ReRegisterForFinalize(this);
                fRegisteredForFinalize = true;
            }
        }

        //--------------------------------------------------------------------------
        private bool fRegisteredForFinalize = false;
    }
}
