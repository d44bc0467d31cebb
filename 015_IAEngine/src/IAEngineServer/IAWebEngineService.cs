/*
 * Adapts the SOAP services class to the IIAEngineServer interface by forwarding its members to
 * calls on the inherited class.
 */
using IAEngineServer;
namespace IAEngineServer
{
    public class IAWebEngineService : IAWebServices.IAAppLibSoapServices, IIAEngineServer
    {
        /// <summary>
        /// Explicit implementation, so reads and writes through the interface reach the same Url
        /// value as direct access.
        /// </summary>
        string IIAEngineServer.Url
        {
            get
            {
                return Url;
            }
            set
            {
                Url = value;
            }
        }
        public System.Collections.ArrayList StateOfFiles
        {
            get
            {
                return null;
            }
        }
        public int UpdateCount
        {
            get
            {
                // Each read calls GetUpdateCount again, with no caching.
                return GetUpdateCount();
            }
        }
        public string Root()
        {
            // Parameterless overload passing null to Root.
            return Root(null);
        }
    }
}
