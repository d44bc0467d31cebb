/*
 * Wraps an Outlook MailItem so it can be filed into the CRM. The constructor captures the sender
 * and recipients, a sent flag and the body. Reading RandomizedAttachments saves each attachment to
 * a temporary folder under a generated name. GetXML serialises everything into one email XML
 * element. The expected order is to read RandomizedAttachments, call TransferToCrm on each item,
 * then call GetXML, because GetXML lists only attachments whose Transferred flag is set, and lists
 * none if RandomizedAttachments was never read.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Microsoft.Office.Interop.Outlook;
using CrmOutlookPlugin;
using Sage.StandaloneUtilities;

namespace OutlookAddIn
{
    public class CrmFileEmail
    {

        #region Fields

        /// <summary>
        /// Created only when the mail has at least one attachment; it stays null otherwise.
        /// </summary>
        SageTemporaryFolder fRandomizedAttachmentsFolder;
        /// <summary>
        /// Null until RandomizeAttachments first runs; afterwards a list, possibly empty, that is
        /// never rebuilt, so attachments are saved to disk at most once per instance.
        /// </summary>
        List<CrmMailAttachment> fRandomizedAttachments;
        CrmMailRecipients fRecipients;

        /// <summary>
        /// Set once in the constructor and true when the mail has no ReceivedByName; it decides
        /// which timestamp GetXML writes as comm_datetime.
        /// </summary>
        public Boolean Sent;
        /// <summary>
        /// Holds the HTML body or the plain body depending on BodyFormat; GetXML writes it
        /// unchanged as comm_email.
        /// </summary>
        public String Body;
        public MailItem OutlookEmail;
        #endregion

        #region methods

        /// <summary>
        /// Saves every attachment into one new temporary folder, each under a freshly generated
        /// name, and records the original name, generated name and folder in a CrmMailAttachment.
        /// With no attachments it leaves an empty list and creates no folder.
        /// </summary>
        void RandomizeAttachments()
        {
            if (fRandomizedAttachments == null)
            {
                fRandomizedAttachments = new List<CrmMailAttachment>();
                if (OutlookEmail.Attachments.Count > 0)
                {
                    fRandomizedAttachmentsFolder = new SageTemporaryFolder(true);

                    foreach (Attachment att in OutlookEmail.Attachments)
                    {
                        String RandomName = SageTemporaryFolder.GenerateRandomFileName(true);
                        String fullFilename = SageUtilities.DirCat(new string[] { fRandomizedAttachmentsFolder.Path, RandomName });
                        // The file on disk carries RandomName, not att.FileName; the original name
                        // survives only in the record, where GetXML pairs the two.
                        att.SaveAsFile(fullFilename);
                        CrmMailAttachment CMA = new CrmMailAttachment();
                        CMA.OriginalFileName = att.FileName;
                        CMA.RandomFileName = RandomName;
                        CMA.SavedAt = fRandomizedAttachmentsFolder.Path;
                        fRandomizedAttachments.Add(CMA);
                    }
                }
            }
        }
        #endregion


        #region Properties
        public CrmMailRecipients Recipients { get { return fRecipients; } }
        #endregion


        #region Constructors

        public CrmFileEmail(MailItem aEmailToFile)
        {
            OutlookEmail = aEmailToFile;
            fRecipients = new CrmMailRecipients(aEmailToFile);
            Sent = (aEmailToFile.ReceivedByName == null) || (aEmailToFile.ReceivedByName.Equals(""));

            if (aEmailToFile.BodyFormat == OlBodyFormat.olFormatHTML)
            {
                // HTML mails keep their HTML body, in line with comm_ishtml.
                Body = aEmailToFile.HTMLBody;
            }
            else
            {
                Body = aEmailToFile.Body;
            }

        }

        #endregion

        #region Functions

        public String GetXML()
        {

            Logger.Log("MJ832", "Initializing for:" + OutlookEmail.Subject);


            // The capacity is only a sizing hint taken from the plain body length plus slack; an
            // HTML Body longer than that just makes the builder grow.
            StringBuilder lStr = new StringBuilder(OutlookEmail.Body.Length + 1000);
            CrmMailRecipients lRecipients = new CrmMailRecipients(OutlookEmail);
            lStr.Append("<email>");
            lStr.Append(SageUtilities.WrapXmlValue("bodyformat", ((int)OutlookEmail.BodyFormat).ToString()));

            lStr.Append(SageUtilities.WrapXmlValue("comm_from", fRecipients.From));
            lStr.Append(SageUtilities.WrapXmlValue("comm_cc", SageUtilities.ArrayToSeparatedString(fRecipients.Cc.ToArray(), ";")));
            lStr.Append(SageUtilities.WrapXmlValue("comm_bcc", SageUtilities.ArrayToSeparatedString(fRecipients.Bcc.ToArray(), ";")));
            lStr.Append(SageUtilities.WrapXmlValue("comm_to", SageUtilities.ArrayToSeparatedString(fRecipients.To.ToArray(), ";")));
            lStr.Append(SageUtilities.WrapXmlValue("sent", SageUtilities.BoolToXML(Sent)));
            if (Sent)
            {
                lStr.Append(SageUtilities.WrapXmlValue("comm_datetime", SageUtilities.DateToXML(OutlookEmail.ReceivedTime)));
            }
            else
            {
                lStr.Append(SageUtilities.WrapXmlValue("comm_datetime", SageUtilities.DateToXML(OutlookEmail.SentOn)));
            }
            lStr.Append(SageUtilities.WrapXmlValue("comm_note", OutlookEmail.Subject));
            lStr.Append(SageUtilities.WrapXmlValue("comm_email", Body));
            lStr.Append(SageUtilities.WrapXmlValue("comm_ishtml", SageUtilities.BoolToXML(OutlookEmail.BodyFormat == OlBodyFormat.olFormatHTML)));

            // Null when RandomizedAttachments was never read, in which case no attachment elements
            // are written.
            if (fRandomizedAttachments != null)
            {
                foreach (CrmMailAttachment att in fRandomizedAttachments)
                {
                    if (att.Transferred)
                    {
                        // Each uploaded attachment is written as generated name, equals sign,
                        // original name, e.g. generated name R and original report.pdf give
                        // R=report.pdf.
                        lStr.Append(SageUtilities.WrapXmlValue("attachment", att.RandomFileName + "=" + att.OriginalFileName));
                    }
                }
            }

            lStr.Append("</email>");
            return lStr.ToString();

        }

        #endregion

        /// <summary>
        /// The first read triggers the one-time save of all attachments to disk, so it may do file
        /// I/O; later reads return the same list.
        /// </summary>
        public List<CrmMailAttachment> RandomizedAttachments
        {
            get
            {
                if (fRandomizedAttachments == null)
                {
                    RandomizeAttachments();
                }
                return fRandomizedAttachments;
            }
        }
    }
}
