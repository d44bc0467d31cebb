/*
 * Declares the COM dual collection of calculated members. It offers an object-keyed indexer,
 * creation from an expression string and dropping by member. Each drop and create call also takes
 * an untyped hint.
 */
using System.Runtime.InteropServices;
using IAEngine.IAEngineEnum;
namespace IAEngine.IAUserSession
{
	[ InterfaceType ( ComInterfaceType.InterfaceIsDual ) ]
	[ ComVisible ( true ) ]
	public interface IIACalcMembers : IIARootCollection
	{
		IACalcMember this [object index]{ get; }
		
		IACalcMember CreateCalcMemberFromString( 
			IADimension aDimension, 
			IAMember aParentMember, 
			string aCaption, 
			string anExpression, 
			string aFormatString, 
			int aSolveOrder, 
			IA_DDLScopeConstants aScope, 
			bool isVisible, 
			string aReservedID, 
			object aHint );
			
		/// <summary>
		/// This overload takes a hierarchy instead of a dimension and otherwise matches the one
		/// above. Type libraries cannot hold overloads, so COM clients see it under a decorated
		/// name.
		/// </summary>
		IACalcMember CreateCalcMemberFromString( 
			IAHierarchy aHierarchy, 
			IAMember aParentMember, 
			string aCaption, 
			string anExpression, 
			string aFormatString, 
			int aSolveOrder, 
			IA_DDLScopeConstants aScope, 
			bool isVisible, 
			string aReservedID, 
			object aHint );
			
		void DropCalcMember ( IACalcMember aCalcMember, object aHint );
	}
}
