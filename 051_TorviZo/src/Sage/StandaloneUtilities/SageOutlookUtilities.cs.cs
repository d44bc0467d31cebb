using System;
using System.Text;
using Microsoft.Office.Interop.Outlook;
using Sage.ExceptionHandling;
using Microsoft.Office.Tools;
using Sage.StandaloneUtilities;
using Microsoft.Office.Interop;
using System.Runtime.InteropServices;

namespace Sage.StandaloneUtilities
{
    /// <summary>
    /// Utilities for working with Outlook Object model
    /// </summary>
    class SageOutlookUtilities
    {
        /// <summary>
        /// Base time relative to which we set marks - used to compare if "now" is later or earlier then this date
        /// </summary>
        public static DateTime DateNotSet = new DateTime(4501, 1, 1);

        /// <summary>
        /// Returns a string representation of an Exchange SMTP address
        /// </summary>
        /// <param name="aExchangeAddress">Outlook object model exchange AddressEntry object</param>
        /// <returns>String representation of SMTP address </returns>
        public static string GetSMTPAddress(AddressEntry aExchangeAddress)
        {
            Redemption.MAPIUtils l_utils;
            // Only Exchange entries can be resolved; any other type throws.
            if (!aExchangeAddress.Type.Equals("EX"))
            {
                throw new SageAdvException("Not an exchange address", "MJ848", SageExceptionImportanceLevel.ilMajorError, false);
            }

            l_utils = new Redemption.MAPIUtilsClass();
            try
            {
                // Cleanup runs even when reading the property throws, so the Redemption object is
                // always released.
                return (l_utils.HrGetOneProp(aExchangeAddress.MAPIOBJECT, OutlookConstants.PR_EMAIL)).ToString();
            }
            finally
            {
                l_utils.Cleanup();
            }
        }

        /// <summary>
        /// Resolves an outlook recipient from a distribution list or a simple recipient to a valid email address or list of addresses 
        /// representing all of its recepients.
        /// </summary>
        /// <param name="aRecipient">Recipient object</param>
        /// <returns>String representing the resolved address. Distributin lists are resolved into a comma delimited list of resolved addresses of all the recipients in the list</returns>
        public static string GetEmailAddressForRecipient(Recipient aRecipient, SageLogger aLogger)
        {
            string returnValue = "";
            AddressEntry l_exch;
            AddressEntry l_adrEntry;
            if ((aRecipient.DisplayType==OlDisplayType.olDistList)||(aRecipient.DisplayType==OlDisplayType.olPrivateDistList))
            {
                aLogger.Log("MJ867", "Got distribution list...");
                l_exch = aRecipient.AddressEntry;
                // Each member's address is appended to returnValue, giving a comma-separated list.
                foreach (AddressEntry l_entry in l_exch.Members)
                {
                    if (l_entry != null)
                    if (l_entry.Type.Equals("EX"))
                    {
                        aLogger.Log("MJ868", "Exchange user - looking for email");
                        returnValue = (returnValue.Length > 0 ? returnValue + "," : "") + GetSMTPAddress(l_entry);
                        aLogger.Log("MJ869", "Exchange address: '"+aRecipient.Address+"' resolved to: '"+returnValue+"'");
                    }else
                    {
                        returnValue = (returnValue.Length > 0 ? returnValue + "," : "") + l_entry.Address.Trim();
                    }
                }
            }
            else
            {
                aLogger.Log("MJ870", "Got standard address...");
                l_adrEntry = aRecipient.AddressEntry;
                // A null address entry returns an empty string.
                if (l_adrEntry != null)
                    if (l_adrEntry.Type.Equals("EX"))
                    {
                        aLogger.Log("MJ871", "Exchange user - looking for email");
                        returnValue = GetSMTPAddress(l_adrEntry);
                        aLogger.Log("MJ872", "Exchange address: '" + aRecipient.Address + "' resolved to: '" + returnValue + "'");
                    }
                    else
                        returnValue = aRecipient.Address;
            }
            // The result is always trimmed and lowercased so addresses compare without regard to
            // case.
            return returnValue.Trim().ToLower();
        }

