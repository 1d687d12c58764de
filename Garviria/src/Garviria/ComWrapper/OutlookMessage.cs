/*
 * Collects a mail message in memory: sender, subject, To, Cc and Bcc recipient lists, and
 * attachments. AddAttachment copies each stream into a byte array as soon as it is called, so the
 * caller's stream is not needed afterwards. Attachment keeps that copy under its name and can
 * write it to a file. The WxLibrary is created once per type by the static constructor, before the
 * first message is built.
 */
using System.Collections;
using System.IO;

namespace Garviria.ComWrapper
{
    public class OutlookMessage
    {
        /// <summary>
        /// Shared by every message and created before any instance exists.
        /// </summary>
        static private WxLibrary sm_Library;

        private string m_pFrom;
        private ArrayList m_pTo;
        private ArrayList m_pCc;
        private ArrayList m_pBcc;
        private string m_pSubject;
        private string m_pBody;
        private ArrayList m_pAttachments;
        private ArrayList m_pBodyAttachments;

        static OutlookMessage()
        {
            sm_Library = new WxLibrary();
        }

        /// <summary>
        /// Every field starts as an empty string or an empty list rather than null, so the getters
        /// return "" and the Add methods work immediately.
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

        public string From
        {
            get
            {
                return m_pFrom;
            }
            set
            {
                m_pFrom = value;
            }
        }

        public string Subject
        {
            get
            {
                return m_pSubject;
            }
            set
            {
                m_pSubject = value;
            }
        }

        /// <summary>
        /// Recipients are kept in call order; ArrayList stores duplicates and nulls as given.
        /// </summary>
        public void AddTo(string recipient)
        {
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

        public void AddAttachment(string name, Stream stream)
        {
            // The stream is read here, from its current position to its end.
            m_pAttachments.Add(new Attachment(name, stream));
        }
    }

    /// <summary>
    /// Reads the whole stream into memory when constructed, from its current position.
    /// </summary>
    internal class Attachment
    {
        string m_pName;
        byte[] m_pData;

        /// <summary>
        /// The name is stored as given, and nothing here checks it for null.
        /// </summary>
        public Attachment(string name, Stream stream)
        {
            m_pName = name;
            // The buffer is sized from the stream's remaining length; streams past 2 GB do not fit.
            m_pData = new byte[(int)(stream.Length - stream.Position)];

            // Read may return fewer bytes than requested, so the loop continues until the buffer
            // is full. A zero read means the stream ended early, and the unread tail of the buffer
            // stays zero.
            int offset = 0;
            while (offset < m_pData.Length)
            {
                int read = stream.Read(m_pData, offset, m_pData.Length - offset);
                if (read == 0)
                {
                    break;
                }
                offset += read;
            }
        }

        public void SaveData(string filePath)
        {
            // FileMode.Create replaces any existing file at the path.
            FileStream stream = new FileStream(filePath, FileMode.Create);

            stream.Write(m_pData, 0, m_pData.Length);
            stream.Close();
        }

        public string Name
        {
            get
            {
                return this.m_pName;
            }
        }
    }
}
