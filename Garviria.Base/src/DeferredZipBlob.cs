/*
 * Keeps a zipped SpitfireBlob and hands out GetDeferredValue wrapped as a DeferredValueCallback,
 * so callers can obtain the value later through that delegate.
 */
using System.Security;
using System.IO.Compression;
using Garviria.Data;

[SuppressUnmanagedCodeSecurity]
internal partial class DeferredZipBlob
{
	public DeferredZipBlob(SpitfireBlob pZippedData)
	{
		m_pZippedData = pZippedData;
	}

	public DeferredValueCallback CreateDelegate() {
		return new DeferredValueCallback(GetDeferredValue);
	}

	private SpitfireBlob m_pZippedData;
}
