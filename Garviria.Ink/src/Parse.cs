using System;
using System.Collections;
using Garviria.Ink.Converters.RtfParser;

namespace Garviria.Ink
{
	/// <summary>
	/// Base of the HTML tag parser: a cursor over the source text, and the attribute list of the
	/// tag being parsed.
	/// </summary>
	internal class Parse : AttributeList
	{
		private string fSource = "";
		private int fIndex;
		private bool fParseEntities = true;

		/// <summary>Name of the tag last parsed.</summary>
		protected string fTag = "";

		/// <summary>Name, value and quote of the attribute being parsed.</summary>
		protected string ParseName = "";
		protected string ParseValue = "";
		protected char ParseDelim = '\0';

		/// <summary>
		/// The text to parse; setting it starts at its beginning.
		/// </summary>
		public string Source
		{
			get { return fSource; }
			set
			{
				fSource = value == null ? "" : value;
				fIndex = 0;
			}
		}

		public int Index
		{
			get { return fIndex; }
			set { fIndex = value; }
		}

		/// <summary>
		/// True if character entities such as &amp;amp; are decoded.
		/// </summary>
		public bool ParseEntities
		{
			get { return fParseEntities; }
			set { fParseEntities = value; }
		}

		public bool Eof()
		{
			return fIndex >= fSource.Length;
		}

		public static bool IsWhiteSpace(char ch)
		{
			return Char.IsWhiteSpace(ch);
		}

		/// <summary>
		/// The character at the cursor, or '\0' past the end.
		/// </summary>
		protected char GetCurrentChar()
		{
			return GetCurrentChar(0);
		}

		protected char GetCurrentChar(int peek)
		{
			int i = fIndex + peek;
			return i < fSource.Length ? fSource[i] : '\0';
		}

		protected char AdvanceCurrentChar()
		{
			char ch = GetCurrentChar();
			Advance();
			return ch;
		}

		protected void Advance()
		{
			fIndex++;
		}

		protected void Advance(int count)
		{
			fIndex += count;
		}

		protected void EatWhiteSpace()
		{
			while (!Eof() && IsWhiteSpace(GetCurrentChar()))
				Advance();
		}

		/// <summary>
		/// Reads an attribute name up to white space, '=' or '&gt;'. A tag that runs to the end of
		/// the text is an error.
		/// </summary>
		protected void ParseAttributeName()
		{
			EatWhiteSpace();
			if (Eof())
				throw new FormatException("Unterminated tag <" + fTag);
			while (!Eof())
			{
				char ch = GetCurrentChar();
				if (IsWhiteSpace(ch) || ch == '=' || ch == '>')
					break;
				ParseName += ch;
				Advance();
			}
			EatWhiteSpace();
		}

		/// <summary>
		/// Reads "= value", quoted with " or ' or bare. An attribute with no '=' has a null value.
		/// </summary>
		protected void ParseAttributeValue()
		{
			if (GetCurrentChar() != '=')
			{
				ParseValue = null;
				return;
			}
			Advance();
			EatWhiteSpace();
			char ch = GetCurrentChar();
			if (ch == '"' || ch == '\'')
			{
				ParseDelim = ch;
				Advance();
				while (!Eof() && GetCurrentChar() != ParseDelim)
				{
					ParseValue += GetCurrentChar();
					Advance();
				}
				Advance();
			}
			else
			{
				while (!Eof() && !IsWhiteSpace(GetCurrentChar()) && GetCurrentChar() != '>')
				{
					ParseValue += GetCurrentChar();
					Advance();
				}
			}
			EatWhiteSpace();
		}

		protected void AddAttribute()
		{
			Add(new Converters.RtfParser.Attribute(ParseName, ParseValue, ParseDelim));
		}
	}
}
