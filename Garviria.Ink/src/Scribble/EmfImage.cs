/*
 * Wraps the bytes of an enhanced metafile (EMF) together with its embedded fonts, decodes it
 * through System.Drawing, and replays it one record at a time through Graphics.EnumerateMetafile
 * callbacks. One pass pulls out each word with its rectangle for term search and hit highlighting.
 * The other pass redraws text under a selection rectangle in selection colors, collects that text,
 * and swaps embedded fonts for installed near matches. The enumeration callback carries no user
 * data, so both callbacks share state through the meta* instance fields, and LoadTerms,
 * GetSelectionInfo and Draw reset those fields before each pass. Embedded fonts are registered by
 * LoadImage before the first decode and unregistered by Dispose.
 */
using System;
using System.IO;
using System.Xml;
using System.Drawing;
using System.Text;
using System.Collections;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.Runtime.InteropServices;
using System.Globalization;
using Garviria.Common; // for Win32, MemTools, StringTools

namespace Garviria.Ink.Scribble
{
	/// <summary>
	/// Represent an image (emf), and the necessary extra information to create the correct image
	/// on a good variety of systems.
	/// </summary>
	internal class EmfImage : IBinder, IDisposable
	{
		#region Static variables
		/// <summary>
		/// Class-wide default that each new instance copies into fFsl; None turns off font swapping
		/// in OnEnumMetafileBeautify.
		/// </summary>
		private static FontSwapLevel sDefaultFontSwapLevel = Garviria.Ink.Scribble.FontSwapLevel.None;
		/// <summary>
		/// Class-wide fallback face copied into fForceFontName; FindNearMatch retries with it when
		/// the swap level is ForceReplace or higher.
		/// </summary>
		private static string sForceFontName = "Times New Roman";
		/// <summary>
		/// Exposed only through the Delimiters property; nothing else in this class reads it.
		/// </summary>
		private static char[] sDelimiters = new char[] {
														   ' ', '~', '`', '!', '#', '$', '%',
														   '^', '&', '*', '(', ')', '-', '+',
														   '=', '{', '}', '[', ']', ':', ';',
														   '"', '\'', '|', '\\', '<', ',', '>',
														   '.', '?', '/',
													   };
		/// <summary>
		/// Selection colors are set on the DC only while a selected text record is replayed, then
		/// restored.
		/// </summary>
		private static Color sSelectBackgroundColor = Color.DarkBlue;
		private static Color sSelectForegroundColor = Color.White;
		/// <summary>
		/// DrawHighlights uses this color at alpha 64, so hits stay see-through over the text.
		/// </summary>
		private static Color sHighlightHitsColor = Color.Gold;
		/// <summary>
		/// Filled once during type initialization by enumerating the font families on the screen
		/// DC; FindNearMatch searches it in enumeration order.
		/// </summary>
		private static ArrayList sSystemFonts = LoadSystemFonts();
		#endregion

		#region Instance variables
		/// <summary>
		/// FontWrapper entries, registered before the image is decoded and unregistered on Dispose;
		/// during a font swap their FileName is matched against ".tmp" face names.
		/// </summary>
		private ArrayList fFonts = new ArrayList();
		private byte[] fEmfBytes = new byte[0];
		private FontSwapLevel fFsl = DefaultFontSwapLevel;
		private string fForceFontName = DefaultForceFontName;
		/// <summary>
		/// Indexes into fTermNRects, set by HighlightTerms and painted by Draw after the metafile
		/// replay.
		/// </summary>
		private int[] fHitTermOffsets = new int[0];
		/// <summary>
		/// Guards font registration so that LoadImage registers the fonts once and Dispose
		/// unregisters them once.
		/// </summary>
		private bool fRegistered = false;
		/// <summary>
		/// Null until LoadTerms runs; the position of a term in this list is the offset that
		/// HighlightTerms and DrawHighlights use.
		/// </summary>
		private ArrayList fTermNRects = null;
		private System.Drawing.Image fImage;
		/// <summary>
		/// Holds the same object as fImage when the bytes decode to a Metafile, otherwise null;
		/// Draw then draws fImage as a plain image.
		/// </summary>
		private Metafile fMetafile;
		#endregion

		#region GetHandleSwapList
		/// <summary>
		/// Maps an EMF font handle index to whether the font created under that index was swapped.
		/// EmfExtCreateFontIndirect fills it, EmfSelectObject reads it into metaFontSwapped, and it
		/// is cleared before each beautify pass.
		/// </summary>
		private Hashtable metaHandleSwapList = new Hashtable();
		#endregion

		#region //// Handling selection text indication information

		#region Global /MetaFile variables
		/// <summary>
		/// DC that the callbacks measure text on: a screen-compatible memory DC in LoadTerms and
		/// GetSelectionInfo, the target Graphics' HDC in Draw.
		/// </summary>
		private IntPtr metaHdc;
		/// <summary>
		/// Latest window and viewport extents and origins seen in the record stream; the origins
		/// shift SmallTextOut positions given as 0,0.
		/// </summary>
		private Point metaWindowExt;
		private Point metaWindowOrg;
		private Point metaViewportExt;
		private Point metaViewportOrg;
		/// <summary>
		/// Metafile resolution; device units times 2540 over this value give hundredths of a
		/// millimetre.
		/// </summary>
		private int metaDpiX;
		private int metaDpiY;
		private double metaWidth;
		private double metaHeight;
		/// <summary>
		/// Last SetTextAlign mode; the SmallTextOut cases read bits 0x6 for horizontal alignment
		/// and 0x18 for vertical alignment.
		/// </summary>
		private uint metaMaskTextAlignment;
		/// <summary>
		/// Normalized selection in the same units as the converted text rectangles; an empty
		/// rectangle turns off selection handling.
		/// </summary>
		private Rectangle metaSelection;
		/// <summary>
		/// True while the currently selected font is one that was swapped; it controls the in-place
		/// text rewrite of ExtTextOutW records.
		/// </summary>
		private bool metaFontSwapped;
		/// <summary>
		/// Selected text and rectangles in reading order; created at the EmfHeader record, so it
		/// stays null until a pass has seen one.
		/// </summary>
		private ArrayList metaRectAndText;
		#endregion

		#region Utilities
		public static FontSwapLevel DefaultFontSwapLevel
		{
			get
			{
				return sDefaultFontSwapLevel;
			}
			set
			{
				sDefaultFontSwapLevel = value;
			}
		}
		public static string DefaultForceFontName
		{
			get
			{
				return sForceFontName;
			}
			set
			{
				sForceFontName = value;
			}
		}

		/// <summary>
		/// Builds a new string on each call, so callers cannot change the shared array.
		/// </summary>
		public static string Delimiters
		{
			get
			{
				return new string(sDelimiters);
			}
		}
		
		public static Color SelectBackgroundColor
		{
			get
			{
				return sSelectBackgroundColor;
			}
			set
			{
				sSelectBackgroundColor = value;
			}
		}
		
		public static Color SelectForegroundColor
		{
			get
			{
				return sSelectForegroundColor;
			}
			set
			{
				sSelectForegroundColor = value;
			}
		}
		
		public static Color HighlightHitsColor
		{
			get
			{
				return sHighlightHitsColor;
			}
			set
			{
				sHighlightHitsColor = value;
			}
		}
		#endregion

		/// <summary>
		/// Runs from the static field initializer. It enumerates fonts on the screen DC (GetDC with
		/// a zero window) and asks for all character sets; OnEnumFontFamilies then keeps only
		/// charset 0. The list goes through lParam as a GCHandle because the native callback can
		/// only pass an IntPtr.
		/// </summary>
		private static ArrayList LoadSystemFonts()
		{
			sSystemFonts = new ArrayList();
			// The delegate is held in a local for the whole native call, so it cannot be collected
			// while EnumFontFamiliesExW is still calling back into it.
			Win32.EnumFontFamiliesExProc callback = new Win32.EnumFontFamiliesExProc(OnEnumFontFamilies);

			Win32.LOGFONT lf = new Win32.LOGFONT();
			lf.lfCharSet = Win32.DEFAULT_CHARSET;
			// A normal (unpinned) handle is enough here; it must be freed, or the list stays
			// rooted forever, which is why Free sits in the finally block.
			GCHandle hGcHandle = GCHandle.Alloc(sSystemFonts);
			IntPtr hGlobalDC = Win32.GetDC(IntPtr.Zero); // IntPtr.Zero gives us the global DC
			try
			{
				Win32.EnumFontFamiliesExW(hGlobalDC, ref lf, callback, (IntPtr)hGcHandle, 0);
			}
			finally
			{
				// now that we're done, release the DC, and free the GCHandle
				Win32.ReleaseDC(IntPtr.Zero, hGlobalDC);
				hGcHandle.Free();
			}
			return sSystemFonts;
		}

