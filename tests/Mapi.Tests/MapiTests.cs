using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Garviria.Data;
using Garviria.Mapi;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Garviria.Mapi.Tests
{
	/// <summary>Points the MAPI stand-in at a folder of the test run's own and makes messages.</summary>
	internal static class Store
	{
		static Store()
		{
			string dir = Path.Combine(Path.GetTempPath(), "mapi-tests-" + Guid.NewGuid().ToString("N"));
			Environment.SetEnvironmentVariable("MAPI_STANDIN_DIR", dir);
		}

		public static MapiSession Logon()
		{
			return MapiSession.MapiLogonEx(null, null, LogonFlags.Default);
		}

		public static MapiFolder OpenFolder(MsgStore store, string path)
		{
			return (MapiFolder)store.OpenEntry(store.GetFolderId(path), AccessFlags.Modify);
		}

		public static byte[] CreateMessage(MapiFolder folder, string subject, object importance, string[] categories)
		{
			using (Message message = folder.CreateMessage())
			{
				Row row = new Row();
				row[MapiFields.Field_PR_SUBJECT] = subject;
				row[MapiFields.Field_PR_IMPORTANCE] = importance;
				row[MapiFields.Field_Categories] = categories;
				message.UpdateProps(row, SaveChangesFlags.KeepOpenReadWrite);
				return (byte[])message.GetProps(new ColumnMap(new FieldId[] { MapiFields.Field_PR_ENTRYID }))[MapiFields.Field_PR_ENTRYID];
			}
		}

		public static string[] Subjects(RowCollection rows)
		{
			List<string> subjects = new List<string>();
			foreach (Row row in rows)
				subjects.Add((string)row[MapiFields.Field_PR_SUBJECT]);
			subjects.Sort(StringComparer.OrdinalIgnoreCase);
			return subjects.ToArray();
		}
	}

	public class MapiJobTests
	{
		static readonly ColumnMap DisplayName = new ColumnMap(new FieldId[] { MapiFields.Field_PR_DISPLAY_NAME });

		[Fact]
		public void LogsOnListsProfilesAndStoresAndOpensTheDefaultStore()
		{
			using (MapiSession session = Store.Logon())
			{
				using (ProfAdmin admin = ProfAdmin.Create())
				using (MapiTable profiles = admin.GetProfileTable())
				{
					RowCollection rows = profiles.Query(SqlQuery.Parse("SELECT PR_DISPLAY_NAME WHERE PR_DEFAULT_PROFILE = TRUE"));
					Assert.Equal(new string[] { "Outlook" }, new string[] { (string)rows[0][MapiFields.Field_PR_DISPLAY_NAME] });
				}
				using (MapiTable stores = session.GetMsgStoresTable())
				{
					RowCollection rows = stores.Query(SqlQuery.Parse("SELECT PR_DISPLAY_NAME, PR_DEFAULT_STORE"));
					Assert.Equal(true, ((Row)Assert.Single(rows))[MapiFields.Field_PR_DEFAULT_STORE]);
				}
				using (MsgStore store = session.OpenDefaultMsgStore(OpenMsgStoreFlags.Write))
				{
					Assert.Equal("Personal Folders", store.GetProps(DisplayName)[MapiFields.Field_PR_DISPLAY_NAME]);
				}
				MapiException error = Assert.Throws<MapiException>(delegate { session.OpenMsgStoreByName("No such store", OpenMsgStoreFlags.Default); });
				Assert.Equal(unchecked((int)0x8004010F), error.ErrorCode);
			}
			Assert.Throws<MapiException>(delegate { MapiSession.MapiLogonEx("No such profile", null, LogonFlags.Default); });
		}

		[Fact]
		public void ResolvesFoldersByPathAndBySpecialName()
		{
			using (MapiSession session = Store.Logon())
			using (MsgStore store = session.OpenDefaultMsgStore(OpenMsgStoreFlags.Default))
			{
				byte[] inbox = store.GetFolderId(MsgStore.cFolderInbox);
				Assert.Equal(0, inbox[0]);
				Assert.Equal(inbox, store.GetFolderId("Top of Personal Folders/inbox"));
				Assert.Equal(store.GetFolderId("@IPM_SUBTREE/Sent Items"), store.GetFolderId(MsgStore.cFolderSent));
				Assert.Null(store.GetFolderId("Top of Personal Folders/Nowhere"));
				using (MapiFolder calendar = (MapiFolder)store.OpenEntry(store.GetFolderId(MsgStore.cFolderCalendar), AccessFlags.Default))
					Assert.Equal("Calendar", calendar.GetProps(DisplayName)[MapiFields.Field_PR_DISPLAY_NAME]);
			}
		}

		[Fact]
		public void CreatesSavesCopiesReadsAndDeletesMessagesWithAttachments()
		{
			string subject = "Message " + Guid.NewGuid();
			byte[] data = Encoding.UTF8.GetBytes("attached text");
			SqlQuery bySubject = SqlQuery.Parse("SELECT PR_ENTRYID WHERE PR_SUBJECT = ?");

			using (MapiSession session = Store.Logon())
			using (MsgStore store = session.OpenDefaultMsgStore(OpenMsgStoreFlags.Write))
			using (MapiFolder inbox = Store.OpenFolder(store, MsgStore.cFolderInbox))
			using (MapiFolder drafts = Store.OpenFolder(store, MsgStore.cFolderDrafts))
			{
				byte[] id;
				using (Message message = inbox.CreateMessage())
				{
					Row row = new Row();
					row[MapiFields.Field_PR_SUBJECT] = subject;
					row[MapiFields.Field_Categories] = new string[] { "Work", "Home" };
					message.UpdateProps(row, SaveChangesFlags.DeferSaveChanges);
					using (Attachment attachment = message.CreateAttachment())
					{
						Row attachRow = new Row();
						attachRow[MapiFields.Field_PR_ATTACH_DATA_BIN] = new TempBlob(new MemoryStream(data));
						attachment.UpdateProps(attachRow, SaveChangesFlags.Default);
					}
					message.SaveChanges(SaveChangesFlags.KeepOpenReadWrite);
					id = (byte[])message.GetProps(new ColumnMap(new FieldId[] { MapiFields.Field_PR_ENTRYID }))[MapiFields.Field_PR_ENTRYID];
				}
				inbox.CopyMessage(id, drafts, false);
				inbox.DeleteMessage(id);
				using (MapiTable contents = inbox.GetContentsTable())
					Assert.Empty(contents.Query(bySubject, subject));
			}

			// A later session sees what was saved.
			using (MapiSession session = Store.Logon())
			using (MsgStore store = session.OpenDefaultMsgStore(OpenMsgStoreFlags.Default))
			using (MapiFolder drafts = Store.OpenFolder(store, MsgStore.cFolderDrafts))
			using (MapiTable contents = drafts.GetContentsTable())
			{
				Row found = (Row)Assert.Single(contents.Query(bySubject, subject));
				using (Message message = (Message)store.OpenEntry((byte[])found[MapiFields.Field_PR_ENTRYID], AccessFlags.Default))
				{
					Row all = message.GetProps(null);
					Assert.True(all.HasAllFields);
					Assert.Equal(subject, all[MapiFields.Field_PR_SUBJECT]);
					Assert.Equal(new string[] { "Work", "Home" }, (string[])all[MapiFields.Field_Categories]);
					using (Attachment attachment = message.OpenAttachment(0, AccessFlags.Default))
					{
						Blob blob = (Blob)attachment.GetProps(new ColumnMap(new FieldId[] { MapiFields.Field_PR_ATTACH_DATA_BIN }))[MapiFields.Field_PR_ATTACH_DATA_BIN];
						using (Stream stream = blob.Open(BlobAccess.Read, FileShare.Read))
						using (MemoryStream copy = new MemoryStream())
						{
							stream.CopyTo(copy);
							Assert.Equal(data, copy.ToArray());
						}
					}
				}
			}
		}

		[Fact]
		public void QueriesAContentsTableWithACondition()
		{
			string prefix = "Task " + Guid.NewGuid().ToString("N") + " ";
			using (MapiSession session = Store.Logon())
			using (MsgStore store = session.OpenDefaultMsgStore(OpenMsgStoreFlags.Write))
			using (MapiFolder tasks = Store.OpenFolder(store, MsgStore.cFolderTasks))
			{
				Store.CreateMessage(tasks, prefix + "low", 0, null);
				Store.CreateMessage(tasks, prefix + "normal", 1, null);
				Store.CreateMessage(tasks, prefix + "high", 2, null);
				using (MapiTable contents = tasks.GetContentsTable())
				{
					RowCollection rows = contents.Query(SqlQuery.Parse("SELECT PR_SUBJECT, PR_IMPORTANCE WHERE PR_IMPORTANCE >= 1 AND PR_SUBJECT MATCH ?"), prefix + "*");
					Assert.Equal(new string[] { prefix + "high", prefix + "normal" }, Store.Subjects(rows));
				}
			}
		}
	}

	/// <summary>Messages in the Notes folder for the condition rules.</summary>
	public class NotesFixture
	{
		public NotesFixture()
		{
			using (MapiSession session = Store.Logon())
			using (MsgStore store = session.OpenDefaultMsgStore(OpenMsgStoreFlags.Write))
			using (MapiFolder notes = Store.OpenFolder(store, MsgStore.cFolderNotes))
			{
				Store.CreateMessage(notes, "Alpha report", 2, new string[] { "Work", "Urgent" });
				Store.CreateMessage(notes, "beta notes", 1, new string[] { "Home" });
				Store.CreateMessage(notes, "Gamma report", 0, null);
				Store.CreateMessage(notes, "Delta", null, null);
			}
		}

		public RowCollection Query(string condition, params object[] arguments)
		{
			using (MapiSession session = Store.Logon())
			using (MsgStore store = session.OpenDefaultMsgStore(OpenMsgStoreFlags.Default))
			using (MapiFolder notes = Store.OpenFolder(store, MsgStore.cFolderNotes))
			using (MapiTable contents = notes.GetContentsTable())
				return contents.Query(SqlQuery.Parse("SELECT PR_SUBJECT WHERE " + condition), arguments);
		}
	}

	/// <summary>How MapiSqlTranslator puts a query's condition to MAPI as a restriction.</summary>
	public class MapiSqlTranslatorRuleTests : IClassFixture<NotesFixture>
	{
		NotesFixture fNotes;

		public MapiSqlTranslatorRuleTests(NotesFixture notes)
		{
			fNotes = notes;
		}

		[Theory]
		[InlineData("PR_IMPORTANCE = 1", "beta notes")]
		[InlineData("PR_IMPORTANCE <> 1", "Alpha report|Gamma report")]
		[InlineData("1 < PR_IMPORTANCE", "Alpha report")]
		[InlineData("PR_IMPORTANCE <= -(-1)", "beta notes|Gamma report")]
		[InlineData("NOT PR_IMPORTANCE = 2", "beta notes|Delta|Gamma report")]
		[InlineData("PR_IMPORTANCE = 2 OR PR_SUBJECT = 'delta'", "Alpha report|Delta")]
		[InlineData("PR_IMPORTANCE > 0 AND TRUE", "Alpha report|beta notes")]
		[InlineData("FALSE", "")]
		[InlineData("PR_SUBJECT MATCH '*REPORT*'", "Alpha report|Gamma report")]
		[InlineData("PR_SUBJECT MATCH 'BETA*'", "beta notes")]
		[InlineData("PR_SUBJECT MATCH 'delta'", "Delta")]
		[InlineData("Categories CONTAINS 'urgent'", "Alpha report")]
		[InlineData("PR_IMPORTANCE = NULL", "Delta")]
		[InlineData("PR_IMPORTANCE <> NULL", "Alpha report|beta notes|Gamma report")]
		public void TranslatesConditions(string condition, string expected)
		{
			string[] subjects = expected.Length == 0 ? new string[0] : expected.Split('|');
			Assert.Equal(subjects, Store.Subjects(fNotes.Query(condition)));
		}

		[Theory]
		[InlineData("PR_SUBJECT MATCH '*report'")]
		[InlineData("PR_IMPORTANCE + 1 = 2")]
		[InlineData("PR_SUBJECT MATCH ?")]
		public void RefusesWhatMapiCannotRestrictOn(string condition)
		{
			Assert.Throws<QueryTooComplexException>(delegate { fNotes.Query(condition, 5); });
		}
	}
}
