namespace Garviria.Ink.Converters
{
	using System.Drawing;
	using System.Drawing.Imaging;
	using System.Globalization;
	using System.IO;
	using System.Text;

	using Garviria.Ink.Note;
	using Garviria.Ink.Scribble;

	using Microsoft.Ink;

	using Graphics = System.Drawing.Graphics;

	/// <summary>
	/// Additional information for MHTML exports.
	/// </summary>
	public sealed class MhtmlInformation
	{
		// The title of the mhtml page
		private string fTitle = "";

		// The *optional* html that goes at the top of the page.
		private string fTopText = "<P>InfiNotes controls by <a href=\"http://www.infinotes.example\">Garviria Labs</a>.</P>\r\n";

		// The *optional* html that goes at the bottom of the page.
		private string fBottomText = "";

		// The html that goes in between each scribble page.
		private string fBreakText = "<hr>";


		public MhtmlInformation()
		{
		}

		public string Title
		{
			get
			{
				return this.fTitle;
			}
			set
			{
				this.fTitle = value;
			}
		}

		public string TopText
		{
			get
			{
				return this.fTopText;
			}
			set
			{
				this.fTopText = value;
			}
		}

		public string BreakText
		{
			get
			{
				return this.fBreakText;
			}
			set
			{
				this.fBreakText = value;
			}
		}

		public string BottomText
		{
			get
			{
				return this.fBottomText;
			}
			set
			{
				this.fBottomText = value;
			}
		}
	}

	/// <summary>
	///	This class supports exporting Mhtml files.
	/// </summary>
	public sealed class Mhtml
	{
		private Mhtml() {}

		/// <summary>
		/// Converts a Note document into an MHTML file.
		/// </summary>
		/// <param name="document">The Note document.</param>
		/// <param name="stream">The output stream.</param>
		public static void ExportNote(Garviria.Ink.Note.Document document, Stream stream)
		{
			// Uses the default header, page break and footer texts.
			ExportNote(document, stream, new MhtmlInformation());
		}

		/// <summary>
		/// Converts a Note document into an MHTML file.
		/// </summary>
		/// <param name="document">The Note document.</param>
		/// <param name="stream">The output stream.</param>
		/// <param name="information">Additional MHTML information.</param>
		public static void ExportNote(Garviria.Ink.Note.Document document, Stream stream, MhtmlInformation information)
		{
			ExportNote(document, stream, information, new Garviria.Ink.Note.Renderer());
		}

		/// <summary>
		/// Converts a Note document into an MHTML file.
		/// </summary>
		/// <param name="document">The Note document.</param>
		/// <param name="stream">The output stream.</param>
		/// <param name="information">Additional MHTML information.</param>
		/// <param name="renderer">How to render the Note document.</param>
		public static void ExportNote(Garviria.Ink.Note.Document document, Stream stream, MhtmlInformation information, Garviria.Ink.Note.Renderer renderer)
		{
			// A Note document is rendered as a single image, named Page_1.
			MimeHtml mimeHtml = new MimeHtml();
			StringBuilder htmlText = new StringBuilder();

			htmlText.Append("<HTML>\r\n");
			htmlText.Append("<HEAD>\r\n");
			if (information.Title.Length > 0)
			{
				htmlText.AppendFormat("<TITLE>{0}</TITLE>\r\n", information.Title);
			}
			htmlText.Append("</HEAD>\r\n");
			htmlText.Append("<BODY>\r\n");
			htmlText.Append(information.TopText);

			// The image is rendered into memory and then read back as a Bitmap so it can be
			// attached.
			System.IO.Stream iStream = new MemoryStream();

			Image.ExportNote(document, iStream, renderer);
			iStream.Seek(0, SeekOrigin.Begin);
			System.Drawing.Bitmap bitmap = new System.Drawing.Bitmap(iStream);

			// The attachment name must equal the cid in the IMG tag so the page can find its
			// image.
			mimeHtml.AddAttachment(bitmap, string.Format(CultureInfo.InvariantCulture, "Page_{0}.png", 1 ));
			htmlText.Append(string.Format(CultureInfo.InvariantCulture, "<IMG src='cid:Page_{0}.png'><BR><BR>\r\n", 1));

			htmlText.Append(information.BottomText);
			htmlText.Append("</BODY>\r\n");
			htmlText.Append("</HTML>");

			// Add the main Html part
			mimeHtml.HtmlBody = htmlText.ToString();

			// output to stream
			mimeHtml.Save(stream);
		}

