/*
 * Declares a COM dual interface that, unlike its neighbours, does not derive from IIARoot; it adds
 * a member or that member's children.
 */
using System.Runtime.InteropServices;
namespace IAEngine.IAUserSession
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAOperations
	{
		void AddChildren( IAMember ofMember );
		void AddMember ( IAMember ofMember );
	}
}
