/*
 * Declares a COM dual interface that exposes a single read-write string value.
 */
using System.Runtime.InteropServices;
namespace IAEngine.IAUserSession
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAUserProperty : IIARoot
	{
		string Value { get; set; }
	}
}
