using System;
using System.IO;
using System.Text;
using Garviria.Data;
using Garviria.Mapi;

namespace Garviria.Examples.Mapi
{
	/// <summary>
	/// Does a caller's part for the MAPI library: usage "MapiExample [profile] [subject]".
	/// </summary>
	internal static class Program
	{
		private static int Main(string[] args)
		{
			string profileName = args.Length > 0 ? args[0] : null;
			string subject = args.Length > 1 ? args[1] : "Hello from Garviria.Mapi";

			using (ProfAdmin admin = ProfAdmin.Create())
			using (MapiTable profiles = admin.GetProfileTable())
			{
				foreach (Row row in profiles.Query(SqlQuery.Parse("SELECT PR_DISPLAY_NAME, PR_DEFAULT_PROFILE")))
					Console.WriteLine("Profile: {0}{1}", row[MapiFields.Field_PR_DISPLAY_NAME], true.Equals(row[MapiFields.Field_PR_DEFAULT_PROFILE]) ? " (default)" : "");
			}

			MapiSession session;
			try
			{
				session = MapiSession.MapiLogonEx(profileName, null, LogonFlags.Default);
			}
			catch (MapiException e)
			{
				Console.Error.WriteLine(e.Message);
				return 1;
			}
			using (session)
			{
				using (MapiTable stores = session.GetMsgStoresTable())
				{
					foreach (Row row in stores.Query(SqlQuery.Parse("SELECT PR_DISPLAY_NAME, PR_DEFAULT_STORE")))
						Console.WriteLine("Store: {0}{1}", row[MapiFields.Field_PR_DISPLAY_NAME], true.Equals(row[MapiFields.Field_PR_DEFAULT_STORE]) ? " (default)" : "");
				}

				using (MsgStore store = session.OpenDefaultMsgStore(OpenMsgStoreFlags.Write))
				using (MapiFolder inbox = (MapiFolder)store.OpenEntry(store.GetFolderId(MsgStore.cFolderInbox), AccessFlags.Modify))
				{
					// File a message with an attachment.
					using (Message message = inbox.CreateMessage())
					{
						Row row = new Row();
						row[MapiFields.Field_PR_SUBJECT] = subject;
						row[MapiFields.Field_PR_BODY] = "Written by the MAPI example on " + DateTime.Now;
						row[MapiFields.Field_PR_IMPORTANCE] = 2;
						row[MapiFields.Field_Categories] = new string[] { "Example" };
						message.UpdateProps(row, SaveChangesFlags.DeferSaveChanges);

						using (Attachment attachment = message.CreateAttachment())
						{
							Row attachRow = new Row();
							attachRow[MapiFields.Field_PR_ATTACH_METHOD] = (int)AttachMethod.ByValue;
							attachRow[MapiFields.Field_PR_DISPLAY_NAME] = "note.txt";
							attachRow[MapiFields.Field_PR_ATTACH_DATA_BIN] = new TempBlob(new MemoryStream(Encoding.UTF8.GetBytes(subject)));
							attachment.UpdateProps(attachRow, SaveChangesFlags.Default);
						}
						message.SaveChanges(SaveChangesFlags.Default);
					}

					// List the Inbox's important messages with that subject.
					using (MapiTable contents = inbox.GetContentsTable())
					{
						RowCollection rows = contents.Query(
							SqlQuery.Parse("SELECT PR_SUBJECT, PR_IMPORTANCE, PR_ENTRYID WHERE PR_SUBJECT = ? AND PR_IMPORTANCE >= 1"), subject);
						Console.WriteLine("Inbox holds {0} message(s) with subject '{1}':", rows.Count, subject);
						foreach (Row row in rows)
						{
							using (Message message = (Message)store.OpenEntry((byte[])row[MapiFields.Field_PR_ENTRYID], AccessFlags.Default))
							using (MapiTable attachments = message.GetAttachmentTable())
							{
								Console.WriteLine("  {0} (importance {1}, {2} attachment(s))", row[MapiFields.Field_PR_SUBJECT], row[MapiFields.Field_PR_IMPORTANCE],
									attachments.Query(SqlQuery.Parse("SELECT PR_ATTACH_NUM")).Count);
							}
						}
					}
				}
			}
			return 0;
		}
	}
}
