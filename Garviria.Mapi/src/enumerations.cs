using System;
using Garviria.Data;

namespace Garviria.Mapi
{

	//
	//	Enumerations and Flags
	//

	/// <remarks>
	/// What kind of interface does this object support?
	/// </remarks>
	public enum ObjectType : uint
	{
		/// <summary> MAPI wants something, MAPI doesn't know. </summary>
		Unknown = 0,

		/// <summary> Message Store. </summary>
		MessageStore = 1,

		/// <summary> Address Book. </summary>
		AddressBook = 2,
		
		/// <summary> Folder — a Container of other Mapi objects. </summary>
		Folder = 3,

		/// <summary> Address Book Container — a Container of other Mapi objects. </summary>
		AddressBookContainer = 4,

		/// <summary> User in an Address List. </summary>
		MailUser = 6,

		/// <summary> Attachment. </summary>
		Attachment = 7,

		/// <summary> A distribution List. </summary>
		DistributionList = 8,

		/// <summary> A Profile Section. </summary>
		ProfileSection = 9,

		/// <summary> A MAPI status object. </summary>
		Status = 10,

		/// <summary> A MAPI Message. </summary>
		Message = 5,

		/// <summary> A MAPI session. </summary>
		Session = 11,

		/// <summary> From information from a MAPI session or address book. </summary>
		FromInfo = 12
	}

	/// <summary>How to attach something to a MAPI message.</summary>
	public enum AttachMethod
	{
		/// <summary>No attachment.</summary>
		NoAttachment = 0,

		/// <summary>Attach by making a copy.</summary>
		ByValue = 1,

		/// <summary>Attach a reference that is resolved when the attachment is opened.</summary>
		ByReference = 2,

		/// <summary>Attach a reference that is resolved when the attachment is opened. Attachment is copied if the reference cannot be resolved.</summary>
		ByRefResolve = 3,

		/// <summary>Attach a reference.</summary>
		ByRefOnly = 4,

		/// <summary>Attach an embedded MAPI message.</summary>
		EmbeddedMsg = 5,

		/// <summary>Attach an OLE object.</summary>
		Ole = 6
	}

	/// <remarks>
	/// Access options used when opening a MAPI object.
	/// </remarks>
	[ FlagsAttribute() ]
	public enum AccessFlags : uint
	{
		/// <summary>Default access.</summary>
		Default = 0,

		/// <summary>Create property access.</summary>
		Create = 0x2,

		/// <summary>Modify property access.</summary>
		Modify = 0x1,

		/// <summary>Do operations asynchronously.</summary>
		DeferredErrors = 0x8,

		/// <summary>Create better access to the object if possible.</summary>
		BestAccess = 0x10
	}

	/// <summary>Options for opening a MAPI message store.</summary>
	[ FlagsAttribute() ]
	public enum OpenMsgStoreFlags : uint
	{
		/// <summary>Default open access.</summary>
		Default = 0,

		/// <summary>Open for modification.</summary>
		Write = 0x4,

		/// <summary>Open for optimal access.</summary>
		BestAccess = 0x10,

		/// <summary>open for temporary access.</summary>
		Temporary = 0x20,

		/// <summary>Disable transport provider.</summary>
		NoMail = 0x80,

		/// <summary>Use reduced dialogs.</summary>
		NoDialog = 0x1,

		/// <summary>Do operations asynchronously.</summary>
		DeferredERrors = 0x8
	}

	/// <summary>Options for logging onto a MAPI session.</summary>
	[ FlagsAttribute() ]
	public enum LogonFlags : uint
	{
		/// <summary>Default logon options.</summary>
		Default = 0,

		/// <summary>Use dialog to get password.</summary>
		PasswordUI = 0x20000,

		/// <summary>Use dialog to get logon settings (username, password and profiles).</summary>
		LogonUI = 0x1
	}

	/// <summary>Options for saving changes to a MAPI object.</summary>
	[ FlagsAttribute() ]
	public enum SaveChangesFlags : uint
	{
		/// <summary>Default save-changes options.</summary>
		Default = 0,

		/// <summary>Save and keep object open.</summary>
		KeepOpenReadWrite = 0x2,

		/// <summary>Save and keep read-only object open.</summary>
		KeepOpenReadOnly = 0x1,

		/// <summary>Force save-changes.</summary>
		ForceSave = 0x4,

		/// <summary>Don’t really save changes until IMAPIProp:::SaveChanges is called.</summary>
		DeferSaveChanges = 0x40000000,
		
		/// <summary>Do operations asynchronously.</summary>
		DeferredErrors = 0x8
	}
}
