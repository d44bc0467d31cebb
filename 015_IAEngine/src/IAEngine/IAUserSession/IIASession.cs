/*
 * Declares the COM dual contract for a user session. It is the entry point to the cube,
 * dimensions, measures, calculated members and named sets, and it also covers member lookup,
 * member-set creation and adding a calculated measure.
 */
using System.ComponentModel;
using System.Runtime.InteropServices;
using IAEngine.IAMetadata;
namespace IAEngine.IAUserSession
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIASession : IIARoot
	{
		IAMember AddCalcMeasure ( string Caption, string Description, string Equation, string Format );
		
		IAMemberSet CreateMemberSet();
		
		IAMember FindMemberByName( string aName );
		
		IACalcMembers CalcMembers { get ; }
		
		IACube Cube { get; }
		
		IADimensions Dimensions { get; }
		
		IAMeasures Measures { get; }
		
		IANamedSets NamedSets { get; }
		
		/// <summary>
		/// WriteAllowed can only be read, while WriteEnabled can also be set.
		/// </summary>
		bool WriteAllowed{ get; }
		
		bool WriteEnabled{ get; set; }
		
	}
}
