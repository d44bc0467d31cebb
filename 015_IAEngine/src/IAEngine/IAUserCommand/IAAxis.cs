/*
 * Holds the state of one query axis (dimension selections, two filters, a sorter, the non-empty
 * and distinct flags and a drill mode) and writes it out as MDX through an IAEngineMDXGenerator.
 * Most query and generation members delegate to IADimSelections. The NonEmpty and Distinct setters
 * call _onSelectChange only when the value changes, the filter and sort setters always call it,
 * and NonEmptyCrossJoin never does. Before a query runs, _prepareAxis gives an empty column or row
 * axis a hierarchy that no other axis uses, and _prepareForExecute gives any other axis every
 * unused hierarchy. _xmlsave and _xmlload write and read the axis settings in the same order.
 */
using System;
using IAEngine.IAEngineMDX;
using IAEngine.IAUserSession;
using System.Collections;
using System.Collections.Generic;

namespace IAEngine.IAUserCommand
{
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
	[System.Runtime.InteropServices.ComVisible(true)]
	public class IAAxis : IARoot, IIAAxis, IIARoot
	{
		/// <summary>
		/// Values are cast straight from an int in SetDrillMode and saved as an int in XML, so
		/// EXPAND is 0 and PARENT_ONLY is 1.
		/// </summary>
		public enum DrillOnMode
		{
			EXPAND,
			PARENT_ONLY 
		};

		private IADimSelections							_theDimSelections;
		private global::IAEngine.IAEngineEnum.IAAxisConstants	_onAxis;
		private IAAxisFilters							_theFilters;
		private IAAxisSorter							_theSorter;
		private bool									_isNonEmpty;
		private bool									_isDistinctAxis;
		private bool									_nonEmptyCrossJoin;
		/// <summary>
		/// Starts as EXPAND, the enum's zero value. Reset leaves it unchanged.
		/// </summary>
		private DrillOnMode								_drillOnMode;

		/// <summary>
		/// This constructor and the sender-only one below leave the selections, filters and sorter
		/// null. Only the onAxis constructor, Reset or _xmlload create them.
		/// </summary>
		public IAAxis() : base(null)
		{
		}
		public IAAxis(IARoot sender):base(sender)
		{
		}
		public	IAAxis(IARoot sender, global::IAEngine.IAEngineEnum.IAAxisConstants onAxis): base(sender)
		{
			this._onAxis		= onAxis;
			this._theDimSelections	= new IADimSelections(this);
			this._theFilters		= new IAAxisFilters(this);
			this._theSorter			= new IAAxisSorter(this);
		}

		public IACommand Command
		{
			get
			{
				return (IACommand)myCommand;
			}
		}
		public IADimSelections	DimSelections
		{
			get
			{
				return _theDimSelections;
			}
		}

		public global::IAEngine.IAEngineEnum.IAAxisConstants AxisConstant
		{
			get
			{
				return _onAxis;
			}
			set
			{
				_onAxis	= value;
			}
		}
		/// <summary>
		/// Replaces the selections, filters and sorter and clears the three flags. It keeps the
		/// axis constant and drill mode and does not call _onSelectChange.
		/// </summary>
		internal void	Reset()
		{
			_theDimSelections	= new IADimSelections(this);
			_theFilters			= new IAAxisFilters(this);
			_theSorter			= new IAAxisSorter(this);
			_isNonEmpty = false;
			_isDistinctAxis = false;
			_nonEmptyCrossJoin = false;
		}

