/*
 * Walks a print spool stream record by record to pull out embedded EMF images. The constructor
 * makes one full pass, counting EMF records and skipping each image's bytes, then rewinds to the
 * start. After that, ReadEmf returns the images in order, one per call, from the same reader. The
 * job name is captured whenever a job info record is passed. A zero size from the scanner stands
 * for end of file, a rejected record or no further images.
 */
using System;
using System.IO;

namespace Garviria.Ink.Scribble
{
	internal class SpoolFileReader
	{
        private Stream fSpoolFile;
		private BinaryReader fSpoolStream;
		private String fPrintJobName = "<unknown>";
		private int fImageCount = 0;

		private enum SpoolCommand 
		{
			Eof = 0,
			Print_status = 3,
			Emf_record = 12,
			Prev_link = 13,
			Prev_link2 = 14,
			Unknown2 = 15,
			Unknown = 16,
			Private_font = 21,
			Job_info = 65536,
		}

		// Parse through the spool file to figure out how many images are contained within it
		public SpoolFileReader(Stream spoolFile)
		{
			fSpoolFile = spoolFile;
			fSpoolStream = new BinaryReader(spoolFile);
			while(true)
			{
				// Counting stops at the first zero size, so an EMF record with size zero also ends
				// the count.
				int size = SeekToEMFAndReturnSize(fSpoolStream);
				if(size == 0)
					break;

				fImageCount++;
				// Skips the image payload so the next scan starts at the following record.
				fSpoolFile.Seek(size,System.IO.SeekOrigin.Current);
			}
			// Rewinds so the first ReadEmf call starts at the first record.
			fSpoolFile.Seek(0,System.IO.SeekOrigin.Begin);
		}
		
		public byte[] ReadEmf()
		{
			int size = SeekToEMFAndReturnSize(fSpoolStream);
			// Once the scanner reports zero, this and every later call return null.
			if(size == 0)
				return null;
			
			byte[] imageBytes = new byte[size];
			fSpoolStream.Read(imageBytes,0,size);

			return imageBytes;
		}

		public String PrintJobName
		{
			get
			{
				// Locks on this instance around both the job name and the image count.
				lock(this)
				{
					return fPrintJobName;
				}
			}
			set
			{
				lock(this)
				{
					fPrintJobName = value;
				}
			}
		}

		public int ImageCount
		{
			get
			{
				lock(this)
				{
					return fImageCount;
				}
			}
		}

		private int SeekToEMFAndReturnSize(BinaryReader fSpoolStream) 
		{
			// Each pass reads a 4-byte command code and then that command's fields; an
			// unrecognized code consumes only the code itself.
			while(fSpoolStream.BaseStream.Position != fSpoolStream.BaseStream.Length)
			{
				SpoolCommand command = (SpoolCommand) fSpoolStream.ReadInt32();

				switch (command)
				{
					case SpoolCommand.Eof:
						return 0;

					case SpoolCommand.Print_status:
					{
						int size = fSpoolStream.ReadInt32();
						// A negative size or one running past the end of the stream stops the scan
						// as if at end of file.
						if(size < 0 || size > fSpoolStream.BaseStream.Length - fSpoolStream.BaseStream.Position)
							return 0;
						fSpoolStream.BaseStream.Seek(size,System.IO.SeekOrigin.Current);
					}
						break;

					case SpoolCommand.Emf_record:
					{
						int size = fSpoolStream.ReadInt32();
						if(size < 0 || size > fSpoolStream.BaseStream.Length - fSpoolStream.BaseStream.Position)
							return 0;
						// Leaves the stream on the first EMF byte, which both ReadEmf and the
						// constructor's skip depend on.
						return size;
					}
					case SpoolCommand.Prev_link:
					case SpoolCommand.Prev_link2:
					{
						fSpoolStream.ReadInt32(); // previous offset
						fSpoolStream.ReadInt32(); // next offset
						fSpoolStream.ReadInt32(); // reference address
					}
						break;

					case SpoolCommand.Unknown2:
					{
						fSpoolStream.ReadInt32(); // previous offset
						fSpoolStream.ReadInt32(); // next offset
						fSpoolStream.ReadInt32(); // reference address
					}
						break;

					case SpoolCommand.Unknown:
						fSpoolStream.ReadInt32(); // previous offset
						break;

					case SpoolCommand.Private_font:
					{
						fSpoolStream.ReadInt32(); // identification
						fSpoolStream.ReadInt32(); // size
						fSpoolStream.ReadInt32(); // attributes (0x2000 font is bit imaged, 0x0f = unique number)
					}
						break;

					case SpoolCommand.Job_info:
					{
						long position = fSpoolStream.BaseStream.Position;

						int size = fSpoolStream.ReadInt32(); // size of whole payload
						fSpoolStream.ReadInt32(); // flags
						fSpoolStream.ReadInt32(); // reserved 

						// read unicode string up to size typically 0x100 in length
						int max = size;
						// Reads at most 256 UTF-16 units and stops early at a zero character.
						if(max > 256)
							max = 256;

						fPrintJobName = "";
						for(int i = 0; i < max; i++)
						{
							short ch = fSpoolStream.ReadInt16();
							if(ch == 0)
								break;
							fPrintJobName += (Char) ch;
						}

						// Position must always fall on an 4-byte boundary
						long next = position + size - sizeof(Int32);
						// The size is counted from the command code, four bytes before position;
						// position 100 and size 272 give next 368.
						if(size < sizeof(Int32) || next > fSpoolStream.BaseStream.Length)
							return 0;
						fSpoolStream.BaseStream.Position = next;
					}
						break;

					default:
						break;

				}//switch
			}//while

			return 0;
		}
	}
}
