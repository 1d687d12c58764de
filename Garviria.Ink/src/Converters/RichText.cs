/*
 * Converts between RTF and the ink documents. Import hands the stream to an RtfReader that raises
 * the nested Parser's callbacks. The parser keeps a stack of Format states that follows RTF groups
 * and fills font and color tables. It appends styled runs into one TextElement per page, starting
 * a new page on \page or when a paragraph break finds the text at least a page tall. Export waits
 * for background analysis, then appends text, list prefixes and recognized ink words to a hidden
 * RichTextBox, setting its selection formatting before each append. Finally it writes the box's
 * Rtf to the stream.
 */
namespace Garviria.Ink.Converters
{
	using Garviria.Ink.Note;
	using Garviria.Ink.Scribble;

	using System;
	using System.Collections;
	using System.Drawing;
	using System.Drawing.Imaging;
	using System.Drawing.Drawing2D;
	using System.Drawing.Text;
	using System.Globalization;
	using System.IO;
	using System.Text;
	using System.Windows.Forms;

	using Microsoft.Ink;

	using Graphics = System.Drawing.Graphics;

	using Garviria.Ink.Converters.RtfParser;

	/// <summary>
	/// This class handles importing Rich Text Format files.
	/// </summary>
	public sealed class RichText
	{
		private RichText() {}

		/// <summary>
		/// Converts an RFT file into a Scribble document
		/// </summary>
		/// <param name="stream">
		/// The stream
		/// </param>
		/// <param name="pageSize">The size in HIMETRICS of the pages.</param>
		/// <param name="progressCallback">
		/// Optional progress callback
		/// </param>
		/// <returns>
		/// A scribble document created from the rtf stream
		/// </returns>
		public static Garviria.Ink.Scribble.Document ImportScribble(Stream stream, Size pageSize, ProgressCallback progressCallback)
		{
			// The parser.
			Parser parser = new Parser(pageSize);
			// The reader drives the parser's callbacks during Parse; parser.Document is only set
			// once StartRtfDocument has run, so reading it before Parse yields null.
			RtfReader rtfReader = new RtfReader(parser);

			// Loads a rtf file from a file stream
			rtfReader.LoadRtfFile(stream);

			// Parse
			rtfReader.Parse();

			// Return document
			return parser.Document;
		}

		// ---------------------------------------------------------------------------
		/// <summary>
		/// Converts a Note document into an RTF file.
		/// </summary>
		/// <param name="document">The Note document.</param>
		/// <param name="stream">The output stream.</param>
		public static void ExportNote(Garviria.Ink.Note.Document document, Stream stream)
		{
			// Wait for background recognition to finish.
			document.WaitForBackgroundAnalysis();

			// The RichTextBox serves as an RTF builder: the Selection* values set just before each
			// AppendText give the appended text its formatting, and the Rtf property is read at
			// the end.
			System.Windows.Forms.RichTextBox richTextBox = new System.Windows.Forms.RichTextBox();
			richTextBox.Clear();

			// Recognized words come from the analyzed element tree, which AddWords walks
			// recursively.
			AddWords(document.Elements, richTextBox);

			// Disposing the writer also closes the caller's stream, so the stream cannot be
			// written to after this returns.
			using (StreamWriter writer = new StreamWriter(stream))
			{
				writer.Write(richTextBox.Rtf);
			}
		}

		// ---------------------------------------------------------------------------
		/// <summary>
		/// Converts a Scribble document into an RTF file.
		/// </summary>
		/// <param name="document">The Scribble document.</param>
		/// <param name="stream">The output stream.</param>
		public static void ExportScribble(Garviria.Ink.Scribble.Document document, Stream stream)
		{
			// Exports every page in order, indexes 0 to Count - 1; with no pages the empty box's
			// RTF is still written.
			int[] pages = new int[document.Pages.Count];
			for (int i = 0; i < pages.Length; i++)
				pages[i] = i;

			ExportScribble(document, stream, pages);
		}

