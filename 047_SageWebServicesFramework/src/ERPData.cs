/*
 * Holds one record read from or written to the accounting system as a name-to-value dictionary,
 * tagged with an update token and a change type. Its typed accessors check the stored object's
 * runtime type instead of converting it. Records sort by their token: CompareTo left-pads each
 * comma-separated part of the token to ten characters, so numeric parts compare by size. List.Sort
 * in ERPDataList.Paginate relies on this order.
 */
using System;
using System.Collections.Generic;

namespace Sage.Web.Services.Framework
{
    public class ERPData : System.IComparable
    {
        public static string FOREIGN_ID = "ForeignID";

        private Dictionary<string, object> dataList;
        private ERPChangeTypeEnum changeType;
        private string updateToken;

        /// <summary>
        /// The token and change type are fixed here, since neither property has a setter; the
        /// parameterless constructor uses an empty token and Read.
        /// </summary>
        public ERPData(string token, ERPChangeTypeEnum change)
        {
            dataList = new Dictionary<string, object>();
            updateToken = token;
            changeType = change;
        }

        /// <summary>
        /// Create an ERP Data item with no token.
        /// </summary>
        public ERPData()
        {
            dataList = new Dictionary<string, object>();
            updateToken = "";
            changeType = ERPChangeTypeEnum.Read;
        }

        /// <summary>
        /// Exposes the live dictionary, so callers add and change entries directly; the accessors
        /// below read from it.
        /// </summary>
        public Dictionary<string, object> DataList { get { return dataList; } }

        public string Token { get { return updateToken; } }

        public ERPChangeTypeEnum ChangeType
        {
            get
            {
                return changeType;
            }
        }
        
        /// <summary>
        /// Splits input on the delimiter, left-pads every part to totalLength and joins the parts
        /// with no separator. With "12,3", ',', '0' and 10 the result is "0000000012" followed by
        /// "0000000003". A part longer than totalLength is kept whole, and null or empty input
        /// gives an empty string.
        /// </summary>
        private string PadTokens(string input, char deliminator, char paddingChar, int totalLength)
        {
            string output = string.Empty;

            if (string.IsNullOrEmpty(input))
            {
                return output;
            }

            string[] splitTokens = input.Split(deliminator);

            foreach (string element in splitTokens)
            {
                output = output + element.PadLeft(totalLength, paddingChar);
            }

            return output;
        }

        /// <summary>
        /// Get an object with the specific key in the datalist of the ERPData item.
        /// </summary>
        /// <param name="key">The key of the item</param>
        /// <returns>The value of the item</returns>
        public object GetObject(string key)
        {
            // A missing key throws ArgumentOutOfRangeException; a key stored with a null value
            // returns null.
            if (!DataList.ContainsKey(key))
            {
                throw new ArgumentOutOfRangeException("key", string.Format("The DataList of the ERPData object does not contain the specified key \"{0}\".", key));
            }

            object dataObject = null;

            if (!DataList.TryGetValue(key, out dataObject))
            {
                throw new ArgumentOutOfRangeException("key", string.Format("The DataList of the ERPData object does not contain the specified key \"{0}\".", key));
            }

            return dataObject;
                // Returns null if the key is available but the value is null.
        }

        /// <summary>
        /// Only a missing key yields defaultValue; a key stored with null still returns null, not
        /// the default.
        /// </summary>
        public object GetObject(string key, object defaultValue)
        {
            if (!DataList.ContainsKey(key))
            {
                return defaultValue;
            }

            object dataObject = null;

            if (!DataList.TryGetValue(key, out dataObject))
            {
                return defaultValue;
            }

            return dataObject;
                // Returns null if the key is available but the value is null
        }

        /// <summary>
        /// Get a string with the specific key in the datalist of the ERPData item.
        /// </summary>
        /// <param name="key">The key of the item</param>
        /// <returns>The value of the item</returns>
        public string GetString(string key)
        {
            object dataObject = GetObject(key);

            // The type test fails on null, so a stored null throws here just as a non-string value
            // does. No conversion from other types is tried.
            if (!(dataObject is string))
            {
                throw new ArgumentOutOfRangeException("key", string.Format("The item with the specified key \"{0}\" is not of the expected type \"string\".", key));
            }

            return Convert.ToString(dataObject);
        }

        public string GetString(string key, string defaultValue)
        {
            // When the key is missing, the default goes through the same type test, so a null
            // default also throws.
            object dataObject = GetObject(key, defaultValue);

            if (!(dataObject is string))
            {
                throw new ArgumentOutOfRangeException("key", string.Format("The item with the specified key \"{0}\" is not of the expected type \"string\".", key));
            }

            return Convert.ToString(dataObject);
        }
                
        public int GetInt(string key)
        {
            object dataObject = GetObject(key);

            // Only a boxed int passes. A stored long, short or numeric string throws instead of
            // being converted, and GetDecimal and GetBoolean follow the same rule for their types.
            if (!(dataObject is int))
            {
                throw new ArgumentOutOfRangeException("key", string.Format("The item with the specified key \"{0}\" is not of the expected type \"int\".", key));
            }

            return Convert.ToInt32(dataObject);
        }

        public decimal GetDecimal(string key)
        {
            object dataObject = GetObject(key);

            if (!(dataObject is decimal))
            {
                throw new ArgumentOutOfRangeException("key", string.Format("The item with the specified key \"{0}\" is not of the expected type \"decimal\".", key));
            }

            return Convert.ToDecimal(dataObject);
        }

        public bool GetBoolean(string key)
        {
            object dataObject = GetObject(key);

            if (!(dataObject is bool))
            {
                throw new ArgumentOutOfRangeException("key", string.Format("The item with the specified key \"{0}\" is not of the expected type \"bool\".", key));
            }

            return Convert.ToBoolean(dataObject);
        }

        public bool? GetNullableBoolean(string key)
        {
            object dataObject = GetObject(key);

            // Null is allowed here, unlike in GetBoolean; a boxed bool passes the nullable test
            // below.
            if (dataObject == null)
                return null;

            if (!(dataObject is bool?))
            {
                throw new ArgumentOutOfRangeException("key", string.Format("The item with the specified key \"{0}\" is not of the expected type \"Nullable<bool>\".", key));
            }

            return (bool?)dataObject;
        }

        /// <summary>
        /// A null or non-ERPData argument throws ArgumentException. The tokens "2" and "10" pad to
        /// "0000000002" and "0000000010", so 2 sorts first, whereas comparing the raw strings would
        /// put "10" first. An empty token pads to an empty string and sorts before any other.
        /// </summary>
        public int CompareTo(Object obj)
        {
            ERPData dataToCompare = obj as ERPData;

            if (dataToCompare == null)
            {
                throw new System.ArgumentException("Can only compare objects of the same type");
            }

           
            string myToken = this.PadTokens(this.updateToken, ',', '0', 10);
            string compareToken = this.PadTokens(dataToCompare.updateToken, ',', '0', 10);

            // Uses the culture-sensitive string comparison. For digit-only tokens with the same
            // number of parts, each at most ten digits, this matches numeric order part by part.
            return myToken.CompareTo(compareToken);
        }
    }
}
