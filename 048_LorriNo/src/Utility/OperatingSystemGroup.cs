/*
 * Defines three groups for sorting operating systems.
 */
namespace LorriNo.Utility
{
	public enum OperatingSystemGroup
	{
		/// <summary>
		/// Other is zero, so default(OperatingSystemGroup) yields it.
		/// </summary>
		Other
		, Vista_Server2008
		, XP_Server2003
	}
}
