/*
 * Joins the IAWebDeploySoapServices base with IIAExcelServer so IAExcelClient can use it alongside
 * the remoting proxy. The three state lists always return null here, and the interface Url
 * property reads and writes the base class Url.
 */
namespace IAEngine.IAExcelRemote
{	using System;

    public class IAWebDeployService : IAWebDeploySoapServices,IIAExcelServer
	{
        #region IIAExcelServer Members

        public System.Collections.ArrayList StateOfPlay
        {
            get { return null; }
        }

        public System.Collections.ArrayList StateOfQueue
        {
            get { return null; }
        }

        public System.Collections.ArrayList StateOfBatch
        {
            get { return null; }
        }

        string IIAExcelServer.Url
        {
            get
            {
                return this.Url;
            }
            set
            {
                this.Url = value;
            }
        }

        #endregion
    }
}