		/// <summary>
		/// Native callback for each enumerated face: it marshals the logical font, and when its
		/// lfCharSet is 0 it adds the LOGFONT to the list behind lParam.
		/// </summary>
		private static int OnEnumFontFamilies(
			IntPtr lpelfe,    // logical-font data
			IntPtr lpntme,    // physical-font data
			int fontType,     // type of font
			IntPtr lParam)    // application-defined data
		{
			Win32.ENUMLOGFONTEX logFont = (Win32.ENUMLOGFONTEX)Marshal.PtrToStructure(lpelfe, typeof(Win32.ENUMLOGFONTEX));
			Win32.NEWTEXTMETRIC physFont = (Win32.NEWTEXTMETRIC)Marshal.PtrToStructure(lpntme, typeof(Win32.NEWTEXTMETRIC));
			if (logFont.elfLogFont.lfCharSet == 0)
			{
				// Turns the IntPtr back into the GCHandle that LoadSystemFonts allocated and reads
				// its target list.
				GCHandle hGcHandle = (GCHandle)lParam;
				ArrayList sysFontList = (ArrayList)hGcHandle.Target;
				sysFontList.Add(logFont.elfLogFont);
			}
			return 1;	// 0 means we don't want any more results
		}
		#endregion
		
		
		#region //// Handling selection text indication information

#region OnEnumMetafileForTerms
		/// <summary>
		/// Callback for LoadTerms. It tracks window, viewport and alignment state, returns early
		/// for drawing records that carry no text, and decodes the characters of the three text-out
		/// record types into a bounds rectangle that it passes to AddKeywordsFromEmfRecord. Every
		/// other record, text records included, falls through to PlayRecord, so fonts and modes on
		/// metaHdc stay current for the measurements. Returning true keeps the enumeration going.
		/// </summary>
		private bool OnEnumMetafileForTerms(
			EmfPlusRecordType recordType,
			int flags,
			int dataSize,
			IntPtr data,
			PlayRecordCallback callbackData)
		{
			switch (recordType)
			{
				// Each record's data pointer starts after the EMR type/size header, so the
				// structures below are marshaled from that point.
				case EmfPlusRecordType.EmfSetWindowExtEx:
					Win32.EMRSETWINDOWEXTEX xwe = (Win32.EMRSETWINDOWEXTEX)Marshal.PtrToStructure(data, typeof(Win32.EMRSETWINDOWEXTEX));
					metaWindowExt = new Point(xwe.width, xwe.height);
					break;
				case EmfPlusRecordType.EmfSetWindowOrgEx:
					Win32.EMRSETWINDOWORGEX xwo = (Win32.EMRSETWINDOWORGEX)Marshal.PtrToStructure(data, typeof(Win32.EMRSETWINDOWORGEX));
					metaWindowOrg = new Point(xwo.x, xwo.y);
					break;
				case EmfPlusRecordType.EmfSetViewportExtEx:
					Win32.EMRSETVIEWPORTEXTEX xve = (Win32.EMRSETVIEWPORTEXTEX)Marshal.PtrToStructure(data, typeof(Win32.EMRSETVIEWPORTEXTEX));
					metaViewportExt = new Point(xve.width, xve.height);
					break;
				case EmfPlusRecordType.EmfSetViewportOrgEx:
					Win32.EMRSETVIEWPORTORGEX xvo = (Win32.EMRSETVIEWPORTORGEX)Marshal.PtrToStructure(data, typeof(Win32.EMRSETVIEWPORTORGEX));
					metaViewportOrg = new Point(xvo.x, xvo.y);
					break;
				// Returning true before the final PlayRecord means none of these records ever
				// reach metaHdc during term extraction.
				case EmfPlusRecordType.EmfBitBlt:
				case EmfPlusRecordType.EmfStretchBlt:
				case EmfPlusRecordType.EmfMaskBlt:
				case EmfPlusRecordType.EmfPlgBlt:
				case EmfPlusRecordType.EmfPolyBezier16:
				case EmfPlusRecordType.EmfPolygon16:
				case EmfPlusRecordType.EmfPolyline16:
				case EmfPlusRecordType.EmfPolyBezierTo16:
				case EmfPlusRecordType.EmfPolylineTo16:
				case EmfPlusRecordType.EmfPolyPolyline16:
				case EmfPlusRecordType.EmfPolyPolygon16:
				case EmfPlusRecordType.EmfPolyDraw16:
				case EmfPlusRecordType.EmfCreateColorSpace:
				case EmfPlusRecordType.EmfSetColorSpace:
				case EmfPlusRecordType.EmfDeleteColorSpace:
				case EmfPlusRecordType.EmfAlphaBlend:
				case EmfPlusRecordType.EmfTransparentBlt:
					// no text in these, so don't play them
					return true;
				case EmfPlusRecordType.EmfExtTextOutW:
				{
					Win32.EMREXTTEXTOUT xto = (Win32.EMREXTTEXTOUT)Marshal.PtrToStructure(data, typeof(Win32.EMREXTTEXTOUT));
					// A record with no characters adds no terms, but the break still lets it be
					// played below.
					if (xto.emrtext.nChars == 0)
					{
						break;
					}
					// offString counts from the start of the record, header included, while data
					// starts after the header, so the header size is taken off. With an 8-byte
					// header, offString 76 becomes 68.
					int offset = xto.emrtext.offString - Marshal.SizeOf(typeof(Win32.EMR));
					// Checks that nChars UTF-16 units (2 bytes each) lie inside dataSize before
					// copying; the long length avoids int overflow. On failure the record is only
					// played.
					if (!RecordHolds(dataSize, offset, 2L * xto.emrtext.nChars))
					{
						break;
					}
					char[] c = new char[xto.emrtext.nChars];
					Marshal.Copy((IntPtr)((int)data + offset), c, 0, xto.emrtext.nChars);
					string text = MapPdfChars(c, xto.emrtext.fOptions);
					// Scale factor that is applied to positions and widths in
					// AddKeywordsFromEmfRecord; it stays 1 unless the record is in GM_COMPATIBLE
					// mode.
					float magic = 1.0f;
					if (xto.iGraphicsMode == Win32.GM_COMPATIBLE)
					{
						magic = xto.exScale / 8.458333f;
					}
					// The per-character spacing array follows the string. For example, a text
					// offset of 68 with 3 characters ends at 74, which padding lifts to 76.
					offset = xto.emrtext.offString - Marshal.SizeOf(typeof(Win32.EMR)) + xto.emrtext.nChars*2;
					// Adds 0 to 3 bytes: 76 stays 76, 74 becomes 76, 73 becomes 76.
					offset += (4 - offset % 4) % 4;  // align to 4 byte boundary
					if (!RecordHolds(dataSize, offset, 4L * xto.emrtext.nChars))
					{
						break;
					}
					int[] spacing = new int[xto.emrtext.nChars];
					Marshal.Copy((IntPtr)((int)data + offset), spacing, 0, xto.emrtext.nChars);
					AddKeywordsFromEmfRecord(metaHdc, Rectangle.FromLTRB(xto.rclBounds.left, xto.rclBounds.top, xto.rclBounds.right, xto.rclBounds.bottom), text, spacing, magic);
					break;
				}
				// ANSI variant: one byte per character, decoded with ReadAsciiString, with no PDF
				// mapping and a fixed scale of 1.
				case EmfPlusRecordType.EmfExtTextOutA:
				{
					Win32.EMREXTTEXTOUT xto = (Win32.EMREXTTEXTOUT)Marshal.PtrToStructure(data, typeof(Win32.EMREXTTEXTOUT));
					if (xto.emrtext.nChars == 0)
					{
						break;
					}
					int offset = xto.emrtext.offString - Marshal.SizeOf(typeof(Win32.EMR));
					if (!RecordHolds(dataSize, offset, xto.emrtext.nChars))
					{
						break;
					}
					byte[] text = new byte[xto.emrtext.nChars];
					Marshal.Copy((IntPtr)((int)data + offset), text, 0, xto.emrtext.nChars);
					MemoryStream stream = new MemoryStream(text, 0, text.Length);
					string encodedText = StringTools.ReadAsciiString(stream, text.Length);
					// The spacing follows nChars bytes here, e.g. 68 + 5 = 73, padded to 76.
					offset = xto.emrtext.offString - Marshal.SizeOf(typeof(Win32.EMR)) + xto.emrtext.nChars;
					offset += (4 - offset % 4) % 4;  // align to 4 byte boundary
					if (!RecordHolds(dataSize, offset, 4L * xto.emrtext.nChars))
					{
						break;
					}
					int[] spacing = new int[xto.emrtext.nChars];
					Marshal.Copy((IntPtr)((int)data + offset), spacing, 0, xto.emrtext.nChars);
					AddKeywordsFromEmfRecord(metaHdc, Rectangle.FromLTRB(xto.rclBounds.left, xto.rclBounds.top, xto.rclBounds.right, xto.rclBounds.bottom), encodedText, spacing, 1.0f);
					break;
				}
				// Small text records have no spacing array. The option bits are read from the
				// struct field named offString, and when ETO_NO_RECT is clear a 16-byte clip
				// rectangle comes before the characters.
				case EmfPlusRecordType.EmfSmallTextOut:
				{
					Win32.ADJ_EMRSMALLTEXTOUTA xto = (Win32.ADJ_EMRSMALLTEXTOUTA)Marshal.PtrToStructure(data, typeof(Win32.ADJ_EMRSMALLTEXTOUTA));
					if (xto.nChars == 0)
					{
						// An empty small text record returns without being played at all.
						return true;
					}
					int optionalRectOffset = 0;
					if ((xto.offString & Win32.ETO_NO_RECT) != Win32.ETO_NO_RECT)
					{
						// the optional rectangle takes another 16 bytes before the text
						optionalRectOffset = 16; // bytes
					}
					string encodedText;
					// With ETO_SMALL_CHARS the characters are single bytes; otherwise they are
					// UTF-16 and go through MapPdfChars with no options.
					if ((xto.offString & Win32.ETO_SMALL_CHARS) == Win32.ETO_SMALL_CHARS)
					{
						int offset = (int)Marshal.OffsetOf(xto.GetType(), "strTextPosition") + optionalRectOffset;
						if (!RecordHolds(dataSize, offset, xto.nChars))
						{
							break;
						}
						byte[] text = new byte[xto.nChars];
						Marshal.Copy((IntPtr)((int)data + offset), text, 0, xto.nChars);
						MemoryStream ms = new MemoryStream(text, 0, text.Length);
						encodedText = StringTools.ReadAsciiString(ms, text.Length);
					}
					else
					{
						int offset = (int)Marshal.OffsetOf(xto.GetType(), "strTextPosition") + optionalRectOffset;
						if (!RecordHolds(dataSize, offset, 2L * xto.nChars))
						{
							break;
						}
						char[] text = new char[xto.nChars];
						Marshal.Copy((IntPtr)((int)data + offset), text, 0, xto.nChars);
						encodedText = MapPdfChars(text, 0);
					}
					Point upperLeft = new Point(xto.x, xto.y);
					// A 0,0 position means "use the current position": the first MoveToEx reads it
					// into upperLeft, the second puts it back, and then the window and viewport
					// origins are added.
					if (xto.x == 0 && xto.y == 0)
					{
						Win32.MoveToEx(metaHdc, 0, 0, ref upperLeft);
						Point moveBackZero = new Point(0, 0);
						Win32.MoveToEx(metaHdc, upperLeft.X, upperLeft.Y, ref moveBackZero);
						upperLeft.X += metaWindowOrg.X;
						upperLeft.Y += metaWindowOrg.Y;
						upperLeft.X += metaViewportOrg.X;
						upperLeft.Y += metaViewportOrg.Y;
					}
					// Size of one device pixel in hundredths of a millimetre, e.g. 2540/96 ≈ 26.46
					// at 96 dpi; zero scales default to it, so exScale*X/hundredth gives back X.
					double hundredth = 2540 / (double)metaDpiX;
					if (xto.exScale == 0)
					{
						xto.exScale = (float)hundredth;
					}
					if (xto.eyScale == 0)
					{
						xto.eyScale = (float)hundredth;
					}
					// The left and right edges (and the top and bottom edges) start at the same
					// point; the alignment switches below move them apart by the text size.
					int rectLeft = (int)(xto.exScale * upperLeft.X / hundredth);
					int rectTop = (int)(xto.eyScale * upperLeft.Y / hundredth);
					int rectRight = (int)(xto.exScale * upperLeft.X / hundredth);
					int rectBottom = (int)(xto.eyScale * upperLeft.Y / hundredth);
					float magic = 1.0f;
					if (xto.exScale > 0)
					{
						magic = xto.exScale / 8.458333f;
					}
					Size size = new Size(0, 0);
					Win32.GetTextExtentPoint32(metaHdc, encodedText.ToCharArray(), encodedText.Length, ref size);
					// The measured extent is scaled by exScale/hundredth and by magic; when
					// exScale equals hundredth, only magic changes it.
					size = new Size((int)(xto.exScale * size.Width / hundredth * magic), (int)(xto.eyScale * size.Height / hundredth * magic));

					int xLeftAlign = 0;
					int yBottomAlign = 0;
					int xRightAlign = 0;
					int yTopAlign = 0;
					uint maskMode = metaMaskTextAlignment & 0x6;
					uint maskVert = metaMaskTextAlignment & 0x18;

					// horizontal alignment (0x6)
					switch (maskMode)
					{
						// For left alignment the text runs to the right of the point; for right
						// alignment it runs to the left. For center alignment, width 100 gives a
						// left offset of -50 and a right offset of +50.
						case Win32.TA_LEFT:
							xRightAlign += size.Width;
							break;
						case Win32.TA_RIGHT:
							xLeftAlign -= size.Width;
							break;
						case Win32.TA_CENTER:
							xLeftAlign -= (size.Width >> 1);
							xRightAlign += (size.Width) + xLeftAlign;
							break;
						case Win32.TA_UPDATECP:
							break;
					}

					// vertical alignment (0x18)
					switch (maskVert)
					{
						// Top-aligned text hangs below the point and bottom-aligned text sits
						// above it; baseline alignment puts the current font's ascent above and
						// its descent below, without scaling.
						case Win32.TA_TOP:
							yBottomAlign += size.Height;
							break;
						case Win32.TA_BOTTOM:
							yTopAlign -= size.Height;
							break;
						case Win32.TA_BASELINE:
							Win32.TEXTMETRIC tm = new Win32.TEXTMETRIC();
							Win32.GetTextMetrics(metaHdc, ref tm);
							yTopAlign -= tm.tmAscent;
							yBottomAlign += tm.tmDescent;
							break;
					}

					rectLeft += xLeftAlign;
					rectRight += xRightAlign;
					rectTop += yTopAlign;
					rectBottom += yBottomAlign;

					// Passing an empty spacing array makes AddKeywordsFromEmfRecord measure each
					// term with GetTextExtentPoint32 on metaHdc.
					Rectangle rect = new Rectangle(rectLeft, rectTop, rectRight - rectLeft, rectBottom - rectTop);
					AddKeywordsFromEmfRecord(metaHdc, rect, encodedText, new int[0], 1.0f);
					break;
				}
				case EmfPlusRecordType.EmfSetTextAlign:
				{
					Win32.EMRSETTEXTALIGN ta = (Win32.EMRSETTEXTALIGN)Marshal.PtrToStructure(data, typeof(Win32.EMRSETTEXTALIGN));
					// Remembered for later SmallTextOut records; the record is still played below.
					metaMaskTextAlignment = ta.iMode;
				}
					break;
				// Plays the record here so the selected object is current on metaHdc before
				// BuildGlyphTable; the break then also reaches the shared PlayRecord at the end.
				case EmfPlusRecordType.EmfSelectObject:
				{
					Win32.EMRSELECTOBJECT so = (Win32.EMRSELECTOBJECT)Marshal.PtrToStructure(data, typeof(Win32.EMRSELECTOBJECT));
					Byte[] metaData = null;
					if (data != IntPtr.Zero)
					{
						metaData = new Byte[dataSize];
						Marshal.Copy(data, metaData, 0, dataSize);
					}
					fMetafile.PlayRecord(recordType, flags, dataSize, metaData);
					BuildGlyphTable(metaHdc);
					break;
				}
				default:
					break;
			}
			// PlayRecord takes a managed array, so the unmanaged record bytes are copied; a record
			// with no data is played with null.
			Byte[] bytes = null;
			if (data != IntPtr.Zero)
			{
				bytes = new Byte[dataSize];
				Marshal.Copy(data, bytes, 0, dataSize);
			}
			fMetafile.PlayRecord(recordType, flags, dataSize, bytes);
			return true;
		}
		
