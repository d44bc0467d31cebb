/*
 * Declares a COM dual collection of levels, indexed by an object-typed key.
 */
using System.Runtime.InteropServices;
namespace IAEngine.IAUserSession
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIALevels : IIARootCollection
	{
		IALevel this [ object index ] { get; } 
	}
}
