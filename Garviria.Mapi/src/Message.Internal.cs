using System;
using Garviria.Data;

namespace Garviria.Mapi
{
	public sealed partial class Message
	{
		public Attachment CreateAttachment()
		{
			if (m_pThread.InvokeRequired)
				return (Attachment)m_pThread.Invoke(new CreateAttachmentDelegate(CreateAttachment), null);

			uint attachNum;
			IAttach pAttach;
			CheckResult(m_pIMessage.CreateAttach(0, out attachNum, out pAttach), "IMessage::CreateAttach");
			return new Attachment(pAttach, (int)attachNum, m_ulUnicodeFlag, m_ulStoreSupportMask);
		}

		public Attachment OpenAttachment(int attachNum, AccessFlags accessFlags)
		{
			if (m_pThread.InvokeRequired)
				return (Attachment)m_pThread.Invoke(new OpenAttachmentDelegate(OpenAttachment), new object[] { attachNum, accessFlags });

			IAttach pAttach;
			CheckResult(m_pIMessage.OpenAttach((uint)attachNum, (uint)accessFlags, out pAttach), "IMessage::OpenAttach");
			return new Attachment(pAttach, attachNum, m_ulUnicodeFlag, m_ulStoreSupportMask);
		}

		public void DeleteAttachment(int attachNum)
		{
			if (m_pThread.InvokeRequired)
			{
				m_pThread.Invoke(new DeleteAttachmentDelegate(DeleteAttachment), new object[] { attachNum });
				return;
			}

			CheckResult(m_pIMessage.DeleteAttach((uint)attachNum, 0), "IMessage::DeleteAttach");
		}

		/// <summary>The attachments, one row each.</summary>
		public MapiTable GetAttachmentTable()
		{
			if (m_pThread.InvokeRequired)
				return (MapiTable)m_pThread.Invoke(new GetAttachmentTableDelegate(GetAttachmentTable), null);

			IMAPITable pTable;
			CheckResult(m_pIMessage.GetAttachmentTable(m_ulUnicodeFlag, out pTable), "IMessage::GetAttachmentTable");
			return new MapiTable(pTable, m_pIMAPIProp, m_ulUnicodeFlag);
		}

		/// <summary>The number of the attachment with the record key, or -1 when there is none.</summary>
		public int AttachmentNumberFromRecordKey(byte[] recordKey)
		{
			if (m_pThread.InvokeRequired)
				return (int)m_pThread.Invoke(new AttachmentNumberFromRecordKeyDelegate(AttachmentNumberFromRecordKey), new object[] { recordKey });

			IMAPITable pTable;
			CheckResult(m_pIMessage.GetAttachmentTable(m_ulUnicodeFlag, out pTable), "IMessage::GetAttachmentTable");
			try
			{
				object attachNum = FindRowValue(pTable, MapiConst.PR_RECORD_KEY, recordKey, MapiConst.PR_ATTACH_NUM);
				return attachNum == null ? -1 : (int)attachNum;
			}
			finally
			{
				pTable.Release();
			}
		}

		/// <summary>Null when no attachment has the record key.</summary>
		public Attachment OpenAttachmentByRecordKey(byte[] recordKey, AccessFlags accessFlags)
		{
			if (m_pThread.InvokeRequired)
				return (Attachment)m_pThread.Invoke(new OpenAttachmentByRecordKeyDelegate(OpenAttachmentByRecordKey), new object[] { recordKey, accessFlags });

			int attachNum = AttachmentNumberFromRecordKey(recordKey);
			if (attachNum < 0)
				return null;
			return OpenAttachment(attachNum, accessFlags);
		}

		/// <summary>Does nothing when no attachment has the record key.</summary>
		public void DeleteAttachmentByRecordKey(byte[] recordKey)
		{
			if (m_pThread.InvokeRequired)
			{
				m_pThread.Invoke(new DeleteAttachmentByRecordKeyDelegate(DeleteAttachmentByRecordKey), new object[] { recordKey });
				return;
			}

			int attachNum = AttachmentNumberFromRecordKey(recordKey);
			if (attachNum >= 0)
				DeleteAttachment(attachNum);
		}
	}

	public sealed partial class Attachment
	{
		internal Attachment(IAttach pIAttach, int attachNum, uint ulUnicodeFlag, uint ulStoreSupportMask)
			: base(pIAttach, ulUnicodeFlag, ulStoreSupportMask)
		{
			m_nAttachNum = attachNum;
		}

		/// <summary>
		/// The message embedded in the attachment; AccessFlags.Create makes one in an attachment
		/// that has none.
		/// </summary>
		public Message OpenAttachedMessage(AccessFlags accessFlags)
		{
			if (m_pThread.InvokeRequired)
				return (Message)m_pThread.Invoke(new OpenAttachedMessageDelegate(OpenAttachedMessage), new object[] { accessFlags });

			object pUnk;
			CheckResult(m_pIMAPIProp.OpenProperty(MapiConst.PR_ATTACH_DATA_OBJ, MapiConst.IID_IMessage, 0, (uint)accessFlags, out pUnk), "IAttach::OpenProperty");
			return new Message((IMessage)pUnk, m_ulUnicodeFlag, m_ulStoreSupportMask, true);
		}
	}
}
