/*
 * Declares the COM dual collection of named sets, indexed by object, which can create a set from a
 * caption, expression, scope and ID.
 */
using System.Runtime.InteropServices;
using IAEngine.IAEngineEnum;
namespace IAEngine.IAUserSession
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIANamedSets : IIARootCollection
	{
		IANamedSet this [ object index ]{ get; }
		IANamedSet CreateNamedSetFromString( string aCaption, string anExpression, IA_DDLScopeConstants aScope, string anId, object aHint );
		}
	}
