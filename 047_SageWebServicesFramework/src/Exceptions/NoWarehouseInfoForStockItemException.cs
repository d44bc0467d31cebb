/*
 * Declares a second plain exception type, adding no fields, properties or logic to Exception.
 */
using System;

namespace Sage.Web.Services.Framework.Exceptions
{
    public class NoWarehouseInfoForStockItemException : Exception
    {
        /// <summary>
        /// With no message given, Exception supplies its default text.
        /// </summary>
        public NoWarehouseInfoForStockItemException()
        {
        }

        public NoWarehouseInfoForStockItemException(string message)
            : base(message)
        {
        }

        public NoWarehouseInfoForStockItemException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
