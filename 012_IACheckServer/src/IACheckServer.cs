using System;
using System.Text;
using System.Windows.Forms;
using System.IO;
using ValmeVex.Utility;
using IAServiceCore;
using IAForms;

namespace IACheckServer
{
    /// <summary>
    /// IACheckServer will prompt the user for a new value, clear the caches and check
    /// that we can talk to the server.
    /// 
    /// IACheckServer also has side effects as it updates the configuration file
    /// on the local machine.
    /// </summary>
    public class IACheckServer
    {
        /// <summary>
        ///  returns true if we were able to talk to our central files
        ///  and managed to fix whatever was wrong with the server path.
        ///  Otherwise it returns false.
        /// </summary>
        /// <returns></returns>
        public static bool checkServer(string serviceName)
        {
            string configFile;
            frmGetServerName serverGetter;
            bool abort = false;
            string forService = "";
            bool talkToServer = false;

            System.Text.StringBuilder errMsg;
            // Any other service name leaves forService empty, so the prompts show a blank service.
            switch (serviceName)
            {
                case "IAApplicationLibraryServices": forService = "Application Library Server"; break;
                case "IAWebDeploymentServices": forService = "Web Deployment Services"; break;
            }

            //first try to get the configuration FILE
            configFile = IAService.FindConfig();


            //Check to see if we can open the file.  If we can't, go through the hoops
            //to get some defaults in there!
            if (configFile == null)
            {
                configFile = IAService.FindConfigPath();
                if (!Directory.Exists(configFile))
                {
                    try
                    {
                        Directory.CreateDirectory(configFile);
                    }
                    catch
                    {
                        MessageBox.Show(TerminologyManager._MSG_(TerminologyManager.TextType.BASIC, "Unable to create config directory.  You will have to create a configuration\nfile manually using the IAConfiguration tool"),
                                        TerminologyManager._MSG_(TerminologyManager.TextType.NO_TRANSLATION, "Error"),
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Warning);
                        return false;
                    }
                }
                // This path may not exist yet. The File.Exists check below then forces a prompt,
                // and writeServerToConfig creates the file.
                configFile = Path.Combine(configFile, "services.cfg");
            }

            //at this point, we've gotta find the file so we can check the value we just got.
            if (File.Exists(configFile))
            {
                try
                {
                    //if we can access the root, we know we're connected.  Test that.
                    if (serviceName == "IAApplicationLibraryServices")      {IAEngineServer.IACentralFiles.BaseRoot();}
                    // Either call throws when the server cannot be reached. That exception is the
                    // only failure signal used here.
                    if (serviceName == "IAWebDeploymentServices") { IAEngine.IAExcelRemote.IAExcelClient.WhereAreYou(); }
                    
                    
                    //if we got here, life is good.
                    abort = false;
                    talkToServer = true;
                }
                catch (Exception)
                {
                    abort = true;
                }
            }
            else
            {
                abort = true;
            }

            // Loops until a server answers or the user gives up. talkToServer is cleared on each
            // pass, so giving up always returns false.
            while (abort)
            {
                talkToServer = false;
                //OK GET NEW SERVER
                serverGetter = new frmGetServerName();
                serverGetter.forService = forService;
                serverGetter.ShowDialog();

                // An empty name is treated as a cancel. Answering No to "Are you sure" shows the
                // dialog again.
                if (serverGetter.theServerName == "")
                {
                    errMsg = new StringBuilder(string.Format(TerminologyManager._MSG_(TerminologyManager.TextType.BASIC, "You will not be able to gain access to the {0} until you select a server"), forService));
                    errMsg.AppendLine(TerminologyManager._MSG_(TerminologyManager.TextType.BASIC, "Are you sure you want to cancel?"));
                    if (MessageBox.Show(errMsg.ToString(),
                                    TerminologyManager._MSG_(TerminologyManager.TextType.NO_TRANSLATION, "Server Required"),
                                    MessageBoxButtons.YesNo,
                                    MessageBoxIcon.Question) == DialogResult.No)
                    {
                        abort = true;
                    }
                    else
                    {
                        abort = false;
                    }
                }
                else
                {
                    //PUT IT IN THE FILE
                    writeServerToConfig(configFile, serverGetter.theServerName, serviceName);

                    try
                    {
                        //test it again
                        if (serviceName == "IAApplicationLibraryServices")
                        {
                            IAEngineServer.IACentralFiles.BaseRoot();
                            talkToServer = true;
                        }

                        if (serviceName == "IAWebDeploymentServices")
                        {
                            IAEngine.IAExcelRemote.IAExcelClient.WhereAreYou();
                            talkToServer = true;
                        }

                        // Reached only when the test did not throw. For a service name other than
                        // the two known ones nothing is tested, so the loop ends with talkToServer
                        // still false.
                        abort = false;
                    }
                    catch (Exception)
                    {
                        //if we got here, we still couldn't connect. 
                        // Escape back to the loop.

                        //clear the connection so next time we get a new one.
                        if (serviceName == "IAApplicationLibraryServices") { IAEngineServer.IACentralFiles.ResetConnection(); }
                        // The connection is reset so that the next attempt does not reuse the
                        // failed one.
                        if (serviceName == "IAWebDeploymentServices") { IAEngine.IAExcelRemote.IAExcelClient.ResetConnection(); }


                        if (MessageBox.Show( TerminologyManager._MSG_(TerminologyManager.TextType.BASIC, "The server you entered does not appear to be valid\nWould you like to enter another?"),
                                        TerminologyManager._MSG_(TerminologyManager.TextType.NO_TRANSLATION, "Server Required"),
                                        MessageBoxButtons.YesNo,
                                        MessageBoxIcon.Question) == DialogResult.Yes)
                        {
                            abort = true;
                        }
                        else
                        {
                            abort = false;
                        }
                    }
                }
            }

            return talkToServer;
        }

