namespace Garviria.Mapi
{
	/// <summary>An object for adminstrating MAPI profiles</summary>
	/// <remarks>An object that implements the <code>IProfAdmin</code> interface.</remarks>
	/// <example>
	///	Get a <code>DataTable</code> with all of the MAPI profiles.
	///	<code>
	///		System.Data.DataTable dataTable =
	///		ProfAdmin.Create()
	///		.GetProfileTable()
	///		.GetTable( Report.RowsAll );
	///	</code>
	/// </example>
	public sealed partial class ProfAdmin : MapiObject
	{
		internal unsafe IProfAdmin* m_pIProfAdmin { get { return (IProfAdmin*)m_pIUnknown; } }

		internal unsafe ProfAdmin( IProfAdmin* pIProfAdmin, uint ulUnicodeFlag ) : base( (IUnknown*)pIProfAdmin, ulUnicodeFlag )
		{
		}

		/// <summary>Creates an object for administrating MAPI profiles.</summary>
		/// <returns>An object implementing the <code>IProfAdmin</code> interface.</returns>
		public static ProfAdmin Create()
		{
			MapiThread pThread = null;
			ProfAdmin pProfAdmin;
			try
			{
				// The thread reference is held only while the profile admin object is created and
				// is released in finally.
				pThread = MapiThread.GetThreadAndAddRef();
				if ( pThread.InvokeRequired )
				{
					// Invoke is given null because InternalCreate takes no arguments.
					pProfAdmin = (ProfAdmin) pThread.Invoke( new CreateDelegate( InternalCreate ), null );
				}
				else
				{
					pProfAdmin = InternalCreate();
				}
			}
			finally
			{
				if ( pThread != null )
					pThread.Release();
			}

			return pProfAdmin;
		}

		private delegate ProfAdmin CreateDelegate();
		private delegate MapiTable GetProfileTableDelegate();
	}
}