		internal void	MakeValid(IAErrorBlock _errors)
		{
			_theDimSelections.MakeValid(_errors);
		}
		/// <summary>
		/// Same effect as the NonEmpty setter; hint is not used.
		/// </summary>
		public void	SetNonEmpty(bool	isNonEmpty, object hint = null)
		{
			if(_isNonEmpty!=isNonEmpty)
			{
				_isNonEmpty		= isNonEmpty;
				_onSelectChange();
			}
		}
		public bool	NonEmpty
		{
			get
			{
				return _isNonEmpty;
			}
			set
			{
				if(_isNonEmpty != value)
				{
					_isNonEmpty = value;
					_onSelectChange();
				}
			}
		}
		public bool	Distinct
		{
			get
			{
				return _isDistinctAxis;
			}
			set
			{
				if(_isDistinctAxis != value)
				{
					_isDistinctAxis = value;
					_onSelectChange();
				}
			}
		}
		/// <summary>
		/// Unlike NonEmpty and Distinct, this setter does not call _onSelectChange.
		/// </summary>
		public bool NonEmptyCrossJoin
		{
			get
			{
				return _nonEmptyCrossJoin;
			}
			set
			{
				_nonEmptyCrossJoin = value;
			}
		}
		/// <summary>
		/// The current drill mode decides how the selections drill on the member.
		/// </summary>
		public bool	DrillOn(IARoot	member)
		{
			return _theDimSelections.DrillOn(member, _drillOnMode);
		}
    	public bool CanDrillUpOn(IARoot member)
        {
            return _theDimSelections.CanDrillUpOn(member);
        }
        public bool CanDrillDownOn(IARoot member)
        {
            return _theDimSelections.CanDrillDownOn(member);
        }
    /// <summary>
    /// The int is cast without a range check. DrillModeChange runs before the field is updated, so
    /// it receives both the old and the new mode. Setting the same mode again skips the call.
    /// </summary>
    public void	SetDrillMode(int aMode)
		{
			DrillOnMode	newMode = (DrillOnMode)aMode;
			if(newMode != _drillOnMode)
			{
				_theDimSelections.DrillModeChange(_drillOnMode, newMode);
			}
			_drillOnMode = newMode;
		}
		internal int	IsMultipleDimensions
		{
			get
			{
				return _theDimSelections.IsMultipleDimensions;
			}
		}
		internal bool DimensionsHaveCalcs
		{
			get
			{
				return _theDimSelections.DimensionsHaveCalcs;
			}
		}
		internal bool DimensionsHaveOps
		{
			get
			{
				return _theDimSelections.DimensionsHaveOps;
			}
		}

		public int	FindDimensionByName(string aDimName)
		{
			return _theDimSelections.FindDimensionByName(aDimName);
		}
		public int	FindDimensionByType(global::IAEngine.IAEngineEnum.IADimTypes aDimType)
		{
			return _theDimSelections.FindDimensionByType(aDimType);
		}
		public int FindMeasureDimension()
		{
			return _theDimSelections.FindMeasureDimension();
		}
		/// <summary>
		/// The public wrappers use filter indexes 1 and 2. Every field is overwritten, then a
		/// single change notification is sent.
		/// </summary>
		internal void	SetFilterInfo(int	aFilterIndex, global::IAEngine.IAEngineEnum.IAFilterTypeConstants aFilterType, bool aEliminateFlag, double val1, double val2, IAMemberSet	aTuple, object hint)
		{
			IAAxisFilter	theFilter	= _theFilters.GetFilter(aFilterIndex);

			theFilter.FilterType    = aFilterType;
			theFilter.Eliminate       = aEliminateFlag;
			theFilter.Value_1       = val1;
			theFilter.Value_2       = val2;
			theFilter.MemberSet     = aTuple;
			theFilter.Hint          = hint;
			_onSelectChange();
		}
	
		public void	SetFilter1Info(global::IAEngine.IAEngineEnum.IAFilterTypeConstants aFilterType, bool aEliminateFlag, double val1, double val2, IAMemberSet	aTuple, object hint = null)
		{
			this.SetFilterInfo(1, aFilterType, aEliminateFlag, val1, val2, aTuple, hint);
		}
		public void	SetFilter2Info(global::IAEngine.IAEngineEnum.IAFilterTypeConstants aFilterType, bool aEliminateFlag, double val1, double val2, IAMemberSet	aTuple, object hint = null)
		{
			this.SetFilterInfo(2, aFilterType, aEliminateFlag, val1, val2, aTuple, hint);
		}
			
