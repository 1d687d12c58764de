/*
 * Splits encoded ink text into search terms. The constructor turns each run of plain text into a
 * TextTermParser and each ink segment into a list of its normalized recognized choices. MoveNext
 * walks those entries in order. It yields each parser's terms one by one, and for a segment it
 * yields its first choice as Term, with the other distinct terms from all its choices as
 * Alternates.
 */
using System;
using System.Collections;
using System.Text;

namespace Garviria.Ink {
	public class InkStringTermEnumerator : IEnumerator {
		/// <summary>
		/// Holds, in text order, TextTermParser entries for plain runs and ArrayLists of choices
		/// for ink segments; fIndex points at the entry being consumed.
		/// </summary>
		private ArrayList fList;
		private int fIndex;
		private string fTerm;
		/// <summary>
		/// Set only when MoveNext yields an ink segment, and null when no term from its choices
		/// differs from Term.
		/// </summary>
		private ArrayList fAlternates;

		internal InkStringTermEnumerator(string inkText) {
			this.fList = new ArrayList();
			if (inkText != null) {
				StringBuilder buffer = new StringBuilder();
				int p = 0;
				while (p < inkText.Length) {
					char ch = inkText[p++];
					// Outside segments an escape adds the next character literally, and a trailing
					// lone backslash is dropped.
					if (ch == InkString.InkEscape) {
						if (p < inkText.Length) {
							buffer.Append(inkText[p++]);
						}
					} else if (ch == InkString.InkOpen) {
						if (buffer.Length > 0) {
							this.fList.Add(new TextTermParser(buffer.ToString()));
							buffer = new StringBuilder();
						}
						// Each non-empty piece that ends at a separator becomes a normalized
						// choice; the piece after the last separator is never added, so "{hi|XYZ}"
						// yields only the choice for "hi", and an unclosed segment runs to the
						// end.
						ArrayList choices = new ArrayList();
						StringBuilder choice = new StringBuilder();
						while ((p < inkText.Length) && ((ch = inkText[p++]) != InkString.InkClose)) {
							if (ch == InkString.InkEscape) {
								if (p < inkText.Length) {
									choice.Append(inkText[p++]);
								}
							} else if (ch == InkString.InkSeparator) {
								if (choice.Length > 0) {
									choices.Add(TermParser.Normalize(choice.ToString()));
									choice = new StringBuilder();
								}
							} else {
								choice.Append(ch);
							}
						}
						this.fList.Add(choices);
					} else {
						buffer.Append(ch);
					}
				}
				if (buffer.Length > 0) {
					this.fList.Add(new TextTermParser(buffer.ToString()));
				}
			}
			this.fIndex = 0;
			this.fTerm = null;
		}

		public string Term {
			get {
				return this.fTerm;
			}
		}

		/// <summary>
		/// Returns a new array on each call, or null when the latest MoveNext set no alternates.
		/// </summary>
		public string[] Alternates() {
			if (this.fAlternates != null) {
				return (string[]) this.fAlternates.ToArray(typeof(string));
			}
			return null;
		}
		
		public void Reset() {
			this.fIndex = 0;
			this.fTerm = null;
		}

		object IEnumerator.Current {
			get {
				return Term;
			}
		}

		public bool MoveNext() {
			this.fAlternates = null;
			// An enumerator entry yields its string values until it runs out, skipping non-string
			// values; a choice list yields once; a string entry is returned directly; any other
			// entry is skipped.
			while (this.fIndex < this.fList.Count) {
				if (this.fList[this.fIndex] is IEnumerator) {
					IEnumerator enumerator = (IEnumerator) this.fList[this.fIndex];
					if (enumerator.MoveNext()) {
						if (enumerator.Current is string) {
							this.fTerm = (string) enumerator.Current;
							return true;
						}
					} else {
						++this.fIndex;
					}
				} else if (this.fList[this.fIndex] is ArrayList) {
					// The index advances before the count check, so an empty choice list is simply
					// passed over.
					ArrayList choices = (ArrayList) this.fList[this.fIndex++];
					if (choices.Count > 0) {
						this.fTerm = TermParser.Normalize((string) choices[0]);
						this.fAlternates = new ArrayList();
						// Every choice is split into terms, and a term equal to Term or already
						// collected is left out.
						foreach (string choice in choices) {
							TextTermParser choiceParser = new TextTermParser(choice);
							while (choiceParser.MoveNext()) {
								if (choiceParser.Term != this.fTerm) {
									bool same = false;
									foreach (string alternate in this.fAlternates) {
										if (choiceParser.Term == alternate) {
											same = true;
											break;
										}
									}
									if (!same) {
										this.fAlternates.Add(choiceParser.Term);
									}
								}
							}
						}
						if (this.fAlternates.Count == 0) {
							this.fAlternates = null;
						}
						return true;
					}
				} else if (this.fList[this.fIndex] is string) {
					this.fTerm = (string) this.fList[this.fIndex++];
					return true;
				} else {
					++this.fIndex;
				}
			}
			return false;
		}
	}
}