		// ---------------------------------------------------------------------------
		/// <summary>
		/// Converts a Scribble document into an RTF file.
		/// </summary>
		/// <param name="document">The Scribble document.</param>
		/// <param name="stream">The output stream.</param>
		/// <param name="page">The page number to export.</param>
		public static void ExportScribble(Garviria.Ink.Scribble.Document document, Stream stream, int page)
		{
			ExportScribble(document, stream, new int[] { page });
		}

		// ---------------------------------------------------------------------------
		/// <summary>
		/// Converts a Scribble document into an RTF file.
		/// </summary>
		/// <param name="document">The Scribble document.</param>
		/// <param name="stream">The output stream.</param>
		/// <param name="pages">Page numbers to export.</param>
		public static void ExportScribble(Garviria.Ink.Scribble.Document document, Stream stream, int[] pages)
		{
			// Wait for background recognition to finish.
			document.WaitForBackgroundAnalysis();

			System.Windows.Forms.RichTextBox richTextBox = new System.Windows.Forms.RichTextBox();
			richTextBox.Clear();

			// Export each page in rtf format
			foreach (int pageIdx in pages)
			{
				Garviria.Ink.Scribble.Page page = document.Pages[pageIdx];

				ArrayList elements = new ArrayList();
				elements.AddRange(page.InkElements.ToArray());
				elements.AddRange(page.DrawElements.ToArray());

				// Ink and drawn elements are merged into one list so that ArrayList.Sort can order
				// them by Element's own comparison before export.
				elements.Sort();

				foreach (Element element in elements)
				{
					if (element is TextElement)
					{
						TextElement textElement = element as TextElement;

						// Walks the text in runs that stop at whichever comes first, the end of
						// the paragraph or the end of the current format range, so each run gets
						// one set of attributes. The loop ends once offset passes Length.
						int offset = 0;
						do
						{
							TextIndex paragraphIndex = textElement.GetCursorParagraph(offset);

							int paragraph = paragraphIndex.Index;

							int startOfParagraph = textElement.GetStartOfParagraphCursor(paragraph);
							int endOfParagraph = textElement.GetEndOfParagraphCursor(paragraph);

							TextIndex formatIndex = textElement.GetCursorCharacter(offset);
							int formatOffset = formatIndex.Index;

							int startOfFormatRange = textElement.GetStartOfCharacterCursor(formatOffset);
							int endOfFormatRange = textElement.GetEndOfCharacterCursor(formatOffset);

							// The offset only moves forward, to the later of the paragraph start,
							// the format-range start and its current value.
							offset = Math.Max(Math.Max(startOfParagraph, startOfFormatRange), offset);
							// For example, if the paragraph ends at 10 and the format range ends
							// at 3, then end = min(10, 4) = 4, and from offset 0 four characters
							// form the run.
							int end = Math.Min(endOfParagraph, endOfFormatRange + 1);
							int count = end - offset;

							// A zero-length run means offset sits on a boundary; stepping by one
							// keeps the loop from repeating the same position forever.
							if (count == 0)
							{
								offset++;
							}
							else
							{
								// Attributes are read at offset + 1, the cursor just past the
								// run's first character, and applied to the box before the run is
								// appended.
								TextAttributes attributes = textElement.GetCursorAttributes(offset + 1);
								richTextBox.SelectionColor = attributes.Color;
								richTextBox.SelectionFont = attributes.Font;

								switch (attributes.Alignment)
								{
									case Alignment.Center:
										richTextBox.SelectionAlignment = HorizontalAlignment.Center;
										break;
									case Alignment.Right:
										richTextBox.SelectionAlignment = HorizontalAlignment.Right;
										break;
									case Alignment.Left:
									default:
										richTextBox.SelectionAlignment = HorizontalAlignment.Left;
										break;
								}

								switch (attributes.Baseline)
								{
									case Baseline.Superscript:
										// SelectionCharOffset is in pixels, so super- and
										// subscript runs are raised or lowered by 5.
										richTextBox.SelectionCharOffset = 5;
										break;
									case Baseline.Subscript:
										richTextBox.SelectionCharOffset = -5;
										break;
									case Baseline.Normal:
									default:
										richTextBox.SelectionCharOffset = 0;
										break;
								}

								// A list prefix is written only for the run that starts its
								// paragraph, indented by one tab per paragraph level.
								if (attributes.ListFormat != ListFormat.None && offset == startOfParagraph)
								{
									int level = textElement.GetParagraphLevel(paragraph);

									for (int j = 0; j < level; j++)
									{
										richTextBox.AppendText("\t");
									}

									// Counts every earlier paragraph in this element at the same
									// level whose first cursor is numbered. For example, if
									// paragraphs 0 and 2 are numbered at level 0, paragraph 3 at
									// that level gets "3.".
									int listNumber = 1;
									for (int iPara = 0; iPara < paragraph; iPara++)
									{
										if (textElement.GetParagraphLevel(iPara) == level)
										{
											int paraOffset = textElement.GetStartOfParagraphCursor(iPara);

											TextAttributes paraAttributes = textElement.GetCursorAttributes(paraOffset);
											if (paraAttributes.ListFormat == ListFormat.Numbered)
												listNumber++;
										}
									}

									string next = attributes.ListFormat == ListFormat.Numbered ?
										String.Format(CultureInfo.CurrentCulture, "{0}.", listNumber) : "\u2022";

									richTextBox.AppendText(next + " ");
								}

								richTextBox.AppendText(textElement.GetPlainText(offset, count));

								offset += count;

								// A newline is added only when the run reaches the paragraph's
								// end, so several format runs in one paragraph stay on one line.
								if (offset == endOfParagraph)
								{
									richTextBox.AppendText("\n");
								}
							}
						}
						while (offset <= textElement.Length);
					}
					else if (element is InkParagraphElement)
					{
						// Ink paragraphs contribute only their recognized words, formatted by
						// AddWords.
						AddWords((element as InkParagraphElement).Elements, richTextBox);
					}
				}
			}

			// Output to file
			using (StreamWriter writer = new StreamWriter(stream))
			{
				writer.Write(richTextBox.Rtf);
			}
		}