		public void	SetSortInfo(global::IAEngine.IAEngineEnum.IASortTypeConstants aSortType, IAMemberSet aSortTuple, object hint = null)
		{
			_theSorter.SortType       = aSortType;
			_theSorter.MemberSet      = aSortTuple;
			_theSorter.Hint           = hint;
			_onSelectChange();
		}


		/// <summary>
		/// Reads the filter through the indexer. A null entry yields FILTERTYPE_NONE, false, 0.0,
		/// 0.0 and a null tuple.
		/// </summary>
		internal void	GetFilterInfo(int	aFilterIndex, out global::IAEngine.IAEngineEnum.IAFilterTypeConstants aFilterType, out bool aEliminateFlag,out double val1, out double val2, out	IAMemberSet aTuple)
		{
			IAAxisFilter	theFilter	=(IAAxisFilter)_theFilters[aFilterIndex];

			if(theFilter!=null)
			{
				aFilterType       = theFilter.FilterType;
				aEliminateFlag       = theFilter.Eliminate;
				val1               = theFilter.Value_1;
				val2               = theFilter.Value_2;
				aTuple             = theFilter.MemberSet;
			}
			else
			{
				aFilterType       = global::IAEngine.IAEngineEnum.IAFilterTypeConstants.FILTERTYPE_NONE;
				aEliminateFlag    = false;
				val1               = 0.0;
				val2               = 0.0;
				aTuple             = null;
			}
		}

		public void	GetFilter1Info(out global::IAEngine.IAEngineEnum.IAFilterTypeConstants aFilterType, out bool aEliminateFlag, out double val1, out double val2, out	IAMemberSet aTuple)
		{
			this.GetFilterInfo(1, out aFilterType, out aEliminateFlag, out val1, out val2, out aTuple);
		}
		public void	GetFilter2Info(out	global::IAEngine.IAEngineEnum.IAFilterTypeConstants aFilterType, out bool aEliminateFlag, out double val1, out double val2, out	IAMemberSet aTuple)
		{
			this.GetFilterInfo(2, out aFilterType, out aEliminateFlag, out val1, out val2, out aTuple);
		}

