/*
 * Clipboard data for copied pages. The constructor deep-copies each page by saving it to XML and
 * loading it into a new page of the same document, and it records each page's position in its
 * document and registers three formats. GetDelayedData builds a format only when asked for it. It
 * returns the serialized pages as a string, a multi-page TIFF with one frame per page, or a single
 * bitmap with the pages stacked top to bottom. Both images render each page through GetPageImage
 * into a white GDI bitmap sized by GetPageBounds.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using System.Xml;

using Garviria.Common;
using Garviria.Ink.EditOperations;

namespace Garviria.Ink.Scribble
{
	internal class PageData : Data
	{
		public static DataFormats.Format ClipboardFormat
		{
			get { return DataFormats.GetFormat(typeof(Page).FullName); }
		}

		private Page[] fPages;
		private ArrayList fPageIndexes = new ArrayList();

		public PageData(Page[] pages)
		{
			// Problem: Page.Clone clones the document
			// Therefore, serialize each page and deserialize it
			ArrayList cloned = new ArrayList();
			foreach (Page page in pages)
			{
				ArrayList references = new ArrayList();
				// The same reference list goes to both Save and Load, starting with the page's
				// stationery, so the copy resolves the references the original wrote.
				references.Add(page.Stationery);
	
				StringWriter sw = new StringWriter(System.Globalization.CultureInfo.InvariantCulture);
				XmlWriter xw = new XmlTextWriter(sw);
				page.Save(xw, references);
	
				StringReader sr = new StringReader(sw.ToString());
				XmlReader xr = new XmlTextReader(sr);
	
				Page newPage = new Page(page.Document);
				xr.MoveToContent();
				// Only a non-empty page element is loaded; otherwise the copy stays a blank new
				// page.
				if (!xr.IsEmptyElement && xr.Name == "page")
				{
					newPage.Load(xr, references);
				}
				cloned.Add(newPage);
				fPageIndexes.Add(page.Document.Pages.IndexOf(page));
			}

			this.fPages = (Page[])cloned.ToArray(typeof(Page));
			AddFormat(ClipboardFormat.Name);
			AddFormat(DataFormats.Bitmap);
			AddFormat(DataFormats.Tiff);
		}

		public override object GetDelayedData(string format, bool autoConvert)
		{
			if (format == ClipboardFormat.Name)
			{
				StringWriter sw = new StringWriter(System.Globalization.CultureInfo.InvariantCulture);
				EditPages.SerializePages(sw, fPages);

				return sw.ToString();
			}

			if (format == DataFormats.Tiff)
			{
				ImageCodecInfo tiffCodecInfo = null;
				// Keeps the last encoder whose MIME type is image/tiff.
				foreach (ImageCodecInfo info in ImageCodecInfo.GetImageEncoders())
				{
					if (info.MimeType == "image/tiff")
					{
						tiffCodecInfo = info;
					}
				}

				EncoderParameters eps = new EncoderParameters(1);
				eps.Param[0] = new EncoderParameter(Encoder.SaveFlag, (long)EncoderValue.MultiFrame);

				Bitmap tiff = null;
				Stream stream = new MemoryStream();

				// The first page starts the file with the MultiFrame flag, later pages are
				// appended as extra frames, and a final Flush closes it; with no pages the stream
				// stays empty.
				for (int i = 0; i < this.fPages.Length; i++)
				{
					Page page = this.fPages[i];
					Bitmap bmp = GetPageImage(page, (int)this.fPageIndexes[i]);

					if (tiff == null)
					{
						tiff = bmp;
						tiff.Save(stream, tiffCodecInfo, eps);
					}
					else
					{
						eps.Param[0] = new EncoderParameter(Encoder.SaveFlag, (long)EncoderValue.FrameDimensionPage);
						tiff.SaveAdd(bmp, eps);
					}
				}

				if (tiff != null)
				{
					eps.Param[0] = new EncoderParameter(Encoder.SaveFlag, (long)EncoderValue.Flush);
					tiff.SaveAdd(eps);
				}

				return stream;
			}

			if (format == DataFormats.Bitmap)
			{
				Rectangle wholeRect = Rectangle.Empty;
				// The overall size takes the widest page and the sum of all heights: pages of
				// 20320 by 25400 and 21000 by 30000 give 21000 by 55400.
				foreach (Page page in this.fPages)
				{
					Rectangle pageRect = GetPageBounds(page);
					if (wholeRect.IsEmpty)
					{
						wholeRect = pageRect;
					}
					else
					{
						wholeRect.Width = Math.Max(wholeRect.Width, pageRect.Width);
						wholeRect.Height += pageRect.Height;
					}
				}

				Bitmap aggregate;
				using (Graphics graph = Graphics.FromHwnd(IntPtr.Zero))
				{
					RectangleMap map = new RectangleMap(graph);
					Rectangle pixels = map.H2P(wholeRect);
					aggregate = new Bitmap(pixels.Width, pixels.Height, graph);

					using (Graphics graphics = Graphics.FromImage(aggregate))
					{
						graphics.FillRectangle(Brushes.White, pixels);

						int top = 0;
						// Each page image is drawn at the left edge, directly below the previous
						// one.
						for (int i = 0; i < this.fPages.Length; i++)
						{
							Page page = this.fPages[i];
							Bitmap bmp = GetPageImage(page, (int)this.fPageIndexes[i]);
							graphics.DrawImage(bmp, 0, top, bmp.Width, bmp.Height);
							top += bmp.Height;
						}
					}
				}

				return aggregate;
			}

			return null;
		}
		/// <summary>
		/// A stationery minimum of zero or less falls back to 20320 by 25400 units, which come to 8
		/// by 10 inches under the dpi/2540 scale used in GetPageImage; the page's own size wins
		/// when it is larger.
		/// </summary>
		private Rectangle GetPageBounds(Page page)
		{
			Rectangle rect = Rectangle.Empty;
			if (page.Stationery.MinWidth <= 0)
			{
				rect.Width = Math.Max(page.Width, 20320);
			}
			else
			{
				rect.Width = Math.Max(page.Width, page.Stationery.MinWidth);
			}
			if (page.Stationery.MinHeight <= 0)
			{
				rect.Height = Math.Max(page.Height, 25400);
			}
			else
			{
				rect.Height = Math.Max(page.Height, page.Stationery.MinHeight);
			}
			return rect;
		}

		private Bitmap GetPageImage(Page page, int pageIndex)
		{
			Rectangle rectangle = GetPageBounds(page);

			Size size;
			using (Graphics graph = Graphics.FromHwnd(IntPtr.Zero))
			{
				RectangleMap map = new RectangleMap(graph);
				size = new Size(
					new PixelMapX(graph, 1).H2P(rectangle.Width),
					new PixelMapY(graph, 1).H2P(rectangle.Height));
			}

			// The screen DC is needed only to create a compatible memory DC and bitmap, so it is
			// released right after.
			IntPtr hdcScreen = Win32.GetDC(IntPtr.Zero);
			IntPtr hdc = Win32.CreateCompatibleDC(hdcScreen);
			IntPtr dib = Win32.CreateCompatibleBitmap(hdcScreen, size.Width, size.Height);

			Win32.ReleaseDC(IntPtr.Zero, hdcScreen);
			// SelectObject returns the previously selected object, so dib holds the DC's original
			// bitmap until the second call swaps ours back out and returns it.
			dib = Win32.SelectObject(hdc, dib);

			using (Graphics dcgraph = Graphics.FromHdc(hdc))
			{
				dcgraph.FillRectangle(Brushes.White, 0, 0, size.Width, size.Height);
				// Maps ink units to pixels at dpi/2540 per unit; at 96 DPI a width of 20320 units
				// becomes 768 pixels.
				dcgraph.ScaleTransform(dcgraph.DpiX/2540, dcgraph.DpiY/2540);
				dcgraph.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
				dcgraph.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
				new Renderer(page.Document).Draw(dcgraph, pageIndex, rectangle, rectangle.Size);
			}

			dib = Win32.SelectObject(hdc, dib);

			// FromHbitmap makes its own copy, so the GDI bitmap and the memory DC are deleted
			// afterwards.
			Bitmap bmp = Bitmap.FromHbitmap(dib);
			Win32.DeleteObject(dib);
			Win32.DeleteDC(hdc);

			return bmp;
		}
	}
}
