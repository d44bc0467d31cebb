using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.Runtime.Remoting;



/*
 * Summary:
 * 
 * IAEngine.dll.IARootCollection
 * 

 * Description:
 * 
 * 	Works for all CollectionRoot type objects.
 * 	It is COM compatible since it uses IIARoot as its base.
-------
*/
namespace IAEngine
{
	/// <summary>
	/// Abstract COM-visible base for name- or position-addressed collections. Items sit in one
	/// ArrayList, and subclasses can fill it lazily by overriding _resolve_.
	/// </summary>
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]

	public abstract class IARootCollection : IARoot, IIARoot, IIARootCollection
	{

		#region VARIABLES

		/// <summary>
		/// Lookups cast every entry to IARoot, so only IARoot-derived objects should be added.
		/// </summary>
		private System.Collections.ArrayList _theList;

		#endregion

		#region (Constructors)
		public IARootCollection() : this(null)
		{	
		}


		public IARootCollection(IARoot sender) : base(sender)
		{
			_theList                    = new System.Collections.ArrayList();
		}
		#endregion
	
		#region Properties (Counting, Reset etc.)


		/// <summary>
		/// Calls _resolve_ first so a lazily loaded collection fills before it is counted.
		/// </summary>
		public virtual int Count
		{
			get
			{
				this._resolve_();
				return _theList.Count;
			}
		}


		/// <summary>
		/// Reads the list as it stands without resolving, so it is usable while a collection is
		/// still loading.
		/// </summary>
		public virtual int BaseCount
		{
			get
			{
				return _theList.Count;
			}
		}

		/// <summary>
		/// Set the Count to 0 by removing all items from the list.
		/// </summary>
		public virtual void Clear()
		{
			this._theList.Clear();
		}


		#region Accessing items in the list
		internal object Get_this(int index)			// event gateway to *_this()
		{
			_resolve_();
			// An index at or past Count returns null instead of throwing.
			return (index < Count) ? ((IARoot)this._theList[index]) : null;
		}
		
		/// <summary>
		/// Get Item that has the given Name. 
		/// </summary>
		/// <param name="aName">'exact' Name of the item.</param>
		/// <returns>the item, that has the given Name, that is pointed to.</returns>
		/// <example>return ((IAViewTitle)this[XDim].Title[aName]);</example>
		
		internal object Get_this(string aName)
		{
			this._resolve_();
			// Returns the first item that IsNamed accepts, so later items with a duplicate name
			// are never reached. An empty list returns null.
			foreach (IARoot member in this._theList)
			{
				if (member.IsNamed(aName))
				{
					return member;
				}
			}
			return null;
		}


		/// <summary>
		/// Get Item that has the given Name. 
		/// </summary>
		/// <param name="aName">'exact' Name of the item.</param>
		/// <returns>the item, that has the given Name, that is pointed to.</returns>
		/// <example>return ((IAViewTitle)this[XDim].Title[aName]);</example>
		
		internal object Get_this_Dimension(string aName)
		{
			this._resolve_();
			foreach (IARoot member in this._theList)
			{
				if (member.IsNamed(aName))
				{
					return member;
				}
			}
			return null;
		}


		/// <summary>
		/// find the index, of the required named entity.
		/// </summary>
		/// <param name="aName"></param>
		/// <returns>-1, if not found.</returns>
		internal int IndexOfNamed_this(string aName, int fromPos)			// Get index of Named object.
		{
			this._resolve_();
			// A start position lets callers step through repeated names by passing the last hit
			// plus one.
			for (int i = fromPos; i < _theList.Count; i++)
			{
				if  (((IARoot)_theList[i]).IsNamed(aName))
				{
					return i;
				}
			}
			return -1;
		}

		internal int IndexOfNamed_this(string aName)
		{
			return IndexOfNamed_this(aName, 0);
		}


		/// <summary>
		/// Accessor method for items in the List.
		/// translator to *_this().
		/// </summary>
		/// <param name="index">name or position of item in list.</param>
		/// <returns>(IARoot	)_theList[index].</returns>

		internal IARoot _get_this(object index)			// Typecast
		{
			// COM callers may pass a name or integers of several widths. Int16 and Int64 are
			// narrowed to int, and Convert.ToInt32 throws OverflowException for an Int64 outside
			// the int range. Any other type reaches the final unboxing cast, which throws
			// InvalidCastException unless it is a boxed int. A null index throws on GetType.
			System.Type val = index.GetType();
			if         (val == System.Type.GetType("System.String"))
			{
				return    (IARoot)Get_this((string)index);
			}
			else if    (val == System.Type.GetType("System.Int16"))
			{
				Int16 x = (Int16)index;
				return    (IARoot)Get_this((int)x);
			}
			else if    (val == System.Type.GetType("System.Int64"))
			{
				int x = System.Convert.ToInt32((Int64)index);
				return    (IARoot)Get_this(x);
			}
			return       (IARoot)Get_this((int)index);
		}
		#endregion Accessing items in the list

		#endregion

	
		#region Methods for Manipulating List items


		public override int IndexOf(object anObject)
		{
			return this._theList.IndexOf(anObject);
		}


		public virtual void Add(object aValue)
		{
			this._theList.Add(aValue);
		}


		public virtual object AddItem
		{
			set
			{
				this._theList.Add(value);
			}
		}


		/// <summary>
		/// Protected access to the VARIABLE that represents the List (to prevent non-kosher abuse).
		/// </summary>
		internal System.Collections.ArrayList List
		{
			get
			{
				return _theList;
			}
		}


		public virtual void RemoveAt(int aPos)
		{
			// Removes the first item equal to the one found at aPos, not necessarily the item at
			// that slot.
			this._theList.Remove(this.Get_this(aPos));
		}

	

		public virtual void RemoveThis(object anObj)

		{
			this._theList.Remove(anObj);
		}


		public virtual void InsertRange(int anIndex, System.Collections.ArrayList aList)

		{
			this._theList.InsertRange(anIndex, aList);
		}
		#endregion
	
		#region Enumerator & AlphaSort Functions
		/// <summary>
		/// Get an Enumerator for this rootcollection object
		/// </summary>
		/// <returns> an iaRootenumerator</returns>

		public IARootEnumerator GetEnumerator()
		{
			// The enumerator wraps the live list after it is resolved.
			_resolve_();
			return new IARootEnumerator(_theList);
		}


		public void AlphaSort()
		{
			// Sorts in place, so any positions obtained before sorting no longer match.
			this._theList.Sort(new IARootCompare());
		}
		#endregion
		
		#region Object Attribute Dispatching 

		
		/// <summary>
		/// Permit for all kinds of Attribute References BY value, return value, or not
		/// DANGEROUS CODE HERE:
		/// This function depends on 
		///     - Not manipulating the List that is passed as a parameter
		///     - Not modifying the parameters
		/// BOTH HERE and BEFORE this function is called BY the InvokeMember, INSIDE a foreach etc.
		/// </summary>
		/// <param name="byMethod"></param>
		/// <param name="aParams"></param>
		internal void allPerform(string byMethod, params object[] aParams)
		{ 
			__IA_.allPerform(byMethod, this.List, aParams);
		}

		#endregion
		
		#region newly added genericnatives (03.11.04)

		/// <summary>
		/// No-op by default; a subclass overrides it to populate the list on first access.
		/// </summary>
		internal virtual void _resolve_(){}

		/// <summary>
		/// A collection is not itself a named metadata node, so these names are null.
		/// </summary>
		internal override string myDimensionName 
		{
			get { return null;} 
		}
		internal override string myHierarchyName
		{
			get { return null;} 
		}
		internal override string  myLevelName   
		{
			get { return null;} 
		}
		internal override string myPropertyName
		{
			get { return null;} 
		}
		internal override string myMemberName  
		{
			get { return null;} 
		}


		#endregion
	}
}
