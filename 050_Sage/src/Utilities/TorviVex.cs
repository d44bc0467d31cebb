/*
 * Provides static helpers over Outlook and the Redemption MAPI utilities. They resolve SMTP
 * addresses for Exchange ("EX") address entries, contacts and recipients. They read plain and
 * named MAPI properties, fetch items by id with "not found" mapped to null, and test whether a
 * date counts as set. Every MAPIUtils object is released with Cleanup in a finally block, even
 * when the property read throws. The static Logger is optional and is used only when non-null,
 * while GetEmailAddressForRecipient logs through the logger it is given.
 */
using System;
using System.Text;
using Sage.ExceptionHandling;
using Microsoft.Office.Interop.Outlook;
using Exception = System.Exception;
using Redemption;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace Sage.Utilities
{
    /// <summary>
    /// Provides support utility methods 
    /// </summary>
    class TorviVex
    {


        #region global constants
        /// <summary>
        /// Log of all messages via this class
        /// </summary>
        public static SageLogger Logger = null;
        
        /// <summary>
        /// Default date - i.e. there was never datetime when this date could
        /// have been used
        /// </summary>
        public static DateTime DateNotSet = new DateTime(4501,1,1);


        /// <summary>
        /// Compared in SafeGetItemFromId against the masked COM error code.
        /// </summary>
        public static ulong MAPI_E_NOT_FOUND = 2147746063;  // 0x 8004010f
        /// <summary>
        /// ANDed with the COM error code. ErrorCode is an int, so 0x8004010F becomes
        /// 0xFFFFFFFF8004010F when cast to ulong. The mask clears the upper 32 bits and keeps
        /// 0x8004010F, which then matches MAPI_E_NOT_FOUND.
        /// </summary>
        public static ulong OUTLOOK_ERROR_CODE_FILTER = 2148532223; // 0x800F 0FFF

        #endregion


        /// <summary>
        /// Accepts only entries of type "EX" and throws for any other. It reads the PR_EMAIL
        /// property of the entry's MAPI object.
        /// </summary>
        public static string GetSMTPAddress(AddressEntry aExchangeAddress)
        {
            if (! aExchangeAddress.Type.Equals("EX"))
            {
                throw new SageAdvException("Not an exchange address","MJ848",SageExceptionImportanceLevel.ilMajorError, false);
            }
            IMAPIUtils lMAPIUtils = new MAPIUtils();
            try
            {
                return lMAPIUtils.HrGetOneProp(aExchangeAddress.MAPIOBJECT, SageOtlConstants.PR_EMAIL).ToString();
            }
            finally
            {
                lMAPIUtils.Cleanup();
            }
        }

        /// <summary>
        /// Returns property given by the Tag from Outlook Active X Object using MS Redemption MAPI Utils
        /// (Redemption MAPI Utils is compiled from InterOp)
        /// </summary>
        public static string GetPropertyFromMapiObject(Object aMAPIObject, int aPropertyTag)
        {
            // Stays "" when the property read returns null.
            String lResult = "";
            IMAPIUtils lMapiUtils = new MAPIUtils();
            try
            {
                object lOutcome = lMapiUtils.HrGetOneProp(aMAPIObject, aPropertyTag);
                if (lOutcome != null) lResult = lOutcome.ToString();
            }
            finally
            {
                lMapiUtils.Cleanup();
            }
            return lResult;
        }

        /// <summary>
        /// For an "EX" contact it reads the contact-email property and falls back to PR_EMAIL when
        /// that is empty. Any other type uses Email1Address. Any exception is logged when Logger is
        /// set, and the method then returns "".
        /// </summary>
        public static string GetEmailAddressForContact(ContactItem aContact, SageLogger aLogger)
        {
            string lEmailAddress = null;

            try
            {
                if (aContact.Email1AddressType != null && aContact.Email1AddressType.Equals("EX"))
                {
                    lEmailAddress = GetPropertyFromMapiObject(aContact.MAPIOBJECT, SageOtlConstants.PR_CONTACT_EMAIL);

                    // fall back to primary addresss if no contact email currently
                    if (lEmailAddress == null || lEmailAddress.Equals(""))
                        lEmailAddress = GetPropertyFromMapiObject(aContact.MAPIOBJECT, SageOtlConstants.PR_EMAIL);

                }
                else
                    lEmailAddress = aContact.Email1Address;
            }
            catch (Exception lExc)
            {
                if (TorviVex.Logger != null)
                    TorviVex.Logger.HandleException("MML129", lExc, SageExceptionImportanceLevel.ilMinorError);
            }
            if (lEmailAddress == null) lEmailAddress = "";

            return lEmailAddress;
        }


        /// <summary>
        /// aLogger must be non-null because it is called without a check. For a single recipient,
        /// an "EX" entry is resolved through GetSMTPAddress and any other type uses the recipient's
        /// Address. A null AddressEntry gives "".
        /// </summary>
        public static string GetEmailAddressForRecipient(Recipient aRecipient, SageLogger aLogger)
        {
            string lResult = "";

            if (aRecipient.DisplayType == OlDisplayType.olDistList || aRecipient.DisplayType == OlDisplayType.olPrivateDistList)
            {
                aLogger.Log("MJ867", "Got distribution list...");
                AddressEntry lAddress = aRecipient.AddressEntry;
                foreach (AddressEntry lMemberAddress in lAddress.Members)
                {
                    if (lMemberAddress != null)
                    {
                        if (lMemberAddress.Type.Equals("EX"))
                        {
                            aLogger.Log("MJ868", "Exchange user - looking for email");
                            lResult = TorviVex.GetSMTPAddress(lMemberAddress);

                            aLogger.Log("MJ869", "Exchange address: '" + aRecipient.Address + "' resolved to: '" + lResult + "'");
                        }
                        else
                        {
                            lResult = lMemberAddress.Address.Trim();
                        }
                    }
                }

            }
            else
            {
                aLogger.Log("MJ870", "Got standard address...");
                AddressEntry lAddress = aRecipient.AddressEntry;
                if (lAddress != null)
                {
                    if (lAddress.Type.Equals("EX"))
                    {
                        aLogger.Log("MJ871", "Exchange user - looking for email");
                        lResult = TorviVex.GetSMTPAddress(lAddress);
                        aLogger.Log("MJ872", "Exchange address: '" + aRecipient.Address + "' resolved to: '" + lResult + "'");
                    }
                    else
                    {
                        lResult = aRecipient.Address;
                    }
                }

            }
            return lResult.Trim().ToLower();
        }
        /// <summary>
        /// Returns null when the item does not exist. Other COM errors are wrapped as MJ849 and any
        /// other exception as MJ850. GetItemFromID takes the entry id first and the store id
        /// second.
        /// </summary>
        public static Object SafeGetItemFromId(NameSpace aNameSpace, String aStoreId, String aEntryID)
        {
            Object lItemResult = null;
            try
            {
                lItemResult = aNameSpace.GetItemFromID(aEntryID, aStoreId);
            }
            catch (COMException lException)
            {
                // Masking makes the comparison with MAPI_E_NOT_FOUND work despite the
                // sign-extended upper bits.
                ulong lErrorCode = ((ulong)lException.ErrorCode & OUTLOOK_ERROR_CODE_FILTER);

                if (lErrorCode != MAPI_E_NOT_FOUND)
                {
                    throw new SageAdvException(lException, "MJ849", SageExceptionImportanceLevel.ilAsInSourceException, false);
                }

            }
            catch (Exception lException)
            {
                throw new SageAdvException(lException, "MJ850", SageExceptionImportanceLevel.ilAsInSourceException, false);
            }

            return lItemResult;
        }


        /// <summary>
        /// Returns "" for a null appointment or one with no recipients. Otherwise it looks up the
        /// global object id named property and converts the array value to text with
        /// HrArrayToString.
        /// </summary>
        public static string GetMeetingId(SafeAppointmentItem aAppointment)
        {
            StringBuilder lResult = new StringBuilder("");

            if (aAppointment != null && aAppointment.Recipients.Count > 0)
            {
                int lPropID = aAppointment.GetIDsFromNames(SageOtlConstants.PSETID_Meeting, SageOtlConstants.PidLidGlobalObjectId);
                object lObject = aAppointment.get_Fields(lPropID + 258);

                IMAPIUtils lMAPIUtils = new MAPIUtils();
                try
                {
                    lResult.Append(lMAPIUtils.HrArrayToString(lObject));
                }
                finally
                {
                    lMAPIUtils.Cleanup();
                }
            }

            return lResult.ToString();
        }

        /// <summary>
        /// Returns "" when the appointment is null or has no user property with that name.
        /// Otherwise it returns the property value as text.
        /// </summary>
        public static string GetPropertyValue(_AppointmentItem aAppointment, string aName)
        {
            StringBuilder lResult = new StringBuilder("");

            if (aAppointment != null)
            {
                UserProperty lProperty = aAppointment.UserProperties.Find(aName, true);
                if (lProperty != null)
                {
                    lResult.Append(lProperty.Value.ToString());
                }
            }


            return lResult.ToString();
        }

        /// <summary>
        /// Gets MAPI Property value even if does not support it in COM
        /// </summary>
        public static string GetMapiPropertyValue(Object aMapiObject, String aPropertyGUID, int aPropertyID,
            String aDefaultValue)
        {   
            string lResult = aDefaultValue;
            IMAPIUtils lMAPIUtils = new MAPIUtils();
            try
            {
                int lOtlApptIDPropertyNumerical = lMAPIUtils.GetIDsFromNames(aMapiObject,
                    aPropertyGUID, aPropertyID, false);
               
                lResult = lMAPIUtils.HrGetOneProp(aMapiObject, lOtlApptIDPropertyNumerical).ToString();
            }

            catch (Exception lException)
            {
                if (TorviVex.Logger != null)  TorviVex.Logger.HandleException("MJ1092", lException, SageExceptionImportanceLevel.ilMinorError);
            }
            finally
            {
                lMAPIUtils.Cleanup();
            }


            return lResult;
        }

        #region OTL Date utils


        /// <summary>
        /// Compares the parameter against the values representing the date that is not set in OTL
        /// </summary>
        /// <param name="aDateTime">Date to be compared</param>
        /// <returns>Returns true if parameter lies well before the not-set date, meaning that the date is set in OTL</returns>
        public static bool IsDateSet(DateTime aDateTime)
        {
            // DateNotSet minus 101 years is 4400-01-01, so only dates before it count as set. For
            // example, 2020-05-01 gives true and 4501-01-01 gives false.
            return DateTime.Compare(aDateTime, DateNotSet.AddYears(-101)) < 0;
        }

        #endregion
    }
}
