using System;
using Sage.Web.Services.CardProcessing.Common;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Builds card processors by name through the injection container.
    /// </summary>
    public class CardProcessorFactory
    {
        /// <summary>
        /// Creates an instance of a card processor based on a resource key.
        /// </summary>
        /// <param name="processorName">the name of the card processor registration</param>
        /// <returns>the card processor</returns>
        public static ICardProcessor Create(string processorName)
        {
            ICardProcessor newProcessor = null;

            try
            {
                newProcessor = InjectionFactory<ICardProcessor>.CreateInstance(processorName);
            }
            catch
            {
                //since card processors maybe create using the injection framework
                //or the built-in method - based on the configurations of the web.config
                //and the system admin - we must ensure that a card processor is created.
                throw new Exception("Unable to create card processor, ensure web.config and system admin are configured correctly.");
            }
            return newProcessor;
        }
    }
}
