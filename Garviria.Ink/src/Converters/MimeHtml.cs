#region Using directives

using System;
using System.IO;
using System.Collections;
using System.Drawing.Imaging;
using System.Drawing;
using System.Globalization;
using System.Text;

#endregion
namespace Garviria.Ink.Converters
{
	internal class MimeHtml
	{
		/// <summary>
		/// 76 is the maximum length MIME allows for an encoded line, and ToMimeLines uses it to
		/// wrap the base64 image data.
		/// </summary>
		private const int MAX_MIME_LINE = 76;
		private string fHtmlBody;
		private string fBoundary;
		private ArrayList fAttachments;

		public MimeHtml()
		{
			fAttachments = new ArrayList();
			fHtmlBody = "<HTML><HEAD></HEAD><BODY>Replace the HtmlBody " +
					   "property.</BODY></HTML>";
			//generate a boundary
			Random rnd = new Random();
			// The boundary separates the parts in Save, so a random number is added to make it
			// unlikely to appear inside the body or the attachment data.
			fBoundary = string.Format(CultureInfo.InvariantCulture, 
                    "====_=_GarviriaMhtmlBoundary{0}====", rnd.Next(int.MaxValue));
		}

		/// <summary>
		/// Cuts the input into 76-character chunks, each ending with CRLF. For example, 160
		/// characters become lines of 76, 76 and 8. Empty input gives an empty string.
		/// </summary>
		private string ToMimeLines(string input)
		{
			StringBuilder builder = new StringBuilder(input.Length +
				input.Length/MAX_MIME_LINE * 2);
			for (int i=0; i < input.Length; i += MAX_MIME_LINE)
			{
				string newline;

				if (input.Length <= i + MAX_MIME_LINE)
					newline = input.Substring(i);
				else
					newline = input.Substring(i, MAX_MIME_LINE);

				builder.Append(newline);
				builder.Append("\r\n");
			}
			return (builder.ToString());
		}

		public string HtmlBody 
		{
			get { return fHtmlBody; }
            // The body is written as quoted-printable, where '=' starts an escape, so each '=' is
            // stored as "=3D". The getter returns this escaped text.
            set { fHtmlBody = value.Replace("=", "=3D"); }
		}

		/// <summary>
		/// The output order is the MIME header, the multipart preamble, the HTML part, and then
		/// each attachment in the order it was added. A "--boundary" line comes before each part,
		/// and "--boundary--" closes the message.
		/// </summary>
		public void Save(Stream stream)
		{
			System.IO.StreamWriter sw = new System.IO.StreamWriter(stream);
			sw.WriteLine("MIME-Version: 1.0");

			//create the message data to be sent
			const string msg =
				"This is a multi-part message in MIME format.";
			string contentType = string.Format(CultureInfo.InvariantCulture,
				"Content-Type: multipart/related;\r\n boundary=\"{0}\"", fBoundary);
			string encode = "Content-Transfer-Encoding: binary";
			Attachment message = new Attachment(msg, contentType, encode);

			//write attachment
			message.Save(sw);

			//now write the html body
			sw.WriteLine("--" + fBoundary);
			Attachment part = new Attachment(fHtmlBody,
				"Content-Type: text/html; charset=utf-8",
                "Content-Transfer-Encoding: quoted-printable");
            part.Save(sw);

			//write each attachment
			foreach (Attachment attach in fAttachments)
			{
				sw.WriteLine("--" + fBoundary);
				attach.Save(sw);
			}

			//write the ending boundary
			sw.WriteLine("--" + fBoundary + "--");
			// The writer is flushed but not disposed, so the caller's stream stays open.
			sw.Flush();
		}

		public void AddAttachment(object attachment, string contentId)
		{
			if (attachment is System.Drawing.Image) 
			{
				System.Drawing.Image img = (System.Drawing.Image)attachment;

				// The image is encoded as PNG and converted to base64. Only the first Length bytes
				// of the buffer are used, because GetBuffer can return unused extra capacity.
				MemoryStream stream = new MemoryStream();
				img.Save(stream, ImageFormat.Png);
				stream.Seek(0, SeekOrigin.Begin);

				//convert image bytes to base 64
				string base64 = ToMimeLines(
					Convert.ToBase64String(stream.GetBuffer(), 0, (int)stream.Length));

                // The Content-ID header is added only when an id is given.
                if ( contentId.Length > 0 )
                {
				    contentId = "Content-ID: " + contentId;
                }

				//create new attachment to store
				Attachment part = new Attachment(base64, "Content-Type: image/png",
					"Content-Transfer-Encoding: base64", contentId);
				fAttachments.Add(part);
			} 
			else 
			{
				throw new ApplicationException("The MimeHtml class doesn't " +
					"support this attachment object type");
			}
		}
	}
}
