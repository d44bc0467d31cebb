using System;
using System.Collections;
using System.Runtime.InteropServices;
using IAEngine.IAEngineMDX;
using IAEngine.IAEngineEnum;
using IAEngine.IAEngineRx;
using DrameVo;
using System.Text.RegularExpressions;
using System.Text;
using Microsoft.AnalysisServices.AdomdClient;
using IAEngine.IAUserSession;


namespace IAEngine
{
	/// <summary>
	/// Defines a base class for all other objects to provide common characteristics for name, caption and description (help text)
	/// and links objects in a hierarchy where each object can obtain the parent object.
	/// Allow to build metadata defintions incrementally as well as to inherit core properties of underlying components of the schema.
	/// <para>
	/// includes:
	/// name: identifies an object in a collection
	/// caption: usually a user friendly name, for presentation purpose.
	/// description: can be shown as hint in the outline tree and also was the case with the origianl source for
	/// the analysis item can include a task to perform on using clicking on it ..
	/// </para>
	/// </summary>
	[ClassInterfaceAttribute(ClassInterfaceType.AutoDual),
	ComVisibleAttribute(true)]
	public abstract class IARoot : IIARoot
	{
		internal static IAParseNameRx _IAParseNameRx	= new IAParseNameRx();
		internal static IACaptureNameRx _IACaptureNameRx = new IACaptureNameRx();
		private string          _theShortName1;
		private string          _theShortName;				
		private string			_theUniqueName;			
		private string			_theCaption;	
		private string			_theAlternativeCaption = null;
		private string			_theDescription;
		private object		    _theParent, _theHint;

		/// <summary>
		/// default ctor - make no root has no parent
		/// </summary>
		public IARoot()
		{
			_theParent = null;
		}

		/// <summary>
		/// ctor for root object with Parent specified
		/// </summary>
		/// <param name="sender">initiating object, usually providing the context of the new instance or passing new instance to the parent.</param>
		public IARoot(IARoot sender) : this()
		{
			_theParent = sender;
		}

		/// <summary>
		/// Parse internal full name into a simple name with [] notation removed.
		/// </summary>
		/// <param name="from">full name</param>
		/// <returns>simple name</returns>
		internal static string ParseUniqueName(string from)
		{
			try
			{
				// Each match overwrites the previous result, so the last bracketed segment wins:
				// "[Time].[Year]" gives "Year". A null input or a regex failure is swallowed and
				// the input is returned unchanged.
				MatchCollection l = _IAParseNameRx.Matches(from);
				foreach (Match mx in l)
				{
					from = mx.Groups[1].Captures[0].Value;
				} // (Match mx in l)
			} catch { } // try...catch
			return from;
		} //ParseUniqueName


		/// <summary>
		/// Parse dimension / hierarchy / member name into its levels and return a list of these levels.
		/// </summary>
		/// <param name="from">dimension / hierarchy / member name.</param>
		/// <returns>array of full names for each level</returns>
		internal static string[] ParseName(string from)
		{
			// A null or unparseable input ends in the catch and returns an empty array rather than
			// throwing.
			ArrayList _l = new ArrayList();
			try
			{
				// Only the first capture of group 1 is kept per match; each match yields one level
				// name, in the order it appears in the input.
				MatchCollection l = _IACaptureNameRx.Matches(from);
				foreach (Match mx in l)
				{
					_l.Add(mx.Groups[1].Captures[0].Value);
				} // (Match mx in l)
			} catch { } // try . catch
			return(string[])_l.ToArray(typeof(string));
		} //ParseName


