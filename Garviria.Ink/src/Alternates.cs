/*
 * Keeps an ordered list of recognition candidates that belong to one root object, and that root
 * also serves as the lock around list access. Add, Insert and AddRange compare the incoming root
 * with this collection's root by reference and throw ArgumentException on a mismatch. The typed
 * members do the work, and the explicit IList members cast their arguments and forward to them.
 */
using System;
using System.Collections;

using Microsoft.Ink;

namespace Garviria.Ink
{
	public sealed class Alternates : IList
	{
		private object fRoot;
		private ArrayList fList;

		public Alternates(object root)
		{
			this.fRoot = root;
			this.fList = new ArrayList();
		}

		public bool IsSynchronized
		{
			get
			{
				// Reports true because the members take a lock on the root object around the list.
				return true;
			}
		}

		public object SyncRoot
		{
			get
			{
				return this.fRoot;
			}
		}

		public int Count
		{
			get
			{
				lock (fRoot)
					return fList.Count;
			}
		}

		bool IList.IsFixedSize
		{
			get
			{
				return false;
			}
		}

		bool IList.IsReadOnly
		{
			get
			{
				return false;
			}
		}

		public Alternate this[int index]
		{
			get
			{
				lock (fRoot)
					return fList[index] as Alternate;
			}
			set
			{
				lock (fRoot)
					fList[index] = value;
			}
		}

		object IList.this[int index]
		{
			get
			{
				return this[index];
			}
			set
			{
				// A value that is not an Alternate throws InvalidCastException here, while null
				// passes the cast.
				this[index] = (Alternate)value;
			}
		}

		public IEnumerator GetEnumerator()
		{
			// Enumerates an array copied under the lock, so adding or removing items while the
			// loop runs neither changes what the loop sees nor throws.
			lock (fRoot)
				return (fList.ToArray(typeof(Alternate)) as Alternate[]).GetEnumerator();
		}

		void ICollection.CopyTo(Array array, int index)
		{
			fList.CopyTo(array, index);
		}

		public void CopyTo(Alternate[] array, int index)
		{
			((ICollection)this).CopyTo(array, index);
		}

		/// <summary>
		/// Takes Element, so searching for an Alternate goes through the object overload.
		/// </summary>
		public bool Contains(Element element)
		{
			lock (fRoot)
				return fList.Contains(element);
		}

		bool IList.Contains(object item)
		{
			lock (fRoot)
				return fList.Contains(item);
		}

		public int IndexOf(Element element)
		{
			lock (fRoot)
				return fList.IndexOf(element);
		}

		int IList.IndexOf(object item)
		{
			lock (fRoot)
				return fList.IndexOf(item);
		}

		public int Add(Alternate alternate)
		{
			// This is a reference comparison, so a root that is equal but a distinct object is
			// rejected; a null alternate throws NullReferenceException here.
			if (fRoot != alternate.SyncRoot)
				throw new ArgumentException("The alternate argument's root object is not the same the alternates collection's root object.", "alternate");
			lock (fRoot)
				return fList.Add(alternate);
		}

		int IList.Add(object item)
		{
			return this.Add((Alternate)item);
		}

		public void AddRange(Alternates alternates)
		{
			if (fRoot != alternates.SyncRoot)
				throw new ArgumentException("The alternates argument's root object is not the same the alternates collection's root object.", "alternates");
			// Reads the other collection's list while holding only this root's lock; the check
			// above makes both roots, and so both locks, the same object.
			lock (fRoot)
				fList.AddRange(alternates.fList);
		}

		public void Insert(int index, Alternate alternate)
		{
			if (fRoot != alternate.SyncRoot)
				throw new ArgumentException("The alternate argument's root object is not the same the alternates collection's root object.", "alternate");
			lock (fRoot)
				fList.Insert(index, alternate);
		}

		void IList.Insert(int index, object item)
		{
			this.Insert(index, (Alternate)item);
		}

		public void Remove(Alternate alternate)
		{
			lock (fRoot)
				fList.Remove(alternate);
		}

		void IList.Remove(object item)
		{
			this.Remove((Alternate)item);
		}

		public void RemoveAt(int index)
		{
			lock (fRoot)
				fList.RemoveAt(index);
		}

		public void Clear()
		{
			lock (fRoot)
				fList.Clear();
		}
	}
}
