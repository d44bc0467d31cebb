/*
 * Public wrapper for one cube definition. It picks a back-end proxy from the connection's
 * AdomdType and answers every property and GetSchemaObject call by delegating to that proxy.
 * Storing the proxy in ADOMDBaseObject runs its population at once, so the proxy is populated
 * before the constructor returns.
 */
using System;
using Microsoft.AnalysisServices;

namespace ValmeVex.AdomdProxy
{
    public class BICubeDef : BIProxyManagerBase
    {
        #region private methods

        private ADOMDCubeDefBase ADOMDCubeDefBaseObject
        {
            get
            {
                return (ADOMDCubeDefBase)this.ADOMDBaseObject;
            }
        }

        #endregion

        #region internal properties

        /// <summary>
        /// Comes from the proxy, which received the connection in the constructor.
        /// </summary>
        internal BIConnection BIConnectionObject
        {
            get
            {
                return ADOMDCubeDefBaseObject.BIConnectionObject;
            }
        }

        #endregion

        #region external properties

        public Object ADOMDCubeDefObject
        {
            get
            {
                return ADOMDCubeDefBaseObject.ADOMDObject;
            }
        }

        public String Name
        {
            get
            {
                return ADOMDCubeDefBaseObject.Name;
            }
        }

        public String Caption
        {
            get
            {
                return ADOMDCubeDefBaseObject.Caption;
            }
        }

        public String Description
        {
            get
            {
                return this.ADOMDCubeDefBaseObject.Description;
            }
        }


        public BIDimensionCollection Dimensions
        {
            get
            {
                return this.ADOMDCubeDefBaseObject.Dimensions;
            }
        }

        public BIPropertyCollection Properties
        {
            get
            {
                return this.ADOMDCubeDefBaseObject.Properties;
            }
        }

        #endregion

        #region ctors

        internal BICubeDef(object oADOMDCubeDef, BIConnection oBIConnection)
        {
            // AdomdType must be set first, because the branch below reads it to choose the proxy.
            base.AdomdType = oBIConnection.AdomdType;

            // ADOMDDBV8 selects the ADODB-based proxy, and AdomdClientV9 and Mondrian share the
            // ADOMD.NET proxy. For any other type no proxy is stored, and ADOMDBaseObject stays
            // null.
            if (AdomdTypeEnum.ADOMDDBV8 == base.AdomdType)
            {
                base.ADOMDBaseObject = new ADOMDCubeDefProxy(this, oADOMDCubeDef, oBIConnection);
            }
            else if ((AdomdTypeEnum.AdomdClientV9 == base.AdomdType ||
                AdomdTypeEnum.Mondrian == base.AdomdType))
            {
                base.ADOMDBaseObject = new AdomdClientV9CubeDefProxy(this, oADOMDCubeDef, oBIConnection);
            }
        }
        #endregion

        #region methods

        /// <summary>
        /// Passes the schema object type and unique name straight to the proxy and returns its
        /// result unchanged.
        /// </summary>
        public Object GetSchemaObject(Microsoft.AnalysisServices.AdomdClient.SchemaObjectType eSchemaObjectType, string strUniqueName)
        {
            return ADOMDCubeDefBaseObject.GetSchemaObject(eSchemaObjectType, strUniqueName);
        }

        #endregion
    }//end of class
}//end of namespace

//end of file
