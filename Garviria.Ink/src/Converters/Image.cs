using System;
using System.Drawing;
using System.IO;
using Garviria.Ink;
using Garviria.Ink.Scribble;
using Garviria.Ink.Note;
using System.Drawing.Drawing2D;
using System.Collections;
using Garviria.Common;

namespace Garviria.Ink.Converters
{
	/// <summary>
	/// Handles importing and exporting various image formats.
	/// </summary>
	public sealed class Image
	{
		/// <summary>
		/// Prevents object creation.
		/// </summary>
		private Image()
		{
		}

		/// <summary>
		/// Imports an image <see cref="Stream"/> to a <see cref="Note.Document"/>.
		/// </summary>
		/// <param name="stream"></param>
		/// <param name="progressCallback"></param>
		/// <returns></returns>
		public static Note.Document ImportNote(Stream stream, ProgressCallback progressCallback)
		{
			Note.Document document = new Note.Document();

			// 25%
			if(progressCallback != null && progressCallback(25)) return null;

			document.Stationery.BackgroundImageData = stream;

			// 50%
			if(progressCallback != null && progressCallback(50)) return null;

			System.Drawing.Image image = document.Stationery.BackgroundImage;

			// 75%
			if(progressCallback != null && progressCallback(75)) return null;

			if(image != null)
			{
				// Get the resolution of the monitor.
				using(Graphics graphics = Graphics.FromHwnd(IntPtr.Zero))
				{
					document.Stationery.BackgroundImageStyle = StationeryImageStyle.TopLeft;
					// The image pixel size is converted to HIMETRIC using the screen DPI. At 96
					// DPI, 96 pixels become 2540 units.
					document.Stationery.BackgroundImageSize = new Size(
						new PixelMapX(graphics, 1.0F).P2H(image.Width), 
						new PixelMapY(graphics, 1.0F).P2H(image.Height));
					// The minimum size is raised to the image size so the stationery is never
					// smaller than its background.
					document.Stationery.MinSize = document.Stationery.BackgroundImageSize;
				}
			}

			// 100%
			if(progressCallback != null && progressCallback(100)) return null;

			return document;
		}

		/// <summary>
		/// Imports an image <see cref="Stream"/> to a <see cref="Scribble.Page"/>.
		/// </summary>
		/// <param name="page"></param>
		/// <param name="stream"></param>
		/// <param name="progressCallback"></param>
		public static void ImportPage(Scribble.Page page, Stream stream, ProgressCallback progressCallback)
		{
			page.Stationery = new Stationery();

			// 25%
			if(progressCallback != null && progressCallback(25)) return;

			// The page's existing ink is replaced, so importing clears any strokes already on it.
			page.Ink = new Microsoft.Ink.Ink();

			page.Stationery.BackgroundImageData = stream;

			// 50%
			if(progressCallback != null && progressCallback(50)) return;

			System.Drawing.Image image = page.Stationery.BackgroundImage;

			// 75%
			if(progressCallback != null && progressCallback(75)) return;

			if(image != null)
			{
				// Get the resolution of the monitor.
				using(Graphics graphics = Graphics.FromHwnd(IntPtr.Zero))
				{
					page.Stationery.BackgroundImageStyle = StationeryImageStyle.TopLeft;
					page.Stationery.BackgroundImageSize = new Size(
						new PixelMapX(graphics, 1.0F).P2H(image.Width), 
						new PixelMapY(graphics, 1.0F).P2H(image.Height));
					page.Stationery.MinSize = page.Stationery.BackgroundImageSize;
				}
			}

			// 100%
			if(progressCallback != null) progressCallback(100);
		}

		/// <summary>
		/// Imports an EMF <see cref="Stream"/> to a <see cref="Scribble.IBinder"/>.
		/// </summary>
		/// <param name="emfBytes"></param>
		/// <param name="fonts"></param>
		/// <returns></returns>
		public static Scribble.IBinder ImportEmf(byte[] emfBytes, object fonts)
		{
			// When fonts were already collected they are reused; otherwise the EMF is scanned here
			// to gather the fonts it refers to.
			if(fonts is SortedList)
				return new Scribble.EmfImage(emfBytes, (SortedList)fonts);

			SortedList font_data = new SortedList();
			using(Scribble.FontCollector collector = new Scribble.FontCollector(emfBytes, font_data))
			{
				collector.Collect();
			}
			return new Scribble.EmfImage(emfBytes, font_data);
		}

		/// <summary>
		/// Exports a note image to a <see cref="Stream"/> in PNG format.
		/// </summary>
		/// <param name="document"></param>
		/// <param name="stream"></param>
		public static void ExportNote(Note.Document document, Stream stream)
		{
			ExportNote(document, stream, new Note.Renderer());
		}

