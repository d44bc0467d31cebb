/*
 * Holds a fixed property name and value given at construction, inheriting only the back-end type
 * from its parent. Unlike the other wrappers, it creates no proxy.
 */
namespace ValmeVex.AdomdProxy
{
	public class BIProperty : BIProxyManagerBase
	{
		private string _strPropertyName;

		private object _oPropertyValue;

		private BIProxyManagerBase _oParentBIObject;

		public string Name => _strPropertyName;

		public object Value => _oPropertyValue;

		internal BIProperty(string strPropertyName, object oPropertyValue, BIProxyManagerBase oParentBIObject)
		{
			_oParentBIObject = oParentBIObject;
			AdomdType = oParentBIObject.AdomdType;
			_strPropertyName = strPropertyName;
			_oPropertyValue = oPropertyValue;
		}
	}
}
