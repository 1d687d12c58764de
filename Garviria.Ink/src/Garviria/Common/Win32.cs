using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Garviria.Common
{
	/// <summary>
	/// The GDI and user32 calls of the part, in managed form over System.Drawing. Device contexts
	/// are the handles Graphics.GetHdc gives (so Graphics.FromHdc works on them); fonts, pens,
	/// brushes and the state of each device context are kept here. Memory device contexts draw
	/// into a canvas bitmap that is copied to and from the bitmap selected into them.
	/// </summary>
	public static class Win32
	{
		#region Constants

		public const int TRANSPARENT = 1;
		public const int OPAQUE = 2;

		public const int TA_NOUPDATECP = 0;
		public const int TA_UPDATECP = 1;
		public const int TA_LEFT = 0;
		public const int TA_RIGHT = 2;
		public const int TA_CENTER = 6;
		public const int TA_TOP = 0;
		public const int TA_BOTTOM = 8;
		public const int TA_BASELINE = 24;

		public const int ETO_OPAQUE = 0x0002;
		public const int ETO_CLIPPED = 0x0004;
		public const int ETO_NO_RECT = 0x0100;
		public const int ETO_SMALL_CHARS = 0x0200;

		public const int PATCOPY = 0x00F00021;
		public const int PS_SOLID = 0;
		public const int R2_NOT = 6;
		public const int R2_COPYPEN = 13;
		public const int GM_COMPATIBLE = 1;
		public const int GM_ADVANCED = 2;
		public const int LOGPIXELSX = 88;
		public const int LOGPIXELSY = 90;
		public const int SM_CXBORDER = 5;
		public const int FW_NORMAL = 400;
		public const int FW_BOLD = 700;
		public const byte DEFAULT_CHARSET = 1;

		public const int SIF_RANGE = 0x1;
		public const int SIF_PAGE = 0x2;
		public const int SIF_POS = 0x4;
		public const int SIF_TRACKPOS = 0x10;
		public const int WM_HSCROLL = 0x0114;
		public const int WM_VSCROLL = 0x0115;

		#endregion

		#region Structures

		[StructLayout(LayoutKind.Sequential)]
		public struct RECT
		{
			public int left;
			public int top;
			public int right;
			public int bottom;

			public RECT(int left, int top, int right, int bottom)
			{
				this.left = left;
				this.top = top;
				this.right = right;
				this.bottom = bottom;
			}
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct POINT
		{
			public int x;
			public int y;

			public POINT(int x, int y)
			{
				this.x = x;
				this.y = y;
			}
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct SIZE
		{
			public int cx;
			public int cy;
		}

		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
		public struct TEXTMETRIC
		{
			public int tmHeight;
			public int tmAscent;
			public int tmDescent;
			public int tmInternalLeading;
			public int tmExternalLeading;
			public int tmAveCharWidth;
			public int tmMaxCharWidth;
			public int tmWeight;
			public int tmOverhang;
			public int tmDigitizedAspectX;
			public int tmDigitizedAspectY;
			public char tmFirstChar;
			public char tmLastChar;
			public char tmDefaultChar;
			public char tmBreakChar;
			public byte tmItalic;
			public byte tmUnderlined;
			public byte tmStruckOut;
			public byte tmPitchAndFamily;
			public byte tmCharSet;
		}

		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
		public struct NEWTEXTMETRIC
		{
			public int tmHeight;
			public int tmAscent;
			public int tmDescent;
			public int tmInternalLeading;
			public int tmExternalLeading;
			public int tmAveCharWidth;
			public int tmMaxCharWidth;
			public int tmWeight;
			public int tmOverhang;
			public int tmDigitizedAspectX;
			public int tmDigitizedAspectY;
			public char tmFirstChar;
			public char tmLastChar;
			public char tmDefaultChar;
			public char tmBreakChar;
			public byte tmItalic;
			public byte tmUnderlined;
			public byte tmStruckOut;
			public byte tmPitchAndFamily;
			public byte tmCharSet;
			public int ntmFlags;
			public int ntmSizeEM;
			public int ntmCellHeight;
			public int ntmAvgWidth;
		}

		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
		public struct LOGFONT
		{
			public int lfHeight;
			public int lfWidth;
			public int lfEscapement;
			public int lfOrientation;
			public int lfWeight;
			public byte lfItalic;
			public byte lfUnderline;
			public byte lfStrikeOut;
			public byte lfCharSet;
			public byte lfOutPrecision;
			public byte lfClipPrecision;
			public byte lfQuality;
			public byte lfPitchAndFamily;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 32)]
			public string lfFaceName;
		}

		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
		public struct ENUMLOGFONTEX
		{
			public LOGFONT elfLogFont;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 64)]
			public string elfFullName;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 32)]
			public string elfStyle;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 32)]
			public string elfScript;
		}

		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
		public struct EXTLOGFONTW
		{
			public LOGFONT elfLogFont;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 64)]
			public string elfFullName;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 32)]
			public string elfStyle;
			public int elfVersion;
			public int elfStyleSize;
			public int elfMatch;
			public int elfReserved;
			public int elfVendorId;
			public int elfCulture;
			[MarshalAs(UnmanagedType.ByValArray, SizeConst = 10)]
			public byte[] elfPanose;
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct XFORM
		{
			public float eM11;
			public float eM12;
			public float eM21;
			public float eM22;
			public float eDx;
			public float eDy;
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct SCROLLINFO
		{
			public uint cbSize;
			public uint fMask;
			public int nMin;
			public int nMax;
			public uint nPage;
			public int nPos;
			public int nTrackPos;
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct EMR
		{
			public int iType;
			public int nSize;
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct EMRTEXT
		{
			public POINT ptlReference;
			public int nChars;
			public int offString;
			public uint fOptions;
			public RECT rcl;
			public int offDx;
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct EMREXTTEXTOUT
		{
			public EMR emr;
			public RECT rclBounds;
			public int iGraphicsMode;
			public float exScale;
			public float eyScale;
			public EMRTEXT emrtext;
		}

		/// <summary>
		/// The small text-out record as it is laid out in the file: offString holds the options.
		/// </summary>
		[StructLayout(LayoutKind.Sequential)]
		public struct ADJ_EMRSMALLTEXTOUTA
		{
			public EMR emr;
			public int x;
			public int y;
			public int nChars;
			public int offString;
			public int iGraphicsMode;
			public float exScale;
			public float eyScale;
		}

		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
		public struct EMREXTCREATEFONTINDIRECT
		{
			public EMR emr;
			public int ihFont;
			public EXTLOGFONTW elfw;
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct EMRSELECTOBJECT
		{
			public EMR emr;
			public int ihObject;
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct EMRSETTEXTALIGN
		{
			public EMR emr;
			public uint iMode;
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct EMRSETWINDOWORGEX
		{
			public EMR emr;
			public int x;
			public int y;
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct EMRSETVIEWPORTORGEX
		{
			public EMR emr;
			public int x;
			public int y;
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct EMRSETWINDOWEXTEX
		{
			public EMR emr;
			public int width;
			public int height;
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct EMRSETVIEWPORTEXTEX
		{
			public EMR emr;
			public int width;
			public int height;
		}

		public delegate int EnumFontFamiliesExProc(IntPtr lpelfe, IntPtr lpntme, int FontType, IntPtr lParam);

		#endregion

		#region Object table

		/// <summary>
		/// The state of one device context.
		/// </summary>
		private class DC : ICloneable
		{
			public IntPtr Font;
			public IntPtr Brush;
			public IntPtr Pen;
			public IntPtr Bitmap;
			public int TextColor;
			public int BkColor = 0xFFFFFF;
			public int BkMode = OPAQUE;
			public int TextAlign;
			public int Rop2 = R2_COPYPEN;
			public Point Position;
			public Rectangle Clip = Rectangle.Empty;
			public Matrix Transform;
			public Stack Saved;
			// Memory and screen contexts made here.
			public Graphics Owner;
			public Bitmap Canvas;

			public object Clone()
			{
				return MemberwiseClone();
			}
		}

		private class PenInfo
		{
			public int Width;
			public int Color;
		}

		private class BrushInfo
		{
			public int Color;
		}

		private static Hashtable sObjects = new Hashtable();
		private static Hashtable sDCs = new Hashtable();
		private static Hashtable sScrollInfos = new Hashtable();
		private static Hashtable sScrollBars = new Hashtable();
		private static int sNextHandle = 0x10000;
		private static Graphics sMeasure = Graphics.FromImage(new Bitmap(1, 1));
		private static IntPtr sStockFont;
		private static IntPtr sStockBitmap;
		// The size of the bitmap made last on the thread, which a memory context made next can hold.
		[ThreadStatic]
		private static Size sLastBitmap;
		private static FieldInfo sNativeImage = typeof(Image).GetField("nativeObject", BindingFlags.Instance | BindingFlags.NonPublic);

		static Win32()
		{
			sStockFont = NewHandle(SystemFonts.DefaultFont);
			sStockBitmap = NewHandle(new Bitmap(1, 1));
		}

		private static IntPtr NewHandle(object o)
		{
			lock (sObjects)
			{
				IntPtr handle = (IntPtr)sNextHandle;
				sNextHandle += 4;
				sObjects[handle] = o;
				return handle;
			}
		}

		private static DC GetState(IntPtr hdc)
		{
			lock (sDCs)
			{
				DC dc = sDCs[hdc] as DC;
				if (dc == null)
				{
					dc = new DC();
					dc.Font = sStockFont;
					sDCs[hdc] = dc;
				}
				return dc;
			}
		}

		private static Font GetFont(DC dc)
		{
			Font font = sObjects[dc.Font] as Font;
			return font != null ? font : SystemFonts.DefaultFont;
		}

		private static Color ToColor(int colorref)
		{
			return Color.FromArgb(colorref & 0xFF, (colorref >> 8) & 0xFF, (colorref >> 16) & 0xFF);
		}

		/// <summary>
		/// A graphics that draws on the device context, with its clip and world transform.
		/// </summary>
		private static Graphics Open(IntPtr hdc, DC dc)
		{
			Graphics g = Graphics.FromHdc(hdc);
			g.PageUnit = GraphicsUnit.Pixel;
			g.ResetTransform();
			if (dc.Transform != null)
				g.Transform = dc.Transform;
			if (!dc.Clip.IsEmpty)
				g.SetClip(dc.Clip);
			return g;
		}

		#endregion

		#region Device contexts

		public static IntPtr GetDC(IntPtr hWnd)
		{
			return MakeDC(new Bitmap(1, 1));
		}

		public static int ReleaseDC(IntPtr hWnd, IntPtr hDC)
		{
			return DeleteDC(hDC) ? 1 : 0;
		}

		/// <summary>
		/// A memory device context: its canvas holds the screen, a page at its size (2048 pixels
		/// a side) and the bitmap made last on this thread since the last context, so any bitmap up
		/// to that size can be selected into it.
		/// </summary>
		public static IntPtr CreateCompatibleDC(IntPtr hdc)
		{
			Rectangle screen = Screen.PrimaryScreen != null ? Screen.PrimaryScreen.Bounds : new Rectangle(0, 0, 1024, 768);
			Size last = sLastBitmap;
			sLastBitmap = Size.Empty;
			return MakeDC(new Bitmap(Math.Max(Math.Max(screen.Width, 2048), last.Width),
				Math.Max(Math.Max(screen.Height, 2048), last.Height), PixelFormat.Format32bppArgb));
		}

		private static IntPtr MakeDC(Bitmap canvas)
		{
			Graphics g = Graphics.FromImage(canvas);
			IntPtr hdc = g.GetHdc();
			// A graphics whose device context is out can't be disposed by its finalizer.
			GC.SuppressFinalize(g);
			DC dc = GetState(hdc);
			dc.Owner = g;
			dc.Canvas = canvas;
			dc.Bitmap = sStockBitmap;
			return hdc;
		}

		public static bool DeleteDC(IntPtr hdc)
		{
			DC dc;
			lock (sDCs)
			{
				dc = sDCs[hdc] as DC;
				sDCs.Remove(hdc);
			}
			if (dc == null || dc.Owner == null)
				return false;
			Flush(dc);
			dc.Owner.ReleaseHdc(hdc);
			dc.Owner.Dispose();
			dc.Canvas.Dispose();
			return true;
		}

		public static int SaveDC(IntPtr hdc)
		{
			DC dc = GetState(hdc);
			if (dc.Saved == null)
				dc.Saved = new Stack();
			DC copy = (DC)dc.Clone();
			copy.Saved = null;
			dc.Saved.Push(copy);
			return dc.Saved.Count;
		}

		public static bool RestoreDC(IntPtr hdc, int nSavedDC)
		{
			DC dc = GetState(hdc);
			if (dc.Saved == null || dc.Saved.Count == 0)
				return false;
			DC saved = (DC)dc.Saved.Pop();
			dc.Font = saved.Font;
			dc.Brush = saved.Brush;
			dc.Pen = saved.Pen;
			dc.TextColor = saved.TextColor;
			dc.BkColor = saved.BkColor;
			dc.BkMode = saved.BkMode;
			dc.TextAlign = saved.TextAlign;
			dc.Rop2 = saved.Rop2;
			dc.Position = saved.Position;
			dc.Clip = saved.Clip;
			dc.Transform = saved.Transform;
			return true;
		}

		public static int GetDeviceCaps(IntPtr hdc, int nIndex)
		{
			switch (nIndex)
			{
				case LOGPIXELSX: return (int)sMeasure.DpiX;
				case LOGPIXELSY: return (int)sMeasure.DpiY;
				case 8: return Screen.PrimaryScreen.Bounds.Width;	// HORZRES
				case 10: return Screen.PrimaryScreen.Bounds.Height;	// VERTRES
				case 12: return 32;									// BITSPIXEL
				case 4: return Screen.PrimaryScreen.Bounds.Width * 254 / (int)sMeasure.DpiX / 10;	// HORZSIZE
				case 6: return Screen.PrimaryScreen.Bounds.Height * 254 / (int)sMeasure.DpiY / 10;	// VERTSIZE
			}
			return 0;
		}

		public static int SetGraphicsMode(IntPtr hdc, int iMode)
		{
			return GM_COMPATIBLE;
		}

		public static bool SetWorldTransform(IntPtr hdc, ref XFORM lpXform)
		{
			GetState(hdc).Transform = new Matrix(lpXform.eM11, lpXform.eM12, lpXform.eM21, lpXform.eM22, lpXform.eDx, lpXform.eDy);
			return true;
		}

		public static int IntersectClipRect(IntPtr hdc, int left, int top, int right, int bottom)
		{
			DC dc = GetState(hdc);
			Rectangle r = Rectangle.FromLTRB(left, top, right, bottom);
			dc.Clip = dc.Clip.IsEmpty ? r : Rectangle.Intersect(dc.Clip, r);
			return dc.Clip.IsEmpty ? 1 : 2;
		}

		public static bool GdiFlush()
		{
			return true;
		}

		#endregion

		#region Objects

		public static IntPtr CreateFontIndirect(ref LOGFONT lf)
		{
			FontStyle style = FontStyle.Regular;
			if (lf.lfWeight >= 600) style |= FontStyle.Bold;
			if (lf.lfItalic != 0) style |= FontStyle.Italic;
			if (lf.lfUnderline != 0) style |= FontStyle.Underline;
			if (lf.lfStrikeOut != 0) style |= FontStyle.Strikeout;
			// A negative height is the character height, a positive one the cell height.
			float size = Math.Max(1, Math.Abs(lf.lfHeight));
			if (lf.lfHeight > 0)
			{
				using (Font probe = new Font(lf.lfFaceName == null || lf.lfFaceName.Length == 0 ? "Arial" : lf.lfFaceName, 100, style, GraphicsUnit.Pixel))
				{
					FontFamily f = probe.FontFamily;
					float cell = f.GetCellAscent(probe.Style) + f.GetCellDescent(probe.Style);
					size = size * f.GetEmHeight(probe.Style) / cell;
				}
			}
			Font font;
			try
			{
				font = new Font(lf.lfFaceName == null || lf.lfFaceName.Length == 0 ? "Arial" : lf.lfFaceName, size, style, GraphicsUnit.Pixel);
			}
			catch (ArgumentException)
			{
				font = new Font(FontFamily.GenericSansSerif, size, style, GraphicsUnit.Pixel);
			}
			return NewHandle(font);
		}

		public static IntPtr CreateSolidBrush(uint crColor)
		{
			BrushInfo brush = new BrushInfo();
			brush.Color = (int)crColor;
			return NewHandle(brush);
		}

		public static IntPtr CreatePen(int fnPenStyle, int nWidth, uint crColor)
		{
			PenInfo pen = new PenInfo();
			pen.Width = nWidth;
			pen.Color = (int)crColor;
			return NewHandle(pen);
		}

		/// <summary>
		/// A bitmap handle that Image.FromHbitmap accepts: the native image of a new bitmap.
		/// </summary>
		public static IntPtr CreateCompatibleBitmap(IntPtr hdc, int nWidth, int nHeight)
		{
			Bitmap bitmap = new Bitmap(Math.Max(1, nWidth), Math.Max(1, nHeight), PixelFormat.Format32bppArgb);
			sLastBitmap = bitmap.Size;
			IntPtr handle = sNativeImage != null ? (IntPtr)sNativeImage.GetValue(bitmap) : IntPtr.Zero;
			if (handle == IntPtr.Zero)
				return NewHandle(bitmap);
			lock (sObjects)
				sObjects[handle] = bitmap;
			return handle;
		}

		public static IntPtr SelectObject(IntPtr hdc, IntPtr hgdiobj)
		{
			DC dc = GetState(hdc);
			object o = sObjects[hgdiobj];
			IntPtr old = IntPtr.Zero;
			if (o is Font)
			{
				old = dc.Font;
				dc.Font = hgdiobj;
			}
			else if (o is BrushInfo)
			{
				old = dc.Brush;
				dc.Brush = hgdiobj;
			}
			else if (o is PenInfo)
			{
				old = dc.Pen;
				dc.Pen = hgdiobj;
			}
			else if (o is Bitmap)
			{
				old = dc.Bitmap;
				if (dc.Canvas != null)
				{
					Flush(dc);
					using (Graphics g = Graphics.FromImage(dc.Canvas))
					{
						g.CompositingMode = CompositingMode.SourceCopy;
						g.DrawImage((Bitmap)o, 0, 0, ((Bitmap)o).Width, ((Bitmap)o).Height);
					}
				}
				dc.Bitmap = hgdiobj;
			}
			return old;
		}

		/// <summary>
		/// Copies what was drawn on a memory context's canvas into its selected bitmap.
		/// </summary>
		private static void Flush(DC dc)
		{
			Bitmap selected = sObjects[dc.Bitmap] as Bitmap;
			if (dc.Canvas == null || selected == null || dc.Bitmap == sStockBitmap)
				return;
			using (Graphics g = Graphics.FromImage(selected))
			{
				g.CompositingMode = CompositingMode.SourceCopy;
				Rectangle r = new Rectangle(0, 0, selected.Width, selected.Height);
				g.DrawImage(dc.Canvas, r, r, GraphicsUnit.Pixel);
			}
		}

		public static bool DeleteObject(IntPtr hObject)
		{
			if (hObject == sStockFont || hObject == sStockBitmap)
				return true;
			object o;
			lock (sObjects)
			{
				o = sObjects[hObject];
				sObjects.Remove(hObject);
			}
			if (o is IDisposable)
				((IDisposable)o).Dispose();
			return o != null;
		}

		public static bool DestroyIcon(IntPtr hIcon)
		{
			return true;
		}

		#endregion

		#region Text

		public static uint SetTextColor(IntPtr hdc, uint crColor)
		{
			DC dc = GetState(hdc);
			uint old = (uint)dc.TextColor;
			dc.TextColor = (int)crColor;
			return old;
		}

		public static uint GetTextColor(IntPtr hdc)
		{
			return (uint)GetState(hdc).TextColor;
		}

		public static uint SetBkColor(IntPtr hdc, uint crColor)
		{
			DC dc = GetState(hdc);
			uint old = (uint)dc.BkColor;
			dc.BkColor = (int)crColor;
			return old;
		}

		public static int SetBkMode(IntPtr hdc, int iBkMode)
		{
			DC dc = GetState(hdc);
			int old = dc.BkMode;
			dc.BkMode = iBkMode;
			return old;
		}

		public static uint SetTextAlign(IntPtr hdc, uint fMode)
		{
			DC dc = GetState(hdc);
			uint old = (uint)dc.TextAlign;
			dc.TextAlign = (int)fMode;
			return old;
		}

		public static bool GetTextMetrics(IntPtr hdc, ref TEXTMETRIC lptm)
		{
			Font font = GetFont(GetState(hdc));
			FontFamily family = font.FontFamily;
			float em = family.GetEmHeight(font.Style);
			float size = font.SizeInPoints * sMeasure.DpiY / 72f;
			lptm.tmAscent = (int)Math.Ceiling(size * family.GetCellAscent(font.Style) / em);
			lptm.tmDescent = (int)Math.Ceiling(size * family.GetCellDescent(font.Style) / em);
			lptm.tmHeight = lptm.tmAscent + lptm.tmDescent;
			lptm.tmInternalLeading = Math.Max(0, lptm.tmHeight - (int)Math.Round(size));
			lptm.tmExternalLeading = Math.Max(0, (int)Math.Round(size * family.GetLineSpacing(font.Style) / em) - lptm.tmHeight);
			lptm.tmAveCharWidth = Measure(font, "x").Width;
			lptm.tmMaxCharWidth = Measure(font, "W").Width;
			lptm.tmWeight = font.Bold ? FW_BOLD : FW_NORMAL;
			lptm.tmItalic = (byte)(font.Italic ? 1 : 0);
			lptm.tmUnderlined = (byte)(font.Underline ? 1 : 0);
			lptm.tmStruckOut = (byte)(font.Strikeout ? 1 : 0);
			lptm.tmFirstChar = ' ';
			lptm.tmLastChar = '\uFFFD';
			lptm.tmDefaultChar = '?';
			lptm.tmBreakChar = ' ';
			lptm.tmDigitizedAspectX = (int)sMeasure.DpiX;
			lptm.tmDigitizedAspectY = (int)sMeasure.DpiY;
			lptm.tmPitchAndFamily = 0x06;	// TMPF_VECTOR | TMPF_TRUETYPE
			lptm.tmCharSet = DEFAULT_CHARSET;
			return true;
		}

		private static Size Measure(Font font, string text)
		{
			if (text.Length == 0)
				return new Size(0, font.Height);
			StringFormat format = new StringFormat(StringFormat.GenericTypographic);
			format.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces | StringFormatFlags.NoWrap;
			lock (sMeasure)
			{
				SizeF size = sMeasure.MeasureString(text, font, new PointF(0, 0), format);
				return new Size((int)Math.Round(size.Width), (int)Math.Ceiling(size.Height));
			}
		}

		public static bool GetTextExtentPoint32(IntPtr hdc, char[] lpString, int cbString, ref Size lpSize)
		{
			Font font = GetFont(GetState(hdc));
			lpSize = Measure(font, new string(lpString, 0, Math.Min(cbString, lpString.Length)));
			TEXTMETRIC tm = new TEXTMETRIC();
			GetTextMetrics(hdc, ref tm);
			lpSize.Height = tm.tmHeight;
			return true;
		}

		public static bool GetTextExtentPoint32(IntPtr hdc, string lpString, int cbString, ref Size lpSize)
		{
			return GetTextExtentPoint32(hdc, lpString.ToCharArray(), cbString, ref lpSize);
		}

		public static bool GetCharWidth32(IntPtr hdc, uint iFirstChar, uint iLastChar, int[] lpBuffer)
		{
			Font font = GetFont(GetState(hdc));
			for (uint c = iFirstChar; c <= iLastChar && c - iFirstChar < lpBuffer.Length; c++)
				lpBuffer[c - iFirstChar] = Measure(font, ((char)c).ToString()).Width;
			return true;
		}

		public static bool ExtTextOut(IntPtr hdc, int X, int Y, uint fuOptions, ref RECT lprc, char[] lpString, uint cbCount, int[] lpDx)
		{
			DC dc = GetState(hdc);
			Font font = GetFont(dc);
			string text = new string(lpString, 0, (int)Math.Min(cbCount, (uint)lpString.Length));
			TEXTMETRIC tm = new TEXTMETRIC();
			GetTextMetrics(hdc, ref tm);

			int width = 0;
			if (lpDx != null)
				for (int i = 0; i < text.Length && i < lpDx.Length; i++)
					width += lpDx[i];
			else
				width = Measure(font, text).Width;

			if ((dc.TextAlign & TA_UPDATECP) != 0)
			{
				X = dc.Position.X;
				Y = dc.Position.Y;
			}
			int x = X, y = Y;
			if ((dc.TextAlign & TA_BASELINE) == TA_BASELINE)
				y -= tm.tmAscent;
			else if ((dc.TextAlign & TA_BOTTOM) != 0)
				y -= tm.tmHeight;
			if ((dc.TextAlign & TA_CENTER) == TA_CENTER)
				x -= width / 2;
			else if ((dc.TextAlign & TA_RIGHT) != 0)
				x -= width;

			using (Graphics g = Open(hdc, dc))
			{
				Rectangle rect = Rectangle.FromLTRB(lprc.left, lprc.top, lprc.right, lprc.bottom);
				if ((fuOptions & ETO_OPAQUE) != 0)
					using (SolidBrush b = new SolidBrush(ToColor(dc.BkColor)))
						g.FillRectangle(b, rect);
				else if (dc.BkMode == OPAQUE)
					using (SolidBrush b = new SolidBrush(ToColor(dc.BkColor)))
						g.FillRectangle(b, x, y, width, tm.tmHeight);
				if ((fuOptions & ETO_CLIPPED) != 0)
					g.SetClip(rect, CombineMode.Intersect);

				g.TextRenderingHint = TextRenderingHint.AntiAlias;
				using (SolidBrush brush = new SolidBrush(ToColor(dc.TextColor)))
				{
					if (lpDx == null)
						g.DrawString(text, font, brush, x, y, StringFormat.GenericTypographic);
					else
					{
						int cx = x;
						for (int i = 0; i < text.Length; i++)
						{
							g.DrawString(text[i].ToString(), font, brush, cx, y, StringFormat.GenericTypographic);
							cx += i < lpDx.Length ? lpDx[i] : 0;
						}
					}
				}
			}
			if ((dc.TextAlign & TA_UPDATECP) != 0)
				dc.Position = new Point(X + width, Y);
			return true;
		}

		public static bool ExtTextOut(IntPtr hdc, int X, int Y, uint fuOptions, ref RECT lprc, string lpString, uint cbCount, int[] lpDx)
		{
			return ExtTextOut(hdc, X, Y, fuOptions, ref lprc, lpString.ToCharArray(), cbCount, lpDx);
		}

		public static bool TextOut(IntPtr hdc, int nXStart, int nYStart, char[] lpString, int cbString)
		{
			RECT r = new RECT();
			return ExtTextOut(hdc, nXStart, nYStart, 0, ref r, lpString, (uint)cbString, null);
		}

		#endregion

		#region Drawing

		public static bool PatBlt(IntPtr hdc, int nXLeft, int nYLeft, int nWidth, int nHeight, int dwRop)
		{
			DC dc = GetState(hdc);
			BrushInfo brush = sObjects[dc.Brush] as BrushInfo;
			using (Graphics g = Open(hdc, dc))
			using (SolidBrush b = new SolidBrush(brush != null ? ToColor(brush.Color) : Color.White))
				g.FillRectangle(b, nXLeft, nYLeft, nWidth, nHeight);
			return true;
		}

		public static bool BitBlt(IntPtr hdcDest, int nXDest, int nYDest, int nWidth, int nHeight, IntPtr hdcSrc, int nXSrc, int nYSrc, int dwRop)
		{
			DC src = GetState(hdcSrc);
			if (src.Canvas == null)
				return false;
			using (Graphics g = Open(hdcDest, GetState(hdcDest)))
				g.DrawImage(src.Canvas, new Rectangle(nXDest, nYDest, nWidth, nHeight), nXSrc, nYSrc, nWidth, nHeight, GraphicsUnit.Pixel);
			return true;
		}

		public static bool MoveToEx(IntPtr hdc, int X, int Y, ref Point lpPoint)
		{
			DC dc = GetState(hdc);
			lpPoint = dc.Position;
			dc.Position = new Point(X, Y);
			return true;
		}

		public static bool Polyline(IntPtr hdc, POINT[] lppt, int cPoints)
		{
			DC dc = GetState(hdc);
			PenInfo info = sObjects[dc.Pen] as PenInfo;
			Point[] points = new Point[Math.Min(cPoints, lppt.Length)];
			for (int i = 0; i < points.Length; i++)
				points[i] = new Point(lppt[i].x, lppt[i].y);
			if (points.Length < 2)
				return true;
			// R2_NOT inverts what lies beneath; drawn here in gray, which shows on any page.
			Color color = dc.Rop2 == R2_NOT ? Color.Gray : (info != null ? ToColor(info.Color) : Color.Black);
			using (Graphics g = Open(hdc, dc))
			using (Pen pen = new Pen(color, info != null ? Math.Max(1, info.Width) : 1))
				g.DrawLines(pen, points);
			return true;
		}

		public static int SetROP2(IntPtr hdc, int fnDrawMode)
		{
			DC dc = GetState(hdc);
			int old = dc.Rop2;
			dc.Rop2 = fnDrawMode;
			return old;
		}

		public static bool DrawFocusRect(IntPtr hDC, ref RECT lprc)
		{
			using (Graphics g = Open(hDC, GetState(hDC)))
				ControlPaint.DrawFocusRectangle(g, Rectangle.FromLTRB(lprc.left, lprc.top, lprc.right, lprc.bottom));
			return true;
		}

		public static int SetPixel(IntPtr hdc, int X, int Y, int crColor)
		{
			DC dc = GetState(hdc);
			if (dc.Canvas != null && X >= 0 && Y >= 0 && X < dc.Canvas.Width && Y < dc.Canvas.Height)
				dc.Canvas.SetPixel(X, Y, ToColor(crColor));
			else
				using (Graphics g = Open(hdc, dc))
				using (SolidBrush b = new SolidBrush(ToColor(crColor)))
					g.FillRectangle(b, X, Y, 1, 1);
			return crColor;
		}

		public static int GetPixel(IntPtr hdc, int X, int Y)
		{
			DC dc = GetState(hdc);
			if (dc.Canvas != null && X >= 0 && Y >= 0 && X < dc.Canvas.Width && Y < dc.Canvas.Height)
				return ColorTranslator.ToWin32(dc.Canvas.GetPixel(X, Y));
			return -1;	// CLR_INVALID
		}

		#endregion

		#region Fonts

		private static PrivateFontCollection sPrivateFonts = new PrivateFontCollection();

		public static int AddFontResourceEx(string lpszFilename, uint fl, IntPtr pdv)
		{
			try
			{
				int before = sPrivateFonts.Families.Length;
				sPrivateFonts.AddFontFile(lpszFilename);
				return sPrivateFonts.Families.Length - before;
			}
			catch (Exception)
			{
				return 0;
			}
		}

		public static bool RemoveFontResourceEx(string lpFileName, uint fl, IntPtr pdv)
		{
			return true;
		}

		/// <summary>
		/// Calls the callback once for each installed family (or the one the LOGFONT names).
		/// </summary>
		public static int EnumFontFamiliesExW(IntPtr hdc, ref LOGFONT lpLogfont, EnumFontFamiliesExProc lpEnumFontFamExProc, IntPtr lParam, uint dwFlags)
		{
			int result = 1;
			foreach (FontFamily family in new InstalledFontCollection().Families)
			{
				if (lpLogfont.lfFaceName != null && lpLogfont.lfFaceName.Length > 0
					&& String.Compare(lpLogfont.lfFaceName, family.Name, true) != 0)
					continue;
				FontStyle style = family.IsStyleAvailable(FontStyle.Regular) ? FontStyle.Regular : FontStyle.Bold;
				ENUMLOGFONTEX elf = new ENUMLOGFONTEX();
				elf.elfLogFont.lfHeight = -12;
				elf.elfLogFont.lfWeight = style == FontStyle.Bold ? FW_BOLD : FW_NORMAL;
				elf.elfLogFont.lfCharSet = DEFAULT_CHARSET;
				elf.elfLogFont.lfFaceName = family.Name.Length > 31 ? family.Name.Substring(0, 31) : family.Name;
				elf.elfFullName = elf.elfLogFont.lfFaceName;
				elf.elfStyle = style.ToString();
				elf.elfScript = "Western";
				NEWTEXTMETRIC ntm = new NEWTEXTMETRIC();
				ntm.ntmSizeEM = family.GetEmHeight(style);
				ntm.tmAscent = family.GetCellAscent(style);
				ntm.tmDescent = family.GetCellDescent(style);
				ntm.tmHeight = ntm.tmAscent + ntm.tmDescent;
				ntm.tmWeight = elf.elfLogFont.lfWeight;
				IntPtr pElf = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(ENUMLOGFONTEX)));
				IntPtr pNtm = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(NEWTEXTMETRIC)));
				try
				{
					Marshal.StructureToPtr(elf, pElf, false);
					Marshal.StructureToPtr(ntm, pNtm, false);
					result = lpEnumFontFamExProc(pElf, pNtm, 4 /* TRUETYPE_FONTTYPE */, lParam);
				}
				finally
				{
					Marshal.FreeHGlobal(pElf);
					Marshal.FreeHGlobal(pNtm);
				}
				if (result == 0)
					break;
			}
			return result;
		}

		#endregion

		#region Windows, scroll bars and caret

		public static int GetSystemMetrics(int nIndex)
		{
			return nIndex == SM_CXBORDER ? 1 : 0;
		}

		public static bool ShowWindow(IntPtr hWnd, int nCmdShow)
		{
			Control control = Control.FromHandle(hWnd);
			if (control == null)
				return false;
			bool was = control.Visible;
			control.Visible = nCmdShow != 0;
			return was;
		}

		/// <summary>
		/// The scroll bar settings of a window, kept per window and bar, and shown on its bar.
		/// </summary>
		public static int SetScrollInfo(IntPtr hwnd, int fnBar, ref SCROLLINFO lpsi, int fRedraw)
		{
			string key = hwnd.ToString() + "/" + fnBar;
			SCROLLINFO info = sScrollInfos.ContainsKey(key) ? (SCROLLINFO)sScrollInfos[key] : new SCROLLINFO();
			if ((lpsi.fMask & SIF_RANGE) != 0) { info.nMin = lpsi.nMin; info.nMax = lpsi.nMax; }
			if ((lpsi.fMask & SIF_PAGE) != 0) info.nPage = lpsi.nPage;
			if ((lpsi.fMask & SIF_POS) != 0) info.nPos = lpsi.nPos;
			if ((lpsi.fMask & SIF_TRACKPOS) != 0) info.nTrackPos = lpsi.nTrackPos;
			int maxPos = Math.Max(info.nMin, info.nMax - Math.Max((int)info.nPage - 1, 0));
			info.nPos = Math.Max(info.nMin, Math.Min(info.nPos, maxPos));
			sScrollInfos[key] = info;
			if (sScrollBars.ContainsKey(key))
				SetScrollBar((ScrollBar)sScrollBars[key], info);
			return info.nPos;
		}

		private static void SetScrollBar(ScrollBar bar, SCROLLINFO info)
		{
			bar.Minimum = info.nMin;
			bar.Maximum = Math.Max(info.nMin, info.nMax);
			bar.LargeChange = Math.Max(1, (int)info.nPage);
			bar.Value = info.nPos;
		}

		public static bool GetScrollInfo(IntPtr hwnd, int fnBar, ref SCROLLINFO lpsi)
		{
			string key = hwnd.ToString() + "/" + fnBar;
			if (!sScrollInfos.ContainsKey(key))
				return false;
			SCROLLINFO info = (SCROLLINFO)sScrollInfos[key];
			if ((lpsi.fMask & SIF_RANGE) != 0) { lpsi.nMin = info.nMin; lpsi.nMax = info.nMax; }
			if ((lpsi.fMask & SIF_PAGE) != 0) lpsi.nPage = info.nPage;
			if ((lpsi.fMask & SIF_POS) != 0) lpsi.nPos = info.nPos;
			if ((lpsi.fMask & SIF_TRACKPOS) != 0) lpsi.nTrackPos = info.nTrackPos;
			return true;
		}

		/// <summary>
		/// A window's bar is a WinForms bar docked at the bottom (SB_HORZ) or right (SB_VERT) of
		/// its client area, made when first shown. Its scrolls reach the window as WM_HSCROLL or
		/// WM_VSCROLL with the request code (ScrollEventType has the SB_ values), the value as the
		/// track position; the bar then shows the position the window set.
		/// </summary>
		public static bool ShowScrollBar(IntPtr hWnd, int wBar, int bShow)
		{
			string key = hWnd.ToString() + "/" + wBar;
			ScrollBar bar = (ScrollBar)sScrollBars[key];
			Control control = Control.FromHandle(hWnd);
			if (bar == null && bShow != 0 && control != null)
			{
				bar = wBar == 0 ? new HScrollBar() : new VScrollBar();
				bar.Dock = wBar == 0 ? DockStyle.Bottom : DockStyle.Right;
				bar.Scroll += delegate(object sender, ScrollEventArgs e)
				{
					SCROLLINFO info = (SCROLLINFO)sScrollInfos[key];
					info.nTrackPos = e.NewValue;
					sScrollInfos[key] = info;
					Message m = Message.Create(hWnd, wBar == 0 ? WM_HSCROLL : WM_VSCROLL, (IntPtr)(((e.NewValue & 0xFFFF) << 16) | (int)e.Type), IntPtr.Zero);
					control.WindowTarget.OnMessage(ref m);
					e.NewValue = ((SCROLLINFO)sScrollInfos[key]).nPos;
				};
				if (!sScrollInfos.ContainsKey(key))
					sScrollInfos[key] = new SCROLLINFO();
				SetScrollBar(bar, (SCROLLINFO)sScrollInfos[key]);
				sScrollBars[key] = bar;
				control.Controls.Add(bar);
			}
			if (bar != null)
				bar.Visible = bShow != 0;
			return true;
		}

		private static IntPtr sCaretWindow;
		private static Size sCaretSize;
		private static Point sCaretPosition;
		private static int sCaretHidden = 1;
		private static bool sCaretOn;
		private static Timer sCaretTimer;

		/// <summary>
		/// The caret of the window that has it: its size, position and whether it shows. It
		/// blinks at the system's rate, drawn over the window and erased by repainting.
		/// </summary>
		public static bool CreateCaret(IntPtr hWnd, IntPtr hBitmap, int nWidth, int nHeight)
		{
			EraseCaret();
			sCaretWindow = hWnd;
			sCaretSize = new Size(Math.Max(1, nWidth), nHeight);
			sCaretHidden = 1;
			if (sCaretTimer == null)
			{
				sCaretTimer = new Timer();
				sCaretTimer.Interval = SystemInformation.CaretBlinkTime > 0 ? SystemInformation.CaretBlinkTime : 500;
				sCaretTimer.Tick += delegate
				{
					if (sCaretOn)
						EraseCaret();
					else
						DrawCaret();
				};
			}
			return true;
		}

		private static void DrawCaret()
		{
			Control control = Control.FromHandle(sCaretWindow);
			if (sCaretHidden > 0 || control == null || !control.IsHandleCreated || !control.Visible)
				return;
			using (Graphics g = control.CreateGraphics())
				g.FillRectangle(Brushes.Black, new Rectangle(sCaretPosition, sCaretSize));
			sCaretOn = true;
		}

		private static void EraseCaret()
		{
			if (!sCaretOn)
				return;
			sCaretOn = false;
			Control control = Control.FromHandle(sCaretWindow);
			if (control != null && !control.IsDisposed)
				control.Invalidate(new Rectangle(sCaretPosition, sCaretSize));
		}

		public static bool SetCaretPos(int X, int Y)
		{
			EraseCaret();
			sCaretPosition = new Point(X, Y);
			DrawCaret();
			return sCaretWindow != IntPtr.Zero;
		}

		public static bool ShowCaret(IntPtr hWnd)
		{
			if (hWnd != sCaretWindow || sCaretHidden == 0)
				return false;
			if (--sCaretHidden == 0)
			{
				DrawCaret();
				sCaretTimer.Start();
			}
			return true;
		}

		public static bool HideCaret(IntPtr hWnd)
		{
			if (hWnd != sCaretWindow)
				return false;
			if (sCaretHidden++ == 0)
			{
				sCaretTimer.Stop();
				EraseCaret();
			}
			return true;
		}

		public static bool DestroyCaret()
		{
			if (sCaretTimer != null)
				sCaretTimer.Stop();
			EraseCaret();
			sCaretWindow = IntPtr.Zero;
			sCaretHidden = 1;
			return true;
		}

		/// <summary>
		/// The caret's rectangle in its window's client area, or empty while it is hidden.
		/// </summary>
		public static Rectangle GetCaretRectangle(IntPtr hWnd)
		{
			if (hWnd != sCaretWindow || sCaretHidden > 0)
				return Rectangle.Empty;
			return new Rectangle(sCaretPosition, sCaretSize);
		}

		#endregion
	}
}