		/// <summary>
		/// Concatenates names to build a member name along the hierarchy
		/// </summary>
		/// <param name="aDimension">dimension name</param>
		/// <param name="aHierarchy">hierarchy name</param>
		/// <param name="aMember">unqiue name of the member</param>
		/// <returns>concatenated name</returns>
		internal static string BuildName(string aDimension, string aHierarchy, string aMember)
		{
			StringBuilder l	= new StringBuilder();
			// Example: BuildName("[Time]", "Year", "[2004]") gives "[Time].[Year].[2004]". With a
			// null member the hierarchy is ignored and only "[Time]" is built.
			l.Append("[");
			l.Append(ParseUniqueName(aDimension));
			if (aMember != null)
			{
				l.Append("].[");
				// The hierarchy segment is added only when a member is present, so a hierarchy
				// without a member never appears in the result.
				if (aHierarchy != null)
				{
					l.Append(ParseUniqueName(aHierarchy));
					l.Append("].[");
				} // (aHierarchy != null)
				l.Append(ParseUniqueName(aMember));
			} // (aMember != null)
			l.Append("]");
			return(string)l.ToString();
		} //BuildName

		#region Defines the class to compare Root objects and sort according with UniqueName ....

		/// <summary>
		/// defines the class to compare objects
		/// </summary>
		public class IARootCompare :IComparer
		{
			/// <summary>
			/// implements the delegate for IComparer
			/// </summary>
			/// <param name="x">the object to compare to y</param>
			/// <param name="y">the object to be compared with</param>
			/// <returns> -1: x is before y; 0: equal; 1: x comes after y</returns>
			public int Compare(object x, object y)
			{
				// Both arguments must be IARoot, or the cast throws; a null UniqueName sorts
				// before any non-null one under Comparer.Default.
				return Comparer.Default.Compare(((IARoot)x).UniqueName, ((IARoot)y).UniqueName);
			}//Compare
		} // IARoot.IARootCompare		
		#endregion

		/// <summary>
		/// ctor for root object with parent specified and initial name set.
		/// <para>checks whether provided name is a full name, to populate this name fully, or short name </para>
		/// <para>when shortname is populated we build a full name and store.</para>
		/// </summary>
		/// <param name="sender">refernece for the root object</param>
		/// <param name="aName">name of the object</param>
		public IARoot(IARoot sender, string aName) : this(sender)
		{
			// This repeats the assignment already done by the chained constructor and has no
			// further effect.
			_theParent = sender;
			// aName must not be null, since StartsWith is called on it directly.
			if(aName.StartsWith("["))
			{
				// A bracketed name is kept as the unique name, and the short name and caption take
				// the last bracketed segment: "[Time].[Year]" gives "Year".
				UniqueName = aName;
				ShortName = Caption = ParseUniqueName(aName);
			} // (aName.StartsWith
			else
			{
				ShortName = Caption = aName;
				// A plain name is wrapped in brackets to form the unique name: "Year" gives
				// "[Year]".
				UniqueName = "["+aName+"]";
			} // else...aName.StartsWith
			// Description starts as an empty string, not null, so callers can use it without a
			// null check.
			Description = "";
		} //ctor

		/// <summary>
		/// ctor for root object with parent specified and properties of object taken from an array.
		/// </summary>
		/// <param name="sender">parent of the new object</param>
		/// <param name="a">array of properties</param>
		public IARoot(IARoot sender, object[] a) : this(sender)
		{
			_theParent = sender;
			this.BaseNames(a);
		} //ctor


		/// <summary>
		/// base implementation to assing base properties from array but can be overriden in a specific object.
		/// implements the convention that in array item0 - short name, item1 caption, 2 unqiue name and item3 description.
		/// </summary>
		/// <param name="a">array of base properties</param>
		internal virtual void BaseNames(object[] a)
		{
			// The array needs at least four entries in the order short name, caption, unique name,
			// description. Database nulls become "", and any other non-string value makes the cast
			// throw.
			ShortName = Convert.IsDBNull(a[0]) ? "" : (string)a[0];
			Caption = Convert.IsDBNull(a[1]) ? "" : (string)a[1];
			UniqueName = Convert.IsDBNull(a[2]) ? "" : (string)a[2];
			Description = Convert.IsDBNull(a[3]) ? "" : (string)a[3];
		} //BaseNames


		/// <summary>
		/// gets the parent object in the root hierarchy.
		/// </summary>
		internal object Parent
		{
			get {return _theParent;}
			set{ _theParent = value;}
		} // Parent

