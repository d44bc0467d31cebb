/*
 * Static helpers that return text from a file or from a manifest resource of an assembly loaded by
 * name; ReadXmlFromResource parses that resource text into an XmlDocument. Each method logs its
 * arguments at debug level, and the two readers log each failure they catch before rethrowing a
 * new exception holding the original as inner.
 */
using log4net;
using System;
using System.IO;
using System.Reflection;
using System.Resources;
using System.Xml;

namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Helper for File routines.
    /// </summary>
    public class FileHelper
    {
        #region Constructors

        /// <summary>
        /// Default contructor. 
        /// </summary>
        private FileHelper()
        {
        }
        #endregion

        #region Public methods

        /// <summary>
        /// Reads the whole contents of a file
        /// </summary>
        /// <param name="filePathAndName">Path and name of file to read</param>
        /// <returns>Contents</returns>
        public static string ReadFromFile(string filePathAndName)
        {
            Logger.Debug(String.Format("FileHelper.ReadFromFile({0})", filePathAndName));

            // Declared before the try so the finally block can close it; it stays null when the
            // constructor throws, which the null check there handles.
            StreamReader streamToRead = null;
            string contents = "";

            try
            {
                // The path constructor detects the encoding from a byte order mark and otherwise
                // reads UTF-8.
                streamToRead = new StreamReader(filePathAndName);
                contents = streamToRead.ReadToEnd();
            }
            catch (DriveNotFoundException e)
            {
                // Each catch rethrows the same exception type with the path in the message and the
                // original inside, so callers can still catch specific IO failures.
                Logger.Warn("The drive specified in " + filePathAndName + "does not exist.");
                throw new DriveNotFoundException("The drive specified in " + filePathAndName + "does not exist.", e);

            }
            catch (DirectoryNotFoundException e)
            {
                Logger.Warn("The directory specified in " + filePathAndName + "does not exist.");
                throw new DirectoryNotFoundException("The directory specified in " + filePathAndName + "does not exist.", e);
            }
            catch (FileNotFoundException e)
            {
                Logger.Warn("The file " + filePathAndName + "does not exist.");
                throw new FileNotFoundException("The file " + filePathAndName + "does not exist.", e);
            }
            catch (UnauthorizedAccessException e)
            {
                Logger.Error("You are not authorized  to access " + filePathAndName);
                throw new UnauthorizedAccessException("You are not authorized  to access " + filePathAndName, e);
            }
            catch (ArgumentNullException e)
            {
                // A null path lands here; the (message, inner) constructor puts this text in
                // Message and leaves ParamName unset.
                Logger.Error("ReadFromFile : Argument can not be null");
                throw new ArgumentNullException("ReadFromFile : Argument can not be null.", e);
            }
            catch (Exception e)
            {
                // Anything not matched above, such as another IOException or an ArgumentException
                // for an empty path, becomes a plain Exception, so callers lose its specific type.
                Logger.Error("Could not read " + filePathAndName);
                throw new Exception("Could not read " + filePathAndName, e);
            }
            finally
            {
                // Runs on success and failure alike, so the file handle is released before the
                // result or exception leaves.
                if (streamToRead != null)
                    streamToRead.Close();
            }
            Logger.Debug("ReadFromFile completed sucessfully");

            return contents;
        }

        /// <summary>
        /// Reads from the assembly information contained in a resource
        /// </summary>
        /// <param name="assemblyName">Asembly that resource is in</param>
        /// <param name="resourceName">Name of the resource</param>
        /// <returns>Contents of resource</returns>
        public static XmlDocument ReadXmlFromResource(string assemblyName, string resourceName)
        {
            Logger.Debug(String.Format("FileHelper.ReadXmlFromResource({0}, {1})", assemblyName, resourceName));

            // LoadXml failures from malformed resource text are not caught here and reach the
            // caller unwrapped.
            string resource = ReadFromResource(assemblyName, resourceName);

            XmlDocument xmlResource = new XmlDocument();

            xmlResource.LoadXml(resource);

            return xmlResource;
        }

        /// <summary>
        /// Reads from the assembly information contained in a resource
        /// </summary>
        /// <param name="assemblyName">Asembly that resource is in</param>
        /// <param name="resourceName">Name of the resource</param>
        /// <returns>Contents of resource</returns>
        public static string ReadFromResource(string assemblyName, string resourceName)
        {
            Logger.Debug(String.Format("FileHelper.ReadFromResource({0}, {1})",
                                        assemblyName, resourceName));

            Assembly thisAssembly = null;
            StreamReader streamToRead = null;

            try
            {
                // Assembly.Load expects an assembly name, not a file path, resolved through the
                // normal probing rules.
                thisAssembly = Assembly.Load(assemblyName);
            }
            catch (Exception e)
            {
                Logger.Error("Could not load assembly " + assemblyName);
                throw new Exception("Could not load assembly " + assemblyName, e);
            }

            try
            {
                // GetManifestResourceStream returns null for an unknown, case-sensitive resource
                // name; the StreamReader constructor then throws, and this catch reports it as a
                // resource read failure.
                streamToRead = new StreamReader(thisAssembly.GetManifestResourceStream(resourceName));
            }
            catch (Exception e)
            {
                Logger.Error("Could not read resource " + resourceName);
                throw new Exception("Could not read resource " + resourceName, e);
            }

            finally
            {
                thisAssembly = null;
            }

            // Logged before the text is read, so it appears even when ReadToEnd then fails.
            Logger.Debug("ReadFromResource completed sucessfully");

            string streamToReadString = null;
            try
            {

                streamToReadString = streamToRead.ReadToEnd();
            }
            catch (EndOfStreamException e)
            {
                // Both catches wrap into a plain Exception carrying the original, differing only
                // in the logged message.
                Logger.Error("An error occured reading the resource stream");
                throw new Exception("An error occured reading the resource stream", e);
            }
            catch (Exception e)
            {
                Logger.Error("An error occured reading from the resource");
                throw new Exception("An error occured reading the from resource", e);
            }

            return streamToReadString;
        }
        #endregion
    }
}
