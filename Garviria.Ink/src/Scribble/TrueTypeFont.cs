using System;
using System.IO;
using System.Runtime.InteropServices;
using Garviria.Common;
using System.Globalization;
using System.Drawing;

namespace Garviria.Ink.Scribble
{
	/// <summary>
	/// Reads naming and metric information from a TrueType font.
	/// </summary>
	internal class TrueTypeFont
	{
		const int NAME_ID_SAMPLE_TEXT		= 19;

		const int TAG_OS_2					= 0x4F532F32;
		const int TAG_NAME					= 0x6E616D65;

		const int PLATFORM_ID_UNICODE		= 0;
		const int PLATFORM_ID_MAC			= 1;
		const int PLATFORM_ID_WINDOWS		= 3;

		private FontStyle fStyleMask			= FontStyle.Regular;
		private int fAvgCharWidth			= 0;
		private bool fShouldSwap				= false;
		/// <summary>
		/// Reverses the four bytes, e.g. 0x00010000 becomes 0x00000100.
		/// </summary>
		private uint Swap(uint value)
		{
			uint b0 = (value      ) & 0xFF;
			uint b1 = (value >>  8) & 0xFF;
			uint b2 = (value >> 16) & 0xFF;
			uint b3 = (value >> 24) & 0xFF;

			uint value32 = 0;
			value32 += b0 << 24;
			value32 += b1 << 16;
			value32 += b2 << 8;
			value32 += b3;

			return value32;
		}
		/// <summary>
		/// Reverses the two bytes, e.g. 0x0102 becomes 0x0201.
		/// </summary>
		private ushort Swap(ushort value)
		{
			ushort b0 = (ushort)((value      ) & 0xFF);
			ushort b1 = (ushort)((value >>  8) & 0xFF);

			ushort value16 = 0;
			value16 += (ushort)(b0 << 8);
			value16 += b1;

			return value16;
		}

		private string fFamilyName			= "";
		private string fStyle				= "";
		private string fFullName				= "";
		private string fDescription			= "";

		public TrueTypeFont()
		{
		}

		/// <summary>
		/// Build by loading a TTF file from an array of data
		/// </summary>
		/// <param name="data">source data file</param>
		public TrueTypeFont(byte[] data)
		{
			MemoryStream stream = new MemoryStream(data, 0, data.Length);
			Load(stream);
		}

		/// <summary>
		/// Build by loading a TTF file from a stream
		/// </summary>
		/// <param name="stream">source data stream</param>
		public TrueTypeFont(Stream stream)
		{
			Load(stream);
		}

