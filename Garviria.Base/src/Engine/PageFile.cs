using System;
using System.Collections;
using System.IO;
using System.Text;

using Garviria.Base;

// The Spitfire storage engine: the page file, its folders (entry tables and term index), the shared
// streams of blobs and the connector, behind the members the managed classes call.
//
// One file per Spitfire file: a header (signature, format version, file id), then each database
// (nucleus) with its entries, their fields and links, and its term index. The file is held open
// without sharing while it is in use; a flush writes the whole content into it.

/// <summary>
/// The page file: one Spitfire file on disk and the databases in it.
/// </summary>
internal class CPageMgr
{
	internal static readonly byte[] s_abySignature = Encoding.ASCII.GetBytes("SPITFIRE");

	internal string m_pFilename;
	internal FileStream m_pFile;
	internal bool m_bReadOnly;
	internal uint m_unVersion;
	internal Guid m_guidFile;
	internal Hashtable m_pNuclei = new Hashtable();			// database identifier -> CNucleus
	internal ArrayList m_pOpenStreams = new ArrayList();	// CSpitfireSharedStream handed out over this file
	internal int m_nTransactions;
	internal bool m_bDirty;
	internal object m_pLock = new object();

	public static CPageMgr Create(string pFilename, uint unVersion)
	{
		CPageMgr pPageMgr = new CPageMgr();
		pPageMgr.m_pFilename = pFilename;
		pPageMgr.m_unVersion = unVersion;
		pPageMgr.m_guidFile = Guid.NewGuid();
		pPageMgr.m_pFile = OpenLocked(pFilename, FileMode.CreateNew, false);
		pPageMgr.m_bDirty = true;
		pPageMgr.Flush();
		return pPageMgr;
	}

	public static CPageMgr Open(string pFilename, bool bReadOnly)
	{
		CPageMgr pPageMgr = new CPageMgr();
		pPageMgr.m_pFilename = pFilename;
		pPageMgr.m_bReadOnly = bReadOnly;
		pPageMgr.m_pFile = OpenLocked(pFilename, FileMode.Open, bReadOnly);
		try
		{
			pPageMgr.Load();
		}
		catch
		{
			pPageMgr.m_pFile.Close();
			throw;
		}
		return pPageMgr;
	}

	private static FileStream OpenLocked(string pFilename, FileMode mode, bool bReadOnly)
	{
		if (mode == FileMode.Open && !File.Exists(pFilename))
		{
			string pDirectory = Path.GetDirectoryName(Path.GetFullPath(pFilename));
			if (!Directory.Exists(pDirectory))
				throw new SpitfireFile.PathNotFoundException(pFilename);
			throw new SpitfireFile.FileNotFoundException(pFilename);
		}
		try
		{
			// No sharing: a second open of the same file, here or in another program, fails.
			FileStream pFile = new FileStream(pFilename, mode, bReadOnly ? FileAccess.Read : FileAccess.ReadWrite, FileShare.None);
			// Mono keeps to FileShare.None only inside one process: a lock on the file keeps other programs out.
			if (!bReadOnly)
			{
				try
				{
					pFile.Lock(0, Int64.MaxValue);
				}
				catch
				{
					pFile.Close();
					throw;
				}
			}
			return pFile;
		}
		catch (DirectoryNotFoundException)
		{
			throw new SpitfireFile.PathNotFoundException(pFilename);
		}
		catch (FileNotFoundException)
		{
			throw new SpitfireFile.FileNotFoundException(pFilename);
		}
		catch (IOException)
		{
			if (mode == FileMode.CreateNew && File.Exists(pFilename))
				throw;
			throw new SpitfireFile.FileAlreadyOpenException(pFilename);
		}
	}

	private void Load()
	{
		m_pFile.Position = 0;
		BinaryReader pReader = new BinaryReader(m_pFile, Encoding.UTF8);
		byte[] abySignature = pReader.ReadBytes(s_abySignature.Length);
		if (abySignature.Length != s_abySignature.Length)
			throw new SpitfireFile.IncorrectFileTypeException(m_pFilename);
		for (int i = 0; i < abySignature.Length; i++)
			if (abySignature[i] != s_abySignature[i])
				throw new SpitfireFile.IncorrectFileTypeException(m_pFilename);

		m_unVersion = pReader.ReadUInt32();
		if (m_unVersion > SpitfireFile.VersionLatest)
			throw new SpitfireFile.FormatTooNewException(m_pFilename);
		if (m_unVersion < SpitfireFile.Version2005Beta)
			throw new SpitfireFile.UpgradeRequiredException(m_pFilename);

		try
		{
			m_guidFile = new Guid(pReader.ReadBytes(16));
			int nNuclei = pReader.ReadInt32();
			for (int i = 0; i < nNuclei; i++)
			{
				CNucleus pNucleus = new CNucleus(pReader.ReadString());
				pNucleus.m_pFolder.Read(pReader, this);
				m_pNuclei[pNucleus.m_pName] = pNucleus;
			}
		}
		catch (EndOfStreamException)
		{
			throw new SpitfireFile.IncorrectFileTypeException(m_pFilename);
		}
	}

