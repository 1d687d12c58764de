using System;
using System.Runtime.InteropServices;

/// <summary>
/// Reading and writing through the wrapped COM sequential stream.
/// </summary>
internal partial class ManagedStreamOnComSequentialStream
{
	public ManagedStreamOnComSequentialStream(ISequentialStream pIStream)
	{
		m_pIStream = pIStream;
		if (Garviria.Base.SdkDiagnostics.InDevelopmentMode)
			m_pStackTrace = new System.Diagnostics.StackTrace();
		else
			GC.SuppressFinalize(this);
	}

	public override int Read(byte[] buffer, int offset, int count)
	{
		byte[] abyRead = offset == 0 ? buffer : new byte[count];
		uint cbRead;
		Marshal.ThrowExceptionForHR(m_pIStream.Read(abyRead, (uint)count, out cbRead));
		if (abyRead != buffer)
			Buffer.BlockCopy(abyRead, 0, buffer, offset, (int)cbRead);
		return (int)cbRead;
	}

	public override void Write(byte[] buffer, int offset, int count)
	{
		byte[] abyWrite = buffer;
		if (offset != 0)
		{
			abyWrite = new byte[count];
			Buffer.BlockCopy(buffer, offset, abyWrite, 0, count);
		}
		uint cbWritten;
		Marshal.ThrowExceptionForHR(m_pIStream.Write(abyWrite, (uint)count, out cbWritten));
	}
}

/// <summary>
/// The COM sequential stream interface (objidl.h).
/// </summary>
[ComImport, Guid("0c733a30-2a1c-11ce-ade5-00aa0044773d"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
internal interface ISequentialStream
{
	[PreserveSig]
	int Read([Out, MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 1)] byte[] pv, uint cb, out uint pcbRead);
	[PreserveSig]
	int Write([MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 1)] byte[] pv, uint cb, out uint pcbWritten);
}