		/// <summary>
		/// Exports a note image to a <see cref="Stream"/> in PNG format using a <see cref="Note.Renderer"/>.
		/// </summary>
		/// <param name="document"></param>
		/// <param name="stream"></param>
		/// <param name="renderer"></param>
		public static void ExportNote(Note.Document document, Stream stream, Note.Renderer renderer)
		{
			// Calculate the size of the image to draw in pixels rather than HIMETRICs.
			Size size;
			using(Graphics graphics = Graphics.FromHwnd(IntPtr.Zero))
			{
				// The document size is in HIMETRIC, so it is converted to pixels at screen DPI to
				// size the bitmap.
				size = new Size(
					new PixelMapX(graphics, 1.0F).H2P(document.Width), 
					new PixelMapY(graphics, 1.0F).H2P(document.Height));
			}

			IntPtr screen_hdc = Win32.GetDC(IntPtr.Zero);
			{
				IntPtr buffer_hbitmap = Win32.CreateCompatibleBitmap(screen_hdc, size.Width, size.Height);
				IntPtr buffer_hdc = Win32.CreateCompatibleDC(screen_hdc);
				{
					// The screen DC is only needed to create a compatible DC and bitmap, so it is
					// released straight after.
					Win32.ReleaseDC(IntPtr.Zero, screen_hdc);

					// SelectObject returns the bitmap it displaced; the variable holds that one
					// until the second SelectObject swaps the buffer bitmap back out.
					buffer_hbitmap = Win32.SelectObject(buffer_hdc, buffer_hbitmap);
					renderer.Document = document;
					using(Graphics graphics = Graphics.FromHdc(buffer_hdc))
					{
						// Clear the image to white.
						graphics.FillRectangle(Brushes.White, 0, 0, size.Width, size.Height);

						// Switch the graphics to HIMETRICs so we can draw using the size settings of the original objects.
						graphics.ScaleTransform(
							graphics.DpiX / 2540F,
							graphics.DpiY / 2540F);
						graphics.SmoothingMode = SmoothingMode.AntiAlias;
						renderer.Draw(graphics, new Rectangle(new Point(0, 0), document.Size), document.Size);
					}
					// The buffer bitmap must be deselected before FromHbitmap copies it and before
					// it is deleted.
					buffer_hbitmap = Win32.SelectObject(buffer_hdc, buffer_hbitmap);

					// FromHbitmap makes a copy, so the GDI bitmap and the DC can be deleted before
					// the image is saved.
					System.Drawing.Image buffer = System.Drawing.Image.FromHbitmap(buffer_hbitmap);
					Win32.DeleteObject(buffer_hbitmap);
					Win32.DeleteDC(buffer_hdc);

					buffer.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
				}
			}
		}

		/// <summary>
		/// Exports a page image to a <see cref="Stream"/> in PNG format.
		/// </summary>
		/// <param name="document"></param>
		/// <param name="pageNumber"></param>
		/// <param name="stream"></param>
		public static void ExportPage(Scribble.Document document, int pageNumber, Stream stream)
		{
			ExportPage(document, pageNumber, stream, new Scribble.Renderer());
		}

		/// <summary>
		/// Exports a page image to a <see cref="Stream"/> in PNG format using a <see cref="Scribble.Renderer"/>.
		/// </summary>
		/// <param name="document"></param>
		/// <param name="pageNumber"></param>
		/// <param name="stream"></param>
		/// <param name="renderer"></param>
		public static void ExportPage(Scribble.Document document, int pageNumber, Stream stream, Scribble.Renderer renderer)
		{
			// Calculate the size of the image to draw in pixels rather than HIMETRICs.
			Size size;
			using(Graphics graphics = Graphics.FromHwnd(IntPtr.Zero))
			{
				// Sizes come from the chosen page, so pageNumber must be a valid index into
				// document.Pages.
				size = new Size(
					new PixelMapX(graphics, 1.0F).H2P(document.Pages[pageNumber].Width), 
					new PixelMapY(graphics, 1.0F).H2P(document.Pages[pageNumber].Height));
			}

			IntPtr screen_hdc = Win32.GetDC(IntPtr.Zero);
			{
				IntPtr buffer_hbitmap = Win32.CreateCompatibleBitmap(screen_hdc, size.Width, size.Height);
				IntPtr buffer_hdc = Win32.CreateCompatibleDC(screen_hdc);
				{
					Win32.ReleaseDC(IntPtr.Zero, screen_hdc);

					buffer_hbitmap = Win32.SelectObject(buffer_hdc, buffer_hbitmap);
					renderer.Document = document;
					using(Graphics graphics = Graphics.FromHdc(buffer_hdc))
					{
						// Clear the image to white.
						graphics.FillRectangle(Brushes.White, 0, 0, size.Width, size.Height);

						// Switch the graphics to
						// HIMETRICs so we can draw using
						// the size settings of the
						// original objects.
						graphics.ScaleTransform(
							graphics.DpiX / 2540F,
							graphics.DpiY / 2540F);
						graphics.SmoothingMode = SmoothingMode.AntiAlias;
						// Only page export sets ClearType text hinting; note export keeps the
						// default.
						graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
						renderer.Draw(graphics, pageNumber, new Rectangle(
							new Point(0, 0), document.Pages[pageNumber].Size), 
							document.Pages[pageNumber].Size);
					}
					buffer_hbitmap = Win32.SelectObject(buffer_hdc, buffer_hbitmap);

					System.Drawing.Image buffer = System.Drawing.Image.FromHbitmap(buffer_hbitmap);
					Win32.DeleteObject(buffer_hbitmap);
					Win32.DeleteDC(buffer_hdc);

					buffer.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
				}
			}
		}
	}
}