		#endregion

		#region OnEnumMetafileForTerms implementation
		/// <summary>
		/// Splits the text into terms with TextTermParser and appends one TextAndRect per term to
		/// fTermNRects. With a spacing array, dx sums the advances before the term and dcx sums the
		/// term's advances plus half their average: advances of 10 for a term at index 2 with
		/// length 2 give dx 20 and dcx 25. Without one, both come from GetTextExtentPoint32 on hdc.
		/// The height is always the extent of the whole string.
		/// </summary>
		private void AddKeywordsFromEmfRecord(IntPtr hdc, Rectangle rclBounds, string text, int[] spacingArray, float fMagic)
		{
			char[] ch = text.ToCharArray();
			int dx = 0;
			int dcx = 0;
			Size size = new Size(0, 0);
			Win32.GetTextExtentPoint32(hdc, ch, ch.Length, ref size);
			TermParser parser = new TextTermParser(text);
			while (parser.MoveNext())
			{
				if (spacingArray.Length > 0)
				{
					dx = 0;
					for (int i = 0; i < parser.TermIndex; i++)
					{
						dx += spacingArray[i];
					}

					dcx = 0;
					for (int i = parser.TermIndex; i < parser.TermIndex+parser.TermLength; i++)
					{
						dcx += spacingArray[i];
					}
					double avg = dcx / parser.TermLength;
					dcx += (int)(avg / 2);
				}
				else
				{
					Size size2 = new Size(0, 0);
					Win32.GetTextExtentPoint32(hdc, ch, parser.TermIndex, ref size2);
					dx = size2.Width;
					char[] ch2 = parser.Term.ToCharArray();
					Win32.GetTextExtentPoint32(hdc, ch2, parser.TermLength, ref size2);
					dcx = size2.Width;
				}
				// Each edge is scaled by fMagic, truncated, then converted to hundredths of a
				// millimetre: at 96 dpi, X+dx = 96 with magic 1 gives 96*2540/96 = 2540.
				TextAndRect tar = new TextAndRect(parser.Term,
					new Rectangle((int)((rclBounds.X + dx) * fMagic) * 2540 / metaDpiX,
									(int)(rclBounds.Y * fMagic) * 2540 / metaDpiY,
									(int)(dcx * fMagic) * 2540 / metaDpiX,
									(int)(size.Height * fMagic) * 2540 / metaDpiY));
				fTermNRects.Add(tar);
			}
		}
		#endregion
		
		
		#region OnEnumMetafileForBeautify
		
		/// <summary>
		/// A zero length always fits, whatever the offset. Otherwise the offset must be
		/// non-negative, the length positive and the end within dataSize: with dataSize 100 and
		/// offset 68, length 32 passes and length 34 fails.
		/// </summary>
		private static bool RecordHolds(int dataSize, long offset, long length)
		{
			if (length == 0)
			{
				return true;
			}
			return offset >= 0 && length > 0 && offset + length <= dataSize;
		}

		/// <summary>
		/// Inserts before the first entry whose top lies below the new rectangle's bottom,
		/// otherwise appends. With entries at Y=0 and Y=50, a rectangle at Y=10 with bottom 20 goes
		/// to index 1; GetSelectionInfo relies on this order for line breaks.
		/// </summary>
		private void AppendSelectedText(string selectedText, Rectangle rect)
		{
			for (int i = 0; i < metaRectAndText.Count; i++)
			{
				// inserting based off of where in relative space a rect is.
				if (((TextAndRect)metaRectAndText[i]).Rect.Y > rect.Bottom)
				{
					metaRectAndText.Insert(i, new TextAndRect(selectedText, rect));
					return;
				}
			}
			metaRectAndText.Add(new TextAndRect(selectedText, rect));
		}

