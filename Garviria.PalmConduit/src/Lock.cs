/*
 * Scoped monitor lock: the constructor enters the object's monitor and Dispose exits it once, so a
 * using block releases it.
 */
using System;
using System.Threading;

internal class Lock : IDisposable
{
	public Lock(object pObject)
	{
		m_pObject = pObject;
		Monitor.Enter(pObject);
		m_pObject = pObject;
	}

	public virtual void Dispose()
	{
		if (m_pObject != null)
		{
			// Nulling the field afterwards makes a second Dispose skip Monitor.Exit.
			Monitor.Exit(m_pObject);
			m_pObject = null;
		}

		GC.SuppressFinalize(this);
	}

	private object m_pObject;
}