		// ---------------------------------------------------------------------------
		private static void AddWords(Elements elements, System.Windows.Forms.RichTextBox rtfBox)
		{
			// A null collection ends the recursion at leaf elements.
			if (elements == null)
				return;

			foreach (Element element in elements)
			{
				if (element is InkWordElement)
				{
					InkWordElement word = (element as InkWordElement);

					Strokes strokes = word.GetStrokes();
					if (strokes.Count > 0)
					{
						// Color and bold or italic style come from the first stroke of the word
						// only.
						Stroke strokeColor = strokes[0];

						FontStyle style = FontStyle.Regular;
						FormatFlags attributes = Format.GetStyle(strokeColor.DrawingAttributes);
						if ((attributes & FormatFlags.Bold) == FormatFlags.Bold)
							style |= FontStyle.Bold;
						if ((attributes & FormatFlags.Italic) == FormatFlags.Italic)
							style |= FontStyle.Italic;

						rtfBox.SelectionColor = strokeColor.DrawingAttributes.Color;
						FontFamily fontFamily;

						try
						{
							// The FontFamily constructor throws ArgumentException when the named
							// family is not installed, so the generic sans-serif family is used
							// instead.
							fontFamily = new FontFamily("Lucida Handwriting");
						}
						catch (ArgumentException)
						{
							fontFamily = new FontFamily(GenericFontFamilies.SansSerif);
						}

						rtfBox.SelectionFont = new Font(fontFamily, 12, Format.GetSafeFontStyle(fontFamily, style));
					}

					// The word is appended even when it has no strokes, in which case it keeps
					// whatever formatting the box last had; each word is followed by one space.
					rtfBox.AppendText(word.Text);
					rtfBox.AppendText(" ");
				}

				// Children are visited before the line check, so a line's words come before its
				// newline.
				AddWords(element.Elements, rtfBox);

				if (element is InkLineElement)
				{
					rtfBox.AppendText("\n");
				}
			}
		}

		#region Parser implementation
		// ---------------------------------------------------------------------------
		/// <summary>
		/// Builds a Scribble document from the events of the RTF reader.
		/// </summary>
		private class Parser : SARParser
		{
			// The scribble document
			private Garviria.Ink.Scribble.Document fDocument;

