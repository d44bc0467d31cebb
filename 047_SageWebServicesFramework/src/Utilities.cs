using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Static helpers for reading change values and loading extension types through reflection.
    /// </summary>
    public class Utilities
    {
        /// <summary>
        /// Method will retrieve a value from the change values provided based on the key specified.
        /// </summary>
        /// <param name="valueToGet">The key name of the value to retrieve.</param>
        /// <param name="changeValues">The dictionary to get the value from.</param>
        /// <returns></returns>
        public static object GetNamedValue(string valueToGet, Dictionary<string, object> changeValues)
        {
            object result = null;
            if (changeValues != null)
            {
                // A null key makes ContainsKey throw ArgumentNullException.
                if (changeValues.ContainsKey(valueToGet))
                {
                    result = changeValues[valueToGet];
                }
                else
                {
                    Logger.GetLogger().Warn(string.Format("({0}, {1}): Collection does not contain requested key.", valueToGet, changeValues));
                }
            }
            if (result == null)
            {
                Logger.GetLogger().Warn(string.Format("({0}, {1}): Requested value is null.", valueToGet, changeValues));
            }
            return result;
        }

        /// <summary>
        /// Method will retrieve a value from the change values provided based on the key specified and default value if the key does 
        /// not exists in the change values or value for key is empty.
        /// </summary>
        /// <param name="valueToGet">The key name of the value to retrieve.</param>
        /// <param name="changeValues">The dictionary to get the value from.</param>
        /// <param name="defaultValue">Value to be returned if the key is not present in the changevalues or value for the key is empty</param>
        /// <returns>default value if the key is not present in the change values or value for the key is empty</returns>
        public static string GetNamedValue(string valueToGet, Dictionary<string, object> changeValues, string defaultValue)
        {
            object returnValue = Utilities.GetNamedValue(valueToGet, changeValues);

            if (returnValue == null)
            {
                return defaultValue;
            }

            return returnValue.ToString();
            
        }

        /// <summary>
        /// Method will retrieve a value from the change values provided based on the key specified and default value if the key does 
        /// not exists in the change values or value for the key is empty.
        /// </summary>
        /// <param name="valueToGet">The key name of the value to retrieve.</param>
        /// <param name="changeValues">The dictionary to get the value from.</param>
        /// <param name="defaultValue">Value to be returned if the key is not present in the changevalues or value for the key is empty</param>
        /// <returns>default value if the key is not present in the change values or value for the key is empty</returns>
        public static DateTime GetNamedValue(string valueToGet, Dictionary<string, object> changeValues, DateTime defaultValue)
        {
            object returnValue = Utilities.GetNamedValue(valueToGet, changeValues);

            if (returnValue == null)
            {
                return defaultValue;
            }
            DateTime resultDate;
            if (!DateTime.TryParse(returnValue.ToString(), out resultDate) || resultDate == DateTime.MinValue)
                return defaultValue;

            return resultDate;

        }

        /// <summary>
        /// Returns the default when the value is missing or does not parse as "true" or "false",
        /// ignoring case.
        /// </summary>
        public static bool GetNamedValue(string valueToGet, Dictionary<string, object> changeValues, bool defaultValue)
        {

            bool resultBool = false;
            object returnValue = Utilities.GetNamedValue(valueToGet, changeValues);

            if (returnValue == null)
            {
                return defaultValue;
            }

            bool resultvalue = Boolean.TryParse(returnValue.ToString(), out resultBool);

            if (!resultvalue)
            {
                return defaultValue;
            }

            return resultBool;

        }



        /// <summary>
        /// Gets the path of the Extensions directory.
        /// </summary>
        /// <returns></returns>
        public static string GetExtensionsPath()
        {
            return Path.Combine(@"c:\sage\", global::Sage.Web.Services.Framework.Properties.Settings.Default.SynchronisationExtensions);
        }

        /// <summary>
        /// Obtain type information about the specified assembly and class
        /// </summary>
        /// <param name="assemblyName">Name of the assembly</param>
        /// <param name="className">Name of the class</param>
        /// <returns>Class type</returns>
        public static Type ObtainTypeInformation(string assemblyName, string className)
        {
            Type classType = null;

            if (!string.IsNullOrEmpty(assemblyName) &&
                !string.IsNullOrEmpty(className))
            {
                // Obtain type information about the class requested.
                try
                {

                    string ExtensionsPath = Utilities.GetExtensionsPath();

                    // A ".dll" suffix is added when missing, so "Custom" and "Custom.dll" resolve
                    // to the same file.
                    if (!assemblyName.EndsWith(".dll", StringComparison.InvariantCultureIgnoreCase))
                    {
                        assemblyName += ".dll";
                    }

                    string fullPathToAssembly = Path.Combine(ExtensionsPath, assemblyName);

                    // LoadFile loads from the exact path given, in the extensions folder.
                    Assembly assembly = Assembly.LoadFile(fullPathToAssembly);

                    if (assembly != null)
                    {
                        // The class name must be namespace qualified for GetType to find it.
                        classType = assembly.GetType(className);
                    }
                }
                catch (Exception ex)
                {
                    Logger.Error(ex.Message);
                }
            }

            return classType;
        }

        /// <summary>
        /// Returns null for a null type or empty name; GetMethod throws AmbiguousMatchException for
        /// overloaded public methods.
        /// </summary>
        public static MethodInfo ObtainMethodInformation(Type type, string methodName)
        {
            MethodInfo methodInfo = null;

            if (type == null || string.IsNullOrEmpty(methodName))
            {
                methodInfo = null;
            }
            else
            {
                methodInfo = type.GetMethod(methodName);
            }

            return methodInfo;
        }

        /// <summary>
        /// An unknown property name makes GetProperty return null, and the next call then throws
        /// NullReferenceException.
        /// </summary>
        public static MethodInfo ObtainPropertyGetMethod(Type objectType, string propertyName)
        {
            MethodInfo propMethodInfo = null;

            if (objectType == null || string.IsNullOrEmpty(propertyName))
            {
                propMethodInfo = null;
            }
            else
            {
                PropertyInfo propTypeInfo = objectType.GetProperty(propertyName);
                // Returns null when the property has no public getter.
                propMethodInfo = propTypeInfo.GetGetMethod();
            }

            return propMethodInfo;
        }


        public static MethodInfo ObtainPropertySetMethod(Type objectType, string propertyName)
        {
            MethodInfo propMethodInfo = null;

            if (objectType == null || string.IsNullOrEmpty(propertyName))
            {
                propMethodInfo = null;
            }
            else
            {
                PropertyInfo propTypeInfo = objectType.GetProperty(propertyName);
                // Returns null when the property has no public setter.
                propMethodInfo = propTypeInfo.GetSetMethod();
            }

            return propMethodInfo;
        }

    }
}
