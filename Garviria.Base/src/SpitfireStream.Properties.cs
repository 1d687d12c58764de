/*
 * Position and Length for the read-only SpitfireStream; the length is fetched once from the shared
 * stream and then cached.
 */
using System;
using System.Security;
using System.IO;

internal unsafe partial class SpitfireStream : Stream
{
	public override Boolean CanSeek { get { return true; } }
	public override Boolean CanRead { get { return true; } }
	public override Boolean CanWrite { get { return false; } }
	public override Int64 Position {
		get {
			return m_nCursorByte;
		}
		set {
			Int64 SeekMax = Length;
			// Values past the end are cut back to Length; for example, setting 250 on a 100-byte
			// stream leaves the cursor at 100.
			if(value > SeekMax)
			{
				value = SeekMax;
			}
			m_nCursorByte = value;
		}
	}
	public override Int64 Length
	{
		get
		{
			// -1 marks the length as not yet fetched; after the first read the cached value is
			// reused.
			if(m_nByteLength == -1L)
			{
				m_nByteLength = CSpitfireSharedStream.Length(m_pSharedSpitfireStream);
			}
			return m_nByteLength;
		}
	}
}
