/*
 * Reads whole text content either from a file on disk or from a resource embedded in a named
 * assembly. Both paths log entry and exit at debug level, and log then rethrow any failure.
 */
using System;
using System.Linq;
using System.IO;

namespace Sage.Web.Services.Framework
{
    public class FileHelper
    {
        public static string ReadFromFile(string FileName)
        {
            return ReadFromShared(FileName);
        }

        /// <summary>
        /// The assembly is loaded by name, not by path. If the resource name is not found, the
        /// stream is null and the StreamReader constructor throws, which lands in the catch below.
        /// </summary>
        public static string ReadFromResource(string assemblyFileName, string resourceName)
        {
            try
            {
                Logger.Debug("Entering FileHelper::ReadFromResource");

                System.Reflection.Assembly asm = System.Reflection.Assembly.Load(assemblyFileName);

                using (StreamReader reader = new StreamReader(asm.GetManifestResourceStream(resourceName)))
                {
                  return  reader.ReadToEnd();
                }                
            }
            catch (Exception e)
            {
                Logger.Error("Failed to read from resource", e);
                throw e;
            }
            finally
            {
                Logger.Debug("Leaving FileHelper::ReadFromResource");
            }
        }


        /// <summary>
        /// Reads from shared.
        /// </summary>
        /// <param name="FileName">Name of the file.</param>
        /// <returns></returns>
        public static String ReadFromShared(String FileName)
        {
            try
            {
                Logger.Debug("Entering FileHelper::ReadFromShared");
                
                // File.OpenText reads the file as UTF-8 text.
                StreamReader sr = File.OpenText(FileName);
                string text = sr.ReadToEnd();
                sr.Close();
                return text;
            }
            catch (Exception e)
            {
                Logger.Error("Failed to readfromshared", e);
                throw e;
            }
            finally
            {
                // Runs on success and on failure alike, so every entry log line has a matching
                // leave line.
                Logger.Debug("Leaving FileHelper::ReadFromShared");
            }
        } 
    }

}