		/// <summary>
		/// Callback for Draw and GetSelectionInfo. It copies the record bytes first because some
		/// branches rewrite them. It tracks transform and alignment state and swaps fonts at
		/// creation. After a swap it rewrites ExtTextOutW characters. Text that overlaps the
		/// selection is replayed in selection colors and collected through AppendSelectedText.
		/// Branches that play a record themselves return early; every other record is played
		/// unchanged at the end.
		/// </summary>
		private bool OnEnumMetafileBeautify(
			EmfPlusRecordType recordType,
			int flags,
			int dataSize,
			IntPtr data,
			PlayRecordCallback callbackData)
		{
			Byte[] metaData = null;
			if (data != IntPtr.Zero)
			{
				metaData = new Byte[dataSize];
				Marshal.Copy(data, metaData, 0, dataSize);
			}
			switch (recordType)
			{
				case EmfPlusRecordType.EmfHeader:
					// Each pass starts a new list at the header record, so selections from earlier
					// passes are dropped.
					metaRectAndText = new ArrayList();
					break;
				case EmfPlusRecordType.EmfSetWindowExtEx:
					Win32.EMRSETWINDOWEXTEX xwe = (Win32.EMRSETWINDOWEXTEX)Marshal.PtrToStructure(data, typeof(Win32.EMRSETWINDOWEXTEX));
					metaWindowExt = new Point(xwe.width, xwe.height);
					break;
				case EmfPlusRecordType.EmfSetWindowOrgEx:
					Win32.EMRSETWINDOWORGEX xwo = (Win32.EMRSETWINDOWORGEX)Marshal.PtrToStructure(data, typeof(Win32.EMRSETWINDOWORGEX));
					metaWindowOrg = new Point(xwo.x, xwo.y);
					break;
				case EmfPlusRecordType.EmfSetViewportExtEx:
					Win32.EMRSETVIEWPORTEXTEX xve = (Win32.EMRSETVIEWPORTEXTEX)Marshal.PtrToStructure(data, typeof(Win32.EMRSETVIEWPORTEXTEX));
					metaViewportExt = new Point(xve.width, xve.height);
					break;
				case EmfPlusRecordType.EmfSetViewportOrgEx:
					Win32.EMRSETVIEWPORTORGEX xvo = (Win32.EMRSETVIEWPORTORGEX)Marshal.PtrToStructure(data, typeof(Win32.EMRSETVIEWPORTORGEX));
					metaViewportOrg = new Point(xvo.x, xvo.y);
					break;
				case EmfPlusRecordType.EmfSetTextAlign:
					Win32.EMRSETTEXTALIGN ta = (Win32.EMRSETTEXTALIGN)Marshal.PtrToStructure(data, typeof(Win32.EMRSETTEXTALIGN));
					metaMaskTextAlignment = ta.iMode;
					break;
				case EmfPlusRecordType.EmfExtCreateFontIndirect:
					// Only face names ending in ".tmp" are considered; they are compared in lower
					// case with each FontWrapper's FileName.
					if (fFsl != FontSwapLevel.None)
					{
						Win32.EMREXTCREATEFONTINDIRECT efi = (Win32.EMREXTCREATEFONTINDIRECT)Marshal.PtrToStructure(data, typeof(Win32.EMREXTCREATEFONTINDIRECT));
						string fn = efi.elfw.elfLogFont.lfFaceName.ToLower(CultureInfo.InvariantCulture);
						if (fn.EndsWith(".tmp"))
						{
							foreach (FontWrapper fw in fFonts)
							{
								if (fw.FileName.ToLower().Equals(fn))
								{
									TrueTypeFont ttf = fw.TrueTypeFont;
									// don't do anything if shouldn't swap, this font is probably okay.
									if (ttf.ShouldSwap)
									{
										// get a font, if possible.
										Win32.LOGFONT lf = FindNearMatch(ttf.FamilyName, ttf.StyleMask);
										if (lf.lfFaceName != null && lf.lfFaceName.Length > 0)
										{
											efi.elfw.elfLogFont.lfPitchAndFamily = lf.lfPitchAndFamily;
											efi.elfw.elfLogFont.lfFaceName = lf.lfFaceName;
											if ((ttf.StyleMask & FontStyle.Bold) > 0)
											{
												efi.elfw.elfLogFont.lfWeight += 100;
											}
											if ((ttf.StyleMask & FontStyle.Italic) > 0)
											{
												efi.elfw.elfLogFont.lfItalic = 1;
											}
											if ((ttf.StyleMask & FontStyle.Underline) > 0)
											{
												efi.elfw.elfLogFont.lfUnderline = 1;
											}
											if ((ttf.StyleMask & FontStyle.Strikeout) > 0)
											{
												efi.elfw.elfLogFont.lfStrikeOut = 1;
											}
											MemoryStream ms = new MemoryStream(metaData, 0, dataSize);
											MemTools.RawSerialize(efi, ms);
											ms.Seek(0, SeekOrigin.Begin);
											ms.Read(metaData, 0, dataSize);
											// The rewritten record is played instead of the
											// original, and the handle is marked as swapped.
											fMetafile.PlayRecord(recordType, flags, dataSize, metaData);
											// Hashtable.Add throws on a duplicate key, and handle
											// indexes can be reused, so the old entry is removed
											// first.
											metaHandleSwapList.Remove(efi.ihFont);
											metaHandleSwapList.Add(efi.ihFont, true);
											return true;
										}
									}
									// Leaves only the foreach; control falls through to mark the
									// handle as not swapped.
									break;
								}
							}
							// Reached when no wrapper matched, swapping was not wanted or no face
							// was found, so selecting this handle clears metaFontSwapped. Fonts
							// without ".tmp" names are never recorded, and selecting one leaves
							// the flag as it was.
							metaHandleSwapList.Remove(efi.ihFont);
							metaHandleSwapList.Add(efi.ihFont, false);
						}
					}
					break;
				case EmfPlusRecordType.EmfSelectObject:
					if (fFsl != FontSwapLevel.None)
					{
						Win32.EMRSELECTOBJECT so = (Win32.EMRSELECTOBJECT)Marshal.PtrToStructure(data, typeof(Win32.EMRSELECTOBJECT));
						// Only recorded font handles change the flag; pens, brushes and unrecorded
						// fonts leave it unchanged.
						if (metaHandleSwapList.ContainsKey(so.ihObject))
						{
							metaFontSwapped = (bool)metaHandleSwapList[so.ihObject];
						}
					}
					// Played here and then returned, so the shared PlayRecord below does not play
					// it again.
					fMetafile.PlayRecord(recordType, flags, dataSize, metaData);
					BuildGlyphTable(metaHdc);
					return true;
				case EmfPlusRecordType.EmfExtTextOutW:
				{
					Win32.EMREXTTEXTOUT xto = (Win32.EMREXTTEXTOUT)Marshal.PtrToStructure(data, typeof(Win32.EMREXTTEXTOUT));
					// There is no zero-length check here: RecordHolds accepts length 0 and
					// MapPdfChars returns an empty string.
					int offset = xto.emrtext.offString - Marshal.SizeOf(typeof(Win32.EMR));
					if (!RecordHolds(dataSize, offset, 2L * xto.emrtext.nChars))
					{
						break;
					}
					char[] text = new char[xto.emrtext.nChars];
					Marshal.Copy((IntPtr)((int)data + offset), text, 0, xto.emrtext.nChars);
					string encodedText = MapPdfChars(text, xto.emrtext.fOptions);
					// Under a swapped font the record's option bit 0x10 (ETO_GLYPH_INDEX in
					// ExtTextOut options), which MapPdfChars also tests, is cleared, and the
					// mapped characters are written over the original ones.
					if (metaFontSwapped)
					{
						xto.emrtext.fOptions &= ~0x10u;
						// StructureToPtr needs a fixed address, so the array is pinned only for
						// the write and always unpinned in finally.
						GCHandle pin = GCHandle.Alloc(metaData, GCHandleType.Pinned);
						try
						{
							IntPtr ptr = pin.AddrOfPinnedObject();
							Marshal.StructureToPtr(xto, ptr, false);
						}
						finally
						{
							pin.Free();
						}
						// MapPdfChars emits one char per input char, so writing UTF-16 at the same
						// offset replaces exactly nChars units and never spills past the string.
						MemoryStream ms = new MemoryStream(metaData, 0, dataSize);
						ms.Seek(offset, SeekOrigin.Begin);
						BinaryWriter sw = new BinaryWriter(ms, Encoding.Unicode);
						sw.Write(encodedText.ToCharArray());
						ms.Seek(0, SeekOrigin.Begin);
						ms.Read(metaData, 0, dataSize);
					}
					if (!metaSelection.IsEmpty)
					{
						Size size = new Size(0, 0);
						Win32.GetTextExtentPoint32(metaHdc, encodedText.ToCharArray(), encodedText.Length, ref size);
						// The bounds are converted to hundredths of a millimetre like the
						// selection. The record counts as selected when more than 80% of its area
						// is inside: a 100x20 rectangle with a 90x20 overlap gives 0.9.
						Rectangle rect = new Rectangle(
							xto.rclBounds.left * 2540 / metaDpiX,
							xto.rclBounds.top * 2540 / metaDpiY,
							(xto.rclBounds.right - xto.rclBounds.left) * 2540 / metaDpiX,
							(size.Height) * 2540 / metaDpiY);
						Rectangle common = Rectangle.Intersect(rect, metaSelection);
						if (((float)(common.Width * common.Height))/(rect.Width * rect.Height) > 0.8)
						{
							AppendSelectedText(encodedText, rect);
							// Text color, background color and opaque mode are set just for this
							// record and then restored, so later records draw with the metafile's
							// own colors; the return stops a second play.
							uint ucrOldTextColor = Win32.SetTextColor(metaHdc, (uint)ColorTranslator.ToWin32(SelectForegroundColor));
							uint ucrOldBkColor = Win32.SetBkColor(metaHdc, (uint)ColorTranslator.ToWin32(SelectBackgroundColor));
							int iOldBkMode = Win32.SetBkMode(metaHdc, Win32.OPAQUE);
							fMetafile.PlayRecord(recordType, flags, dataSize, metaData);
							Win32.SetTextColor(metaHdc, ucrOldTextColor);
							Win32.SetBkColor(metaHdc, ucrOldBkColor);
							Win32.SetBkMode(metaHdc, iOldBkMode);
							return true;
						}
					}
					break;
				}
				case EmfPlusRecordType.EmfExtTextOutA:
				{
					// ANSI text is decoded only when a selection exists; its rectangle stays in
					// record units, and any overlap with the selection selects it.
					if (!metaSelection.IsEmpty)
					{
						Win32.EMREXTTEXTOUT xto = (Win32.EMREXTTEXTOUT)Marshal.PtrToStructure(data, typeof(Win32.EMREXTTEXTOUT));
						int offset = xto.emrtext.offString - Marshal.SizeOf(typeof(Win32.EMR));
						if (!RecordHolds(dataSize, offset, xto.emrtext.nChars))
						{
							break;
						}
						byte[] text = new byte[xto.emrtext.nChars];
						Marshal.Copy((IntPtr)((int)data + offset), text, 0, xto.emrtext.nChars);
						MemoryStream stream = new MemoryStream(text, 0, text.Length);
						string encodedText = StringTools.ReadAsciiString(stream, text.Length);
						Size size = new Size(0, 0);
						char[] ch = encodedText.ToCharArray();
						Win32.GetTextExtentPoint32(metaHdc, ch, ch.Length, ref size);
						Rectangle rect = new Rectangle(
							xto.rclBounds.left,
							xto.rclBounds.top,
							xto.rclBounds.right - xto.rclBounds.left,
							size.Height);
						if (rect.IntersectsWith(metaSelection))
						{
							AppendSelectedText(encodedText, rect);
							uint ucrOldTextColor = Win32.SetTextColor(metaHdc, (uint)ColorTranslator.ToWin32(SelectForegroundColor));
							uint ucrOldBkColor = Win32.SetBkColor(metaHdc, (uint)ColorTranslator.ToWin32(SelectBackgroundColor));
							int iOldBkMode = Win32.SetBkMode(metaHdc, Win32.OPAQUE);
							fMetafile.PlayRecord(recordType, flags, dataSize, metaData);
							Win32.SetTextColor(metaHdc, ucrOldTextColor);
							Win32.SetBkColor(metaHdc, ucrOldBkColor);
							Win32.SetBkMode(metaHdc, iOldBkMode);
							return true;
						}
					}
					break;
				}
				case EmfPlusRecordType.EmfSmallTextOut:
				{
					// Uses the same position, scale and alignment steps as the small-text case in
					// OnEnumMetafileForTerms, but selects on any overlap rather than an area
					// ratio.
					if (!metaSelection.IsEmpty)
					{
						Win32.ADJ_EMRSMALLTEXTOUTA xto = (Win32.ADJ_EMRSMALLTEXTOUTA)Marshal.PtrToStructure(data, typeof(Win32.ADJ_EMRSMALLTEXTOUTA));
						if (xto.nChars == 0)
						{
							return true;
						}
						int optionalRectOffset = 0;
						if ((xto.offString & Win32.ETO_NO_RECT) != Win32.ETO_NO_RECT)
						{
							// The size of ADJ_EMRSMALLTEXTOUTA structure when the
							// emrsmalltextout.rcl field is present is 16 byte bigger
							// than the one with emrsmalltextout.rcl missing.
							optionalRectOffset = 16; // bytes
						}
						string encodedText;
						if ((xto.offString & Win32.ETO_SMALL_CHARS) == Win32.ETO_SMALL_CHARS)
						{
							int offset = (int)Marshal.OffsetOf(xto.GetType(), "strTextPosition") + optionalRectOffset;
							if (!RecordHolds(dataSize, offset, xto.nChars))
							{
								break;
							}
							byte[] text = new byte[xto.nChars];
							Marshal.Copy((IntPtr)((int)data + offset), text, 0, xto.nChars);
							MemoryStream ms = new MemoryStream(text, 0, text.Length);
							encodedText = StringTools.ReadAsciiString(ms, text.Length);
						}
						else
						{
							int offset = (int)Marshal.OffsetOf(xto.GetType(), "strTextPosition") + optionalRectOffset;
							if (!RecordHolds(dataSize, offset, 2L * xto.nChars))
							{
								break;
							}
							char[] text = new char[xto.nChars];
							Marshal.Copy((IntPtr)((int)data + offset), text, 0, xto.nChars);
							encodedText = MapPdfChars(text, 0);
						}
						Point upperLeft = new Point(xto.x, xto.y);
						if (xto.x == 0 && xto.y == 0)
						{
							Win32.MoveToEx(metaHdc, 0, 0, ref upperLeft);
							Point moveBackZero = new Point(0, 0);
							Win32.MoveToEx(metaHdc, upperLeft.X, upperLeft.Y, ref moveBackZero);
							upperLeft.X += metaWindowOrg.X;
							upperLeft.Y += metaWindowOrg.Y;
							upperLeft.X += metaViewportOrg.X;
							upperLeft.Y += metaViewportOrg.Y;
						}
						double hundredth = 2540 / (double)metaDpiX;
						if (xto.exScale == 0)
						{
							xto.exScale = (float)hundredth;
						}
						if (xto.eyScale == 0)
						{
							xto.eyScale = (float)hundredth;
						}
						int rectLeft = (int)(xto.exScale * upperLeft.X / hundredth);
						int rectTop = (int)(xto.eyScale * upperLeft.Y / hundredth);
						int rectRight = (int)(xto.exScale * upperLeft.X / hundredth);
						int rectBottom = (int)(xto.eyScale * upperLeft.Y / hundredth);
						float magic = 1.0f;
						if (xto.exScale > 0)
						{
							magic = xto.exScale / 8.458333f;
						}
						Size size = new Size(0, 0);
						Win32.GetTextExtentPoint32(metaHdc, encodedText.ToCharArray(), encodedText.Length, ref size);
						size = new Size((int)(xto.exScale * size.Width / hundredth * magic), (int)(xto.eyScale * size.Height / hundredth * magic));
						
						int xLeftAlign = 0;
						int yBottomAlign = 0;
						int xRightAlign = 0;
						int yTopAlign = 0;
						uint maskMode = metaMaskTextAlignment & 0x6;
						uint maskVert = metaMaskTextAlignment & 0x18;

						// align mask against the draw ahead pointer
						// (0x6)
						switch (maskMode)
						{
							case Win32.TA_LEFT:
								xRightAlign += size.Width;
								break;
							case Win32.TA_RIGHT:
								xLeftAlign -= size.Width;
								break;
							case Win32.TA_CENTER:
								xLeftAlign -= (size.Width >> 1);
								xRightAlign += (size.Width) + xLeftAlign;
								break;
							case Win32.TA_UPDATECP:
								break;
						}

						// align mask against the given parameters
						// (0x18)
						switch (maskVert)
						{
							case Win32.TA_TOP:
								yBottomAlign += size.Height;
								break;
							case Win32.TA_BOTTOM:
								yTopAlign -= size.Height;
								break;
							case Win32.TA_BASELINE:
								Win32.TEXTMETRIC tm = new Win32.TEXTMETRIC();
								Win32.GetTextMetrics(metaHdc, ref tm);
								yTopAlign -= tm.tmAscent;
								yBottomAlign += tm.tmDescent;
								break;
						}

						rectLeft += xLeftAlign;
						rectRight += xRightAlign;
						rectTop += yTopAlign;
						rectBottom += yBottomAlign;

						Rectangle rect = new Rectangle(rectLeft, rectTop, rectRight - rectLeft, rectBottom - rectTop);
						if (rect.IntersectsWith(metaSelection))
						{
							AppendSelectedText(encodedText, rect);
							uint ucrOldTextColor = Win32.SetTextColor(metaHdc, (uint)ColorTranslator.ToWin32(SelectForegroundColor));
							uint ucrOldBkColor = Win32.SetBkColor(metaHdc, (uint)ColorTranslator.ToWin32(SelectBackgroundColor));
							int iOldBkMode = Win32.SetBkMode(metaHdc, Win32.OPAQUE);
							fMetafile.PlayRecord(recordType, flags, dataSize, metaData);
							Win32.SetTextColor(metaHdc, ucrOldTextColor);
							Win32.SetBkColor(metaHdc, ucrOldBkColor);
							Win32.SetBkMode(metaHdc, iOldBkMode);
							return true;
						}
					}
					break;
				}
				default:
					break;
			}

			// Default path: records not played by an earlier branch are played once with their
			// possibly rewritten bytes.
			fMetafile.PlayRecord(recordType, flags, dataSize, metaData);
			return true;
		}
		#endregion

