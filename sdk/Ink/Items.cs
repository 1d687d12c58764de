using System;
using System.Collections;
using System.IO;
using Garviria.Ink;

namespace Garviria.Data.Items
{
	public enum ContactRelationship
	{
		Father,
		Mother,
		Guardian,
	}

	/// <summary>
	/// A relative of a contact, named in ink or text.
	/// </summary>
	public class ContactRelative
	{
		private ContactRelationship fRelationship;
		private InkString fName;

		public ContactRelative(ContactRelationship relationship, InkString name)
		{
			fRelationship = relationship;
			fName = name;
		}

		public ContactRelationship Relationship { get { return fRelationship; } }
		public InkString Name { get { return fName; } }
	}

	public class ContactRelativeCollection : CollectionBase, IPersist
	{
		public int Add(ContactRelative relative)
		{
			return List.Add(relative);
		}

		/// <summary>
		/// Stored as the count, then each relationship and name (encoded ink text).
		/// </summary>
		public byte[] Persist()
		{
			MemoryStream pStream = new MemoryStream();
			BinaryWriter pWriter = new BinaryWriter(pStream);
			pWriter.Write(Count);
			foreach (ContactRelative pRelative in List)
			{
				pWriter.Write((int)pRelative.Relationship);
				pWriter.Write(pRelative.Name.ToEncodedText());
			}
			pWriter.Flush();
			return pStream.ToArray();
		}

		public static ContactRelativeCollection CreateFromPersistedBytes(byte[] bytes)
		{
			BinaryReader pReader = new BinaryReader(new MemoryStream(bytes));
			ContactRelativeCollection pCollection = new ContactRelativeCollection();
			for (int i = pReader.ReadInt32(); i > 0; i--)
				pCollection.Add(new ContactRelative((ContactRelationship)pReader.ReadInt32(), InkString.FromEncodedText(pReader.ReadString())));
			return pCollection;
		}

		public ContactRelative this[int index] { get { return (ContactRelative)List[index]; } }

		protected override void OnValidate(object value)
		{
			if (!(value is ContactRelative))
				throw new ArgumentException("A ContactRelativeCollection holds only ContactRelative.");
		}
	}

	/// <summary>
	/// How a contact is reached.
	/// </summary>
	public enum ContactLocatorType
	{
		Phone,
		Mobile,
		Email,
	}

	/// <summary>
	/// A way to reach a contact: its kind and its value (a number, an address...).
	/// </summary>
	public class ContactLocator
	{
		private ContactLocatorType fType;
		private InkString fValue;

		public ContactLocator(ContactLocatorType type, InkString value)
		{
			fType = type;
			fValue = value;
		}

		public ContactLocatorType Type { get { return fType; } }
		public InkString Value { get { return fValue; } }
	}

	public class ContactLocatorCollection : CollectionBase, IPersist
	{
		public int Add(ContactLocator locator)
		{
			return List.Add(locator);
		}

		/// <summary>
		/// Stored as the count, then each type and value (encoded ink text).
		/// </summary>
		public byte[] Persist()
		{
			MemoryStream pStream = new MemoryStream();
			BinaryWriter pWriter = new BinaryWriter(pStream);
			pWriter.Write(Count);
			foreach (ContactLocator pLocator in List)
			{
				pWriter.Write((int)pLocator.Type);
				pWriter.Write(pLocator.Value.ToEncodedText());
			}
			pWriter.Flush();
			return pStream.ToArray();
		}

		public static ContactLocatorCollection CreateFromPersistedBytes(byte[] bytes)
		{
			BinaryReader pReader = new BinaryReader(new MemoryStream(bytes));
			ContactLocatorCollection pCollection = new ContactLocatorCollection();
			for (int i = pReader.ReadInt32(); i > 0; i--)
				pCollection.Add(new ContactLocator((ContactLocatorType)pReader.ReadInt32(), InkString.FromEncodedText(pReader.ReadString())));
			return pCollection;
		}

		public ContactLocator this[int index] { get { return (ContactLocator)List[index]; } }

		protected override void OnValidate(object value)
		{
			if (!(value is ContactLocator))
				throw new ArgumentException("A ContactLocatorCollection holds only ContactLocator.");
		}
	}
}
