using System;

namespace Sage.Web.Services.Framework
{

    public enum ERPAddressType
    {
        Primary,
        Shipping
    }

    /// <summary>
    /// Compares tick values against a single UTC instant captured once, when the type is first
    /// used.
    /// </summary>
    public class DateTimeComparer
    {
        private Int64 baseTime;

        private DateTimeComparer(Int64 baseTime)
        {
            this.baseTime = baseTime;
        }
        /// <summary>
        /// Fixed at type initialisation, so "earlier" means earlier than that moment, not earlier
        /// than the time of the call.
        /// </summary>
        private static DateTimeComparer baseComparer = new DateTimeComparer(DateTime.UtcNow.Ticks);
        public static Boolean IsEarlier(Int64 ticks)
        {
            // ticks must be UTC; local-time ticks would be offset by the zone difference.
            return ticks < baseComparer.baseTime;
        }
    }

    public abstract class ConvertFromEnum
    {
        /// <summary>
        /// Convert the value of the enum to a string.
        /// </summary>
        /// <param name="updatedType">The enum value to convert</param>
        /// <returns>The converted value</returns>
        public static String ActionTypeToString(ERPTransactionActionEnum updatedType)
        {
            // Strings are the enum names without the leading "S", so these values do not parse
            // back through StringToActionType.
            switch (updatedType)
            {
                case ERPTransactionActionEnum.SInternal:
                    return "Internal";
                case ERPTransactionActionEnum.SPending:
                    return "Pending";
                case ERPTransactionActionEnum.SDeleted:
                    return "Deleted";
                case ERPTransactionActionEnum.SUpdated:
                    return "Updated";
                default:
                    throw new ApplicationException("Unknown ActionType specified :" + updatedType);
            }
        }
    }

    public abstract class ConvertToEnum
    {
        /// <summary> Convert the string provided into one of the ERPTransactionActionEnum values
        /// </summary>
        /// <param name="updatedType">The string value to convert</param>
        /// <returns>The mapped enum</returns>
        public static ERPTransactionActionEnum StringToActionType(String updatedType)
        {
            // Parsing is case-insensitive but needs the full member name such as "SUpdated"; an
            // unknown or empty string throws ArgumentException, and null throws
            // ArgumentNullException.
            ERPTransactionActionEnum retVal = (ERPTransactionActionEnum)Enum.Parse(typeof(ERPTransactionActionEnum), updatedType, true);
            return retVal;
        }
    }


}
