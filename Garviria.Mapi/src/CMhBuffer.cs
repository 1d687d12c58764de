namespace Garviria.Mapi
{
	/// <summary>
	/// Holds one MAPI buffer and the blocks chained to it: the first Allocate takes a buffer with
	/// MAPIAllocateBuffer, later ones with MAPIAllocateMore, and Free releases them all at once.
	/// </summary>
	internal unsafe struct CMhBuffer
	{
		public void* m_pBuffer;

		public void* Allocate(uint cb)
		{
			void* p;
			int hr;

			if (m_pBuffer == null)
			{
				hr = Mapi32.MAPIAllocateBuffer(cb, &p);
				if (hr < 0)
					throw new MapiException("MAPIAllocateBuffer", (uint)hr);
				m_pBuffer = p;
			}
			else
			{
				hr = Mapi32.MAPIAllocateMore(cb, m_pBuffer, &p);
				if (hr < 0)
					throw new MapiException("MAPIAllocateMore", (uint)hr);
			}
			return p;
		}

		public void Free()
		{
			if (m_pBuffer != null)
			{
				Mapi32.MAPIFreeBuffer(m_pBuffer);
				m_pBuffer = null;
			}
		}
	}
}
