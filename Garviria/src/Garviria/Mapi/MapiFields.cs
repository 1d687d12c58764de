/*
 * Maps MAPI properties to the program's FieldId values in both directions. The static fields
 * register a fixed set of properties while the type initializes, and each one is keyed either by
 * the ID half of a numeric tag or by a named-property descriptor. Runtime lookups find a field by
 * tag or by property-ID string and register a new field when none exists yet. Helpers convert CLR
 * types to MAPI property types and supply a default value for each type. All of this shares the
 * two hashtables under Handles, which every registration fills.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.Globalization;
using Garviria;
using Garviria.Data;
using Garviria.PlugIn;


namespace Garviria.Mapi
{
	public partial class MapiFields
	{
		#region Library

		static WxLibrary sm_Library = new WxLibrary();

		#endregion

		#region Fields

		// Type DottedTypeMapi 
		static public Garviria.PlugIn.DottedType DottedTypeMapi 
				= new Garviria.PlugIn.DottedType("Mapi");

		// Properties 
		static public Garviria.Data.FieldId Field_PR_IMPORTANCE = _RegisterField(DottedTypeMapi, "PR_IMPORTANCE", typeof(System.Int32), 1507331u);
		/// <summary>
		/// Each numeric argument is a full tag. The upper 16 bits become the key in
		/// fPropTagToFieldId, and the lower 16 bits choose the default value. For PR_SUBJECT,
		/// 3604510 is 0x0037001E: the key is 0x37 (55) and the low word is 0x1E. These initializers
		/// run in textual order after DottedTypeMapi, so it is already set when they pass it.
		/// </summary>
		static public Garviria.Data.FieldId Field_PR_MESSAGE_CLASS = _RegisterField(DottedTypeMapi, "PR_MESSAGE_CLASS", typeof(System.String), 1703966u);
		static public Garviria.Data.FieldId Field_PR_PRIORITY = _RegisterField(DottedTypeMapi, "PR_PRIORITY", typeof(System.Int32), 2490371u);
		static public Garviria.Data.FieldId Field_PR_SENSITIVITY = _RegisterField(DottedTypeMapi, "PR_SENSITIVITY", typeof(System.Int32), 3538947u);
		static public Garviria.Data.FieldId Field_PR_SUBJECT = _RegisterField(DottedTypeMapi, "PR_SUBJECT", typeof(System.String), 3604510u);
		static public Garviria.Data.FieldId Field_PR_START_DATE = _RegisterField(DottedTypeMapi, "PR_START_DATE", typeof(System.DateTime), 6291520u);
		static public Garviria.Data.FieldId Field_PR_END_DATE = _RegisterField(DottedTypeMapi, "PR_END_DATE", typeof(System.DateTime), 6357056u);
		static public Garviria.Data.FieldId Field_PR_BODY = _RegisterField(DottedTypeMapi, "PR_BODY", typeof(System.String), 268435486u);
		static public Garviria.Data.FieldId Field_PR_ATTACH_NUM = _RegisterField(DottedTypeMapi, "PR_ATTACH_NUM", typeof(System.Int32), 237043715u);
		static public Garviria.Data.FieldId Field_PR_ENTRYID = _RegisterField(DottedTypeMapi, "PR_ENTRYID", typeof(System.Byte[]), 268370178u);
		static public Garviria.Data.FieldId Field_PR_OBJECT_TYPE = _RegisterField(DottedTypeMapi, "PR_OBJECT_TYPE", typeof(System.Int32), 268304387u);
		static public Garviria.Data.FieldId Field_PR_RECORD_KEY = _RegisterField(DottedTypeMapi, "PR_RECORD_KEY", typeof(System.Byte[]), 267976962u);
		static public Garviria.Data.FieldId Field_PR_DISPLAY_NAME = _RegisterField(DottedTypeMapi, "PR_DISPLAY_NAME", typeof(System.String), 805371934u);
		static public Garviria.Data.FieldId Field_PR_PROVIDER_DISPLAY = _RegisterField(DottedTypeMapi, "PR_PROVIDER_DISPLAY", typeof(System.String), 805699614u);
		static public Garviria.Data.FieldId Field_PR_LAST_MODIFICATION_TIME = _RegisterField(DottedTypeMapi, "PR_LAST_MODIFICATION_TIME", typeof(System.DateTime), 805830720u);
		static public Garviria.Data.FieldId Field_PR_RESOURCE_FLAGS = _RegisterField(DottedTypeMapi, "PR_RESOURCE_FLAGS", typeof(System.Int32), 805896195u);
		static public Garviria.Data.FieldId Field_PR_DEFAULT_STORE = _RegisterField(DottedTypeMapi, "PR_DEFAULT_STORE", typeof(System.Boolean), 872415243u);
		static public Garviria.Data.FieldId Field_PR_MDB_PROVIDER = _RegisterField(DottedTypeMapi, "PR_MDB_PROVIDER", typeof(System.Byte[]), 873726210u);
		static public Garviria.Data.FieldId Field_PR_FOLDER_TYPE = _RegisterField(DottedTypeMapi, "PR_FOLDER_TYPE", typeof(System.Int32), 906035203u);
		static public Garviria.Data.FieldId Field_PR_CONTAINER_CLASS = _RegisterField(DottedTypeMapi, "PR_CONTAINER_CLASS", typeof(System.String), 907214878u);
		static public Garviria.Data.FieldId Field_PR_ATTACH_DATA_BIN = _RegisterField(DottedTypeMapi, "PR_ATTACH_DATA_BIN", typeof(Garviria.Data.Blob), 922812674u);
		static public Garviria.Data.FieldId Field_PR_ATTACH_METHOD = _RegisterField(DottedTypeMapi, "PR_ATTACH_METHOD", typeof(System.Int32), 923074563u);
		static public Garviria.Data.FieldId Field_PR_ATTACH_CONTENT_ID = _RegisterField(DottedTypeMapi, "PR_ATTACH_CONTENT_ID", typeof(System.String), 923926558u);
		static public Garviria.Data.FieldId Field_PR_ATTACH_CONTENT_LOCATION = _RegisterField(DottedTypeMapi, "PR_ATTACH_CONTENT_LOCATION", typeof(System.String), 923992094u);
		static public Garviria.Data.FieldId Field_PR_ATTACH_HIDDEN = _RegisterField(DottedTypeMapi, "PR_ATTACH_HIDDEN", typeof(System.Boolean), 2147352587u);
		static public Garviria.Data.FieldId Field_PR_ASSISTANT_TELEPHONE_NUMBER = _RegisterField(DottedTypeMapi, "PR_ASSISTANT_TELEPHONE_NUMBER", typeof(System.String), 976093214u);
		static public Garviria.Data.FieldId Field_PR_BIRTHDAY = _RegisterField(DottedTypeMapi, "PR_BIRTHDAY", typeof(System.DateTime), 977403968u);
		static public Garviria.Data.FieldId Field_PR_BUSINESS_FAX_NUMBER = _RegisterField(DottedTypeMapi, "PR_BUSINESS_FAX_NUMBER", typeof(System.String), 975437854u);
		static public Garviria.Data.FieldId Field_PR_BUSINESS_HOME_PAGE = _RegisterField(DottedTypeMapi, "PR_BUSINESS_HOME_PAGE", typeof(System.String), 978386974u);
		static public Garviria.Data.FieldId Field_PR_BUSINESS_TELEPHONE_NUMBER = _RegisterField(DottedTypeMapi, "PR_BUSINESS_TELEPHONE_NUMBER", typeof(System.String), 973602846u);
		static public Garviria.Data.FieldId Field_PR_BUSINESS2_TELEPHONE_NUMBER = _RegisterField(DottedTypeMapi, "PR_BUSINESS2_TELEPHONE_NUMBER", typeof(System.String), 974848030u);
		static public Garviria.Data.FieldId Field_PR_CALLBACK_TELEPHONE_NUMBER = _RegisterField(DottedTypeMapi, "PR_CALLBACK_TELEPHONE_NUMBER", typeof(System.String), 973209630u);
		static public Garviria.Data.FieldId Field_PR_CAR_TELEPHONE_NUMBER = _RegisterField(DottedTypeMapi, "PR_CAR_TELEPHONE_NUMBER", typeof(System.String), 975044638u);
		static public Garviria.Data.FieldId Field_PR_COMPANY_MAIN_PHONE_NUMBER = _RegisterField(DottedTypeMapi, "PR_COMPANY_MAIN_PHONE_NUMBER", typeof(System.String), 978780190u);
		static public Garviria.Data.FieldId Field_PR_COMPANY_NAME = _RegisterField(DottedTypeMapi, "PR_COMPANY_NAME", typeof(System.String), 974520350u);
		static public Garviria.Data.FieldId Field_PR_DISPLAY_NAME_PREFIX = _RegisterField(DottedTypeMapi, "PR_DISPLAY_NAME_PREFIX", typeof(System.String), 977600542u);
		static public Garviria.Data.FieldId Field_PR_GENERATION = _RegisterField(DottedTypeMapi, "PR_GENERATION", typeof(System.String), 973406238u);
		static public Garviria.Data.FieldId Field_PR_GIVEN_NAME = _RegisterField(DottedTypeMapi, "PR_GIVEN_NAME", typeof(System.String), 973471774u);
		static public Garviria.Data.FieldId Field_PR_HOME_ADDRESS_CITY = _RegisterField(DottedTypeMapi, "PR_HOME_ADDRESS_CITY", typeof(System.String), 978911262u);
		static public Garviria.Data.FieldId Field_PR_HOME_ADDRESS_COUNTRY = _RegisterField(DottedTypeMapi, "PR_HOME_ADDRESS_COUNTRY", typeof(System.String), 978976798u);
		static public Garviria.Data.FieldId Field_PR_HOME_ADDRESS_POST_OFFICE_BOX = _RegisterField(DottedTypeMapi, "PR_HOME_ADDRESS_POST_OFFICE_BOX", typeof(System.String), 979238942u);
		static public Garviria.Data.FieldId Field_PR_HOME_ADDRESS_POSTAL_CODE = _RegisterField(DottedTypeMapi, "PR_HOME_ADDRESS_POSTAL_CODE", typeof(System.String), 979042334u);
		static public Garviria.Data.FieldId Field_PR_HOME_ADDRESS_STATE_OR_PROVINCE = _RegisterField(DottedTypeMapi, "PR_HOME_ADDRESS_STATE_OR_PROVINCE", typeof(System.String), 979107870u);
		static public Garviria.Data.FieldId Field_PR_HOME_ADDRESS_STREET = _RegisterField(DottedTypeMapi, "PR_HOME_ADDRESS_STREET", typeof(System.String), 979173406u);
		static public Garviria.Data.FieldId Field_PR_HOME_FAX_NUMBER = _RegisterField(DottedTypeMapi, "PR_HOME_FAX_NUMBER", typeof(System.String), 975503390u);
		static public Garviria.Data.FieldId Field_PR_HOME_TELEPHONE_NUMBER = _RegisterField(DottedTypeMapi, "PR_HOME_TELEPHONE_NUMBER", typeof(System.String), 973668382u);
		static public Garviria.Data.FieldId Field_PR_HOME2_TELEPHONE_NUMBER = _RegisterField(DottedTypeMapi, "PR_HOME2_TELEPHONE_NUMBER", typeof(System.String), 976158750u);
		static public Garviria.Data.FieldId Field_PR_ISDN_NUMBER = _RegisterField(DottedTypeMapi, "PR_ISDN_NUMBER", typeof(System.String), 976027678u);
		static public Garviria.Data.FieldId Field_PR_MAILING_ADDRESS_CITY = _RegisterField(DottedTypeMapi, "PR_MAILING_ADDRESS_CITY", typeof(System.String), 975634462u);
		static public Garviria.Data.FieldId Field_PR_MAILING_ADDRESS_COUNTRY = _RegisterField(DottedTypeMapi, "PR_MAILING_ADDRESS_COUNTRY", typeof(System.String), 975568926u);
		static public Garviria.Data.FieldId Field_PR_MAILING_ADDRESS_POST_OFFICE_BOX = _RegisterField(DottedTypeMapi, "PR_MAILING_ADDRESS_POST_OFFICE_BOX", typeof(System.String), 975896606u);
		static public Garviria.Data.FieldId Field_PR_MAILING_ADDRESS_POSTAL_CODE = _RegisterField(DottedTypeMapi, "PR_MAILING_ADDRESS_POSTAL_CODE", typeof(System.String), 975831070u);
		static public Garviria.Data.FieldId Field_PR_MAILING_ADDRESS_STATE_OR_PROVINCE = _RegisterField(DottedTypeMapi, "PR_MAILING_ADDRESS_STATE_OR_PROVINCE", typeof(System.String), 975699998u);
		static public Garviria.Data.FieldId Field_PR_MAILING_ADDRESS_STREET = _RegisterField(DottedTypeMapi, "PR_MAILING_ADDRESS_STREET", typeof(System.String), 975765534u);
		static public Garviria.Data.FieldId Field_PR_MIDDLE_NAME = _RegisterField(DottedTypeMapi, "PR_MIDDLE_NAME", typeof(System.String), 977535006u);
		static public Garviria.Data.FieldId Field_PR_MOBILE_TELEPHONE_NUMBER = _RegisterField(DottedTypeMapi, "PR_MOBILE_TELEPHONE_NUMBER", typeof(System.String), 974913566u);
		static public Garviria.Data.FieldId Field_PR_OTHER_ADDRESS_CITY = _RegisterField(DottedTypeMapi, "PR_OTHER_ADDRESS_CITY", typeof(System.String), 979304478u);
		static public Garviria.Data.FieldId Field_PR_OTHER_ADDRESS_COUNTRY = _RegisterField(DottedTypeMapi, "PR_OTHER_ADDRESS_COUNTRY", typeof(System.String), 979370014u);
		static public Garviria.Data.FieldId Field_PR_OTHER_ADDRESS_POST_OFFICE_BOX = _RegisterField(DottedTypeMapi, "PR_OTHER_ADDRESS_POST_OFFICE_BOX", typeof(System.String), 979632158u);
		static public Garviria.Data.FieldId Field_PR_OTHER_ADDRESS_POSTAL_CODE = _RegisterField(DottedTypeMapi, "PR_OTHER_ADDRESS_POSTAL_CODE", typeof(System.String), 979435550u);
		static public Garviria.Data.FieldId Field_PR_OTHER_ADDRESS_STATE_OR_PROVINCE = _RegisterField(DottedTypeMapi, "PR_OTHER_ADDRESS_STATE_OR_PROVINCE", typeof(System.String), 979501086u);
		static public Garviria.Data.FieldId Field_PR_OTHER_ADDRESS_STREET = _RegisterField(DottedTypeMapi, "PR_OTHER_ADDRESS_STREET", typeof(System.String), 979566622u);
		static public Garviria.Data.FieldId Field_PR_OTHER_TELEPHONE_NUMBER = _RegisterField(DottedTypeMapi, "PR_OTHER_TELEPHONE_NUMBER", typeof(System.String), 975110174u);
		static public Garviria.Data.FieldId Field_PR_PAGER_TELEPHONE_NUMBER = _RegisterField(DottedTypeMapi, "PR_PAGER_TELEPHONE_NUMBER", typeof(System.String), 975241246u);
		static public Garviria.Data.FieldId Field_PR_PERSONAL_HOME_PAGE = _RegisterField(DottedTypeMapi, "PR_PERSONAL_HOME_PAGE", typeof(System.String), 978321438u);
		static public Garviria.Data.FieldId Field_PR_PRIMARY_FAX_NUMBER = _RegisterField(DottedTypeMapi, "PR_PRIMARY_FAX_NUMBER", typeof(System.String), 975372318u);
		static public Garviria.Data.FieldId Field_PR_PRIMARY_TELEPHONE_NUMBER = _RegisterField(DottedTypeMapi, "PR_PRIMARY_TELEPHONE_NUMBER", typeof(System.String), 974782494u);
		static public Garviria.Data.FieldId Field_PR_RADIO_TELEPHONE_NUMBER = _RegisterField(DottedTypeMapi, "PR_RADIO_TELEPHONE_NUMBER", typeof(System.String), 974979102u);
		static public Garviria.Data.FieldId Field_PR_SURNAME = _RegisterField(DottedTypeMapi, "PR_SURNAME", typeof(System.String), 974192670u);
		static public Garviria.Data.FieldId Field_PR_TELEX_NUMBER = _RegisterField(DottedTypeMapi, "PR_TELEX_NUMBER", typeof(System.String), 975962142u);
		static public Garviria.Data.FieldId Field_PR_TITLE = _RegisterField(DottedTypeMapi, "PR_TITLE", typeof(System.String), 974585886u);
		static public Garviria.Data.FieldId Field_PR_TTYTDD_PHONE_NUMBER = _RegisterField(DottedTypeMapi, "PR_TTYTDD_PHONE_NUMBER", typeof(System.String), 977993758u);
		static public Garviria.Data.FieldId Field_PR_DEFAULT_PROFILE = _RegisterField(DottedTypeMapi, "PR_DEFAULT_PROFILE", typeof(System.Boolean), 1023672331u);
		/// <summary>
		/// String descriptors take the form "id.&lt;GUID&gt;.&lt;hex id&gt;.&lt;type&gt;" or
		/// "string.&lt;GUID&gt;.&lt;name&gt;.&lt;type&gt;". They are parsed by the
		/// MapiNamedPropertyAttribute constructor and keyed by that attribute in
		/// fNamedPropertyToFieldId rather than by tag.
		/// </summary>
		static public Garviria.Data.FieldId Field_Appointment_IsRecurring = _RegisterField(DottedTypeMapi, "Appointment_IsRecurring", typeof(System.Boolean), "id.00062002-0000-0000-C000-000000000046.00008223.PT_BOOLEAN");
		static public Garviria.Data.FieldId Field_Appointment_AllDay = _RegisterField(DottedTypeMapi, "Appointment_AllDay", typeof(System.Boolean), "id.00062002-0000-0000-C000-000000000046.00008215.PT_BOOLEAN");
		static public Garviria.Data.FieldId Field_Appointment_Location = _RegisterField(DottedTypeMapi, "Appointment_Location", typeof(System.String), "id.00062002-0000-0000-C000-000000000046.00008208.PT_STRING");
		static public Garviria.Data.FieldId Field_Appointment_RecurData = _RegisterField(DottedTypeMapi, "Appointment_RecurData", typeof(System.Byte[]), "id.00062002-0000-0000-C000-000000000046.00008216.PT_BINARY");
		static public Garviria.Data.FieldId Field_Appointment_ReminderOffset = _RegisterField(DottedTypeMapi, "Appointment_ReminderOffset", typeof(System.Int32), "id.00062008-0000-0000-C000-000000000046.00008501.PT_LONG");
		static public Garviria.Data.FieldId Field_Appointment_ReminderOn = _RegisterField(DottedTypeMapi, "Appointment_ReminderOn", typeof(System.Boolean), "id.00062008-0000-0000-C000-000000000046.00008503.PT_BOOLEAN");
		static public Garviria.Data.FieldId Field_Appointment_ReminderNext = _RegisterField(DottedTypeMapi, "Appointment_ReminderNext", typeof(System.DateTime), "id.00062008-0000-0000-C000-000000000046.00008560.PT_SYSTIME");
		static public Garviria.Data.FieldId Field_Appointment_RecurDescription = _RegisterField(DottedTypeMapi, "Appointment_RecurDescription", typeof(System.String), "id.00062002-0000-0000-C000-000000000046.00008232.PT_STRING");
		static public Garviria.Data.FieldId Field_Appointment_IsApptNotMeeting = _RegisterField(DottedTypeMapi, "Appointment_IsApptNotMeeting", typeof(System.Int32), "id.00062002-0000-0000-C000-000000000046.00008217.PT_LONG");
		static public Garviria.Data.FieldId Field_Appointment_TimezoneData = _RegisterField(DottedTypeMapi, "Appointment_TimezoneData", typeof(System.Byte[]), "id.00062002-0000-0000-C000-000000000046.00008233.PT_BINARY");
		static public Garviria.Data.FieldId Field_Appointment_StartTime = _RegisterField(DottedTypeMapi, "Appointment_StartTime", typeof(System.DateTime), "id.00062002-0000-0000-C000-000000000046.0000820D.PT_SYSTIME");
		static public Garviria.Data.FieldId Field_Appointment_EndTime = _RegisterField(DottedTypeMapi, "Appointment_EndTime", typeof(System.DateTime), "id.00062002-0000-0000-C000-000000000046.0000820E.PT_SYSTIME");
		static public Garviria.Data.FieldId Field_Contact_BillingInfo = _RegisterField(DottedTypeMapi, "Contact_BillingInfo", typeof(System.String), "id.00062008-0000-0000-C000-000000000046.00008535.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_FileAs = _RegisterField(DottedTypeMapi, "Contact_FileAs", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.00008005.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_InstantMessenger = _RegisterField(DottedTypeMapi, "Contact_InstantMessenger", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.00008062.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_EMail1_Display = _RegisterField(DottedTypeMapi, "Contact_EMail1_Display", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.00008080.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_EMail1_Type = _RegisterField(DottedTypeMapi, "Contact_EMail1_Type", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.00008082.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_EMail1_Typed = _RegisterField(DottedTypeMapi, "Contact_EMail1_Typed", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.00008083.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_EMail1_Smtp = _RegisterField(DottedTypeMapi, "Contact_EMail1_Smtp", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.00008084.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_EMail1_Binary = _RegisterField(DottedTypeMapi, "Contact_EMail1_Binary", typeof(System.Byte[]), "id.00062004-0000-0000-C000-000000000046.00008085.PT_BINARY");
		static public Garviria.Data.FieldId Field_Contact_EMail2_Display = _RegisterField(DottedTypeMapi, "Contact_EMail2_Display", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.00008090.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_EMail2_Type = _RegisterField(DottedTypeMapi, "Contact_EMail2_Type", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.00008092.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_EMail2_Typed = _RegisterField(DottedTypeMapi, "Contact_EMail2_Typed", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.00008093.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_EMail2_Smtp = _RegisterField(DottedTypeMapi, "Contact_EMail2_Smtp", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.00008094.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_EMail2_Binary = _RegisterField(DottedTypeMapi, "Contact_EMail2_Binary", typeof(System.Byte[]), "id.00062004-0000-0000-C000-000000000046.00008095.PT_BINARY");
		static public Garviria.Data.FieldId Field_Contact_EMail3_Display = _RegisterField(DottedTypeMapi, "Contact_EMail3_Display", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.000080A0.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_EMail3_Type = _RegisterField(DottedTypeMapi, "Contact_EMail3_Type", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.000080A2.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_EMail3_Typed = _RegisterField(DottedTypeMapi, "Contact_EMail3_Typed", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.000080A3.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_EMail3_Smtp = _RegisterField(DottedTypeMapi, "Contact_EMail3_Smtp", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.000080A4.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_EMail3_Binary = _RegisterField(DottedTypeMapi, "Contact_EMail3_Binary", typeof(System.Byte[]), "id.00062004-0000-0000-C000-000000000046.000080A5.PT_BINARY");
		static public Garviria.Data.FieldId Field_Contact_Home_PostalAddress = _RegisterField(DottedTypeMapi, "Contact_Home_PostalAddress", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.0000801A.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_Work_PostalAddress = _RegisterField(DottedTypeMapi, "Contact_Work_PostalAddress", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.0000801B.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_Other_PostalAddress = _RegisterField(DottedTypeMapi, "Contact_Other_PostalAddress", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.0000801C.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_MailingAddressId = _RegisterField(DottedTypeMapi, "Contact_MailingAddressId", typeof(System.Int32), "id.00062004-0000-0000-C000-000000000046.00008022.PT_LONG");
		static public Garviria.Data.FieldId Field_Contact_Work_Street = _RegisterField(DottedTypeMapi, "Contact_Work_Street", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.00008045.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_Work_City = _RegisterField(DottedTypeMapi, "Contact_Work_City", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.00008046.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_Work_StateOrProvince = _RegisterField(DottedTypeMapi, "Contact_Work_StateOrProvince", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.00008047.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_Work_PostalCode = _RegisterField(DottedTypeMapi, "Contact_Work_PostalCode", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.00008048.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_Work_Country = _RegisterField(DottedTypeMapi, "Contact_Work_Country", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.00008049.PT_STRING");
		static public Garviria.Data.FieldId Field_Contact_Work_PostOfficeBox = _RegisterField(DottedTypeMapi, "Contact_Work_PostOfficeBox", typeof(System.String), "id.00062004-0000-0000-C000-000000000046.0000804A.PT_STRING");
		static public Garviria.Data.FieldId Field_Task_Completed = _RegisterField(DottedTypeMapi, "Task_Completed", typeof(System.Boolean), "id.00062003-0000-0000-C000-000000000046.0000811C.PT_BOOLEAN");
		static public Garviria.Data.FieldId Field_Task_DateTimeCompleted = _RegisterField(DottedTypeMapi, "Task_DateTimeCompleted", typeof(System.DateTime), "id.00062003-0000-0000-C000-000000000046.0000810F.PT_SYSTIME");
		static public Garviria.Data.FieldId Field_Task_DateDue = _RegisterField(DottedTypeMapi, "Task_DateDue", typeof(System.DateTime), "id.00062003-0000-0000-C000-000000000046.00008105.PT_SYSTIME");
		static public Garviria.Data.FieldId Field_Task_DateStart = _RegisterField(DottedTypeMapi, "Task_DateStart", typeof(System.DateTime), "id.00062003-0000-0000-C000-000000000046.00008104.PT_SYSTIME");
		static public Garviria.Data.FieldId Field_Task_FractionComplete = _RegisterField(DottedTypeMapi, "Task_FractionComplete", typeof(System.Double), "id.00062003-0000-0000-C000-000000000046.00008102.PT_DOUBLE");
		static public Garviria.Data.FieldId Field_Task_Status = _RegisterField(DottedTypeMapi, "Task_Status", typeof(System.Int32), "id.00062003-0000-0000-C000-000000000046.00008101.PT_LONG");
		static public Garviria.Data.FieldId Field_FranklinCovey_A1 = _RegisterField(DottedTypeMapi, "FranklinCovey_A1", typeof(System.String), "string.00020329-0000-0000-C000-000000000046.A1.PT_STRING");
		static public Garviria.Data.FieldId Field_OnePlanner_Task_Status = _RegisterField(DottedTypeMapi, "OnePlanner_Task_Status", typeof(System.Int32), "string.00020329-0000-0000-c000-000000000046.urn_3A_1planner_2D_com_3A_task_3A_status.PT_LONG");
		static public Garviria.Data.FieldId Field_OnePlanner_Task_Priority = _RegisterField(DottedTypeMapi, "OnePlanner_Task_Priority", typeof(System.Int32), "string.00020329-0000-0000-c000-000000000046.urn_3A_1planner_2D_com_3A_task_3A_priority.PT_LONG");
		static public Garviria.Data.FieldId Field_Attachment_ContentClass = _RegisterField(DottedTypeMapi, "Attachment_ContentClass", typeof(System.String), "string.00020386-0000-0000-C000-000000000046.content-class.PT_STRING");
		/// <summary>
		/// The String[] type pairs with a multi-valued string descriptor. PropTypeToDefaultValue
		/// does not match a type with the multi-valued bit set, so this field's default is null.
		/// </summary>
		static public Garviria.Data.FieldId Field_Categories = _RegisterField(DottedTypeMapi, "Categories", typeof(System.String[]), "string.00020329-0000-0000-c000-000000000046.Keywords.PT_MV_STRING");
		/// <summary>
		/// This field is registered by numeric tag with a Blob CLR type, as PR_ATTACH_DATA_BIN is
		/// above. Registration passes the type straight through and never calls TypeToPropType.
		/// </summary>
		static public Garviria.Data.FieldId FieldBody_Rtf = _RegisterField(DottedTypeMapi, "PR_BODY_RTF", typeof(Garviria.Data.Blob), 269025538u);

		// Handles 
		static private Hashtable fPropTagToFieldId;
		/// <summary>
		/// Neither table has an initializer. Static initializers run in textual order, so an
		/// initializer here would run after the Field_ registrations above and replace the filled
		/// table with an empty one. _RegisterField creates each table on first use instead.
		/// </summary>
		static private Hashtable fNamedPropertyToFieldId;

		#endregion

		#region Operations

		/// <summary>
		/// Returns the text form of the MAPI attribute attached to a field. The static-tag
		/// attribute is checked first and the named-property attribute second.
		/// </summary>
		public static String PropIdStringFromFieldId(FieldId fieldId)
		{
			// FieldMap.FindAttribute returns the attribute that _RegisterField attached at
			// registration. The `as` cast yields null when it is missing or of another kind.
			MapiPropertyAttribute staticProperty =
				FieldMap.FindAttribute(fieldId, typeof(MapiPropertyAttribute)) as MapiPropertyAttribute;

			if (staticProperty != null)
			{
				return staticProperty.ToString();
			}

			MapiNamedPropertyAttribute namedProperty =
				FieldMap.FindAttribute(fieldId, typeof(MapiNamedPropertyAttribute)) as MapiNamedPropertyAttribute;

			if (namedProperty != null)
			{
				return namedProperty.ToString();
			}

			// A field that carries neither attribute gets null, not an exception.
			return null;
		}

		/// <summary>
		/// Turns a property-ID string into a FieldId and registers a new field if the property is
		/// unknown. Strings starting with "proptag:" go the numeric route; all others are parsed as
		/// named-property descriptors. A null argument fails at StartsWith.
		/// </summary>
		public static FieldId FieldIdFromPropIdString(String propIdString)
		{
			if (propIdString.StartsWith("proptag:"))
			{
				// Skips the 8-character "proptag:" prefix and parses the rest as bare hex.
				// "proptag:0037001E" gives 0x0037001E, which resolves to the PR_SUBJECT field
				// through key 0x37. A "0x" prefix or non-hex text throws FormatException, and more
				// than eight significant hex digits throw OverflowException.
				return FieldIdFromStaticPropTag(UInt32.Parse(propIdString.Substring(8), 
						NumberStyles.AllowHexSpecifier));
			}
			
			// A fresh attribute is built for the lookup, so finding an existing entry depends on
			// how MapiNamedPropertyAttribute compares as a hashtable key.
			MapiNamedPropertyAttribute namedProp = 
					new MapiNamedPropertyAttribute(propIdString);
			return FieldIdFromNamedProperty(namedProp);
		}

		/// <summary>
		/// Reports whether the type part of a tag is one this code handles. A multi-valued type is
		/// judged by its base type, except that multi-valued binary is rejected.
		/// </summary>
		internal static bool PropTypeIsSupported(UInt32 propTag)
		{
			// Only the low word holds the type. The ID bits are dropped so the same check works on
			// a full tag or a bare type.
			propTag &= 0xFFFF;

			// PT_MV_BINARY is not supported
			if ((propTag & MapiConst.MV_FLAG) != 0)
			{
				// Clearing the multi-valued bit lets a multi-valued type such as multi-valued
				// PT_LONG fall through to the switch and pass on its base type.
				propTag &= ~(uint)MapiConst.MV_FLAG;

				// This return must come before the switch, because after the flag is cleared
				// PT_BINARY would otherwise be accepted there.
				if (propTag == MapiConst.PT_BINARY)
				{
					return false;
				}
			}

			// Types not listed here return false, for example PT_ERROR, PT_OBJECT and PT_APPTIME.
			// PropTypeToDefaultValue still gives defaults for those three.
			switch (propTag)
			{
				case MapiConst.PT_I2: 
				case MapiConst.PT_LONG: 
				case MapiConst.PT_R4:
				case MapiConst.PT_R8:
				case MapiConst.PT_CURRENCY: 
				case MapiConst.PT_BOOLEAN:
				case MapiConst.PT_I8:
				case MapiConst.PT_STRING8:
				case MapiConst.PT_UNICODE:
				case MapiConst.PT_SYSTIME:
				case MapiConst.PT_CLSID:
				case MapiConst.PT_BINARY:
					return true;
			}

			return false;
		}

		/// <summary>
		/// Chooses the MAPI property type for a CLR type, and arrays become multi-valued types. A
		/// type it cannot map throws ArgumentException, and a null type fails at IsArray.
		/// </summary>
		internal static ushort TypeToPropType(Type type)
		{
			if (type.IsArray)
			{
				// byte[] is the single-valued binary type and is not treated as an array of bytes.
				// A lone byte has no mapping, so the recursive branch below would reject it.
				if (type.GetElementType() == typeof(byte))
				{
					return MapiConst.PT_BINARY;
				}

				try
				{
					// The element type is mapped recursively and the multi-valued bit is ORed in.
					// string[] gives PT_UNICODE | MV_FLAG. byte[][] gives multi-valued PT_BINARY,
					// which PropTypeIsSupported rejects.
					return (ushort)(TypeToPropType(type.GetElementType()) | MapiConst.MV_FLAG);
				}
				catch (ArgumentException)
				{
					// The exception is thrown again so its message names the array type, such as
					// System.Char[], instead of the element type that failed.
					throw new ArgumentException(String.Format(
						"Object type '{0}' cannot be converted to MAPI type.",
						type.FullName));
				}
			}
			else
			{
				// Type.GetTypeCode reports an enum's underlying type, so an Int32-backed enum maps
				// to PT_LONG. Byte, Char, the unsigned integers and other object types fall
				// through.
				switch (Type.GetTypeCode(type))
				{
					case TypeCode.Boolean: 
						return MapiConst.PT_BOOLEAN;

					case TypeCode.DateTime: 
						return MapiConst.PT_SYSTIME;

					case TypeCode.Double: 
						return MapiConst.PT_R8;

					case TypeCode.Int16:
						return MapiConst.PT_I2;

					case TypeCode.Int32:
						return MapiConst.PT_LONG;

					case TypeCode.Int64:
						return MapiConst.PT_I8;

					case TypeCode.Single:
						return MapiConst.PT_R4;

					case TypeCode.String:
						return MapiConst.PT_UNICODE;
				}

				// Decimal is tested by type equality after the switch. It has its own TypeCode,
				// but the switch has no case for it.
				if (type == typeof(Decimal))
				{
					return MapiConst.PT_CURRENCY;
				}

				// Guid reports TypeCode.Object, so it can only be matched by type equality.
				if (type == typeof(Guid))
				{
					return MapiConst.PT_CLSID;
				}
			}

			// This is reached by every non-array type that matched nothing above.
			throw new ArgumentException(String.Format(
				"Object type '{0}' cannot be converted to MAPI type.",
				type.FullName));
		}



		/// <summary>
		/// Returns the default value stored with a field when it is registered. The box's runtime
		/// type is chosen per MAPI type, for example short for PT_I2 and uint for PT_ERROR, so it
		/// matches the field's CLR type.
		/// </summary>
		internal static object PropTypeToDefaultValue(UInt32 propType)
		{
			// Masking the low word lets callers pass either a full tag or a bare type. A
			// multi-valued type keeps its flag bit here, so it matches no case and falls to null.
			switch (propType & 0xFFFF)
			{
				case MapiConst.PT_I8:
					return (long)0;

				case MapiConst.PT_CURRENCY:
					return (decimal) 0;

				case MapiConst.PT_APPTIME:
					return DateTime.MinValue;

				// The cast keeps the boxed value an Int16; a plain 0 would box as Int32.
				case MapiConst.PT_I2:
					return ((short) 0);

				case MapiConst.PT_LONG:
					return 0;

				case MapiConst.PT_R4:
					return (float) 0.0;

				case MapiConst.PT_R8:
					return 0.0;

				case MapiConst.PT_SYSTIME:
					return DateTime.MinValue;

				case MapiConst.PT_ERROR:
					return (uint) 0;

				case MapiConst.PT_BOOLEAN:
					return false;

				case MapiConst.PT_OBJECT:
					// PT_OBJECT gets the same boxed Int32 zero as PT_LONG.
					return 0;

				case MapiConst.PT_CLSID:
					return Guid.Empty;
			}
			
			// Strings, binaries and unknown types
			return null;
		}

		#endregion

		#region Utilities

		/// <summary>
		/// Finds the field for a numeric tag by its ID half alone. An unknown ID is registered on
		/// the spot under the name "proptag_" plus the tag as eight uppercase hex digits. If the ID
		/// is already known under another type, the existing field is returned unchanged.
		/// </summary>
		internal static FieldId FieldIdFromStaticPropTag(uint propTag)
		{
			// This lookup assumes fPropTagToFieldId already exists, which the static registrations
			// above guarantee once the type has initialized.
			FieldId fieldId = 
					(FieldId) fPropTagToFieldId[propTag >> 16];
			
			if (fieldId == null)
			{
				// Despite its name, this variable holds the type half of the tag, and
				// PropTypeToType derives the CLR type of the new field from it.
				UInt32 propId = propTag & 0xFFFF;
				
				// A PT_ERROR tag with an unknown ID registers nothing, and the method returns
				// null.
				if (propId != MapiConst.PT_ERROR)
				{
					// Tag 0x12340003 with an unknown ID 0x1234 becomes a field named
					// "proptag_12340003". RegisterField also stores it under key 0x1234.
					fieldId = RegisterField(
							String.Format("proptag_{0:X8}", propTag), 
							PropTypeToType(propId), 
							propTag);
					fPropTagToFieldId[propTag >> 16] = fieldId;
				}
			}

			return fieldId;
		}

		/// <summary>
		/// This is the named-property counterpart of FieldIdFromStaticPropTag. It returns the
		/// registered field or registers one named after the descriptor's text form.
		/// </summary>
		internal static FieldId FieldIdFromNamedProperty(
				MapiNamedPropertyAttribute namedProperty)
		{
			FieldId fieldId = 
					(FieldId) fNamedPropertyToFieldId[namedProperty];

			// A descriptor whose type is PT_ERROR is never registered. It yields null unless it is
			// already in the table.
			if ((fieldId == null) && (namedProperty.PropType != MapiConst.PT_ERROR))
			{
				fieldId = RegisterField(
						namedProperty.ToString(), 
						PropTypeToType(namedProperty.PropType), 
						namedProperty);
			}

			return fieldId;
		}

		
		/// <summary>
		/// These two wrappers are the internal entry points for runtime registration, and both
		/// always use DottedTypeMapi.
		/// </summary>
		internal static FieldId RegisterField(
				String name, Type type, MapiNamedPropertyAttribute namedProperty)
		{
			return _RegisterField(DottedTypeMapi, name, type, namedProperty);
		}

		internal static FieldId RegisterField(
				String name, Type type, uint propTag)
		{
			return _RegisterField(DottedTypeMapi, name, type, propTag);
		}

		/// <summary>
		/// Parses the descriptor string into an attribute and goes on to the attribute overload.
		/// The static fields with string descriptors use this path.
		/// </summary>
		private static FieldId _RegisterField(
				DottedType dottedType, String name, Type type, String mapiPropIdString)
		{
			return _RegisterField(dottedType, name, type, 
					new MapiNamedPropertyAttribute(mapiPropIdString));
		}
		
		/// <summary>
		/// Registers a named-property field once per descriptor. A later call with an equal
		/// descriptor returns the first FieldId, whatever name or type it passes.
		/// </summary>
		private static FieldId _RegisterField(
				DottedType dottedType, String name, Type type, 
				MapiNamedPropertyAttribute namedProperty)
		{
			// Is hashtable initialised?
			if (fNamedPropertyToFieldId == null)
			{
				// The table is created here because this method first runs during static field
				// initialization, before any initializer for the table could run.
				fNamedPropertyToFieldId = new Hashtable();
			}

			// Checking before Add matters, because Hashtable.Add throws on a key that already
			// exists.
			FieldId fieldId = 
					(FieldId) fNamedPropertyToFieldId[namedProperty];

			if (fieldId != null)
			{
				return fieldId;
			}

			// The descriptor's own type chooses the default value, and the descriptor is attached
			// so PropIdStringFromFieldId can find it later.
			fieldId = Internal.RegisterField(dottedType, name, type, 
					PropTypeToDefaultValue(namedProperty.PropType), 
					new Attribute[] { namedProperty } );

			// Registration and table entry happen together, so every FieldId made here can be
			// found again by its descriptor.
			fNamedPropertyToFieldId.Add(namedProperty, fieldId);
			return fieldId;
		}

		/// <summary>
		/// Registers a numeric-tag field once per property ID. The type bits do not take part in
		/// the key, so a later tag with the same upper 16 bits and a different type gets the first
		/// field back.
		/// </summary>
		private static FieldId _RegisterField(
				DottedType dottedType, String name, Type type, uint propTag)
		{
			// Is hashtable initialised?
			if (fPropTagToFieldId == null)
			{
				// The same lazy creation as the named table, for the same reason of initializer
				// order.
				fPropTagToFieldId = new Hashtable();
			}

			// Key example: PR_BODY's 268435486 is 0x1000001E, which gives key 0x1000 (4096). The
			// key is a boxed uint, so lookups must also use a uint for the same boxed key to
			// match.
			FieldId fieldId = 
					(FieldId) fPropTagToFieldId[propTag >> 16];

			if (fieldId != null)
			{
				return fieldId;
			}

			// The full tag is passed to PropTypeToDefaultValue, which masks it, and it is kept
			// whole in the attached MapiPropertyAttribute.
			fieldId = FieldId.Register(dottedType, name, type, 
					PropTypeToDefaultValue(propTag), 
					new Attribute[] { new MapiPropertyAttribute(propTag) } );

			// The entry is added only after registration succeeds, so if FieldId.Register throws
			// the table stays unchanged.
			fPropTagToFieldId.Add(propTag >> 16, fieldId);
			return fieldId;
		}

		#endregion
	}
}
