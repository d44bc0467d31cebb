/*
 * Declares a COM-visible dual interface that pairs a result dimension with its member set, both
 * read-only.
 */
using System.Runtime.InteropServices;
using IAEngine.IAUserSession;
namespace IAEngine.IAUserCommand
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAResultDimension : IIARoot
	{
		IAMemberSet MemberSet { get; }
		
		IADimension Dimension { get; }
		
	}
}
