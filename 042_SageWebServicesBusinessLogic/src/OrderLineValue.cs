using System;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.BusinessLogic
{
    /// <summary>
    /// This is Returns OrderLine Value information based on entered details.
    /// </summary>
    public class OrderLineValue
    {

        /// <summary>
        /// Unlike most entities here, Name works, but CalculateValues is not implemented.
        /// </summary>
        private static string  ENTITY_NAME = "orderlinevalue";
        /// <summary>
        /// Gets the name of the entity.
        /// </summary>
        public string Name
        {
            get { return ENTITY_NAME; }
        }

        /// <summary>
        /// Calculates vaule information based on Order Quote Line.
        /// </summary>
        /// <param name="OrderQuoteLine">Order Quote line.</param>
        /// <returns>vaules information.</returns>
        public ERPData CalculateValues(ERPData OrderQuoteLine)
        {
            // Every call throws, so callers get no calculated values.
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
