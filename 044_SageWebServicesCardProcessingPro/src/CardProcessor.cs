/*
 * Validates card transactions and sends them to a remote card processor as HTTP form posts, then
 * turns the processor's text replies into CardProcessingResponse objects. Validate and Send each
 * switch on the request's transaction type and call a per-type checker or body builder. Send does
 * not run the checks itself, so a caller that wants them must call Validate first and go on only
 * when the status is NotProcessed. Every builder ends in PostTransaction, which looks up the
 * service URL for the company and type, posts the form, and reads the Name=Value reply lines with
 * FindField and TranslateStatus. Failed replies go to ProtxErrorCoordinator, whose lookup table
 * maps the processor's numeric error prefixes to the adapter's error codes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Sage.Web.Services.CardProcessing.Common;
using System.Net;
using System.IO;
using System.Web;
using Sage.ERPWebServices.SAA.Adapter;
using Sage.ERPWebServices.SAA.Adapter.WebService;

namespace Sage.Web.Services.CardProcessing.Protx
{
    /// <summary>
    /// Maps a failed reply's StatusDetail to an adapter error code and message. Its lookup table is
    /// filled in the constructor and only read after that.
    /// </summary>
    class ProtxErrorCoordinator
    {
        /// <summary>
        /// Each array groups the processor codes that point at one request field. The group a code
        /// sits in decides which number in errorCodes it maps to.
        /// </summary>
        private static string[] cardHolderNameErrors = { "3058", "3059", "5012", "5024" };
        private static string[] cv2Errors = { "3057", "5017", "5018", "5019" };
        private static string[] issueNumberErrors = { "3053", "4023", "4024", "4025" };
        private static string[] expiryDateErrors = { "3050", "3052", "5014", "5028", "5013" };
        private static string[] startDateErrors = { "3049", "5016", "5027" };
        private static string[] cardNumberErrors = { "3048", "3051", "3062", "4022", "4048", "5010", "5011", "5026", "3064", "3065", "3066" };
        private static string[] postCodeErrors = { "3016", "3027", "3090", "5022", "5023" };
        private static string[] addressErrors = { "3015", "3028", "3089", "3091", "5020", "5021" };
        private static string[] descriptionErrors = { "3013", "3036", "3082" };
        private static string[] amountErrors = { "3004", "3005", "3006", "3031", "3032", "3056", "4009" };
        private static string[] currencyErrors = { "3003", "3045", "4008" };

        /// <summary>
        /// The eleven groups must stay in the same order as errorCodes, position by position: group
        /// 0 pairs with errorCodes[0], group 1 with errorCodes[1], and so on.
        /// </summary>
        private static string[][] allErrorCodes = {
                                                      cardHolderNameErrors,
                                                      cv2Errors,
                                                      issueNumberErrors,
                                                      expiryDateErrors,
                                                      startDateErrors,
                                                      cardNumberErrors,
                                                      postCodeErrors,
                                                      addressErrors,
                                                      descriptionErrors,
                                                      amountErrors,
                                                      currencyErrors
                                                  };

        /// <summary>
        /// Adapter error numbers, one for each group in allErrorCodes. Reordering either array on
        /// its own reassigns every code after the change. Adding a group without adding a number
        /// here makes the constructor throw IndexOutOfRangeException.
        /// </summary>
        private static short[] errorCodes = { 13, 17, 28, 16, 27, 15, 19, 18, 26, 25, 20 };

        private Dictionary<string, short> oErrorLookup = new Dictionary<string, short>();

        public ProtxErrorCoordinator()
        {
            // i tracks the group index while the groups are flattened into one lookup. For example
            // "3057" sits in the second group (i = 1), so it maps to errorCodes[1], which is 17.
            short i = 0;
            foreach (string[] a in allErrorCodes)
            {
                foreach (string s in a)
                {
                    // Dictionary.Add throws ArgumentException on a repeated key. A code listed in
                    // two groups would therefore make construction fail, and every CardProcessor
                    // with it. The lists as shown contain no repeats.
                    oErrorLookup.Add(s, errorCodes[i]);
                }
                i++;
            }
        }

        /// <summary>
        /// Populates an error message based on an error occurring
        /// and the resultant responses status
        /// </summary>
        /// <param name="oResponse">The response</param>
        internal void PopulateErrorMessage(CardProcessingResponse oResponse)
        {
            // Takes the processor's numeric prefix from the detail text, so " 3057 : text" gives
            // "3057".
            string strErrorCode = ExtractErrorCode(oResponse.StatusDetail);

            // These two statuses win over the lookup. A NOTAUTHED or REJECTED reply always reports
            // CardAuthorisationFailed, whatever detail code it carries.
            if (oResponse.Status == CardTransactionStatusEnum.CardAuthorisationFailed ||
                oResponse.Status == CardTransactionStatusEnum.RejectedAVSCV2Check)
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.CardAuthorisationFailed;
            }
            else if (oErrorLookup.ContainsKey(strErrorCode))
            {
                // A known code points the client at the field at fault. Codes not in the table,
                // including the empty string returned when the detail has no colon, fall through
                // to the generic CardProcessorError. No key in the table is empty, so the empty
                // string never matches.
                oResponse.ErrorCode = oErrorLookup[strErrorCode];
            }
            else
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.CardProcessorError;
            }

            // The message is set once, after all three branches, so it always follows the final
            // code.
            oResponse.ErrorMessage = CardProcessingErrorProvider.GetErrorMessage(oResponse.ErrorCode);
        }

        /// <summary>
        /// Returns the trimmed text before the first colon, or an empty string when there is no
        /// colon. " 4022 : text" gives "4022", while "Timeout" gives "".
        /// </summary>
        private string ExtractErrorCode(string strErrorText)
        {
            string strErrorCode = "";

            if (strErrorText.Contains(":"))
            {
                strErrorCode = strErrorText.Substring(0, strErrorText.IndexOf(":")).Trim();
            }

            return strErrorCode;
        }

    }
    /// <summary>
    /// Holds one validator and one error coordinator for its whole lifetime and uses them for every
    /// request it handles.
    /// </summary>
    public class CardProcessor : ICardProcessor
    {
        /// <summary>
        /// Runs the processor-independent card checks for payments. Its result status decides
        /// whether ValidatePayment goes on to its own checks.
        /// </summary>
        private CardDetailsValidator oCardDetailsValidator = new CardDetailsValidator();
        /// <summary>
        /// The coordinator builds its lookup table in its own constructor, so the table is built
        /// once for each CardProcessor.
        /// </summary>
        private ProtxErrorCoordinator oErrorCoordinator = new ProtxErrorCoordinator();

        /// <summary>
        /// Default constructor
        /// </summary>
        public CardProcessor()
        {
        }

        /// <summary>
        /// Validates the transaction request.
        /// </summary>
        /// <param name="oCardProcessingRequest">The card processing request.</param>
        /// <returns>
        /// The card processing response
        /// </returns>
        public CardProcessingResponse Validate(CardProcessingRequest oCardProcessingRequest)
        {
            CardProcessingResponse oResponse = new CardProcessingResponse();

            // Payment and Deferred share one set of checks, and so do Repeat and RepeatDeferred.
            // Void and Abort also share checks, although Send routes them to different builders
            // because their TxType differs.
            switch (oCardProcessingRequest.TransactionType)
            {
                case CardTransactionTypeEnum.Payment:
                case CardTransactionTypeEnum.Deferred:
                    oResponse = ValidatePayment(oCardProcessingRequest);
                    break;
                case CardTransactionTypeEnum.Refund:
                    oResponse = ValidateRefund(oCardProcessingRequest);
                    break;
                case CardTransactionTypeEnum.Repeat:
                case CardTransactionTypeEnum.RepeatDeferred:
                    oResponse = ValidateRepeat(oCardProcessingRequest);
                    break;
                case CardTransactionTypeEnum.Release:
                    oResponse = ValidateRelease(oCardProcessingRequest);
                    break;
                case CardTransactionTypeEnum.Void:
                case CardTransactionTypeEnum.Abort:
                    oResponse = ValidateAbortAndVoid(oCardProcessingRequest);
                    break;
                // Any other type fails with UnrecognisedTransactionType and an empty StatusDetail,
                // and no other check is run.
                default:
                    oResponse = new CardProcessingResponse();
                    oResponse.Status = CardTransactionStatusEnum.Failed;
                    oResponse.ErrorCode = ErrorCodes.UnrecognisedTransactionType;
                    oResponse.ErrorMessage = CardProcessingErrorProvider.GetErrorMessage(oResponse.ErrorCode);
                    oResponse.StatusDetail = "";
                    break;
            }
            return oResponse;
        }

        /// <summary>
        /// Runs the shared card checks first, then this processor's own limits. A status of
        /// NotProcessed on return means every check passed. Failed means the code of the first
        /// failing check is set.
        /// </summary>
        private CardProcessingResponse ValidatePayment(CardProcessingRequest oRequest)
        {
            CardProcessingResponse oResponse = new CardProcessingResponse();

            //Validate standard card details
            //----------------------------------------------------
            oCardDetailsValidator.Validate(oRequest, oResponse);
            //----------------------------------------------------

            // if still valid then continue to the processor specific checks
            if (oResponse.Status == CardTransactionStatusEnum.NotProcessed)
            {
                // Starts as Failed so that any branch setting an error code leaves the status
                // failed. Only the final else clears it.
                CardTransactionStatusEnum oStatus = CardTransactionStatusEnum.Failed;

                // The checks run in order and stop at the first failure. A request with no vendor
                // and an amount of 0 reports only VendorNameNotSupplied.
                if (string.IsNullOrEmpty(oRequest.Vendor))
                {
                    oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.VendorNameNotSupplied;
                }
                else if (oRequest.Amount < 1 || oRequest.Amount > 100000)
                {
                    // The amount must lie between 1 and 100000 inclusive. 0.99 and 100000.01 both
                    // fail, while 1 and 100000 pass.
                    oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.AmountOutOfRange;
                }
                else if (oRequest.Description.Length > 100)
                {
                    // The length limits are: description 100, card holder 50, card number 20,
                    // billing address 200 and post code 10 characters. A 101-character description
                    // fails here before the card holder is looked at.
                    oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.DescriptionTooLong;
                }
                else if (oRequest.CardHolder.Length > 50)
                {
                    oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.CardHolderNameTooLong;
                }
                else if (oRequest.CardNumber.Length > 20)
                {
                    oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.CardNumberInvalid;
                }
                else if (oRequest.BillingAddress.Length > 200)
                {
                    oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.BillingAddressTooLong;
                }
                else if (oRequest.BillingPostCode.Length > 10)
                {
                    oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.BillingPostCodeTooLong;
                }
                else
                {
                    oStatus = CardTransactionStatusEnum.NotProcessed;
                }

                // The status is written only inside this block. A failure from the card details
                // validator therefore keeps the status and code that validator set.
                oResponse.Status = oStatus;
            }

            // Only errors set a non-zero error code, so if there
            // is an error, find the appropriate error message and status details
            // for the client.
            //----------------------------------------------------------------
            if (oResponse.ErrorCode != 0)
            {
                // This runs both for this method's own failures and for codes set by the card
                // details validator.
                oResponse.ErrorMessage = CardProcessingErrorProvider.GetErrorMessage(oResponse.ErrorCode);
                oResponse.StatusDetail = "";
            }

            return oResponse;
        }
        /// <summary>
        /// Checks a repeat against the earlier transaction it repeats. Unlike a payment it needs a
        /// currency and the four related fields, and it has no card details.
        /// </summary>
        private CardProcessingResponse ValidateRepeat(CardProcessingRequest oRequest)
        {
            CardProcessingResponse oResponse = new CardProcessingResponse();
            CardTransactionStatusEnum oStatus = CardTransactionStatusEnum.Failed;

            if (string.IsNullOrEmpty(oRequest.Vendor))
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.VendorNameNotSupplied;
            }
            else if (oRequest.Amount < 1 || oRequest.Amount > 100000)
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.AmountOutOfRange;
            }
            else if (string.IsNullOrEmpty(oRequest.Currency))
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.NoCurrency;
            }
            else if (oRequest.Description.Length > 100)
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.DescriptionTooLong;
            }
            else if (oRequest.RelatedProcessorTransactionId.Length != 38)
            {
                // The related processor transaction id must be exactly 38 characters, and the
                // related security key below exactly 10. Any other length, including 0, fails.
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.RelatedProcessorTransactionIdInvalid;
            }
            else if (string.IsNullOrEmpty(oRequest.RelatedTransactionId))
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.RelatedTransactionIdInvalid;
            }
            else if (oRequest.RelatedSecurityKey.Length != 10)
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.RelatedSecurityKeyInvalid;
            }
            else if (string.IsNullOrEmpty(oRequest.RelatedAuthNumber))
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.RelatedAuthNumberInvalid;
            }
            else
            {
                oStatus = CardTransactionStatusEnum.NotProcessed;
            }

            // Set whether or not a check failed: Failed after any error, NotProcessed when every
            // check passes.
            oResponse.Status = oStatus;
            // Only errors set a non-zero error code, so if there
            // is an error, find the appropriate error message and status details
            // for the client.
            //----------------------------------------------------------------
            if (oResponse.ErrorCode != 0)
            {
                oResponse.ErrorMessage = CardProcessingErrorProvider.GetErrorMessage(oResponse.ErrorCode);
                oResponse.StatusDetail = "";
            }

            return oResponse;
        }

        /// <summary>
        /// Matches the repeat checks in the same order, except that no amount range check is made
        /// for a refund.
        /// </summary>
        private CardProcessingResponse ValidateRefund(CardProcessingRequest oRequest)
        {
            CardProcessingResponse oResponse = new CardProcessingResponse();
            CardTransactionStatusEnum oStatus = CardTransactionStatusEnum.Failed;

            if (string.IsNullOrEmpty(oRequest.Vendor))
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.VendorNameNotSupplied;
            }
            else if (string.IsNullOrEmpty(oRequest.Currency))
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.NoCurrency;
            }
            else if (oRequest.Description.Length > 100)
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.DescriptionTooLong;
            }
            else if (oRequest.RelatedProcessorTransactionId.Length != 38)
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.RelatedProcessorTransactionIdInvalid;
            }
            else if (string.IsNullOrEmpty(oRequest.RelatedTransactionId))
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.RelatedTransactionIdInvalid;
            }
            else if (oRequest.RelatedSecurityKey.Length != 10)
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.RelatedSecurityKeyInvalid;
            }
            else if (string.IsNullOrEmpty(oRequest.RelatedAuthNumber))
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.RelatedAuthNumberInvalid;
            }
            else
            {
                oStatus = CardTransactionStatusEnum.NotProcessed;
            }

            oResponse.Status = oStatus;
            // Only errors set a non-zero error code, so if there
            // is an error, find the appropriate error message and status details
            // for the client.
            //----------------------------------------------------------------
            if (oResponse.ErrorCode != 0)
            {
                oResponse.ErrorMessage = CardProcessingErrorProvider.GetErrorMessage(oResponse.ErrorCode);
                oResponse.StatusDetail = "";
            }

            return oResponse;
        }

        /// <summary>
        /// Checks the amount range but not currency or description, matching the fields
        /// ProcessRelease sends.
        /// </summary>
        private CardProcessingResponse ValidateRelease(CardProcessingRequest oRequest)
        {
            CardProcessingResponse oResponse = new CardProcessingResponse();
            CardTransactionStatusEnum oStatus = CardTransactionStatusEnum.Failed;

            if (string.IsNullOrEmpty(oRequest.Vendor))
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.VendorNameNotSupplied;
            }
            else if (oRequest.Amount < 1 || oRequest.Amount > 100000)
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.AmountOutOfRange;
            }
            else if (oRequest.RelatedProcessorTransactionId.Length != 38)
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.RelatedProcessorTransactionIdInvalid;
            }
            else if (string.IsNullOrEmpty(oRequest.RelatedTransactionId))
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.RelatedTransactionIdInvalid;
            }
            else if (oRequest.RelatedSecurityKey.Length != 10)
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.RelatedSecurityKeyInvalid;
            }
            else if (string.IsNullOrEmpty(oRequest.RelatedAuthNumber))
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.RelatedAuthNumberInvalid;
            }
            else
            {
                oStatus = CardTransactionStatusEnum.NotProcessed;
            }

            oResponse.Status = oStatus;
            // Only errors set a non-zero error code, so if there
            // is an error, find the appropriate error message and status details
            // for the client.
            //----------------------------------------------------------------
            if (oResponse.ErrorCode != 0)
            {
                oResponse.ErrorMessage = CardProcessingErrorProvider.GetErrorMessage(oResponse.ErrorCode);
                oResponse.StatusDetail = "";
            }

            return oResponse;
        }

        /// <summary>
        /// Void and Abort send no amount, currency or description. Only the vendor and the four
        /// related-transaction fields are checked.
        /// </summary>
        private CardProcessingResponse ValidateAbortAndVoid(CardProcessingRequest oRequest)
        {
            CardProcessingResponse oResponse = new CardProcessingResponse();
            CardTransactionStatusEnum oStatus = CardTransactionStatusEnum.Failed;

            // Validate
            if (string.IsNullOrEmpty(oRequest.Vendor))
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.VendorNameNotSupplied;
            }
            else if (oRequest.RelatedProcessorTransactionId.Length != 38)
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.RelatedProcessorTransactionIdInvalid;
            }
            else if (string.IsNullOrEmpty(oRequest.RelatedTransactionId))
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.RelatedTransactionIdInvalid;
            }
            else if (oRequest.RelatedSecurityKey.Length != 10)
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.RelatedSecurityKeyInvalid;
            }
            else if (string.IsNullOrEmpty(oRequest.RelatedAuthNumber))
            {
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.RelatedAuthNumberInvalid;
            }
            else
            {
                oStatus = CardTransactionStatusEnum.NotProcessed;
            }

            oResponse.Status = oStatus;
            // Only errors set a non-zero error code, so if there
            // is an error, find the appropriate error message and status details
            // for the client.
            //----------------------------------------------------------------
            if (oResponse.ErrorCode != 0)
            {
                oResponse.ErrorMessage = CardProcessingErrorProvider.GetErrorMessage(oResponse.ErrorCode);
                oResponse.StatusDetail = "";
            }

            return oResponse;
        }

        /// <summary>
        /// Sends the specified transaction request.
        /// </summary>
        /// <param name="oCardProcessingRequest">The transaction request.</param>
        /// <returns>
        /// The card processing response.
        /// </returns>
        public CardProcessingResponse Send(CardProcessingRequest oCardProcessingRequest)
        {
            // Send does no validation of its own. Each Process method posts whatever values the
            // request holds.
            CardProcessingResponse oResponse;

            switch (oCardProcessingRequest.TransactionType)
            {
                case CardTransactionTypeEnum.Payment:
                case CardTransactionTypeEnum.Deferred:
                    oResponse = ProcessPayment(oCardProcessingRequest);
                    break;
                case CardTransactionTypeEnum.Refund:
                    oResponse = ProcessRefund(oCardProcessingRequest);
                    break;
                case CardTransactionTypeEnum.Repeat:
                case CardTransactionTypeEnum.RepeatDeferred:
                    oResponse = ProcessRepeat(oCardProcessingRequest);
                    break;
                case CardTransactionTypeEnum.Release:
                    oResponse = ProcessRelease(oCardProcessingRequest);
                    break;
                case CardTransactionTypeEnum.Void:
                    oResponse = ProcessVoid(oCardProcessingRequest);
                    break;
                // Void and Abort are validated alike but sent with different TxType values.
                case CardTransactionTypeEnum.Abort:
                    oResponse = ProcessAbort(oCardProcessingRequest);
                    break;
                // Unknown types fail here the same way as in Validate, and nothing is posted.
                default:
                    oResponse = new CardProcessingResponse();
                    oResponse.Status = CardTransactionStatusEnum.Failed;
                    oResponse.ErrorCode = ErrorCodes.UnrecognisedTransactionType;
                    oResponse.ErrorMessage = CardProcessingErrorProvider.GetErrorMessage(oResponse.ErrorCode);
                    oResponse.StatusDetail = "";
                    break;
            }
            return oResponse;
        }

        /// <summary>
        /// Builds the form body for a sale, one field at a time. Each value is URL-encoded, so an
        /// &amp; or = inside a description cannot split the body. Amounts go through
        /// Decimal.Round(value, 2), which rounds half to even: 12.345 is sent as 12.34 and 12.355
        /// as 12.36.
        /// </summary>
        private CardProcessingResponse ProcessPayment(CardProcessingRequest oRequest)
        {
            // Every body starts with protocol version 2.22. PostTransaction appends the account
            // fields at the end.
            string strPostText = "VPSProtocol=2.22";

            // Send routes only Payment and Deferred here, so any type other than Payment is sent
            // as DEFERRED.
            if (oRequest.TransactionType == CardTransactionTypeEnum.Payment)
            {
                strPostText = strPostText + "&TxType=PAYMENT";
            }
            else
            {
                strPostText = strPostText + "&TxType=DEFERRED";
            }

            // Vendor
            strPostText = strPostText + "&Vendor=" + HttpUtility.UrlEncode(oRequest.Vendor);

            // VendorTxCode
            strPostText = strPostText + "&VendorTxCode=" + HttpUtility.UrlEncode(oRequest.TransactionID);

            // Amount
            strPostText = strPostText + "&Amount=" + HttpUtility.UrlEncode(
                Decimal.Round(oRequest.Amount, 2).ToString());

            // Currency
            strPostText = strPostText + "&Currency=" + HttpUtility.UrlEncode(oRequest.Currency);

            // Description
            strPostText = strPostText + "&Description=" + HttpUtility.UrlEncode(oRequest.Description);

            // CardHolder
            strPostText = strPostText + "&CardHolder=" + HttpUtility.UrlEncode(oRequest.CardHolder);

            // CardNumber
            strPostText = strPostText + "&CardNumber=" + HttpUtility.UrlEncode(oRequest.CardNumber);

            // ExpiryDate makes “MMYY”.
            strPostText = strPostText + "&ExpiryDate=" + HttpUtility.UrlEncode(
                oRequest.ExpiryDate.ToString("MM") + oRequest.ExpiryDate.ToString("yy"));

            // BillingAddress
            strPostText = strPostText + "&BillingAddress=" + HttpUtility.UrlEncode(oRequest.BillingAddress);

            // BillingPostCode
            strPostText = strPostText + "&BillingPostCode=" + HttpUtility.UrlEncode(oRequest.BillingPostCode);

            // The following fields are optional.
            DateTime oDate = new DateTime();
            // An unset StartDate equals default(DateTime) and is left out of the body. Any other
            // value is sent in the same MMYY form as the expiry date, so month 4 of a year ending
            // 26 gives 0426.
            if (!oDate.Equals(oRequest.StartDate))
            {
                strPostText = strPostText + "&StartDate=" + HttpUtility.UrlEncode(
                oRequest.StartDate.ToString("MM") + oRequest.StartDate.ToString("yy"));
            }
            // The issue number is sent only when it is non-empty. CV2 and CardType below are
            // always appended, even when the request holds no value for them.
            if (!string.IsNullOrEmpty(oRequest.IssueNumber))
            {
                strPostText = strPostText + "&IssueNumber=" + HttpUtility.UrlEncode(oRequest.IssueNumber);
            }
            strPostText = strPostText + "&CV2=" + HttpUtility.UrlEncode(oRequest.CV2);
            strPostText = strPostText + "&CardType=" + HttpUtility.UrlEncode(oRequest.CardType);

            // Post the transaction
            CardProcessingResponse oResponse = PostTransaction(strPostText, oRequest);
            // The client's own transaction id is copied onto the response after posting, even when
            // PostTransaction reports a failure.
            oResponse.TransactionId = oRequest.TransactionID;
            return oResponse;
        }

        /// <summary>
        /// A refund refers back to the original sale through the four Related fields, while
        /// VendorTxCode carries this refund's own TransactionID.
        /// </summary>
        private CardProcessingResponse ProcessRefund(CardProcessingRequest oRequest)
        {
            string strPostText = "VPSProtocol=2.22";
            strPostText = strPostText + "&TxType=REFUND";

            // Vendor
            strPostText = strPostText + "&Vendor=" + HttpUtility.UrlEncode(oRequest.Vendor);

            // VendorTxCode
            strPostText = strPostText + "&VendorTxCode=" + HttpUtility.UrlEncode(oRequest.TransactionID);

            // Amount
            strPostText = strPostText + "&Amount=" + HttpUtility.UrlEncode(
                Decimal.Round(oRequest.Amount, 2).ToString());

            // Currency
            strPostText = strPostText + "&Currency=" + HttpUtility.UrlEncode(oRequest.Currency);

            // Description
            strPostText = strPostText + "&Description=" + HttpUtility.UrlEncode(oRequest.Description);

            // Related VPS Transaction ID
            strPostText = strPostText + "&RelatedVPSTxId=" + HttpUtility.UrlEncode(oRequest.RelatedProcessorTransactionId);

            // Related Vendor Transaction ID
            strPostText = strPostText + "&RelatedVendorTxCode=" + HttpUtility.UrlEncode(oRequest.RelatedTransactionId);

            // Related Security Key
            strPostText = strPostText + "&RelatedSecurityKey=" + HttpUtility.UrlEncode(oRequest.RelatedSecurityKey);

            // Related Auth No ID
            strPostText = strPostText + "&RelatedTxAuthNo=" + HttpUtility.UrlEncode(oRequest.RelatedAuthNumber);

            // Post the transaction
            CardProcessingResponse oResponse = PostTransaction(strPostText, oRequest);
            oResponse.TransactionId = oRequest.TransactionID;
            return oResponse;
        }

        //Repeat/RepeatDeferred
        private CardProcessingResponse ProcessRepeat(CardProcessingRequest oRequest)
        {
            // Builds the same body as a refund apart from TxType. The related fields identify the
            // transaction being repeated.
            string strPostText = "VPSProtocol=2.22";

            // Only RepeatDeferred changes the type. Repeat, the other type Send routes here, is
            // sent as REPEAT.
            if (oRequest.TransactionType == CardTransactionTypeEnum.RepeatDeferred)
            {
                strPostText = strPostText + "&TxType=REPEATDEFERRED";
            }
            else
            {
                strPostText = strPostText + "&TxType=REPEAT";
            }
            // Vendor
            strPostText = strPostText + "&Vendor=" + HttpUtility.UrlEncode(oRequest.Vendor);

            // VendorTxCode
            strPostText = strPostText + "&VendorTxCode=" + HttpUtility.UrlEncode(oRequest.TransactionID);

            // Amount
            strPostText = strPostText + "&Amount=" + HttpUtility.UrlEncode(
                Decimal.Round(oRequest.Amount, 2).ToString());

            // Currency
            strPostText = strPostText + "&Currency=" + HttpUtility.UrlEncode(oRequest.Currency);

            // Description
            strPostText = strPostText + "&Description=" + HttpUtility.UrlEncode(oRequest.Description);

            // Related VPS Transaction ID
            strPostText = strPostText + "&RelatedVPSTxId=" + HttpUtility.UrlEncode(oRequest.RelatedProcessorTransactionId);

            // Related Vendor Transaction ID
            strPostText = strPostText + "&RelatedVendorTxCode=" + HttpUtility.UrlEncode(oRequest.RelatedTransactionId);

            // Related Security Key
            strPostText = strPostText + "&RelatedSecurityKey=" + HttpUtility.UrlEncode(oRequest.RelatedSecurityKey);

            // Related Auth No ID
            strPostText = strPostText + "&RelatedTxAuthNo=" + HttpUtility.UrlEncode(oRequest.RelatedAuthNumber);

            // Post the transaction
            CardProcessingResponse oResponse = PostTransaction(strPostText, oRequest);
            oResponse.TransactionId = oRequest.TransactionID;
            return oResponse;
        }

        //Release
        private CardProcessingResponse ProcessRelease(CardProcessingRequest oRequest)
        {
            // Release sends the related values under the plain VPSTxId, VendorTxCode, SecurityKey
            // and TxAuthNo names. VendorTxCode here is therefore RelatedTransactionId, not this
            // request's TransactionID, and the amount goes out as ReleaseAmount.
            string strPostText = "VPSProtocol=2.22";

            strPostText = strPostText + "&TxType=RELEASE";
            
            // Vendor
            strPostText = strPostText + "&Vendor=" + HttpUtility.UrlEncode(oRequest.Vendor);

            // Amount
            strPostText = strPostText + "&ReleaseAmount=" + HttpUtility.UrlEncode(
                Decimal.Round(oRequest.Amount, 2).ToString());

            // Related VPS Transaction ID
            strPostText = strPostText + "&VPSTxId=" + HttpUtility.UrlEncode(oRequest.RelatedProcessorTransactionId);

            // Related Vendor Transaction ID
            strPostText = strPostText + "&VendorTxCode=" + HttpUtility.UrlEncode(oRequest.RelatedTransactionId);

            // Related Security Key
            strPostText = strPostText + "&SecurityKey=" + HttpUtility.UrlEncode(oRequest.RelatedSecurityKey);

            // Related Auth No ID
            strPostText = strPostText + "&TxAuthNo=" + HttpUtility.UrlEncode(oRequest.RelatedAuthNumber);

            // Post the transaction
            CardProcessingResponse oResponse = PostTransaction(strPostText, oRequest);
            oResponse.TransactionId = oRequest.TransactionID;
            return oResponse;
        }

        private CardProcessingResponse ProcessVoid(CardProcessingRequest oRequest)
        {
            // Void uses the same identifying fields as release but sends no amount.
            string strPostText = "VPSProtocol=2.22";
            strPostText = strPostText + "&TxType=VOID";

            // Vendor
            strPostText = strPostText + "&Vendor=" + HttpUtility.UrlEncode(oRequest.Vendor);

            // Related VPS Transaction ID
            strPostText = strPostText + "&VPSTxId=" + HttpUtility.UrlEncode(oRequest.RelatedProcessorTransactionId);

            // Related Vendor Transaction ID
            strPostText = strPostText + "&VendorTxCode=" + HttpUtility.UrlEncode(oRequest.RelatedTransactionId);

            // Related Security Key
            strPostText = strPostText + "&SecurityKey=" + HttpUtility.UrlEncode(oRequest.RelatedSecurityKey);

            // Related Auth No ID
            strPostText = strPostText + "&TxAuthNo=" + HttpUtility.UrlEncode(oRequest.RelatedAuthNumber);

            // Post the transaction
            CardProcessingResponse oResponse = PostTransaction(strPostText, oRequest);
            oResponse.TransactionId = oRequest.TransactionID;
            return oResponse;

        }

        private CardProcessingResponse ProcessAbort(CardProcessingRequest oRequest)
        {
            // The abort body differs from the void body only in TxType.
            string strPostText = "VPSProtocol=2.22";
            strPostText = strPostText + "&TxType=ABORT";

            // Vendor
            strPostText = strPostText + "&Vendor=" + HttpUtility.UrlEncode(oRequest.Vendor);

            // Related VPS Transaction ID
            strPostText = strPostText + "&VPSTxId=" + HttpUtility.UrlEncode(oRequest.RelatedProcessorTransactionId);

            // Related Vendor Transaction ID
            strPostText = strPostText + "&VendorTxCode=" + HttpUtility.UrlEncode(oRequest.RelatedTransactionId);

            // Related Security Key
            strPostText = strPostText + "&SecurityKey=" + HttpUtility.UrlEncode(oRequest.RelatedSecurityKey);

            // Related Auth No ID
            strPostText = strPostText + "&TxAuthNo=" + HttpUtility.UrlEncode(oRequest.RelatedAuthNumber);

            // Post the transaction
            CardProcessingResponse oResponse = PostTransaction(strPostText, oRequest);
            oResponse.TransactionId = oRequest.TransactionID;
            return oResponse;
        }

        /// <summary>
        /// Posts one form body and turns the reply, or any failure, into a response. Status is
        /// Successful only when the reply's Status field is OK. A missing URL gives
        /// ConnectionFailed, and any exception gives UnexpectedError.
        /// </summary>
        private CardProcessingResponse PostTransaction(string strPost, CardProcessingRequest oRequest)
        {
            CardProcessingResponse oResponse = new CardProcessingResponse();
            string strProtxURL = string.Empty;

            try
            {
                strProtxURL = GetServiceURI(oRequest);

                // GetServiceURI returns an empty string when no configuration is found, and no
                // HTTP request is made in that case.
                if (string.IsNullOrEmpty(strProtxURL))
                {
                    oResponse.StatusDetail = "Transaction Unsuccessful - Card processor service URL is not accessible from the system administration settings.";
                    oResponse.Status = CardTransactionStatusEnum.ConnectionFailed;
                    oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.UnableToFindCardProcessorServiceUri;
                    oResponse.ErrorMessage = CardProcessingErrorProvider.GetErrorMessage(oResponse.ErrorCode);
                }
                else
                {
                    // The account type and user name fields are appended to every body here, after
                    // the type-specific fields.
                    strPost = strPost + "&AccountType=M";

                    strPost = strPost + "&UserName=Cyralia";

                    HttpWebRequest objRequest = (HttpWebRequest)WebRequest.Create(strProtxURL);

                    // Assume all goes well
                    oResponse.StatusDetail = "Transaction Successful";
                    oResponse.Status = CardTransactionStatusEnum.Successful;

                    // Set values for the request back
                    objRequest.Method = "POST";
                    objRequest.ContentType = "application/x-www-form-urlencoded";
                    // The length is a character count. It equals the byte count because the body
                    // is written as ASCII and URL encoding leaves only ASCII characters in the
                    // values.
                    objRequest.ContentLength = strPost.Length;
                    // The timeout is in milliseconds, so 60000 gives the processor one minute to
                    // answer.
                    objRequest.Timeout = 60000;

                    // Write the request back
                    StreamWriter stOut = new StreamWriter(objRequest.GetRequestStream(), System.Text.Encoding.ASCII);
                    stOut.Write(strPost);
                    // Closing the writer completes the request body, which must happen before
                    // GetResponse is called.
                    stOut.Close();

                    // Do the request to get the response
                    StreamReader stIn = new StreamReader(objRequest.GetResponse().GetResponseStream());
                    // GetResponse throws WebException on a timeout or an HTTP error status, and
                    // the catch block below turns that into UnexpectedError.
                    string sResponseString = stIn.ReadToEnd();

                    //Extract values from the response 
                    oResponse.Status = TranslateStatus(sResponseString);
                    // StatusDetail is kept whatever the status, because the error coordinator
                    // reads its numeric prefix.
                    oResponse.StatusDetail = FindField("StatusDetail", sResponseString);

                    // The auth number, security key and processor transaction id are read only for
                    // an OK reply and are left unset otherwise.
                    if (oResponse.Status == CardTransactionStatusEnum.Successful)
                    {
                        oResponse.AuthNumber = FindField("TxAuthNo", sResponseString);
                        oResponse.SecurityKey = FindField("SecurityKey", sResponseString);
                        oResponse.ProcessorTransactionId = FindField("VPSTxId", sResponseString);
                    }
                    else
                    {
                        // decode the error message here if its to do with input validation
                        // as opposed to Card authorisation
                        oErrorCoordinator.PopulateErrorMessage(oResponse);
                    }

                    stIn.Close();
                }
            }
            catch (Exception e)
            {
                // Any exception lands here, whether from the URL lookup, the connection or reading
                // the reply. The three ids are then set to TBA.
                oResponse.ProcessorTransactionId = "TBA";
                oResponse.AuthNumber = "TBA";
                oResponse.SecurityKey = "TBA";
                // The exception's message is appended to the detail, so the client sees the cause,
                // such as a timeout message.
                oResponse.StatusDetail = "Transaction Unsuccessful - " + e.Message;
                oResponse.Status = CardTransactionStatusEnum.UnexpectedError;
                oResponse.ErrorCode = Sage.ERPWebServices.SAA.Adapter.ErrorCodes.CardProcessorError;
                oResponse.ErrorMessage = CardProcessingErrorProvider.GetErrorMessage(oResponse.ErrorCode);
            }

            return oResponse;
        }

        /// <summary>
        /// Extracts the field value from the string.
        /// </summary>
        /// <param name="sFieldName">Name of the field.</param>
        /// <param name="sResponseString">The response string.</param>
        /// <returns></returns>
        private string FindField(string sFieldName, string sResponseString)
        {
            string[] strLines;
            string sValue = string.Empty;

            // The reply is read as one "Name=Value" pair per line; lines may end in CR LF or LF.
            strLines = sResponseString.Split(new char[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);

            // Find the field they want and strip the field name off the front.
            foreach (string sItem in strLines)
            {
                // The first line that contains Name= wins. The value is everything after the
                // name's length plus one, which relies on the name starting the line: "Status=OK"
                // searched for Status gives Substring(7), which is "OK". A field that is not found
                // yields an empty string.
                if (sItem.Contains(sFieldName + "="))
                {
                    sValue = sItem.Substring(sFieldName.Length + 1);        // +1 to remove =
                    break;
                }
            }

            return sValue;
        }

        /// <summary>
        /// Translates the status from the reponse string to the card transaction
        /// status.
        /// </summary>
        /// <param name="strResponse">The string response.</param>
        /// <returns>The card transaction status.</returns>
        private CardTransactionStatusEnum TranslateStatus(string strResponse)
        {
            // A missing Status line gives an empty string, which falls to the default branch.
            string strStatus = FindField("Status", strResponse);

            CardTransactionStatusEnum cardStatus;

            // INVALID maps to Failed, while ERROR and any unknown or missing status map to
            // RejectedSystemError. Only NOTAUTHED and REJECTED produce the two statuses the error
            // coordinator treats as card authorisation failures.
            switch (strStatus)
            {
                case "OK":
                    cardStatus = CardTransactionStatusEnum.Successful;
                    break;
                case "ERROR":
                    cardStatus = CardTransactionStatusEnum.RejectedSystemError;
                    break;
                case "INVALID":
                    cardStatus = CardTransactionStatusEnum.Failed;
                    break;
                case "MALFORMED":
                    cardStatus = CardTransactionStatusEnum.RejectedWrongFormat;
                    break;
                case "NOTAUTHED":
                    cardStatus = CardTransactionStatusEnum.CardAuthorisationFailed;
                    break;
                case "REJECTED":
                    cardStatus = CardTransactionStatusEnum.RejectedAVSCV2Check;
                    break;
                default:
                    cardStatus = CardTransactionStatusEnum.RejectedSystemError;
                    break;
            }

            return cardStatus;
        }

        /// <summary>
        /// Gets the service URI.
        /// </summary>
        /// <param name="oRequest">The request.</param>
        /// <returns></returns>
        private string GetServiceURI(CardProcessingRequest oRequest)
        {
            string strServiceURL = string.Empty;

            // The URL is configured per company number and per transaction type. The type is
            // looked up by the enum's name, for example "Payment" or "RepeatDeferred".
            PaymentProviderURL oURL = OnlinePaymentConfigurationAPI.GetPaymentURLByTransactionType(
                oRequest.CompanyNumber, oRequest.TransactionType.ToString());

            // When no configuration is found the method returns an empty string, which
            // PostTransaction reports as ConnectionFailed without sending anything.
            if (oURL != null)
            {
                strServiceURL = oURL.ServiceURL;
            }

            return strServiceURL;
        }

    }
}