		/// <summary>
		/// assign a new parent object to this object
		/// </summary>
		/// <param name="aNewParent">the new parent object</param>
		/// <returns>previous parent</returns>
		internal object AdoptMe(object aNewParent)
		{
			// Only this object's parent link changes; no parent collection is updated here.
			object l = Parent;
			Parent = aNewParent;
			return l;
		} //AdoptMe

		/// <summary>
		/// let another target parent to adopt this object where this's parent will no longer have it in the list of children.
		/// </summary>
		/// <param name="aTarget">the new parent in the target</param>
		/// <returns>the object as is nop longer in its original parent.</returns>
		internal object Adopt(object aTarget)
		{
			// This object adopts the target: the target receives this object as its new parent,
			// and the target's previous parent is returned.
			return((IARoot)aTarget).AdoptMe(this);
		} //Adopt

		/// <summary>
		/// removes the object from its parents list of children.
		/// </summary>
		/// <returns>the previous parent</returns>
		internal object Orphan()
		{
			// Only the parent link is cleared; no parent collection is updated here.
			return AdoptMe(null);
		} //Orphan

		/// <summary>
		/// The current parent must be non-null, and both the current parent and the target must be
		/// IARoot, or the casts throw.
		/// </summary>
		internal void ReParent(object aTarget)
		{
			((IARoot)Parent).Adopt(aTarget);
			AdoptMe(aTarget);
		} //ReParent

		/// <summary>
		/// default automatic handler to delegate the event to the client, the parent in the chain of responsiblity.
		/// If this object is not implementing the specialised routine, its parent will usually have the default inherited implementation.
		/// When the root object does not have a parent the routine is undefined - the "Implement Me" method is considered missing an exception will
		/// be thrown.
		/// </summary>
		/// <returns>as returned by the parent routine, usually an instance of the connection object which, in turn, returns the outer most instance of user session.</returns>
		internal virtual IABaseConnection onConnection()
		{
			// The chain ends at the first ancestor that overrides this member; an object with no
			// parent that reaches the base version throws IAException.
			return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing onConnection" }, "Subclasses fail to implement")
				: ((IARoot)Parent).onConnection();
		} //onConnection

		/// <summary>
		/// Name - the canonical identifier. This includes the iteration of objects between the root of the hierarchy and the leaf (the current one).
		/// </summary>
		public virtual string Name 
		{ 
			// Name and UniqueName share the same field, so setting one changes the other.
			get { return _theUniqueName;} 
			set { _theUniqueName = value;}
		} //Name

		/// <summary>
		/// Legacy support to return the root or isolated name. 
		/// <para>This is copied on creation from the constructors and could be the same as </para>
		/// <para>short name but also combination of more than one segment like Major function and MinorFunction of GAAP actual.</para>
		/// </summary>
		public virtual string GetName() {return UniqueName;}
		public virtual void SetName(string aName) {UniqueName = aName;}

		/// <summary>
		/// ShortName - the name candidate for a Caption, another usually more friendly name. 
		/// <para>This is copied on creation from the constructors and could be the same as </para>
		/// <para>root name but also combination of more than one segment like Major function and MinorFunction of GAAP actual.</para>
		/// </summary>
		public virtual string ShortName 
		{ 
			get { return _theShortName;} 
			set { _theShortName = value;}
		} //ShortName

		/// <summary>
		/// Another complete presentation of the short name in a MDX form. Only if short name is NULL or "" is it built from UniqueName.
		/// </summary>
		public string ShortName1
		{
			get
			{ 
				// The value is built once from ShortName and cached; if ShortName changes later, a
				// non-empty cached value is not rebuilt.
				if(_theShortName1 == null || _theShortName1 == "")
				{
					_theShortName1 = IA_MDXBuild.MDX_NameForm(ShortName);
				} // (_shortname1 == null)
				return _theShortName1;
			} //get
		} //_shorname1


