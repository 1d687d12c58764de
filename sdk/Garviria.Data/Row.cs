using System;
using System.Collections;

namespace Garviria.Data
{
	/// <summary>
	/// Which value of a field a row holds. A plain row keeps its values at Self; a change row
	/// keeps the value before the change at Previous (V1) and after it at Current (V2).
	/// </summary>
	public enum ValueInstance
	{
		Self = 0,
		Primary = 0,
		Previous = 1,
		V1 = 1,
		Current = 2,
		V2 = 2,
		Published = 2,
	}

	/// <summary>
	/// Field values by FieldId and ValueInstance. A value stored at Self answers for every
	/// instance that holds none of its own; a DeferredValueCallback stored as a value is called
	/// when the field is read. Storing null removes the value.
	/// </summary>
	[Serializable]
	public class Row : IDictionary
	{
		/// <summary>
		/// Stands for "no document" where a value instance is expected.
		/// </summary>
		public static readonly ValueInstance NoDocument = (ValueInstance)(-1);

		private const int InstanceCount = 3;

		// FieldId to object[InstanceCount]
		private Hashtable fValues;
		private ArrayList fOrder;
		private bool fHasAllFields;
		private bool fReadOnly;

		public Row()
		{
			fValues = new Hashtable();
			fOrder = new ArrayList();
		}

		/// <summary>
		/// The value of the field: its Current value, else its Self value, else its Previous one.
		/// Setting stores the Self value.
		/// </summary>
		public object this[FieldId id]
		{
			get
			{
				object[] pValues = (object[])fValues[id];
				if (pValues == null)
					return null;
				for (int i = 0; i < InstanceOrder.Length; i++)
				{
					if (pValues[InstanceOrder[i]] != null)
						return Resolve(id, pValues[InstanceOrder[i]]);
				}
				return null;
			}
			set
			{
				this[id, ValueInstance.Self] = value;
			}
		}

		private static readonly int[] InstanceOrder = new int[] { (int)ValueInstance.Current, (int)ValueInstance.Self, (int)ValueInstance.Previous };

		public object this[FieldId id, ValueInstance instance]
		{
			get
			{
				CheckInstance(instance);
				object[] pValues = (object[])fValues[id];
				if (pValues == null)
					return null;
				object pValue = pValues[(int)instance];
				if (pValue == null)
					pValue = pValues[(int)ValueInstance.Self];
				return Resolve(id, pValue);
			}
			set
			{
				CheckInstance(instance);
				if (fReadOnly)
					throw new InvalidOperationException("The row is read-only.");
				if (id == null)
					throw new ArgumentNullException("id");

				object[] pValues = (object[])fValues[id];
				if (pValues == null)
				{
					if (value == null)
						return;
					pValues = new object[InstanceCount];
					fValues[id] = pValues;
					fOrder.Add(id);
				}
				pValues[(int)instance] = value;

				if (value == null && pValues[0] == null && pValues[1] == null && pValues[2] == null)
				{
					fValues.Remove(id);
					fOrder.Remove(id);
				}
			}
		}

		private static void CheckInstance(ValueInstance instance)
		{
			if ((int)instance < 0 || (int)instance >= InstanceCount)
				throw new ArgumentOutOfRangeException("instance", instance, "No such value instance.");
		}

		private static object Resolve(FieldId id, object pValue)
		{
			DeferredValueCallback pCallback = pValue as DeferredValueCallback;
			if (pCallback != null)
				return pCallback(id);
			return pValue;
		}

		/// <summary>
		/// Whether the field holds a value at that instance itself (not through Self).
		/// </summary>
		public bool HasValue(FieldId id, ValueInstance instance)
		{
			CheckInstance(instance);
			object[] pValues = (object[])fValues[id];
			return pValues != null && pValues[(int)instance] != null;
		}

		/// <summary>
		/// True when the row holds every field of its item, not just some of them.
		/// </summary>
		public bool HasAllFields
		{
			get { return fHasAllFields; }
			set
			{
				if (fReadOnly)
					throw new InvalidOperationException("The row is read-only.");
				fHasAllFields = value;
			}
		}

		public bool IsReadOnly { get { return fReadOnly; } }

		/// <summary>
		/// From now on every change to the row throws.
		/// </summary>
		public void SetReadOnly()
		{
			fReadOnly = true;
		}

		/// <summary>
		/// A writable copy holding the same values (the values themselves are shared).
		/// </summary>
		public Row Clone()
		{
			Row pRow = new Row();
			foreach (FieldId id in fOrder)
				pRow.fValues[id] = ((object[])fValues[id]).Clone();
			pRow.fOrder.AddRange(fOrder);
			pRow.fHasAllFields = fHasAllFields;
			return pRow;
		}

		public FieldId[] FieldIds
		{
			get { return (FieldId[])fOrder.ToArray(typeof(FieldId)); }
		}

		public int Count { get { return fOrder.Count; } }

