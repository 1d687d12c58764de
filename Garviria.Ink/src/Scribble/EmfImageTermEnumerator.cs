/*
 * Steps through an array of text-and-rectangle pairs, exposing the current pair's text and box.
 * The index starts before the first pair, so MoveNext must succeed before Term or BoundingBox is
 * read.
 */
namespace Garviria.Ink.Scribble {
  internal class EmfImageTermEnumerator : IBinderTermEnumerator, System.Collections.IEnumerator {
    private TextAndRect [] fTerms;
    private int fIndex;

    public EmfImageTermEnumerator(TextAndRect [] terms) {
      fTerms = terms;
      fIndex = -1;
    }

    public string Term {
      get {
        return fTerms[fIndex].Text;
      }
    }

    public System.Drawing.Rectangle BoundingBox {
      get {
        return fTerms[fIndex].Rect;
      }
    }

    object System.Collections.IEnumerator.Current {
      get {
        return Term;
      }
    }

    public void Reset() {
      fIndex = -1;
    }

    public bool MoveNext() {
      fIndex++;
      // Returns false once the index passes the last pair; an empty array gives false on the first
      // call.
      return fIndex < fTerms.Length;
    }
  }
}
