/*
 * COM-visible cell property built from an object array: element 0 is the name passed to IARoot,
 * element 1 the type and element 2 the value. Both string accessors return ToString of the stored
 * objects.
 */
namespace IAEngine.IAUserCommand
{
	using System.Runtime.InteropServices;

    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class IACellProperty : IARoot, IIACellProperty
    {
        private object	_theType;
        private object	_theValue;
		public IACellProperty():base(null){}
        
        public IACellProperty(IARoot sender, object[] a):base(sender,(string)a[0])
		{
			_theType  = a[1];
			_theValue = a[2];
		}
		
		public string GetValue()
		{
			return _theValue.ToString();
		}
		public string GetCellType()
		{
			return _theType.ToString();
		}
		public string Value	{	get { return _theValue.ToString(); } }
        public string CellType { get { return _theType.ToString(); } }
    }
}
