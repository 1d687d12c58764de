/*
 * Keeps a Tabs control's selected tab indices as an ascending, duplicate-free ArrayList, plus the
 * most recently selected index. Add, Remove and Clear change the set, then repaint the control via
 * Invalidate and raise its selection-changed event. Add also calls EnsureSelectionVisible, even
 * when the tab was already selected. AddInternal and ClearInternal change only the stored state.
 */
using System;
using System.Collections;

namespace Garviria.Common.Controls
{
	internal class TabSelection : ICollection
	{
		private Tabs fTabControl;
		private ArrayList fSelection = new ArrayList();
		private int fLastSelection = -1;

		public TabSelection( Tabs tabControl )
		{
			fTabControl = tabControl;
		}

		public int LastSelection
		{
			get
			{
				// fLastSelection can outlive its entry, since removing the last selected tab
				// leaves it set, so membership is checked and -1 reported instead.
				if (!fSelection.Contains(fLastSelection))
				{
					return -1;
				}
				else
				{
					return fLastSelection;
				}
			}
		}

		public int[] ToArray()
		{
			return (int[])fSelection.ToArray(typeof(int));
		}

		/// <summary>
		/// The index is a position in the sorted list, not a tab number.
		/// </summary>
		public int this[int index]
		{
			get
			{
				return (int)fSelection[index];
			}
		}

		public void Remove( int tab )
		{
            if (fSelection.Contains(tab))
            {
                fSelection.Remove(tab);
                if (tab == fLastSelection && fSelection.Count > 0)
                {
                    // Falls back to the lowest selected tab, because the list is sorted; if the
                    // list is now empty the stale value stays for LastSelection to mask.
                    fLastSelection = (int)fSelection[0];
                }

                fTabControl.Invalidate();
                fTabControl.OnSelectionChanged(fTabControl, new EventArgs());
            }
		}

		public void Add( int tab )
		{
			if (tab < 0 || tab >= fTabControl.Count)
			{
				throw new ArgumentException( "Tab out of range.", "tab" );
			}

			if (!fSelection.Contains(tab))
			{
				// Since the tab is absent, BinarySearch returns the bitwise complement of the
				// insertion point, and ~i recovers it to keep the list sorted; for {1,4} and tab 3
				// it returns -2, so 3 goes in at 1, giving {1,3,4}.
				int i = fSelection.BinarySearch(tab);

				fSelection.Insert(~i, tab);
				fLastSelection = tab;

				fTabControl.EnsureSelectionVisible();

				fTabControl.Invalidate();

				fTabControl.OnSelectionChanged(fTabControl, new EventArgs());
			}
            else
            {
                fLastSelection = tab;
                fTabControl.EnsureSelectionVisible();
                fTabControl.Invalidate();
                fTabControl.OnSelectionChanged(fTabControl, new EventArgs());
            }
		}

		internal void AddInternal( int tab )
		{
			if (tab < 0 || tab >= fTabControl.Count)
			{
				throw new ArgumentException( "Tab out of range.", "tab" );
			}

			if (!fSelection.Contains(tab))
			{
				int i = fSelection.BinarySearch(tab);

				fSelection.Insert(~i, tab);
				fLastSelection = tab;
			}
            else
            {
                if (fLastSelection != tab)
                {
                    fLastSelection = tab;
                }
            }
		}

		public bool Contains( int tab )
		{
			return fSelection.Contains(tab);
		}

		public void Clear()
		{
			ClearInternal();
			fTabControl.Invalidate();
			fTabControl.OnSelectionChanged(fTabControl, new EventArgs());
		}

		internal void ClearInternal()
		{
			fSelection.Clear();
			fLastSelection = -1;
		}

		public int IndexOf( int tab )
		{
			return fSelection.IndexOf(tab);
		}

		// Implementation of ICollection
		public bool IsSynchronized
		{
			get
			{
				return fSelection.IsSynchronized;
			}
		}

		public int Count
		{
			get
			{
				return fSelection.Count;
			}
		}

		public void CopyTo(Array array, int index)
		{
			fSelection.CopyTo(array, index);
		}

		public object SyncRoot
		{
			get
			{
				return fSelection.SyncRoot;
			}
		}

		public IEnumerator GetEnumerator()
		{
			return fSelection.GetEnumerator();
		}
	}
}
