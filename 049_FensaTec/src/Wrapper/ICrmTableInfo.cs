namespace FensaTec.Wrapper
{
	using System.Runtime.InteropServices;
	using FensaTec.Wrapper;

	[System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
	[System.Runtime.InteropServices.ComVisibleAttribute(true)]
	public interface ICrmTableInfo
	{
        /// <summary>
        /// Represent the localized table label.
        /// </summary>
		string Caption {get;}

		string ChannelField {get;}

		string CompanyField {get;}

		/// <summary>
		/// Id and key are separate members; do not treat one as the other.
		/// </summary>
		int Id {get;}

        /// <summary>
        /// Represent primary Key of the table.
        /// </summary>
		string IdField {get;}

        /// <summary>
        /// Represent EntityName of the table handled.
        /// </summary>
		string Name {get;}

		string PersonField {get;}

        /// <summary>
        /// Represent Table Prefix in headOffice's dictionary. 
        /// </summary>
		string Prefix {get;}

		bool PrimaryTable {get;}

		string UserField {get;}

		int ViewAction {get;}

		string DescriptionField {get;}

		/// <summary>
		/// The lowercase name is kept as declared, because COM callers bind to it.
		/// </summary>
		int key {get;}

		string EntityKind {get;}

		string ViewFileName {get;}

		string ViewMethod {get;}
	}
}