        /// <summary>
        /// Error codes are compared after masking with OUTLOOK_ERROR_CODE_FILTER.
        /// </summary>
        public static ulong MAPI_E_NOT_FOUND = 0x8004010FL;
        //Outlook error codes have two parts.The first is the familiar bitmask, the second ist he actual code.COM derived error codes 
        //A = 8 B = 0 C and D = 004 E F G and H = 010
        //The fisrt part is 0x80040 and the second part is 10F
        //There is another interesting property - Outlook error codes have 8 digits and no sign
        //When readng the ErrorCode for a COM an extra byte if 0xff is added to teh begining of it - for exampl an error code of : 80040119 comes as FF80040119L
        //Because of that we mask the error code with 0x800FFFFFL and then we compare that to MAPI_E_NOT_FOUND

        public static ulong OUTLOOK_ERROR_CODE_FILTER = 0x800FFFFFL;

        /// <summary>
        /// Safely gets the item for aEntryID and aStoreId from the NameSpace object
        /// It surpresses non important Outlook return codes and raises an exception onlt if it detects a serious Outlook return code
        /// This method needs to be referenced when working on shared mail box
        /// </summary>
        /// <param name="aNameSpace">Name space object</param>
        /// <param name="aStoreId">Store ID as string</param>
        /// <param name="aEntryID">Entry ID as string</param>
        /// <returns>Object or NULL if not found or when raising exception is not needed</returns>
        public static object SafeGetItemFromId(NameSpace aNameSpace, string aStoreId, string aEntryID)
        {
            object returnValue = null;
            try
            {
                returnValue = aNameSpace.GetItemFromID(aEntryID, aStoreId);
            }catch(COMException E)
            {
                // As the note above says, the code can carry extra high bits; masking with
                // 0x800FFFFF leaves 0x8004010F for a "not found" code.
                ulong val = (ulong)E.ErrorCode;
                ulong outlook_error_code = val & OUTLOOK_ERROR_CODE_FILTER;
                // "Not found" returns null; every other COM error is rethrown as a wrapped
                // exception.
                if (outlook_error_code != MAPI_E_NOT_FOUND)
                {	
					throw new SageAdvException(E, "MJ849", SageExceptionImportanceLevel.ilAsInSourceException, false);
				}
            }catch(System.Exception E)
            {
                throw new SageAdvException(E, "MJ850", SageExceptionImportanceLevel.ilAsInSourceException, false);
            }
            return returnValue;
        }

        public static string GetMeetingId(Redemption.SafeAppointmentItem aAppointment)
        {
            StringBuilder returnValue = new StringBuilder();
            if (aAppointment!=null)
                if (aAppointment.Recipients.Count > 0)
                {
                    // Named-property lookup in the given property set. Adding 0x102 to the id sets
                    // the property type to binary.
                    int nameid = aAppointment.GetIDsFromNames("{6ED8DA90-450B-101B-98DA-00AA003F1305}", 35);
                    object result = aAppointment.get_Fields(nameid + 0x102);
                    Redemption.MAPIUtils m = new Redemption.MAPIUtilsClass();
                    try
                    {
                        returnValue.Append(m.HrArrayToString(result));
                    }
                    finally
                    {
                        m.Cleanup();
                    }
                }
            return returnValue.ToString();
        }

        /// <summary>
        /// Returns the value of the property aName in aAppointment
        /// </summary>
        /// <param name="aAppointment">Outlook appointment object</param>
        /// <param name="aName">Name of the property</param>
        /// <returns>Property value. Empty string if property is not found.</returns>
        public static string GetPropertyValue(_AppointmentItem aAppointment, string aName)
        {
            StringBuilder returnValue = new StringBuilder();
            if (aAppointment != null)
            {
                UserProperty l_property = aAppointment.UserProperties.Find(aName, true);
                if (l_property != null)
                {
                    // The property value is assumed to be non-null once the property has been
                    // found.
                    returnValue.Append(l_property.Value.ToString());
                }
            }
            return returnValue.ToString();
        }

        /// <summary>
        /// Checks if a date is set
        /// </summary>
        /// <param name="aDateTime">Date to check</param>
        /// <returns>True if set</returns>
        public static bool IsDateSet(DateTime aDateTime)
        {
            // "Set" means earlier than 4400-01-01, which is DateNotSet minus 101 years; any date
            // at or after that counts as unset.
            return aDateTime.CompareTo(SageOutlookUtilities.DateNotSet.AddYears(-101)) < 0;
        }
    }
}
