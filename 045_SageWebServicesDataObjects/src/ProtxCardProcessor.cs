using System;

using Sage.Web.Services.CardProcessing.Common;
using Sage.Web.Services.CardProcessing.Protx;
using Sage.Accounting;
using Sage.Accounting.Common;
using Sage.ObjectStore;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Protx card proccessor
    /// </summary>
    public class ProtxCardProcessor : ICardProcessor
    {
        /// <summary>
        /// All calls pass straight through to the gateway library's processor, made once per
        /// instance.
        /// </summary>
        private CardProcessor oProtxCardProcessor;

        /// <summary>
        /// Constructor
        /// </summary>
        public ProtxCardProcessor()
        {
            oProtxCardProcessor = new CardProcessor();
        }

        /// <summary>
        /// Validates a card transaction
        /// </summary>
        /// <param name="oCardProcessingRequest">The request object containing the processing instructions</param>
        /// <returns>CardProcessingResponse containing the response from the processing request attempt</returns>
        public CardProcessingResponse Validate(CardProcessingRequest oCardProcessingRequest)
        {
            return oProtxCardProcessor.Validate(oCardProcessingRequest);
        }

        /// <summary>
        /// Carries out a Validation card processing request immediately followed by a Payment card
        /// processing request.
        /// </summary>
        /// <param name="oCardProcessingRequest">The request object containing the processing instructions</param>
        /// <returns>CardProcessingResponse containing the response from the processing request attempt</returns>
        public CardProcessingResponse Send(CardProcessingRequest oCardProcessingRequest)
        {
            // The gateway library carries out a validation and then a payment in this one call.
            return oProtxCardProcessor.Send(oCardProcessingRequest);
        }
    }

    /// <summary>
    /// A class used to wrap access to the CardEntry supplied with the accounting interface
    /// in a conjunction with intermediating collection management.
    /// </summary>
    public class CPTran
    {
        #region Private variables

        private CardEntry oCardEntity;

        #endregion

        #region Public methods

        /// <summary>
        /// Verify presence of key in the ERP and its validity
        /// </summary>
        /// <returns>True if key is present and valid, false otherwise</returns>
        public bool IsValidPrimaryKey()
        {
            // This throws if neither Create has been called first.
            return oCardEntity.IsValidPrimaryKey();
        }

        /// <summary>
        /// Create a new CardEntry object in the ERP
        /// </summary>
        /// <param name="oRequest">the Card processing request</param>
        public void Create(CardProcessingRequest oRequest, string strProcessorName)
        {
            // The entry is saved before the gateway is called, with placeholder "TBA" values, so a
            // record of the attempt exists even if the gateway call never returns; Update later
            // fills in the gateway's real values.
            oCardEntity = CardEntryFactory.Factory.CreateNew();
            oCardEntity.CPCardProcessor = strProcessorName;
            oCardEntity.TranCode = oRequest.TransactionID;
            oCardEntity.Description = oRequest.Description;
            oCardEntity.User = oRequest.Username;
            oCardEntity.Value = oRequest.Amount;
            oCardEntity.CurrencyISOCode = oRequest.Currency;
            oCardEntity.CPCardProcessorTranType = TranslateTransactionType(oRequest.TransactionType);
            // These placeholders stay in the record until Update is called with the gateway
            // response.
            oCardEntity.CardProcessorTranCode = "TBA";
            oCardEntity.SecurityKey = "TBA";
            oCardEntity.AuthNumber = "TBA";

            using (PersistentObjectTransaction oTransaction = new PersistentObjectTransaction())
            {
                oCardEntity.Update();
                oTransaction.Commit();
            }
        }

        /// <summary>
        /// Delete the card processing entry
        /// </summary>
        public void Delete()
        {
            // Also relies on Create having been called first, since the entry is only set there.
            using (PersistentObjectTransaction oTransaction = new PersistentObjectTransaction())
            {
                oCardEntity.Delete();
                oTransaction.Commit();
            }
        }

        /// <summary>
        /// Must be called after Create on the same instance, since it changes the entry Create
        /// made; it returns the saved entry's primary key as a 64-bit number.
        /// </summary>
        public long Update(CardProcessingResponse oResponse)
        {
            oCardEntity.CardProcessorTranCode = oResponse.ProcessorTransactionId;
            oCardEntity.SecurityKey = oResponse.SecurityKey;
            oCardEntity.AuthNumber = oResponse.AuthNumber;

            using (PersistentObjectTransaction oTransaction = new PersistentObjectTransaction())
            {
                oCardEntity.Update();
                oTransaction.Commit();
            }

            return oCardEntity.PrimaryKey.GetInt64();
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Maps the request's transaction type onto the accounting layer's type one to one; any
        /// value not listed is refused rather than stored with a guessed type.
        /// </summary>
        private CardProcessorTranTypeEnum TranslateTransactionType(CardTransactionTypeEnum tranType)
        {
            switch (tranType)
            {
                case CardTransactionTypeEnum.Refund:
                    return CardProcessorTranTypeEnum.Refund;

                case CardTransactionTypeEnum.Validation:
                    return CardProcessorTranTypeEnum.Validation;

                case CardTransactionTypeEnum.Payment:
                    return CardProcessorTranTypeEnum.Payment;

                case CardTransactionTypeEnum.RepeatPayment:
                    return CardProcessorTranTypeEnum.RepeatPayment;

                case CardTransactionTypeEnum.PaymentCancel:
                    return CardProcessorTranTypeEnum.PaymentCancel;

                case CardTransactionTypeEnum.RefundCancel:
                    return CardProcessorTranTypeEnum.RefundCancel;

                case CardTransactionTypeEnum.VoidTransaction:
                    return CardProcessorTranTypeEnum.VoidTransaction;

                case CardTransactionTypeEnum.VoidTransactionCancel:
                    return CardProcessorTranTypeEnum.VoidTransactionCancel;

                default:
                    throw new ArgumentOutOfRangeException("tranType");
            }
        }

        #endregion
    }
}
