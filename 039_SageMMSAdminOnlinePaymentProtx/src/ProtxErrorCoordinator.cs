/*
 * Turns a failed card response into a numeric ErrorCode plus a message. The constructor flattens
 * eleven groups of gateway status codes into one dictionary, giving each code its group's number.
 * PopulateErrorMessage then takes the code before the colon in StatusDetail and looks it up. Two
 * statuses override the lookup, and anything that matches nothing gets a fallback code.
 */
using System;
using Sage.Web.Services.CardProcessing.Common;
using System.Collections.Generic;
using System.Linq;

namespace Sage.MMSAdmin.OnlinePayment.Protx
{
    class ProtxErrorCoordinator
    {
        private static String[] cardHolderNameErrors = new String[] { "3058", "3059", "5012", "5024" };
        private static String[] cv2Errors = new String[] { "3057", "5017", "5018", "5019" };
        private static String[] issueNumberErrors = new String[]{ "3053", "4023", "4024", "4025" };
        private static String[] expiryDateErrors = new String[] { "3050", "3052", "5014", "5028", "5013" };
        private static String[] startDateErrors = new String[] {"3049", "5016", "5027"};
        private static String[] cardNumberErrors = new String[]{"3048", "3051", "3062",
			    "4022", "4048", "5010", "5011", "5026", "3064", "3065", "3066"};
        private static String[] postCodeErrors = new String[]{"3016", "3027", "3090", "5022", "5023"};
        private static String[] addressErrors = new String[]{"3015", "3028", "3089", "3091", "5020", "5021"};
        private static String[] descriptionErrors = new String[]{"3013", "3036", "3082"};
        private static String[] amountErrors = new String[]{"3004", "3005", "3006", "3031", "3032", "3056", "4009"};
        private static String[] currencyErrors = new String[]{"3003", "3045", "4008"};

        /// <summary>
        /// The groups are matched to errorCodes by position, so this order and that array must stay
        /// aligned, and both must have the same length. For example, cardHolderNameErrors at index
        /// 0 gets 13, cv2Errors at index 1 gets 17, and currencyErrors at index 10 gets 20.
        /// </summary>
        private static String[][] allErrorCodes = {cardHolderNameErrors, cv2Errors, 
                issueNumberErrors, expiryDateErrors, startDateErrors, cardNumberErrors,
                postCodeErrors, addressErrors, descriptionErrors, amountErrors, currencyErrors };

        private static Int16[] errorCodes = {13, 17, 28, 16, 27, 15, 19, 18, 26, 25, 20};

        private Dictionary<string, Int16> oErrorLookup = new Dictionary<string, Int16>();

        /// <summary>
        /// Dictionary.Add throws ArgumentException on a duplicate key. If any code were listed in
        /// two groups, or twice in one group, construction would fail.
        /// </summary>
        public ProtxErrorCoordinator()
        {
            Int16 n = 0;
            foreach (String[] errorCodes in allErrorCodes)
            {
                foreach (String errorCode in errorCodes)
                {
                    // The loop variable errorCodes hides the static array of the same name. The
                    // class-qualified name is needed here to reach the static array; the bare name
                    // would index the string group instead.
                    oErrorLookup.Add(errorCode, ProtxErrorCoordinator.errorCodes[n]);
                }
                n++;
            }
      }

      /// <summary>
      /// NOTAUTHED and REJECTED always give 22, whatever the detail says. Otherwise, a code found
      /// in the lookup gives its group number, and any other code gives 21. For example, "3057 :
      /// text" gives 17. ErrorMessage is always the untouched StatusDetail, and a null StatusDetail
      /// throws inside ExtractErrorCode.
      /// </summary>
      internal void PopulateErrorMessage(CardProcessingResponse oResponse)
      {
          String statusDetail = ExtractErrorCode(oResponse.StatusDetail);

          if (oResponse.Status == CardTransactionStatusEnum.NOTAUTHED ||
              oResponse.Status == CardTransactionStatusEnum.REJECTED)
          {
              oResponse.ErrorCode = 22;
          }
          else if (oErrorLookup.ContainsKey(statusDetail))
          {
              oResponse.ErrorCode = oErrorLookup[statusDetail];
          }
          else
          {
              oResponse.ErrorCode = 21;
          }

          oResponse.ErrorMessage = oResponse.StatusDetail;
      }

      /// <summary>
      /// Returns the trimmed text before the first colon, so "4022 : text" gives "4022". Text with
      /// no colon gives "", which is never a key and so ends up as 21.
      /// </summary>
      private String ExtractErrorCode(String strErrorText)
      {
          String errorCode = "";
          if (strErrorText.Contains(":"))
          {
              int pos = strErrorText.IndexOf(":");
              errorCode = strErrorText.Substring(0, pos).Trim();
          }
          return errorCode;
      }
    }
}
