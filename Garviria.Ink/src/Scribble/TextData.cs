/*
 * Renders a set of text ranges, or ready-made RTF and plain strings, into clipboard formats on
 * request. The constructors fix which formats are offered, and GetDelayedData later builds the
 * matching payload only when a format is asked for. For RTF and HTML it first merges every range
 * into one scratch TextElement, then walks it in segments that never cross a paragraph or
 * character boundary. For RTF it replays each segment into a RichTextBox, and for HTML it emits
 * nested tags, so both exports share one cursor-walking pattern. The HTML text is finally wrapped
 * in a fragment header of byte offsets.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Globalization;
using System.IO;
using System.Drawing;
using System.Xml;
using System.Web;

namespace Garviria.Ink.Scribble
{
  // This class renders text onto the clipboard in several formats.
  // We make it internal so it cannot be created by calling user code.
  //
  // This class is used internally to provide delayed rendering of text ink
  // clippings to the clipboard.  Note that since it is only visible to this
  // assembly, that those users are unable to use the display functionality.
  // They can still use the ink store functionality to store ink in general.
  internal class TextData : Data
  {
    // The primary clipboard format for our data.
    // We provide a public accessor that converts the static
    // format info into a DataFormats.Format object that contains the ID for
    // this format.
    public static DataFormats.Format ClipboardFormat
    {
      get
      {
        // DataFormats.GetFormat registers the name with the system on first use and returns the
        // same format ID on later calls, so every read gives a consistent ID.
        return DataFormats.GetFormat(@"Garviria.Ink.Scribble.Text");
      }
    }

    // Fields

    // The text ranges to render.
    private TextRange[] fTextRanges;
    /// <summary>
    /// Empty means no prebuilt text, which makes GetDelayedData fall back to rendering from
    /// fTextRanges.
    /// </summary>
    private string fRtfData = string.Empty;
    private string fPlainData = string.Empty;

    // Constructors

    public TextData( TextRange[] ranges )
    {
      fTextRanges = ranges;

      // Every format added in this constructor has a matching branch in GetDelayedData, including
      // the private serialized format and HTML.
      AddFormat( ClipboardFormat.Name );

      // Now add the flavors that we're going to provide rendering support for.
      AddFormat( DataFormats.UnicodeText );
      AddFormat( DataFormats.StringFormat );
      AddFormat( DataFormats.Rtf );
      AddFormat( DataFormats.Html );
    }

    /// <summary>
    /// Only RTF and the two plain-text formats are added here; when a stored string is non-empty it
    /// is handed back as is.
    /// </summary>
    public TextData( string rtfData, string plainData )
    {
      fRtfData = rtfData;
      fPlainData = plainData;

      AddFormat( DataFormats.UnicodeText );
      AddFormat( DataFormats.StringFormat );
      AddFormat( DataFormats.Rtf );
    }


    #region Public Methods


    // Get the delayed data
    public override object GetDelayedData( string format, bool autoConvert )
    {
      // Formats are compared by name, so the format argument must exactly match the names used
      // when the formats were added.
      if( format == ClipboardFormat.Name )
      {
        TextWriter writer = new StringWriter( CultureInfo.InvariantCulture );
        SerializeRanges( writer );
        return writer.ToString();
      }
      else if( format == DataFormats.Html )
      {
        // ExportToHtml writes a header plus UTF-8 bytes into the stream, and the position is
        // rewound so the reader starts at the header.
        Stream stream = new MemoryStream();
        ExportToHtml( stream );
        stream.Position = 0;
        return new System.IO.StreamReader( stream, new ASCIIEncoding() ).ReadToEnd();
      }
      else if( format == DataFormats.Rtf )
      {
        // A non-empty stored RTF string takes priority over rendering the ranges.
        if( fRtfData.Length > 0 )
        {
          return fRtfData;
        }
        else
        {
          Stream stream = new MemoryStream();
          ExportToRtf( stream );
          stream.Position = 0;
          return new System.IO.StreamReader( stream, new ASCIIEncoding() ).ReadToEnd();
        }
      }
      else if( format == DataFormats.UnicodeText || format == DataFormats.StringFormat )
      {
        if( fPlainData.Length > 0 )
        {
          return fPlainData;
        }
        else
        {
          // Ranges are joined with CRLF; the length check keeps a separator from being added
          // before the first range, or before the first one that yields any text.
          StringBuilder builder = new StringBuilder();

          foreach( TextRange range in fTextRanges )
          {
            if( builder.Length > 0 )
            {
              builder.Append( "\r\n" );
            }
            builder.Append( TextElement.GetPlainTextFromTextRange( range ) );
          }

          return builder.ToString();
        }
      }
      else
      {
        // We don't know how to provide data in that format.  Return nothing.
        return null;
      }
    }
    #endregion

    #region Private Methods

    /// <summary>
    /// Writes one indented root element holding each range in order, with the saving of each range
    /// handed to TextElement.SaveTextRange.
    /// </summary>
    private void SerializeRanges( TextWriter writer )
    {
      XmlTextWriter xmlWriter = new XmlTextWriter( writer );
      xmlWriter.Formatting = Formatting.Indented;

      xmlWriter.WriteStartElement( "textranges" );
      xmlWriter.WriteAttributeString( "xmlns", @"http://vendor.example/namespace/ink" );
      xmlWriter.WriteAttributeString( "version", "1.0" );

      foreach( TextRange range in fTextRanges )
      {
        TextElement.SaveTextRange( xmlWriter, range );
      }

      xmlWriter.WriteEndElement();
      xmlWriter.Flush();
    }


    /// <summary>
    /// Merges the ranges into a scratch TextElement and then copies it, segment by segment, into a
    /// RichTextBox, whose Rtf property becomes the output.
    /// </summary>
    private void ExportToRtf( Stream stream )
    {
      Page page = new Page( new Document() );
      TextAttributes attributes = new TextAttributes( Control.DefaultFont );
      TextElement textElement = new TextElement( page, 0, 0, 0, attributes );
      int cursor = 0;

      // Each range after the first is placed after a carriage return that uses the attributes at
      // the insertion point, so each range starts its own paragraph.
      foreach( TextRange range in fTextRanges )
      {
        // If the base textElement has data in it, make sure we insert it on a line by itself.

        // Set up a format for the carriage returns.
        attributes = textElement.GetCursorAttributes( cursor );

        if( textElement.Length > 0 )
        {
          textElement.Insert( cursor++, "\r", attributes );
        }

        textElement.Insert( cursor, range );
        cursor = textElement.Length;
      }

      // While we could render the range ourselves using RTF markup, there is
      // an easier way.  We can create a RichTextBox, populate it with the textElement
      // we collected, then have the RichTextBox render itself.

      RichTextBox rtfBox = new RichTextBox();
      StreamWriter writer;

      // This code copies the ink data into a RichTextBox control.
      rtfBox.Clear();

      cursor = 0;

      // Each pass clips one segment to whichever ends first, its paragraph or its character span,
      // so every segment has a single paragraph and one set of attributes.
      do
      {
        TextIndex index = textElement.GetCursorParagraph( cursor );
        int paragraph = index.Index;
        int paragraphStartCursor = textElement.GetStartOfParagraphCursor( paragraph );
        int paragraphEndCursor = textElement.GetEndOfParagraphCursor( paragraph );

        TextIndex cindex = textElement.GetCursorCharacter( cursor );

        int character = cindex.Index;
        int characterStartCursor = textElement.GetStartOfCharacterCursor( character );
        int characterEndCursor = textElement.GetEndOfCharacterCursor( character );

        // Start the clipping on the beginning of the largest of these containers.
        cursor = Math.Max( Math.Max( paragraphStartCursor, characterStartCursor ), cursor );

        // End the clipping on the end of the smallest of these containers.
        int length = Math.Min( paragraphEndCursor, characterEndCursor + 1 ) - cursor;

        // A zero-length segment happens at a boundary, such as an empty paragraph; moving the
        // cursor on by one keeps the loop from stalling.
        if( length == 0 )
        {
          cursor++;
          continue;
        }

        // Attributes are read at cursor + 1, the first character inside the segment, rather than
        // at its leading boundary.
        TextAttributes cAttributes = textElement.GetCursorAttributes( cursor + 1 );

        rtfBox.SelectionColor = cAttributes.Color;
        rtfBox.SelectionFont = cAttributes.Font;

        // The Selection properties set here take effect for the text appended next, so every
        // segment carries its own formatting.
        switch( cAttributes.Alignment )
        {
          case Alignment.Center:
            rtfBox.SelectionAlignment = HorizontalAlignment.Center;
            break;
          case Alignment.Right:
            rtfBox.SelectionAlignment = HorizontalAlignment.Right;
            break;
          case Alignment.Left:
          default:
            rtfBox.SelectionAlignment = HorizontalAlignment.Left;
            break;
        }

        switch( cAttributes.Baseline )
        {
          case Baseline.Superscript:
            // SelectionCharOffset is measured in pixels: plus five raises superscript text and
            // minus five lowers subscript text.
            rtfBox.SelectionCharOffset = 5;
            break;
          case Baseline.Subscript:
            rtfBox.SelectionCharOffset = -5;
            break;
          case Baseline.Normal:
          default:
            rtfBox.SelectionCharOffset = 0;
            break;
        }

        // A bullet or number is written only once per list paragraph, at its first segment,
        // indented with one tab per paragraph level.
        if( cAttributes.ListFormat != ListFormat.None && cursor == paragraphStartCursor )
        {
          int level = textElement.GetParagraphLevel( paragraph );

          for( int t = 0; t < level; t++ )
          {
            rtfBox.AppendText( "\t" );
          }

          // Fake the index number.  This won't work if we've got indirect indent levels.
          int offset = 1;

          // The number counts earlier paragraphs at the same level whose first character is
          // Numbered; for example, two earlier ones give offset 3 and the prefix "3.".
          for( int i = 0; i < paragraph; i++ )
          {
            if( textElement.GetParagraphLevel( i ) == level )
            {
              int s = textElement.GetStartOfParagraphCursor( i );
              TextAttributes iAttributes = textElement.GetCursorAttributes( s );

              if( iAttributes.ListFormat == ListFormat.Numbered )
              {
                offset++;
              }
            }
          }

          String prefix = ( cAttributes.ListFormat == ListFormat.Numbered ) ?
            String.Format( CultureInfo.CurrentCulture, "{0}.", offset ) : "\u2022";
          rtfBox.AppendText( prefix + " " );
        }

        rtfBox.AppendText( textElement.GetPlainText( cursor, length ) );

        cursor += length;
        // A newline is added only when a paragraph ends before the end of the text, so no trailing
        // line break is written.
        if( cursor == paragraphEndCursor && cursor < textElement.Length )
          rtfBox.AppendText( "\n" );
      } while( cursor < textElement.Length );

      // Copy the result off to the stream.
      writer = new StreamWriter( stream );
      // StreamWriter writes the RTF into the caller's stream, and Flush pushes it through before
      // the caller rewinds the stream.
      writer.Write( rtfBox.Rtf );
      writer.Flush();
    }

    /// <summary>
    /// Builds the same merged TextElement as ExportToRtf, converts it to markup, and writes that
    /// markup with a clipboard fragment header.
    /// </summary>
    private void ExportToHtml( Stream stream )
    {
      Page page = new Page( new Document() );
      TextAttributes attributes = new TextAttributes( Control.DefaultFont );
      TextElement textElement = new TextElement( page, 0, 0, 0, attributes );

      int cursor = 0;
      foreach( TextRange range in fTextRanges )
      {
        // If the base textElement has data in it, make sure we insert it on a line by itself.

        // Set up a format for the carriage returns.
        attributes = textElement.GetCursorAttributes( cursor );

        if( textElement.Length > 0 )
        {
          textElement.Insert( cursor++, "\r", attributes );
        }

        textElement.Insert( cursor, range );
        cursor = textElement.Length;
      }

      string html = GetHtmlFromTextElement( textElement );
      ApplyHtmlFragmentHeader( stream, html );
    }

    /// <summary>
    /// Walks the element with the same segment clipping as ExportToRtf and emits HTML. It opens and
    /// closes list, table, font and style tags whenever the attributes or paragraph column change
    /// from the previous segment.
    /// </summary>
    internal static string GetHtmlFromTextElement( TextElement textElement )
    {
      StringBuilder builder = new StringBuilder();
      TextWriter writer = new StringWriter( builder, CultureInfo.InvariantCulture );

      // haveLastAttributes stays false until the first segment is written, so nothing is closed
      // before it and the initial lastAttributes value is never compared.
      TextAttributes lastAttributes = textElement.GetCursorAttributes( 0 );
      bool haveLastAttributes = false;

      int cursor = 0;
      int lastColumn = 0;
      // lastColumn and inTable carry the table layout from one paragraph to the next; a paragraph
      // in column 0 is outside any table unless a later column follows it.
      bool inTable = false;

      do
      {
        // Deal with the paragraphs we see.
        TextIndex index = textElement.GetCursorParagraph( cursor );
        int paragraph = index.Index;
        int paragraphStartCursor = textElement.GetStartOfParagraphCursor( paragraph );
        int paragraphEndCursor = textElement.GetEndOfParagraphCursor( paragraph );
        int column = textElement.GetParagraphColumn( paragraph );
        // Looking ahead to the next paragraph's column is what decides whether a column 0
        // paragraph starts a table or ends one.
        int nextColumn = ( paragraph < textElement.Paragraphs ) ? textElement.GetParagraphColumn( paragraph + 1 ) : 0;

        TextIndex cindex = textElement.GetCursorCharacter( cursor );
        int character = cindex.Index;
        int characterStartCursor = textElement.GetStartOfCharacterCursor( character );
        int characterEndCursor = textElement.GetEndOfCharacterCursor( character );

        // Start the clipping on the beginning of the largest of these containers.
        cursor = Math.Max( Math.Max( paragraphStartCursor, characterStartCursor ), cursor );

        // End the clipping on the end of the smallest of these containers.
        int length = Math.Min( paragraphEndCursor, characterEndCursor + 1 ) - cursor;

        if( length == 0 )
        {
          cursor++;
          continue;
        }

        TextAttributes cAttributes = textElement.GetCursorAttributes( cursor + 1 );

        if( cursor == paragraphStartCursor )
        {
          // A table ends when a column 0 paragraph follows a non-zero column and is not followed
          // by another column; the rest of the open row is filled with empty cells.
          if( inTable && column == 0 && nextColumn == 0 && lastColumn > 0 )
          {
            writer.Write( "</td>" );
            for( int i = lastColumn; i < textElement.Columns - 1; i++ )
            {
              writer.Write( "<td/>" );
            }

            writer.Write( "</tr></table>" );

            inTable = false;
          }

          // List tags change only when the list format differs from the previous segment, so
          // consecutive list paragraphs share one ul or ol.
          if( !haveLastAttributes || lastAttributes.ListFormat != cAttributes.ListFormat )
          {
            if( haveLastAttributes )
            {
              if( lastAttributes.ListFormat == ListFormat.Bullet )
              {
                writer.Write( "</ul>" );
              }
              else if( lastAttributes.ListFormat == ListFormat.Numbered )
              {
                writer.Write( "</ol>" );
              }
            }

            switch( cAttributes.ListFormat )
            {
              case ListFormat.Bullet:
                writer.Write( "<ul>" );
                break;
              case ListFormat.Numbered:
                writer.Write( "<ol>" );
                break;
            }
          }

          // Avoid doing this if we had a list transition, or we're styling a list element, since
          // both of these already produce carriage returns/new lines.
          if( haveLastAttributes && cAttributes.Alignment == Alignment.Left &&
              lastAttributes.ListFormat == ListFormat.None && cAttributes.ListFormat == ListFormat.None &&
              !inTable && lastColumn == 0 )
          {
            // A line break is written between plain left-aligned paragraphs only; lists, tables
            // and center or right divs already start a new line.
            writer.Write( "<br/>" );
          }

          // A table opens at a column 0 paragraph whose next paragraph has a higher column, when
          // no table row is in progress.
          if( column == 0 && nextColumn > column && lastColumn == 0 )
          {
            writer.Write( "<table><tr><td>" );
            inTable = true;
          }
          else if( inTable )
          {
            writer.Write( "</td>" );

            // Moving to a higher column stays in the same row, with an empty cell for each column
            // skipped; for example, going from column 0 to 2 writes one empty cell.
            if( column > lastColumn )
            {
              for( int i = lastColumn + 1; i < column; i++ )
              {
                writer.Write( "<td/>" );
              }
              writer.Write( "<td>" );
            }
            else
            {
              // Going to the same or a lower column pads out the current row, starts a new row,
              // and pads it up to the paragraph's column.
              for( int i = lastColumn; i < textElement.Columns - 1; i++ )
              {
                writer.Write( "<td/>" );
              }
              writer.Write( "</tr><tr>" );
              for( int i = 0; i < column; i++ )
              {
                writer.Write( "<td/>" );
              }
              writer.Write( "<td>" );
            }
          }

          // Recorded on every paragraph start, so later paragraphs compare against the column of
          // the most recent one.
          lastColumn = column;

          if( cAttributes.ListFormat != ListFormat.None )
          {
            writer.Write( "<li>" );
          }
        }

        // Style tags are reopened only when a visible attribute changes; the old tags close in the
        // reverse of their opening order so that they nest correctly.
        if( !haveLastAttributes || cAttributes.Color != lastAttributes.Color ||
            cAttributes.Font.Name != lastAttributes.Font.Name ||
            cAttributes.Font.SizeInPoints != lastAttributes.Font.SizeInPoints ||
            cAttributes.Font.Style != lastAttributes.Font.Style ||
            cAttributes.Alignment != lastAttributes.Alignment ||
            cAttributes.Baseline != lastAttributes.Baseline )
        {
          if( haveLastAttributes )
          {
            if( lastAttributes.Baseline == Baseline.Superscript )
            {
              writer.Write( "</sup>" );
            }
            else if( lastAttributes.Baseline == Baseline.Subscript )
            {
              writer.Write( "</sub>" );
            }

            if( lastAttributes.Alignment == Alignment.Center ||
                lastAttributes.Alignment == Alignment.Right )
            {
              writer.Write( "</div>" );
            }

            if( ( lastAttributes.Font.Style & FontStyle.Underline ) == FontStyle.Underline )
            {
              writer.Write( "</u>" );
            }
            if( ( lastAttributes.Font.Style & FontStyle.Italic ) == FontStyle.Italic )
            {
              writer.Write( "</i>" );
            }
            if( ( lastAttributes.Font.Style & FontStyle.Bold ) == FontStyle.Bold )
            {
              writer.Write( "</b>" );
            }

            writer.Write( "</font>" );
          }

          // Point sizes are grouped into the HTML font sizes 1 to 7; for example, 11 pt falls
          // under 12 and gives size 2, and 36 pt or more gives 7.
          float fontSize = cAttributes.Font.SizeInPoints;
          int faceSize = 7;

          if( fontSize < 10 )
          {
            faceSize = 1;
          }
          else if( fontSize < 12 )
          {
            faceSize = 2;
          }
          else if( fontSize < 13.5 )
          {
            faceSize = 3;
          }
          else if( fontSize < 18 )
          {
            faceSize = 4;
          }
          else if( fontSize < 24 )
          {
            faceSize = 5;
          }
          else if( fontSize < 36 )
          {
            faceSize = 6;
          }

          // ColorTranslator.ToHtml gives a named or #RRGGBB color. The font name is inserted into
          // the attribute as it is.
          writer.Write( string.Format( CultureInfo.InvariantCulture, "<font color=\"{0}\" face=\"{1}\" size=\"{2}\">",
              ColorTranslator.ToHtml( cAttributes.Color ),
              cAttributes.Font.Name,
              faceSize ) );

          if( ( cAttributes.Font.Style & FontStyle.Bold ) == FontStyle.Bold )
          {
            writer.Write( "<b>" );
          }
          if( ( cAttributes.Font.Style & FontStyle.Italic ) == FontStyle.Italic )
          {
            writer.Write( "<i>" );
          }
          if( ( cAttributes.Font.Style & FontStyle.Underline ) == FontStyle.Underline )
          {
            writer.Write( "<u>" );
          }
          switch( cAttributes.Alignment )
          {
            case Alignment.Center:
              writer.Write( "<div align=\"center\">" );
              break;
            case Alignment.Right:
              writer.Write( "<div align=\"right\">" );
              break;
            case Alignment.Left:
              // Gecko doesn't understand divs that specify left alignment, but
              // most other renderers know it be default.
              break;
          }
          if( cAttributes.Baseline == Baseline.Superscript )
          {
            writer.Write( "<sup>" );
          }
          else if( cAttributes.Baseline == Baseline.Subscript )
          {
            writer.Write( "<sub>" );
          }
        }

        // HtmlEncode escapes characters such as < and & as it writes the segment text straight
        // into the writer.
        HttpUtility.HtmlEncode( textElement.GetPlainText( cursor, length ), writer );
        cursor += length;
        // A list item closes at the end of its paragraph, except for the last paragraph of the
        // text.
        if( cursor == paragraphEndCursor && cursor < textElement.Length && cAttributes.ListFormat != ListFormat.None )
        {
          writer.Write( "</li>" );
        }

        haveLastAttributes = true;
        lastAttributes = cAttributes;

      } while( cursor < textElement.Length );

      // After the loop, the tags still open from the final segment are closed: its list first,
      // then the style tags, in reverse of their opening order.
      if( haveLastAttributes )
      {
        switch( lastAttributes.ListFormat )
        {
          case ListFormat.Bullet:
            writer.Write( "</ul>" );
            break;
          case ListFormat.Numbered:
            writer.Write( "</ol>" );
            break;
        }

        if( lastAttributes.Baseline == Baseline.Superscript )
        {
          writer.Write( "</sup>" );
        }
        else if( lastAttributes.Baseline == Baseline.Subscript )
        {
          writer.Write( "</sub>" );
        }

        if( lastAttributes.Alignment == Alignment.Center ||
            lastAttributes.Alignment == Alignment.Right )
        {
          writer.Write( "</div>" );
        }

        if( ( lastAttributes.Font.Style & FontStyle.Underline ) == FontStyle.Underline )
        {
          writer.Write( "</u>" );
        }
        if( ( lastAttributes.Font.Style & FontStyle.Italic ) == FontStyle.Italic )
        {
          writer.Write( "</i>" );
        }
        if( ( lastAttributes.Font.Style & FontStyle.Bold ) == FontStyle.Bold )
        {
          writer.Write( "</b>" );
        }

        writer.Write( "</font>" );
      }

      // A table still open at the end is padded and closed, just as a table is ended in the middle
      // of the text.
      if( inTable )
      {
        writer.Write( "</td>" );
        for( int i = lastColumn; i < textElement.Columns - 1; i++ )
        {
          writer.Write( "<td/>" );
        }

        writer.Write( "</tr></table>" );
      }

      writer.Flush();

      return builder.ToString();
    }

    /// <summary>
    /// Writes the clipboard HTML header, whose fields give byte offsets of the fragment, followed
    /// by the UTF-8 markup. StartHTML and EndHTML are given as -1.
    /// </summary>
    internal static void ApplyHtmlFragmentHeader( Stream stream, string html )
    {
      // The markup is encoded before the header is written because EndFragment needs its byte
      // length, which can exceed its character count.
      byte[] htmlBytes = new UTF8Encoding().GetBytes( html + "\r\n" );
      StreamWriter writer = new StreamWriter( stream );

      string Version = "Version:1.0\r\n";
      string StartHTML = "StartHTML:-1\r\n";
      string EndHTML = "EndHTML:-1\r\n";
      string StartFragment = "StartFragment:";
      string EndFragment = "EndFragment:";

      // Each offset field holds an eight-digit number plus CRLF, so 10 characters are allowed for
      // each of the two field values.
      int index = 10;

      // The header is 13 + 14 + 12 + 14 + 12 + 10 + 10 = 85 characters, and these are all ASCII,
      // so the fragment starts at byte 85.
      int startFragment = Version.Length + StartHTML.Length + EndHTML.Length +
        StartFragment.Length + EndFragment.Length + index + index;
      int start = startFragment;
      int endFragment = start + htmlBytes.Length;

      writer.Write( Version );
      writer.Write( StartHTML );
      writer.Write( EndHTML );
      writer.Write( StartFragment );
      // Zero-padding to eight digits keeps each field at a fixed width, so the precomputed header
      // length matches what is written.
      writer.Write( start.ToString( CultureInfo.InvariantCulture ).PadLeft( 8, '0' ) );
      writer.Write( "\r\n" );
      writer.Write( EndFragment );
      writer.Write( endFragment.ToString( CultureInfo.InvariantCulture ).PadLeft( 8, '0' ) );
      writer.Write( "\r\n" );
      writer.Flush();

      // The writer is flushed before the raw bytes are written, so the header comes before the
      // markup in the stream.
      stream.Write( htmlBytes, 0, htmlBytes.Length );
    }

    #endregion
  }
}
