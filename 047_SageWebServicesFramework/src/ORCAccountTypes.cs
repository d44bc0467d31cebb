using System.Xml.Serialization;

namespace Sage.Web.Services.Framework
{
	// The two types ORCAccount names for its custom fields and its activity (ORCAccount.cs:224-225);
	// nothing reads a member of them.

	/// <summary>
	/// Custom field
	/// </summary>
	[XmlType(AnonymousType=true)] 
	public class CustomField
	{
	}

	/// <summary>
	/// Activity
	/// </summary>
	[XmlType(AnonymousType=true)] 
	public class ActivityDetail
	{
	}
}
