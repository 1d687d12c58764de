/*
 * Turns a spool file into a Document by reading its EMF images one at a time, collecting each
 * image's fonts into a shared sorted list and adding one Page per image. With a binder store
 * stream, each image is appended to the store as a tag, length and bytes record, and the page
 * keeps only the record's offset and the image size. The store opens with a 64-byte reserved
 * header, which is later rewritten to point at a font table written after the last page. Without a
 * store, the EmfImage is attached to the page itself. A true return from the progress callback
 * aborts the import with null.
 */
using System;
using System.IO;
using System.Collections;
using System.Text;
using Garviria.Ink;
using Garviria.Ink.Scribble;

namespace Garviria.Ink.Converters
{
	/// <summary>
	/// Imports print jobs as documents.
	/// </summary>
	public sealed class PrintJob
	{
		private const uint		BinderDirectoryTag = 3118072336u;
		private const uint		HugeBinderTag = 3118072337u;
		private const uint		FontBinderTag = 3118072338u;

		/// <summary>
		/// Class constructor. This class cannot be instantiated.
		/// </summary>
		private PrintJob()
		{
		}

		public static Document ImportScribble(Stream stream, ProgressCallback progressCallback)
		{
			string	printJobName;
			return(ImportScribble(stream, progressCallback, out printJobName));
		}

		public static Document ImportScribble(Stream stream, ProgressCallback progressCallback, out string printJobName)
		{
			return(ImportScribble(stream, null, progressCallback, out printJobName));
		}

		/// <summary>
		/// Imports Enterprise Server spool file.
		/// </summary>
		/// <param name="stream">Enterprise Server print job .</param>
		/// <param name="progressCallback">The callback delegate for Drawing progress.</param>
		/// <returns>The Spiral Instructor compatible Document</returns>
		public static Document ImportScribble(Stream stream, Stream binderStoreWriter, ProgressCallback progressCallback, out string printJobName)
		{
			Document						doc = new Document();

			SpoolFileReader					psr = new SpoolFileReader(stream);

			printJobName = psr.PrintJobName;

			if( progressCallback != null && progressCallback(25))
			{
				return(null);
			}

			BinaryWriter					bsw = null;

			if( binderStoreWriter != null )
			{
				bsw = new BinaryWriter(binderStoreWriter, Encoding.UTF8);

				// Reserves sixteen zero ints, 64 bytes, to be overwritten with the directory once
				// the font table offset is known.
				for( int ii=0;ii<16;ii++)
				{
					bsw.Write(0);
				}

				bsw.Flush();
			}
			
			SortedList						fonts = new SortedList();

			while( true )
			{
				byte[]	buf = psr.ReadEmf();

				if( buf == null )
				{
					break;
				}

				using( Garviria.Ink.Scribble.FontCollector fontCollector = new Garviria.Ink.Scribble.FontCollector(buf, fonts) )
				{
					fontCollector.Collect();
				}

				EmfImage	image = new EmfImage(buf, fonts);

				Page	page = new Page( doc, new Stationery() );

				if( bsw != null )
				{
					// The record's start offset in the store becomes the page's BinderId.
					int		Id = (int)binderStoreWriter.Position;

					//	binder tag + byte_count + data
					bsw.Write(HugeBinderTag);
					bsw.Write(buf.Length);
					bsw.Write(buf, 0, buf.Length);
					bsw.Flush();

					page.BinderId = Id;
					page.Width = image.Width;
					page.Height = image.Height;
				}
				else
				{
					page.IBinder = image;
					// Fonts accumulate across pages only when a store is written; here the list is
					// emptied so the next page collects its own.
					fonts.Clear();
				}

				doc.Pages.Add(page);

				// With 4 images, page 2 reports 25 + 75 * 2 / 4 = 62 in integer arithmetic.
				if( progressCallback != null && progressCallback(25 + 75 * doc.Pages.Count / psr.ImageCount))
				{
					return(null);
				}
			}

			if( bsw != null )
			{
				uint		OffsetForFonts = (uint)binderStoreWriter.Position;

				bsw.Write( FontBinderTag );

				bsw.Write(fonts.Count);

				foreach( System.Collections.DictionaryEntry de in fonts )
				{
					bsw.Write( (string)de.Key );
					bsw.Write( ((byte[])de.Value).Length );

					bsw.Write( (byte[])de.Value );
				}

				bsw.Flush();

				// Rewinds to fill the reserved header with the directory tag, an entry count of 1
				// and the font table offset.
				binderStoreWriter.Position = 0;

				bsw.Write( BinderDirectoryTag );
				bsw.Write(1);
				bsw.Write(OffsetForFonts);

				bsw.Flush();
			}

			if( progressCallback != null && progressCallback(100))
			{
				return(null);
			}

			return(doc);
		}
	}
}
