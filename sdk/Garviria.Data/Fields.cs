using System;
using System.Collections;
using Garviria.PlugIn;

namespace Garviria.Data
{
	/// <summary>
	/// A typed field of an item, registered once by name. Every registration of a name returns
	/// the same instance, so fields may be compared by reference.
	/// </summary>
	[Serializable]
	public sealed class FieldId : System.Runtime.Serialization.IObjectReference
	{
		private static Hashtable sm_pFields = new Hashtable(StringComparer.OrdinalIgnoreCase);

		private string fName;
		private Type fFieldType;
		private DottedType fDottedType;
		private object fDefaultValue;
		[NonSerialized]
		private Attribute[] fAttributes;

		private FieldId(DottedType dottedType, string name, Type type, object defaultValue, Attribute[] attributes)
		{
			fDottedType = dottedType;
			fName = name;
			fFieldType = type;
			fDefaultValue = defaultValue;
			fAttributes = attributes == null ? new Attribute[0] : attributes;
		}

		/// <summary>
		/// Registers a field. A name already registered with the same type returns the existing
		/// field; the same name with another type throws.
		/// </summary>
		public static FieldId Register(DottedType dottedType, string name, Type type, object defaultValue, Attribute[] attributes)
		{
			if (name == null || name.Length == 0)
				throw new ArgumentException("A field needs a name.", "name");
			if (type == null)
				throw new ArgumentNullException("type");

			FieldId pFieldId;
			lock (sm_pFields)
			{
				pFieldId = (FieldId)sm_pFields[name];
				if (pFieldId != null)
				{
					if (pFieldId.fFieldType != type)
						throw new ArgumentException(String.Format("Field {0} is already registered with type {1}, not {2}.", name, pFieldId.fFieldType, type));
					return pFieldId;
				}
				pFieldId = new FieldId(dottedType, name, type, defaultValue, attributes);
				sm_pFields.Add(name, pFieldId);
			}

			// indexed fields announce themselves to the index trackers
			foreach (Attribute pAttribute in pFieldId.fAttributes)
			{
				if (pAttribute is IndexedAttribute)
					IndexTracker.RegisterIndex(dottedType, pFieldId);
				else if (pAttribute is TermIndexedAttribute)
					TermIndexTracker.RegisterTermIndex(dottedType, pFieldId);
			}
			return pFieldId;
		}

		public static FieldId Register(DottedType dottedType, string name, Type type)
		{
			return Register(dottedType, name, type, null, null);
		}

		/// <summary>
		/// The field registered under the name (case is ignored), or null.
		/// </summary>
		public static FieldId FromName(string name)
		{
			lock (sm_pFields)
			{
				return (FieldId)sm_pFields[name];
			}
		}

		public string Name { get { return fName; } }
		public Type FieldType { get { return fFieldType; } }
		public DottedType DottedType { get { return fDottedType; } }
		public object DefaultValue { get { return fDefaultValue; } }
		public Attribute[] Attributes { get { return fAttributes; } }

		public override string ToString()
		{
			return fName;
		}

		/// <summary>
		/// A field that crosses a process boundary comes back as the field registered there.
		/// </summary>
		object System.Runtime.Serialization.IObjectReference.GetRealObject(System.Runtime.Serialization.StreamingContext context)
		{
			FieldId pFieldId = FromName(fName);
			return pFieldId != null ? pFieldId : Register(fDottedType, fName, fFieldType, fDefaultValue, null);
		}
	}

	/// <summary>
	/// Marks a field that the database keeps an index on.
	/// </summary>
	[AttributeUsage(AttributeTargets.All)]
	public sealed class IndexedAttribute : Attribute
	{
	}

	/// <summary>
	/// Marks a text field whose words go into the full-text (term) index.
	/// </summary>
	[AttributeUsage(AttributeTargets.All)]
	public sealed class TermIndexedAttribute : Attribute
	{
	}

	/// <summary>
	/// Marks a field made up for a value the database held under a name no type declares.
	/// </summary>
	[AttributeUsage(AttributeTargets.All)]
	public sealed class FieldUndefinedAttribute : Attribute
	{
		private string fOriginalFieldName;

		public FieldUndefinedAttribute(string originalFieldName)
		{
			fOriginalFieldName = originalFieldName;
		}

		public string OriginalFieldName { get { return fOriginalFieldName; } }
	}

	/// <summary>
	/// A field value of a type of its own that the database stores as bytes. The type also has a
	/// public static CreateFromPersistedBytes(byte[]) that reads them back.
	/// </summary>
	public interface IPersist
	{
		byte[] Persist();
	}

	/// <summary>
	/// A value worked out only when the field is read.
	/// </summary>
	public delegate object DeferredValueCallback(FieldId id);
}
