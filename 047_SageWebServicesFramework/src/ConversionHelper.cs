using System;
using System.Linq;
using System.Text;

namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Static helpers that turn eight byte row version values into text and compare them.
    /// </summary>
    public class ConversionHelper
    {
        /// <summary>
        /// Method used to converet a byte array to string for database string processing.
        /// Each byte is converted into three character string after coversion.
        /// </summary>
        /// <param name="bytes">bytes array to to be converted</param>
        /// <returns>String representation of the input byte array.</returns>
        public static string ByteArrayToString(byte[] bytes)
        {
            StringBuilder strArray = new StringBuilder();

            for (int i = 0; i < bytes.Length; i++)
            {
                if (i > 0)
                {
                    strArray.Append(",");
                }

                strArray.Append(string.Format("{0:000}", bytes.GetValue(i)));
            }

            return strArray.ToString();
        }

        //Delete Shared folder log needs the Oplock on seperated with , and only one ,won't pad.

        /// <summary>
        /// Method used to converet a byte array to string for database string processing.
        /// Each byte is converted into its string value without padding.
        /// </summary>
        /// <param name="bytes">bytes array to to be converted</param>
        /// <returns>String representation of the input byte array.</returns>
        public static string ByteArrayToDeleteLogString(byte[] bytes)
        {
            StringBuilder strArray = new StringBuilder();

            for (int i = 0; i < bytes.Length; i++)
            {
                if (i > 0)
                {
                    strArray.Append(",");
                }

                strArray.Append(string.Format("{0:0}", bytes.GetValue(i)));
            }

            return strArray.ToString();
        }

        /// <summary>
        /// Method used convert a string represantion back into a byte array of length 8 used for Oplocks
        /// </summary>
        /// <param name="strValue">The string to be parsed to an array</param>
        /// <returns>Array containg parsed string</returns>
        /// <remarks>
        /// If the string value argument is empty, this method will return an empty byte array.
        /// </remarks>
        public static byte[] StringToByteArray(string strValue)
        {
            // A null or empty string gives a zero length array, not eight zero bytes.
            if (string.IsNullOrEmpty(strValue))
            {
                return new byte[0];
            }

            // The result is always eight bytes; fewer parts leave trailing zeros and more than
            // eight parts throw IndexOutOfRangeException.
            byte[] byteArray = new byte[8];
            string[] splitArray = new string[8];

            try
            {
                splitArray = strValue.Split(",".ToCharArray());
                for (int i = 0; i < splitArray.GetLength(0); i++)
                {
                    // Each part must parse as 0 to 255, so both padded ("001") and unpadded ("1")
                    // forms read back the same.
                    byteArray[i] = Convert.ToByte(splitArray.GetValue(i));
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }

            return byteArray;
        }


        /// <summary>
        /// Writes two uppercase hex digits per byte after a "0x" prefix, so {1, 255} becomes
        /// "0x01FF".
        /// </summary>
        public static string ByteArrayToHexString(byte[] bytes)
        {
            StringBuilder hex = new StringBuilder();
            hex.Append("0x");
            foreach (byte b in bytes)
            {
                hex.Append(b.ToString("X2"));
            }
            return hex.ToString();
        }

        /// <summary>
        /// Compares two eight byte values as big endian numbers, first byte most significant; equal
        /// arrays return false.
        /// </summary>
        public static bool oplockGreaterThan(byte[] bytes1, byte[] bytes2)
        {
            bool result = false;

            // Both arrays must be exactly eight bytes long or an exception is thrown.
            if (bytes1.Length != 8 || bytes2.Length != 8 || bytes1.Length != bytes2.Length)
            {
                throw new Exception("Byte arrays are not oplock length.");
            }
            int i = 0;
            int y;
            int z;

            foreach (byte b in bytes2)
            {
                y = Convert.ToInt16(bytes1[i]);
                z = Convert.ToInt16(bytes2[i]);
                // The first differing byte decides the result; later bytes are not examined.
                if (y > z)
                {
                    result = true;
                    break;
                }
                if (y < z)
                {
                    break;
                }
                i++;
            }

            return result;


        }

    }
}