		public void  GetSortInfo(out	global::IAEngine.IAEngineEnum.IASortTypeConstants aSortType, out IAMemberSet aSortTuple)
		{
			aSortType     = _theSorter.SortType;
			aSortTuple    = _theSorter.MemberSet;
		}
		public bool Filter1Eliminate
		{
			get
			{
				return this.FilterEliminate(1);
			}
		}
		public bool Filter2Eliminate
		{
			get
			{
				return this.FilterEliminate(2);
			}
		}
		/// <summary>
		/// Unlike GetFilterInfo, this and the FilterTuple, FilterType, FilterVal1 and FilterVal2
		/// helpers below have no null fallback, so the index must resolve to a filter.
		/// </summary>
		internal bool FilterEliminate(int aFilterIndex)
		{
			IAAxisFilter	theFilter	=(IAAxisFilter)_theFilters[aFilterIndex];

			return theFilter.Eliminate;
		}
		public IAMemberSet Filter1Tuple
		{
			get
			{
				return this.FilterTuple(1);
			}
		}
		public IAMemberSet Filter2Tuple
		{
			get
			{
				return this.FilterTuple(2);
			}
		}
		internal IAMemberSet FilterTuple(int aFilterIndex)
		{
			IAAxisFilter	theFilter	=(IAAxisFilter)_theFilters[aFilterIndex];
			return theFilter.MemberSet;
		}
		public global::IAEngine.IAEngineEnum.IAFilterTypeConstants Filter1Type
		{
			get
			{
				return this.FilterType(1);
			}
		}
		public global::IAEngine.IAEngineEnum.IAFilterTypeConstants Filter2Type
		{
			get
			{
				return this.FilterType(2);
			}
		}
		internal global::IAEngine.IAEngineEnum.IAFilterTypeConstants FilterType(int aFilterIndex)
		{
			IAAxisFilter	theFilter	=(IAAxisFilter)_theFilters[aFilterIndex];
			return theFilter.FilterType;
		}
		public double Filter1Val1
		{
			get
			{
				return this.FilterVal1(1);
			}
		}
		public double Filter2Val1
		{
			get
			{
				return this.FilterVal1(2);
			}
		}
		internal double FilterVal1(int aFilterIndex)
		{
			IAAxisFilter	theFilter	=(IAAxisFilter)_theFilters[aFilterIndex];
			return theFilter.Value_1;
		}
		public double Filter1Val2
		{
			get
			{
				return this.FilterVal2(1);
			}
		}
		public double Filter2Val2
		{
			get
			{
				return this.FilterVal2(2);

			}
		}
		internal double FilterVal2(int aFilterIndex)
		{
			IAAxisFilter	theFilter	=(IAAxisFilter)_theFilters[aFilterIndex];
			return theFilter.Value_2;
		}
		public IAMemberSet SortTuple
		{
			get
			{
				return _theSorter.MemberSet;
			}
		}
		public global::IAEngine.IAEngineEnum.IASortTypeConstants SortType
		{
			get
			{
				return _theSorter.SortType;
			}
		}
		private bool	IsSorting(out string sort_mdx)
		{
			return _theSorter.IsSorting(out sort_mdx);
		}
		internal IAAxisFilters	_Filters
		{
			get
			{
				return _theFilters;
			}
		}
		internal bool	CollectCalcDepends(ArrayList a)
		{
            return DimSelections.CollectCalcDepends(a);
		}
		internal void	Generate_Set_MDX(IAEngineMDXGenerator m)
		{
			DimSelections.Generate_Set_MDX(m);
		}
		/// <summary>
		/// A tuple collection is written as tuples. Otherwise the plain set is written only when
		/// m.MDX_CrossJoin() returns false.
		/// </summary>
		internal void	Generate_SetTuplePart_MDX(IAEngineMDXGenerator	m)
		{
			if(DimSelections.IsTupleCollection)
			{
				DimSelections.Generate_Tuple_MDX(m);
			}
			else
			{
				if(!m.MDX_CrossJoin())
				{
					DimSelections.Generate_Set_MDX(m);
				}
			}
		}
		/// <summary>
		/// Builds ORDER(DISTINCT({set}), sortTuple, sortStuff). Filters write the inner set when
		/// their Generate_MDX returns true; otherwise the set or tuple part is written. The
		/// Distinct flag is passed to the closing of the DISTINCT clause. Without sorting, the
		/// ORDER clause is passed to _clause_abort instead of being closed.
		/// </summary>
		internal void	Generate_Axis_SetClause_MDX(IAEngineMDXGenerator m)
		{
			string	sortStuff;

			if(m.M._clause_start("ORDER", "(", ")", ","))
			{
				if(m.M._clause_start("DISTINCT", "(", ")"))
				{
					if(m.M._clause_start(null, "{", "}"))
					{
						if(!_Filters.Generate_MDX(m))
						{
							Generate_SetTuplePart_MDX(m);
						}
						m.M._clause_end();
					}
					m.M._clause_end(false, Distinct);
				}
				m.M._list_item();
				if(IsSorting(out sortStuff))
				{
					SortTuple.Generate_Tuple_MDX(m);
					m.M._list_item();
					m.M._list_item(sortStuff);
					m.M._clause_end();
				}
				else
				{
					m.M._clause_abort();
				}
			}
		}
		internal void	Generate_X_Join(IAEngineMDXGenerator	m)
		{
			DimSelections.Generate_X_Join(m);
		}
		internal void	Generate_SubtotalSpec_MDX(IAEngineMDXGenerator m)
		{
			DimSelections.Generate_SubtotalSpec_MDX(m);
		}
		internal void	Generate_AsTuples_MDX(IAEngineMDXGenerator m)
		{
			DimSelections.Generate_AsTuples_MDX(m);
		}
		internal void Generate_OtherAxesTuples_MDX(IAEngineMDXGenerator m)
		{
			DimSelections.Generate_OtherAxesTuples_MDX(m);
		}
		internal void	Generate_AggregateFilter_MDX(IAEngineMDXGenerator m)
		{
			DimSelections.Generate_AggregateFilter_MDX(m);
		}
		internal void	Generate_SliceSet_MDX(IAEngineMDXGenerator m)
		{
			DimSelections.Generate_SliceSet_MDX(m);
		}
		internal void	Generate_CalcDependsSet_MDX(IAEngineMDXGenerator m)
		{
			DimSelections.Generate_CalcDependsSet_MDX(m);
		}
		internal bool	Query_ThisAxis_Subtotal(string	aDimName)
		{
			return DimSelections.Query_ThisAxis_Subtotal(aDimName);
		}
		internal bool	Query_IsTupleCollection()
		{
			return DimSelections.IsTupleCollection;
		}
		internal int	Query_MultipleDimensions()
		{
			return DimSelections.IsMultipleDimensions;
		}
		/// <summary>
		/// When asymmetric MDX is in use, only the first selection's member set is checked for
		/// calcs.
		/// </summary>
		internal bool	Query_DimensionsHaveCalcs()
		{
			if (isAsymetricMDXinUse())
			{
				return DimSelections[0].DimensionMemberSetHasCalcs();
			}
			else
			{
				return DimSelections.DimensionsHaveCalcs;
			}
		}
		internal bool Query_DimensionsHaveOps()
		{
			return DimSelections.DimensionsHaveOps;
		}
		/// <summary>
		/// Reads selection 0, so the axis needs at least one selection.
		/// </summary>
		internal string	Query_AxisDimension_CalcName()
		{
			return _theDimSelections[0].Hierarchy.NameForCalc;	//Primary Member selected on given axis
		}
		/// <summary>
		/// Acts only on the column and row axes, and only when they have no selections. The column
		/// axis first takes the measures default hierarchy if [MEASURES] is on no axis. Otherwise
		/// it takes, from the first dimension that allows it, the default hierarchy or else the
		/// first hierarchy not selected on any axis. Example: if dimension A is fully used and
		/// dimension B's default hierarchy is free, the axis gets B's default hierarchy.
		/// </summary>
		internal void	_prepareAxis()
		{
			IADimSelection			theDimSelection;

			switch(this.AxisConstant)
			{
				case global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_COLUMNS:
					if(this._theDimSelections.Count == 0)
					{
						if(((IAAxes)this.Parent).FindDimensionInAxes("[MEASURES]") == global::IAEngine.IAEngineEnum.IAAxisConstants.NO_AXIS)
						{
							IADimensions		theDimensions = (IADimensions)myDimensions;
							IAHierarchy			theHierarchy = theDimensions["MEASURES"].DefaultHierarchy;

							theDimSelection = this._theDimSelections.AddDimension(theHierarchy);
							theDimSelection.isInQuery = true;
						}
						else
						{
							IADimensions		theDimensions = (IADimensions)myDimensions;
							foreach(IADimension theDimension in theDimensions)
							{
								// The loop stops once a selection has been added; the same test
								// after the add stops the inner hierarchy search from running.
								if(this._theDimSelections.Count > 0)
									break;
								if(((IAAxes)this.Parent).FindDimSelectionInAxes(theDimension.DefaultHierarchy.Name) == global::IAEngine.IAEngineEnum.IAAxisConstants.NO_AXIS)
								{
									theDimSelection = this._theDimSelections.AddDimension(theDimension.DefaultHierarchy);
									theDimSelection.isInQuery = true;
								}
								if(this._theDimSelections.Count > 0)
									break;
								// This is the fallback position for CLIENT-SIDE CALCs!
								foreach(IAHierarchy	theHierarchy in theDimension.Hierarchies)
								
								{
									if(((IAAxes)this.Parent).FindDimSelectionInAxes(theHierarchy.Name) == global::IAEngine.IAEngineEnum.IAAxisConstants.NO_AXIS)
									{
										theDimSelection = this._theDimSelections.AddDimension(theHierarchy);
										theDimSelection.isInQuery = true;
										break;
									}
								}
							}

							// This break leaves the switch, so the second pass runs only if the
							// first pass added nothing.
							if(this._theDimSelections.Count > 0)
								break;
							// This is the fallback position for CLIENT-SIDE CALCs!
							foreach(IADimension theDimension in theDimensions)
							{
								if(this._theDimSelections.Count > 0)
									break;

								if(((IAAxes)this.Parent).FindDimSelectionInAxes(theDimension.DefaultHierarchy.Name) == global::IAEngine.IAEngineEnum.IAAxisConstants.NO_AXIS)
								{
									theDimSelection = this._theDimSelections.AddDimension(theDimension.DefaultHierarchy);
									theDimSelection.isInQuery = true;
								}
								if(this._theDimSelections.Count > 0)
									break;
								// This is the fallback position for CLIENT-SIDE CALCs!
								foreach(IAHierarchy	theHierarchy in theDimension.Hierarchies)
								
								{
									if(((IAAxes)this.Parent).FindHierarchyInAxes(theHierarchy.Name) == global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER)
									{
										IADimSelections		theFilterSelections =
											((IAAxes)this.myAxes)[global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER].DimSelections;
										IADimSelection		foundDimSelection	= theFilterSelections[theHierarchy.UniqueName];

										theFilterSelections.Remove(foundDimSelection);
										this._theDimSelections.AddDimSelection(foundDimSelection);
										foundDimSelection.isInQuery = true;
										break;
									}
								}
							}
						}
					}
					break;
				case global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS:
					// The row axis uses the same two passes as the column axis, without the
					// measures step.
					if(this._theDimSelections.Count == 0)
					{
						IADimensions		theDimensions = (IADimensions)myDimensions;
						foreach(IADimension theDimension in theDimensions)
						{
							if(this._theDimSelections.Count > 0)
								break;
							if(((IAAxes)this.Parent).FindDimSelectionInAxes(theDimension.DefaultHierarchy.Name) == global::IAEngine.IAEngineEnum.IAAxisConstants.NO_AXIS)
							{
								theDimSelection = this._theDimSelections.AddDimension(theDimension.DefaultHierarchy);
								theDimSelection.isInQuery = true;
							}
							if(this._theDimSelections.Count > 0)
								break;
							// This is the fallback position for CLIENT-SIDE CALCs!
							foreach(IAHierarchy	theHierarchy in theDimension.Hierarchies)

							{
								if(((IAAxes)this.Parent).FindDimSelectionInAxes(theHierarchy.Name) == global::IAEngine.IAEngineEnum.IAAxisConstants.NO_AXIS)
								{
									theDimSelection = this._theDimSelections.AddDimension(theHierarchy);
									theDimSelection.isInQuery = true;
									break;
								}
							}
						}

						if(this._theDimSelections.Count > 0)
							break;
							// This is the fallback position for CLIENT-SIDE CALCs!
						foreach(IADimension theDimension in	theDimensions)
						{
							if(this._theDimSelections.Count > 0)
								break;

							if(((IAAxes)this.Parent).FindDimSelectionInAxes(theDimension.DefaultHierarchy.Name) == global::IAEngine.IAEngineEnum.IAAxisConstants.NO_AXIS)
							{
								theDimSelection = this._theDimSelections.AddDimension(theDimension.DefaultHierarchy);
								theDimSelection.isInQuery = true;
							}
							if(this._theDimSelections.Count > 0)
								break;
							// This is the fallback position for CLIENT-SIDE CALCs!
							foreach(IAHierarchy	theHierarchy in theDimension.Hierarchies)

							{
								if(((IAAxes)this.Parent).FindHierarchyInAxes(theHierarchy.Name) == global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER)
								{
									IADimSelections		theFilterSelections =
										((IAAxes)this.myAxes)[global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER].DimSelections;
									IADimSelection		foundDimSelection	= theFilterSelections[theHierarchy.UniqueName];

									theFilterSelections.Remove(foundDimSelection);
									this._theDimSelections.AddDimSelection(foundDimSelection);
									foundDimSelection.isInQuery = true;
									break;
								}
							}
						}
					}
					break;
			}
		}