		/// <summary>
		/// Linear search of s_AsciiMapToUnicodeTable, which must stay sorted by wcPdf ascending.
		/// Codes below the first entry return at once, and the loop stops at a match or at the
		/// first larger key: 145 becomes 8216, while 129 is not listed and comes back unchanged.
		/// </summary>
		private char MapPdfAsciiToUnicode(char wcPdf)
		{
			char wcUnicode = wcPdf;
			if (wcPdf >= s_AsciiMapToUnicodeTable[0].wcPdf)
			{
				foreach (PDF_ACSII_MAP_TO_UNICODE charMap in s_AsciiMapToUnicodeTable)
				{
					if (wcPdf == charMap.wcPdf)
					{
						wcUnicode = charMap.wcUnicode;
						break;
					}
					if (wcPdf < charMap.wcPdf)
					{
						break;
					}
				}
			}
			return wcUnicode;
		}

		private static char[] s_wAsciiTable = { ' ', '!', '\"', '#', '$', '%', '&', '\'',
									 '(', ')', '*', '+', ',', ' ', '-', '.', '/', '0', '1', '2', '3', '4', '5',
									 '6', '7', '8', '9', ':', ';', '<', '=', '>', '?', '@', 'A', 'B', 'C', 'D',
									 'E', 'F', 'G', 'H', 'I', 'J', 'K', 'L', 'M', 'N', 'O', 'P', 'Q', 'R', 'S',
									 'T', 'U', 'V', 'W', 'X', 'Y', 'Z', '[', '\\', ']', '^', '_', '`', 'a', 'b',
									 'c', 'd', 'e', 'f', 'g', 'h', 'i', 'j', 'k', 'l', 'm', 'n', 'o', 'p', 'q',
									 'r', 's', 't', 'u', 'v', 'w', 'x', 'y', 'z', '{', '|', '}', '~' };

