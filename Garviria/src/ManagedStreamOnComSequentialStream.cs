/*
 * Presents a native ISequentialStream as a forward-only .NET Stream. It reports that it can read
 * and write but cannot seek. Length, Position, Seek and SetLength throw NotSupportedException, and
 * Flush does nothing. Dispose asserts that it was called with disposing true and lets Close run
 * once through an interlocked flag.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading;

using Garviria.Base;

[SuppressUnmanagedCodeSecurityAttribute]
unsafe class ManagedStreamOnComSequentialStream : Stream
{
   public override bool CanRead
   {
      [return:MarshalAs(UnmanagedType.U1)]
      get
      {
         return true;
      }
   }

   public override bool CanSeek
   {
      [return:MarshalAs(UnmanagedType.U1)]
      get
      {
         return false;
      }
   }

   public override bool CanWrite
   {
      [return:MarshalAs(UnmanagedType.U1)]
      get
      {
         return true;
      }
   }

   public override void Flush()
   {
   }
   
   public override Int64 Length
   {
      get
      {
         throw new NotSupportedException();
      }
   }
   
   public override Int64 Position
   {
      get
      {
         throw new NotSupportedException();
      }
      set
      {
         throw new NotSupportedException();
      }
   }
   
   public override Int64 Seek(Int64 offset, SeekOrigin origin)
   {
      throw new NotSupportedException();
   }
   
   public override void SetLength(Int64 value)
   {
      throw new NotSupportedException();
   }
   
   protected override void Dispose([MarshalAs(UnmanagedType.U1)]bool disposing)
   {
      // When disposing is false, the assertion message includes the stack recorded at
      // construction.
      SdkDiagnostics.Assert(disposing, String.Format("ManagedStreamOnComSequentialStream was not disposed, stack at construction was:\n{0}", m_pStackTrace.ToString()));

      // Stream.Close calls Dispose(true) again. On that nested call the flag is already 1, so
      // Close is not entered twice.
      if (Interlocked.CompareExchange(ref m_bDisposed, 1, 0) == 0)
      {
         Close();
      }
      if (disposing)
      {
         GC.SuppressFinalize(this);
      }
   }
   
   unsafe ISequentialStream* m_pIStream;

   StackTrace m_pStackTrace;
   int m_bDisposed;
}
