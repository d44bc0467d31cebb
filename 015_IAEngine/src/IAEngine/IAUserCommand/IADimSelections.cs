using System;
using System.Collections;
using System.Runtime.InteropServices;
using IAEngine.IAEngineEnum;
using IAEngine.IAEngineMDX;
using IAEngine.IAUserSession;

namespace IAEngine.IAUserCommand
{
	/// <summary>
	/// The dimension selections of one axis, in axis order. The MDX parts of the axis are those
	/// of the selections that are in the query: one selection gives its set, several are
	/// crossjoined in order.
	/// </summary>
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IADimSelections : IARootCollection, IIARootCollection
	{
		public IADimSelections() : base(null) { }

		public IADimSelections(IAAxis sender) : base(sender) { }

		/// <summary>
		/// By position, or by name; a name that no selection bears is taken as the unique name of
		/// a selection or of its dimension, as callers write it ("[Year]").
		/// </summary>
		public IADimSelection this[object index]
		{
			get
			{
				IADimSelection found = (IADimSelection)_get_this(index);
				if (found == null && index is string)
					foreach (IADimSelection s in this)
						if (string.Equals(s.UniqueName, (string)index, StringComparison.OrdinalIgnoreCase)
							|| string.Equals(s.Dimension.UniqueName, (string)index, StringComparison.OrdinalIgnoreCase))
							return s;
				return found;
			}
		}

		/// <summary>
		/// The selections that take part in the query, in axis order.
		/// </summary>
		internal ArrayList InQuery
		{
			get
			{
				ArrayList l = new ArrayList();
				foreach (IADimSelection s in this)
					if (s.isInQuery)
						l.Add(s);
				return l;
			}
		}

		#region adding and removing

		public IADimSelection AddDimension(IAHierarchy aHierarchy)
		{
			IADimSelection s = new IADimSelection(this, aHierarchy);
			Add(s);
			return s;
		}

		public void AddDimSelection(IADimSelection aDimSelection)
		{
			Add(aDimSelection);
			aDimSelection.AdoptMe(this);
		}

		/// <summary>
		/// An index outside the list appends.
		/// </summary>
		public void Insert(int anIndex, IADimSelection aDimSelection)
		{
			if (anIndex < 0 || anIndex > BaseCount)
				List.Add(aDimSelection);
			else
				List.Insert(anIndex, aDimSelection);
		}

		public void Remove(IADimSelection aDimSelection)
		{
			RemoveThis(aDimSelection);
		}

		#endregion

		#region finding

		public int FindDimensionByName(string aDimName)
		{
			for (int i = 0; i < Count; i++)
				if (this[i].IsNamed(aDimName) || this[i].Dimension.IsNamed(aDimName))
					return i;
			return -1;
		}

		public int FindDimensionByType(IADimTypes aDimType)
		{
			for (int i = 0; i < Count; i++)
				if (this[i].Dimension.DimensionType == aDimType)
					return i;
			return -1;
		}

		public int FindMeasureDimension()
		{
			for (int i = 0; i < Count; i++)
				if (this[i].Dimension.MeasureType)
					return i;
			return -1;
		}

		#endregion

		#region drilling

		/// <summary>
		/// The selections of the member's dimension, or all of them when none matches.
		/// </summary>
		private ArrayList _selectionsFor(IARoot member)
		{
			ArrayList l = new ArrayList();
			string dim = member.myDimensionName;
			foreach (IADimSelection s in this)
				if (dim != null && s.Dimension.UniqueName == dim)
					l.Add(s);
			if (l.Count == 0)
				l.AddRange(List);
			return l;
		}

		public bool DrillOn(IARoot member, IAAxis.DrillOnMode drillmode)
		{
			foreach (IADimSelection s in _selectionsFor(member))
				if (s.CanDrillDownOn(member) && s.DrillOn(member, drillmode))
					return true;
			return false;
		}

		public bool CanDrillUpOn(IARoot member)
		{
			foreach (IADimSelection s in _selectionsFor(member))
				if (s.CanDrillUpOn(member))
					return true;
			return false;
		}

		public bool CanDrillDownOn(IARoot member)
		{
			foreach (IADimSelection s in _selectionsFor(member))
				if (s.CanDrillDownOn(member))
					return true;
			return false;
		}

		internal void DrillModeChange(IAAxis.DrillOnMode fromMode, IAAxis.DrillOnMode toMode)
		{
			foreach (IADimSelection s in this)
				s.DrillModeChange(fromMode, toMode);
		}

		#endregion

		#region state of the axis

		internal bool MakeValid(IAErrorBlock _errors)
		{
			bool valid = true;
			foreach (IADimSelection s in this)
				valid &= s.MakeValid(_errors);
			return valid;
		}

		public void ReduceToFirstMemberIfNeeded()
		{
			foreach (IADimSelection s in this)
				s.ReduceToFirstMemberIfNeeded();
		}

		/// <summary>
		/// How many selections the axis puts in the query.
		/// </summary>
		internal int IsMultipleDimensions
		{
			get { return InQuery.Count; }
		}

		internal bool DimensionsHaveCalcs
		{
			get
			{
				foreach (IADimSelection s in InQuery)
					if (s.DimensionHasCalcs)
						return true;
				return false;
			}
		}

		internal bool DimensionsHaveOps
		{
			get
			{
				foreach (IADimSelection s in InQuery)
					if (s.DimensionHasOps)
						return true;
				return false;
			}
		}

		/// <summary>
		/// True when the first selection in the query holds tuples rather than members.
		/// </summary>
		internal bool IsTupleCollection
		{
			get
			{
				ArrayList l = InQuery;
				if (l.Count == 0)
					return false;
				IAMemberSet ms = ((IADimSelection)l[0]).MemberSet;
				return ms != null && ms.IsTuple() && ms.HasContent;
			}
		}

		internal bool CollectCalcDepends(ArrayList a)
		{
			foreach (IADimSelection s in InQuery)
				if (!s.CollectCalcDepends(a))
					return false;
			return true;
		}

		/// <summary>
		/// True when a selection of that dimension (any, for null) carries a subtotal.
		/// </summary>
		internal bool Query_ThisAxis_Subtotal(string aDimName)
		{
			foreach (IADimSelection s in InQuery)
				if (s.SubtotalOn && (aDimName == null || s.IsNamed(aDimName) || s.Dimension.IsNamed(aDimName)))
					return true;
			return false;
		}

		public void DimSelectionHasChanged(IADimension aDimension, object hint)
		{
			((IAAxis)myAxis).DimSelectionHasChanged(aDimension, hint);
		}

		#endregion

		#region MDX

		internal void Generate_Set_MDX(IAEngineMDXGenerator m)
		{
			ArrayList l = InQuery;
			if (l.Count == 1)
				((IADimSelection)l[0]).Generate_Set_MDX(m);
			else
				Generate_X_Join(m);
		}

		/// <summary>
		/// CROSSJOIN(CROSSJOIN(s1, s2), s3) ... over the selections in the query.
		/// </summary>
		internal void Generate_X_Join(IAEngineMDXGenerator m)
		{
			ArrayList l = InQuery;
			if (l.Count == 0)
				return;
			for (int i = 1; i < l.Count; i++)
				m.M._clause_start("CROSSJOIN", "(", ")", ",");
			((IADimSelection)l[0]).Generate_Set_MDX(m);
			for (int i = 1; i < l.Count; i++)
			{
				m.M._list_item();
				((IADimSelection)l[i]).Generate_Set_MDX(m);
				m.M._list_item();
				m.M._clause_end();
			}
		}

		internal bool Generate_Tuple_MDX(IAEngineMDXGenerator m)
		{
			ArrayList l = InQuery;
			return l.Count > 0 && ((IADimSelection)l[0]).Generate_Tuple_MDX(m);
		}

		internal void Generate_AsTuples_MDX(IAEngineMDXGenerator m)
		{
			foreach (IADimSelection s in InQuery)
				s.Generate_Tuple_MDX(m);
		}

		/// <summary>
		/// The non-empty tests of the selections, all of which must hold.
		/// </summary>
		internal void Generate_OtherAxesTuples_MDX(IAEngineMDXGenerator m)
		{
			if (m.M._clause_start(null, "(", ")", " AND "))
			{
				foreach (IADimSelection s in InQuery)
				{
					s.Generate_OtherAxesTuples_MDX(m);
					m.M._list_item();
				}
				m.M._clause_end();
			}
		}

		internal void Generate_SubtotalSpec_MDX(IAEngineMDXGenerator m)
		{
			foreach (IADimSelection s in InQuery)
				s.Generate_SubtotalSpec_MDX(m);
		}

		internal void Generate_AggregateFilter_MDX(IAEngineMDXGenerator m)
		{
			foreach (IADimSelection s in InQuery)
				s.Generate_AggregateFilter_MDX(m);
		}

		internal void Generate_SliceSet_MDX(IAEngineMDXGenerator m)
		{
			foreach (IADimSelection s in InQuery)
				s.Generate_SliceSet_MDX(m);
		}

		internal void Generate_CalcDependsSet_MDX(IAEngineMDXGenerator m)
		{
			foreach (IADimSelection s in InQuery)
				s.Generate_CalcDependsSet_MDX(m);
		}

		#endregion

		#region XML

		internal void _xmlsave(IAXmlWriter _xmlw)
		{
			_xmlw._node("DimSelections");
			foreach (IADimSelection s in this)
				s._xmlsave(_xmlw);
			_xmlw._end();
		}

		/// <summary>
		/// A selection whose dimension the cube no longer has is reported and skipped.
		/// </summary>
		internal void _xmlload(IAXmlReader _xmlr, IAErrorBlock _errors)
		{
			string dimName;
			_xmlr._match("DimSelections");
			while (_xmlr._match("Dimension", "dimname", out dimName))
			{
				IADimension d = ((IADimensions)myDimensions).FindDimensionByName(dimName);
				if (d == null)
				{
					if (_errors != null)
						_errors.Add(IAExceptionCodes.IA_DIM_ERR_MISSING_MEM_DIMSEL, this);
					_xmlr._skip("Dimension");
					continue;
				}
				IADimSelection s = new IADimSelection(this, d);
				s._xmlload(_xmlr, _errors);
				Add(s);
			}
		}

		#endregion

		internal override object myDimSelections { get { return this; } }
	}
}
