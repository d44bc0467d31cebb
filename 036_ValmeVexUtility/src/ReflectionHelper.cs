using System;
using System.Collections.Generic;
using System.Reflection;

namespace ValmeVex.Utility
{
    /// <summary>
    /// This class contains all properties and method to deals with reflection
    /// </summary>
    public static class ReflectionHelper
    {
        /// <summary>
        /// This method is used to get a new object dynamically as per defined by user through configuration file.
        /// </summary>
        /// <param name="oType">Type of the required object</param>
        /// <param name="oTypes">list of type for passing argumnet to its construction. Please pass null for default types.</param>
        /// <param name="oParams">List of param which has been passed to its constructor.</param>
        /// <returns>New instance of the specified object</returns>
        public static object CreateObject(Type oType, Type[] oTypes, object[] oParams)
        {
            object oConstructorInfoObj=null;

            // Null oTypes selects the public parameterless constructor. With no matching public
            // constructor this is null and Invoke throws.
            System.Reflection.ConstructorInfo oConstructorInfo = oType.GetConstructor((oTypes == null) ? new Type[0] : oTypes);

            oConstructorInfoObj = oConstructorInfo.Invoke(oParams);

            return oConstructorInfoObj;
        }

        /// <summary>
        /// This method is used to get the value of a property using reflection.
        /// </summary>
        /// <param name="oInstance">Instance of the class which contains this property.</param>
        /// <param name="strPropertyName">Property Name for which value has to be searched.</param>
        /// <returns>Value of the specified property.</returns>
        public static object GetProperty(object oInstance, string strPropertyName)
        { 
            // An unknown property name makes oPropInfo null, so the next line throws
            // NullReferenceException.
            PropertyInfo oPropInfo = oInstance.GetType().GetProperty(strPropertyName); 
             
            return oPropInfo.GetValue(oInstance, null);
        }

        /// <summary>
        /// This method is used to create object dynamically without parameter. To pass parameter, 
        /// call CreateObject(Type oType, Type[] oTypes, object[] oParams) method.
        /// </summary>
        /// <param name="oType">Type of the object which has to be created dynamically</param>
        /// <returns>New instance of the specified object.</returns>
        public static object CreateObject(Type oType)
        {
            return CreateObject(oType, null, null);
        }
    }
}
