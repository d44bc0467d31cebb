using System;
using System.Runtime.InteropServices;
using IAEngine;
using IAEngine.IAEngineMDX;
using IAEngine.IAEngineEnum;

namespace IAEngine.IAUserSession
{
	/// <summary>
	/// IAMeasure class.
	/// </summary>
	[ClassInterfaceAttribute(ClassInterfaceType.AutoDual),
	ComVisibleAttribute(true)]
	public class IAMeasure :IARoot, IIAMeasure
	{
		private IAMember	_theMember;
		private int _theMeasureAggregator;
		private int _theMeasureDataType;
		private int _theMeasureNumberPrecision;
		private int _theMeasureNumericScale;
		private string _theMeasureUnits;
		private string _theMeasureExpression;
		private string _theMeasureGroup;
		private string _theDisplayFolder;

		/// <summary>
		/// default
		/// </summary>
		public IAMeasure():base(null){}

		/// <summary>
		/// ctor with the properties of the measure taken from an array
		/// </summary>
		/// <param name="sender">the parent of the new measure</param>
		/// <param name="a">array of measure properties</param>
		public IAMeasure(IARoot sender, object[] a):base(sender, a)
		{
			// base(sender, a) has already filled the name fields from a, but the override of
			// UniqueName reads from _theMember, which is still null here. This line therefore
			// throws unless the lookup is changed to use the array value.
			_theMember = Session.LookupMember(base.UniqueName);
			// Entries 4 to 11 hold aggregator, data type, precision, scale, units, expression,
			// measure group and display folder, so the array needs at least 12 entries. Database
			// nulls become 0 or "".
			_theMeasureAggregator = Convert.IsDBNull(a[4]) ? 0 : Convert.ToInt32(a[4]); 
			_theMeasureDataType = Convert.IsDBNull(a[5]) ? 0 : Convert.ToInt32(a[5]); 
			_theMeasureNumberPrecision = Convert.IsDBNull(a[6]) ? 0 : Convert.ToInt32(a[6]); 
			_theMeasureNumericScale = Convert.IsDBNull(a[7]) ? 0 : Convert.ToInt32(a[7]); 
			_theMeasureUnits = Convert.IsDBNull(a[8]) ? "" : Convert.ToString(a[8]);
			// The expression is trimmed so that a whitespace-only expression counts as not
			// calculated.
			_theMeasureExpression = Convert.IsDBNull(a[9]) ? "" : Convert.ToString(a[9]).Trim();
			_theMeasureGroup = Convert.IsDBNull(a[10]) ? "" : Convert.ToString(a[10]);
			_theDisplayFolder = Convert.IsDBNull(a[11]) ? "" : Convert.ToString(a[11]);
		} //ctor


		/// <summary>
		/// ctor with member as core
		/// </summary>
		/// <param name="sender">the parent in the chain of the Depency Injection / Chain of Responsibility pattern.</param>
		/// <param name="aMember">the member the measure is built on</param>
		public IAMeasure(IARoot sender, IAMember aMember) : base(sender)
		{
			// The member takes this measure as its parent, so name lookups up its chain pass
			// through the measure.
			aMember.AdoptMe(this);
			_theMember = aMember;
		} //ctor


		/// <summary>
		/// returns name from the Member core object
		/// </summary>
		public override string Name
		{
			// All the name properties delegate to the member, and their setters are still
			// inherited from IARoot. Writing them changes fields that the getters never read.
			get{return _theMember.Name;}
		} //Name

		/// <summary>
		/// returns short name from the Member core object
		/// </summary>
		public override string ShortName
		{
			get{return _theMember.ShortName;}
		} //ShortName

		/// <summary>
		/// returns unique name from the Member core object
		/// </summary>
		public override string UniqueName
		{
			get{return _theMember.UniqueName;}
		} //UniqueName

		/// <summary>
		/// returns caption from the Member core object
		/// </summary>
		public override string Caption
		{
			get{return _theMember.Caption;}
		} //Caption

		/// <summary>
		/// returns description from the Member core object
		/// </summary>
		public override string Description
		{
			get{return _theMember.Description;}
		} //Description


		/// <summary>
		/// return member core object
		/// </summary>
		public IAMember Member
		{
			get{return _theMember;}
		} //Member


		/// <summary>
		/// return dimension of the measure
		/// </summary>
		public IADimension Dimension
		{
			get{return _theMember.Dimension;}
		} //Dimension

		/// <summary>
		/// retrieves the numerical scale or subdimension of the given measure in the cube.
		/// </summary>
		public int NumericScale			
		{
			get{return _theMeasureNumericScale;}
		} //NumericScale

		/// <summary>
		/// retrieves the numerical precision of the given measure in the cube.
		/// </summary>
		public int NumericPrecision
		{
			get{return _theMeasureNumberPrecision;}
		} //NumberPrecision


		/// <summary>
		/// retrieves the datatype of the given measure in the cube.
		/// </summary>
		public int DataType
		{
			get{return _theMeasureDataType;}
		} //DataType

		/// <summary>
		/// retrieves the aggregator of the given measure in the cube.
		/// </summary>
		public int Aggregator
		{
			get{return _theMeasureAggregator;}
		} //Aggregator

		/// <summary>
		/// retrieves the Measure Units of the given measure in the cube.
		/// </summary>
		public string MeasureUnits
		{
			get{return _theMeasureUnits;}
		} //MeasureUnits

		/// <summary>
		/// @deprecated. Use MeasureUnits
		/// retrieves the Measure Format of the given measure in the cube.
		/// </summary>
		public string Format
		{
			// This returns the same value as MeasureUnits.
			get{return _theMeasureUnits;}
		} //MeasureFormat

		/// <summary>
		/// Gets the measure group of the given measure in the cube.
		/// </summary>
		public string MeasureGroup
		{
			get{return _theMeasureGroup;}
		} //MeasureGroup

		/// <summary>
		/// Is this a calculated measure.
		/// </summary>
		public bool isCalculatedMeasure
		{
			get 
			{
				// A null expression, which the default constructor leaves, counts as calculated.
				if (_theMeasureExpression == "")
				{
					return false;
				}
				return true;
			}
		} //isCalculatedMeasure

		/// <summary>
		/// Display folder of the given measure.
		/// </summary>
		public string DisplayFolder
		{
			get{return _theDisplayFolder;}
		} //DisplayFolder
	} //IAMeasure
} // IAEngine