		/// <summary>
		/// We don't have a real font on this system, lets try matching style and font name
		/// against the installed fonts on the system. If not found, fall back to the forced
		/// font name when the font swap level allows it.
		/// </summary>
		/// <param name="fontName">The font name from a print job</param>
		/// <param name="style">The set of flags that control how this font is stylized.</param>
		/// <returns></returns>
		private Win32.LOGFONT FindNearMatch(string fontName, FontStyle style)
		{
		   // only ignoring space and - by default
		   char[] charsToSkip = { ' ', '-' };
		   // Names are compared with spaces and hyphens removed and in lower case, so "Times-New
		   // Roman" matches "TimesNewRoman"; the first system font in enumeration order wins.
		   fontName = StringTools.StripChars(fontName, charsToSkip).ToLower(CultureInfo.InvariantCulture);
		   foreach (Win32.LOGFONT lf in sSystemFonts)
		   {
			  string sysFontName = StringTools.StripChars(lf.lfFaceName, charsToSkip).ToLower(CultureInfo.InvariantCulture);
			  if (fontName.Equals(sysFontName))
			  {
				 // we're done
				 return lf;
			  }
		   }
		   // At ForceReplace or above (by numeric enum value) it retries once with the forced
		   // name; the recursion stops because the second call's stripped name equals the forced
		   // name.
		   if ((int)fFsl >= (int)FontSwapLevel.ForceReplace)
		   {
			  string forceFontName = StringTools.StripChars(fForceFontName, charsToSkip).ToLower(CultureInfo.InvariantCulture);
			  if (!forceFontName.Equals(fontName))
			  {
				 // don't force the name, instead try to match the style mask.  (We don't know if they wanted the font name or not)
				 return FindNearMatch(fForceFontName, style);
			  }
		   }
		   // otherwise we've got nothing.
		   return new Win32.LOGFONT();
		}

		/// <summary>
		/// These fonts we're dealing with are not your typical "fonts".  They're really
		/// just glyph sets. In fact many "fonts" can share the exact same glyph set due to
		/// aliasing where a PDF font style is swapped out. This can break the beautification
		/// system out of the box, creating the Wierd MS Computer Man font, at the least.
		/// </summary>
		/// <param name="hdc">A handle to the current emf device context to create objects against.</param>
		private void BuildGlyphTable(IntPtr hdc)
		{
		}

		/// <summary>
		/// Wraps each entry, with the string key and byte array value, in a FontWrapper, in the
		/// SortedList's key order.
		/// </summary>
		public EmfImage(byte[] emfBytes, SortedList fonts)
		{
			fEmfBytes = emfBytes;
			fFonts = new ArrayList();
			foreach (DictionaryEntry font in fonts)
			{
				fFonts.Add(new FontWrapper((string)font.Key, (byte[])font.Value));
			}
		}

		/// <summary>
		/// Keeps the caller's list itself, so later changes to that list show through Fonts, Save
		/// and font registration.
		/// </summary>
		public EmfImage(byte[] emfBytes, ArrayList fonts)
		{
			fEmfBytes = emfBytes;
			fFonts = fonts;
		}

		/// <summary>
		/// Expects the reader on the emf element. It reads a "data" child as base64, with or
		/// without a "base64:" prefix, and collects every "font" inside "fonts"; other children are
		/// skipped. It leaves the reader past the end element and returns null when there is no
		/// data or the data is empty.
		/// </summary>
		public static EmfImage FromXml(XmlReader xml)
		{
			byte[] emfBytes = null;
			ArrayList fontList = new ArrayList();
			if (!xml.IsEmptyElement)
			{
				xml.Read();
				while (xml.NodeType != XmlNodeType.EndElement)
				{
					if (xml.NodeType == XmlNodeType.Element)
					{
						if (xml.Name == "data")
						{
							// ReadElementString moves past the element itself, so the loop needs
							// no separate Read here.
							string data = xml.ReadElementString();
							// Compares only the first 7 characters: "base64:AAAA" decodes "AAAA",
							// and text without the prefix is decoded whole.
							if (String.Compare(data, 0, "base64:", 0, 7) == 0)
							{
								emfBytes = Convert.FromBase64String(data.Substring(7));
							}
							else
							{
								emfBytes = Convert.FromBase64String(data);
							}
						}
						else if (xml.Name == "fonts")
						{
							if (!xml.IsEmptyElement)
							{
								xml.Read();
								while (xml.NodeType != XmlNodeType.EndElement)
								{
									if (xml.Name == "font")
									{
										fontList.Add(FontWrapper.FromXml(xml));
									}
									else
									{
										xml.Skip();
									}
								}
								// Consumes the end tag of fonts.
								xml.Read();
							}
						}
						else
						{
							xml.Skip();
						}
					}
					else
					{
						xml.Skip();
					}
				}
			}
			// Consumes the emf end tag, or the empty emf element itself.
			xml.Read();
			if ((emfBytes == null) || (emfBytes.Length == 0))
			{
				return null;
			}
			return new EmfImage(emfBytes, fontList);
		}

		/// <summary>
		/// Unregisters the embedded fonts and skips finalization; fRegistered goes back to false,
		/// so a later LoadImage call would register them again.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		//	Implementation of the Dispose pattern, as described here:
		//	http://msdn.microsoft.com/library/en-us/dv_vstechart/html/vbtchgarbagecollection.asp
		//
		protected virtual void Dispose(bool disposing)
		{
			if (fRegistered)
			{
				foreach (FontWrapper fw in fFonts)
				{
					fw.Unregister();
				}
				fRegistered = false;
			}
		}

		/// <summary>
		/// The finalizer runs the same unregistration when Dispose was never called.
		/// </summary>
		~EmfImage()
		{
			Dispose(false);
		}

		/// <summary>
		/// Writes data as plain base64 with no prefix, which FromXml accepts, and writes the fonts
		/// element only when there is at least one font.
		/// </summary>
		internal void Save(XmlWriter xml)
		{
			lock (this)
			{
				xml.WriteStartElement("emf");
				string data = Convert.ToBase64String(fEmfBytes);
				Element.WriteLongString(xml, "data", data);
				if (fFonts.Count > 0)
				{
					xml.WriteStartElement("fonts");
					foreach (FontWrapper fw in fFonts)
					{
						fw.Save(xml);
					}
					xml.WriteEndElement();
				}
				xml.WriteEndElement();
			}
		}

		/// <summary>
		/// Callers hold the lock. It resets the term list and shared state, then replays the
		/// metafile with OnEnumMetafileForTerms on a screen-compatible memory DC. When the image is
		/// not a metafile, or enumeration falls back to DrawImage, the list stays empty.
		/// </summary>
		private void LoadTerms()
		{
			fTermNRects = new ArrayList();
			LoadImage();
			if (fMetafile != null)
			{
				metaDpiX = (int)fMetafile.HorizontalResolution;
				metaDpiY = (int)fMetafile.VerticalResolution;
				metaWidth = fMetafile.Width;
				metaHeight = fMetafile.Height;
				metaMaskTextAlignment = 0;
				metaWindowExt = new Point(0, 0);
				metaWindowOrg = new Point(0, 0);
				metaViewportExt = new Point(0, 0);
				metaViewportOrg = new Point(0, 0);
				
				Graphics.EnumerateMetafileProc proc = 
					new Graphics.EnumerateMetafileProc(OnEnumMetafileForTerms);
				
				IntPtr globalDC = Win32.GetDC(IntPtr.Zero);
				metaHdc = Win32.CreateCompatibleDC(globalDC);
				// The screen DC is only a template for CreateCompatibleDC, so it is released at
				// once.
				Win32.ReleaseDC(IntPtr.Zero, globalDC);
				using (Graphics g = Graphics.FromHdc(metaHdc))
				{
					// libgdiplus can't enumerate a metafile's records: there it is drawn instead.
					try {
					g.EnumerateMetafile(
						fMetafile,
						new Point(0, 0),
						proc);
					} catch (NotImplementedException) { g.DrawImage(fMetafile, 0, 0); }
				}
				// The memory DC is deleted only after the using block has disposed the Graphics
				// built on it.
				Win32.DeleteDC(metaHdc);
			}
		}

