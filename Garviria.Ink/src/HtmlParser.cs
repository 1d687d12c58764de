/*
 * Tokenizes HTML text one step at a time, using the base parser's Source and Index. Parse returns
 * a decoded character, or returns '\0' after consuming a whole tag. In that case the tag name is
 * left in fTag and its attributes in the base attribute list. GetTag copies that tag into a
 * separate AttributeList, and BuildTag writes it back out as tag text. Both read the state left by
 * the last Parse that returned '\0', and the next tag replaces it.
 */
using System;
using System.Text;
using Attribute = Garviria.Ink.Converters.RtfParser.Attribute;
using AttributeList = Garviria.Ink.Converters.RtfParser.AttributeList;

namespace Garviria.Ink
{
	/// <summary>
	/// A very simple parser for HTML tags.
	/// </summary>
	internal class HtmlParser : Parse
	{
		public AttributeList GetTag()
		{
			// The returned list holds clones rather than the parser's own attribute objects, so it
			// keeps its contents when the next tag is parsed.
			AttributeList tag = new AttributeList();
			tag.Name = fTag;
			foreach ( Attribute attr in List )
				tag.Add( (Attribute)attr.Clone() );
			return tag;
		}
		
		public string BuildTag()
		{
			StringBuilder sb = new StringBuilder( "<" );
			sb.Append( fTag );
			// The loop ends at the first index where the indexer yields null, not at a stored
			// count.
			for ( int i=0; this[i] != null; i++ )
			{
				sb.Append( " " );
				// An attribute without a value is written as its bare name, wrapped in its
				// delimiter if it has one.
				if ( this[i].Value == null )
                {
					if ( this[i].Delim != '\0' )
						sb.Append( this[i].Delim );
					sb.Append( this[i].Name );
					if ( this[i].Delim != '\0' )
						sb.Append( this[i].Delim );
                }
				else
                {
                    // With name width, value 10 and delimiter '"', this writes width="10", so a
                    // tag img gives <img width="10">.
                    sb.Append( this[i].Name );
                    if ( this[i].Value != null )
                    {
						sb.Append( "=" );
						if ( this[i].Delim != '\0' )
							sb.Append( this[i].Delim );
						sb.Append( this[i].Value );
						if ( this[i].Delim != '\0' )
							sb.Append( this[i].Delim );
                    }
                }
			}
			sb.Append( ">" );
			
			return sb.ToString();
		}
		
		protected void ParseTag()
		{
			// The name and attribute list are reset so nothing from the previous tag survives.
			fTag = "";
			Clear();
		
			if ( GetCurrentChar() == '!' &&
				 GetCurrentChar(1) == '-' &&
				 GetCurrentChar(2) == '-' )
			{
				// Treat comments specially...
				while ( ! Eof() )
				{
					// Note: Purposely not checking for EOF in this test, so we can report that we're
					// missing end of comment.
					if ( GetCurrentChar() == '-' &&
						 GetCurrentChar(1) == '-' &&
						 GetCurrentChar(2) == '>' )
						 break;

					// Comment text is gathered into fTag. For "<!-- hi -->", fTag becomes "!-- hi
					// " here and then "!-- hi --" after the next line.
					fTag += GetCurrentChar();
					Advance();
				}
				fTag += "--";	// We dropped '->'

				// Purposely not checking EOF in these two lines, so we report missing
				// end of comment.
				Advance();
				// The three Advance calls step over the closing "-->".
				Advance();
				Advance();
				
				ParseDelim = '\0';
			}
			else
			{
                // The tag name runs up to the first whitespace or '>'. For "<a href=x>" it is "a",
                // since Parse has already skipped the '<'.
                while ( ! Eof() )
                {
                    if ( IsWhiteSpace( GetCurrentChar() ) || GetCurrentChar() == '>' )
                        break;
                    fTag += GetCurrentChar();
                    Advance();
                }

				EatWhiteSpace();
				while ( GetCurrentChar() != '>' )
				{
					// Name, value and delimiter are reset before each attribute so that values
					// from the previous attribute do not carry over.
					ParseName = "";
					ParseValue = "";
					ParseDelim = '\0';
					
					ParseAttributeName();
					// An attribute directly followed by '>' is stored without parsing a value, and
					// the tag ends.
					if ( GetCurrentChar() == '>' )
                    {
                        AddAttribute();
						break;
                    }

					ParseAttributeValue();
					AddAttribute();
				}
				// Steps over the closing '>', so the next Parse starts at the text after the tag.
				Advance();
			}
		}
		
