/*
 * Reads an embedded resource, by its full manifest name, from the assembly of this instance's
 * runtime type and returns the whole text.
 */
using System;
using System.IO;
using System.Reflection;

namespace AIStoCRMContractMigration.Framework
{
    public class ResourceHelper
    {
        internal string GetFromResources(string resourceName)
        {
            string content;
            Assembly myAssembly = this.GetType().Assembly;
            // GetManifestResourceStream returns null for an unknown name. The StreamReader
            // constructor then throws, and the catch below reports which name was tried.
            using (Stream myStream = myAssembly.GetManifestResourceStream(resourceName))
            {
                try
                {
                    using (StreamReader reader = new StreamReader(myStream))
                    {
                        content = reader.ReadToEnd();
                    }
                }
                catch (Exception ex)
                {
                    // The original exception's text, including its stack trace, goes into the
                    // message and is not kept as an inner exception.
                    throw new Exception("Error retrieving from Resources. Tried '" + resourceName + "'\r\n" + ex.ToString());
                }

            }
            return content;
        }
    }
}
