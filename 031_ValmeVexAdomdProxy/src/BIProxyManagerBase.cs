/*
 * Base of the public BI wrappers such as BICubeDef, BILevel and BIMember; it holds the back-end
 * proxy and the back-end type. Assigning a non-null proxy to ADOMDBaseObject calls its
 * PopulateADOMDProperties immediately. A proxy must therefore be fully constructed, with
 * everything its population reads, before it is stored.
 */
using System;

namespace ValmeVex.AdomdProxy
{
    public class BIProxyManagerBase
    {
        
        #region private members

        private ADOMDBase _oADOMDBase;
        private AdomdTypeEnum _eAdomdType;

        #endregion

        #region internal properties

        internal ADOMDBase ADOMDBaseObject
        {
            get
            {
                return _oADOMDBase;
            }
            set
            {
                _oADOMDBase = value;
                if (value != null)
                {
                    _oADOMDBase.PopulateADOMDProperties();
                }
            }
        }

        #endregion

        #region public properties

        public AdomdTypeEnum AdomdType
        {
            get
            {
                return _eAdomdType;
            }
            protected set
            {
                _eAdomdType = value;
            }
        }

        #endregion

        #region ctors

        public BIProxyManagerBase()
        {
        }

        /// <summary>
        /// Builds the proxy by reflection from the given type and arguments, which must match a
        /// public constructor of that type. AdomdType is left at its default value.
        /// </summary>
        public BIProxyManagerBase(Type oProxyType, params Object[] oConstructorParams)
        {
            ADOMDBaseObject = (ADOMDBase)Activator.CreateInstance(oProxyType, oConstructorParams);
        }

        #endregion

    }//end of class
}//end of namespace

//end of file
