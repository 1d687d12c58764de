using System.IO;

namespace Garviria.Ink.Converters.RtfParser
{
	/// <summary>
	/// The main reader for Rtf data. It relies on a lexer to provide the tokens
	/// and a parser to receive the output.
	/// </summary>
	internal class RtfReader
	{
		private TextReader	rtf;
		private RtfLex		lex;
		private	RtfToken	tok;
		private SARParser	reader;

		public RtfReader(SARParser reader)
		{
			lex = null;
			tok = null;
			rtf = null;

			this.reader = reader;
		}
		/// <summary>
		/// Sets up the reader to read from a stream.
		/// </summary>
		/// <param name="stream">The stream containing the Rtf data.</param>
		/// <returns>Zero.</returns>
		public int LoadRtfFile(Stream stream)
		{
			int		rc = 0;
			// The reader keeps the stream wrapped here; it is not disposed by this class.
			rtf = new System.IO.StreamReader(stream);
			lex = new RtfLex((System.IO.StreamReader)rtf);
			return(rc);
		}
		/// <summary>
		/// Sets up the reader to read from a string.
		/// </summary>
		/// <param name="text">The Rtf text.</param>
		/// <returns>Zero.</returns>
		public int LoadRtfText(string text)
		{
			int		rc = 0;
			rtf = new StringReader(text);
			lex = new RtfLex((StringReader)rtf);
			return(rc);
		}
		/// <summary>
		/// Starts the parser process.
		/// </summary>
		/// <returns>Zero, or -1 if an unknown token was met.</returns>
		public int Parse()
		{
			int			rc = 0;

			reader.StartRtfDocument();
			// The loop ends only on an EOF token, so a lexer that never yields one would keep this
			// loop running.
			for (tok = lex.nextToken(); tok.type != TOKEN_TYPE.EOF; tok = lex.nextToken()) 
			{
				switch (tok.type) 
				{
					case TOKEN_TYPE.GROUP_START:
						reader.StartRtfGroup();
						break;	
					case TOKEN_TYPE.GROUP_END:
						reader.EndRtfGroup();
						break;
					case TOKEN_TYPE.KEYWORD:
						reader.RtfKeyword(tok.key, tok.hasParam, tok.param);
						break;
					case TOKEN_TYPE.CONTROL:
						reader.RtfControl(tok.key, tok.hasParam, tok.param);
						break;
					case TOKEN_TYPE.TEXT:
						reader.RtfText(tok.key);
						break;
					default:
						// An unknown token type does not stop parsing; it is skipped and only the
						// return code records it.
						rc = -1;
						break;
				}
			}

			// EndRtfDocument runs even when an unknown token was met, so the parser always sees a
			// matching start and end.
			reader.EndRtfDocument();
			return(rc);
		}
	}
}
