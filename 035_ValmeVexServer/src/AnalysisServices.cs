using System;
using Microsoft.AnalysisServices;

namespace ValmeVex.Server
{
    using Server = Microsoft.AnalysisServices.Server;

    public class AnalysisServices :IDisposable
    {
        /// <summary>
        /// One static Server is shared by every caller and every instance of this class, so
        /// connecting, disconnecting or disposing anywhere affects all users.
        /// </summary>
        private static Server serverinstance = new Server();

        ///<summary>
        ///Gets the Server object a connection is open against.
        ///</summary>
        public static Server GetServer()
        {
            return serverinstance;
        }
        ///<summary>
        ///Connects to the Analysis Services instance specified. If already connected to an instance different to the one
        ///provided then this connection is dropped and replaced with a connection to the new server. Catches any errors
        ///returned trying to connect to the instance and throws them up to the callling view.
        ///</summary>
        public static Server ConnectToServer(string server)
        {
            bool reconnect = false;
            try
            {
                // Dispose sets the shared instance to null, so a fresh Server is created here on
                // the next call.
                if (serverinstance == null)
                {
                    serverinstance = new Server();
                }

                if (serverinstance.Connected)
                {
                    // Names are compared ignoring case, so "Srv1" and "srv1" count as the same
                    // server and the open connection is kept. server must not be null here.
                    if (serverinstance.Name.ToLower() != server.ToLower())
                    {
                        reconnect = true;
                    }
                }
                else
                {
                    reconnect = true;
                }

                if (reconnect)
                {
                    try
                    {
                        // The current connection is dropped first so that Connect opens a link to
                        // the new server.
                        if (serverinstance.Connected)
                        {
                            serverinstance.Disconnect();
                        }

                        serverinstance.Connect(server);
                    }
                    catch (Exception ex)
                    {
                        // Only this exact message text is ignored; any other connect failure is
                        // rethrown to the caller.
                        if (ex.Message.Contains("The client is already connected."))
                        {
                            //Ignore this error, it shouldn't be possible to reconnect until we've disconnected which shouldn't fail in the 
                            //way described.
                        }
                        else
                        {
                            throw;
                        }
                    }
                }
                else
                {
                    // Same server already connected: its metadata is refreshed instead of
                    // reconnecting.
                    serverinstance.Refresh();
                }
            }
            catch (Exception)
            {
                throw;
            }

            return serverinstance;
        }

        ///<summary>
        ///Returns an instance of the Analysis Services Database object for the provided server instance (database instance) and 
        ///catalog name. If the database doesn't exist or access checking rules don't allow access to it then null will be returned.
        ///</summary>
        public static Database GetDatabaseInstance(string server, string catalog)
        {
            ConnectToServer(server);
            Database databaseobj = null;

            // If the connection is not open, null is returned without looking up the catalog.
            if (serverinstance != null && serverinstance.Connected)
            {
                databaseobj = serverinstance.Databases.FindByName(catalog);
                if (databaseobj != null)
                {
                    databaseobj.Refresh();
                }
            }

            return databaseobj;
        }

        ///<summary>
        ///Disconnects from the analysis services instance with the option to end the session.
        ///</summary>
        public static void Disconnect(bool endSession)
        {
            if (serverinstance != null && serverinstance.Connected)
            {
                serverinstance.Disconnect(endSession);
            }
        }

        ///<summary>
        ///Performs a Disconnect from Analysis Services.
        ///</summary>
        public static void Disconnect()
        {
            if (serverinstance != null && serverinstance.Connected)
            {
                serverinstance.Disconnect();
            }
        }

        #region IDisposable Members

        public virtual void Dispose(bool disposing)
        {

            if (disposing)
            {
                if (serverinstance != null)
                {
                    if (serverinstance.Connected)
                    {
                        serverinstance.Disconnect();
                    }
                    // This clears the shared static instance for all callers, not just this
                    // object.
                    serverinstance = null;
                }
            }

        }

        ~AnalysisServices()
        {
            // The finalizer passes false, so the shared connection is left untouched.
            Dispose(false);
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion
    }
}
