/*
 * Wraps an Outlook mail item so it can be filed into the CRM as an XML fragment. The constructor
 * captures the recipients, a sent flag and the body text. Reading RandomizedAttachments saves each
 * attachment once into a temporary folder under a random file name. GetXML then builds an <email>
 * element from the stored fields and lists only attachments already marked Transferred. For
 * attachments to appear, the list must be read and its entries marked before GetXML is called.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Sage.ExceptionHandling;
using Microsoft.Office.Interop.Outlook;
using System.IO;
using Sage.Utilities;

namespace Sage.CrmOtlPlugin
{
	public class CrmFileEmail 
	{
        /// <summary>
        /// Created only when the mail has at least one attachment; otherwise it stays null.
        /// </summary>
        private SageTemporaryFolder fRandomizedAttachmentsFolder;
        /// <summary>
        /// Null until RandomizedAttachments is first read, and empty after that read if the mail
        /// has no attachments. GetXML treats null as "no attachments".
        /// </summary>
        private List<CrmMailAttachment> fRandomizedAttachments;
        private CrmMailRecipients fRecipients;


        /// <summary>
        /// Runs its body only once, because the list becomes non-null on the first call. Later
        /// calls return without saving the files again.
        /// </summary>
        private void RandomizeAttachments()
        {
            if (fRandomizedAttachments == null)
            {
                fRandomizedAttachments = new List<CrmMailAttachment>();

                // With no attachments, the list stays empty and no temporary folder is created.
                if (this.OutlookEmail.Attachments.Count > 0)
                {
                    fRandomizedAttachmentsFolder = new SageTemporaryFolder(true);

                    foreach (Attachment lAttachment in OutlookEmail.Attachments)
                    {
                        // The saved copy gets the random name, and the original name is kept on
                        // the record so GetXML can write the two names as a pair.
                        String lNewFileName = SageTemporaryFolder.GenerateRandomFileName(true);
                        String lSaveLocation = SageUtilities.DirCat(fRandomizedAttachmentsFolder.Path, lNewFileName);

                        lAttachment.SaveAsFile(lSaveLocation);
                        CrmMailAttachment lMailAttachment = new CrmMailAttachment();
                        lMailAttachment.OriginalFileName = lAttachment.FileName;
                        lMailAttachment.RandomFileName = lNewFileName;
                        // Only the folder path is stored; the full file location is that path
                        // joined with RandomFileName.
                        lMailAttachment.SavedAt = fRandomizedAttachmentsFolder.Path;

                        fRandomizedAttachments.Add(lMailAttachment);
                    }
                }
            }
        }
        #region Interface Properties

        public CrmMailRecipients Recipients
        {
            get { return fRecipients; }
        }

        #endregion

        /// <summary>
        /// Set by the constructor and written to the XML as the "sent" value.
        /// </summary>
        public bool Sent;
        public string Body;

        public MailItem OutlookEmail;



		
		/// <summary>
		/// Recipients and Sent are computed here once, so changes to the mail item after
		/// construction are not reflected in them.
		/// </summary>
		public CrmFileEmail(MailItem aEmailToFile)
		{
            OutlookEmail = aEmailToFile;

            fRecipients = new CrmMailRecipients(aEmailToFile);

            // True when ReceivedByName is null or "". A mail with ReceivedByName "Inbox Owner"
            // gives Sent = false.
            Sent = (aEmailToFile.ReceivedByName == null || aEmailToFile.ReceivedByName.Equals(""));
            // HTML mail is filed with its HTML body, matching what comm_ishtml reports.
            if (aEmailToFile.BodyFormat == OlBodyFormat.olFormatHTML)
            {
                Body = aEmailToFile.HTMLBody;
            }
            else
            {
                Body = aEmailToFile.Body;
            }
		}


        #region Interface Methods

        /// <summary>
        /// Uses the recipients, sent flag and body captured by the constructor, and reads the body
        /// format, subject and dates from the live mail item. It does not trigger attachment
        /// saving.
        /// </summary>
        public string GetXML()
        {
            CrmOutlookPlugin.Logger.Log("MJ832", "Initializing for:" + OutlookEmail.Subject);

            // Only an initial capacity; the builder grows if the fields exceed the plain body
            // length plus 1000 characters.
            StringBuilder lBuilder = new StringBuilder(OutlookEmail.Body.Length + 1000);
            CrmMailRecipients lRecipients = new CrmMailRecipients(this.OutlookEmail);
            
            lBuilder.Append("<email>");
            lBuilder.Append(SageUtilities.WrapXmlValue("bodyformat", ((int)OutlookEmail.BodyFormat).ToString()));
            lBuilder.Append(SageUtilities.WrapXmlValue("comm_from", fRecipients.From));
            // Each address list is joined with ";", so two Cc addresses a and b become "a;b".
            lBuilder.Append(SageUtilities.WrapXmlValue("comm_cc", SageUtilities.ArrayToSeparatedString(fRecipients.Cc.ToArray(), ";")));
            lBuilder.Append(SageUtilities.WrapXmlValue("comm_bcc", SageUtilities.ArrayToSeparatedString(fRecipients.Bcc.ToArray(), ";")));
            lBuilder.Append(SageUtilities.WrapXmlValue("comm_to", SageUtilities.ArrayToSeparatedString(fRecipients.To.ToArray(), ";")));

            lBuilder.Append(SageUtilities.WrapXmlValue("sent", SageUtilities.BoolToXML(Sent)));
            if (Sent)
                lBuilder.Append(SageUtilities.WrapXmlValue("comm_datetime", SageUtilities.DateToXML(OutlookEmail.ReceivedTime)));
            else
                lBuilder.Append(SageUtilities.WrapXmlValue("comm_datetime", SageUtilities.DateToXML(OutlookEmail.SentOn)));
            lBuilder.Append(SageUtilities.WrapXmlValue("comm_note", OutlookEmail.Subject));
            lBuilder.Append(SageUtilities.WrapXmlValue("comm_email", this.Body));            
            lBuilder.Append(SageUtilities.WrapXmlValue("comm_ishtml", SageUtilities.BoolToXML(OutlookEmail.BodyFormat == OlBodyFormat.olFormatHTML)));

            // Stays null when RandomizedAttachments was never read, and then no attachment
            // elements are written.
            if (fRandomizedAttachments != null)
            {
                foreach (CrmMailAttachment lAttachment in fRandomizedAttachments)
                {
                    // Transferred is not set anywhere in this class; only entries flagged
                    // elsewhere are listed.
                    if (lAttachment.Transferred)
                    {
                        // The value has the form "<random name>=<original name>", which pairs the
                        // stored copy with its real name.
                        lBuilder.Append(SageUtilities.WrapXmlValue("attachment", lAttachment.RandomFileName + "=" + lAttachment.OriginalFileName));
                    }
                }
            }

            lBuilder.Append("</email>");

            return lBuilder.ToString();
        }

        /// <summary>
        /// Reading this property is what saves the attachments to disk, on the first access only.
        /// </summary>
        public List<CrmMailAttachment> RandomizedAttachments
        {
            get
            {
                if (fRandomizedAttachments == null)
                    this.RandomizeAttachments();
                return fRandomizedAttachments;
            }
        }
        #endregion
	}
}
