/*
 * Declares an exception with no state beyond what Exception itself stores.
 */
using System;

namespace Sage.Web.Services.Framework.Exceptions
{
    public class AlteredTaxRateException : Exception
    {
        public AlteredTaxRateException()
        {
        }

        public AlteredTaxRateException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Wrapping keeps the underlying failure reachable through InnerException.
        /// </summary>
        public AlteredTaxRateException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
