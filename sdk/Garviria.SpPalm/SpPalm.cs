using System;
using System.Collections;
using System.Runtime.Serialization;

namespace Garviria.SpPalm
{
	public enum PalmLogEventType
	{
		Text,
		Warning,
		Error,
		SyncAborted,
	}

	/// <summary>
	/// The handheld during a HotSync.
	/// </summary>
	public interface IHandheld
	{
		IHandheldDatabase CreateDatabase(string databaseId, string humanReadableDatabaseName, int createVersion, string creator, bool stealthMode);

		/// <summary>
		/// Null when the handheld has no such database.
		/// </summary>
		IHandheldDatabase OpenDatabase(string databaseId, string humanReadableDatabaseName, bool allowWrite, bool stealthMode);

		void LogEvent(PalmLogEventType type, bool bAddDate, string pMessage);
		void UpdateSyncStatusDialog(string strCaption, string strDetails);
	}

	/// <summary>
	/// A database on the handheld; records by their ids.
	/// </summary>
	public interface IHandheldDatabase : IDisposable
	{
		int AddRecord(string humanReadableName, DatabaseRecord data);
		void ArchiveRecord(int idRecord, string humanReadableName);

		/// <summary>
		/// Record id (int) to a DatabaseRecord holding its flags and category, not its data.
		/// </summary>
		IDictionary Catalog();

		int[] GetRecordIdListInDatabaseOrder();
		DatabaseRecord ReadRecord(int recordId);
		void RemoveRecord(int idRecord, string humanReadableName);
		void UpdateRecord(int idRecord, string humanReadableName, DatabaseRecord data);
		byte[] ApplicationInfo { get; set; }
		DatabaseInfo DatabaseInfo { get; }
	}

	[Serializable]
	public class DatabaseRecord
	{
		private bool fDeleted;
		private bool fArchived;
		private bool fDirty;
		private bool fPrivate;
		private int fCategoryIndex;
		private byte[] fData;

		public bool Deleted { get { return fDeleted; } set { fDeleted = value; } }
		public bool Archived { get { return fArchived; } set { fArchived = value; } }
		public bool Dirty { get { return fDirty; } set { fDirty = value; } }
		public bool Private { get { return fPrivate; } set { fPrivate = value; } }
		public int CategoryIndex { get { return fCategoryIndex; } set { fCategoryIndex = value; } }
		public byte[] Data { get { return fData; } set { fData = value; } }
	}

	[Serializable]
	public struct DatabaseInfo
	{
		public string Name;
		public string Creator;
		public string Type;
		public int Version;
		public int Flags;
		public int ModificationNumber;
		public DateTime CreateDate;
		public DateTime ModifyDate;
		public DateTime BackupDate;
		public int RecordCount;
	}

	[Serializable]
	public class PalmSynchronizationCancelledByPalmUserException : ApplicationException
	{
		public PalmSynchronizationCancelledByPalmUserException()
			: base("The HotSync was cancelled on the handheld.")
		{
		}

		protected PalmSynchronizationCancelledByPalmUserException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}
	}

	[Serializable]
	public class PalmSynchronizationInterruptedException : ApplicationException
	{
		public PalmSynchronizationInterruptedException()
			: base("The HotSync was interrupted.")
		{
		}

		protected PalmSynchronizationInterruptedException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}
	}
}
