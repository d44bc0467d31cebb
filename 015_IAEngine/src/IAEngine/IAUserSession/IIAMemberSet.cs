/*
 * Declares a COM dual member collection with an object-keyed indexer, a read-write Tuple flag and
 * an operations view.
 */
using System;
using System.Runtime.InteropServices;
namespace IAEngine.IAUserSession
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAMemberSet : IIARootCollection
	{
		bool Tuple { get; set; }
		
		IAOperations AsOperations { get; }
		
		IAMember this [ object index ]{ get; }
	}
}
