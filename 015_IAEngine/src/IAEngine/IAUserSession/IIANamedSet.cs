/*
 * Declares the COM dual contract for a named set, with a read-write expression, scope and
 * persistence ID and a read-only DDL type.
 */
using System.Runtime.InteropServices;
using IAEngine.IAEngineEnum;
namespace IAEngine.IAUserSession
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIANamedSet : IIARoot
	{
		string ExpressionString { get; set; }
		
		IA_DDLScopeConstants Scope { get; set; }
		
		string PersistenceID { get; set;}
		
		IA_DDLObjectTypeConstants DDLObjectType{ get;}
	}
}