			// The current scribble page
			private Garviria.Ink.Scribble.Page fPage;

			// Current text element on the page.
			private TextElement fText;

			// Group Level
			private int fGroupLevel;

			// Font Table will have the ID and the Font Family, as strings.
			private Hashtable fFontTable;

			// The character set of the font is stored here
			private Hashtable fCharSetTable;

			// The color table.
			private ArrayList fColorTable;

			// Are we currently creating a new paragraph?
			private bool fNewParagraph;

			// Are we in a font table?
			private int fInFontTable;

			// Are we in the color table?
			private int fInColorTable;

			// Are we in list text?
			private int fInListText;

			// At which level are we currently ignoring?
			private int fIgnoreLevel;

			// the unicode count.
			private int fIgnoreUnicodeCount;

			// The list format found in the last list text.
			private ListFormat fLastListFormat = ListFormat.Bullet;

			// Size of the region of the page.
			private Size fPageSize = Size.Empty;

			// The unicode count.
			private int fUnicodeCount = 1;

			// The current font id
			private int fId = -1;

			// The code page
			private int fCodePage = 1252;

			// The current format
			private Format fFormat = new Format();

			/// <summary>
			/// The stack of saved formats: StartRtfGroup pushes a copy of fFormat and EndRtfGroup
			/// pops it back, so formatting changed inside a group ends with that group.
			/// </summary>
			private ArrayList fFormatList;

			// ---------------------------------------------------------------------------
			public Parser(Size pageSize)
			{
				// The width becomes the width of each text element; the height is the threshold at
				// which NewParagraph moves on to a new page.
				fPageSize = pageSize;
			}

			// ---------------------------------------------------------------------------
			/// <summary>
			/// Gets the document.
			/// </summary>
			public Garviria.Ink.Scribble.Document Document
			{
				get { return fDocument; }
			}

			// ---------------------------------------------------------------------------
			public override void StartRtfDocument()
			{
				// All tables and the first page are created here, so this callback must come
				// before any other.
				fDocument = new Garviria.Ink.Scribble.Document();
				fPage = new Garviria.Ink.Scribble.Page(fDocument);
				fDocument.Pages.Add(fPage);

				fFontTable = new Hashtable();
				fCharSetTable = new Hashtable();
				fColorTable = new ArrayList();
				fGroupLevel = 0;
				fFormat = new Format();
				fFormat.Font = new Font("Times New Roman", 12);
				fFormatList = new ArrayList();

				fText = new TextElement(
					fPage,
					1270, 
					1000, 
					fPageSize.Width,
					new TextAttributes(fFormat.Font));
				// Formatting is suspended while runs are appended; it is turned back on where
				// layout must be measured or finished.
				fText.SuspendFormatter = true;
			}

			// ---------------------------------------------------------------------------
			public override void EndRtfDocument()
			{
				fText.SuspendFormatter = false;
				// The last text element is added to its page only here, when the document ends.
				fPage.DrawElements.Add(fText);
				fPage.UpdateSize();
			}

			// ---------------------------------------------------------------------------
			public override void StartRtfGroup()
			{
				fGroupLevel++;
				fFormatList.Add(fFormat.Clone());
			}

			// ---------------------------------------------------------------------------
			public override void EndRtfGroup()
			{
				fGroupLevel--;
				// Restores the format saved when the group opened. An extra closing group with
				// nothing saved gives index -1 and throws.
				fFormat = (Format) fFormatList[fFormatList.Count - 1];
				fFormatList.RemoveAt(fFormatList.Count - 1);

				// Each region marker holds the group level at which its keyword appeared. For
				// example, \fonttbl at level 2 sets fInFontTable to 2; closing that group drops
				// the level to 1, which is below 2, so the marker is cleared.
				if (fGroupLevel < fInFontTable)
					fInFontTable = 0;
				if (fGroupLevel < fInColorTable)
					fInColorTable = 0;
				if (fGroupLevel < fIgnoreLevel)
					fIgnoreLevel = 0;
				if (fGroupLevel < fInListText)
					fInListText = 0;
			}