		/// <summary>
		/// Legacy support to return the root or generic name. 
		/// <para>This is copied on creation from the constructors and could be the same as </para>
		/// <para>root name but also combination of more than one segment like Major function and MinorFunction of GAAP actual.</para>
		/// </summary>
		public virtual string GetShortName() {return ShortName;}
		public virtual void SetShortName(string aName) {ShortName = aName;}


		/// <summary>
		/// UniqueName - the name candidate for a ADOMD unique name. ADOMD like Caption to be a userfriendly name but can also be a combination
		/// of all the underlying objects. 
		/// </summary>
		public virtual string UniqueName 
		{ 
			get { return _theUniqueName;} 
			set { _theUniqueName = value;}
		} //UniqueName

		/// <summary>
		/// Legacy support to return the unqiue name, with the [XYZ] notation around the name. 
		/// <para>This is copied on creation from the constructors and could be the same as </para>
		/// <para>short name but also combination of more than one segment like Major function and MinorFunction of GAAP actual.</para>
		/// </summary>
		public virtual string GetUniqueName() {return UniqueName;}
		public virtual void SetUniqueName(string aUniqueName) {UniqueName = aUniqueName;}


		/// <summary>
		/// IsNamed - internal argument checker to toggle between name identifiers. Name will match the Name, UniqueName, ShortName or Caption.
		/// </summary>
		/// <param name="aName">name to be matched</param>
		/// <returns>true for matching the keen</returns>
		internal bool IsNamed(string aName)
		{
			// Only Name is checked for null, so a null ShortName or Caption throws when it is
			// compared. The match ignores case.
			return !( Name == null || aName == null ) &&
				(Name.ToUpper() == aName.ToUpper() || 
				ShortName.ToUpper() == aName.ToUpper() ||
				Caption.ToUpper() == aName.ToUpper());
		} //IsNamed

		/// <summary>
		/// NameStartsWith - internal argument checker to toggle between name identifiers with search for prefix.
		/// Name will match the Name, UniqueName, ShortName or Caption.
		/// </summary>
		/// <param name="aName">name to be matched</param>
		/// <returns>true for matching the keen</returns>
		internal bool NameStartsWith(string aName)
		{
			// The Name must be strictly longer than the prefix, so an exact match returns false.
			// The comparison ignores case.
			return ((Name != null) && (aName != null) && (Name.Length > aName.Length) &&
				(Name.ToUpper().StartsWith(aName.ToUpper())));
		} //NameStartsWith

		/// <summary>
		/// Description - the description of the object, usually implemented as a hint on the UI.
		/// </summary>
		public virtual string Description 
		{ 
			get { return _theDescription;} 
			set { _theDescription = value;}
		} //Description
		/// <summary>
		/// Legacy support to return the object description set on construction. 
		/// </summary>
		public virtual string GetDescription() {return Description;}
		public virtual void SetDescription(string aDescription) {Description = aDescription;}

		/// <summary>
		/// Caption - a string that can be associated with the object, a human readable caption which can also be the short name.
		/// </summary>
		public virtual string Caption 
		{ 
			get { return _theCaption;} 
			set { _theCaption = value;}
		} //Caption

		/// <summary>
		/// Alternative caption - a possible caption that corresponds to the AS2005 MEASURES convention .
		/// </summary>
		public virtual string AlternativeCaption
		{
			get
			{
				// Only a caption of "MEASURES", in any letter case, gets the alternative "Values".
				// The value is cached, and a null Caption throws here.
				if (String.IsNullOrEmpty(_theAlternativeCaption) && Caption.ToUpper().Equals("MEASURES"))
				{
					_theAlternativeCaption = "Values";
				}
				return _theAlternativeCaption;
			}
		}

		/// <summary>
		/// flag - does this object have an alternative caption ... AS2005: MEASURES also called Values.
		/// </summary>
		public virtual bool HasAlternativeCaption
		{
			get
			{
				// The getter may fill the cache as a side effect.
				return !String.IsNullOrEmpty(AlternativeCaption);
			}
		}

