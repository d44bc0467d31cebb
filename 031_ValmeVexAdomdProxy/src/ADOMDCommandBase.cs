/*
 * Base for command proxies. It stores the command text, connection and cube definition, and
 * supplies default execution methods that do no work until a subclass overrides them. Dispose runs
 * the CleanUp hook first and only then drops the wrapped ADOMD object, so an override of CleanUp
 * can still reach that object.
 */
using System;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Implements the ADOMDCommandBase class.
    /// </summary>
    internal class ADOMDCommandBase : ADOMDBase, IDisposable
    {

        #region Fields
        private BIConnection _oBIConnection;
        private BICubeDef _oBICubeDef;
        private string _strCommandText;
        #endregion

        internal BICubeDef BICubeDefObject
        {
            get { return _oBICubeDef; }
        }
        internal virtual string CommandText
        {
            get { return _strCommandText; }
            set { _strCommandText = value; }
        }
        internal virtual BIConnection Connection
        {
            get { return _oBIConnection; }
            set { _oBIConnection = value; }
        }


        #region CONSTRUCTORS
        //constructor
        internal ADOMDCommandBase(BICubeDef oBICubeDef)
            : this(null, oBICubeDef) { }
        //constructor
        internal ADOMDCommandBase(String strCommandText, BICubeDef oBICubeDef)
            : this(strCommandText, null, oBICubeDef) { }
        //constructor
        internal ADOMDCommandBase(string strCommandText, BIConnection oBIConnection, BICubeDef oBICubeDef)
            : base(null)
        {

            // Any of the three may be null: the shorter constructors pass null for the text and
            // the connection. No ADOMD object is wrapped at construction.
            _strCommandText = strCommandText;
            _oBIConnection = oBIConnection;
            _oBICubeDef = oBICubeDef;
        }

        #endregion

        #region PUBLIC METHODS

        internal virtual void CleanUp() { }

        //implements the method defined in the IDisposable interface.
        public void Dispose()
        {
            //releasing non-Managed resources.
            CleanUp();

            ADOMDObject = null;

            // Tells the garbage collector not to run a finalizer for this object, since cleanup
            // has already been done here.
            System.GC.SuppressFinalize(this);
        }

        #endregion

        #region VIRTUAL METHODS

        /// <summary>
        /// The base versions do no work: the two execute methods return null and ExecuteNonQuery
        /// returns 1, so callers get these values unless a subclass overrides them.
        /// </summary>
        internal virtual BICellSet ExecuteCellSet() 
        { 
            return null; 
        }
        internal virtual object Execute(bool bForCells)
        {
            return null; 
        }

        internal virtual int ExecuteNonQuery() 
        { 
            return 1; 
        }

        #endregion
    }
}