		/// <summary>
		/// Size in hundredths of a millimetre: 960 pixels at 96 dpi gives 960*2540/96 = 25400.
		/// </summary>
		public int Width
		{
			get
			{
				int width;
				lock (this)
				{
					LoadImage();
					width = (int)(fImage.Width * 2540 /
						fImage.HorizontalResolution);
				}
				return width;
			}
		}

		public int Height
		{
			get
			{
				int height;
				lock (this)
				{
					LoadImage();
					height = (int)(fImage.Height * 2540 /
						fImage.VerticalResolution);
				}
				return height;
			}
		}

		/// <summary>
		/// Registers the embedded fonts before the first decode, then decodes once. The
		/// MemoryStream is left open because GDI+ needs the source stream for the lifetime of an
		/// image from Image.FromStream.
		/// </summary>
		private void LoadImage()
		{
			lock (this)
			{
				if (!fRegistered)
				{
					foreach (FontWrapper fw in fFonts)
					{
						fw.Register();
					}
					fRegistered = true;
				}
				if (fImage == null)
				{
					MemoryStream ms = new MemoryStream(fEmfBytes);
					fImage = System.Drawing.Image.FromStream(ms);
					fMetafile = fImage as Metafile;
				}
			}
		}

		/// <summary>
		/// Returns a shallow copy; the FontWrapper objects are shared.
		/// </summary>
		public ArrayList Fonts
		{
			get
			{
				ArrayList list;
				lock (this)
				{
					list = (ArrayList)fFonts.Clone();
				}
				return list;
			}
		}

		/// <summary>
		/// Extracts terms on first use and hands the enumerator an array snapshot, so later
		/// extraction does not affect it.
		/// </summary>
		public IBinderTermEnumerator GetTermEnumerator()
		{
			IBinderTermEnumerator enumerator;
			lock (this)
			{
				if (fTermNRects == null)
				{
					LoadTerms();
				}
				enumerator = new EmfImageTermEnumerator(
					fTermNRects.ToArray(typeof(TextAndRect)) as TextAndRect[]);
			}
			return enumerator;
		}

