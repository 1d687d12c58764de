using System;
using System.IO;
using System.Runtime.InteropServices;
using Garviria.PlugIn;

/// <summary>
/// One HotSync of the binder with the handheld: on its own thread it reads the user's settings,
/// connects to the binder (starting it on the conduit's desktop data when it isn't running) and
/// has it synchronise through the connector, while the HotSync's thread serves the handheld.
/// </summary>
internal unsafe partial class Synchronizer
{
	internal Synchronizer(CSyncProperties* pProps, IntPtr pfnProgress)
	{
		m_pProps = pProps;
		uint dwUserId;
		int nResult = Module.UmGetIDFromName(pProps->m_UserName, &dwUserId);
		if (nResult < 0)
			throw new ApplicationException(string.Format("Garviria Palm Error {0}: Unable to find palm user '{1}'", nResult, new string(pProps->m_UserName)));
		m_dwUserId = dwUserId;
		m_pConnector = new PalmRemotingConnector(pfnProgress);
	}

	/// <summary>
	/// The binder's database: the conduit's desktop data file in the user's folder.
	/// </summary>
	private string DatabasePath
	{
		get
		{
			string pFolder = new string(m_pProps->m_PathName);
			string pFile = new string(m_pProps->m_LocalName);
			return pFile.Length == 0 ? pFolder : Path.Combine(pFolder, pFile);
		}
	}

	/// <summary>
	/// Runs the sync; a failure is kept for Failed and Exception. Ends the Palm thread's loop.
	/// </summary>
	public void Run()
	{
		GoBinderWrapper* pWrapper = (GoBinderWrapper*)Marshal.AllocHGlobal(sizeof(GoBinderWrapper));
		Module.StringRoot_Construct(&pWrapper->m_Path);
		Module.ServiceConnectionRoot_Construct(&pWrapper->m_Connection);
		Module.GoBinderRoot_Construct(&pWrapper->m_Binder);
		try
		{
			System.Collections.IDictionary pSettings = InvokeGetUserSettings(m_dwUserId, m_pProps->m_Creator, m_pProps->m_CardNo, 1 == m_pProps->m_FirstDevice, 2 == m_pProps->m_FirstDevice, true);
			Module.GoBinderWrapper_Open(pWrapper, DatabasePath);
			IGoBinder pBinder = Module.GoBinderWrapper_GetBinder(pWrapper);
			pBinder.Synchronize(m_pConnector, pSettings);
		}
		catch (Exception e)
		{
			m_pException = e;
		}
		finally
		{
			try
			{
				Module.GoBinderWrapper_Close(pWrapper);
			}
			catch (Exception e)
			{
				if (m_pException == null)
					m_pException = e;
			}
			Module.GoBinderRoot_Destroy(&pWrapper->m_Binder);
			Module.ServiceConnectionRoot_Destroy(&pWrapper->m_Connection);
			Module.StringRoot_Destroy(&pWrapper->m_Path);
			Marshal.FreeHGlobal((IntPtr)pWrapper);
			Garviria.PalmThread.GetThread().Exit();
		}
	}

	public void Dispose()
	{
		if (m_bDisposed)
			return;
		m_bDisposed = true;
		m_pConnector.Dispose(true);
	}
}
