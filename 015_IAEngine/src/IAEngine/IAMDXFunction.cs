/*
 * Wraps one row of function metadata as a COM-visible object. The row constructor reads slots 4 to
 * 7 of the array and maps database nulls to empty strings or zero. The read-only properties then
 * hand those values back unchanged.
 */
using System;
using IAEngine.IAUserSession;
using IAEngine.IAEngineEnum;

namespace IAEngine
{
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class IAMDXFunction : IARoot, IIARoot
    {
        private string _theInterfaceName;
        private string _theObject;
        private string _theParamList;
        private int _theReturnType;

        public IAMDXFunction() : base(null) { }

		/// <summary>
		/// The whole array also goes to the base constructor. Here a[4] is the interface name, a[5]
		/// the object, a[6] the return type and a[7] the parameter list.
		/// </summary>
		public IAMDXFunction(IARoot sender, object[] a)
			: base(sender, a)
        {
            _theInterfaceName = Convert.IsDBNull(a[4]) ? "" : Convert.ToString(a[4]);
            _theObject = Convert.IsDBNull(a[5]) ? "" : Convert.ToString(a[5]);
            _theReturnType = Convert.IsDBNull(a[6]) ? 0 : Convert.ToInt32(a[6]);
            _theParamList = Convert.IsDBNull(a[7]) ? "" : Convert.ToString(a[7]);
        }

        /// <summary>
        /// Syntax returns the raw parameter list read from a[7]; no signature is built.
        /// </summary>
        public string Syntax
        {
            get { return _theParamList; }
        }

        public int ReturnType
        {
            get { return _theReturnType; }
        }

        public string Object
        {
            get { return _theObject; }
            }

        /// <summary>
        /// Category returns the interface name read from a[4].
        /// </summary>
        public string Category
            {
            get { return _theInterfaceName; }
            }
        }
    }