			// ---------------------------------------------------------------------------
			public override void RtfText(string text)
			{
				if (fIgnoreLevel > 0) return;
				if (fInFontTable > 0)
				{
					if (!fFontTable.ContainsKey(fId))
					{
						// The first name seen for a font id is kept, without its ';' separators;
						// for example "Arial;" is stored as "Arial".
						fFontTable.Add(fId, text.Trim(';'));
					}
				}
				else if (fInColorTable > 0)
				{
					// Each text chunk in the color table, normally its ';' separators, records the
					// color built so far by \red, \green and \blue. For example,
					// "\red255\green0\blue0;" adds (255, 0, 0); \cf indexes these entries in
					// order.
					fColorTable.Add(fFormat.Color);
				}
				else if (fInListText > 0)
				{
					for (int i = 0; i < text.Length; ++i)
					{
						// Any letter or digit in the list text, such as "1.", marks the list as
						// numbered; other text leaves it a bullet list.
						if (Char.IsLetterOrDigit(text, i))
						{
							fLastListFormat = ListFormat.Numbered;
							break;
						}
					}
				}
				else
				{
					// The paragraph break requested by \par is made only when more text arrives,
					// so a trailing \par adds no empty paragraph.
					if (fNewParagraph)
					{
						fNewParagraph = false;
						NewParagraph();
					}

					// Remove all carriage returns and linefeeds
					if (text.IndexOf('\r') >= 0) text = text.Replace("\r", "");
					if (text.IndexOf('\n') >= 0) text = text.Replace("\n", "");

					// Remove the string count
					if (fIgnoreUnicodeCount > 0)
					{
						if (fIgnoreUnicodeCount > text.Length)
						{
							fIgnoreUnicodeCount -= text.Length;
							text = string.Empty;
						}
						else
						{
							text = text.Substring(fIgnoreUnicodeCount);
							fIgnoreUnicodeCount = 0;
						}
					}
					fText.Insert(fText.Length, text.Trim('\r', '\n'),
						new TextAttributes(fFormat.Font, fFormat.Color, null, fFormat.Baseline,
						 fFormat.Alignment, fFormat.ListFormat, 0, 0));
				}
			}

			// ---------------------------------------------------------------------------
			public override void RtfControl(string key, bool hasParam, int param)
			{
				// Ignore?
				if (fIgnoreLevel > 0)
					return;

				switch (key)
				{
					case "*":
						fIgnoreLevel = fGroupLevel;
						break;
					case "'":
						// For \'hh the parameter is the byte value, decoded with the code page
						// chosen for the current font's character set.
						RtfText(this.GetEncoding(fFormat.CharSet).GetString(new byte[] { (byte) param }));
						break;
					// ignorable special characters
					case "~": RtfText(" "); break; // non breaking space
					case "_": RtfText("-"); break; // non breaking hyphen
					case "\\":
						// Escaped backslashes and braces become literal text.
						RtfText(key);
						break;
					case "{":
						RtfText(key);
						break;
					case "}":
						RtfText(key);
						break;
				}
			}

