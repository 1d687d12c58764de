using System;
using System.Collections;
using System.Windows.Forms;
using Garviria.Data;
using Garviria.Sync;

namespace Garviria.Binder.UI
{
	/// <summary>
	/// The binder program as its UI plug-ins see it. (It also is the Garviria.Ink.ICommandTarget
	/// that commands such as ShowImportCommand go to.)
	/// </summary>
	public interface IBinderApplication
	{
		/// <summary>
		/// The window dialogs are owned by.
		/// </summary>
		IWin32Window TopWindow { get; }

		/// <summary>
		/// The product's short name ("GoBinder", "PlanPlus for Windows", "Backpack").
		/// </summary>
		string ApplicationShortName { get; }

		/// <summary>
		/// The path of the database file that is open.
		/// </summary>
		string CurrentDatabasePath { get; }

		/// <summary>
		/// Raised each time the UI falls idle after a database was opened.
		/// </summary>
		event EventHandler DatabaseOpenedAndUIIdle;
	}

	/// <summary>
	/// A plug-in of the binder's window, initialised once at start-up.
	/// </summary>
	public interface IUIPlugIn
	{
		void Initialize(IBinderApplication binderApplication);
	}

	/// <summary>
	/// One sync job: its provider, how it copies, its settings and which items go out.
	/// </summary>
	[Serializable]
	public class BinderSyncJobConfiguration
	{
		private SyncJobControl fJobControl = new SyncJobControl();
		private Type fProviderType;
		private SyncSettings fSettings = new SyncSettings();
		private SqlWhere fSourceQuery = SqlWhere.MatchAll;

		public SyncJobControl JobControl { get { return fJobControl; } }

		/// <summary>
		/// The class of the job's ISyncProvider.
		/// </summary>
		public Type ProviderType { get { return fProviderType; } set { fProviderType = value; } }

		public SyncSettings Settings { get { return fSettings; } }

		/// <summary>
		/// The items of the binder's database the job copies out.
		/// </summary>
		public SqlWhere SourceQuery { get { return fSourceQuery; } set { fSourceQuery = value; } }
	}

	/// <summary>
	/// The jobs that run together.
	/// </summary>
	[Serializable]
	public class BinderSyncGroupConfiguration
	{
		private ArrayList fJobs = new ArrayList();

		/// <summary>
		/// BinderSyncJobConfiguration of each job.
		/// </summary>
		public ArrayList Jobs { get { return fJobs; } }
	}
}