		/// <summary>
		/// Build by loading a TTF file from a file on disk
		/// </summary>
		/// <param name="path">path to the TTF file on disk</param>
		public TrueTypeFont(string path)
		{
			// FileShare.ReadWrite lets the font be opened while another process holds it for
			// writing.
			using (FileStream stream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
			{
				Load(stream);
			}
		}

		private void Load(Stream stream)
		{
			// Locks on this instance so fields filled by the table readers are not updated by two
			// loads at once.
			lock (this)
			{
				TTF_HEAD head = new TTF_HEAD();
				head = (TTF_HEAD)MemTools.RawDeserialize(stream, head.GetType());
				// Font files store integers big-endian; on a little-endian host every field read
				// through RawDeserialize must be byte-swapped before use.
				head.dwScalerType	= Swap(head.dwScalerType);
				head.wNumberOfTables = Swap(head.wNumberOfTables);
				head.wSearchRange	= Swap(head.wSearchRange);
				head.wEntrySelector = Swap(head.wEntrySelector);
				head.wRangeShift	= Swap(head.wRangeShift);

				// Each table entry is read in directory order; table bodies are visited by seeking
				// away and back, so the directory stays the stream's sequential cursor.
				for (int i = 0; i < head.wNumberOfTables; i++)
				{
					TTF_TABLE table = new TTF_TABLE();
					table = (TTF_TABLE)MemTools.RawDeserialize(stream, table.GetType());
					table.dwTag			= Swap(table.dwTag);
					table.dwChecksum	= Swap(table.dwChecksum);
					table.dwOffset		= Swap(table.dwOffset);
					table.dwLength		= Swap(table.dwLength);

					switch (table.dwTag)
					{
					case TAG_NAME:
						ReadNameTable(stream, table.dwOffset);
						break;
					case TAG_OS_2:
						ReadOS2Table(stream, table.dwOffset);
						break;
					}
				}
			}
		}

		private void ReadNameTable(Stream stream, long tableOffset)
		{
			long pos = stream.Position;
			stream.Seek(tableOffset, SeekOrigin.Begin);

			// Read name-table header...
			TTF_NAME_TABLE nameTable = new TTF_NAME_TABLE();
			nameTable = (TTF_NAME_TABLE)MemTools.RawDeserialize(stream, nameTable.GetType());
			nameTable.wFormat		= Swap(nameTable.wFormat);
			nameTable.wCount		= Swap(nameTable.wCount);
			nameTable.wStringOffset = Swap(nameTable.wStringOffset);

			// Read name-table records...
			TTF_NAME_RECORD[] records = new TTF_NAME_RECORD[nameTable.wCount];
			for (int i = 0; i < nameTable.wCount; i++)
			{
				records[i] = (TTF_NAME_RECORD)MemTools.RawDeserialize(stream, records[i].GetType());
				records[i].wPlatformId			= Swap(records[i].wPlatformId);
				records[i].wSpecificEncoding	= Swap(records[i].wSpecificEncoding);
				records[i].wLanguageId			= Swap(records[i].wLanguageId);
				records[i].wNameId				= Swap(records[i].wNameId);
				records[i].wLength				= Swap(records[i].wLength);
				records[i].wOffsetFromStringOffset = Swap(records[i].wOffsetFromStringOffset);
			}

			for (int i = 0; i < nameTable.wCount; i++)
			{
				if (records[i].wPlatformId == PLATFORM_ID_MAC)
				{
					// Each Mac record's string is read from the table's string storage at the
					// offset given in the record.
					stream.Seek(tableOffset + nameTable.wStringOffset + records[i].wOffsetFromStringOffset, SeekOrigin.Begin);
					string result = StringTools.ReadAsciiString(stream, records[i].wLength);
					switch ((NameId)records[i].wNameId)
					{
                        case NameId.STYLE_ID:
                            break;
						case NameId.VERSION:
							// Only the presence of a Mac version record sets this flag; the string
							// itself is ignored.
							fShouldSwap = true;							
							break;
						case NameId.FAMILY:
							if (fFamilyName.Length == 0)
								fFamilyName = result;
							break;
						case NameId.STYLE:
							if (fStyle.Length == 0)
								fStyle = result;
							break;
						case NameId.FULL_NAME:
							fFullName = result;
							break;
						case NameId.POSTSCRIPT_NAME:
						{
							// SNOW LEOPARD/LION BACKWARD COMPATIBILITY: Lion uses a well known format on the 
							// Post Script which poses issues in that we cannot tell what the font's family name is.
							// Attempt to read the format. Otherwise, null the result, allowing the other fallbacks
							// to obtain the font's family. If the other fallbacks fail, the use what was previously saved
							// on Lion (for backwards compatibility). We should not really have to fallback to the 
							// post script name, but doing so should be harmless.
							int startIndex = 0;
							int index = result.IndexOf('+');
							if (index > -1) {
								startIndex = index + 1;
							}

							int endIndex = result.IndexOf(',', startIndex);
							if (endIndex == -1) {
								// If PostScript Names use spaces for style and name separators..
								endIndex = result.LastIndexOf(' ', startIndex);
							} 

							if (endIndex == -1) 
							{
								// Lion may use a hyphen as a font naming separator, but only if followed 
								// and preceeded by a known font-style usage..
								endIndex = result.IndexOf('-', startIndex);
								if (endIndex >= 0) 
								{
									string potential = result.Substring(endIndex);
									potential = potential.ToLower(System.Globalization.CultureInfo.InvariantCulture);

									// Validate conditions are met..
									if (!potential.StartsWith("-reg") &&
										!potential.StartsWith("-bol") &&
										!potential.StartsWith("-ita") &&
										!potential.StartsWith("-und"))
									{
										// A hyphen not followed by a recognised style prefix is
										// treated as part of the name, so the whole remainder
										// becomes the family.
										endIndex = -1; // skip all uses of PostScript..
									}
								}
							}

							if (endIndex == -1) 
							{
								endIndex = result.Length;
							}
							// Worked example: "ABCDEF+Arial,Bold" gives startIndex 7 and endIndex
							// 12, so family "Arial" and style ",Bold"; with no separator the whole
							// remainder becomes the family and the style is empty.
							fFamilyName = result.Substring(startIndex, endIndex - startIndex);
                            // This overwrites any family and style set by earlier records, while
                            // records read later only fill empty fields, so record order decides
                            // which name wins.
                            fStyle = result.Substring(endIndex);

							break;
						}
						case NameId.PREF_FAMILY:
							if (fFamilyName.Length == 0)
								fFamilyName = result;
							break;
						case NameId.PREF_STYLE:
							if (fStyle.Length == 0)
								fStyle = result;
							break;
					}
				}
			}

            // Reset here so a second name table does not keep flags from the first.
            fStyleMask = FontStyle.Regular;
			// Generate the style mask from the style name
			if (fStyle.Length > 0)
			{
				// Substring tests on the lowered name, so "Bold Italic" sets both Bold and Italic,
				// and "Semibold" also counts as bold.
				string style = fStyle.ToLower(CultureInfo.InvariantCulture);
				if (style.IndexOf("bold") >= 0)
					fStyleMask |= FontStyle.Bold;
				if (style.IndexOf("italic") >= 0)
					fStyleMask |= FontStyle.Italic;
				if (style.IndexOf("under") >= 0)
					fStyleMask |= FontStyle.Underline;
				if (style.IndexOf("strike") >= 0)
					fStyleMask |= FontStyle.Strikeout;
			}
            
			// Spaces and hyphens are removed so the family compares as one token, e.g. "Times New
			// Roman" becomes "TimesNewRoman".
			fFamilyName = StringTools.StripChars(fFamilyName, new char[] { ' ', '-' });
			// Restores the position within the table directory so the caller's loop reads the next
			// table entry.
			stream.Seek(pos, SeekOrigin.Begin);
		}

		private void ReadOS2Table(Stream stream, long tableOffset)
		{
			long pos = stream.Position;
			stream.Seek(tableOffset, SeekOrigin.Begin);

			TTF_OS2_TABLE t = new TTF_OS2_TABLE();
			t = (TTF_OS2_TABLE)MemTools.RawDeserialize(stream, t.GetType());
			t.wAvgCharWidth = Swap(t.wAvgCharWidth);
			// Only this field is swapped and kept; the rest of the struct is read just to advance
			// past it and is discarded.
			fAvgCharWidth = t.wAvgCharWidth;

			// Same restore as for the name table; the directory loop depends on it.
			stream.Seek(pos, SeekOrigin.Begin);
		}

		#region TTF header and table structures
		/// <summary>
		/// Pack = 1 keeps the struct layout byte-for-byte equal to the file layout, so no padding
		/// is read between fields.
		/// </summary>
		[StructLayout(LayoutKind.Sequential, Pack = 1, CharSet = CharSet.Unicode)]
		private struct TTF_HEAD
		{
			public uint  dwScalerType;	// TrueType version [should be 0x00010000]
			public ushort wNumberOfTables;
			public ushort wSearchRange;
			public ushort wEntrySelector;
			public ushort wRangeShift;
		};

		[StructLayout(LayoutKind.Sequential, Pack = 1, CharSet = CharSet.Unicode)]
		private struct TTF_NAME_RECORD
		{
			public ushort wPlatformId; // 0/3, 1/0, 3/0, 3/1
			public ushort wSpecificEncoding;
			public ushort wLanguageId;
			public ushort wNameId; // 4/18/19
			public ushort wLength;
			public ushort wOffsetFromStringOffset;
		};

		[StructLayout(LayoutKind.Sequential, Pack = 1, CharSet = CharSet.Unicode)]
		private struct TTF_NAME_TABLE
		{
			public ushort wFormat;
			public ushort wCount;
			public ushort wStringOffset;
		};

		[StructLayout(LayoutKind.Sequential, Pack = 1, CharSet = CharSet.Unicode)]
		private struct TTF_OS2_TABLE
		{
			public ushort wVersion;
			public ushort wAvgCharWidth;
			public ushort wWeightClass;
			public ushort wWidthClass;
			public ushort wTypeFlags;
			public ushort wSubscriptXSize;
			public ushort wSubscriptYSize;
			public ushort wSubscriptXOffset;
			public ushort wSubscriptYOffset;
			public ushort wSuperscriptXSize;
			public ushort wSuperscriptYSize;
			public ushort wSuperscriptXOffset;
			public ushort wSuperscriptYOffset;
			public ushort wStrikeoutSize;
			public ushort wStrikeoutPosition;
			public ushort wFamilyClass;
			public ushort wPanose1;
			public ushort wPanose2;
			public ushort wPanose3;
			public ushort wPanose4;
			public ushort wPanose5;
			public uint dwCharRange1;
			public uint dwCharRange2;
			public uint dwCharRange3;
			public uint dwCharRange4;
			public uint dwVendorId;
			public ushort wSelection;
			public ushort wFirstCharIndex;
			public ushort wLastCharIndex;
		};

		[StructLayout(LayoutKind.Sequential, Pack = 1, CharSet = CharSet.Unicode)]
		private struct TTF_TABLE
		{
			public uint dwTag;			// Unique 4-byte ID
			public uint dwChecksum;		// Table checksum for error checking
			public uint dwOffset;		// Offset from beginning of TrueType font file
			public uint dwLength;		// Length of table
		};
		#endregion

		#region Type enumerations (Name table NameId)
		private enum NameId
		{
			COPYRIGHT	= 0,
			FAMILY		= 1,
			STYLE		= 2,
			STYLE_ID	= 3,
			FULL_NAME	= 4,
			VERSION		= 5,
			POSTSCRIPT_NAME = 6,
			TRADEMARK	= 7,
			MANUFACTURER = 8,
			DESIGNER	= 9,
			DESCRIPTION	= 10,
			VENDOR_URL	= 11,
			DESIGNER_URL = 12,
			LICENSE		= 13,
			LICENSE_URL	= 14,
			RESERVED	= 15,
			PREF_FAMILY	= 16,
			PREF_STYLE	= 17,
			MAC_MENU	= 18,
			SAMPLE_TEXT	= 19,
		};
		#endregion

		public string FamilyName { get { return fFamilyName; } }
		public string Style { get { return fStyle; } }
		public string FullName { get { return fFullName; } }
		public string Description { get { return fDescription; } }
		public FontStyle StyleMask { get { return fStyleMask; } }
		public int AverageCharWidth { get { return fAvgCharWidth; } }
		public bool ShouldSwap { get { return fShouldSwap; } }
	}
}
