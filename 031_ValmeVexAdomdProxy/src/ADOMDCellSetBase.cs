/*
 * Base for cell-set proxies. It keeps the owning BICellSet, the connection and the cube definition
 * given by its creator, and passes the raw cell-set object to ADOMDBase. Axes, FilterAxis and
 * Cells start null and are filled by subclasses through their protected setters, so readers see
 * null until a subclass has populated them.
 */
namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Implements the ADOMDCellSetBase class.
    /// </summary>
    internal class ADOMDCellSetBase : ADOMDBase
    {
        #region Fields
        private BICubeDef         _oBICubeDef;
        private BIConnection _oBIConnection;
        private BIAxisCollection _oBIAxisCollection;
        private BIAxis _oFilterAxis;
        private BICellCollection _oBICellCollection;
        private BICellSet _oBICellSet;
        #endregion

        internal BICubeDef BICubeDefObject
        {
            get { return _oBICubeDef; }
        }
        internal BIConnection BIConnectionObject
        {
            get { return _oBIConnection; }
        }
        protected BICellSet BICellSetObject
        {
            get { return _oBICellSet; }
        }

        public virtual BIAxisCollection Axes
        {   
            get {return _oBIAxisCollection;}
            protected set { _oBIAxisCollection = value; }
        }
        public virtual BIAxis FilterAxis
        {
            get { return _oFilterAxis; }
            protected set { _oFilterAxis = value;}
        }
        public virtual BICellCollection Cells
        {
            get { return _oBICellCollection;}
            protected set { _oBICellCollection = value; }
        }

        internal ADOMDCellSetBase(BICellSet oBICellSet, object oADOMDCellSet, BIConnection oBIConnection, BICubeDef oBICubeDef)
            : base(oADOMDCellSet)
        {
            _oBICubeDef = oBICubeDef;
            _oBIConnection = oBIConnection;
            _oBICellSet = oBICellSet;
        }

        /// <summary>
        /// An empty hook, because the base class holds nothing to close; subclasses override it
        /// when they need to release something.
        /// </summary>
        internal virtual void Close() { }
    }
}
