using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Text;
using Garviria.Data;
using Garviria.PlugIn;

namespace Garviria.Base
{
	/// <summary>
	/// The parse itself: the terms of the document's term-indexed fields
	/// at the remove instance leave the term index and those at the add instance enter it. The parser
	/// is disposed when it is done, which ends its transaction and closes its streams.
	/// </summary>
	partial class TermIndexParser
	{
		internal void ParseIndexTerms()
		{
			try
			{
				ItemId pItemId = m_pDataStore._InternalToItemId(m_unItemId);
				Module.NotifyIndexing(m_pDataStore, pItemId, false);

				Hashtable pRemoveTerms = (int)m_removeValueInstance != -1 ? ReadTerms(m_removeValueInstance, ref m_pRemoveDocumentStream) : new Hashtable();
				Hashtable pAddTerms = (int)m_addValueInstance != -1 ? ReadTerms(m_addValueInstance, ref m_pAddDocumentStream) : new Hashtable();

				lock (m_pPageFile.m_pLock)
				{
					CPFFolder pFolder = m_pDataStore.RootFolder();
					if (pFolder != null)
					{
						pFolder.RemoveDocumentTerms(m_unItemId, pRemoveTerms.Keys);
						// A document deleted meanwhile gets no terms.
						if (pFolder.Lookup(m_unItemId) != null)
							foreach (string pTerm in pAddTerms.Keys)
								pFolder.AddDocumentTerm(m_unItemId, pTerm);
						m_pPageFile.m_bDirty = true;
					}
				}

				Module.NotifyIndexing(m_pDataStore, pItemId, true);
			}
			finally
			{
				Dispose();
			}
		}

		private Hashtable ReadTerms(ValueInstance instance, ref Stream pDocumentStream)
		{
			Hashtable pTerms = new Hashtable();
			TermIndexInformation[] aIndexInfo = TermIndexTracker.TermIndexesForDottedType((DottedType)m_pRow[Item.FieldDottedType, instance]);
			for (int nIndex = 0; nIndex < aIndexInfo.Length; ++nIndex)
			{
				object pValue = m_pRow[aIndexInfo[nIndex].FieldId, instance];
				string pText = pValue as string;
				if (pValue is Blob)
				{
					using (pDocumentStream = ((Blob)pValue).Open(BlobAccess.Read, FileShare.Read))
					using (StreamReader pReader = new StreamReader(pDocumentStream, Encoding.UTF8, true))
						pText = pReader.ReadToEnd();
					pDocumentStream = null;
				}
				if (pText != null)
					foreach (string pTerm in SplitTerms(pText))
						pTerms[pTerm] = pTerm;
			}
			return pTerms;
		}

		/// <summary>
		/// The words of a text, lower case: runs of letters and digits.
		/// </summary>
		internal static string[] SplitTerms(string pText)
		{
			ArrayList pTerms = new ArrayList();
			int nStart = -1;
			for (int i = 0; i <= pText.Length; i++)
			{
				bool bWordChar = i < pText.Length && Char.IsLetterOrDigit(pText[i]);
				if (bWordChar && nStart < 0)
					nStart = i;
				else if (!bWordChar && nStart >= 0)
				{
					pTerms.Add(pText.Substring(nStart, i - nStart).ToLower(CultureInfo.InvariantCulture));
					nStart = -1;
				}
			}
			return (string[])pTerms.ToArray(typeof(string));
		}
	}
}
