namespace Sage.Utilities
	{
	public class SageOtlConstants
		{
		/// <summary>
		/// MAPI property tags: the upper 16 bits are the property id and the lower 16 bits the type
		/// (001E string, 0003 integer). unchecked is needed because values at or above 0x80000000
		/// do not fit in int.
		/// </summary>
		public static int PR_ADDRTYPE = unchecked((int)0x3002001E);
		public static int PR_EMAIL = unchecked((int)0x39FE001E);
		public static int PR_RECIPIENT_TRACKSTATUS = unchecked((int)0x5FFF0003);
		public static int PR_CONTACT_EMAIL = unchecked((int)0x8043001E);
		//SDK names it PR_CONTACT_EMAIl_ADDRESS
		public static int PR_RECURRENCETYPE = unchecked((int)0x00008231);
		public static string PR_RECURRENCETYPE_GUID = "{00062002-0000-0000-C000-000000000046}";
		public static string UP_MEETING = "SOSFMEETINGID"; //constant identifier for a specific user property for meeting)
		public static string UP_ITEMID = "SOSFITEMID"; //constant identifier for a specific user property for synchronized items
		public static string PSETID_Meeting = "{6ED8DA90-450B-101B-98DA-00AA003F1305}"; // property set of the meeting's global object id
		public static int PidLidGlobalObjectId = 35;
		}
	}