		/// <summary>
		/// Converts a Scribble document into an MHTML file.
		/// </summary>
		/// <param name="document">The Scribble document.</param>
		/// <param name="stream">The output stream.</param>
		public static void ExportScribble(Garviria.Ink.Scribble.Document document, Stream stream)
		{
			ExportScribble(document, stream, new MhtmlInformation());
		}

		/// <summary>
		/// Converts a Scribble document into an MHTML file.
		/// </summary>
		/// <param name="document">The Scribble document.</param>
		/// <param name="stream">The output stream.</param>
		/// <param name="information">Additional Mhtml information.</param>
		public static void ExportScribble(Garviria.Ink.Scribble.Document document, Stream stream, MhtmlInformation information)
		{
			int[] pages = new int[document.Pages.Count];
			for (int i = 0; i < pages.Length; i++)
				pages[i] = i;

			ExportScribble(document, stream, information, pages);
		}

		/// <summary>
		/// Converts a Scribble document into an MHTML file.
		/// </summary>
		/// <param name="document">The Scribble document.</param>
		/// <param name="stream">The output stream.</param>
		/// <param name="information">Additional Mhtml information.</param>
		/// <param name="page">The page number to export.</param>
		public static void ExportScribble(Garviria.Ink.Scribble.Document document, Stream stream, MhtmlInformation information, int page)
		{
			ExportScribble(document, stream, information, new int[] { page });
		}

		/// <summary>
		/// Converts a Scribble document into an MHTML file.
		/// </summary>
		/// <param name="document">The Scribble document.</param>
		/// <param name="stream">The output stream.</param>
		/// <param name="information">Additional Mhtml information.</param>
		/// <param name="pages">Page numbers to export.</param>
		public static void ExportScribble(Garviria.Ink.Scribble.Document document, Stream stream, MhtmlInformation information, int[] pages)
		{
			ExportScribble(document, stream, information, pages, new Garviria.Ink.Scribble.Renderer());
		}

		/// <summary>
		/// Converts a Scribble document into an MHTML file.
		/// </summary>
		/// <param name="document">The Scribble document.</param>
		/// <param name="stream">The output stream.</param>
		/// <param name="information">Additional Mhtml information.</param>
		/// <param name="pages">Page numbers to export.</param>
		/// <param name="renderer">How to render the scribble document.</param>
		public static void ExportScribble(Garviria.Ink.Scribble.Document document, Stream stream, MhtmlInformation information, int[] pages, Garviria.Ink.Scribble.Renderer renderer)
		{
			MimeHtml mimeHtml = new MimeHtml();
			StringBuilder htmlText = new StringBuilder();

			htmlText.Append("<HTML>\r\n");
			if (information.Title.Length > 0)
			{
				htmlText.AppendFormat("<TITLE>{0}</TITLE>\r\n", information.Title);
			}

			htmlText.Append("<HEAD>\r\n");
			htmlText.Append("</HEAD>\r\n");
			htmlText.Append("<BODY>\r\n");
			htmlText.Append(information.TopText);

			// The break text goes only between pages, never before the first or after the last.
			for (int i = 0; i < pages.Length; i++)
			{
				int pageIdx = pages[i];
				if (i > 0)
				{
					// Add page breaks after first page:
					htmlText.Append(information.BreakText);
				}

				// Each page gets its own stream and bitmap.
				System.IO.Stream iStream = new MemoryStream();

				Image.ExportPage(document, pageIdx, iStream, renderer);
				iStream.Seek(0, SeekOrigin.Begin);
				System.Drawing.Bitmap bitmap = new System.Drawing.Bitmap(iStream);

				// Names use the page index, so listing the same page twice gives two attachments
				// with the same id.
				mimeHtml.AddAttachment(bitmap, string.Format(CultureInfo.InvariantCulture, "Page_{0}.png", pageIdx));
				htmlText.Append(string.Format(CultureInfo.InvariantCulture, "<IMG src='cid:Page_{0}.png'><BR><BR>\r\n", pageIdx));
			}

			htmlText.Append(information.BottomText);
			htmlText.Append("</BODY>\r\n");
			htmlText.Append("</HTML>");

			// Add the main Html part
			mimeHtml.HtmlBody = htmlText.ToString();

			// output to stream
			mimeHtml.Save(stream);
		}
	}
}
