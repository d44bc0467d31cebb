using System.Runtime.InteropServices;
using IAEngine;
using IAEngine.IAEngineEnum;
using IAEngine.IAUserSession;

namespace IAEngine.IAUserCommand
{
	/// <summary>
	/// The IACommand object creates the axes when Execute is called.  Each axis describes the 
	/// dimension levels used to qualify the data of the cube for particular combination of member 
	/// values.
	/// </summary>
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	public interface IIAAxis : IIARoot
	{		
		/// <summary>
		/// Axes exist only after the command has been executed; they are created by Execute.
		/// </summary>
		IACommand Command{get;}
		IADimSelections DimSelections{get;}

		IAAxisConstants AxisConstant{get;set;}

		#region Filters

		/// <summary>
		/// The hint parameter on the setters is passed through to the engine, and its meaning is
		/// not fixed by this contract.
		/// </summary>
		void SetNonEmpty(bool isNonEmpty, object hint);
		bool NonEmpty{get;}

		///<summary>
		/// sets Filter Info on the command for the axis
		/// Note.  In the Ticker Model, there is a host of weird interactions between
		/// First and Second filters so that this behaviour is difficult to reason about:
		/// Sequences of ones, zeroes, or alternating zero and one do not make sense.  The
		/// XML file will set defaults, but users should take care to ensure that
		/// the first filter is defined.  The second filter must be removed prior
		/// to work on the first filter.
		/// The only way you can get something out of the second filter is if you
		/// specify TopCount the first time.  So we would expect this...
		/// But this is a weird use of the second filter.  If you use any other filtering, 
		/// you clobber the first filter and get an error or no action at all.
		///</summary>
		void SetFilter1Info(IAFilterTypeConstants aFilterType, bool aEliminateFlag, double val1, double val2,
			IAMemberSet aTuple, object hint);
		/// <summary>
		/// Clear the second filter before changing the first one; only a first filter of type
		/// TOPCOUNT gives the second filter any effect.
		/// </summary>
		void SetFilter2Info(IAFilterTypeConstants aFilterType, bool aEliminateFlag, double val1, double val2,
			IAMemberSet aTuple, object hint);
		void GetFilter1Info(out IAFilterTypeConstants aFilterType, out bool aEliminateFlag, out double val1, out double val2,
			out IAMemberSet aTuple);
		void GetFilter2Info(out IAFilterTypeConstants aFilterType, out bool aEliminateFlag, out double val1, out double val2,
			out IAMemberSet aTuple);
		bool Filter1Eliminate{get;}
		bool Filter2Eliminate{get;}
		IAMemberSet Filter1Tuple{get;}
		IAMemberSet Filter2Tuple{get;}
		IAFilterTypeConstants Filter1Type{get;}
		IAFilterTypeConstants Filter2Type{get;}
		/// <summary>
		/// Only Filter1Val1 and Filter2Val2 are exposed as properties; use GetFilter1Info or
		/// GetFilter2Info to read both values of a filter.
		/// </summary>
		double Filter1Val1{get;}
		double Filter2Val2{get;}


		/// <summary>
		/// add DISTINCT to queries on this axis
		/// </summary>
		bool Distinct{get;set;}

		#endregion
		#region Sorting
		/// <summary>
        /// For both asc and desc, which are based on the given tuple, the top level within each
        /// dimension is sorted. If a set is specified as the second argument to 
        /// ORDER, the set is sorted by each dimension. If c1s is an aggregation, 
        /// the dimension member with the greatest aggregate value is listed last 
        /// for Asc and first for Desc.
        /// </summary>
		void GetSortInfo(out IASortTypeConstants aSortType, out IAMemberSet aSortTuple);
		IAMemberSet SortTuple{get;}
		IASortTypeConstants SortType{get;}
		#endregion
	}
}
