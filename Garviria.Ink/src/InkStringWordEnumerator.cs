/*
 * Splits the formatter's text at each ink-word marker into a flat list of text-segment parsers and
 * Ink objects, then walks that list in order. MoveNext drains an entry that is an enumerator and
 * yields only its string results, returns an Ink or string entry directly, and skips anything
 * else. Term holds the last value yielded.
 */
using System;
using System.Collections;
using Microsoft.Ink;

namespace Garviria.Ink {
	/// <summary>
	/// Gives typed terms as strings and each ink word as its Ink object, in text order.
	/// </summary>
	internal class InkStringWordEnumerator : IEnumerator {
		private ArrayList fList;
		private int fIndex;
		private object fTerm;

		internal InkStringWordEnumerator(InkTextFormatter formatter) {
			this.fList = new ArrayList();
			string text = formatter.ToString();
			int start = 0;
			for (int index = 0; index < text.Length; ++index) {
				// In the formatter's text, InkChar marks the position of an ink word.
				if (text[index] == InkTextFormatter.InkChar) {
					// Adjacent markers, or a marker at the start, add no empty text segment.
					if (index != start) {
						this.fList.Add(new TextTermParser(text.Substring(start, index - start)));
					}
					start = index + 1;
					this.fList.Add(formatter.GetInkTextWord(index).Ink);
				}
			}
			if (text.Length != start) {
				this.fList.Add(new TextTermParser(text.Substring(start)));
			}
			this.fIndex = 0;
			this.fTerm = null;
		}

		public object Term {
			get {
				return this.fTerm;
			}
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
			while (this.fIndex < this.fList.Count) {
				// Stays on this entry until its enumerator is exhausted, so fIndex advances only
				// when that MoveNext returns false; its non-string results are passed over.
				if (this.fList[this.fIndex] is IEnumerator) {
					IEnumerator enumerator = (IEnumerator) this.fList[this.fIndex];
					if (enumerator.MoveNext()) {
						if (enumerator.Current is string) {
							this.fTerm = enumerator.Current;
							return true;
						}
					} else {
						++this.fIndex;
					}
				} else if ((this.fList[this.fIndex] is Microsoft.Ink.Ink) || (this.fList[this.fIndex] is string)) {
					this.fTerm = this.fList[this.fIndex++];
					return true;
				} else {
					++this.fIndex;
				}
			}
			return false;
		}
	}
}
