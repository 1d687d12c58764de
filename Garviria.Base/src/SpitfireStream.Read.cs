using System;
using System.IO;
using System.IO.Compression;
using Garviria.Data;

/// <summary>
/// Reading a blob of the page file: the stream's constructor and Read.
/// </summary>
internal partial class SpitfireStream
{
	public SpitfireStream(CSpitfireSharedStream pSharedSpitfireStream)
	{
		m_pSharedSpitfireStream = pSharedSpitfireStream;
		m_nCursorByte = 0;
		m_nByteLength = -1L;
	}

	public override int Read(byte[] buffer, int offset, int count)
	{
		int nRead = CSpitfireSharedStream.Read(m_pSharedSpitfireStream, m_nCursorByte, buffer, offset, count);
		m_nCursorByte += nRead;
		return nRead;
	}
}

internal partial class SpitfireBlob
{
	public SpitfireBlob(CSpitfireSharedStream pSharedData)
	{
		m_pSharedData = pSharedData;
	}
}

internal partial class DeferredZipBlob
{
	/// <summary>
	/// Unzips the blob into a temporary blob when the field's value is first asked for.
	/// </summary>
	public object GetDeferredValue(FieldId id)
	{
		using (Stream pZipped = m_pZippedData.Open(BlobAccess.Read, FileShare.Read))
		{
			return new TempBlob(new DeflateStream(pZipped, CompressionMode.Decompress));
		}
	}
}
