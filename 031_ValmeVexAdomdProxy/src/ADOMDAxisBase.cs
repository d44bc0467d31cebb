/*
 * Holds the shared state for one result axis: the public axis wrapper, the owning cell set, and
 * the raw provider axis passed to ADOMDBase. Name and Positions have protected setters, so a
 * back-end-specific derived class fills them. The base never assigns either one, so both stay null
 * until a derived class does.
 */
using System;
using Microsoft.AnalysisServices;

namespace ValmeVex.AdomdProxy
{
    internal class ADOMDAxisBase : ADOMDBase
    {
        #region private members

        private BIAxis _oBIAxis;
        private BIPositionCollection _oBIPositionCollection;
        private BICellSet _oParentBICellSet;
        private String _strName;

        #endregion

        #region internal properties

        internal BICellSet ParentBICellSetObject
        {
            get
            {
                return this._oParentBICellSet;
            }
        }

        #endregion

        #region protected properties

        protected BIAxis BIAxisObject
        {
            get
            {
                return _oBIAxis;
            }
        }

        #endregion

        #region public properties

        public String Name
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
        /// This getter is virtual, so a derived axis may override it. The base getter returns
        /// whatever a derived class last stored.
        /// </summary>
        public virtual BIPositionCollection Positions
        {
            get
            {
                return _oBIPositionCollection;
            }
            protected set
            {
                _oBIPositionCollection = value;
            }
        }
        #endregion

        #region ctors

        internal ADOMDAxisBase(BIAxis oBIAxis, object oADOMDAxis, BICellSet oParentBICellSet)
            : base(oADOMDAxis)
        {
            this._oParentBICellSet = oParentBICellSet;
            this._oBIAxis = oBIAxis;
        }
        #endregion
    }//end of class
}//end of namepsace

//end of file
