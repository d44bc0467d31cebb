using System;
using System.IO;
using System.Reflection;
using ICSharpCode.SharpZipLib.Zip;
using System.DirectoryServices;

namespace PatchHelp
{
    class Program
    {
        static void Main(string[] args)
        {

            Console.WriteLine("Extracting help files...");

            using (Stream a = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("PatchHelp.CyraliaHelpSP3.zip"))
            {
                // FastZip extracts from a file path, so the embedded archive is first copied to a
                // temp file.
                string tempFile = Path.GetTempFileName();

                byte[] ba = new byte[a.Length];
                a.Read(ba, 0, Convert.ToInt32(a.Length));
                File.WriteAllBytes(tempFile, ba);

                string sagePath = "";

                // Each child of W3svc in the metabase is either a site or a node of another schema
                // class, hence the IIsWebServer filter below.
                string w3svcPath = "IIS://" + Environment.MachineName + "/W3svc";
                DirectoryEntry w3svcDE = new DirectoryEntry();
                try
                {
                    w3svcDE = new DirectoryEntry(w3svcPath);

                foreach (DirectoryEntry siteDE in w3svcDE.Children)
                {
                    if (siteDE.SchemaClassName == "IIsWebServer")
                    {
                        Console.WriteLine("Checking: " + siteDE.Path);
                        // Virtual directories sit under the site's "/root" node, and a match's
                        // "Path" property holds the physical folder it publishes.
                        DirectoryEntry virtualDE = new DirectoryEntry(siteDE.Path + "/root");
                        foreach (DirectoryEntry d in virtualDE.Children)
                        {
                            if (d.Name == "CyraliaHelp")
                            {
                                sagePath = d.Properties["Path"].Value.ToString();
                                break;
                            }
                        }
                    }
                    // Stops at the first site that yields a folder.
                    if (!string.IsNullOrEmpty(sagePath))
                    {
                        Console.WriteLine("Found IIS folder for help: " + sagePath);
                        break;
                    }

                }
                }
                catch (Exception ex)
                {
                    // The entry binds to the metabase only when its children are first read.
                    Console.WriteLine("Update failed. Cannot find " + w3svcPath + ": {0}", ex.Message);
                }

                if (!string.IsNullOrEmpty(sagePath))
                {
                    Console.WriteLine("Updating files (this may take a few minutes)");
                    var fz = new FastZip();
                    // An empty filter extracts every entry.
                    fz.ExtractZip(tempFile, sagePath, "");
                    Console.WriteLine("Update complete...");
                }

                else
                {
                    Console.WriteLine("Update failed...");
                }

            }



            Console.WriteLine("Press any key to continue...");
            Console.Read();

        }
    }
}