		public RowEnumerator GetEnumerator()
		{
			return new RowEnumerator(this);
		}

		#region IDictionary (keys are the fields, values their values as this[id] reads them)

		bool IDictionary.Contains(object key)
		{
			return key is FieldId && fValues.ContainsKey(key);
		}

		object IDictionary.this[object key]
		{
			get { return key is FieldId ? this[(FieldId)key] : null; }
			set { this[(FieldId)key] = value; }
		}

		void IDictionary.Add(object key, object value)
		{
			if (fValues.ContainsKey(key))
				throw new ArgumentException("The row already holds that field.");
			this[(FieldId)key] = value;
		}

		void IDictionary.Clear()
		{
			if (fReadOnly)
				throw new InvalidOperationException("The row is read-only.");
			fValues.Clear();
			fOrder.Clear();
		}

		void IDictionary.Remove(object key)
		{
			if (fReadOnly)
				throw new InvalidOperationException("The row is read-only.");
			fValues.Remove(key);
			fOrder.Remove(key);
		}

		IDictionaryEnumerator IDictionary.GetEnumerator() { return GetEnumerator(); }
		IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
		ICollection IDictionary.Keys { get { return FieldIds; } }
		ICollection IDictionary.Values
		{
			get
			{
				ArrayList pValues = new ArrayList();
				foreach (FieldId id in fOrder)
					pValues.Add(this[id]);
				return pValues;
			}
		}
		bool IDictionary.IsFixedSize { get { return false; } }
		bool IDictionary.IsReadOnly { get { return fReadOnly; } }
		void ICollection.CopyTo(Array array, int index)
		{
			foreach (FieldId id in fOrder)
				array.SetValue(new DictionaryEntry(id, this[id]), index++);
		}
		bool ICollection.IsSynchronized { get { return false; } }
		object ICollection.SyncRoot { get { return this; } }

		#endregion
	}

	/// <summary>
	/// Walks the fields of a row in the order they were first set.
	/// </summary>
	public sealed class RowEnumerator : IDictionaryEnumerator
	{
		private Row fRow;
		private FieldId[] fFieldIds;
		private int fIndex;

		internal RowEnumerator(Row pRow)
		{
			fRow = pRow;
			fFieldIds = pRow.FieldIds;
			fIndex = -1;
		}

		public bool MoveNext()
		{
			if (fIndex < fFieldIds.Length)
				fIndex++;
			return fIndex < fFieldIds.Length;
		}

		public void Reset()
		{
			fIndex = -1;
		}

		public FieldId FieldId
		{
			get
			{
				if (fIndex < 0 || fIndex >= fFieldIds.Length)
					throw new InvalidOperationException();
				return fFieldIds[fIndex];
			}
		}

		public object Value { get { return fRow[FieldId]; } }
		object IDictionaryEnumerator.Key { get { return FieldId; } }
		public DictionaryEntry Entry { get { return new DictionaryEntry(FieldId, Value); } }
		object IEnumerator.Current { get { return Entry; } }
	}

	/// <summary>
	/// The fields (columns) a query or a read asks for, in order and each once.
	/// </summary>
	[Serializable]
	public class ColumnMap : IEnumerable
	{
		private ArrayList fFieldIds = new ArrayList();

		public ColumnMap()
		{
		}

		public ColumnMap(FieldId[] fieldIds)
		{
			foreach (FieldId id in fieldIds)
				Add(id);
		}

		/// <summary>
		/// Adds the field and returns its column; a field already present keeps its column.
		/// </summary>
		public int Add(FieldId id)
		{
			if (id == null)
				throw new ArgumentNullException("id");
			int i = fFieldIds.IndexOf(id);
			if (i >= 0)
				return i;
			return fFieldIds.Add(id);
		}

		public int Count { get { return fFieldIds.Count; } }
		public FieldId this[int column] { get { return (FieldId)fFieldIds[column]; } }
		public bool Contains(FieldId id) { return fFieldIds.Contains(id); }
		public int IndexOf(FieldId id) { return fFieldIds.IndexOf(id); }
		public FieldId[] ToArray() { return (FieldId[])fFieldIds.ToArray(typeof(FieldId)); }
		public IEnumerator GetEnumerator() { return fFieldIds.GetEnumerator(); }
	}

	/// <summary>
	/// The rows a query returns.
	/// </summary>
	[Serializable]
	public class RowCollection : CollectionBase
	{
		public RowCollection()
		{
		}

		public int Add(Row row)
		{
			return List.Add(row);
		}

		public Row this[int index] { get { return (Row)List[index]; } }

		public Row[] ToArray()
		{
			Row[] rows = new Row[Count];
			List.CopyTo(rows, 0);
			return rows;
		}

		protected override void OnValidate(object value)
		{
			if (!(value is Row))
				throw new ArgumentException("A RowCollection holds only rows.");
		}
	}
}
