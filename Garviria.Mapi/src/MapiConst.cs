namespace Garviria.Mapi
{
	/// <summary>
	/// The MAPI header constants the managed classes use: property types, flags, well-known
	/// property tags and error codes.
	/// </summary>
	internal class MapiConst
	{
		// Property types
		public const ushort PT_UNSPECIFIED = 0x0000;
		public const ushort PT_NULL = 0x0001;
		public const ushort PT_I2 = 0x0002;
		public const ushort PT_LONG = 0x0003;
		public const ushort PT_R4 = 0x0004;
		public const ushort PT_R8 = 0x0005;
		public const ushort PT_CURRENCY = 0x0006;
		public const ushort PT_APPTIME = 0x0007;
		public const ushort PT_ERROR = 0x000A;
		public const ushort PT_BOOLEAN = 0x000B;
		public const ushort PT_OBJECT = 0x000D;
		public const ushort PT_I8 = 0x0014;
		public const ushort PT_STRING8 = 0x001E;
		public const ushort PT_UNICODE = 0x001F;
		public const ushort PT_SYSTIME = 0x0040;
		public const ushort PT_CLSID = 0x0048;
		public const ushort PT_BINARY = 0x0102;
		public const ushort MV_FLAG = 0x1000;

		// Flags
		public const uint MAPI_UNICODE = 0x80000000;
		public const uint MAPI_EXTENDED = 0x00000020;
		public const uint MAPI_USE_DEFAULT = 0x00000040;
		public const uint MAPI_NEW_SESSION = 0x00000002;
		public const uint MAPI_MODIFY = 0x00000001;
		public const uint MAPI_CREATE = 0x00000002;
		public const uint MAPI_BEST_ACCESS = 0x00000010;
		public const uint MAPI_ASSOCIATED = 0x00000040;
		public const uint MESSAGE_MOVE = 0x00000001;
		public const uint STORE_UNICODE_OK = 0x00040000;
		public const uint MAPI_FOLDER = 3;
		public const uint MAPI_MESSAGE = 5;

		// Property tags
		public const uint PR_ENTRYID = 0x0FFF0102;
		public const uint PR_RECORD_KEY = 0x0FF90102;
		public const uint PR_ATTACH_NUM = 0x0E210003;
		public const uint PR_ATTACH_DATA_OBJ = 0x3701000D;
		public const uint PR_DISPLAY_NAME = 0x3001001F;
		public const uint PR_DEFAULT_STORE = 0x3400000B;
		public const uint PR_STORE_SUPPORT_MASK = 0x340D0003;
		public const uint PR_IPM_SUBTREE_ENTRYID = 0x35E00102;
		public const uint PR_IPM_OUTBOX_ENTRYID = 0x35E20102;
		public const uint PR_IPM_WASTEBASKET_ENTRYID = 0x35E30102;
		public const uint PR_IPM_SENTMAIL_ENTRYID = 0x35E40102;
		public const uint PR_IPM_APPOINTMENT_ENTRYID = 0x36D00102;
		public const uint PR_IPM_CONTACT_ENTRYID = 0x36D10102;
		public const uint PR_IPM_JOURNAL_ENTRYID = 0x36D20102;
		public const uint PR_IPM_NOTE_ENTRYID = 0x36D30102;
		public const uint PR_IPM_TASK_ENTRYID = 0x36D40102;
		public const uint PR_IPM_DRAFTS_ENTRYID = 0x36D70102;

		// Interfaces
		public static readonly System.Guid IID_IStream = new System.Guid("0000000C-0000-0000-C000-000000000046");
		public static readonly System.Guid IID_IMessage = new System.Guid("00020307-0000-0000-C000-000000000046");

		// Errors
		public const uint MAPI_E_NOT_FOUND = 0x8004010F;
		public const uint MAPI_W_ERRORS_RETURNED = 0x00040380;

		public static ushort PROP_TYPE(uint propTag)
		{
			return (ushort)(propTag & 0xFFFF);
		}

		public static uint PROP_TAG(ushort propType, uint propId)
		{
			return (propId << 16) | propType;
		}
	}
}
