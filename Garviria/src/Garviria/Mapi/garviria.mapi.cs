/*
 * Declares flag and value enums for message-store calls.
 */
using System;
using System.Security;
using Garviria.Data;
using Garviria.PlugIn;
using Garviria.Std;

namespace Garviria.Mapi
{
	/// <summary>
	/// Flags enums combine by bitwise OR. For example, Write | NoDialog gives 5.
	/// </summary>
	[Flags]
	public enum OpenMsgStoreFlags : uint
	{
		Write = 4,
		Temporary = 0x20,
		NoMail = 0x80,
		NoDialog = 1,
		DeferredERrors = 8,
		BestAccess = 0x10,
		Default = 0,
	}

	[Flags]
	public enum SaveChangesFlags : uint
	{
		DeferSaveChanges = 0x40000000,
		DeferredErrors = 8,
		KeepOpenReadWrite = 2,
		KeepOpenReadOnly = 1,
		ForceSave = 4,
		Default = 0,
	}

	[Flags]
	public enum AccessFlags : uint
	{
		Modify = 1,
		DeferredErrors = 8,
		BestAccess = 0x10,
		Default = 0,
		Create = 2,
	}

	[Flags]
	public enum LogonFlags : uint
	{
		PasswordUI = 0x00020000,
		LogonUI = 0x00000001,
		Default = 0,
	}

	/// <summary>
	/// ObjectType and AttachMethod carry no Flags attribute, so each value is used alone.
	/// </summary>
	public enum ObjectType : uint
	{
		FromInfo = 12,
		Session = 11,
		ProfileSection = 9,
		DistributionList = 8,
		Attachment = 7,
		MailUser = 6,
		AddressBookContainer = 4,
		Folder = 3,
		AddressBook = 2,
		MessageStore = 1,
		Unknown = 0,
		Status = 10,
		Message = 5,
	}
	
	public enum AttachMethod : int {
		Ole=6,
		EmbeddedMsg=5,
		ByRefOnly=4,
		ByRefResolve=3,
		ByReference=2,
		ByValue=1,
		NoAttachment=0
	}
}
