/*
 * Term index over a stream; the constructor stores the given stream and starts an empty Hashtable.
 */
using System.Collections;
using System.Security;

namespace Garviria.Base
{
	[SuppressUnmanagedCodeSecurity]
	internal class SpitfireIndex : Garviria.Data.ITermIndex
	{
		public SpitfireIndex(System.IO.Stream pStream)
		{
			m_pStream = pStream;
			m_pTermHash = new Hashtable();
		}

		private Hashtable m_pTermHash;
		private System.IO.Stream m_pStream;
	}
}