		public char Parse()
		{
			char ch = GetCurrentChar();
			
			if ( ch == '<' )
			{
				// Upper-casing with the invariant culture lets lowercase tag names pass the A to Z
				// test.
				char upper = Char.ToUpper( GetCurrentChar(1), System.Globalization.CultureInfo.InvariantCulture );
				if ( ( upper >= 'A' && upper <= 'Z' ) ||
					 upper == '!' ||
					 upper == '/' )
				{
					Advance();
					ParseTag();
					return '\0';	// Signal a tag...
				}
				else
				{
					// A '<' that is not followed by a letter, '!' or '/' is returned as an
					// ordinary character and does not start a tag.
					return AdvanceCurrentChar();    // Differentiate from &gt;
				}
			}
			else if ( ch == '&' )
			{
				// With entity parsing off, '&' is returned as plain text.
				if ( !ParseEntities )
					return AdvanceCurrentChar();    // Differentiate from &amp;

				// The sequence "&&" consumes both characters and yields a single '&'.
				if ( GetCurrentChar(1) == '&' )
				{
					Advance( 2 );
					return '&';
				}

                // The scan takes at most 11 characters after '&' that are letters, digits or '#'.
                // ent keeps the leading '&', so "&amp;" gives "&amp".
                int posSemi = Index + 1;
                for ( ; posSemi < Index+12 && posSemi < Source.Length; posSemi++ )
                    if ( Source[posSemi] != '#' && ! Char.IsLetterOrDigit( Source, posSemi ) )
                        break;

				// The scan stops at the first character that is neither a letter, a digit nor '#',
				// so ';' is left outside ent.
				string ent = Source.Substring( Index, posSemi - Index );
				// "&#65;" gives ent "&#65", parses "65" and skips the optional ';'. "&#x41" parses
				// "41" as hex. Digits that do not parse, such as "&#12ab" or "&#", pass through as
				// an unrecognized name does.
				if ( ent.Length > 1 && ent[1] == '#' )
				{
					string digits = ent.Substring( 2 );
					UInt32 val;
					bool parsed;
					// An 'x' or 'X' after '#' selects hex parsing of the rest, so "&#x41" parses
					// "41" in base 16.
					if ( digits.Length > 0 && ( digits[0] == 'x' || digits[0] == 'X' ) )
						parsed = UInt32.TryParse( digits.Substring( 1 ), System.Globalization.NumberStyles.AllowHexSpecifier, System.Globalization.CultureInfo.InvariantCulture, out val );
					else
						parsed = UInt32.TryParse( digits, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, out val );
					if ( !parsed )
						return AdvanceCurrentChar();
					// The whole entity is consumed only after it parses. A failed parse returns
					// the '&' without skipping the rest.
					Advance( ent.Length );
					if ( GetCurrentChar() == ';' )
						Advance();

					// Values below 256 are decoded as a single byte through code page 1252. Larger
					// values are cast straight to a char.
					if ( val < 256 )
                    {
						// Use Latin as default, not sure which we should really use...
						return System.Text.Encoding.GetEncoding( 1252 ).GetString( new Byte[] { (Byte)val } )[0];
                    }
					else
					{
						return (Char)val;
					}
				}
				
				char rtn;
				// Names are matched case-sensitively, so "&Auml" and "&auml" give different
				// characters.
				switch ( ent )
				{
					case "&lt" : rtn = '<'; break;
					case "&gt" : rtn = '>'; break;
					case "&amp" : rtn = '&'; break;
					case "&nbsp" : rtn = ' '; break;
					case "&quot" : rtn = '\x0022'; break;
					case "&quote" : rtn = '"'; break;		// Some treat quote like quot
					case "&laquo" : rtn = '\x00ab'; break;
					case "&raquo" : rtn = '\x00bb'; break;
					case "&para" : rtn = '\x00b6'; break;
					case "&acute" : rtn = '\x00b4'; break;
					case "&cedil" : rtn = '\x00b8'; break;
					case "&macr" : rtn = '\x00af'; break;
					case "&brvbar" : rtn = '\x00a6'; break;
					case "&sect" : rtn = '\x00a7'; break;
					case "&frac14" : rtn = '\x00bc'; break;
					case "&frac12" : rtn = '\x00bd'; break;
					case "&frac34" : rtn = '\x00be'; break;
					case "&sup1" : rtn = '\x00b9'; break;
					case "&sup2" : rtn = '\x00b2'; break;
					case "&sup3" : rtn = '\x00b3'; break;
					case "&ordf" : rtn = '\x00aa'; break;
					case "&ordm" : rtn = '\x00ba'; break;
					case "&middot" : rtn = '\x00b7'; break;
					case "&deg" : rtn = '\x00b0'; break;
					case "&cent" : rtn = '\x00a2'; break;
					case "&pound" : rtn = '\x00a3'; break;
					case "&curren" : rtn = '\x00a4'; break;
					case "&yen" : rtn = '\x00a5'; break;
					case "&euro" : rtn = '\x20ac'; break;
					case "&reg" : rtn = '\x00ae'; break;
					case "&copy" : rtn = '\x00a9'; break;
					case "&not" : rtn = '\x00ac'; break;
					case "&plusmn" : rtn = '\x00b1'; break;
					case "&times" : rtn = '\x00d7'; break;
					case "&divide" : rtn = '\x00f7'; break;
					case "&agrave" : rtn = '\x00e0'; break;
					case "&aacute" : rtn = '\x00e1'; break;
					case "&acirc" : rtn = '\x00e2'; break;
					case "&atilde" : rtn = '\x00e3'; break;
					case "&auml" : rtn = '\x00e4'; break;
					case "&aring" : rtn = '\x00e5'; break;
					case "&aelig" : rtn = '\x00e6'; break;
					case "&uml" : rtn = '\x00a8'; break;
					case "&shy" : rtn = '\x00ad'; break;
					case "&ccedil" : rtn = '\x00e7'; break;
					case "&eth" : rtn = '\x00f0'; break;
					case "&egrave" : rtn = '\x00e8'; break;
					case "&eacute" : rtn = '\x00e9'; break;
					case "&ecirc" : rtn = '\x00ea'; break;
					case "&euml" : rtn = '\x00eb'; break;
					case "&igrave" : rtn = '\x00ec'; break;
					case "&iacute" : rtn = '\x00ed'; break;
					case "&icirc" : rtn = '\x00ee'; break;
					case "&iuml" : rtn = '\x00ef'; break;
					case "&ntilde" : rtn = '\x00f1'; break;
					case "&ograve" : rtn = '\x00f2'; break;
					case "&oacute" : rtn = '\x00f3'; break;
					case "&ocirc" : rtn = '\x00f4'; break;
					case "&otilde" : rtn = '\x00f5'; break;
					case "&ouml" : rtn = '\x00f6'; break;
					case "&oslash" : rtn = '\x00f8'; break;
					case "&ugrave" : rtn = '\x00f9'; break;
					case "&uacute" : rtn = '\x00fa'; break;
					case "&ucirc" : rtn = '\x00fb'; break;
					case "&uuml" : rtn = '\x00fc'; break;
					case "&yacute" : rtn = '\x00fd'; break;
					case "&yuml" : rtn = '\x00ff'; break;
					case "&Agrave" : rtn = '\x00c0'; break;
					case "&Aacute" : rtn = '\x00c1'; break;
					case "&Acirc" : rtn = '\x00c2'; break;
					case "&Atilde" : rtn = '\x00c3'; break;
					case "&Auml" : rtn = '\x00c4'; break;
					case "&Aring" : rtn = '\x00c5'; break;
					case "&AElig" : rtn = '\x00c6'; break;
					case "&Ccedil" : rtn = '\x00c7'; break;
					case "&ETH" : rtn = '\x00d0'; break;
					case "&Egrave" : rtn = '\x00c8'; break;
					case "&Eacute" : rtn = '\x00c9'; break;
					case "&Ecirc" : rtn = '\x00ca'; break;
					case "&Euml" : rtn = '\x00cb'; break;
					case "&Igrave" : rtn = '\x00cc'; break;
					case "&Iacute" : rtn = '\x00cd'; break;
					case "&Icirc" : rtn = '\x00ce'; break;
					case "&Iuml" : rtn = '\x00cf'; break;
					case "&Ntilde" : rtn = '\x00d1'; break;
					case "&Ograve" : rtn = '\x00d2'; break;
					case "&Oacute" : rtn = '\x00d3'; break;
					case "&Ocirc" : rtn = '\x00d4'; break;
					case "&Otilde" : rtn = '\x00d5'; break;
					case "&Ouml" : rtn = '\x00d6'; break;
					case "&Oslash" : rtn = '\x00d8'; break;
					case "&Ugrave" : rtn = '\x00d9'; break;
					case "&Uacute" : rtn = '\x00da'; break;
					case "&Ucirc" : rtn = '\x00db'; break;
					case "&Uuml" : rtn = '\x00dc'; break;
					case "&Yacute" : rtn = '\x00dd'; break;
					case "&Yuml" : rtn = '\x0178'; break;
					case "&THORN" : rtn = '\x00de'; break;
					case "&thorn" : rtn = '\x00fe'; break;
					case "&szlig" : rtn = '\x00df'; break;
					case "&iquest" : rtn = '\x00bf'; break;
					case "&iexcl" : rtn = '\x00a1'; break;
					// The entity name is not consumed here, so the text after '&' is read as
					// ordinary characters on later calls.
					default :
						// Unrecognized, just pass it through.
						return AdvanceCurrentChar();
				}	// end of switch
				
				// For "&copy;", ent is "&copy": five characters are skipped, then the optional
				// ';'.
				Advance( ent.Length );
				if ( GetCurrentChar() == ';' )
					Advance();
				
				return rtn;
				
			}	// end of else if ch is '&'
			
			return AdvanceCurrentChar();
		}
    }
}
