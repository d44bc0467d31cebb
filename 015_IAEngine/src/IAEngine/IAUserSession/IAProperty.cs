/*
 * Wraps one name and value pair read from a row array: element 0 becomes the name through the base
 * constructor, and element 1 becomes the value.
 */
using System.Runtime.InteropServices;
using IAEngine;
using IAEngine.IAEngineEnum;
using IAEngine.IAEngineMDX;
namespace IAEngine.IAUserSession
{
    //**************************************************************************************************
    [ComVisible(true),
    ClassInterface(ClassInterfaceType.AutoDual)]
    public class IAProperty : IARoot, IIAProperty 
    //**************************************************************************************************
    {
        object _theValue = null;
        public IAProperty() : base(null) { }
        public IAProperty(IARoot sender, object[] a)
            : base(sender, (string)a[0]) 
        {
            // A row with fewer than two elements leaves the value null; only this read is guarded,
            // since the name cast happens in the base call.
            try
            {
                _theValue = a[1];
            }
            catch
            {
                _theValue = null;
            }
        }
        
        public object Value { get { return _theValue; } }

        internal override string myPropertyName { get { return Name;} }
    }
}
