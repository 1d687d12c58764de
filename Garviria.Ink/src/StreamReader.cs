/*
 * Reads UTF-8 text from a stream one line at a time, or all at once to the end, without reading
 * ahead. The stream's Position therefore stays just past what was consumed. Position and Length
 * are used, so the stream must support seeking. Dispose does nothing and leaves the stream open.
 */
using System;
using System.IO;
using System.Text;

namespace Garviria.Ink
{
	internal class StreamReader
		: IDisposable
	{
		private Stream fStream;

		public void Dispose()
		{
		}

		public StreamReader(Stream stream)
		{
			fStream = stream;
		}

		public string ReadLine()
		{
			if (fStream.Position == fStream.Length)
			{
				return null;
			}
			byte[] buff;
			using (System.IO.MemoryStream ms = new System.IO.MemoryStream())
			{
				int intValue = fStream.ReadByte();
				// Reads byte by byte up to '\n' and drops every '\r'. The newline is consumed but
				// not returned.
				while (intValue != -1 && intValue != '\n')
				{
					if (intValue != '\r')
						ms.WriteByte((byte)intValue);
					intValue = fStream.ReadByte();
				}
				buff = ms.ToArray();
			}
			return Encoding.UTF8.GetString(buff);			
		}

		public string ReadToEnd()
		{
			if (fStream.Position == fStream.Length)
			{
				return "";
			}
			byte[] buff = new byte[fStream.Length - fStream.Position];
			fStream.Read(buff, 0, buff.Length);
			return Encoding.UTF8.GetString(buff);
		}

		public Stream BaseStream
		{
			get { return fStream; }
		}
	}
}
