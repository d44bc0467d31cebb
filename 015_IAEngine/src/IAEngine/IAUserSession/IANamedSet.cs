using System;
using System.Collections;
using System.Windows.Forms;
using ValmeVex.Utility;

using IAEngine.IAEngineEnum;
using IAEngine.IAUserCommand;

namespace IAEngine.IAUserSession
{
	/// <summary>
	/// Define a named set.
	/// </summary>
    [System.Runtime.InteropServices.ComVisible(true), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class IANamedSet : IARoot, IIANamedSet
	{
        string _theExpression;
        IA_DDLScopeConstants _theScope;
        string _anID;       //PERSISTENCE 
		string _theDimensionNames;
		string _theHierarchyName;

		bool _needsRemake=false;
		bool _isInLoop;
		Hashtable _dependList;
		bool _checkingForLoop;

		private static IASession sessionSTATIC;
		
		#region Constructor
        public IANamedSet() : base(null) { }
        public IANamedSet(IARoot sender) : base(sender) { }

		/// <summary>
		/// Construct IANamedSet
		/// </summary>
		/// <param name="sender">the object that creates this object, should be the IASession</param>
		/// <param name="aName">the name of the NamedSet</param>
        public IANamedSet(IARoot sender, string aName) : base(sender,aName) { }

		/// <summary>
		/// Create a new NamedSet object from an array of values
		/// </summary>
		/// <param name="sender">the object that creates this object</param>
		/// <param name="a">the values describing the NamedSet</param>
        public IANamedSet(IARoot sender, object[] a) : base(sender, a)
		{
			try
			{
				// A unique name must be bracketed. A plain name "Top10" becomes "[Top10]".
				if (!this.UniqueName.StartsWith("["))
				{
					this.UniqueName = "[" + this.Name + "]";
				}
				// The values array is laid out as 0-3 for the base identity fields, 4 scope, 5
				// expression, 6 dimensions, 7 persistence ID and 8 hierarchy, matching what
				// _xmlload returns. A DBNull in any slot becomes 0 or "".
				_theScope = (IA_DDLScopeConstants) (Convert.IsDBNull(a[4]) ? 0 : (Int32)a[4]);
				_theExpression = Convert.IsDBNull(a[5]) ? "" : (String) a[5];
				_theDimensionNames = Convert.IsDBNull(a[6]) ? "" : (String) a[6];

                // Only a nine-slot array carries a hierarchy. Shorter arrays reuse the dimension
                // names, which are qualified below.
                if (a.Length == 9)
                {   //to handle older formats, 8 was the last index
                    _theHierarchyName = Convert.IsDBNull(a[8]) ? "" : (String)a[8];
                }
                else
                {
                    _theHierarchyName = _theDimensionNames;
                }

				//Since we haven't got a value for this, we'll use the Dimensions with a update to follow
				string[] dimAndHier = _theHierarchyName.Split('.');
				// A name without a dot is a bare dimension, so it is doubled. For example "[Time]"
				// becomes "[Time].[Time]". A dotted name such as "[Time].[Fiscal]" instead sets
				// the dimension to "[Time]", brackets kept.
				if (dimAndHier.Length == 1)
				{	//Not fully qual here so need to correct
					_theHierarchyName = _theDimensionNames + "." + _theHierarchyName;
				}
                else
                {   //keep the []'s
                    _theDimensionNames = dimAndHier[0];
                }
			}
			catch (Exception ex)
			{
				// A failure while reading the array is reported, and the object is left partly
				// filled rather than the exception being rethrown.
				IAReport.__e(new Object[] {ex,this,
										   IAExceptionCodes.IA_TXT_EX_SET,
										   "Set - root load",
										   "Access to parameters",
										   true});
			}
		} 
		#endregion
		#region Properties
        public override string ToString()
        {
            return base.Caption;
        }
		public string DimensionNames
		{
			get{return _theDimensionNames;}
			set{_theDimensionNames = value;}
		}

        //DDL 
        public string HierarchyName
        {
            get{
                // An empty hierarchy is filled from the dimension names, and that value is stored
                // for later reads.
                if (String.IsNullOrEmpty(_theHierarchyName))
                {
                    _theHierarchyName = DimensionNames;
                }
                return _theHierarchyName; 
            }
            set { _theHierarchyName = value; }
        }
		
        /// <summary>
        ///  the MDX string of the IANamedSet object
        /// </summary>
		public string ExpressionString
		{
			get{return _theExpression;}
			set{_theExpression = value;}
		}
        /// <summary>
        ///  a list of all the calculated members
        /// </summary>
		internal ArrayList CalculatedMembers
		{
			get
			{
				// Each read resolves the set again and builds a new list.
				ArrayList _calcs = new ArrayList();
				IAMemberSet _resolved = this.ResolveNamedSet();
				foreach (IAMember _theMember in _resolved)
				{
					if (_theMember.IsCalculatedMember)
					{
						_calcs.Add( _theMember );
					}
				}
				return _calcs;
			}
		}
        /// <summary>
        /// the scope of the current named set. 
        /// </summary>
        public IA_DDLScopeConstants Scope
		{
			get{return _theScope;}
			set{_theScope = value;}
		}
		#endregion
		#region Properties III: DDLPersistence
		//PERSISTENCE
        /// <summary>
        /// Sets or returns the unique persistence ID
        /// </summary>
		public string PersistenceID
		{
			get{return _anID;}
			set{_anID = value;}
		}
        /// <summary>
        /// Returns the IA_DDLObjectTypeConstants.IA_DDL_OBJECT_NAMEDSET  
        /// </summary>
		public IA_DDLObjectTypeConstants DDLObjectType
		{
			get{return IA_DDLObjectTypeConstants.IA_DDL_OBJECT_NAMEDSET;}
		}
		#endregion
		#region Instance Methods

		#region MDX command methods
		public bool CreateNamedSetFromString()
		{
            _NamedSetBuilderDelegate _the = new _NamedSetBuilderDelegate(this, null);
			return _the.IsValid;
		}
        /// <summary>
        ///  Creates this IANamedSet object from a set.
        /// </summary>
        /// <param name="aSet">the set</param>                   
        /// <returns>true if successful, otherwise false.</returns>
		public bool CreateNamedSetFromSet(IAMemberSet aSet)
		{
			_NamedSetBuilderDelegate _the = new _NamedSetBuilderDelegate(this, aSet);
			// The expression is taken from the set after the create command has already run with
			// it.
			ExpressionString = aSet.MDXExpression;
			return _the.IsValid;
		}

		/// <summary>
		/// Make this object on the server
		/// </summary>
		public void Make()
		{
			CreateNamedSetFromString();
		}
		/// <summary>
		/// according to the object's remake state, used in the Member - remake process
		/// </summary>
		/// <returns>true if the object was remade.</returns>
		public bool MakeIfNeeded()
		{
			// The flag is cleared before Make, so a set is made at most once per flag, even if
			// Make fails.
			if (NeedsRemake())
				if (CanMake)
			{
				SetNeedsRemake(false);
				Make();
				return true;
			}
			return false;
		}
        /// <summary>
        ///  Sets the remake state of the object
        /// </summary>
		/// <param name="b">the new remake state</param>
        /// <returns>the previous remake state</returns>
		public bool SetNeedsRemake(bool b)
		{
			bool oldValue = _needsRemake;
			_needsRemake = b;
			return oldValue;
		}
		public bool NeedsRemake()
		{
			return _needsRemake;
		}

		/// <summary>
		/// Examine if the object can be made, true when it depends on no object still to be made
		/// </summary>
		/// <returns></returns>
		public bool CanMake
		{
			// The list is set to null once its last pending entry is removed, so null means
			// nothing is left to wait for.
			get{return _dependList == null;}
		}
		
		internal void ObjectWasMade(IARoot p)
		{
			if (_dependList != null)
			{
				// Called as each dependency is made. The Count check turns the emptied table back
				// into null so CanMake becomes true.
				_dependList.Remove(p.Key);
				if (_dependList.Count == 0)
				{
					_dependList = null;
				}
			}
		}
        
        /// <summary>
        /// Collect the objects that need remaking and are used in this NamedSet's expression
        /// </summary>
        /// <param name="h"></param>
		private void BuildDependListFrom(Hashtable h)
		{
			string theExpression = ExpressionString;
			if (theExpression==null || theExpression.Length==0)
			{
				return;
			}

			IARoot dependObject;
			
			foreach (System.Collections.DictionaryEntry pp in h)
			{
				dependObject = (IARoot) pp.Value;

				// The set itself is skipped, and only objects still flagged for remaking are
				// recorded, keyed by Key so duplicates collapse.
				if (dependObject != this)
					if (
					(bool)__IA_.perform("NeedsRemake",dependObject)
					)
				{
					// A dependency is found by plain substring search on its unique name or its
					// name. Any expression text that contains either one counts as a use.
					if (theExpression.IndexOf(dependObject.UniqueName) > -1 || theExpression.IndexOf(dependObject.Name) > -1)
					{
						if (_dependList==null)
						{
							_dependList = new Hashtable();
						}
						_dependList[dependObject.Key] = dependObject;
					}
				}
			}
		}
		#region Loop detection methods - used by IAMember
		internal bool _checkForDependLoop()
		{
			// A set already being checked higher up the chain means the walk has come back to it,
			// so that counts as a loop.
			if (_checkingForLoop)
			{
				return true;
			}
			if (_isInLoop)
			{	
				return true;
			}
			IARoot p;
			if (_dependList!=null)
			{
				_checkingForLoop = true;
				foreach (System.Collections.DictionaryEntry pp in this._dependList)
				{
					p = (IARoot) pp.Value;
					// The assignment keeps the result, so a set found in a loop answers true at
					// once on later checks.
					if (_isInLoop = (bool) __IA_.perform("_checkForDependLoop",p))
					{
						_checkingForLoop = false;
						return true;
					}
				}
				_checkingForLoop = false;
			}
			return false;
		}
		internal void CheckForDependLoop()
		{
			if (_dependList!=null)
			{
				// This flag is raised only for this walk so that re-entry through a dependency is
				// detected, and it is reset after the loop ends.
				_checkingForLoop = true;
				IARoot  p;
				foreach (System.Collections.DictionaryEntry pp in this._dependList)
				{
					p = (IARoot) pp.Value;
					if (_isInLoop = (bool) __IA_.perform("_checkForDependLoop",p))
					{
						// A set in a dependency loop can never be made, so its remake flag is
						// cleared to keep MakeIfNeeded from trying.
						_needsRemake = false;
						break;
					}
				}
				_checkingForLoop = false;
			}
		}
		#endregion
		#endregion
		#region Query methods - no local members
		#region Modify database methods
		/// <summary>
		/// Drops this named set on the server
		/// </summary>
		/// <returns>true if successful, otherwise false.</returns>
		public bool DropSelf()
		{
			_DropNamedSetDelegate _the = new _DropNamedSetDelegate(this);
			return _the.IsValid;
		}
		#endregion
		#endregion
		#endregion
		#region Save and load methods
		public void SaveXML(IAXmlSave saver)
		{
			IAXmlWriter _xmlw = saver._writer();
			this._xmlsave(_xmlw);
		}
		
		public static IANamedSet LoadXML(IASession aSession, IAXmlReader _xmlr)
		{
			IANamedSet _theNamedSet = null;
			IAErrorBlock _errors = new IAErrorBlock(aSession);

            // _xmlload is static and reads this field to look up dimensions, so it must be set
            // before that call. It keeps the last session passed in.
            sessionSTATIC = aSession;
			Object[] p;
			try
			{
				p = IANamedSet._xmlload(_xmlr,_errors);
				if (_errors.Count == 0)
				{
					_theNamedSet = new IANamedSet(aSession, p); 
					_theNamedSet.PersistenceID = (String)p[7]; //PERSISTENCE
					// A loaded set is flagged for remaking so the remake pass creates it on the
					// server once its dependencies exist.
					_theNamedSet.SetNeedsRemake(true);
					return _theNamedSet;
				}
			}
			catch (Exception e)
			{
				IAReport.__e(new Object[] {e,aSession,
										   IAExceptionCodes.IA_TXT_EX_LXML,
										   "IANamedSet - LoadXML",
										   e.Message,
										   true});
			}
			// Null is returned both when the reader logged errors and when an exception was
			// reported.
			return null;
		}

		public static IANamedSet LoadXML(IASession aSession, IAXmlRestore restorer)
		{
			IAXmlReader _xmlr = restorer._reader();
			return LoadXML(aSession, _xmlr);
		}

		internal void _xmlsave(IAXmlWriter _xmlw)
		{
			_xmlw._node("NamedSet");
			_xmlw._attr("ID", "name", ShortName);
			_xmlw._attr("ID", "caption", Caption);
			_xmlw._attr("ID", "uniquename", UniqueName);
			_xmlw._attr("ID", "desc", Description);
			_xmlw._attr("Scope", "value_asint", ((int)Scope).ToString());
			_xmlw._attr("Expression", "value", ExpressionString);
			_xmlw._attr("Dimensions", "value", DimensionNames);
			_xmlw._attr("Hierarchy", "value", HierarchyName);
			_xmlw._attr("ID", "PID", PersistenceID); //PERSISTENCE
			_xmlw._end();
		}

		internal static Object[] _xmlload(IAXmlReader _xmlr, IAErrorBlock _errors)
		{
			_xmlr._match("NamedSet");
			Object[] p = new Object[9];
			string _value;
			_xmlr._match("ID", "name", out _value);
			p[0] = _value;
			_xmlr._match("ID", "caption", out _value);
			p[1] = _value;
			_xmlr._match("ID", "uniquename", out _value);
			p[2] = _value;
			_xmlr._match("ID", "desc", out _value);
			p[3] = _value;
			_xmlr._match("Scope", "value_asint", out _value);
			p[4] = Convert.ToInt32(_value);
			_xmlr._match("Expression", "value", out _value);
			p[5] = _value;
			_xmlr._match("Dimensions", "value", out _value);
			p[6] = _value;
			_xmlr._match("Hierarchy", "value", out _value);
			p[8] = _value;
			// Without a hierarchy, a null session falls back to "dim.dim". A dimension with one
			// hierarchy uses that hierarchy. Otherwise a modal dialog blocks loading until the
			// user picks one.
			if (String.IsNullOrEmpty(_value))
			{	//older formats hold no hierarchy
				if (sessionSTATIC == null)
				{
					p[8] = p[6] + "." + p[6];
				}
				else
				{
					IADimension _theDimension = sessionSTATIC.Dimensions[p[6]];
					if (_theDimension.Hierarchies.Count == 1)
					{
						p[8] = _theDimension.Hierarchies[0].UniqueName;
					}
					else
					{	//let the user pick the hierarchy
						DimensionBrowser _browser = new DimensionBrowser(_theDimension);
						_browser.Text = TerminologyManager._MSG_(TerminologyManager.TextType.TITLE, "Dim for Set:- " + p[1]);
						_browser.ShowDialog();
						p[8] = _browser.SelectedHierarchy;
					}
				}
			}
			else
			{
				p[8] = _value;
			}
			// Reads follow the same order as _xmlsave, so the persistence ID is matched after the
			// hierarchy even though it sits in slot 7.
			_xmlr._match("ID", "PID", out _value);
			p[7] = _value; //PERSISTENCE
			return p;
		}
		#endregion

		#region Used internally - do not use
		internal IAMemberSet ResolveNamedSet()
		{
			IAMemberSet mySet = new IAMemberSet(this);
			mySet.AddNamedSet(this);
			// The collection is invalidated before resolving so the members are fetched fresh.
			mySet.MakesCollectionInvalid();
			mySet._resolve_();
			return mySet;
		}
		#endregion

        /// <summary>
        /// <i>System Use Only</i>.
        /// </summary>
        internal class _NamedSetBuilderDelegate : IARoot
        {
            IAMemberSet _theSet;
            IACommand _theCommand;
            bool _isValid;

            internal _NamedSetBuilderDelegate(IARoot sender, IAMemberSet aSet)
                : base(sender) 
            {
                _theSet = aSet;
                _theCommand = new IACommand(this);
                _theCommand.Session  = (IASession)this.mySession;
                // The server command runs inside the constructor, so IsValid reports the outcome
                // as soon as the object exists.
                _isValid = _theCommand.NamedSetCreate(sender,_theSet);
            }

            internal bool IsValid 
            {
                get { return _isValid;} 
            }

            internal string _getMDX()
            {
                return _theCommand.MDXString;
            }
        }

        /// <summary>
        /// <i>System Use Only</i>.
        /// </summary>
        internal class _DropNamedSetDelegate : IARoot
        {
            IACommand _theCommand;
            bool _isValid;

            internal _DropNamedSetDelegate(IARoot sender): base(sender) 
            {
                _theCommand = new IACommand(this);
                _theCommand.Session  = (IASession)this.mySession;
                // The drop is issued during construction, and IsValid holds the command's result.
                _isValid = _theCommand.DropNamedSet(sender);
            }

            internal bool IsValid 
            {
                get { return _isValid;} 
            }

            internal string _getMDX()
            {
                return _theCommand.MDXString;
            }
        }

        } // Close class
} // Close namespace
