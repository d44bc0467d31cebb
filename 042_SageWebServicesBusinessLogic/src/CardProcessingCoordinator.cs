using Sage.Web.Services.DataObjects;
using Sage.Web.Services.CardProcessing.Common;
using Sage.Web.Services.Framework;
using System.Xml.XPath;
using Sage.ERPWebServices.SAA.Adapter;

using CalbeLor.SAA.Client;
using CalbeLor.SAA.Client.WebService;

namespace Sage.Web.Services.BusinessLogic
{
    /// <summary>
    /// Coordinator class responsible for managing the processing of credit card requests
    /// via the chosen payment gateway provider
    /// </summary>
    public class CardProcessingCoordinator
    {
        // Store the CardProcessingRequest details submitted from CRM
        private CardProcessingRequest request; 

        // Store the SAA settings
        private CardProcessingSAASettings saaSettings;

        /// <summary>
        /// Constructor 
        /// </summary>
        /// <param name="oRequest">CardProcessingRequest object chosen to process</param>
        public CardProcessingCoordinator(CardProcessingRequest oRequest)
        {
            // The request is kept by reference, so the Vendor set during ProcessRequest is visible
            // to the caller.
            request = oRequest;
            // Creating the settings logs on to the payment configuration service, so a bad
            // username or password fails here with CardProcessingConfigurationException, before
            // any processing.
            saaSettings = new CardProcessingSAASettings(oRequest.Username, oRequest.Password);
        }

        /// <summary>
        /// Provides the SAA settings for use by other classes
        /// </summary>
        public CardProcessingSAASettings SAASettings { get { return saaSettings; } }
            
        /// <summary>
        /// Processes a credit card request
        /// Returns a CardProcessingResponse object
        /// </summary>
        /// <returns>CardProcessingResponse</returns>
        public CardProcessingResponse ProcessRequest()
        {
            bool continueProcessing = true;
            ICardProcessor processor = null;
            CardProcessingResponse response = new CardProcessingResponse();
            CPTran localTransaction = null;
            string paymentGatewayName;
            
            // Vendor and gateway are looked up per company on every call, so a configuration
            // change takes effect on the next request.
            request.Vendor = saaSettings.GetVendorName(request.CompanyNumber);
            paymentGatewayName = saaSettings.GetPaymentProviderName(request.CompanyNumber);

            // Use processor class factory to instantiate a vendor specific processor
            processor = CardProcessorFactory.Create(paymentGatewayName);

            // Each stage runs only if every earlier stage succeeded. The flag is checked before
            // each stage so the method has a single return.
            if (continueProcessing)
            {
                // Validate the request object
                response = processor.Validate(request);
                // When validation fails, the validator's response is returned as it is, and no
                // local transaction is ever created.
                if (response.Status != CardTransactionStatusEnum.Success)
                {
                    // Request not valid - stop now
                    continueProcessing = false;
                }
            }

            if (continueProcessing)
            {
                // Log the request locally
                localTransaction = new CPTran();
                // The local record is written before the gateway is contacted, so no card is
                // charged unless a record exists to update afterwards.
                localTransaction.Create(request, paymentGatewayName);
                if (!localTransaction.IsValidPrimaryKey())
                {
                    // Unable to log request so stop now
                    response.ErrorCode = 21;
                    // Error 21 means the local record could not be stored. The message text is
                    // looked up from that code.
                    response.Status = CardTransactionStatusEnum.Failed;
                    response.ErrorMessage = CardProcessingErrorProvider.GetErrorMessage(response.ErrorCode);
                    response.StatusDetail = "";
                    continueProcessing = false;
                }
            }

            if (continueProcessing)
            {
                // Send the request to the payment provider
                response = processor.Send(request);
                if (response.Status != CardTransactionStatusEnum.Success)
                {
                    // A referred payment keeps its local record and is stored as Failed. Any other
                    // non-success result removes the record.
                    if (response.Status == CardTransactionStatusEnum.Referred)
                    {
                        // Referred - convert it to failed
                        response.Status = CardTransactionStatusEnum.Failed;
                    }
                    else
                    {
                        // Failed - delete the local transaction object and stop now
                        localTransaction.Delete();
                        // After the delete, localTransaction must not be used again, which is why
                        // the final update is also gated on the flag.
                        continueProcessing = false;
                    }
                }
            }

            // Finally update the local transaction object
            if(continueProcessing)
            {
                // Update returns the identifier of the stored transaction, and that identifier is
                // handed back to CRM.
                response.CPTranID = localTransaction.Update(response);
            }
            return response;
        }
    }
}