		public FontSwapLevel FontSwapLevel
		{
			get
			{
				FontSwapLevel level;
				lock (this)
				{
					level = fFsl;
				}
				return level;
			}
			set
			{
				lock (this)
				{
					fFsl = value;
				}
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public string ForceFontName
		{
			get
			{
				string fontName;
				lock (this)
				{
					fontName = fForceFontName;
				}
				return fontName;
			}
			set
			{
				lock (this)
				{
					fForceFontName = value;
				}
			}
		}

		/// <summary>
		/// Copies the offsets, so the caller can reuse its array; Draw paints them on the next
		/// call.
		/// </summary>
		public void HighlightTerms(int[] hitTermOffsets)
		{
			lock (this)
			{
				fHitTermOffsets = new int[hitTermOffsets.Length];
				hitTermOffsets.CopyTo(fHitTermOffsets, 0);
			}
		}
		/// <summary>
		/// Fills each hit term's rectangle with a translucent brush, scaling both axes by
		/// 2540/VerticalResolution (about 26.46 at 96 dpi). An offset outside fTermNRects makes the
		/// ArrayList indexer throw.
		/// </summary>
		private void DrawHighlights(Graphics graphics, int[] hitTermOffsets, Rectangle clipRectangle)
		{
			SolidBrush brush = new SolidBrush(Color.FromArgb(64, HighlightHitsColor));
			lock (this)
			{
				if (fTermNRects == null)
				{
					LoadTerms();
				}

				double imageScale = 2540f / fImage.VerticalResolution;
				foreach (int offset in hitTermOffsets)
				{
					TextAndRect tar = (TextAndRect)fTermNRects[offset];
					Rectangle rect = tar.Rect;
					Rectangle rect2 = new Rectangle(
													(int)(rect.X * imageScale),
													(int)(tar.Rect.Y * imageScale),
													(int)(tar.Rect.Width * imageScale),
													(int)(tar.Rect.Height * imageScale));
					graphics.FillRectangle(brush, rect2);
				}
			}
		}
		
		/// <summary>
		/// Replays the metafile with OnEnumMetafileBeautify on an offscreen memory DC just to
		/// collect the selected text. A rectangle whose top lies below the previous one's bottom
		/// starts a new line with CRLF; otherwise a space joins the two. With no metafile or no
		/// header seen, it returns empty text and no rectangles.
		/// </summary>
		public BinderSelectionInfo GetSelectionInfo(Point selectionStart, Point selectionEnd)
		{
			lock (this)
			{
				LoadImage();
				if (fMetafile != null)
				{
					/// ! These are for OnEnumMetafileBeautify and
					///	OnEnumMetafileForTerms.  Unfortunatley The
					///	Graphics.EnumerateMetafile() interface does
					///	not account for the user data we send down in PlayRecord, we must
					///	use a global context per this one object.  Be careful!

					metaFontSwapped = false;
					metaHandleSwapList.Clear();
					metaDpiX = (int)fMetafile.HorizontalResolution;
					metaDpiY = (int)fMetafile.VerticalResolution;
					metaWidth = fMetafile.Width;
					metaHeight = fMetafile.Height;
					metaMaskTextAlignment = 0;
					metaWindowExt = new Point(0, 0);
					metaWindowOrg = new Point(0, 0);
					metaViewportExt = new Point(0, 0);
					metaViewportOrg = new Point(0, 0);
					// Min and max make the rectangle positive for a drag in any direction: start
					// (50,80) and end (10,20) give (10,20)-(50,80).
					metaSelection = Rectangle.FromLTRB(
						Math.Min(selectionStart.X, selectionEnd.X),
						Math.Min(selectionStart.Y, selectionEnd.Y),
						Math.Max(selectionStart.X, selectionEnd.X),
						Math.Max(selectionStart.Y, selectionEnd.Y));

					Graphics.EnumerateMetafileProc proc =
						new Graphics.EnumerateMetafileProc(OnEnumMetafileBeautify);
					
					IntPtr globalDC = Win32.GetDC(IntPtr.Zero);
					metaHdc = Win32.CreateCompatibleDC(globalDC);
					Win32.ReleaseDC(IntPtr.Zero, globalDC);
					Graphics g = Graphics.FromHdc(metaHdc);
					try {
					g.EnumerateMetafile(
						fMetafile,
						new Point(0, 0),
						new Rectangle(0, 0, fMetafile.Width, fMetafile.Height),
						GraphicsUnit.Pixel,
						proc);
					} catch (NotImplementedException) { g.DrawImage(fMetafile, 0, 0); }
					Win32.DeleteDC(metaHdc);

					// Null only when no pass has ever seen an EmfHeader record.
					if (metaRectAndText != null) {
						StringBuilder text = new StringBuilder();
						Rectangle[] rects = new Rectangle[metaRectAndText.Count];
						Rectangle last = Rectangle.Empty;
						for (int i = 0; i < metaRectAndText.Count; i++)
						{
							TextAndRect tar = (TextAndRect)metaRectAndText[i];
							if (text.Length > 0)
							{
								if (tar.Rect.Y > last.Bottom)
								{
									text.Append("\r\n");
								}
								else
								{
									text.Append(" ");
								}
								text.Append(tar.Text);
							}
							else
							{
								text.Append(tar.Text);
							}
							rects[i] = tar.Rect;
							last = tar.Rect;
						}
						return new BinderSelectionInfo(text.ToString(), rects);
					}
				}
			}
			return new BinderSelectionInfo(string.Empty, new Rectangle[0]);
		}
		#endregion
		#region Structure for the mapping table from Pdf ascii values to Unicode.
		/// <summary>
		/// Packed pair of UTF-16 values, a source code and its replacement.
		/// </summary>
		[StructLayout(LayoutKind.Sequential, Pack=1, CharSet=CharSet.Unicode)]
		private struct PDF_ACSII_MAP_TO_UNICODE
		{
			public char wcPdf;
			public char wcUnicode;
			public PDF_ACSII_MAP_TO_UNICODE(int pdf, int unicode)
			{
				this.wcPdf = (char)pdf;
				this.wcUnicode = (char)unicode;
			}
		}
		#endregion
		#region Define mapping table from Pdf ascii values to Unicode.
		/// <summary>
		/// Must stay sorted by wcPdf ascending for the early exit in MapPdfAsciiToUnicode; several
		/// codes map to the same target.
		/// </summary>
		static private PDF_ACSII_MAP_TO_UNICODE[] s_AsciiMapToUnicodeTable =
			{
				new PDF_ACSII_MAP_TO_UNICODE(  128, 8364),//0x20ac
				new PDF_ACSII_MAP_TO_UNICODE(  130, 8218),//0x201a
				new PDF_ACSII_MAP_TO_UNICODE(  131,  402),//0x0192
				new PDF_ACSII_MAP_TO_UNICODE(  132, 8222),//0x201e
				new PDF_ACSII_MAP_TO_UNICODE(  133, 8230),//0x2026
				new PDF_ACSII_MAP_TO_UNICODE(  134, 8224),//0x2020
				new PDF_ACSII_MAP_TO_UNICODE(  135, 8225),//0x2021
				new PDF_ACSII_MAP_TO_UNICODE(  136,  710),//0x02c6
				new PDF_ACSII_MAP_TO_UNICODE(  137, 8240),//0x2030
				new PDF_ACSII_MAP_TO_UNICODE(  138,  352),//0x0160
				new PDF_ACSII_MAP_TO_UNICODE(  139, 8249),//0x2039
				new PDF_ACSII_MAP_TO_UNICODE(  140,  338),//0x0152
				new PDF_ACSII_MAP_TO_UNICODE(  141, 8220),//0x201c
				new PDF_ACSII_MAP_TO_UNICODE(  142, 8221),//0x201d
				new PDF_ACSII_MAP_TO_UNICODE(  144, 8217),//0x2019
				new PDF_ACSII_MAP_TO_UNICODE(  145, 8216),//0x2018
				new PDF_ACSII_MAP_TO_UNICODE(  146, 8217),//0x2019
				new PDF_ACSII_MAP_TO_UNICODE(  147, 8220),//0x201c
				new PDF_ACSII_MAP_TO_UNICODE(  148, 8221),//0x201d
				new PDF_ACSII_MAP_TO_UNICODE(  149, 8226),//0x2022
				new PDF_ACSII_MAP_TO_UNICODE(  150, 8211),//0x2013
				new PDF_ACSII_MAP_TO_UNICODE(  151, 8212),//0x2014
				new PDF_ACSII_MAP_TO_UNICODE(  152,  732),//0x02dc
				new PDF_ACSII_MAP_TO_UNICODE(  153, 8482),//0x2122
				new PDF_ACSII_MAP_TO_UNICODE(  154,  353),//0x0161
				new PDF_ACSII_MAP_TO_UNICODE(  155, 8250),//0x203a
				new PDF_ACSII_MAP_TO_UNICODE(  156,  339),//0x0153
				new PDF_ACSII_MAP_TO_UNICODE(  158,  382),//0x017e
				new PDF_ACSII_MAP_TO_UNICODE(  159,  376),//0x0178
				new PDF_ACSII_MAP_TO_UNICODE(  165, 8226),//0x2022
				new PDF_ACSII_MAP_TO_UNICODE(  170, 8482),//0x2122	Trademark sign.
				new PDF_ACSII_MAP_TO_UNICODE(  173, 8800),//0x2260	Not equal to.
				new PDF_ACSII_MAP_TO_UNICODE(  176, 8734),//0x221e	Infinity.
				new PDF_ACSII_MAP_TO_UNICODE(  178, 8804),//0x2264	Less-than or equal to.
				new PDF_ACSII_MAP_TO_UNICODE(  179, 8805),//0x2265	Greater-than or equal to.
				new PDF_ACSII_MAP_TO_UNICODE(  182, 8706),//0x2202	Partial differential.
				new PDF_ACSII_MAP_TO_UNICODE(  183, 8721),//0x2211	N-array summation.
				new PDF_ACSII_MAP_TO_UNICODE(  184, 8719),//0x220f	N-ary product.
				new PDF_ACSII_MAP_TO_UNICODE(  186, 8747),//0x222b	Integral.
				new PDF_ACSII_MAP_TO_UNICODE(  195, 8730),//0x221a	Square root.
				new PDF_ACSII_MAP_TO_UNICODE(  197, 8776),//0x2248	Approximate.
				new PDF_ACSII_MAP_TO_UNICODE(  198, 8710),//0x2206	Delta or increment.
				new PDF_ACSII_MAP_TO_UNICODE(  201, 8230),//0x2026	Horizontal ellipses.
				new PDF_ACSII_MAP_TO_UNICODE(  204,   45),//0x002d	Hyphen-minus.
				new PDF_ACSII_MAP_TO_UNICODE(  207,   46),//0x002e	Full stop.
				new PDF_ACSII_MAP_TO_UNICODE(  208, 8211),//0x2013	En dash.
				new PDF_ACSII_MAP_TO_UNICODE(  209, 8212),//0x2014	Em dash.
				new PDF_ACSII_MAP_TO_UNICODE(  210, 8220),//0x201c	Left double quote.
				new PDF_ACSII_MAP_TO_UNICODE(  211, 8221),//0x201d	Right double quote.
				new PDF_ACSII_MAP_TO_UNICODE(  212, 8216),//0x2018	Left single quote.
				new PDF_ACSII_MAP_TO_UNICODE(  213, 8217),//0x2019	Right single quote.
				new PDF_ACSII_MAP_TO_UNICODE(  214,  247),//0x00f7	Division sign.
				new PDF_ACSII_MAP_TO_UNICODE(  215, 9674),//0x25ca	Lozenge.
				new PDF_ACSII_MAP_TO_UNICODE(  218, 8260),//0x2044	Fraction slash.
				new PDF_ACSII_MAP_TO_UNICODE(  219, 8364),//0x20ac	Euro sign.
				new PDF_ACSII_MAP_TO_UNICODE(  220, 8249),//0x2039	Left single angle quote.
				new PDF_ACSII_MAP_TO_UNICODE(  221, 8250),//0x203a	Right single angle quote.
				new PDF_ACSII_MAP_TO_UNICODE(  222, 61441),//0xf001	Private reserved.
				new PDF_ACSII_MAP_TO_UNICODE(  223, 61442),//0xf002	Private reserved.
				new PDF_ACSII_MAP_TO_UNICODE(  225, 8729),//0x2219	Bullet operator.
				};
		#endregion

		#region MapPdfChars
		/// <summary>
		/// Picks one mode from the first character and the options. If pStr[0] is in 0xF000-0xF200,
		/// 0xF020 becomes a space, every other char in that range becomes 0xF120 minus the char
		/// (0xF100 gives 0x20), and each result goes through the table. With option bit 0x10 set,
		/// each char gets 28 added (37 becomes 65) and skips the table. Otherwise each char only
		/// goes through the table. The output always has the input's length.
		/// </summary>
		private string MapPdfChars(char[] pStr, uint fOptions)
		{
			if (pStr.Length == 0)
			{
				return string.Empty;
			}

			StringBuilder wts = new StringBuilder("");
			char fc = pStr[0];
			if (fc >= 0xF000 && fc <= 0xF200)
			{
				foreach (char c in pStr)
				{
					char wc = c;
					if (c >= 0xF000 && c <= 0xF200)
					{
						if (c == 0xF020)
						{
							wc = ' ';
						}
						else
						{
							wc = (char)(0xF120 - c);
						}
					}
					// map unicode (Arial to a pdf char set) to a real unicode, not special PDF unicode.
					wc = MapPdfAsciiToUnicode(wc);
					wts.Append(wc);
				}
			}
			else if ((fOptions & 0x10) == 0x10)
			{
				foreach (char c in pStr)
				{
					wts.Append((char)(c + 28));
				}
			}
			else
			{
				foreach (char c in pStr)
				{
					char wc = MapPdfAsciiToUnicode(c);
					wts.Append(wc);
				}
			}
			return wts.ToString();
		}
		#endregion

		/// <summary>
		/// Replays the metafile through OnEnumMetafileBeautify into a destination sized in
		/// hundredths of a millimetre, which overwrites the clipRectangle argument; then it paints
		/// hit highlights over it. A non-metafile image is simply drawn at that size. Unlike most
		/// members it takes no lock, though LoadImage does.
		/// </summary>
		public void Draw(Graphics graphics, Rectangle clipRectangle, Point selectionStart, Point selectionEnd)
		{
			graphics.TextRenderingHint = TextRenderingHint.AntiAlias;
			LoadImage();
			if (fMetafile != null)
			{
				/// ! These are for OnEnumMetafileForTerms and
				///	OnEnumMetafileBeautify.  Unfortunatley The
				///	Graphics.EnumerateMetafile() interface does
				///	not account for the user data we send down in PlayRecord, we must
				///	use a global context per this one object.  Be careful!

				metaFontSwapped = false;
				metaHandleSwapList.Clear();
				// The HDC is released at once, but its value stays in metaHdc and the callback's
				// GDI calls use it during the enumeration.
				metaHdc = graphics.GetHdc();
				graphics.ReleaseHdc(metaHdc);
				metaDpiX = (int)fMetafile.HorizontalResolution;
				metaDpiY = (int)fMetafile.VerticalResolution;
				metaWidth = fMetafile.Width;
				metaHeight = fMetafile.Height;
				metaMaskTextAlignment = 0;
				metaWindowExt = new Point(0, 0);
				metaWindowOrg = new Point(0, 0);
				metaViewportExt = new Point(0, 0);
				metaViewportOrg = new Point(0, 0);
				metaSelection = Rectangle.FromLTRB(
					Math.Min(selectionStart.X, selectionEnd.X),
					Math.Min(selectionStart.Y, selectionEnd.Y),
					Math.Max(selectionStart.X, selectionEnd.X),
					Math.Max(selectionStart.Y, selectionEnd.Y));

				// The source rectangle is in metafile pixels (GraphicsUnit.Pixel), and the
				// destination is that size converted to hundredths of a millimetre.
				Rectangle srcRect = new Rectangle(0, 0, fMetafile.Width, fMetafile.Height);
				clipRectangle = new Rectangle(0, 0,
					fMetafile.Width * 2540 / (int)fMetafile.HorizontalResolution,
					fMetafile.Height * 2540 / (int)fMetafile.VerticalResolution);
				Graphics.EnumerateMetafileProc proc =
					new Graphics.EnumerateMetafileProc(OnEnumMetafileBeautify);
				try {
				graphics.EnumerateMetafile(fMetafile, clipRectangle, srcRect, GraphicsUnit.Pixel, proc);
				} catch (NotImplementedException) { graphics.DrawImage(fMetafile, clipRectangle); }
				// Highlights are painted after the replay so they lie over the text.
				if (fHitTermOffsets.Length > 0)
				{
					DrawHighlights(graphics, fHitTermOffsets, clipRectangle);
				}
			}
			else
			{
				Rectangle destRectangle = new Rectangle(0, 0,
					fImage.Width*2540/(int)fImage.HorizontalResolution,
					fImage.Height*2540/(int)fImage.VerticalResolution);
				graphics.DrawImage(fImage, destRectangle);
			}
		}
	}
}
