/*
 * Declares a COM-visible dual interface that exposes a result axis's coordinates and dimensions as
 * read-only properties.
 */
using System.Runtime.InteropServices;
namespace IAEngine.IAUserCommand
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAResultAxis : IIARoot
	{
		IAResultCoordinates ResultCoordinates { get; }
		
		IAResultDimensions ResultDimensions { get; }
		
	}
}