		/// <summary>
		/// Legacy support to return the root object caption, alternatively can be a short name. 
		/// </summary>
		/// <returns>the caption</returns>
		public virtual string GetCaption() {return Caption;}
		public virtual void SetCaption(string aCaption) {Caption = aCaption;}


		/// <summary>
		/// As hint or hint setter of an object might be implemented by interface states in a visualisation component.
		/// <para>hint can be an object the sender uses at the time of the hint request. This can be further qualified</para>
		/// <para>with the delegate. The Java heritage requires that hint is IAEngineEnum.IAHintObject.</para> 
		/// </summary>
		public virtual object AsHint 
		{ 
			// Every read replaces the local field with the value held by __IA_h, so the field only
			// mirrors that store.
			get
			{	_theHint =__IA_h._get(this); return _theHint;}
			set {_theHint = value; __IA_h._put(this, _theHint);}
		} //AsHint	


		/// <summary>
		/// Text will convert root to display a caption taken from in priority: short name, node name of node object or root name.
		/// <para>This presentation can be implemented differently as a subsclass also inherits this instance method.</para>
		/// This string can be used in a UI control as the corresponding tree view node heading.
		/// </summary>
		public override string ToString() {return Caption;} 



		/// <summary>
		/// Index of the index of this object as part of its parent collection
		/// </summary>
		public int Index {get{return IndexOf(this);}}

		/// <summary>
		/// given a peer object in the parents collection, returns its index into the list.
		/// </summary>
		/// <param name="anObject">the peer object of this root object with the same parent.</param>
		/// <returns>index of the object into the list</returns> 
		public virtual int IndexOf(object anObject)
		{
			// The parent answers for its own collection. A root with no parent always returns -1.
			return(Parent == null) ? -1 :((IARoot)Parent).IndexOf(anObject);
		} //IndexOf

		/// <summary>
		/// can perform call on this object is mapped into the __IA_ class to check when the command can be activated on his object.
		/// Referes to the STATIC implementation in the __IA_ class.
		/// </summary>
		/// <param name="aMethod">the method to check on the given context</param>
		/// <returns>true means __IA_ has a handler for given method on this type of object</returns>
		internal bool canPerform(string aMethod)
		{
			return __IA_.canPerform(aMethod, this);
		} //canPerform
		
		/// <summary>
		/// my catalog points to the root of the query combination's catalog
		/// </summary>
		internal virtual string myCatalogName 
		{get{ return (Parent != null) ?((IARoot)Parent).myCatalogName : null;}
		} //CatalogName
		
		/// <summary>
		/// my cube points to the root of the query combination's cube
		/// </summary>
		internal virtual string myCubeName 
		{get{ return (Parent != null) ?((IARoot)Parent).myCubeName : null;}
		} //CubeName

		/// <summary>
		/// my dimension points to the root of the query combination's dimension
		/// </summary>
		internal virtual string myDimensionName
		{get{ return (Parent != null) ?((IARoot)Parent).myDimensionName : null;}
		} //DimensionName
		
		/// <summary>
		/// my hierarchy points to the root of the query combination's hierarchy
		/// </summary>
		internal virtual string myHierarchyName
		{get{ return (Parent != null) ?((IARoot)Parent).myHierarchyName : null;}
		} //HierarchyName
		
		/// <summary>
		/// my level points to the root of the query combination's level
		/// </summary>
		internal virtual string myLevelName
		{get{ return (Parent != null) ?((IARoot)Parent).myLevelName : null;}
		} //LevelName
		
		/// <summary>
		/// my property points to the root of the query combination's property
		/// </summary>
		internal virtual string myPropertyName
		{get{ return (Parent != null) ?((IARoot)Parent).myPropertyName : null;}
		} //PropertyName
		
		/// <summary>
		/// my member points to the root of the query combination's member
		/// </summary>
		internal virtual string myMemberName 
		{get{ return (Parent != null) ?((IARoot)Parent).myMemberName : null;}
		} //MemberName

