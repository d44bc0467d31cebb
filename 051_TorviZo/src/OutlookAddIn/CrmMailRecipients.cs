/*
 * Reads the sender and every recipient of an Outlook MailItem into plain strings at construction,
 * sorts the recipients into To, Cc and Bcc lists, and logs the result. CrmFileEmail reads these
 * fields to fill its comm_from, comm_to, comm_cc and comm_bcc values.
 */
using System;
using System.Collections.Generic;
using Sage.StandaloneUtilities;
using CrmOutlookPlugin;
using Microsoft.Office.Interop.Outlook;

namespace OutlookAddIn
{
    public class CrmMailRecipients
    {
        #region Fields

        public String From;
        public List<String> To = new List<string>();
        public List<String> Cc = new List<string>();
        public List<String> Bcc = new List<string>();

        #endregion

        #region Constructors

        public CrmMailRecipients(Microsoft.Office.Interop.Outlook.MailItem aOutlookEmail)
        {
            // From stays empty unless both the sender type and the sender address are non-null;
            // both branches below then take SenderEmailAddress as it is.
            From = "";
            if ((aOutlookEmail.SenderEmailType != null) && (aOutlookEmail.SenderEmailAddress != null))
            {
                if (aOutlookEmail.SenderEmailType.Equals("EX"))
                {
                    From = aOutlookEmail.SenderEmailAddress;
                }
                else
                {
                    From = aOutlookEmail.SenderEmailAddress;
                }

            }

            foreach (Recipient lRecipient in aOutlookEmail.Recipients)
            {
                String lAddress;
                if (lRecipient.AddressEntry.Type.Equals("EX"))
                {
                    lAddress = lRecipient.Address;
                }
                else
                {
                    lAddress = lRecipient.Address;
                }

                // Recipient.Type is compared as an int, hence the casts; any type other than To or
                // CC, not only BCC, lands in Bcc.
                if (lRecipient.Type == (int)OlMailRecipientType.olTo)
                {
                    To.Add(lAddress);
                }
                else if (lRecipient.Type == (int)OlMailRecipientType.olCC)
                {
                    Cc.Add(lAddress);
                }
                else
                {
                    Bcc.Add(lAddress);
                }
            }
            // The log line covers From, Cc and To only; Bcc addresses are not written.
            Logger.Log("MJ831", "SMTP Addresses: from:\"" + From + "\",cc:\"" + SageUtilities.ArrayToSeparatedString(Cc.ToArray(), ";") + "\",to:\"" + SageUtilities.ArrayToSeparatedString(To.ToArray(), ";") + "\"");
        }
        #endregion

    }
}
