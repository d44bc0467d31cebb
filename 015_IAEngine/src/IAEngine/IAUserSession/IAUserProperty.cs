/*
 * Holds one named string value for a user. The array constructor takes the name from index 0 and
 * the value from index 1. Value can be read and changed afterward, directly or through GetValue
 * and SetValue.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Data;
using Microsoft.AnalysisServices.AdomdClient;
using IAEngine;
using ValmeVex.Utility;
using System.Web.Services.Protocols;
using IAEngine.IAEngineEnum;
using IAEngine.IAEngineMDX;


namespace IAEngine.IAUserSession
{
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IAUserProperty : IARoot , IIAUserProperty
	{
		private string _theValue;

		public IAUserProperty() : base(null)
		{
		}

		/// <summary>
		/// Index 0 must be a string name; a DBNull at index 1 becomes an empty string, and any
		/// other non-string throws InvalidCastException.
		/// </summary>
		public IAUserProperty(IARoot sender , object[] a) : base(sender , (string) a[0])
		{
			_theValue = Convert.IsDBNull(a[1]) ? "" : (string) a[1];
		}

        public IAUserProperty(IARoot sender, string aName, string aValue)
			: base(sender , aName)
		{
			_theValue = aValue;
		}

		public string GetValue()
		{
			return Value;
		}

		public void SetValue(string aValue)
		{
			Value = aValue;
		}

		public string Value
		{
			[System.Diagnostics.DebuggerNonUserCode()]
			get
			{
				return _theValue;
			}
            [System.Diagnostics.DebuggerNonUserCode()]
			set
			{
				_theValue = value;
			}
		}
	}
}
