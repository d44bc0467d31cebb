/*
 * A named source property holding one value; setting the value first pushes it to the owning
 * connection, or to the provider when there is no connection, and only then caches it locally.
 */
using System.Runtime.InteropServices;
using MSAdomd = Microsoft.AnalysisServices.AdomdClient;
using AX = Microsoft.AnalysisServices;
using AN = Microsoft.AnalysisServices;

using IAEngine;
using IAEngine.IAEngineRx;
using IAEngine.IAEngineRx;

namespace IAEngine
{
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IASourceProperty :IARoot, IIASourceProperty
	{
		#region Private Members
		object _theValue;
		#endregion

		#region Public Constructors, Destructor & Initializer
		public IASourceProperty()
			:base(null)
		{
		}

		public IASourceProperty(IARoot sender, object[] a)
			:base(sender, a)
		{
			// The initial value is the fifth element of the creation array and is cached without
			// being pushed anywhere.
			_theValue = a[4];
		}

		// Destructor  - not required since handled by COM
		#endregion

		#region Public Methods
		public object GetValue()
		{
			return Value;
		}

		public void SetValue(string aValue)
		{
			Value = aValue;
		}

		/// <summary>
		/// anOption is not used; the value is always set and 0 returned.
		/// </summary>
		public int SetProperty(int anOption, object aValue)
		{
			Value = aValue;

			return 0;
		}

		#endregion

		#region Public Properties
		public new object Value
		{
			get 
			{
				return _theValue;
			}
			set
			{
				// handle connection first
				IABaseConnection t = (IABaseConnection)onConnection();
				if (t==null)
					IABaseSourceProperties.SetSourceProperty(base.myProvider, base.Name, value);
				else
					IABaseSourceProperties.SetSourceProperty(t, base.Name, value);
				_theValue = value;
			}
		}
		#endregion
	}
}
