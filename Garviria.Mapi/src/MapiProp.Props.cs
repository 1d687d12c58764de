using System;
using System.IO;
using Garviria.Data;

namespace Garviria.Mapi
{
	public partial class MapiProp
	{
		internal MapiProp(IMAPIProp pIMAPIProp, uint ulUnicodeFlag, uint ulStoreSupportMask)
			: base(pIMAPIProp, ulUnicodeFlag)
		{
			m_ulStoreSupportMask = ulStoreSupportMask;
		}

		/// <summary>The fields of every property the object has.</summary>
		public unsafe ColumnMap GetPropList()
		{
			if (m_pThread.InvokeRequired)
				return (ColumnMap)m_pThread.Invoke(new GetPropListDelegate(GetPropList), null);

			_SPropTagArray* pTags = null;
			try
			{
				CheckResult(m_pIMAPIProp.GetPropList(m_ulUnicodeFlag, &pTags), "IMAPIProp::GetPropList");
				FieldMap pFieldMap = new FieldMap(pTags, m_pIMAPIProp, m_ulUnicodeFlag);
				return pFieldMap.SPropTagArrayToColumnMap(pTags);
			}
			finally
			{
				Mapi32.MAPIFreeBuffer(pTags);
			}
		}

		/// <summary>
		/// Reads the listed fields, or every property when fieldList is null. A property the object
		/// lacks comes back without a value.
		/// </summary>
		public unsafe Row GetProps(ColumnMap fieldList)
		{
			if (m_pThread.InvokeRequired)
				return (Row)m_pThread.Invoke(new GetPropsDelegate(GetProps), new object[] { fieldList });

			CMhBuffer buffer = new CMhBuffer();
			_SPropTagArray* pTags = null;
			_SPropValue* pProps = null;
			uint cValues;
			try
			{
				FieldMap pFieldMap;
				if (fieldList == null)
				{
					CheckResult(m_pIMAPIProp.GetPropList(m_ulUnicodeFlag, &pTags), "IMAPIProp::GetPropList");
					pFieldMap = new FieldMap(pTags, m_pIMAPIProp, m_ulUnicodeFlag);
				}
				else
				{
					pFieldMap = new FieldMap(fieldList, m_pIMAPIProp, m_ulUnicodeFlag);
					pTags = pFieldMap.ColumnMapToSPropTagArray(fieldList, &buffer);
				}
				CheckResult(m_pIMAPIProp.GetProps(pTags, m_ulUnicodeFlag, &cValues, &pProps), "IMAPIProp::GetProps");
				return pFieldMap.SPropValuesToRow(cValues, pProps, fieldList == null);
			}
			finally
			{
				Mapi32.MAPIFreeBuffer(pProps);
				if (fieldList == null)
					Mapi32.MAPIFreeBuffer(pTags);
				buffer.Free();
			}
		}

		public void SaveChanges(SaveChangesFlags flags)
		{
			if (m_pThread.InvokeRequired)
			{
				m_pThread.Invoke(new SaveChangesDelegate(SaveChanges), new object[] { flags });
				return;
			}

			CheckResult(m_pIMAPIProp.SaveChanges((uint)(flags & ~SaveChangesFlags.DeferSaveChanges)), "IMAPIProp::SaveChanges");
		}

		/// <summary>
		/// Sets the row's fields on the object and saves it, unless the flags hold
		/// DeferSaveChanges. A property the object refuses throws with every refused field named.
		/// </summary>
		public unsafe void UpdateProps(Row row, SaveChangesFlags saveChangesFlags)
		{
			if (m_pThread.InvokeRequired)
			{
				m_pThread.Invoke(new UpdatePropsDelegate(UpdateProps), new object[] { row, saveChangesFlags });
				return;
			}

			CMhBuffer buffer = new CMhBuffer();
			_SPropProblemArray* pProblems = null;
			try
			{
				FieldMap pFieldMap = new FieldMap(new ColumnMap(row.FieldIds), m_pIMAPIProp, m_ulUnicodeFlag);
				_SPropValue* pProps;
				uint cValues = pFieldMap.RowToSPropValues(row, &buffer, &pProps);
				CheckResult(m_pIMAPIProp.SetProps(cValues, pProps, &pProblems), "IMAPIProp::SetProps");
				if (pProblems != null)
					Module.ThrowPropProblems(pFieldMap, pProblems, "UpdateProps");
			}
			finally
			{
				Mapi32.MAPIFreeBuffer(pProblems);
				buffer.Free();
			}

			if ((saveChangesFlags & SaveChangesFlags.DeferSaveChanges) == 0)
				SaveChanges(saveChangesFlags);
		}

		/// <summary>
		/// Opens a property through an interface: a binary field as a Stream (written back when the
		/// stream is closed), or an embedded message as a Message.
		/// </summary>
		public object OpenProperty(FieldId fieldId, Type type, uint ulInterfaceOptions, AccessFlags flags)
		{
			if (m_pThread.InvokeRequired)
				return m_pThread.Invoke(new OpenPropertyDelegate(OpenProperty), new object[] { fieldId, type, ulInterfaceOptions, flags });

			Guid iid;
			if (type == typeof(Message))
				iid = MapiConst.IID_IMessage;
			else if (typeof(Stream).IsAssignableFrom(type))
				iid = MapiConst.IID_IStream;
			else
				throw new ArgumentException(String.Format("Properties cannot be opened as '{0}'.", type.FullName));

			FieldMap pFieldMap = new FieldMap(new ColumnMap(new FieldId[] { fieldId }), m_pIMAPIProp, m_ulUnicodeFlag);
			uint propTag = pFieldMap.FieldIdToPropTag(fieldId);
			object pUnk;
			CheckResult(m_pIMAPIProp.OpenProperty(propTag, iid, ulInterfaceOptions, (uint)flags, out pUnk), "IMAPIProp::OpenProperty");
			if (iid == MapiConst.IID_IMessage)
				return new Message((IMessage)pUnk, m_ulUnicodeFlag, m_ulStoreSupportMask, true);
			return pUnk;
		}
	}
}