	/// <summary>
	/// The database of this identifier in the file, made when it is not there yet.
	/// </summary>
	public CNucleus GetNucleus(string pIdentifier)
	{
		lock (m_pLock)
		{
			CNucleus pNucleus = (CNucleus)m_pNuclei[pIdentifier];
			if (pNucleus == null)
			{
				pNucleus = new CNucleus(pIdentifier);
				m_pNuclei[pIdentifier] = pNucleus;
				m_bDirty = true;
			}
			return pNucleus;
		}
	}

	public bool Flush()
	{
		lock (m_pLock)
		{
			if (!m_bDirty || m_bReadOnly || m_pFile == null)
				return false;

			MemoryStream pBuffer = new MemoryStream();
			BinaryWriter pWriter = new BinaryWriter(pBuffer, Encoding.UTF8);
			pWriter.Write(s_abySignature);
			pWriter.Write(m_unVersion);
			pWriter.Write(m_guidFile.ToByteArray());
			pWriter.Write(m_pNuclei.Count);
			foreach (CNucleus pNucleus in m_pNuclei.Values)
			{
				pWriter.Write(pNucleus.m_pName);
				pNucleus.m_pFolder.Write(pWriter);
			}
			pWriter.Flush();

			m_pFile.Position = 0;
			m_pFile.SetLength(0);
			pBuffer.WriteTo(m_pFile);
			m_pFile.Flush(true);
			m_bDirty = false;
			return true;
		}
	}

	public void BeginTransaction()
	{
		System.Threading.Interlocked.Increment(ref m_nTransactions);
	}

	public void EndTransaction()
	{
		System.Threading.Interlocked.Decrement(ref m_nTransactions);
	}

	public void Close()
	{
		lock (m_pLock)
		{
			if (m_pFile == null)
				return;
			try
			{
				Flush();
			}
			finally
			{
				Module.CloseBlobs(this);
				m_pFile.Close();
				m_pFile = null;
			}
		}
	}
}

/// <summary>
/// One database of a Spitfire file, named by its identifier.
/// </summary>
internal class CNucleus
{
	internal string m_pName;
	internal CPFFolder m_pFolder;
	internal Odb.IObjFolder _objFolder;

	public CNucleus(string pName)
	{
		m_pName = pName;
		m_pFolder = new CPFFolder();
		_objFolder = m_pFolder;
	}
}

/// <summary>
/// The connector joins a data store (or a file's document queue) to its database in a page file.
/// </summary>
internal class CSpitfireConnector
{
	internal CPageMgr m_pPageMgr;
	internal CNucleus m_pNucleus;
	internal CPFFolder m_pFolder;

	public static CSpitfireConnector New()
	{
		return new CSpitfireConnector();
	}

	public static void Delete(CSpitfireConnector pConnector)
	{
		pConnector.m_pNucleus = null;
		pConnector.m_pFolder = null;
		pConnector.m_pPageMgr = null;
	}

	public void Connect(CPageMgr pPageMgr, string pIdentifier)
	{
		m_pPageMgr = pPageMgr;
		if (pIdentifier != null)
		{
			m_pNucleus = pPageMgr.GetNucleus(pIdentifier);
			m_pFolder = m_pNucleus.m_pFolder;
		}
	}

	public uint GetGlobalEntryNumber(_GUID guid)
	{
		if (m_pFolder == null)
			return 0;
		lock (m_pPageMgr.m_pLock)
		{
			object pEntry = m_pFolder.m_pGlobalIds[guid.m_guid];
			return pEntry == null ? 0u : (uint)pEntry;
		}
	}

	/// <summary>
	/// Ends the connection; the page file is written and closed by its Spitfire file.
	/// </summary>
	public void Close()
	{
		m_pNucleus = null;
		m_pFolder = null;
	}
}

namespace Odb
{
	/// <summary>
	/// A folder of objects in the page file.
	/// </summary>
	internal interface IObjFolder
	{
	}
}