			// ---------------------------------------------------------------------------
			public override void RtfKeyword(string key, bool hasParam, int param)
			{
				// Ignore?
				if (fIgnoreLevel > 0)
				{
					return;
				}

				switch (key)
				{
					case "aftncn":
					case "aftnsep":
					case "aftnsepc":
					case "annotation":
					case "background":
					case "bkmkend":
					case "bkmkstart":
					case "buptim":
					case "category":
					case "datafield":
					case "do":
					case "field":
					case "filetbl":
					case "footer":
					case "footerl":
					case "footerr":
					case "footerf":
					case "footnote":
					case "header":
					case "headerl":
					case "headerr":
					case "headerf":
					case "htmltag":
					case "info":
					case "listtable":
					case "listoverridetable":
					case "mhtmltag":
					case "objclass":
					case "objdata":
					case "object":
					case "pict":
					case "pxe":
					case "rxe":
					case "shppict":
					case "stylesheet":
					case "svb":
					case "tc":
					case "template":
					case "txe":
					case "ud":
					case "upr":
					case "xe":
						// ignorable destinations
						fIgnoreLevel = fGroupLevel;
						break;
					case "fonttbl":
						// Start capturing the  text in the font keyword.
						fInFontTable = fGroupLevel;
						break;
					case "colortbl":
						fInColorTable = fGroupLevel;
						fFormat.Color = Color.Black;
						break;
					case "listtext":
						fLastListFormat = ListFormat.Bullet;
						fInListText = fGroupLevel;
						break;
					case "f":
						// Inside the font table, \f sets the id that the following name and
						// \fcharset belong to. Elsewhere it selects that font; an id that is not
						// in the table leaves the format unchanged.
						if (fInFontTable > 0)
						{
							fId = param;
							fFormat.CharSet = 0;
						}
						else
						{
							if (fFontTable.ContainsKey(param))
							{
								fFormat.FontName = fFontTable[param].ToString();
								if (fCharSetTable.ContainsKey(param))
									fFormat.CharSet = (int)fCharSetTable[param];
								else
									fFormat.CharSet = 0;

								CreateFont();
							}
						}
						break;
					case "fcharset":
						if (!fCharSetTable.ContainsKey(fId))
							fCharSetTable.Add(fId, param);
						break;
					case "fs":
						// \fs is given in half-points, so \fs24 gives 12; integer division makes
						// \fs23 give 11.
						fFormat.FontSize = param / 2;
						CreateFont();
						break;
					case "cf":
						// The parameter indexes the color table built above; an index past its end
						// throws.
						fFormat.Color = (Color)fColorTable[param];
						break;
					case "par":
						// A second \par while a break is pending inserts a space, which makes the
						// pending paragraph first. Consecutive \par keywords therefore produce
						// paragraphs holding a single space rather than being merged.
						if (fNewParagraph) RtfText(" ");
						fNewParagraph = true;
						break;
					case "red":
						// Each of \red, \green and \blue replaces one channel and keeps the other
						// two from the current color.
						fFormat.Color = Color.FromArgb(param, fFormat.Color.G, fFormat.Color.B);
						break;
					case "green":
						fFormat.Color = Color.FromArgb(fFormat.Color.R, param, fFormat.Color.B);
						break;
					case "blue":
						fFormat.Color = Color.FromArgb(fFormat.Color.R, fFormat.Color.G, param);
						break;
					case "tab":
						RtfText("    ");
						break;
					// \pard resets only the paragraph properties; \plain below also resets the
					// character style and size and takes font id 0 from the table when it is
					// present.
					case "pard":
						fFormat.ListFormat = ListFormat.None;
						fFormat.Alignment = Alignment.Left;
						fFormat.Baseline = Baseline.Normal;

						break;
					case "plain":
						fFormat.ListFormat = ListFormat.None;
						fFormat.Alignment = Alignment.Left;
						fFormat.Baseline = Baseline.Normal;
						fFormat.FontStyle = FontStyle.Regular;
						fFormat.FontSize = 12;
						if (fFontTable.ContainsKey(0))
						{
							fFormat.FontName = fFontTable[0].ToString();
						}
						CreateFont();
						break;
					case "ql":
						fFormat.Alignment = Alignment.Left;
						break;
					case "qc":
						fFormat.Alignment = Alignment.Center;
						break;
					case "qr":
						fFormat.Alignment = Alignment.Right;
						break;
					case "b":
						// A bare \b turns bold on; when a parameter is present, as in \b0, bold is
						// cleared. \i and \strike follow the same rule.
						if (!hasParam)
							fFormat.FontStyle |= FontStyle.Bold;
						else
							fFormat.FontStyle &= ~FontStyle.Bold;
						CreateFont();
						break;
					case "i":
						if (!hasParam)
							fFormat.FontStyle |= FontStyle.Italic;
						else
							fFormat.FontStyle &= ~FontStyle.Italic;
						CreateFont();
						break;
					case "ul":
						fFormat.FontStyle |= FontStyle.Underline;
						CreateFont();
						break;
					case "ulnone":
						fFormat.FontStyle &= ~FontStyle.Underline;
						CreateFont();
						break;
					case "strike":
						if (!hasParam)
							fFormat.FontStyle |= FontStyle.Strikeout;
						else
							fFormat.FontStyle &= ~FontStyle.Strikeout;
						CreateFont();
						break;
					case "super":
						fFormat.Baseline = Baseline.Superscript;
						break;
					case "sub":
						fFormat.Baseline = Baseline.Subscript;
						break;
					case "ls":
						// \ls applies the list format that the last \listtext group determined.
						fFormat.ListFormat = fLastListFormat;
						break;
					case "u":
						RtfText(((char)param).ToString());
						fIgnoreUnicodeCount = fUnicodeCount;
						break;
					case "uc":
						fUnicodeCount = param;
						break;
					case "ansicpg":
						fCodePage = param;
						break;
					case "line":
						NewLine();
						// \line and \page clear any pending paragraph break, so the text that
						// follows is not split a second time.
						fNewParagraph = false;
						break;
					case "page":
						NewPage();
						fNewParagraph = false;
						break;
				}
			}

