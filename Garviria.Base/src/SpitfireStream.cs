/*
 * Read-only, seekable stream over an unmanaged shared stream. Every write-side member throws
 * ArgumentException, and Seek keeps the cursor within the range 0 to Length.
 */
using System;
using System.Security;
using System.IO;

[SuppressUnmanagedCodeSecurity]
internal unsafe partial class SpitfireStream : Stream
{
	public override void WriteByte(Byte value)
	{
		throw new ArgumentException("Spitfire Streams cannot be written to!");
	}

	public override void Write(Byte[] buffer, int offset, int count)
	{
		throw new ArgumentException("Spitfire Streams cannot be written to!");
	}

	/// <summary>
	/// Computes the new cursor from the origin, then clamps it to the range 0 to Length. An
	/// unrecognised origin leaves the cursor unchanged before clamping.
	/// </summary>
	public override Int64 Seek(Int64 offset, System.IO.SeekOrigin origin)
	{
		switch(origin)
		{
			case SeekOrigin.Begin:
				m_nCursorByte = offset;
				break;
			case SeekOrigin.Current:
				m_nCursorByte += offset;
				break;
			case SeekOrigin.End:
				m_nCursorByte = Length + offset;
				break;
		}

		// Example with Length 100: Seek(-30, End) gives 70, Seek(50, End) gives 150 and is clamped
		// to 100, and at 70 Seek(-90, Current) gives -20 and is clamped to 0.
		if(m_nCursorByte < 0)
		{
			m_nCursorByte = 0;
		}
		else if(m_nCursorByte > Length)
		{
			m_nCursorByte = Length;
		}
		return m_nCursorByte;
	}

	public override void SetLength(Int64 value)
	{
		throw new ArgumentException("Spitfire Streams cannot be written to!");
	}

	public override void Flush()
	{
	}

	private CSpitfireSharedStream m_pSharedSpitfireStream;
	private Int64 m_nCursorByte;
	private Int64 m_nByteLength;

	private static WxLibrary sm_Library = new WxLibrary();
}
