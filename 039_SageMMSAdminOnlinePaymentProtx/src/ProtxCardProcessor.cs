using System;
using System.IO;
using System.Net;
using System.Web;
using Sage.Web.Services.CardProcessing.Common;

namespace Sage.MMSAdmin.OnlinePayment.Protx
{
    /// <summary>
    /// Posts a payment or a refund to the gateway address in ServiceURL and reads the reply
    /// ("Name=Value" lines), as the card-processing site's gateway processor does.
    /// </summary>
    internal class ProtxCardProcessor
    {
        private readonly ProtxErrorCoordinator oErrorCoordinator = new ProtxErrorCoordinator();

        public string ServiceURL { get; set; }

        public CardProcessingResponse Send(CardProcessingRequest oRequest)
        {
            string strPost = "VPSProtocol=2.22";
            switch (oRequest.TransactionType)
            {
                case CardTransactionTypeEnum.Payment:
                case CardTransactionTypeEnum.Deferred:
                    strPost += (oRequest.TransactionType == CardTransactionTypeEnum.Payment ? "&TxType=PAYMENT" : "&TxType=DEFERRED")
                        + Field("Vendor", oRequest.Vendor) + Field("VendorTxCode", oRequest.TransactionID)
                        + Field("Amount", Decimal.Round(oRequest.Amount, 2).ToString()) + Field("Currency", oRequest.Currency)
                        + Field("Description", oRequest.Description) + Field("CardHolder", oRequest.CardHolder)
                        + Field("CardNumber", oRequest.CardNumber) + Field("ExpiryDate", oRequest.ExpiryDate.ToString("MMyy"))
                        + Field("BillingAddress", oRequest.BillingAddress) + Field("BillingPostCode", oRequest.BillingPostCode);
                    if (oRequest.StartDate != default(DateTime))
                        strPost += Field("StartDate", oRequest.StartDate.ToString("MMyy"));
                    if (!string.IsNullOrEmpty(oRequest.IssueNumber))
                        strPost += Field("IssueNumber", oRequest.IssueNumber);
                    strPost += Field("CV2", oRequest.CV2) + Field("CardType", oRequest.CardType);
                    break;
                case CardTransactionTypeEnum.Refund:
                    strPost += "&TxType=REFUND" + Field("Vendor", oRequest.Vendor) + Field("VendorTxCode", oRequest.TransactionID)
                        + Field("Amount", Decimal.Round(oRequest.Amount, 2).ToString()) + Field("Currency", oRequest.Currency)
                        + Field("Description", oRequest.Description) + Field("RelatedVPSTxId", oRequest.RelatedProcessorTransactionId)
                        + Field("RelatedVendorTxCode", oRequest.RelatedTransactionId) + Field("RelatedSecurityKey", oRequest.RelatedSecurityKey)
                        + Field("RelatedTxAuthNo", oRequest.RelatedAuthNumber);
                    break;
                default:
                    throw new ArgumentOutOfRangeException("TransactionType", oRequest.TransactionType, "Only payments and refunds are sent from the property page.");
            }
            CardProcessingResponse oResponse = Post(strPost + "&AccountType=M");
            oResponse.TransactionId = oRequest.TransactionID;
            return oResponse;
        }

        private static string Field(string name, string value)
        {
            return "&" + name + "=" + HttpUtility.UrlEncode(value);
        }

        private CardProcessingResponse Post(string strPost)
        {
            var oResponse = new CardProcessingResponse();
            try
            {
                var objRequest = (HttpWebRequest)WebRequest.Create(ServiceURL);
                objRequest.Method = "POST";
                objRequest.ContentType = "application/x-www-form-urlencoded";
                objRequest.ContentLength = strPost.Length;
                objRequest.Timeout = 60000;
                using (var stOut = new StreamWriter(objRequest.GetRequestStream(), System.Text.Encoding.ASCII))
                    stOut.Write(strPost);
                string sResponseString;
                using (var stIn = new StreamReader(objRequest.GetResponse().GetResponseStream()))
                    sResponseString = stIn.ReadToEnd();

                oResponse.Status = TranslateStatus(FindField("Status", sResponseString));
                oResponse.StatusDetail = FindField("StatusDetail", sResponseString);
                if (oResponse.Status == CardTransactionStatusEnum.Successful)
                {
                    oResponse.AuthNumber = FindField("TxAuthNo", sResponseString);
                    oResponse.SecurityKey = FindField("SecurityKey", sResponseString);
                    oResponse.ProcessorTransactionId = FindField("VPSTxId", sResponseString);
                }
                else
                    oErrorCoordinator.PopulateErrorMessage(oResponse);
            }
            catch (Exception e)
            {
                oResponse.Status = CardTransactionStatusEnum.UnexpectedError;
                oResponse.StatusDetail = "Transaction Unsuccessful - " + e.Message;
                oResponse.ErrorCode = 21;
                oResponse.ErrorMessage = oResponse.StatusDetail;
            }
            return oResponse;
        }

        private static string FindField(string sFieldName, string sResponseString)
        {
            foreach (string sItem in sResponseString.Split(new[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries))
                if (sItem.StartsWith(sFieldName + "="))
                    return sItem.Substring(sFieldName.Length + 1);
            return string.Empty;
        }

        private static CardTransactionStatusEnum TranslateStatus(string strStatus)
        {
            switch (strStatus)
            {
                case "OK": return CardTransactionStatusEnum.Successful;
                case "INVALID": return CardTransactionStatusEnum.Failed;
                case "MALFORMED": return CardTransactionStatusEnum.RejectedWrongFormat;
                case "NOTAUTHED": return CardTransactionStatusEnum.CardAuthorisationFailed;
                case "REJECTED": return CardTransactionStatusEnum.RejectedAVSCV2Check;
                default: return CardTransactionStatusEnum.RejectedSystemError;
            }
        }
    }
}