			// ---------------------------------------------------------------------------
			private void NewParagraph()
			{
				fText.Insert(fText.Length, "\n", new TextAttributes(fFormat.Font, fFormat.Color, null, fFormat.Baseline,
					fFormat.Alignment, fFormat.ListFormat, 0, 0));
				// The formatter is enabled so that BoundingBox reflects laid-out text. Once the
				// text is at least a page tall, the element is closed on its page and a new page
				// with the same stationery begins. The paragraph that crossed the limit stays on
				// the old page.
				fText.SuspendFormatter = false;

				if (fText.BoundingBox.Height >= fPageSize.Height)
				{
					fPage.DrawElements.Add(fText);
					fPage.UpdateSize();

					Stationery stationery = fPage.Stationery;
					fPage = new Garviria.Ink.Scribble.Page(fDocument);
					fPage.Stationery = stationery;
					fDocument.Pages.Add(fPage);

					fText = new TextElement(
						fPage,
						1270, 
						1000, 
						fPageSize.Width,
						new TextAttributes(fFormat.Font));
				}
				fText.SuspendFormatter = true;
			}

			// ---------------------------------------------------------------------------
			private void NewPage()
			{
				// Unlike NewParagraph, this always closes the current element and starts a page,
				// regardless of height.
				fText.SuspendFormatter = false;
				fPage.DrawElements.Add(fText);
				fPage.UpdateSize();

				Stationery stationery = fPage.Stationery;
				fPage = new Garviria.Ink.Scribble.Page(fDocument);
				fPage.Stationery = stationery;
				fDocument.Pages.Add(fPage);

				fText = new TextElement(
					fPage,
					1270, 
					1000, 
					fPageSize.Width,
					new TextAttributes(fFormat.Font));
				fText.SuspendFormatter = true;
			}

			// ---------------------------------------------------------------------------
			private void NewLine()
			{
				// The break is inserted as raw text within the last paragraph and keeps that
				// paragraph's column and level, so no new paragraph starts.
				int index = fText.GetCursorParagraph(fText.Length).Index;

				fText.Insert(
					fText.Length,
					TextElement.CreateTextRangeFromRawText(((char) 0xc).ToString(),
					new TextAttributes(fFormat.Font), fText.GetParagraphColumn(index), fText.GetParagraphLevel(index)));
			}

			// ---------------------------------------------------------------------------
			private void CreateFont()
			{
				try
				{
					// If the Font constructor throws, the previous font stays in effect.
					fFormat.Font = new Font(fFormat.FontName, fFormat.FontSize, fFormat.FontStyle);
				}
				catch {}
			}

