/*
 * Read-only blob over an unmanaged shared stream. Opening it returns a buffered SpitfireStream,
 * and write access is rejected.
 */
using System;
using System.Security;
using System.IO;
using Garviria.Data;

internal unsafe partial class SpitfireBlob : Blob
{
	protected override System.IO.Stream InternalOpen(BlobAccess access, System.IO.FileShare share)
	{
		// Any access that includes Write throws ApplicationException, even combined with Read.
		if ((access & BlobAccess.Write) != 0)
			throw new ApplicationException("Spitfire Blobs cannot be written to!!");

		return new System.IO.BufferedStream(new SpitfireStream(m_pSharedData));
	}

	public override Int64 Length
	{
		get
		{
			return CSpitfireSharedStream.Length(m_pSharedData);
		}
	}

	public override Garviria.Data.Blob Clone()
	{
		// Clone opens a fresh read stream and hands it to a TempBlob.
		return new TempBlob(InternalOpen(BlobAccess.Read, System.IO.FileShare.Read));
	}
		
	public override String ToString()
	{
		return CSpitfireSharedStream.ToStringPtr(m_pSharedData);
	}

	public void SetHash(Md5Hash hash)
	{
		SetMd5Hash(hash);
	}

	private CSpitfireSharedStream m_pSharedData;

	/// <summary>
	/// Constructing a WxLibrary calls Initialize, so this static field bumps the library's init
	/// count once for the type.
	/// </summary>
	private static WxLibrary sm_Library = new WxLibrary();
}
