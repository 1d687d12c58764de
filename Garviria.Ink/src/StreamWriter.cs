/*
 * Writes strings to a stream as UTF-8 with no byte-order mark and ends lines with CRLF. Null
 * strings write nothing, and Dispose leaves the stream open.
 */
using System;
using System.IO;
using System.Text;

namespace Garviria.Ink
{
	internal class StreamWriter 
		: IDisposable
	{
		private Stream fStream;

		public void Dispose()
		{
		}

		public StreamWriter(Stream stream)
		{
			fStream = stream;
		}

		public void WriteLine(string value)
		{
			Write(value);
			WriteLine();
		}

		public void WriteLine()
		{
			Write("\r\n");
		}

		public void Write(string value)
		{
			if (value != null)
			{
				byte[] buff = Encoding.UTF8.GetBytes(value);
				fStream.Write(buff, 0, buff.Length);
			}
		}

		public void Flush()
		{
			fStream.Flush();
		}
	}

}