			// ---------------------------------------------------------------------------
			private System.Text.Encoding GetEncoding(int charset)
			{
				// Start with the code page declared at the beginning of the rich text file
				// (ansicpg1252 is the usual pattern for North America and Europe)
				int codepage = this.fCodePage;

				// Character sets 0, 1, 2 and 255, and any not listed, keep the document's \ansicpg
				// code page, 1252 when none was given.
				switch (charset)
				{
					case 0 : break; // ANSI_CHARSET
					case 2 : break; // SYMBOL_CHARSET
					case 1 : break; // DEFAULT_CHARSET
					case 77: codepage = 10000; break; // MAC_CHARSET
					case 128: codepage = 932; break; // SHIFTJIS_CHARSET
					case 130: codepage = 1261; break; // JOHAB_CHARSET
					case 134: codepage = 936; break; // GB2312_CHARSET
					case 136: codepage = 950; break; // CHINESEBIG5_CHARSET
					case 161: codepage = 1253; break; // GREEK_CHARSET
					case 162: codepage = 1254; break; // TURKISH_CHARSET
					case 163: codepage = 1258; break; // VIETNAMESE_CHARSET
					case 177: codepage = 1255; break; // HEBREW_CHARSET
					case 178: codepage = 1256; break; // ARABIC_CHARSET
					case 179: codepage = 864; break; // ARABIC_TRADITIONAL_CHARSET
					case 180: codepage = 864; break; // ARABIC_USER_CHARSET
					case 181: codepage = 1255; break; // HEBREW_USER_CHARSET
					case 186: codepage = 1257; break; // BALTIC_CHARSET
					case 204: codepage = 1251; break; // RUSSIAN_CHARSET
					case 222: codepage = 874; break; // THAI_CHARSET
					case 238: codepage = 1250; break; // EASTERN_EUROPE_CHARSET
					case 254: codepage = 437; break; // OEM_CHARSET
					case 255: break;
				}

				Encoding encoding;
				try
				{
					encoding = System.Text.Encoding.GetEncoding(codepage);
				}
				catch
				{
					// Code page 0 asks for the system's default encoding when the chosen code page
					// is not available.
					encoding = System.Text.Encoding.GetEncoding(0);
				}

				return encoding;
			}

			#region Format
			// ---------------------------------------------------------------------------
			
				#region Format state		
				private class Format
				{
					// The font
					private Font fFont;

					// The font name
					private string fFontName = string.Empty;

					// Font size.
					private float fFontSize = 12;

					// Font style.
					private FontStyle fFontStyle;

					// Character set.
					private int fCharSet = 0;

					// The text color.
					private Color fColor = Color.Black;

					// Text alignment.
					private Alignment fAlignment;

					// The baseline.
					private Baseline fBaseline;

					// The list format.
					private ListFormat fListFormat;

					/// <summary>
					/// Not kept in step automatically: the parser rebuilds it through CreateFont
					/// after FontName, FontSize or FontStyle change.
					/// </summary>
					public Font Font
					{
						get { return fFont; }
						set { fFont = value; }
					}

					// The font name
					public string FontName
					{
						get { return fFontName; }
						set { fFontName = value; }
					}

					// Font size.
					public float FontSize
					{
						get { return fFontSize; }
						set { fFontSize = value; }
					}

					// Font style.
					public FontStyle FontStyle
					{
						get { return fFontStyle; }
						set { fFontStyle = value; }
					}

					// Character set.
					public int CharSet
					{
						get { return fCharSet; }
						set { fCharSet = value; }
					}

					// The text color.
					public Color Color
					{
						get { return fColor; }
						set { fColor = value; }
					}

					// Text alignment.
					public Alignment Alignment
					{
						get { return fAlignment; }
						set { fAlignment = value; }
					}

					public Baseline Baseline
					{
						get { return fBaseline; }
						set { fBaseline = value; }
					}

					public ListFormat ListFormat
					{
						get { return fListFormat; }
						set { fListFormat = value; }
					}

					/// <summary>
					/// Copies every field; the Font reference is shared, which holds up because the
					/// parser replaces fonts rather than changing them.
					/// </summary>
					public Format Clone()
					{
						Format newFormat = new Format();

						newFormat.Font = Font;
						newFormat.FontName = FontName;
						newFormat.FontSize = FontSize;
						newFormat.FontStyle = FontStyle;
						newFormat.Color = Color;
						newFormat.Alignment = Alignment;
						newFormat.Baseline = Baseline;
						newFormat.ListFormat = ListFormat;
						newFormat.CharSet = CharSet;

						return newFormat;
					}
				}
				#endregion Format state
			#endregion Format
		}
		#endregion Parser implementation
	}
}
