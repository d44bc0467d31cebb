/*
 * Declares the COM dual contract for a calculated member. Its expression, formatting, solve order,
 * scope, visibility and placement are read-write, while its DDL object type is read-only.
 */
using System.Runtime.InteropServices;
using IAEngine.IAEngineEnum;
namespace IAEngine.IAUserSession
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIACalcMember : IIARoot
	{
		IADimension Dimension { get; set; }
		
		IAMember Member { get; set; }
		
		string ExpressionString { get; set; }
		
		string FormatString { get; set; }
		
		int SolveOrder { get; set; }
		
		IA_DDLScopeConstants Scope { get; set; }
		
		bool Visible { get; set;}
		
		string PersistenceID { get; set;}
		
		IA_DDLObjectTypeConstants DDLObjectType{ get;}
		
	}
}
