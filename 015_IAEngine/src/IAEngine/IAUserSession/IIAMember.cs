/*
 * Declares the COM dual contract for a member: where it sits in its dimension, hierarchy and
 * level, its type, user properties, parent and path. Children can be reached by count, as a set or
 * by index.
 */
using System.Runtime.InteropServices;
using IAEngine.IAEngineEnum;
namespace IAEngine.IAUserSession
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIAMember : IIARoot
	{
		IADimension Dimension { get; }
		
		IAHierarchy Hierarchy { get; }
		
		IALevel Level { get; }
		
		int LevelNumber { get; }
		
		 IAMemberTypes  MemberType { get; }
		
		int ParentCount { get; }
		
		IAUserProperties UserProperties { get; }
		
		int GetChildrenCount();
		
		IAMemberSet GetChildren();
		
		IAMember Child(int index);
		
		IAMember ParentMember {get;}
		
		string Path {get;}
	}
}
