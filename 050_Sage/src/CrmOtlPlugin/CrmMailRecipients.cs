/*
 * Copies the sender and recipient addresses of an Outlook mail item into From and three per-type
 * lists, then logs the sender, Cc and To values as semicolon-separated text.
 */
using System;
using System.Collections.Generic;
using Microsoft.Office.Interop.Outlook;
using Microsoft.Office.Core;
using Microsoft.Office.Tools;
using Redemption;
using Sage.Utilities;

namespace Sage.CrmOtlPlugin
{
    public class CrmMailRecipients
    {
        public string From;
        public List<string> To;
        public List<string> Cc;
        public List<string> Bcc;

        public CrmMailRecipients(MailItem aOutlookEmail)
        {
            // The lists start empty, so a mail with no recipients still yields three empty lists
            // rather than nulls.
            To = new List<string>();
            Cc = new List<string>();
            Bcc = new List<string>();


            // From stays empty when either the sender's address type or the address is null;
            // otherwise it takes SenderEmailAddress whichever type is reported.
            From = "";
            if (aOutlookEmail.SenderEmailType != null && aOutlookEmail.SenderEmailAddress != null)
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
            else
            {
            }
            // Each recipient's Address goes to To or Cc by its Type. Any other type value lands in
            // Bcc, so every recipient ends up in exactly one list.
            foreach (Recipient lRecipient in aOutlookEmail.Recipients)
            {
                string lEmailAddress;
                if (lRecipient.AddressEntry.Type.Equals("EX"))
                {
                    lEmailAddress = lRecipient.Address;
                }
                else
                {
                    lEmailAddress = lRecipient.Address;
                }
                if (lRecipient.Type == (int)OlMailRecipientType.olTo)
                {
                    To.Add(lEmailAddress);
                }
                else if (lRecipient.Type == (int)OlMailRecipientType.olCC)
                {
                    Cc.Add(lEmailAddress);
                }
                else
                {
                    Bcc.Add(lEmailAddress);
                }
            }
            CrmOutlookPlugin.Logger.Log("MJ831", "SMTP Addresses: from:\"" + From + "\",cc:\"" + SageUtilities.ArrayToSeparatedString(Cc.ToArray(), ";") + "\",to:\"" + SageUtilities.ArrayToSeparatedString(To.ToArray(), ";")  + "\"");
        }
    }
}