        /// <summary>
        /// takes in a full file name and updates the config file with the
        /// new server value
        /// Format is 
        /// 
        /// protocol://serverName:port/serviceName
        ///
        /// OR
        /// 
        /// protocol://serverName/serviceName
        /// </summary>
        /// <param name="serverName"></param>
        /// <param name="filename"></param>

        private static void writeServerToConfig(string filename, string serverName, string serviceName)
        {
            //open the file and see what's in it,
            //so that we can leave everything we don't touch beforehand.

            FileStream fs;
            StreamReader sr;
            System.Collections.ArrayList configLines = new System.Collections.ArrayList();
            string currentLine;

            // When the file is missing, configLines stays empty and only the new default line is
            // written.
            if (File.Exists(filename)) //must always have atleast one line
            {
                fs = File.Open(filename, FileMode.Open, FileAccess.Read);
                sr = new StreamReader(fs);
                currentLine = sr.ReadLine();

                while (currentLine != null)
                {
                    //put each in the list.
                    configLines.Add(currentLine);
                    currentLine = sr.ReadLine();
                }

                sr.Close();
                fs.Close();
                // The file is deleted and recreated rather than opened for writing, so its lines
                // survive only in configLines from here on.
                File.Delete(filename); //gotta delete it since we opened it in read so we can open it in write!
            }

            //it is our responsibility to close the file correctly, or it will be broken until we do.


            fs = new FileStream(filename, FileMode.Create, FileAccess.Write);
            StreamWriter sw = new StreamWriter(fs);

            //iterate throuh the lines we found, and check for the one that I have to check for.
            int indx;
            string protocol;
            int port;
            string portAsString;
            string serverNameOld;
            bool replacedLine = false;

            for (indx = 0; indx < configLines.Count; indx++)
            {
                currentLine = ((string)configLines[indx]).Trim();
                // The service name may appear anywhere in the trimmed line. Every matching line is
                // rewritten, but replacedLine is set only when its protocol is TCP or HTTP. All
                // lines, changed or not, are written back trimmed.
                if (currentLine.IndexOf(serviceName) != -1)
                {
                    if (currentLine.ToUpper().StartsWith("TCP:"))
                    {
                        protocol = "TCP:";
                        currentLine = currentLine.Substring(6);
                        serverNameOld = currentLine.IndexOf("/") == -1 ? currentLine : currentLine.Substring(0, currentLine.IndexOf("/"));
                        portAsString = serverNameOld.IndexOf(":") == -1 ? "" : serverNameOld.Substring(serverNameOld.IndexOf(":") + 1);
                        // A numeric port is normalised; any other port text is kept as it was,
                        // and a line without a port stays without one.
                        if (int.TryParse(portAsString, out port)) { portAsString = port.ToString(); }
                        currentLine = protocol + "//" + serverName + (portAsString == "" ? "" : ":" + portAsString) + "/" + serviceName;
                        replacedLine = true;
                    }
                    // A line just rebuilt above starts with "TCP:", so it never also matches here.
                    if (currentLine.ToUpper().StartsWith("HTTP:"))
                    {
                        protocol = "HTTP:";
                        currentLine = currentLine.Substring(7);
                        serverNameOld = currentLine.Substring(0, currentLine.IndexOf("/"));
                        currentLine = protocol + "//" + serverName + "/" + serviceName;
                        replacedLine = true;
                    }
                }
                sw.WriteLine(currentLine);
            }
            //if didn't encounter our line, make one
            if (replacedLine == false)
            {
                // With no existing line, a TCP entry is added with a fixed port: 49500 for the
                // library and 49501 for web deployment.
                if (serviceName == "IAApplicationLibraryServices")
                {
                    currentLine = "TCP://" + serverName + ":49500/IAApplicationLibraryServices";
                }
                else if (serviceName == "IAWebDeploymentServices")
                {
                    currentLine = "TCP://" + serverName + ":49501/IAWebDeploymentServices";

                }
                else
                {
                    // An unknown service adds no line, so the file holds only the old lines.
                    currentLine = "";
                }
                if (currentLine != "")
                {
                    sw.WriteLine(currentLine);
                }
            }
            sw.Close();
            fs.Close();

            //kill our cached connections.
            if (serviceName == "IAApplicationLibraryServices") { IAEngineServer.IACentralFiles.ResetConnection(); }
            if (serviceName == "IAWebDeploymentServices") { IAEngine.IAExcelRemote.IAExcelClient.ResetConnection(); }

        }
    }
}
