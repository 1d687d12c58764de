/*
 * Reads search terms out of a binder stream. The constructor checks a header tag and version and
 * loads the named font blobs listed at the font offset into a sorted table. It then seeks to
 * position 64, where embedded image records begin. MoveNext walks those records in order, builds
 * an EmfImage from each one that shares the font table, and drains that image's own term
 * enumerator before reading the next record. The font offset also marks the end of the record
 * area. If the header check fails the stream is never kept, and MoveNext returns false at once.
 */
using System;
using System.Collections;
using System.IO;
using System.Text;

namespace Garviria.Ink.Scribble
{
	#region Class BinderTermEnumerator

	public class BinderTermEnumerator : IEnumerator
	{
		#region Constants

		private static readonly Encoding	ENCODING_UTF8 = Encoding.UTF8;
		private const UInt32	THE_BIG_MAGIC = 0xB9DA0210;
		private const int		SERIALIZATION_V1 = 1;
		private const UInt32	EMF_PLUS_MAGIC = 0xB9DA0211;

		#endregion

		#region Members

		private Stream			fBinderStoreReader;
		private int				fBinderVersion;
		private SortedList		fBinderFonts;
		private UInt32			fFontOffset;
		private IBinderTermEnumerator	fIBinderTermEnumerator;
		private string			fTerm;

		#endregion

		#region Public methods

		public BinderTermEnumerator(Stream binderStoreReader)
		{
			// The stream must hold at least 16 header bytes; a shorter stream leaves the
			// enumerator empty.
			if (binderStoreReader.Length >= 16)
			{
				BinaryReader	reader = new BinaryReader(binderStoreReader, ENCODING_UTF8);
				UInt32			tag = reader.ReadUInt32();

				if (tag == THE_BIG_MAGIC)
				{
					int		version = reader.ReadInt32();

					if (version == SERIALIZATION_V1)
					{
						fBinderStoreReader = binderStoreReader;
						fBinderVersion = version;
						fBinderFonts = new SortedList();

						{
							fFontOffset = reader.ReadUInt32();
							// The offset must leave room for the 4-byte font tag and the 4-byte
							// count; otherwise no fonts are loaded, but records are still read.
							if (fFontOffset <= binderStoreReader.Length - 8)
							{
								binderStoreReader.Position = fFontOffset;

								tag = reader.ReadUInt32();
								if (tag == Document.FontSignature)
								{
									int		count = reader.ReadInt32();

									for (int ii = 0 ; ii < count ; ++ii)
									{
										string	name = reader.ReadString();
										int		size = reader.ReadInt32();

										// A negative size, or one that runs past the end of the
										// stream, stops font loading; entries read so far are
										// kept.
										if (!IsSizeAvailable(binderStoreReader, size))
											break;

										byte[]	data = reader.ReadBytes(size);

										// Assignment through the indexer, so a repeated name keeps
										// the last blob read.
										fBinderFonts[name] = data;
									}
								}
							}

							// Records start at 64 no matter where the font table was.
							binderStoreReader.Position = 64;

							fIBinderTermEnumerator = null;
						}
					}
				}
			}
		}

		#region Properties

		public string Term
		{
			get { return fTerm; }
		}

		#endregion

		#region Methods

		public void Reset()
		{
			fBinderStoreReader.Position = 64;
			fIBinderTermEnumerator = null;
		}

		private static bool IsSizeAvailable(Stream stream, int size)
		{
			return size >= 0 && size <= stream.Length - stream.Position;
		}

		#endregion

		#endregion

		#region IEnumerator interface

		object IEnumerator.Current
		{
			get { return Term; }
		}

		public bool MoveNext()
		{
			if (fBinderStoreReader != null)
			{
				while (true)
				{
					if (fIBinderTermEnumerator != null)
					{
						if (fIBinderTermEnumerator.MoveNext())
						{
							fTerm = fIBinderTermEnumerator.Term;
							return true;
						}
					}

					// Reaching the font table ends enumeration, and so does a wrong record tag or
					// an oversized record below.
					if (fBinderStoreReader.Position >= fFontOffset)
						break;

					BinaryReader	reader = new BinaryReader(fBinderStoreReader, ENCODING_UTF8);
					UInt32			tag = reader.ReadUInt32();

					if (tag != EMF_PLUS_MAGIC)
						break;

					int		size = reader.ReadInt32();

					if (!IsSizeAvailable(fBinderStoreReader, size))
						break;

					byte[]	data = reader.ReadBytes(size);

					EmfImage		emf = new EmfImage(data, fBinderFonts);

					fIBinderTermEnumerator = emf.GetTermEnumerator();
				}
			}
			return false;
		}

		#endregion
	}

	#endregion
}
