/*
 * Describes one attachment saved to a temporary folder and uploads it to the CRM. TransferToCrm
 * sends the file at SavedAt plus RandomFileName under its generated name, then sets Transferred,
 * which makes GetXML list it.
 */
using System;
using Sage.StandaloneUtilities;
using CrmOutlookPlugin;

namespace OutlookAddIn
{
    public class CrmMailAttachment
    {
        public String OriginalFileName;
        public String RandomFileName;
        public String SavedAt;
        public Boolean Transferred = false;

        public Boolean TransferToCrm(string aSessionID)
        {
            CrmOutlookPlugin.Instance().UploadFileToCrm(CrmServletType.stDo, "Act=571&Mode=1&Temp=Y&NewFileName=" + RandomFileName, SageUtilities.DirCat(new string[] { SavedAt, RandomFileName }),aSessionID);
            Transferred = true;
            return true;
        }
    }
}