/// <summary>
/// A link as the folder keeps it: the link type (negative on the linked-to side), tag, sort key and
/// the other item's entry number and global id.
/// </summary>
internal class CLinkData
{
	public int m_nType;
	public string m_pTag;
	public object m_pSortKey;
	public uint m_unItem;
	public Guid m_guidItem;

	public CLinkData(int nType, string pTag, object pSortKey, uint unItem, Guid guidItem)
	{
		m_nType = nType;
		m_pTag = pTag;
		m_pSortKey = pSortKey;
		m_unItem = unItem;
		m_guidItem = guidItem;
	}
}

/// <summary>
/// An item's reference to another item in a stored value.
/// </summary>
internal class CItemRef
{
	public uint m_unItem;
	public Guid m_guidItem;

	public CItemRef(uint unItem, Guid guidItem)
	{
		m_unItem = unItem;
		m_guidItem = guidItem;
	}
}

/// <summary>
/// One stored item: its entry number, global id, dotted type, field values (field name to value)
/// and links.
/// </summary>
internal class CPFEntry
{
	public uint m_unEntry;
	public Guid m_guid;
	public string m_pDottedType;
	public Hashtable m_pFields = new Hashtable();
	public ArrayList m_pLinks = new ArrayList();		// of CLinkData
}

/// <summary>
/// The root folder of a database: its entries by number and by global id, and its term index (term
/// to the entry numbers of the documents holding it).
/// </summary>
internal class CPFFolder : Odb.IObjFolder
{
	internal uint m_unNextEntry = 1;
	internal SortedList m_pEntries = new SortedList();		// uint -> CPFEntry
	internal Hashtable m_pGlobalIds = new Hashtable();		// Guid -> uint
	internal Hashtable m_pTerms = new Hashtable();			// string -> ArrayList of uint, sorted

	public CPFEntry Lookup(uint unEntry)
	{
		return (CPFEntry)m_pEntries[unEntry];
	}

	public CPFEntry Add(Guid guid)
	{
		CPFEntry pEntry = new CPFEntry();
		pEntry.m_unEntry = m_unNextEntry++;
		pEntry.m_guid = guid;
		m_pEntries[pEntry.m_unEntry] = pEntry;
		m_pGlobalIds[guid] = pEntry.m_unEntry;
		return pEntry;
	}

	public void Remove(CPFEntry pEntry)
	{
		m_pEntries.Remove(pEntry.m_unEntry);
		m_pGlobalIds.Remove(pEntry.m_guid);
		RemoveDocumentTerms(pEntry.m_unEntry, null);
	}

	/// <summary>
	/// Builds the global id table again from the entries.
	/// </summary>
	public void Reindex(Garviria.Data.ItemOperationProgressCallback pProgress)
	{
		m_pGlobalIds.Clear();
		int n = 0;
		foreach (CPFEntry pEntry in m_pEntries.Values)
		{
			m_pGlobalIds[pEntry.m_guid] = pEntry.m_unEntry;
			if (pProgress != null)
				pProgress(100.0 * ++n / m_pEntries.Count);
		}
	}

	public void AddDocumentTerm(uint unEntry, string pTerm)
	{
		ArrayList pDocuments = (ArrayList)m_pTerms[pTerm];
		if (pDocuments == null)
			m_pTerms[pTerm] = pDocuments = new ArrayList();
		int nIndex = pDocuments.BinarySearch(unEntry);
		if (nIndex < 0)
			pDocuments.Insert(~nIndex, unEntry);
	}

	/// <summary>
	/// Takes the document out of the given terms, or out of every term when pTerms is null.
	/// </summary>
	public void RemoveDocumentTerms(uint unEntry, ICollection pTerms)
	{
		ArrayList pEmpty = new ArrayList();
		foreach (string pTerm in new ArrayList(pTerms == null ? m_pTerms.Keys : pTerms))
		{
			ArrayList pDocuments = (ArrayList)m_pTerms[pTerm];
			if (pDocuments == null)
				continue;
			int nIndex = pDocuments.BinarySearch(unEntry);
			if (nIndex >= 0)
				pDocuments.RemoveAt(nIndex);
			if (pDocuments.Count == 0)
				pEmpty.Add(pTerm);
		}
		foreach (string pTerm in pEmpty)
			m_pTerms.Remove(pTerm);
	}

	public uint[] FindTerm(string pTerm)
	{
		ArrayList pDocuments = (ArrayList)m_pTerms[pTerm];
		return pDocuments == null ? new uint[0] : (uint[])pDocuments.ToArray(typeof(uint));
	}