		/// <summary>
		/// Column and row axes get nothing added here. Any other axis, such as the filter axis,
		/// gets every hierarchy of every dimension that is on no axis; only a dimension's default
		/// hierarchy is marked isInQuery. The reduction and the allPerform call then run for every
		/// axis type.
		/// </summary>
		internal void	_prepareForExecute()
		{
			IADimSelection			theDimSelection;

			// Assure Axes have enough dimensions!
			switch(this.AxisConstant)
			{	
				case global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_COLUMNS:
					break;

				case global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS:
					break;
					
				default:
					IADimensions		theDims = (IADimensions)myDimensions;

					foreach(IADimension theDim in theDims)
					{
						for(int	i=0 ; i < theDim.Hierarchies.Count ; i++)
						{
							global::IAEngine.IAEngineEnum.IAAxisConstants theAxisPosition = ((IAAxes)myAxes).FindHierarchyInAxes(theDim.Hierarchies[i].Name);
							if(theAxisPosition == global::IAEngine.IAEngineEnum.IAAxisConstants.NO_AXIS)
							{
								theDimSelection = this._theDimSelections.AddDimension(theDim.Hierarchies[i]);
								if(theDim.DefaultHierarchyName == theDimSelection.Hierarchy.Name)
								{
									theDimSelection.isInQuery = true;
								}
								else
								{
									theDimSelection.isInQuery = false;
								}
							}
						}
					}
					break;
			}
			// Runs after the additions, so newly added selections are included.
			this._theDimSelections.ReduceToFirstMemberIfNeeded();
			this._theDimSelections.allPerform("_prepareForExecute");
		}

