/*
 * Declares the COM dual contract for a dimension: its hierarchies, member lookup by name, current
 * hierarchy, type and visibility. Several of these are exposed both as a property and as a method.
 */
using System.Runtime.InteropServices;
using IAEngine.IAEngineEnum;
namespace IAEngine.IAUserSession
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIADimension : IIARoot
	{
		bool MeasureType { get; }
		
		IAHierarchies Hierarchies { get; }
		
		IAMember FindMemberByName( string aName );
		
		IAHierarchy CurrentHierarchy { get; set; }
		
		IAHierarchy GetCurrentHierarchy();
		
		void SetCurrentHierarchy (IAHierarchy newHierarchy, object hint);
		
		IADimTypes DimensionType { get; }
		
		/// <summary>
		/// Returns the type as an int, while the DimensionType property returns it as IADimTypes.
		/// </summary>
		int GetDimensionType();
		
		bool Visible{ get; }
		
		bool IsVisible();
	}
}
