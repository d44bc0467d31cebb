/*
 * Common state for a named property. The constructor stores its property value argument as the
 * wrapped ADOMDBase object, and a derived proxy's population derives Name and Value from that
 * object. The owning public wrapper is kept as ParentBIObject.
 */
using System;

namespace ValmeVex.AdomdProxy
{
    internal class ADOMDPropertyBase : ADOMDBase
    {
        #region private members

        private string _strName;
        private object _oValue;
        private BIProxyManagerBase _oParentBIObject;

        #endregion

        #region internal properties

        internal Object ADOMDPropertyObject
        {
            get
            {
                return this.ADOMDObject;
            }
        }

        internal BIProxyManagerBase ParentBIObject
        {
            get
            {
                return _oParentBIObject;
            }
        }

        #endregion

        #region external properties

        public string Name
        {
            get
            {
                return _strName;
            }
            protected set
            {
                _strName = value;
            }
        }
        /// <summary>
        /// The setter is internal, so code in the assembly can replace the value after population.
        /// </summary>
        internal object Value
        {
            get
            {
                return _oValue;
            }
            set
            {
                _oValue = value;
            }
        }
        #endregion

        #region ctors

        /// <summary>
        /// Name and Value start as null. Derived classes set them during population; for example,
        /// ADODBPropertyProxy reads both from the wrapped field.
        /// </summary>
        internal ADOMDPropertyBase(string strPropertyName, object oPropertyValue, BIProxyManagerBase oParentBIObject)
            : base(oPropertyValue)
        {
            this._oParentBIObject = oParentBIObject;
        }

        #endregion

        #region methods

        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
        }
        #endregion
    }//end of class
}//end of namespace

//end of file
