/*
 * Represents text mixed with handwriting as one encoded string made of plain characters, backslash
 * escapes and segments of the form {recognized text|ink data}, where the ink data is cut from the
 * ink's Base64 serialized form. Factory methods build that string from plain text, from recognized
 * strokes or from laid-out words and ink, scaling each ink piece so its reference height becomes
 * 500 ink units. The public string constructor repairs malformed markup by escaping it through a
 * state table, and ToPlainText walks the same states to drop ink data. Draw and Measure hand the
 * string to InkTextFormatter on a GDI device context, mapping those 500 units to the font's line
 * height.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Microsoft.Ink;
using Garviria.Common;

namespace Garviria.Ink {
	public class InkString {
		/// <summary>
		/// A backslash makes the next character literal, '{' opens an ink segment, '|' ends its
		/// recognized text and '}' closes it.
		/// </summary>
		internal const char InkEscape     = '\\';
		internal const char InkOpen       = '{';
		internal const char InkClose      = '}';
		internal const char InkSeparator  = '|';

		private static char[] sSpecialChars = { InkEscape, InkOpen, InkClose, InkSeparator };

		/// <summary>
		/// Only an escape or an unescaped open brace matters when testing for ink, so ContainsInk
		/// searches for just these two.
		/// </summary>
		private static char[] sOpenChars              = { InkEscape, InkOpen };

		/// <summary>
		/// Rows are indexed by (int) State, so their order must match the enum; the columns are
		/// InkOpen, InkSeparator and InkClose. A close brace right after the recognized text also
		/// leads to InkData, and any Error cell makes Encode escape the pending segment.
		/// </summary>
		private static State[][] sTransitions        = new State[][] {
			                                         	// InkOpen			InkSeparator		InkClose
			/* State.Error *			*/ new State[] { State.Error,		State.Error,		State.Error },
			/* State.Text *				*/ new State[] { State.InkRecognition,	State.Error,		State.Error },
			/* State.InkRecognition *	*/ new State[] { State.Error,		State.InkData,		State.InkData },
			/* State.InkData *			*/ new State[] { State.Error,		State.Error,		State.Text }
		};

		/// <summary>
		/// Captures one special character at a time so Escape can put a backslash before it.
		/// </summary>
		private static Regex sEscapeExpression = new Regex("([\\" + InkEscape + "\\" + InkOpen + "\\" + InkClose + "\\" + InkSeparator + "])");

		public static readonly InkString Empty = new InkString();

		/// <summary>
		/// The encoded form; ToString, ToEncodedText, Equals, == and GetHashCode all use it
		/// directly.
		/// </summary>
		private string fInkText;

		/// <summary>
		/// DataFormats.GetFormat registers the name if it is not yet known and returns the
		/// registered format.
		/// </summary>
		public static string ClipboardFormat {
			get {
				return DataFormats.GetFormat("Garviria.Ink.InkString").Name;
			}
		}

		/// <summary>
		/// The empty string makes IsEmpty true and ContainsInk false.
		/// </summary>
		public InkString() {
			this.fInkText = string.Empty;
		}
		
		/// <summary>
		/// Text without special characters is stored as is; otherwise Encode keeps well-formed
		/// markup and escapes whatever does not parse, so malformed input becomes literal text
		/// rather than an error. A null argument throws.
		/// </summary>
		public InkString(string inkText) {
			if (inkText == null) {
				throw new ArgumentNullException("inkText");
			} else if (HasSpecialChars(inkText)) {
				this.fInkText = Encode(inkText);
			} else {
				this.fInkText = inkText;
			}
		}

		/// <summary>
		/// Stores the text without any check; the bool only selects this overload.
		/// </summary>
		private InkString(string inkText, bool fromInternal) {
			this.fInkText = inkText;
		}

		/// <summary>
		/// Escapes every special character, so the result reads literally and holds no ink; for
		/// example "a{b" becomes "a\{b".
		/// </summary>
		public static InkString FromPlainText(string plainText) {
			if (plainText == null) {
				throw new ArgumentNullException("plainText");
			}
			if (HasSpecialChars(plainText)) {
				return new InkString(Escape(plainText), true);
			} else {
				return new InkString(plainText, true);
			}
		}

		/// <summary>
		/// Takes already encoded text without validating or repairing it, unlike the public string
		/// constructor.
		/// </summary>
		public static InkString FromEncodedText(string encodedText) {
			if (encodedText == null) {
				throw new ArgumentNullException("encodedText");
			}
			return new InkString(encodedText, true);
		}

		public static InkString FromTextAndInk(object[] elements, System.Drawing.Rectangle box, int baseline) {
			// The reference band starts as the quarter of the box height just above the baseline
			// and grows to cover each ink word's box clipped to the line box.
			System.Drawing.Rectangle rect = new System.Drawing.Rectangle(box.X, baseline - box.Height / 4, box.Width, box.Height / 4);
			foreach (object element in elements) {
				if (element is InkWordElement) {
					InkWordElement wordElement = element as InkWordElement;
					System.Drawing.Rectangle bounds = System.Drawing.Rectangle.Intersect(box, wordElement.BoundingBox);
					rect = System.Drawing.Rectangle.Union(bounds, rect);
				}
			}
			// The extent is the larger of the part above the baseline times 4/3 and the part below
			// it times 4. Example: baseline 100, band top 40 and bottom 110 give max(60*4/3, 10*4)
			// = 80, so the ink is scaled by 500/80 = 6.25.
			int extent = Math.Max((baseline - rect.Top) * 4 / 3, (rect.Bottom - baseline) * 4);

			StringBuilder content = new StringBuilder();
			Regex escapeExpression = new Regex("([\\" + InkEscape + "\\" + InkOpen + "\\" + InkClose + InkSeparator + "])");

			// Strings are copied with their special characters escaped, each InkWordElement
			// becomes one {text|ink} segment, and elements of other types are skipped.
			foreach (object element in elements) {
				if (element is string) {
					content.Append(escapeExpression.Replace(element.ToString(), "\\$1"));
				} else if (element is InkWordElement) {
					InkWordElement wordElement = element as InkWordElement;
					content.Append(InkOpen);
					content.Append(escapeExpression.Replace(wordElement.Text, "\\$1"));
					content.Append(InkSeparator);
                    Microsoft.Ink.Ink stroker = new Microsoft.Ink.Ink();
					// Only this word's strokes go into a fresh Ink; the paste point is the
					// strokes' top measured from the baseline, which keeps the word's vertical
					// position relative to the baseline.
					Strokes strokes = wordElement.GetStrokes();
					IDataObject dataObject = strokes.Ink.ClipboardCopy(strokes, InkClipboardFormats.InkSerializedFormat, InkClipboardModes.ExtractOnly);
					stroker.ClipboardPaste(new Point(0, strokes.GetBoundingBox().Top - baseline), dataObject);
					stroker.Strokes.Scale((float) 500 / extent, (float) 500 / extent);
					byte[] ink = stroker.Save(PersistenceFormat.Base64InkSerializedFormat);
					// Only the bytes from index 7 up to the one before last are kept, the same cut
					// FromStrokes makes.
					content.Append(Encoding.UTF8.GetString(ink, 7, ink.Length - 8));
					content.Append(InkClose);
				}
			}

			return new InkString(content.ToString(), true);
		}

		public static InkString FromStrokes(Strokes strokes, RecognizerContext context) {
			if (strokes.Count == 0) {
				return Empty;
			}
			System.Drawing.Rectangle box = strokes.GetBoundingBox();
			StringBuilder inkText = new StringBuilder();
			RecognitionResult result = null;
			// With no context, or when recognition reports any status other than NoError, the
			// whole stroke set falls back to a single segment whose text is "?".
			if (context != null) {
				context.Strokes = strokes;
				RecognitionStatus status;

				result = context.Recognize(out status);
				if (status != RecognitionStatus.NoError) {
					result = null;
				}
			}
			if (result != null) {
				int length = result.TopString.Length;
				// Walks the top string one alternate at a time: the selection starting at pos
				// returns the alternate that covers it, and pos advances by that alternate's text
				// length, so a multi-character word is handled once. An alternate with no strokes
				// is written as a single space instead of a segment.
				for (int pos = 0; pos < length; ) {
					RecognitionAlternates alternates = result.GetAlternatesFromSelection(pos, 1, 1);
					pos += alternates[0].ToString().Length;
					if (alternates[0].Strokes.Count == 0) {
						inkText.Append(" ");
					} else {
						Line line = alternates[0].Baseline;
						Strokes inkStrokes = alternates[0].Strokes;
                        Microsoft.Ink.Ink stroker = new Microsoft.Ink.Ink();
						IDataObject dataObject = inkStrokes.Ink.ClipboardCopy(inkStrokes, InkClipboardFormats.InkSerializedFormat, InkClipboardModes.ExtractOnly);
						// Each piece is shifted by the gap between the box top and the alternate's
						// baseline start, and every piece uses the same factor, 500 over the full
						// box height, so a box 1000 high scales all pieces by 0.5.
						stroker.ClipboardPaste(new System.Drawing.Point(0, box.Y - line.BeginPoint.Y), dataObject);
						stroker.Strokes.Scale((float) 500 / box.Height, (float) 500 / box.Height);
						inkText.Append(InkOpen);
						// The recognized text is escaped, so a recognized special character
						// stays literal text.
						inkText.Append(Escape(alternates[0].ToString()));
						inkText.Append(InkSeparator);
						byte[] ink = stroker.Save(PersistenceFormat.Base64InkSerializedFormat);
						inkText.Append(Encoding.UTF8.GetString(ink, 7, ink.Length - 8));
						inkText.Append(InkClose);
					}
				}
			} else {
                Microsoft.Ink.Ink stroker = new Microsoft.Ink.Ink();
				IDataObject dataObject = strokes.Ink.ClipboardCopy(strokes, InkClipboardFormats.InkSerializedFormat, InkClipboardModes.ExtractOnly);
				// The whole set is pasted at minus its own height and scaled so that height
				// becomes 500; a box 2000 high scales by 0.25.
				stroker.ClipboardPaste(new System.Drawing.Point(0, -box.Height), dataObject);
				stroker.Strokes.Scale((float) 500 / box.Height, (float) 500 / box.Height);
				inkText.Append(InkOpen);
				inkText.Append("?");
				inkText.Append(InkSeparator);
				byte[] ink = stroker.Save(PersistenceFormat.Base64InkSerializedFormat);
				inkText.Append(Encoding.UTF8.GetString(ink, 7, ink.Length - 8));
				inkText.Append(InkClose);
			}
			return new InkString(inkText.ToString(), true);
		}

		public override bool Equals(object obj) {
			// Compares the encoded text ordinally, so two strings with equal plain text but
			// different ink data are unequal.
			return (obj is InkString && this.fInkText.Equals(((InkString) obj).fInkText));
		}

		public override int GetHashCode() {
			return this.fInkText.GetHashCode();
		}

		public override string ToString() {
			return this.fInkText;
		}

		public string ToPlainText() {
			// Text with no unescaped open brace is returned as stored, escapes included.
			if (!this.ContainsInk) {
				return this.fInkText;
			}
			StringBuilder buffer = new StringBuilder();
			// Keeps the characters outside segments and the recognized text inside them, resolving
			// escapes in both, and drops everything from the separator to the close brace;
			// "a{hi|XYZ}b" gives "ahib". A trailing lone backslash is kept as a literal.
			State state = State.Text;
			int offset = 0;
			while (offset < this.fInkText.Length) {
				char ch = this.fInkText[offset++];
				switch (state) {
					case State.Text:
						if (ch == InkEscape && offset < this.fInkText.Length) {
							buffer.Append(this.fInkText[offset++]);
						} else if (ch == InkOpen) {
							state = State.InkRecognition;
						} else {
							buffer.Append(ch);
						}
						break;
					case State.InkRecognition:
						if (ch == InkEscape && offset < this.fInkText.Length) {
							buffer.Append(this.fInkText[offset++]);
						} else if (ch == InkSeparator) {
							state = State.InkData;
						} else {
							buffer.Append(ch);
						}
						break;
					case State.InkData:
						if (ch == InkClose) {
							state = State.Text;
						}
						break;
				}
			}
			return buffer.ToString();
		} 

		public string ToEncodedText() {
			return this.fInkText;
		} 

		public void Draw(Graphics graphics, Font font, Color color, PointF point) {
			// The layout box starts at the point and takes the size of the whole virtual screen.
			Draw(graphics, font, color, new RectangleF(point, SystemInformation.VirtualScreen.Size), StringFormat.GenericDefault);
		}

		public void Draw(Graphics graphics, Font font, Color color, RectangleF layoutRectangle) {
			Draw(graphics, font, color, layoutRectangle, StringFormat.GenericDefault);
		}

		public void Draw(Graphics graphics, Font font, Color color, PointF point, StringFormat format) {
			Draw(graphics, font, color, new RectangleF(point, SystemInformation.VirtualScreen.Size), format);
		}

		public void Draw(Graphics graphics, Font font, Color color, RectangleF layoutRectangle, StringFormat format) {
			Matrix transform = graphics.Transform;
			// The transform's offset is converted together with the two rectangle corners so the
			// translation is available in device units, and the rectangle is rebuilt from the
			// converted corners.
			PointF[] points = new PointF[3] {
                                    new PointF(transform.OffsetX, transform.OffsetY),
                                    new PointF(layoutRectangle.Left, layoutRectangle.Top),
                                    new PointF(layoutRectangle.Right, layoutRectangle.Bottom)};
            graphics.TransformPoints(
				CoordinateSpace.Device,
				CoordinateSpace.Page,
				points);
			layoutRectangle = new RectangleF(points[1].X, points[1].Y, points[2].X - points[1].X, points[2].Y - points[1].Y);

			RectangleF clipBounds = graphics.ClipBounds;
			// The clip bounds go through the same conversion as the layout rectangle.
			PointF[] clipPoints = new PointF[3] {
                        new PointF(transform.OffsetX, transform.OffsetY),
                        new PointF(clipBounds.Left, clipBounds.Top),
                        new PointF(clipBounds.Right, clipBounds.Bottom)};
			graphics.TransformPoints(CoordinateSpace.Device, CoordinateSpace.Page, clipPoints);
			clipBounds = new RectangleF(clipPoints[1].X, clipPoints[1].Y, clipPoints[2].X - clipPoints[1].X, clipPoints[2].Y - clipPoints[1].Y);

			// The Graphics object cannot be drawn on between GetHdc and ReleaseHdc; the state
			// saved here, including graphics mode, world transform, clip region and selected
			// objects, comes back with RestoreDC(hdc, -1) at the end.
			IntPtr hdc = graphics.GetHdc();
			Win32.SaveDC(hdc);
			// GM_ADVANCED is the mode SetWorldTransform requires.
			Win32.SetGraphicsMode(hdc, Win32.GM_ADVANCED);

            Win32.XFORM xform = new Win32.XFORM();
			xform.eM11 = transform.Elements[0];
			xform.eM12 = transform.Elements[1];
			xform.eM21 = transform.Elements[2];
			xform.eM22 = transform.Elements[3];
			// With rotation or shear the translation goes into the world transform; otherwise only
			// the scaling is set and both rectangles are shifted by the offset instead.
			if (xform.eM12 != 0 || xform.eM21 != 0) {
				xform.eDx = points[0].X;
				xform.eDy = points[0].Y;
			} else {
				layoutRectangle.Offset(points[0]);
				clipBounds.Offset(points[0]);
			}
			Win32.SetWorldTransform(hdc, ref xform);
			
			bool wordWrap = (format.FormatFlags & StringFormatFlags.NoWrap) == 0;
			// Only the part of the clip inside the layout box is kept, rounded outward to whole
			// pixels, and the GDI clip is narrowed to it unless NoClip is set or the layout size
			// is empty.
			clipBounds = RectangleF.Intersect(clipBounds, layoutRectangle);
			Rectangle rect = new Rectangle((int) Math.Floor(clipBounds.X), (int) Math.Floor(clipBounds.Y), (int) Math.Ceiling(clipBounds.Width), (int) Math.Ceiling(clipBounds.Height));
			if (((format.FormatFlags & StringFormatFlags.NoClip) == 0) && (!layoutRectangle.Size.IsEmpty)) {
				Win32.IntersectClipRect(hdc, rect.Left, rect.Top, rect.Right, rect.Bottom);
			}

			// The old font handle is kept so it can be selected back and the created font deleted
			// when drawing ends.
			IntPtr oldFont = Win32.SelectObject(hdc, InkTextFormatter.CreateFont(hdc, font));
			Win32.TEXTMETRIC fontMetrics = new Win32.TEXTMETRIC();
			Win32.GetTextMetrics(hdc, ref fontMetrics);
			int ascent = fontMetrics.tmAscent;
			// Descent is at least a third of the ascent; scale turns the line height from pixels
			// into HIMETRIC ink units (2540 per inch) and divides by the 500-unit reference;
			// leading is 10% of the line height and spacing is 30% rounded to an even number, odd
			// values going up. Example: ascent 16 and descent 4 at 96 dpi give descent 5, line
			// height 21, scale 21*2540/96/500 ≈ 1.11, leading 2 and spacing 6.
			int descent = Math.Max(fontMetrics.tmDescent, ascent / 3);
			float scale = (ascent + descent) * 2540 / InkTextFormatter.DpiY(hdc) / 500f;
			int internalLeading = (int) Math.Round((ascent + descent) * 0.1f);
			int lineSpacing = ((int) Math.Round((ascent + descent) * 0.3f) + 1)/2*2;

			InkTextFormatter formatter = new InkTextFormatter(this, color, true, format.HotkeyPrefix);
			ArrayList lines = formatter.Format(hdc, layoutRectangle, wordWrap, scale, internalLeading);
			// Spacing is counted only between lines. When the text is shorter than the box, Center
			// and Far move the box down: with a box 100 high and text 48 high, Center moves it 26
			// and Far moves it 51.
			int height = (ascent + descent + lineSpacing) * lines.Count - lineSpacing;
			if (height < layoutRectangle.Height) {
				switch (format.LineAlignment) {
					case StringAlignment.Center:
						layoutRectangle.Y += (layoutRectangle.Height - height) / 2;
						break;
					case StringAlignment.Far:
						layoutRectangle.Y += layoutRectangle.Height - height - 1;
						break;
				}
			}
			formatter.Draw(hdc, lines, layoutRectangle, scale, internalLeading, ascent, descent, lineSpacing, format.Alignment, rect, 0, 0, true);
			
            // Swapping the old font back returns the created one, which is then deleted; RestoreDC
            // runs before the handle goes back to Graphics.
            Win32.DeleteObject(Win32.SelectObject(hdc, oldFont));
			Win32.RestoreDC(hdc, -1);
			graphics.ReleaseHdc(hdc);
		}

		public SizeF Measure(Graphics graphics, Font font) {
			return Measure(graphics, font, new SizeF(0, 0), StringFormat.GenericDefault);
		}

		public SizeF Measure(Graphics graphics, Font font, int width) {
			return Measure(graphics, font, new SizeF(width, 0), StringFormat.GenericDefault);
		}

		public SizeF Measure(Graphics graphics, Font font, int width, StringFormat format) {
			return Measure(graphics, font, new SizeF(width, 0), format);
		}

		public SizeF Measure(Graphics graphics, Font font, SizeF layoutArea) {
			return Measure(graphics, font, layoutArea, StringFormat.GenericDefault);
		}

		public SizeF Measure(Graphics graphics, Font font, SizeF layoutArea, StringFormat format) {
			IntPtr hdc = graphics.GetHdc();
			bool wordWrap = (format.FormatFlags & StringFormatFlags.NoWrap) == 0;
			IntPtr oldFont = Win32.SelectObject(hdc, InkTextFormatter.CreateFont(hdc, font));
			Win32.TEXTMETRIC fontMetrics = new Win32.TEXTMETRIC();
			Win32.GetTextMetrics(hdc, ref fontMetrics);
			int ascent = fontMetrics.tmAscent;
			int descent = Math.Max(fontMetrics.tmDescent, ascent / 3);
			float scale = (ascent + descent) * 2540 / InkTextFormatter.DpiY(hdc) / 500f;
			int internalLeading = (int) Math.Round((ascent + descent) * 0.1f);
			int lineSpacing = ((int) Math.Round((ascent + descent) * 0.3f) + 1)/2*2;
			RectangleF layoutRectangle = new RectangleF(new PointF(0, 0), layoutArea);
			InkTextFormatter formatter = new InkTextFormatter(this, Color.Black, true, format.HotkeyPrefix);
			ArrayList lines = formatter.Format(hdc, layoutRectangle, wordWrap, scale, internalLeading);
			// Width is the widest line; height is the line count times (line height plus spacing),
			// minus one spacing, plus one pixel, the same metrics Draw uses. Two lines with line
			// height 21 and spacing 6 give 2*27-6+1 = 49.
			SizeF size = SizeF.Empty;
			foreach (InkTextLine line in lines) {
				size.Width = Math.Max(line.Width, size.Width);
				size.Height += ascent + descent + lineSpacing;
			}
			size.Height -= lineSpacing;
			Win32.DeleteObject(Win32.SelectObject(hdc, oldFont));
			graphics.ReleaseHdc(hdc);
			size.Height += 1;
			return size;
		}

		public InkStringTermEnumerator GetTermEnumerator() {
			// Each call parses the encoded text again from the start.
			return new InkStringTermEnumerator(this.fInkText);
		}

		internal InkStringWordEnumerator GetWordEnumerator() {
			InkTextFormatter formatter = new InkTextFormatter(this, Color.Black, true);
			return new InkStringWordEnumerator(formatter);
		}

		public static bool operator == (InkString x, InkString y) {
			// Two references to the same object, including two nulls, are equal and a single null
			// is unequal; otherwise the encoded text is compared, as in Equals.
			if ((object) x == (object) y)
				return true;
			if ((object) x == null || (object) y == null)
				return false;
			return x.fInkText == y.fInkText;
		}

		public static bool operator != (InkString x, InkString y) {
			return !(x == y);
		}

		public bool ContainsInk {
			get {
				// Looks for the first unescaped open brace, restarting the search two characters
				// on after each backslash so the escaped character is skipped; "\{a{" skips the
				// brace at 1 and returns true for the one at 3.
				int pos = this.fInkText.IndexOfAny(sOpenChars);
				while (pos != -1) {
					if (this.fInkText[pos] == InkEscape) {
						++pos;
					} else {
						return true;
					}
					pos = this.fInkText.IndexOfAny(sOpenChars, pos + 1);
				}
				return false;
			}
		}

		public bool IsEmpty {
			get {
				return (this.fInkText.Length == 0);
			}
		}

		private static bool HasSpecialChars(string text) {
			return (text.IndexOfAny(sSpecialChars) != -1);
		}

		private static string Escape(string text) {
			// Puts a backslash before each special character and leaves all other characters
			// unchanged.
			return sEscapeExpression.Replace(text, new string(InkEscape, 1) + "$1");
		}

		private static string Encode(string text) {
			// The first pass only checks the markup: an escape must be followed directly by a
			// special character, '{' is allowed only in text, '|' only after '{' or another '|',
			// and '}' only after a '|'. Well-formed input that ends outside a segment is returned
			// unchanged.
			State state = State.Text;
			bool wellFormed = true;
			int start = text.IndexOfAny(sSpecialChars);
			for (; start != -1 && wellFormed; start = text.IndexOfAny(sSpecialChars, start + 1)) {
				char ch = text[start];
				switch (ch) {
					case InkEscape:
						if ((start == (text.Length - 1)) || (text.IndexOfAny(sSpecialChars, start + 1, 1) == -1)) {
							wellFormed = false;
						} else {
							++start;
						}
						break;
					case InkOpen:
						if (state != State.Text) {
							wellFormed = false;
						} else {
							state = State.InkRecognition;
						}
						break;
					case InkClose:
						if (state != State.InkData) {
							wellFormed = false;
						} else {
							state = State.Text;
						}
						break;
					case InkSeparator:
						if ((state != State.InkRecognition) && (state != State.InkData)) {
							wellFormed = false;
						} else {
							state = State.InkData;
						}
						break;
				}
			}
			if (wellFormed && state == State.Text) {
				return text;
			}

			// The second pass rebuilds the text, with pos marking the start of the pending part:
			// text before a special character is copied verbatim, and a completed segment is
			// copied as written once the next special character or the end is reached.
			StringBuilder buffer = new StringBuilder();
			state = State.Text;
			int pos = 0;
			start = text.IndexOfAny(sSpecialChars);
			while (start != -1) {
				if (state == State.Text) {
					buffer.Append(text.Substring(pos, start - pos));
					pos = start;
				}
				// An escape before an ordinary character is made literal by escaping the pending
				// part up to and including the backslash, which also turns any open segment into
				// plain text; an escape before a special character keeps both characters.
				if (text[start] == InkEscape) {
					if (start == (text.Length - 1)) {
						state = State.Error;
						break;
					}
					if (text.IndexOfAny(sSpecialChars, start + 1, 1) == -1) {
						++start;
						buffer.Append(Escape(text.Substring(pos, start - pos)));
						state = State.Text;
						pos = start;
					} else {
						++start;
					}
				} else {
					// Any other special character drives the table; on Error the pending part and
					// the offending character are escaped and parsing goes on in text, so "a}b"
					// becomes "a\}b".
					int column = 0;
					switch (text[start]) {
						case InkOpen:
							column = 0;
							break;
						case InkSeparator:
							column = 1;
							break;
						case InkClose:
							column = 2;
							break;
					}
					state = sTransitions[(int) state][column];
					if (state == State.Error) {
						++start;
						buffer.Append(Escape(text.Substring(pos, start - pos)));
						state = State.Text;
						pos = start;
					}
				}
				// After an increment start can reach the end, and IndexOfAny would throw for a
				// start index beyond the length.
				if (start >= text.Length) {
					break;
				}
				start = text.IndexOfAny(sSpecialChars, start + 1);
			}
			// A segment still open at the end, or cut off by a trailing lone backslash, is escaped
			// whole; "{x" becomes "\{x".
			if (pos < text.Length) {
				if (state != State.Text) {
					buffer.Append(Escape(text.Substring(pos)));
				} else {
					buffer.Append(text.Substring(pos));
				}
			}
			return buffer.ToString();
		}

		#region State enumeration

		/// <summary>
		/// The values double as row indexes into sTransitions, so their order must match the rows
		/// of the table.
		/// </summary>
		private enum State {
			Error,
			Text,
			InkRecognition,
			InkData
		}

		#endregion
	}
}
