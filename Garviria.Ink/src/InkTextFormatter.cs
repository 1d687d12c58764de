/*
 * Keeps a mix of plain characters and ink words as one editable string, lays it out into lines,
 * draws it on a Win32 device context, and maps between character indexes and points. fText holds
 * the characters, with each ink word stored as a single InkChar. fCharacters holds runs whose
 * lengths add up to fText's length, and a run with a Word is exactly one ink character. Insert and
 * Remove edit both in step, and ToInkString writes the escaped form that Insert reads. Format must
 * run first: Draw, GetIndexPoint and GetPointIndex take its list of InkTextLine objects and need
 * the same fonts, scales and sizes.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Text;
using System.Resources;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using Microsoft.Ink;

using Garviria.Common;
using Garviria.Ink.Dialogs;

namespace Garviria.Ink
{
	/// <summary>
	/// Summary description for InkTextFormatter.
	/// </summary>
	internal class InkTextFormatter
	{
		/// <summary>
		/// Ends lines inside fText, and is also the single character every new formatter starts
		/// with; ToInkString leaves off the last one.
		/// </summary>
		public const char ParagraphBreak = '\n';
		/// <summary>
		/// Stands for one ink word in fText; the run at the same position in fCharacters carries
		/// the word itself.
		/// </summary>
		public const char InkChar		 = '\uFFFF';

		/// <summary>
		/// One run of fCharacters: Length consecutive characters of fText, either plain text with a
		/// null Word or a single InkChar together with its ink word.
		/// </summary>
		private class Character
		{
			public int Length;
			public InkTextWord Word;

			public Character(int length, InkTextWord word)
			{
				Length = length;
				Word = word;
			}
		}

		private enum State
		{
			Text = 0,
			InkRecognition = 1,
			InkData = 2,
		}

		private StringBuilder fText;
		/// <summary>
		/// Runs describing fText; their Length values must sum to fText.Length so index lookups in
		/// both line up.
		/// </summary>
		private ArrayList fCharacters;
		/// <summary>
		/// A non-black colour is painted onto ink strokes when they are inserted, and stripped back
		/// to black when ink is exported.
		/// </summary>
		private Color fColor;
		private bool fMultiline;
		private HotkeyPrefix fHotkeyPrefix;

		public InkTextFormatter(Color color, bool multiline)
			: this(color, multiline, HotkeyPrefix.None)
		{}

		/// <summary>
		/// Starts with one ParagraphBreak and a matching one-character text run, so a fresh
		/// formatter already has one line to lay out.
		/// </summary>
		public InkTextFormatter(Color color, bool multiline, HotkeyPrefix hotkeyPrefix)
		{
			fText = new StringBuilder();
			fText.Append(ParagraphBreak);
			
			fCharacters = new ArrayList();
			fCharacters.Add(new Character(1, null));

			fColor = color;
			fMultiline = multiline;
			fHotkeyPrefix = hotkeyPrefix;
		}

		public InkTextFormatter(InkString s, Color color, bool multiline)
			: this(color, multiline, HotkeyPrefix.None)
		{
			// Decodes s in front of the starting ParagraphBreak.
			Insert(0, s);
		}

		public InkTextFormatter(InkString s, Color color, bool multiline, HotkeyPrefix hotkeyPrefix)
			: this(color, multiline, hotkeyPrefix)
		{
			fHotkeyPrefix = hotkeyPrefix;
			Insert(0, s);
		}

		public int Length
		{
			get { return fText.Length; }
		}

		public char this[int index]
		{
			get { return fText[index]; }
		}

		public override string ToString()
		{
			return fText.ToString();
		}

		public string ToString(int index, int length)
		{
			return fText.ToString(index, length);
		}

		/// <summary>
		/// Walks the runs adding up lengths until it reaches the run holding index; an index past
		/// the end falls on the last run. Plain-text positions give null.
		/// </summary>
		public InkTextWord GetInkTextWord(int index) {
			int sum = 0, i;
			for (i = 0; i < fCharacters.Count; i++) {
				Character c = fCharacters[i] as Character;
				if (index < sum + c.Length || i == fCharacters.Count-1) break;
				sum += c.Length;
			}
			return (fCharacters[i] as Character).Word;
		}

		public InkString ToInkString()
		{
			// Length-1 leaves out the trailing ParagraphBreak; for example, fText "ab\n" exports
			// just "ab".
			return ToInkString(0, fText.Length-1);
		}

		public InkString ToInkString(int index, int length)
		{
			StringBuilder sb = new StringBuilder();

			int i = index;
			// end is clamped below the last character, so the final ParagraphBreak is never
			// written even if length reaches past it.
			int end = Math.Min(fText.Length-1, index + length);

			int j = 0, n = 0;

			while (i < end) {
				char c = fText[i];

				switch (c) {
					case '\n':
						sb.Append("\r\n");
						break;
					case InkChar:
						while (j < i) { j += (fCharacters[n] as Character).Length; n++; };

						// The loop above moves j and n forward run by run until j reaches i,
						// leaving n on the run that starts at this ink character; both only grow,
						// so run lookups stay linear over the export.
						InkTextWord word = (fCharacters[n] as Character).Word;
						sb.Append('{');
						// Each alternate gets backslash escapes on \, {, } and | and is followed
						// by a |; the ink data comes after the last |, which is how Insert tells
						// the parts apart.
						foreach (string r in word.Recognition) {
							sb.Append(Regex.Replace(r, @"([\\\{\}|])", @"\$1"));
							sb.Append('|');
						}

						Microsoft.Ink.Ink wordInk = word.Ink;
						// The ink is cloned before recolouring so the displayed strokes keep
						// fColor; exported ink is always black, and Insert repaints it on load.
						if (fColor.ToArgb() != Color.Black.ToArgb()) {
							wordInk = wordInk.Clone();
							foreach (Stroke s in wordInk.Strokes) {
								s.DrawingAttributes.Color = Color.Black;
							}
						}
						byte[] b = wordInk.Save(PersistenceFormat.Base64InkSerializedFormat);
						// The first seven bytes and the last one are dropped; Insert puts a
						// seven-character "base64:" prefix in front before loading, so both sides
						// must change together.
						string s1 = Encoding.UTF8.GetString(b, 7, b.Length-8); // some pilfering here. watch out for new ink save formats

						sb.Append(s1);
						sb.Append('}');
						break;
					// Plain characters that are also markup get a backslash, the same escape
					// Insert strips.
					case '\\': case '{': case '|': case '}':
						sb.Append('\\');
						sb.Append(c);
						break;
					default:
						sb.Append(c);
						break;
				}
				i++;
			}

			return InkString.FromEncodedText(sb.ToString());
		}

		/// <summary>
		/// Builds a GDI font at the DC's vertical resolution: the height is points * dpi / 72,
		/// scaled and negated so GDI matches character height rather than cell height. For example,
		/// 12 pt at 96 dpi gives -16. The caller owns the returned handle.
		/// </summary>
		public static IntPtr CreateFont(IntPtr hdc, Font font, float scaleX, float scaleY)
		{
			Win32.LOGFONT logFont = new Win32.LOGFONT();
			logFont.lfHeight		= -((int) (font.SizeInPoints * DpiY(hdc) / 72 * scaleX));
			logFont.lfWeight		= (font.Bold ? Win32.FW_BOLD : Win32.FW_NORMAL);
			logFont.lfItalic		= (byte) (font.Italic ? 1 : 0);
			logFont.lfUnderline		= (byte) (font.Underline ? 1 : 0);
			logFont.lfStrikeOut		= (byte) (font.Strikeout ? 1 : 0);
			logFont.lfFaceName		= font.Name;
			logFont.lfQuality		= 5;	// CLEARTYPE_QUALITY
			logFont.lfCharSet		= Win32.DEFAULT_CHARSET;
			return Win32.CreateFontIndirect(ref logFont);
		}

		public static IntPtr CreateFont(IntPtr hdc, Font font)
		{
			return CreateFont(hdc, font, 1.0f, 1.0f);
		}

		public static int DpiX(IntPtr hdc)
		{
			return Win32.GetDeviceCaps(hdc, Win32.LOGPIXELSX);
		}

		public static int DpiY(IntPtr hdc)
		{
			return Win32.GetDeviceCaps(hdc, Win32.LOGPIXELSY);
		}

		/// <summary>
		/// Asks GDI for the advance width of one character in the font selected into hdc, in
		/// logical units.
		/// </summary>
		public static int GetCharWidth(IntPtr hdc, char c)
		{
			int[] lpBuffer = new int[1];
			Win32.GetCharWidth32(hdc, c, c, lpBuffer);
			return lpBuffer[0];
		}

		/// <summary>
		/// Tab stop spacing in hundredths of a millimetre; the layout methods turn it into pixels
		/// as fTabWidth * dpi / 2540, which is 48 at 96 dpi.
		/// </summary>
		private int fTabWidth = 1270; // half an inch

		/// <summary>
		/// Lays out fText into InkTextLine entries, each covering the characters from one line
		/// start to the next. For each line, LengthA/WidthA are the whitespace before its first
		/// word. LengthB/WidthB run from that word to the end of the last word, with the spaces
		/// between them included. LengthC/WidthC are the trailing whitespace, including the
		/// ParagraphBreak that ended the line. A box width of zero or less, or wordWrap false,
		/// turns wrapping off.
		/// </summary>
		public ArrayList Format(IntPtr hdc, RectangleF box, bool wordWrap, float inkScale, float inkSpacing)
		{
			ArrayList lines = new ArrayList();
			int maxWidth = (int) Math.Round(box.Width);
			int tabWidth = fTabWidth * DpiX(hdc) / 2540;

			// i scans fText while k and n walk fCharacters only forward, so ink lookups stay
			// linear over the whole pass.
			int i = 0, j = fText.Length;
			int k = 0, n = 0;

			// wordIndex and wordWidth track the word in progress, with -1 between words;
			// breakIndex is where the next line would start, just after the latest space.
			int wordIndex = -1;
			int wordWidth = 0;

			int lineStart = 0;
			int breakIndex = lineStart;

			// textStart and textEnd bound the line's text part and stay -1 until a word has been
			// closed; widthA, widthB and widthC accumulate the leading space, text and trailing
			// space widths.
			int textStart = -1;
			int textEnd = -1;

			int widthA = 0;
			int widthB = 0;
			int widthC = 0;

			for (; i < j; i++) {
				char c = fText[i];

				// measure character width using appropriate method

				int width;
				bool isSpace;
				if (c == InkChar) {
					while (k < i) { k += (fCharacters[n] as Character).Length; n++; };

					InkTextWord word = (fCharacters[n] as Character).Word;
					
					// Ink bounding boxes are in hundredths of a millimetre, hence * dpi / 2540,
					// and inkSpacing pads both sides. For example, a 2540-wide word at inkScale
					// 0.5 and 96 dpi is 48 pixels plus 2 * inkSpacing.
					width = (int) Math.Round(word.BoundingBox.Width * inkScale * DpiX(hdc) / 2540 + inkSpacing*2);
					isSpace = false;
				}
				else if (c == '\t') {
					// A tab reaches the next multiple of tabWidth measured from the line start;
					// with 50 pixels used and tabWidth 48, it adds 46 and lands at 96.
					width = ((widthB + widthC + widthA + wordWidth + tabWidth) / tabWidth) * tabWidth - (widthB + widthC + widthA + wordWidth);
					isSpace = true;
				}
				else if (fHotkeyPrefix != HotkeyPrefix.None && i < j-1 && c == '&' && fText[i+1] != InkChar && fText[i+1] > ' ') {
					i++;
					c = fText[i];
					width = GetCharWidth(hdc, c);
					isSpace = (c < ' ') || Char.IsWhiteSpace(c);
				}
				else {
					width = GetCharWidth(hdc, c);
					isSpace = (c < ' ') || Char.IsWhiteSpace(c);
				}

				// mark white space character ranges to process as units

				if (isSpace) {
					// A space closes any open word. The first closed word fixes textStart and
					// moves the spaces before it into widthA; later words fold the spaces between
					// them into widthB. Control characters, ParagraphBreak included, count as
					// spaces, so a break lands in the trailing part of the line it ends.
					if (wordIndex != -1) {
						if (textStart == -1) {
							textStart = wordIndex;

							widthA = widthC;
						} else widthB += widthC;

						widthC = 0;
						textEnd = i;

						widthB += wordWidth;

						wordIndex = -1;
						wordWidth = 0;
					}

					// Each space moves the possible break point past itself and adds to the
					// trailing width, so runs of spaces never cause a wrap and may hang past
					// maxWidth.
					breakIndex = i+1;
					widthC += width;
				}

				// line breaking if printing multiline text

				if (i == j || c == ParagraphBreak || maxWidth > 0 && wordWrap != false && isSpace == false && ((widthA + widthB + widthC + wordWidth + width > maxWidth) && i > lineStart)) {
					// A break comes on ParagraphBreak, or when a non-space would push the line
					// past maxWidth; a space never triggers one. If the overflowing word began the
					// line, it cannot move down, so it is closed and split right before character
					// i.
					if (i != j && c != ParagraphBreak && wordIndex == lineStart) {
						breakIndex = i;

						if (textStart == -1) {
							textStart = wordIndex;

							widthA = widthC;
						} else widthB += widthC;

						widthC = 0;
						textEnd = i;

						widthB += wordWidth;

						wordIndex = -1;
						wordWidth = 0;
					}
					
					// A line with no closed word, such as a blank one, gets empty leading and text
					// parts and puts all its characters in LengthC.
					if (textStart == -1) textStart = lineStart;
					if (textEnd == -1) textEnd = lineStart;

					InkTextLine line = new InkTextLine(textStart-lineStart, textEnd-textStart, breakIndex-textEnd, widthA, widthB, widthC);
					lines.Add(line);

					// The next line starts at breakIndex; a word still open there keeps its
					// wordIndex and wordWidth and carries over to the new line.
					lineStart = breakIndex;
					breakIndex = lineStart;

					textStart = -1;
					textEnd = -1;

					widthA = 0;
					widthB = 0;
					widthC = 0;
				}

				// mark character range contained in word for word wrapping

				if (isSpace == false) {
					// This runs after the break check, so the character that caused a wrap counts
					// toward the word on the next line.
					if (wordIndex == -1) wordIndex = i;
					wordWidth += width;
				}
			}

			return lines;
		}

		/// <summary>
		/// Paints the lines from Format inside box, highlighting the characters from anchor up to
		/// cursor; nothing is highlighted unless anchor is less than cursor. Text sits on its
		/// baseline, ty = y + lineAscent, and each line is lineAscent + lineDescent + lineSpacing
		/// tall. Lines whose band misses clipRectangle are stepped over without drawing. The DC's
		/// background mode, alignment and text colour are put back at the end.
		/// </summary>
		public void Draw(IntPtr hdc, ArrayList lines, RectangleF box, float inkScale, float inkSpacing, float lineAscent, float lineDescent, float lineSpacing, StringAlignment alignment, Rectangle clipRectangle, int anchor, int cursor, bool drawInk)
		{
			// set default drawing modes

			int editBkMode = Win32.SetBkMode(hdc, Win32.TRANSPARENT);
			uint editTextAlign = Win32.SetTextAlign(hdc, Win32.TA_BASELINE);
			uint editTextColor = Win32.SetTextColor(hdc, (uint) ColorTranslator.ToWin32(fColor));

			Rectangle updateRectangle = clipRectangle;

			// compute clipping coordinates

			float fa = lineAscent;
			float fd = lineDescent;
			int width = (int) Math.Round(box.Width);
			int tabWidth = fTabWidth * DpiX(hdc) / 2540;

			int i = 0, j = fText.Length;
			int k = 0, n = 0;

			int lineOffset = 0, count = 0;

			// lines must hold at least one entry; count is how many characters of the current line
			// have been used so far.
			InkTextLine line = lines[lineOffset] as InkTextLine;

			float x = box.X;
			float y = box.Y;

			int offset = GetLineOffset(line, alignment, width);
			int tx = ((int) Math.Round(x)) + offset;
			int ty = (int) Math.Round(y + fa);

			// break characters into ink, text blocks for selection highlighting

			while (true) {
				// Each pass handles one region ending at the nearest of anchor, cursor, the end of
				// the current line, or the end of the text, so highlighting changes only at region
				// edges. For example, anchor 3, cursor 7 and a 10-character line give regions 0-3,
				// 3-7 (highlighted) and 7-10.
				int region				= j;
				if (i < anchor)			region = Math.Min(anchor, region);
				if (i < cursor)			region = Math.Min(cursor, region);

				bool highlight			= false;
				if (anchor <= i && i < cursor) highlight = true;

				region = Math.Min(i+line.Length - count, region);

				int length = region - i;

				// Only regions whose line band overlaps the update rectangle are drawn; the others
				// are skipped by setting i to region.
				if (y + fa + fd + lineSpacing > updateRectangle.Y && y < updateRectangle.Bottom) {

					// Per-character advances for ExtTextOut; a region of length characters never
					// needs more entries.
					int[] lpDx = new int[length];
					while (i < region) {
						if (fText[i] == InkChar) {
							// compute width of ink

							while (k < i) { k += (fCharacters[n] as Character).Length; n++; };
							InkTextWord word = (fCharacters[n] as Character).Word;
							
							int tw	 = (int) Math.Round(word.BoundingBox.Width * inkScale * DpiX(hdc) / 2540 + inkSpacing*2);

							// draw gap as space

							Win32.RECT lpRect;
							lpRect = new Win32.RECT();

							// The space is drawn with its advance forced to tw, so the ink and the
							// following text stay aligned.
							lpDx[0] = tw;
							Win32.ExtTextOut(hdc, tx, ty, 0, ref lpRect, new char[]{' '}, 1, lpDx);
							
							// draw ink to match gap

							if (drawInk) {
								Renderer renderer = new Renderer();
								renderer.Scale(inkScale, inkScale);
								// Pixel positions go back to ink units by * 2540 / dpi, with the
								// left inkSpacing pad added first.
								renderer.Move((int)Math.Round((tx + inkSpacing) * 2540 / DpiX(hdc)), ty * 2540 / DpiY(hdc));

								renderer.Draw(hdc, word.Ink.Strokes);

								// A selected ink word is drawn normally, covered by the highlight
								// fill, then redrawn in HighlightText clipped to the selection
								// box; SaveDC and RestoreDC(-1) undo that clip. The box spans a
								// full line pitch, starting half of lineSpacing above the line
								// top.
								if (highlight) {
									Rectangle selectionRectangle = new Rectangle(tx, (int) Math.Round(y - lineSpacing / 2), tw, (int) Math.Round(fa + fd + lineSpacing));

									IntPtr brush = Win32.SelectObject(hdc, Win32.CreateSolidBrush((uint) ColorTranslator.ToWin32(SystemColors.Highlight)));
									// The PATCOPY raster op fills with the
									// selected brush.
									Win32.PatBlt(hdc, selectionRectangle.X, selectionRectangle.Y, selectionRectangle.Width, selectionRectangle.Height, Win32.PATCOPY);
									// Selecting the old brush back hands out the temporary brush,
									// which is then deleted.
									Win32.DeleteObject(Win32.SelectObject(hdc, brush));

									Win32.SaveDC(hdc);
									Win32.IntersectClipRect(hdc, selectionRectangle.Left, selectionRectangle.Top, selectionRectangle.Right, selectionRectangle.Bottom);

									foreach (Stroke stroke in word.Ink.Strokes) {
										DrawingAttributes da = stroke.DrawingAttributes.Clone();
										da.Color = SystemColors.HighlightText;
										renderer.Draw(hdc, stroke, da);
                                    }

									Win32.RestoreDC(hdc, -1);
								}
							}

							i++;
							tx += tw;
						} else if (fHotkeyPrefix != HotkeyPrefix.None && i < region-1 && fText[i] == '&' && fText[i+1] != InkChar && fText[i+1] > ' ') {
							i++;
							char c = fText[i];

							lpDx[0] = GetCharWidth(hdc, c);

							// Show mode underlines the character after &; a doubled & is drawn
							// plain.
							if (fHotkeyPrefix == HotkeyPrefix.Show && c != '&') {
								// draw character

								Win32.RECT lpRect = new Win32.RECT();
								Win32.ExtTextOut(hdc, tx, ty, 0, ref lpRect, new char[]{c}, 1, lpDx);

								// get text color

								uint foreground = Win32.GetTextColor(hdc);
								IntPtr brush = Win32.SelectObject(hdc, Win32.CreateSolidBrush(foreground));

								// draw underline below char

								int k3 = 30 * DpiY(hdc) / 2540;
								Win32.PatBlt(hdc, tx, ty + k3, lpDx[0], k3, Win32.PATCOPY);

								Win32.DeleteObject(Win32.SelectObject(hdc, brush));
							}
							else {
								// draw character

								Win32.RECT lpRect = new Win32.RECT();
								Win32.ExtTextOut(hdc, tx, ty, 0, ref lpRect, new char[]{c}, 1, lpDx);
							}

							i++;
							tx += lpDx[0];
						}
						else {
							// collect character ranges before end of line, ink range, or ampersand hotkey

							StringBuilder sb = new StringBuilder();
							int h = 0;
							// Collects plain characters up to the region end, an ink character, or
							// a hotkey & that the branch above would handle; this condition is
							// that branch's test negated.
							while (i < region && fText[i] != InkChar && (fHotkeyPrefix == HotkeyPrefix.None || (i >= region-1 || fText[i] != '&' || (fText[i+1] == InkChar || fText[i+1] <= ' ')))) {
								char c = fText[i++];
								if (c == '\t') {
									// A tab's advance is measured from the line's left edge, x
									// plus offset, using the pen position tx + h reached so far in
									// this run.
									lpDx[sb.Length] = ((tx + h - offset - (int) Math.Round(x) + tabWidth) / tabWidth) * tabWidth - (tx + h - offset - (int) Math.Round(x));
								} else {
									lpDx[sb.Length] = GetCharWidth(hdc, c);
                                }
								h += lpDx[sb.Length];
								sb.Append(c);
							}

							if (sb.Length > 0) {
								// set text color to highlight and select highlight brush

								uint foreground = 0;

								// SetTextColor returns the previous colour, which is kept in
								// foreground and restored after drawing.
								if (highlight) {
									Rectangle selectionRectangle = new Rectangle(tx, (int) Math.Round(y - lineSpacing / 2), h, (int) Math.Round(fa + fd + lineSpacing));

									IntPtr brush = Win32.SelectObject(hdc, Win32.CreateSolidBrush((uint) ColorTranslator.ToWin32(SystemColors.Highlight)));
									Win32.PatBlt(hdc, selectionRectangle.X, selectionRectangle.Y, selectionRectangle.Width, selectionRectangle.Height, Win32.PATCOPY);
									Win32.DeleteObject(Win32.SelectObject(hdc, brush));

									foreground = (uint) ColorTranslator.ToWin32(SystemColors.HighlightText);
									foreground = Win32.SetTextColor(hdc, foreground);
								}

								// draw characters

								Win32.RECT lpRect = new Win32.RECT();
								Win32.ExtTextOut(hdc, tx, ty, 0, ref lpRect,
									sb.ToString().ToCharArray(0, sb.Length), (uint) (sb[sb.Length-1] < ' ' ? sb.Length-1 : sb.Length), lpDx); // clip \r, \n

								if (highlight)
									Win32.SetTextColor(hdc, foreground);

								tx += h;
							}
						}
					}
				}
				else i = region;

				if (i == j) break;
				// count advances by the whole region even when it was skipped; when count reaches
				// the line's length, the pen moves to the next line's start and baseline.
				count += length;
				if (count == line.Length) {
					x = box.X;
					y += fa + fd + lineSpacing;
					count = 0;
					lineOffset++;
					line = lines[lineOffset] as InkTextLine;
					offset = GetLineOffset(line, alignment, width);
					tx = ((int) Math.Round(x)) + offset;
					ty = (int) Math.Round(y + fa);
				}
			}

			// restore default drawing modes

			Win32.SetTextColor(hdc, editTextColor);
			Win32.SetTextAlign(hdc, editTextAlign);
			Win32.SetBkMode(hdc, editBkMode);
		}

		/// <summary>
		/// Returns the baseline point where the caret for index sits. It finds the line with
		/// GetIndexLine, places y by line pitch, then adds up the ink, tab and character widths
		/// from the line start up to index.
		/// </summary>
		public PointF GetIndexPoint(IntPtr hdc, ArrayList lines, RectangleF box, float inkScale, float inkSpacing, float lineAscent, float lineDescent, float lineSpacing, StringAlignment alignment, int index)
		{
			// compute clipping coordinates

			float fa = lineAscent;
			float fd = lineDescent;
			int width = (int) Math.Round(box.Width);
			int tabWidth = fTabWidth * DpiX(hdc) / 2540;

			TextIndex ti = GetIndexLine(lines, index);
			InkTextLine line = lines[ti.Index] as InkTextLine;

			float x = box.X;
			float y = box.Y + (fa + fd + lineSpacing) * ti.Index;

			int offset = GetLineOffset(line, alignment, width);
			int tx = ((int) Math.Round(x)) + offset;
			int ty = (int) Math.Round(y + fa);

			// i starts at the first character of that line, ti.Offset characters before index.
			int i = index - ti.Offset;
			int j = index;

			int k = 0, n = 0;

			while (i < j) {
				char c = fText[i];
				if (c == InkChar) {
					while (k < i) { k += (fCharacters[n] as Character).Length; n++; };

					InkTextWord word = (fCharacters[n] as Character).Word;

					tx += (int) Math.Round(word.BoundingBox.Width * inkScale * DpiX(hdc) / 2540 + inkSpacing*2);
				}
				else if (c == '\t') {
					// Same tab rule as Format, measured from the line's left edge.
					tx += ((int) (tx - offset - Math.Round(x) + tabWidth) / tabWidth) * tabWidth - (int) (tx - offset - Math.Round(x));
				}
				else {
					tx += GetCharWidth(hdc, c);
				}

				i++;
			}

			return new PointF(tx, ty);
		}

		/// <summary>
		/// Maps a point to the nearest caret index. It steps down lines until point.Y is above a
		/// line's bottom edge or the last line is reached, then walks that line's characters.
		/// </summary>
		public int GetPointIndex(IntPtr hdc, ArrayList lines, RectangleF box, float inkScale, float inkSpacing, float lineAscent, float lineDescent, float lineSpacing, StringAlignment alignment, PointF point)
		{
			// compute clipping coordinates

			float fa = lineAscent;
			float fd = lineDescent;
			int width = (int) Math.Round(box.Width);
			int tabWidth = fTabWidth * DpiX(hdc) / 2540;

			int i = 0;
			float x = box.X;
			float y = box.Y;

			int la = 0;
			InkTextLine line = lines[la] as InkTextLine;
			while (true) {
				if (point.Y < y + fa+fd+lineSpacing || la == lines.Count-1) break;
				y += fa+fd+lineSpacing;
				i += line.Length;
				la++;
				line = lines[la] as InkTextLine;
			}

			int offset = GetLineOffset(line, alignment, width);
			int tx = ((int) Math.Round(x)) + offset;

			int j = i + line.Length;

			int k = 0, n = 0;

			while (i < j) {
				char c = fText[i];
				// Stopping before a ParagraphBreak puts the caret before the break when the click
				// is past a line's end, rather than on the next line.
				if (c == ParagraphBreak) break;

				int tw;
				if (c == InkChar) {
					while (k < i) { k += (fCharacters[n] as Character).Length; n++; };

					InkTextWord word = (fCharacters[n] as Character).Word;
					
					tw = (int) Math.Round(word.BoundingBox.Width * inkScale * DpiX(hdc) / 2540 + inkSpacing*2);
				}
				else if (c == '\t') {
					tw = ((int) (tx - offset - Math.Round(x) + tabWidth) / tabWidth) * tabWidth - (int) (tx - offset - Math.Round(x));
				}
				else {
					tw = GetCharWidth(hdc, c);
				}

				// The index before a character is chosen when the point lies on its left half. For
				// example, a 10-pixel character at tx 100 returns i for point.X 104 and moves on
				// for 106.
				if (point.X <= tx + tw/2) break;

				tx += tw;
				i++;
			}

			return i;
		}

		/// <summary>
		/// Returns the line number and the offset within that line for index, by adding up line
		/// lengths; an index at or past the total length falls on the last line, with an offset
		/// that may reach its length.
		/// </summary>
		public TextIndex GetIndexLine(ArrayList lines, int index)
		{
			// find line and offset into line corresponding to index

			int sum = 0, i;
			for (i = 0; i < lines.Count; i++) {
				InkTextLine line = lines[i] as InkTextLine;
				if (index < sum + line.Length || i == lines.Count-1) break;
				sum += line.Length;
			}

			return new TextIndex(i, index - sum);
		}

		/// <summary>
		/// Decodes the escaped form written by ToInkString and inserts it at index, returning how
		/// many characters went into fText, with each ink word counting as one. The new characters
		/// and their runs are built separately first. The runs are then spliced in, and
		/// neighbouring text runs are merged at both seams. A null encoding inserts nothing and
		/// returns 0.
		/// </summary>
		public int Insert(int index, InkString s)
		{
			// decode string

			string text = s.ToEncodedText();

			if (text == null) return 0;

			StringBuilder sb = new StringBuilder();
			ArrayList characters = new ArrayList();

			// n counts the plain characters in the run being built; it is flushed as a text run
			// before each ink word and at the end.
			int n = 0;

			int i = 0;
			while (i < text.Length) {
				char c = text[i++];
				// A backslash makes the next character literal; a lone trailing backslash is
				// dropped.
				if (c == '\\') {
					if (i < text.Length) {
						sb.Append(text[i++]);
						n++;
					}
				}
				else if (c == '{') {
					if (n > 0) {
						characters.Add(new Character(n, null));
						n = 0;
					}

					ArrayList alternateList = new ArrayList();
					StringBuilder ss = new StringBuilder();
					// Inside braces, each |-terminated segment is a recognition alternate, and
					// empty ones are ignored; whatever follows the last | up to } is the ink data
					// left in ss.
					while (i < text.Length && (c = text[i++]) != '}') {
						if (c == '\\') {
							if (i < text.Length) ss.Append(text[i++]);
						}
						else if (c == '|') {
							if (ss.Length > 0) {
								alternateList.Add(ss.ToString());
								ss = new StringBuilder();
							}
						}
						else ss.Append(c);
					}

					Microsoft.Ink.Ink ii = new Microsoft.Ink.Ink();
			
					byte[] b = Encoding.UTF8.GetBytes("base64:" + ss.ToString());
					
					// Ink that fails to load is left out entirely, with no InkChar or run added
					// for it.
					bool success = false;
					try {
						ii.Load(b);
						success = true;
					}
					catch (Exception) {
					}

					if (success) {
						// Loaded strokes take fColor unless it is black, the reverse of the
						// recolouring in ToInkString.
						if (fColor.ToArgb() != Color.Black.ToArgb()) {
							foreach (Stroke s1 in ii.Strokes) {
								s1.DrawingAttributes.Color = fColor;
							}
						}

						InkTextWord iii = new InkTextWord(ii, (string[]) alternateList.ToArray(typeof(string)), ii.GetBoundingBox());
						sb.Append(InkChar);
						characters.Add(new Character(1, iii));
					}
				}
				else if (c == '\r') {
					// \r\n, \n\r, and a lone \r or \n each become one character: a ParagraphBreak
					// in multiline mode, otherwise a space.
					if (i < text.Length && text[i] == '\n') i++;
					sb.Append(fMultiline ? ParagraphBreak : ' ');
					n++;
				}
				else if (c == '\n') {
					if (i < text.Length && text[i] == '\r') i++;
					sb.Append(fMultiline ? ParagraphBreak : ' ');
					n++;
				}
				else {
					sb.Append(c);
					n++;
				}
			}

			if (n > 0) {
				characters.Add(new Character(n, null));
			}

			// insert characters into model

			if (characters.Count > 0) {
				// Splitting the run that contains index keeps run edges in line with fText. For
				// example, inserting at offset 2 of a 5-character run leaves runs of 2 and 3 with
				// the new runs between them. Only plain runs are ever split, since an ink run has
				// length 1.
				TextIndex ti = GetCursorCharacter(index);
				if (ti.Offset != 0) {
					Character c = fCharacters[ti.Index] as Character;
					fCharacters.Insert(ti.Index+1, new Character(c.Length-ti.Offset, null));
					c.Length = ti.Offset;
					ti.Index += 1;
				}
				fCharacters.InsertRange(ti.Index, characters);

				// merge runs without ink at the beginning or end of the inserted text

				Character c1, c2;

				// Merging the last new run with the run after it, and the run before with the
				// first new run, keeps plain text at each seam in a single run.
				c1 = fCharacters[ti.Index + characters.Count - 1] as Character;
				c2 = fCharacters[ti.Index + characters.Count] as Character;
				if (c1.Word == null && (c2.Word == null)) {
					c1.Length += c2.Length;
					fCharacters.RemoveAt(ti.Index + characters.Count);
				}

				if (ti.Index > 0) {
					c1 = fCharacters[ti.Index-1] as Character;
					c2 = fCharacters[ti.Index] as Character;
					if (c1.Word == null && (c2.Word == null)) {
						c1.Length += c2.Length;
						fCharacters.RemoveAt(ti.Index);
					}
				}
			}

			// insert text into model

			fText.Insert(index, sb.ToString());
			return sb.Length;
		}

		/// <summary>
		/// Trims length characters from the runs, starting at the one containing index, and drops
		/// any run that reaches zero. For example, runs of 5, 1 (ink) and 4 with Remove(3, 4) leave
		/// runs of 3 and 3. When a run is removed the next one slides into ti.Index, so the index
		/// only moves on after a partial trim.
		/// </summary>
		public void Remove(int index, int length)
		{
			// remove characters from model

			TextIndex ti = GetCursorCharacter(index);
			Character c;
			int j = length;
			while (j > 0) {
				c = fCharacters[ti.Index] as Character;
				int n = Math.Min(c.Length-ti.Offset, j);
				c.Length -= n;
				if (c.Length == 0) {
					fCharacters.RemoveAt(ti.Index);
				}
				else {
					ti.Index += 1;
				}
				// Only the first run is entered partway; later runs are trimmed from their start.
				ti.Offset = 0;
				j -= n;
			}

			// remove text from model

			fText.Remove(index, length);
		}

		/// <summary>
		/// Builds a plain string from the range, with each ink word replaced by its first
		/// recognition string. For each ink word it records a Mapping of its span in that string,
		/// plus up to ten alternates from a fresh word-mode recognition. It then shows the
		/// ConvertInkToText dialog, returning the converted text on OK and otherwise null.
		/// </summary>
		public string ConvertToTextDialog(Control parent, int index, int length, RecognizerContext context)
		{
			StringBuilder sb = new StringBuilder();
			ArrayList mappings = new ArrayList();

			context.Strokes = null;
			context.RecognitionFlags = RecognitionModes.WordMode;

			// Once reading an alternate's Confidence throws, first stays true and the rest of this
			// call uses the defaults: Strong for the top alternate and Poor for the others.
			bool first = false;

			int i = index;
			int j = i + length;

			int k = 0;
			int k2 = 0;

			while (i < j) {
				char c = fText[i];

				if (c == InkChar) {
					while (k < i) { k += (fCharacters[k2] as Character).Length; k2++; };

					InkTextWord inkTextWord = (fCharacters[k2] as Character).Word;

					Garviria.Ink.Dialogs.Mapping mapping = new Garviria.Ink.Dialogs.Mapping();
					Alternates alternates = new Alternates(this);

					context.Strokes = inkTextWord.Ink.Strokes;
					RecognitionResult result = context.Recognize(out RecognitionStatus status);

					if (result != null && status == RecognitionStatus.NoError) {
						RecognitionAlternates a = result.GetAlternatesFromSelection();

						int m = Math.Min(a.Count, 10);
						for (int n=0; n < m; n++) {
							RecognitionAlternate r = a[n];

							RecognitionConfidence confidence = (n == 0 ? RecognitionConfidence.Strong : RecognitionConfidence.Poor);
							if (!first) {
								try {
									confidence = r.Confidence;
								}
								catch (Exception) {
									first = true;
								}
							}

							alternates.Add(new Alternate(this, r.ToString(), confidence));
						}
					}

					mapping.Word = new InkWordElement(this, inkTextWord.BoundingBox, new StrokeIds(new InkIds(inkTextWord.Ink), inkTextWord.Ink.Strokes), alternates);
					mapping.StartIndex = sb.Length;

					// Element 0 is read, so every ink word in the range needs at least one
					// recognition string; EndIndex is inclusive.
					sb.Append(inkTextWord.Recognition[0]);

					mapping.EndIndex = sb.Length - 1;

					mappings.Add(mapping);
				}
				else sb.Append(c);

				i++;
			}

			ConvertInkToText converter = new ConvertInkToText(sb.ToString(), mappings);
			converter.Text = Strings.Load("ConvertToText");
			if (converter.ShowDialog(parent) == DialogResult.OK)
				return converter.ConvertedText;

			return null;
		}

		/// <summary>
		/// Same run walk as GetInkTextWord, but returns the run number and the offset inside that
		/// run; an index past the end clamps to the last run, with an offset that can equal or
		/// exceed its length.
		/// </summary>
		private TextIndex GetCursorCharacter(int index)
		{
			int sum = 0;
			int i;
			for (i = 0; i < fCharacters.Count; i++) {
				Character c = fCharacters[i] as Character;
				if (index < sum + c.Length || i == fCharacters.Count-1) break;
				sum += c.Length;
			}
			return new TextIndex(i, index - sum);
		}

		/// <summary>
		/// Horizontal shift for a line's start. Center and Far alignment place only the text part
		/// WidthB, subtracting the leading space because drawing begins at the line's first
		/// character. For example, with width 200, WidthA 10 and WidthB 100, Center gives 40 so the
		/// text starts at 50, and Far gives 90 so the text ends at 200. Results are floored at 0,
		/// and a zero width gives 0.
		/// </summary>
		private int GetLineOffset(InkTextLine line, StringAlignment alignment, int width)
		{
			if (width > 0) {
				switch (alignment) {
					case StringAlignment.Center:
						return Math.Max((width - line.WidthB) / 2 - line.WidthA, 0);
					case StringAlignment.Far:
						return Math.Max(width - line.WidthB - line.WidthA, 0);
					default:
						return 0;
				}
			} else return 0;
		}
	}
}
