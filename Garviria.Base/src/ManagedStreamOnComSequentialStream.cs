/*
 * Adapts an ISequentialStream to System.IO.Stream as a forward-only stream. It reports readable
 * and writable but not seekable, and Length, Position, Seek and SetLength all throw
 * NotSupportedException. Dispose runs Close at most once and, in development builds, flags streams
 * that were finalized instead of disposed.
 */
using System;
using System.Security;
using System.Threading;

[SuppressUnmanagedCodeSecurity]
internal unsafe partial class ManagedStreamOnComSequentialStream : System.IO.Stream
{
	public override bool CanRead { get { return true; } }
	public override bool CanSeek { get { return false; } }
	public override bool CanWrite { get { return true; } }
	public override Int64 Length { get { throw new NotSupportedException(); } }
	public override Int64 Position
	{
		get { throw new NotSupportedException(); }
		set { throw new NotSupportedException(); }
	}

	public override void Flush()
	{
	}

	public override Int64 Seek(Int64 offset, System.IO.SeekOrigin origin)
	{
		throw new NotSupportedException();
	}

	public override void SetLength(Int64 value)
	{
		throw new NotSupportedException();
	}

	protected override void Dispose(bool disposing)
	{
		// Fails the assertion when reached from a finalizer, showing where the undisposed stream
		// was created.
		Garviria.Base.SdkDiagnostics.Assert(disposing, String.Format("ManagedStreamOnComSequentialStream was not disposed, stack at construction was:\n{0}", this.m_pStackTrace));

		// The flag is set before Close runs, so if Close re-enters Dispose, Close is not called a
		// second time.
		if (Interlocked.CompareExchange(ref m_bDisposed, 1, 0) == 0)
			Close();

		if (disposing)
		{
			GC.SuppressFinalize(this);
		}
	}

	private ISequentialStream m_pIStream;
	private System.Diagnostics.StackTrace m_pStackTrace;

	private int m_bDisposed;
}