		/// <summary>
		/// Returns the axis itself, which base-class code reads as the owning axis.
		/// </summary>
		internal override object	myAxis
		{
			get
			{
				return this;

			}
		}
		internal override global::IAEngine.IAEngineEnum.IAAxisConstants	onAxis
		{
			get
			{
				return _onAxis;
			}
		}
		/// <summary>
		/// Only a true forceIt discards the selections; filters and sorter are kept.
		/// </summary>
		internal	void	_postExecuteUpdate(bool	forceIt)
		{
			if(forceIt)
			{
				_theDimSelections	= new IADimSelections(this);
			}
		}

		/// <summary>
		/// The attribute order (Distinct, NonEmpty, NonEmptyX, DrillMode, then selections, filters,
		/// sorter) is the order _xmlload expects. _xmlload starts at Distinct and does not read the
		/// Axis node itself.
		/// </summary>
		internal	void	_xmlsave(IAXmlWriter _xmlw)
		{
			_xmlw._node("Axis", "axisname", _onAxis.ToString());
			_xmlw._attr("Distinct", "is", Distinct.ToString());
			_xmlw._attr("NonEmpty", "is", NonEmpty.ToString());
			_xmlw._attr("NonEmptyX", "is", NonEmptyCrossJoin.ToString());
			_xmlw._attr("DrillMode", "is", Convert.ToString((int)_drillOnMode));

			_theDimSelections._xmlsave(_xmlw);
			_theFilters._xmlsave(_xmlw);
			_theSorter._xmlsave(_xmlw);
			_xmlw._end();
		}
		/// <summary>
		/// If Distinct or NonEmpty is missing, the method returns and leaves everything else as it
		/// was. NonEmptyX defaults to false and DrillMode keeps the current mode when absent.
		/// Distinct and NonEmpty are set through their properties, so a changed value triggers
		/// _onSelectChange.
		/// </summary>
		internal	void	_xmlload(IAXmlReader _xmlr, IAErrorBlock _errors)
		{
			string	flag;

			if(!_xmlr._match("Distinct", "is", out flag))
				return;
			Distinct	= Convert.ToBoolean(flag);

			if(!_xmlr._match("NonEmpty", "is", out flag))
				return;
			NonEmpty	= Convert.ToBoolean(flag);

			NonEmptyCrossJoin	= (_xmlr._match("NonEmptyX", "is", out flag))?Convert.ToBoolean(flag):false;

			_drillOnMode		= (_xmlr._match("DrillMode", "is", out flag))
									? (DrillOnMode)Convert.ToInt32(flag)
									: _drillOnMode;

			// Fresh selections and filters are created before loading. The sorter is not
			// recreated; it loads into the existing instance.
			_theDimSelections	= new IADimSelections(this);
			_theFilters			= new IAAxisFilters(this);
			_theDimSelections._xmlload(_xmlr, _errors);

			_theFilters._xmlload(_xmlr, _errors);
			_theSorter._xmlload(_xmlr, _errors);
		}
		/// <summary>
		/// Passes this axis along so the axes collection knows which axis the change came from.
		/// </summary>
		internal	void		DimSelectionHasChanged(IADimension	aDimension, object hint)
		{
			((IAAxes)this.myAxes).DimSelectionHasChanged(aDimension, this, hint);
		}
		/// <summary>
		/// Checks the opposite axis: rows look at columns, and every other axis looks at rows.
		/// Returns true if either filter tuple or the sort tuple there contains the calc member.
		/// </summary>
		public	bool isCalcOnFilterOrSort(IACalcMember calcMember)
		{
			IAAxis	otherAxis;
			if(this.AxisConstant == global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS)
			{
				otherAxis = ((IAAxes)this.myAxes)[global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_COLUMNS];
			}
			else
			{
				otherAxis = ((IAAxes)this.myAxes)[global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_ROWS];
			}

			if(otherAxis == null)
			{
				return false;
			}
			if(otherAxis.Filter1Tuple != null)
			{
				if(otherAxis.Filter1Tuple.Contains(calcMember))
				{
					return true;
				}
			}
			if(otherAxis.Filter2Tuple != null)
			{
				if(otherAxis.Filter2Tuple.Contains(calcMember))
				{
					return true;
				}
			}

			if(otherAxis.SortTuple != null)
			{
				if(otherAxis.SortTuple.Contains(calcMember))
				{
					return true;
				}
			}
			return false;
		}
		/// <summary>
		/// The filter axis is never asymmetric. Otherwise the result is true only when selection 0
		/// holds a tuple with content and no later selection does. Example: [tuple with content,
		/// plain set] gives true; [tuple with content, tuple with content] gives false.
		/// DimSelections[0] requires at least one selection.
		/// </summary>
		public	bool isAsymetricMDXinUse()
		{
			bool isTupleSelectedOnAxis = false;
			bool isValidSelectionOnOthers = true;

			if (AxisConstant == global::IAEngine.IAEngineEnum.IAAxisConstants.AXIS_FILTER)
			{
				return false;
			}

				IADimSelection theDimSelection = DimSelections[0];

				if (theDimSelection.MemberSet.IsTuple() && theDimSelection.MemberSet.HasContent)
				{
					isTupleSelectedOnAxis = true;
				}
				if (DimSelections.Count > 1)
				{
					for (int j = 1; j < DimSelections.Count; j++)
					{
						IADimSelection otherDimSelection = DimSelections[j];
						if (otherDimSelection.MemberSet.IsTuple() && otherDimSelection.MemberSet.HasContent)
						{
							isValidSelectionOnOthers = false;
							break;
						}
					}
				}
				if (isTupleSelectedOnAxis && isValidSelectionOnOthers)
				{
					return true;
				}
			return false;
		}

		/// <summary>
		/// Used to set the memberset of the axis.
		/// Each arraylist item is made up of a membersets made of different dimensions with the size of deimensions = number of of items in the arraylist.
		/// </summary>
		/// <param name="asymetricMemberset"></param>
		public void SetAsymetricMDX(List<IAMemberSet> asymetricMemberset)
		{
			foreach (IADimSelection theDimSelection in this.DimSelections)
			{
				IAMemberSet memberset = this.Session.CreateMemberSet();
				memberset.Tuple = true;
				theDimSelection.MemberSet = memberset;
			}
				asymetricMemberset.ForEach(DimSelections[0].AddTuple);
		}
	}
}
