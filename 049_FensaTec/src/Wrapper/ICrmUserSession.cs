/*
 * Declares a user session for COM clients. It has read-only identity, channel and territory
 * details, rights and range checks, team access by count and index, and two keyed stores: string
 * preferences and object state.
 */
namespace FensaTec.Wrapper
{
	using System;
	using System.Runtime.InteropServices;
	using FensaTec.Wrapper;

	[System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
	[System.Runtime.InteropServices.ComVisibleAttribute(true)]
	public interface ICrmUserSession
	{
		int ChannelId {get;}

		string ChannelName {get;}

		string EmailAddress {get;}

		string Language {get;}

		string Logon {get;}

		string PhoneNumber {get;}

		int Territory {get;}

		int UserId {get;}

		string UserName {get;}

		string VirtualImgPath {get;}

		/// <summary>
		/// Preference and StateObject are exposed as get_ and set_ method pairs taking a key, not
		/// as properties.
		/// </summary>
		string get_Preference(String Name);
		void set_Preference(String Name, String Value);

		bool HasInfoAdminRight(string AdminRight);

		bool HasRights(int PermissionType, string TableName);

		bool IsAdmin();

		bool IsInfoAdmin();

		/// <summary>
		/// IsInRange takes the permission type and table name, then a territory, two user ids and a
		/// team id, all as ints.
		/// </summary>
		bool IsInRange(int PermissionType, string TableName, int TerritoryId, int AssignedToUser, int TeamId, int CreatedByUser);

		object get_StateObject(string key);
		void set_StateObject(string key, object value);

		int GetTeamCount();

		string GetTeam( int index );
	}
}
