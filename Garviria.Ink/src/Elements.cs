/*
 * Keeps a list of Element objects that all share one lock object, the root, with the collection.
 * Add and Insert accept an element only if its SyncRoot is that same root object and it is an
 * instance of the collection's Type. Most reads and writes take lock(fRoot), so every collection
 * built on the same root is guarded by one monitor. GetEnumerator walks a copied array, so changes
 * made after the call do not show up in a running loop. A collection created with a null Type
 * rejects every Add and Insert.
 */
using System;
using System.Collections;

namespace Garviria.Ink
{
	public sealed class Elements: IList
	{
		/// <summary>
		/// Serves both as the monitor for locking and as the identity that every added element's
		/// SyncRoot must match by reference.
		/// </summary>
		private object fRoot;
		private Type fType;
		private ArrayList fList;

		public Elements(object root, Type type)
		{
			fRoot = root;
			fType = type;
			fList = new ArrayList();
		}

// ICollection

		public bool IsSynchronized
		{
			get { return true; }
		}

		public object SyncRoot
		{
			get { return fRoot; }
		}

		/// <summary>
		/// Only replaces the collection's own root; elements already in the list keep whatever
		/// SyncRoot they report.
		/// </summary>
		internal void SetSyncRoot(object root)
		{
			fRoot = root;
		}

		public Type Type
		{
			get { return fType; }
		}

		public int Count
		{
			get
			{
				int index;
				// lock on a null root throws ArgumentNullException, so the collection needs a
				// non-null root before it is used.
				lock (fRoot) { index = fList.Count; }
				return index;
			}
		}

		#region IList members
		bool IList.IsFixedSize
		{
			get { return false; }
		}

		bool IList.IsReadOnly
		{
			get { return false; }
		}

		public Element this[int index]
		{
			get
			{
				Element element;
				// Out-of-range indexes throw from ArrayList, and the 'as' cast yields null for any
				// entry that is not an Element.
				lock (fRoot) { element = fList[index] as Element; }
				return element;
			}
			set
			{
				lock (fRoot) { fList[index] = value; }
			}
		}

		object IList.this[int index]
		{
			get { return this[index]; }
			// A non-Element value throws InvalidCastException here, before any lock is taken.
			set { this[index] = (Element) value; }
		}
		#endregion

		public IEnumerator GetEnumerator()
		{
			IEnumerator enumerator;
			// Copies the list into a new array under the lock, so the enumerator works on a
			// snapshot of the contents at this moment.
			lock (fRoot) { enumerator = ((Element[]) fList.ToArray(typeof(Element))).GetEnumerator(); }
			return enumerator;
		}

		void ICollection.CopyTo(Array array, int index)
		{
			fList.CopyTo(array, index);
		}

		public void CopyTo(Element[] array, int index)
		{
			((ICollection) this).CopyTo(array, index);
		}

		public bool Contains(Element element)
		{
			bool contains;
			lock (fRoot) { contains = fList.Contains(element); }
			return contains;
		}

		bool IList.Contains(object item)
		{
			return Contains((Element) item);
		}

		public int IndexOf(Element element)
		{
			int index;
			lock (fRoot) { index = fList.IndexOf(element); }
			return index;
		}

		int IList.IndexOf(object item)
		{
			return IndexOf((Element) item);
		}

		public int Add(Element element)
		{
			// Compares roots by reference, so an element of the right type that belongs to another
			// tree is still rejected.
			if (fRoot != element.SyncRoot)
			{
				throw new ArgumentException("The element argument's root object is not the same the Elements collection's root object.", "element");
			}
			// IsInstanceOfType also accepts subclasses. For example, a collection typed
			// InkLineElement accepts any InkLineElement subclass, but a null fType rejects
			// everything.
			if (fType == null || !fType.IsInstanceOfType(element))
			{
				throw new ArgumentException("The element argument is not of a type supported by this Elements collection.");
			}

			int index;
			lock (fRoot) { index = fList.Add(element); }
			return index;
		}

		int IList.Add(object item)
		{
			return Add((Element) item);
		}

		public void AddRange(Elements elements)
		{
			if (fRoot != elements.SyncRoot)
			{
				throw new ArgumentException("The elements argument's root object is not the same the elements collection's root object.", "elements");
			}
			// Checks the source collection's declared Type, not each element. A source typed with
			// the same class or a subclass is accepted.
			if (fType == null || (!Equals(fType, elements.fType) && !elements.fType.IsSubclassOf(fType)))
			{
				throw new ArgumentException("The elements argument constains elements that are not of a type supported by this Elements collection.");
			}

			// The root check above means both lists are guarded by this same lock, so the source
			// is not changed while it is copied.
			lock (fRoot) { fList.AddRange(elements.fList); }
		}

		public void Insert(int index, Element element)
		{
			if (fRoot != element.SyncRoot)
			{
				throw new ArgumentException("The element argument's root object is not the same the elements collection's root object.", "element");
			}
			if (fType == null || !fType.IsInstanceOfType(element))
			{
				throw new ArgumentException("The element argument is not of a type supported by this Elements collection.");
			}

			lock (fRoot) { fList.Insert(index, element); }
		}

		void IList.Insert(int index, object item)
		{
			Insert(index, (Element) item);
		}

		public void Remove(Element element)
		{
			lock (fRoot)
			{
				// RemoveAt takes the same lock again. C# monitors are reentrant, so this nested
				// lock does not block. An element that is not in the list is ignored.
				int index = fList.IndexOf(element);
				if (index >= 0)
				{
					RemoveAt(index);
				}
			}
		}

		void IList.Remove(object item)
		{
			Remove((Element) item);
		}

		public void RemoveAt(int index)
		{
			lock (fRoot) { fList.RemoveAt(index); }
		}

		public Element[] ToArray()
		{
			return (Element[]) fList.ToArray(typeof(Element));
		}

		public void Clear()
		{
			lock (fRoot) { fList.Clear(); }
		}
	}
}
