/*
 * Splits text into terms and normalizes them for comparison. TermParser defines an enumerator over
 * terms with their position and length. TextTermParser takes each run of letters and digits as a
 * term and lowercases it. Normalize also removes characters other than letters and digits, so it
 * suits normalizing a search term.
 */
using System;
using System.Collections;
using System.Text;
using System.Globalization;

namespace Garviria.Ink
{
	internal abstract class TermParser : IEnumerator
	{
		// methods
		public static string Normalize(string term)
		{
			return Normalize(term, CultureInfo.CurrentUICulture);
		}

		public static string Normalize(string term, CultureInfo culture)
		{
			StringBuilder sb = new StringBuilder();

			// Non-alphanumeric characters are dropped; for example "Re-Do 2" becomes "redo2".
			for(int i = 0; i < term.Length; i++)
				if (Char.IsLetterOrDigit(term, i))
					sb.Append(Char.ToLower(term[i], culture));

			return sb.ToString();
		}

		public abstract bool MoveNext();
		
		public abstract void Reset();

		public abstract int TermIndex
		{
			get;
		}

		public abstract int TermLength
		{
			get;
		}

		public abstract string Term
		{
			get;
		}

		object IEnumerator.Current
		{
			get { return Term; }
		}

		/// <summary>
		/// Lowercases every character without filtering; used where the input holds only letters
		/// and digits already.
		/// </summary>
		protected static string NormalizeNoCheck(string term)
		{
			return NormalizeNoCheck(term, CultureInfo.CurrentUICulture);
		}

		protected static string NormalizeNoCheck(string term, CultureInfo culture)
		{
			StringBuilder sb = new StringBuilder();

			for(int i = 0; i < term.Length; i++)
				sb.Append(Char.ToLower(term[i], culture));

			return sb.ToString();
		}
	}

	internal class TextTermParser : TermParser
	{
		// fields
		string fText;
		int fIndex;
		int fLength;
		string fTerm;

		// constructor
		public TextTermParser(string text)
		{
			fText = text;
			fIndex = 0;
			fLength = 0;
			fTerm = String.Empty;
		}

		// methods
		public override bool MoveNext()
		{
			// Scanning starts right after the previous term. For "Hi, there" the first call gives
			// index 0 and length 2, and the next skips ", " to give index 4, length 5 and "there".
			int i = fIndex + fLength;

			while(i < fText.Length && !Char.IsLetterOrDigit(fText[i]))
				i += 1;

			fIndex = i;

			while(i < fText.Length && Char.IsLetterOrDigit(fText[i]))
				i += 1;

			fLength = i - fIndex;

			fTerm = NormalizeNoCheck(fText.Substring(fIndex, fLength));

			// At the end of the text the term is empty, so the call returns false with the index
			// at the text length.
			return fTerm.Length > 0;
		}

		/// <summary>
		/// Returns to the start of the text, so the next MoveNext yields the first term again.
		/// </summary>
		public override void Reset()
		{
			fIndex = 0;
			fLength = 0;
			fTerm = String.Empty;
		}

		// properties
		public override int TermIndex
		{
			get { return fIndex; }
		}

		public override int TermLength
		{
			get { return fLength; }
		}

		public override string Term
		{
			get { return fTerm; }
		}
	}

}
