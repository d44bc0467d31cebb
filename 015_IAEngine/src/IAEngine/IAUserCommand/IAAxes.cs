/*
 * Keeps the filter, column and row axes of one command together and moves dimension selections
 * between them. A move takes a selection out of its current axis, inserts it into the target axis,
 * re-parents it and then notifies the owning command through DimensionDidMove. If that
 * notification fails, the failure is reported rather than thrown. The lookups scan the axes in
 * collection order and stop at the first name match. Before execution, _prepareForExecute prepares
 * each axis, requires rows and columns to be non-empty and gathers calculation dependencies into
 * _calcDepends, which the Query_ methods read afterwards.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using IAEngine.IAUserSession;
using IAEngine.IAEngineEnum;
using IAEngine.IAEngineMDX;



namespace IAEngine.IAUserCommand
{
	[ClassInterface (ClassInterfaceType.AutoDual)]
	[ComVisible (true)]
    ///<exclude/>
	public class IAAxes : IARootCollection , IIAAxes, IIARootCollection
	{
		// constructors/destructor
		public IAAxes() : this((IARoot) null) { }
		/// <summary>
		/// Adds the three axes, filter, columns and rows, that the indexer and the other methods
		/// look up; nothing in this class adds or removes an axis later.
		/// </summary>
		public IAAxes(IARoot sender) : base(sender) 
		{
			AddItem = new IAAxis(this,IAAxisConstants.AXIS_FILTER);
			AddItem = new IAAxis(this,IAAxisConstants.AXIS_COLUMNS);
			AddItem = new IAAxis(this,IAAxisConstants.AXIS_ROWS);
		}
		// properties
	
		public IAAxis this[IAAxisConstants index] { get { return (IAAxis) _get_this((int)index); } } 
	
		// methods
		internal void MakeValid(IAErrorBlock _errors) 
		{
			// Each axis runs its own MakeValid with the same error block, so problems from all
			// axes collect in one place.
			allPerform("MakeValid", new object[] {_errors});
		}
		/// <summary>
		/// Moves the existing selection object to position anIndex on toAxis. An unknown toAxis
		/// returns with nothing changed. A failing move event is reported through IAReport after
		/// the move has already been made.
		/// </summary>
		public void MoveDimSelection(IADimSelection aDimSelection, IAAxisConstants toAxis, int anIndex)
		{
			IAAxis theNewAxis = (IAAxis)_get_this((int)toAxis);
			if (theNewAxis == null) return;
			IAAxis theOldAxis = aDimSelection.Axis;
			theOldAxis.DimSelections.Remove(aDimSelection);
			theNewAxis.DimSelections.Insert(anIndex,aDimSelection);
			aDimSelection.AdoptMe(theNewAxis.DimSelections);
			try
			{
				((IACommand)myCommand).DimensionDidMove(aDimSelection.Name,theOldAxis.AxisConstant,toAxis);
			}
			catch (Exception ex)
			{
				IAReport.__e(new object[] {ex,this,IAExceptionCodes.IA_TXT_EX_AXESMOVE , "AXES - MoveDimension","Fails to publish event", true});
			}
		}
		/// <summary>
		/// Works from a name. If some axis already holds a selection of that name, that selection
		/// is moved. Otherwise a new selection is built from the hierarchy of that name, and an
		/// unknown name throws IAException. Unlike MoveDimSelection, it ends by calling
		/// _onSelectChange.
		/// </summary>
		public void MoveDimension(string aDimName, IAAxisConstants toAxis, int anIndex)
		{
			IAAxis theNewAxis = (IAAxis)_get_this((int)toAxis);
			if (theNewAxis == null) return;
			IAAxisConstants fromAxis = IAAxisConstants.NO_AXIS;
			// fromAxis stays NO_AXIS when no axis holds the name, and that is the value the move
			// event receives for a newly added dimension.
			fromAxis = FindDimSelectionInAxes(aDimName);
			if (fromAxis != IAAxisConstants.NO_AXIS) 
			{
				IAAxis theOldAxis = ((IAAxis)_get_this((int)fromAxis));
				IADimSelections theOldDimselections = theOldAxis.DimSelections;
				IADimSelection theDimSelection = theOldDimselections[aDimName];
				theOldDimselections.Remove(theDimSelection);
				IADimSelections d = ((IAAxis)_get_this((int)toAxis)).DimSelections;
				d.Insert(anIndex,theDimSelection);
				theDimSelection.AdoptMe(d);
			} 
			else 
			{
				IADimSelections d = ((IAAxis)_get_this((int)toAxis)).DimSelections;
				IAHierarchy aHierarchy = ((IADimensions)myDimensions).FindHierarchyByName(aDimName);
				if (aHierarchy == null)
					throw new IAException(new object[] {null, this, IAExceptionCodes.IA_TXT_ERR_BADDIMNAME , "IAAxes - MoveDimension", "Dimension not found"}, "Dimension (given by name) not found in this cube to move to an axis");
				else d.Insert(anIndex,new IADimSelection(d,aHierarchy));
			}
			try
			{
				((IACommand)myCommand).DimensionDidMove(aDimName,fromAxis,toAxis);
			}
			catch (Exception ex)
			{
				IAReport.__e(new object[] {ex,this,IAExceptionCodes.IA_TXT_EX_AXESMOVE , "AXES - MoveDimension","Fails to publish event", true});
			}
			_onSelectChange();
		}
		// This method receive the name of a dimension and simply returns the Axis where this dimension is selected or NO_AXIS 
		// if this dimension is not selected for any axis.
		public IAAxisConstants FindDimensionInAxes(string aDimName)
		{
			foreach (IAAxis theAxis in this)
			{
				IADimSelections theDimSelections = theAxis.DimSelections;
				foreach (IADimSelection dimselection in theDimSelections)
					if (dimselection.Dimension.IsNamed(aDimName)) return theAxis.AxisConstant;
			}
			return IAAxisConstants.NO_AXIS;
		}
		/// <summary>
		/// Unlike FindDimensionInAxes, it keeps scanning after a match. An axis holding two
		/// selections of one dimension therefore appears twice, e.g. {AXIS_ROWS, AXIS_ROWS}, and no
		/// match gives an empty array.
		/// </summary>
		public IAAxisConstants[] FindDimensionsInAxes(string aDimName)
		{
            System.Collections.ArrayList retArray = new System.Collections.ArrayList();
			foreach (IAAxis theAxis in this)
			{
				IADimSelections theDimSelections = theAxis.DimSelections;
				foreach (IADimSelection dimselection in theDimSelections)
					if (dimselection.Dimension.IsNamed(aDimName)) retArray.Add(theAxis.AxisConstant);
			}
			return (IAAxisConstants[])retArray.ToArray(typeof(IAAxisConstants));
		}
		public IAAxisConstants FindHierarchyInAxes(string aHierarchyName)
		{
			foreach (IAAxis theAxis in this)
			{
				IADimSelections theDimSelections = theAxis.DimSelections;
				foreach (IADimSelection dimselection in theDimSelections)
					if (dimselection.IsNamed(aHierarchyName)) return theAxis.AxisConstant;
			}
			return IAAxisConstants.NO_AXIS;
		}
		// This method receive the name of a dimension or a hierarchy and simply returns the Axis where the first occurrence of this dimSelection is or NO_AXIS 
		// if this dimension / hierarchy is not selected for any axis.
		public IAAxisConstants FindDimSelectionInAxes(string aName)
		{
			foreach (IAAxis theAxis in this)
			{
				IADimSelections theDimSelections = theAxis.DimSelections;
				foreach (IADimSelection dimselection in theDimSelections)
					if (dimselection.IsNamed(aName)) return theAxis.AxisConstant;
			}
			return IAAxisConstants.NO_AXIS;
		}
		// This one is for calculations
		internal bool Query_DoesCalcDepend()
		{
			// False both before any collection and when _prepareForExecute set the list to null
			// because an axis failed to collect.
			return ((_calcDepends != null) && (_calcDepends.Count > 0));
		}

		internal void Generate_CalcDependsSet_MDX(IAEngineMDXGenerator m)
		{
			this[IAAxisConstants.AXIS_ROWS].Generate_CalcDependsSet_MDX(m);
			this[IAAxisConstants.AXIS_COLUMNS].Generate_CalcDependsSet_MDX(m);
			this[IAAxisConstants.AXIS_FILTER].Generate_CalcDependsSet_MDX(m);
		}
		internal bool Query_CanResolveCalcs()
		{
			// A subtotal on rows or columns rules out resolving calculations, whatever
			// dependencies were collected; the filter axis is not checked.
			if (this[IAAxisConstants.AXIS_ROWS].Query_ThisAxis_Subtotal(null)) return false;
			if (this[IAAxisConstants.AXIS_COLUMNS].Query_ThisAxis_Subtotal(null)) return false;
			return this.Query_DoesCalcDepend();
		}
		internal void Generate_SubtotalSpec_MDX(IAEngineMDXGenerator m)
		{
			this[IAAxisConstants.AXIS_ROWS].Generate_SubtotalSpec_MDX(m);
			this[IAAxisConstants.AXIS_COLUMNS].Generate_SubtotalSpec_MDX(m);
		}
		internal void Generate_OtherAxesTuples_MDX(IAEngineMDXGenerator m , IAAxisConstants aAxis)		
		{
			this[aAxis].Generate_OtherAxesTuples_MDX(m);
		}
		internal void _prepareForExecute()
		{
			// _prepareAxis runs on every axis before the emptiness check, and _prepareForExecute
			// only after the check passes, so a grid without rows or columns throws before any
			// axis prepares for execution.
			allPerform("_prepareAxis", new object[0]);
			IADimSelections r = ((IAAxis)_get_this((int)IAAxisConstants.AXIS_ROWS)).DimSelections;
			IADimSelections c = ((IAAxis)_get_this((int)IAAxisConstants.AXIS_COLUMNS)).DimSelections;
			if (r.Count == 0 || c.Count == 0)
			{
				//kludge to assure that error is raised and we don't go any further...
				throw new IAException(new object[] {null, this, IAExceptionCodes.IA_TXT_ERR_BADAXIS , "IAAxis - pre execute", "Checking grid structure"}, "No Row or Column Dimension available");
			}
			allPerform("_prepareForExecute", new object[0]);
			// calculation specific...
			_calcDepends = new ArrayList();
			// The list is rebuilt on every call. The first axis that cannot collect sets it to
			// null, and the remaining axes are skipped.
			foreach (IAAxis theAxis in this)
			{
				if (!theAxis.CollectCalcDepends(_calcDepends))
				{
					_calcDepends = null;
					break; // don't blow on second axis if first blowed..
				}
			}
		}
		internal void _xmlsave(IAXmlWriter _xmlw)
		{
			_xmlw._node("Axes");
			allPerform("_xmlsave",new object[] {_xmlw});
			_xmlw._end();
		}
		internal void _xmlload(IAXmlReader _xmlr, IAErrorBlock _errors)
		{
			_xmlr._match("Axes");
			string _s;
			// Each Axis element names its axis by enum name, which is mapped onto the existing
			// axis so that axis loads itself. A name outside IAAxisConstants makes Enum.Parse
			// throw ArgumentException.
			while (_xmlr._match("Axis", "axisname", out _s))
			{
				this[(IAAxisConstants)Enum.Parse(typeof(IAAxisConstants),_s)]._xmlload(_xmlr,_errors);
			}
		}
		internal override IAAxes myAxes { get { return this; } }
		internal void DimSelectionHasChanged(IADimension aDimension, IAAxis onAxis, object hint)
		{
			// Any exception from the command is reported through IAReport instead of reaching the
			// caller.
			try
			{
				((IACommand)myCommand).DimSelectionDidChange(onAxis,aDimension,hint);
			}
			catch (Exception ex)
			{
				IAReport.__e(new object[] {ex,this,IAExceptionCodes.IA_TXT_EX_AXESCHANGE , "AXES - DimSelectionChanged","Fails to publish event",true});
			}
		}
		// attributes
		#region private area
		private ArrayList _calcDepends = null;
		#endregion
	}
}
