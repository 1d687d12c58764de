/*
 * Holds one MHTML attachment part and writes it out as header lines, then a blank line, the data
 * and a closing blank line; the content-id header is written only when it is non-empty.
 */
namespace Garviria.Ink.Converters
{
	using System.IO;
	using System.Drawing.Imaging;

	/// <summary>
	/// An attachment for an MHTML file.
	/// </summary>
	internal class Attachment
	{
		private string fData;
		private string fContentType;
		private string fTransferEncoding;
		private string fContentId;

		public Attachment(string data, string contentType, string transferEncoding)
			: this(data, contentType, transferEncoding, "")
		{
		}

		public Attachment(string data, string contentType, string transferEncoding, string contentId)
		{
			fData = data;
			fContentType = contentType;
			fTransferEncoding = transferEncoding;
			fContentId = contentId;
		}

		public void Save(StreamWriter strWriter)
		{
			strWriter.WriteLine(fContentType);
			strWriter.WriteLine(fTransferEncoding);

			// The three-argument constructor passes an empty content id, so attachments built with
			// it get no content-id line.
			if (fContentId.Length > 0)
			{
				strWriter.WriteLine(fContentId);
			}

			strWriter.WriteLine("");
			strWriter.WriteLine(fData);
			strWriter.WriteLine("");
		}
	}
}
