/*
 * Collects a message's sender, subject and recipient lists, and copies attachment streams into
 * memory when they are added; the static constructor registers one WxLibrary use for the type.
 */
using System.Collections;
using System.IO;
using System.Runtime.CompilerServices;

namespace Garviria.ComWrapper
{
	public class OutlookMessage
	{
		// FIELDS /////////////////////////////////////////////////////////////////
	
		
		private static WxLibrary sm_Library;
		
		private string m_pFrom;
		private ArrayList m_pTo;
		private ArrayList m_pCc;
		private ArrayList m_pBcc;
		private string m_pSubject;
		private string m_pBody;
		private ArrayList m_pAttachments;		
		private ArrayList m_pBodyAttachments;

		// CONSTRUCTORS ///////////////////////////////////////////////////////////
		static OutlookMessage()
		{
			sm_Library = new WxLibrary();
		}
		
		/// <summary>
		/// Lists start empty and strings start as string.Empty, never null.
		/// </summary>
		public OutlookMessage()
		{
			m_pFrom = string.Empty;
			m_pTo = new ArrayList();
			m_pCc = new ArrayList();
			m_pBcc = new ArrayList();
			m_pSubject = string.Empty;
			m_pBody = string.Empty;
			m_pBodyAttachments = new ArrayList();
			m_pAttachments = new ArrayList();
		}

		// ACCESSORS //////////////////////////////////////////////////////////////
		public string From
		{
			get { return m_pFrom; }
			set { m_pFrom = value; }
		}
		
		public string Subject
		{
			get { return m_pSubject; }
			set { m_pSubject = value; }
		}

		// METHODS ////////////////////////////////////////////////////////////////
		public void AddTo(string recipient)
		{
			// Recipients are appended as given, with no check for null, empty or duplicate values.
			m_pTo.Add(recipient);
		}
		
		public void AddCc(string recipient)
		{
			m_pCc.Add(recipient);
		}
		
		public void AddBcc(string recipient)
		{
			m_pBcc.Add(recipient);
		}
		
		/// <summary>
		/// The stream is read right away into an Attachment, so the caller may dispose of it after
		/// this returns.
		/// </summary>
		public void AddAttachment(string name, Stream stream)
		{
			m_pAttachments.Add(new Attachment(name, stream));
		}
	}
	
	
#pragma warning disable 169, 414
	internal class Attachment
	{
		private string m_pName;
		private byte[] m_pData;

		public Attachment(string name, Stream stream)
		{
			m_pName = name;
			// Sizes the buffer from the current position to the end, e.g. Length 100 at Position
			// 40 gives 60 bytes; this needs a seekable stream.
			m_pData = new byte[(int)(stream.Length - stream.Position)];
			m_pData.Initialize();
			// One Read call may return fewer bytes than asked, so read until the buffer is full.
			int offset = 0;
			while(offset < m_pData.Length) {
				int read = stream.Read(m_pData, offset, m_pData.Length - offset);
				// A stream that ends early leaves the rest of the buffer zero.
				if(read <= 0) break;
				offset += read;
			}
		}

		public string Name
		{
			get { return m_pName; }
		}

		public void SaveData(string filePath)
		{
			// FileMode.Create replaces any existing file at filePath.
			using(FileStream fs = new FileStream(filePath, FileMode.Create)) {
				fs.Write(m_pData, 0, m_pData.Length);
				fs.Close();
			}			
		}
	}

}
