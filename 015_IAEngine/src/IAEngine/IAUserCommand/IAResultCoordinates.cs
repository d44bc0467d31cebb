/*
 * Holds the result coordinates of a user command, read back by position, name or member set.
 * Coordinates arrive one at a time through __delegate_fetch_Coordinates, which adds each to the
 * base list. Find scans in list order and returns the first coordinate whose member set matches.
 * GetMemberCache keeps one IAMember per key string. LimitToPageInterval trims the list to a page
 * size.
 */
using System.Runtime.InteropServices;
using System.Collections;
using IAEngine.IAMetadata;
using IAEngine.IAUserSession;
using IAServiceCore;

/*
 * Summary:
 * 
 * IAEngine.IAUserCommand.IAResultCoordinates
 * 
-------
*/

namespace IAEngine.IAUserCommand
{
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]

	public class IAResultCoordinates : IARootCollection, IIAResultCoordinates, IIARootCollection
	{

		#region VARIABLES

		Hashtable        _member_cache;


		#endregion

		#region (Constructors)

		public IAResultCoordinates() : base()
		{
		}


		public IAResultCoordinates(IARoot sender) : base(sender)
		{
			_member_cache              = new Hashtable();
		}
		#endregion


		#region API for Getting specific results

	
		public IAResultCoordinate Find(IAMemberSet aMemberSet)
		{
			int atIndex = 0;
			return this.Find(aMemberSet, out atIndex);
		}


		public IAResultCoordinate Find(IAMemberSet aMemberSet, out int atIndex)
		{
			for (int i = 0; i < Count; i++)
			{
				if  (this[i].IsMemberSet(aMemberSet))
				{
					atIndex = i;
					return this[i];
				}
			}
			atIndex = -1;
			return null;
		}


		internal IAMember GetMemberCache(object[] a)
		{
			// The key is a[2]. The first call with a key builds the IAMember from the whole array.
			// Later calls with that key return the same instance, even if the rest of the array
			// differs.
			IAMember theMember       = (IAMember)_member_cache[(string)a[2]];
			if (theMember == null)
			{
				theMember            = new IAMember(this, a);
				_member_cache[(string)a[2]] = theMember;
			}
			return theMember;
		}

	
		internal void LimitToPageInterval(int anInterval)
		{
			// Zero means no limit. For example, with 25 items and an interval of 10,
			// RemoveRange(10, 15) drops items 10 to 24, leaving 10 items.
			if   (anInterval != 0 && Count > anInterval)
			{
				this.List.RemoveRange(anInterval, Count - anInterval);
			}
		}

		#endregion //API for Getting specific results

		#region Creating Results Coordinates

		// Creates a result coordinate and adds it to the collection
		internal void __delegate_fetch_Coordinates(object a, object[] b)
		{
			AddItem                     = new IAResultCoordinate(this, (int)a, b);
		}


		#endregion //Creating Results Coordinates

		#region Indexed Access 


		public IAResultCoordinate this[object index]     // items need to be read back from their internal position
		{ 
			get 
			{
			  return (IAResultCoordinate)_get_this(index); 
			} 
		}
	
		#endregion //Indexed Access
	}
}
