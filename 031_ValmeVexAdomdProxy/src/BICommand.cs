/*
 * Public command object that selects one of three command proxies by the cube's access type:
 * ADODB, AdomdClient, or Mondrian. Text, connection and the execute calls all forward to the
 * chosen proxy. Dispose disposes the proxy and drops it, so the command cannot be used after
 * disposal.
 */
using System;
using MSADOMD = Microsoft.AnalysisServices.AdomdClient;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    ///   Summary description for BICommand.
    /// </summary>
    public class BICommand : BIProxyManagerBase, IDisposable
    {
        #region PRIVATE_METHODS
       
        private ADOMDCommandBase ADOMDCommandBaseObject { get { return (ADOMDCommandBase)this.ADOMDBaseObject; } set { this.ADOMDBaseObject = value; } }

        #endregion

        #region PUBLIC_INTERFACE

        #region PUBLIC_PROPERTIES

        internal BICubeDef BICubeDefObject { get { return this.ADOMDCommandBaseObject.BICubeDefObject; } }

        public object ADOMDCommandObject
        {
            get { return this.ADOMDCommandBaseObject.ADOMDObject; }
        }

        public string CommandText
        {
            get { return this.ADOMDCommandBaseObject.CommandText; }
            set { this.ADOMDCommandBaseObject.CommandText = value; }
        }

        public BIConnection Connection
        {
            get { return this.ADOMDCommandBaseObject.Connection; }
            set { this.ADOMDCommandBaseObject.Connection = value; }
        }
        #endregion

        #region PUBLIC_METHODS

        public void Dispose()
        {
            // After this the proxy reference is null, so any later call on this command throws.
            this.ADOMDCommandBaseObject.Dispose();
            this.ADOMDCommandBaseObject = null;
            GC.SuppressFinalize(this);
        }

        #endregion

        #endregion

        #region CREATORS

        /// <summary>
        /// The shorter constructors chain down to the three-argument one and pass null for the
        /// command text or the connection.
        /// </summary>
        public BICommand(BICubeDef oBICubeDef) : this(null, oBICubeDef) { }

        public BICommand(string strCommandString, BICubeDef oBICubeDef) : this(strCommandString, null, oBICubeDef) { }

        public BICommand(string strCommandString, BIConnection oBIConnection, BICubeDef oBICubeDef)
        {
            // oBICubeDef must not be null, since its AdomdType selects the proxy. Any other value
            // leaves no proxy assigned.
            this.AdomdType = oBICubeDef.AdomdType;
            switch (oBICubeDef.AdomdType)
            {
                case AdomdTypeEnum.ADOMDDBV8:
                    this.ADOMDBaseObject = new ADODBCommandProxy(strCommandString, oBIConnection, oBICubeDef); 
                    break;
                case AdomdTypeEnum.AdomdClientV9:
                    this.ADOMDBaseObject = new AdomdClientV9CommandProxy(strCommandString, oBIConnection, oBICubeDef); 
                    break;
                case AdomdTypeEnum.Mondrian:
                this.ADOMDBaseObject = new AdomdMondrianCommandProxy(strCommandString, oBIConnection, oBICubeDef); 
                break;
            }
        }


        #endregion

        #region PUBLIC_METHODS

        public BICellSet ExecuteCellSet()
        {
            return this.ADOMDCommandBaseObject.ExecuteCellSet();
        }
        /// <summary>
        /// Declared with `new`, so it hides the base class member; a caller holding a
        /// BIProxyManagerBase reference does not reach this method.
        /// </summary>
        public new object Execute(bool bForCells)
        {
            return this.ADOMDCommandBaseObject.Execute(bForCells);
        }

        public int ExecuteNonQuery()
        {
            return this.ADOMDCommandBaseObject.ExecuteNonQuery();
        }

        #endregion
    }
}
