/*
 * Holds one mail attachment saved to a local folder and uploads it to the CRM server as a
 * temporary file under its random name.
 */
using Sage.Utilities;
using Sage.OtlSyncFramework;

namespace Sage.CrmOtlPlugin
	{
	public class CrmMailAttachment
		{
		public bool Transferred = false;
		public string OriginalFileName;
		public string RandomFileName;
		public string SavedAt;
		public bool TransferToCrm(string aSessionID)
			{
			// Sends the file at SavedAt + RandomFileName through the stDo servlet. Transferred
			// becomes true and true is returned whenever the call returns without throwing.
			CrmOutlookPlugin.Instance().UploadFileToCrm(CrmServletType.stDo, "Act=571&Mode=1&Temp=Y&NewFileName=" + RandomFileName, SageUtilities.DirCat(this.SavedAt, this.RandomFileName), aSessionID);
			Transferred = true;
			return true;
			}
		}
	}
