using System;
using System.Collections;
using Garviria.Binder.UI;
using Garviria.Data;

namespace Garviria.Sync
{
	/// <summary>
	/// Raw bits of the kinds of links a provider can carry.
	/// </summary>
	[Flags]
	public enum LinkTypeFlags
	{
		None = 0,
	}

	/// <summary>
	/// What a sync provider can do.
	/// </summary>
	[Serializable]
	public class SyncProviderCapabilities
	{
		private LinkTypeFlags fLinkTypeFlags;
		private bool fSupportsContinuous;
		private bool fCanWrite;

		public LinkTypeFlags LinkTypeFlags { get { return fLinkTypeFlags; } set { fLinkTypeFlags = value; } }

		/// <summary>
		/// Whether the provider can report changes as they happen rather than once per session.
		/// </summary>
		public bool SupportsContinuous { get { return fSupportsContinuous; } set { fSupportsContinuous = value; } }

		/// <summary>
		/// Whether items may be written back to the provider.
		/// </summary>
		public bool CanWrite { get { return fCanWrite; } set { fCanWrite = value; } }
	}

	/// <summary>
	/// A source (and perhaps target) of items the binder synchronises with. The session starts
	/// it, asks it to report its changes, reads the items it reported and lets it flush.
	/// </summary>
	public interface ISyncProvider
	{
		string ConnectionDescription { get; }
		SyncProviderCapabilities Capabilities { get; }

		/// <summary>
		/// The session the provider works for from now on.
		/// </summary>
		void StartSession(ISyncSession session);

		/// <summary>
		/// Reports each changed item to the session; the argument is the session's own (may be null).
		/// </summary>
		void ReportChanges(object state);

		/// <summary>
		/// The item the provider reported under the id.
		/// </summary>
		Item Read(ItemId itemId);

		void FlushChanges();
	}

	/// <summary>
	/// One run of a sync job, as its provider sees it.
	/// </summary>
	public interface ISyncSession
	{
		/// <summary>
		/// The provider has an added or changed item; the session reads it with Read.
		/// </summary>
		void ReportItemChanged(ItemId itemId);
	}

	/// <summary>
	/// A session that imports the provider's items into the binder's database.
	/// </summary>
	public interface ISyncImportSession : ISyncSession
	{
		/// <summary>
		/// The job's settings (as its configuration wrote them).
		/// </summary>
		SyncSettings JobSettings { get; }

		/// <summary>
		/// The id of the item the provider knows by its own key: the same id every time for the
		/// same key.
		/// </summary>
		ItemId ItemIdFromDatabaseItemId(DatabaseItemId databaseItemId);
	}

	/// <summary>
	/// The page a sync provider shows to set up its jobs.
	/// </summary>
	public interface ISyncConfigurationControl
	{
		void Initialize(BinderSyncGroupConfiguration existingConfiguration, Database database, object application);

		/// <summary>
		/// Writes what the page shows into the configuration given to Initialize.
		/// </summary>
		void Commit();
	}

	/// <summary>
	/// Whether items deleted on one side are deleted on the other.
	/// </summary>
	public enum DeleteOption
	{
		None,
	}

	/// <summary>
	/// Which of a job's progress, conflict and error windows are shown.
	/// </summary>
	[Flags]
	public enum SyncUIFlags
	{
		None = 0,
		UIAll = 7,
	}

	public enum ConflictResolution
	{
		/// <summary>Ask the user (the default).</summary>
		Ask,
		/// <summary>The copied item replaces the one it collides with.</summary>
		Overwrite,
	}

	/// <summary>
	/// How a sync job copies and deletes: In is into the binder's database, Out is out of it
	/// to the other side.
	/// </summary>
	[Serializable]
	public class SyncJobControl
	{
		private string fJobName = "";
		private bool fCopyIn;
		private bool fCopyOut;
		private DeleteOption fDeleteIn;
		private DeleteOption fDeleteOut;
		private SyncUIFlags fSyncUIFlags;
		private ConflictResolution fConflictResolution;
		private bool fMatching;

		public string JobName { get { return fJobName; } set { fJobName = value; } }
		public bool CopyIn { get { return fCopyIn; } set { fCopyIn = value; } }
		public bool CopyOut { get { return fCopyOut; } set { fCopyOut = value; } }
		public DeleteOption DeleteIn { get { return fDeleteIn; } set { fDeleteIn = value; } }
		public DeleteOption DeleteOut { get { return fDeleteOut; } set { fDeleteOut = value; } }
		public SyncUIFlags SyncUIFlags { get { return fSyncUIFlags; } set { fSyncUIFlags = value; } }
		public ConflictResolution ConflictResolution { get { return fConflictResolution; } set { fConflictResolution = value; } }

		/// <summary>
		/// Whether items already in the database are matched with the copied ones.
		/// </summary>
		public bool Matching { get { return fMatching; } set { fMatching = value; } }
	}

	/// <summary>
	/// A job's settings by section (null for the job's own) and name.
	/// </summary>
	[Serializable]
	public class SyncSettings
	{
		private Hashtable fValues = new Hashtable();

		private static string Key(string section, string name)
		{
			return section == null ? name : section + "\\" + name;
		}

		public void Write(string section, string name, object value)
		{
			fValues[Key(section, name)] = value;
		}

		public bool ReadBool(string section, string name, bool defaultValue)
		{
			object pValue = fValues[Key(section, name)];
			if (pValue is bool)
				return (bool)pValue;
			bool bValue;
			return pValue != null && Boolean.TryParse(pValue.ToString(), out bValue) ? bValue : defaultValue;
		}

		public string ReadString(string section, string name, string defaultValue)
		{
			object pValue = fValues[Key(section, name)];
			return pValue == null ? defaultValue : pValue.ToString();
		}
	}
}