	public void Write(BinaryWriter pWriter)
	{
		pWriter.Write(m_unNextEntry);
		pWriter.Write(m_pEntries.Count);
		foreach (CPFEntry pEntry in m_pEntries.Values)
		{
			pWriter.Write(pEntry.m_unEntry);
			pWriter.Write(pEntry.m_guid.ToByteArray());
			pWriter.Write(pEntry.m_pDottedType);
			pWriter.Write(pEntry.m_pFields.Count);
			foreach (DictionaryEntry pField in pEntry.m_pFields)
			{
				pWriter.Write((string)pField.Key);
				CWxVariant.Write(pWriter, pField.Value);
			}
			pWriter.Write(pEntry.m_pLinks.Count);
			foreach (CLinkData pLink in pEntry.m_pLinks)
			{
				pWriter.Write(pLink.m_nType);
				CWxVariant.Write(pWriter, pLink.m_pTag);
				CWxVariant.Write(pWriter, pLink.m_pSortKey);
				pWriter.Write(pLink.m_unItem);
				pWriter.Write(pLink.m_guidItem.ToByteArray());
			}
		}
		pWriter.Write(m_pTerms.Count);
		foreach (DictionaryEntry pTerm in m_pTerms)
		{
			ArrayList pDocuments = (ArrayList)pTerm.Value;
			pWriter.Write((string)pTerm.Key);
			pWriter.Write(pDocuments.Count);
			foreach (uint unEntry in pDocuments)
				pWriter.Write(unEntry);
		}
	}

	public void Read(BinaryReader pReader, CPageMgr pPageMgr)
	{
		m_unNextEntry = pReader.ReadUInt32();
		int nEntries = pReader.ReadInt32();
		for (int i = 0; i < nEntries; i++)
		{
			CPFEntry pEntry = new CPFEntry();
			pEntry.m_unEntry = pReader.ReadUInt32();
			pEntry.m_guid = new Guid(pReader.ReadBytes(16));
			pEntry.m_pDottedType = pReader.ReadString();
			int nFields = pReader.ReadInt32();
			for (int j = 0; j < nFields; j++)
			{
				string pName = pReader.ReadString();
				pEntry.m_pFields[pName] = CWxVariant.Read(pReader, pPageMgr);
			}
			int nLinks = pReader.ReadInt32();
			for (int j = 0; j < nLinks; j++)
			{
				int nType = pReader.ReadInt32();
				string pTag = (string)CWxVariant.Read(pReader, pPageMgr);
				object pSortKey = CWxVariant.Read(pReader, pPageMgr);
				uint unItem = pReader.ReadUInt32();
				pEntry.m_pLinks.Add(new CLinkData(nType, pTag, pSortKey, unItem, new Guid(pReader.ReadBytes(16))));
			}
			m_pEntries[pEntry.m_unEntry] = pEntry;
			m_pGlobalIds[pEntry.m_guid] = pEntry.m_unEntry;
		}
		int nTerms = pReader.ReadInt32();
		for (int i = 0; i < nTerms; i++)
		{
			string pTerm = pReader.ReadString();
			int nDocuments = pReader.ReadInt32();
			ArrayList pDocuments = new ArrayList(nDocuments);
			for (int j = 0; j < nDocuments; j++)
				pDocuments.Add(pReader.ReadUInt32());
			m_pTerms[pTerm] = pDocuments;
		}
	}
}

/// <summary>
/// The data of a blob in the page file, shared by every stream read over it. A zipped one holds its
/// content deflated.
/// </summary>
internal class CSpitfireSharedStream
{
	internal byte[] m_abyData;
	internal bool m_bZipped;
	internal int m_bOpen = 1;

	public CSpitfireSharedStream(byte[] abyData, bool bZipped)
	{
		m_abyData = abyData;
		m_bZipped = bZipped;
	}

	public static long Length(CSpitfireSharedStream pThis)
	{
		Module.CheckOpenState(pThis);
		return pThis.m_abyData.LongLength;
	}

	public static string ToStringPtr(CSpitfireSharedStream pThis)
	{
		return String.Format("Spitfire Blob ({0} bytes)", pThis.m_abyData.Length);
	}

	public static int Read(CSpitfireSharedStream pThis, long nPosition, byte[] buffer, int offset, int count)
	{
		Module.CheckOpenState(pThis);
		if (nPosition >= pThis.m_abyData.LongLength)
			return 0;
		int nRead = (int)Math.Min(count, pThis.m_abyData.LongLength - nPosition);
		Buffer.BlockCopy(pThis.m_abyData, (int)nPosition, buffer, offset, nRead);
		return nRead;
	}
}