		/// <summary>
		/// my Base Session - runs up the session object chain until Session itself is root of the dual chain.
		/// </summary>
		internal virtual IABaseSession baseSession
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing baseSession" }, "Subclasses fail to implement")
				: ((IARoot)Parent).baseSession;}
		} //baseSession

		/// <summary>
		/// my base command objectt
		/// </summary>
		internal virtual IABaseCommand baseCommand
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing baseCommand" }, "Subclasses fail to implement")
				: ((IARoot)Parent).baseCommand;}
		} //baseCommand


		/// <summary>
		/// my base ref for OLAP - RefQuery.
		/// </summary>
		internal virtual object baseRef
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing baseRef" }, "Subclasses fail to implement")
				: ((IARoot)Parent).baseRef;}
		} //baseRef

		/// <summary>
		/// my Base Dim - runs up the dimension object chain until dimension object itself is root of the dual chain.
		/// </summary>
		internal virtual object myDimension
		{get {return(Parent != null) ? ((IARoot)Parent).myDimension: null;}
		} //myDimension

		/// <summary>
		/// my Base Hierarchy - runs up the hierarchy object chain until hierarchy object itself is root of the dual chain.
		/// </summary>
		internal virtual object myHierarchy
		{get {return(Parent != null) ? ((IARoot)Parent).myHierarchy: null;}
		} //myHierarchy

		/// <summary>
		/// my Base Level - runs up the level object chain until cevel object itself is root of the dual chain.
		/// </summary>
		internal virtual object myLevel
		{get {return(Parent != null) ? ((IARoot)Parent).myLevel: null;}
		} //myLevel

		/// <summary>
		/// my Base Provider - runs up the provider object chain until provider object itself is root of the dual chain.
		/// </summary>
		internal virtual string myProvider
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing myProvider" }, "Subclasses fail to implement")
				: ((IARoot)Parent).myProvider;}
		} //myProvider

		/// <summary>
		/// my Base Catalog - runs up the catalog object chain until catalog object itself is root of the dual chain.
		/// </summary>
		internal virtual object myCatalog
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing myCatalog" }, "Subclasses fail to implement")
				: ((IARoot)Parent).myCatalog;}
		} //myCatalog

		/// <summary>
		/// my Base Cube - runs up the cube object chain until cube object itself is root of the dual chain.
		/// </summary>
		internal virtual object myCube
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing myCube" }, "Subclasses fail to implement")
				: ((IARoot)Parent).myCube;}
		} //myCube

		/// <summary>
		/// my Base Member - runs up the member object chain until member object itself is root of the dual chain.
		/// </summary>
		internal virtual object myMember
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing myMember" }, "Subclasses fail to implement")
				: ((IARoot)Parent).myMember;}
		} //myMember

		/// <summary>
		/// my Base Cubes - runs up the cubes object chain until cubes object itself is root of the dual chain.
		/// </summary>
		internal virtual object myCubes
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing myCubes" }, "Subclasses fail to implement")
				: ((IARoot)Parent).myCubes;}
		} //myCubes

		/// <summary>
		/// my Base Hierarchies - runs up the hierarchies object chain until hierarchies object itself is root of the dual chain.
		/// </summary>
		internal virtual object myHierarchies
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing myHierarchies" }, "Subclasses fail to implement")
				: ((IARoot)Parent).myHierarchies;}
		} //myHierarchies

		/// <summary>
		/// my Base Dimensions - runs up the dimensions object chain until dimensions object itself is root of the dual chain.
		/// </summary>
		internal virtual object myDimensions
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing myDimensions" }, "Subclasses fail to implement")
				: ((IARoot)Parent).myDimensions;}
		} //myDimensions

		/// <summary>
		/// my Base Axis - runs up the axis object chain until axis object itself is root of the dual chain.
		/// </summary>
		internal virtual object myAxis
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing myAxis" }, "Subclasses fail to implement")
				: ((IARoot)Parent).myAxis;}
		} //myAxis

		/// <summary>
		/// the axis this object is on - runs up the parent chain until an object implements it as part of the dual chain.
		/// </summary>
		internal virtual IAAxisConstants onAxis
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing onAxis" }, "Subclasses fail to implement")
				: ((IARoot)Parent).onAxis;}
		} //onAxis


		/// <summary>
		/// my Base Axes - runs up the axes object chain until axes object itself is root of the dual chain.
		/// </summary>
		internal virtual IAUserCommand.IAAxes myAxes
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing myAxes" }, "Subclasses fail to implement")
				: ((IARoot)Parent).myAxes;}
		} //myAxes

		/// <summary>
		/// my Base DimSelections- runs up the parent chain until an object implements as part of the dual chain
		/// </summary>
		internal virtual object myDimSelections
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing myDimSelections" }, "Subclasses fail to implement")
				: ((IARoot)Parent).myDimSelections;}
		} //myDimSelections

		/// <summary>
		/// my Base Command - runs up the command object chain until command object itself is root of the dual chain.
		/// </summary>
		internal virtual IAUserCommand.IACommand myCommand
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing myCommand" }, "Subclasses fail to implement")
				: ((IARoot)Parent).myCommand;}
		} //myCommand
		
		/// <summary>
		/// The session invariant retruns the session object (wrapped)
		/// </summary>
		internal virtual IAUserSession.IASession mySession
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing mySession" }, "Subclasses fail to implement")
				: ((IARoot)Parent).mySession;}
		} //mySession
		
		/// <summary>
		/// The session exposed to the UI
		/// </summary>
		public virtual IASession Session
		{
			// The setter ignores any value; the session always comes from the parent chain.
			get{return(IASession)mySession;} 
			set{}
		}
		
		/// <summary>
		/// The source exposed to the UI
		/// </summary>
		public virtual IASource Source
		{
			// The setter ignores any value; the source always comes from the parent chain.
			get{return(IASource)mySource;} 
			set{}
		}
		

		/// <summary>
		/// The source invariant retruns the session object (wrapped)
		/// </summary>
		internal virtual object mySource
		{get {return(Parent == null) ? throw new IAException(new object[] 
			{ null, this, IAExceptionCodes.IA_TXT_ERR_NOIMP, 
				  "Root - subclasses", "Implementing mySource" }, "Subclasses fail to implement")
				: ((IARoot)Parent).mySource;}
		} //mySource
		
		
		/// <summary>
		/// the application key which can be used in hashes or Key/Value lists as string _key.
		/// </summary>
		internal virtual string _keyname
		{
			get
			{
				string l1, l2, l3;
				// The key depends on mySession, so it throws when no ancestor supplies a session.
				l1= mySession.GetHashCode().ToString();
				l2= myCatalogName + myCubeName;
				l3 = UniqueName;
				if(l3 == null || l3 == "")
				{
					// When there is no unique name, the instance hash is used instead, so the key
					// stays distinct only while the object is alive.
					l3 = GetHashCode().ToString();
				} // ( l3 == null || l3 ==)
				// The result is the session hash, then the unique name, then the catalog and cube:
				// for example "1234[Sales]" + "FoodMart" + "Sales".
				return l1 + l3 + l2;
			}
		} //_keyname

		/// <summary>
		/// _key - application key composed of qualified class name and a unique alphanumeric or unique name - to uniquely identify
		/// an object of a defined class and also include this key in a hash or Key/Value pairs system.
		/// </summary>
		internal virtual string Key
		{get {return this.GetType().ToString() + UniqueName;}}


		/// <summary>
		/// a parent to call when an instance of the object is within a comma separated query combination.
		/// </summary>
		internal virtual IARoot myParent()
		{
			// The result is null for a root, or throws InvalidCastException if the parent is not
			// IARoot.
			return (IARoot)Parent;
		}//myParent

		/// <summary>
		/// default handler to forward a select change event to those parties that need to know when such report is used.
		/// </summary>
		internal virtual void _onSelectChange()
		{
			((IARoot)myCommand)._onSelectChange();
		}//_onSelectChange
	} // IARoot
} // IAEngine
