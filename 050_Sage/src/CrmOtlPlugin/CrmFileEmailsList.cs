using System;
using System.Collections.Generic;

using Sage.OtlSyncFramework;
using Sage.ExceptionHandling;
using Sage.Utilities;

using Microsoft.Office.Interop.Outlook;
using Exception = System.Exception;

namespace Sage.CrmOtlPlugin
{
	/// <summary>
	/// This class inherits from the regular generic List but adds some extra functionality specific for filing e-mails
	/// </summary>
#if DEBUG
	[System.Diagnostics.DebuggerDisplay("Count = {Count}")]
#endif
	class CrmFileEmailsList : List<CrmFileEmail>
	{
		/// <summary>
		/// Compiles an xml as string based on the the list of emails, any e-mail added to the server is used in the xml
		/// </summary>
		/// <returns></returns>
		private string CompileXML()
		{
			const string METHOD_NAME = "MJ794";

			CrmOutlookPlugin.Logger.Log("mj808", "Initializing");
			System.Text.StringBuilder result = new System.Text.StringBuilder();
			result.Append("<?xml version=\"1.0\" encoding=\"UTF-8\"?><root_node>");
			foreach(CrmFileEmail email in this)
			{
				CrmOutlookPlugin.Logger.Log(METHOD_NAME, "Iterating: " + email.OutlookEmail.Subject);
				result.Append(email.GetXML());
			}
			result.Append("</root_node>");
			
			return result.ToString().Trim();
		}

		/// <summary>
		/// Compiles xml and attachments and sends them to the server, which will parse them and file
		/// the corresponding emails; once the operation completes successfully, the FILE SUCCESS page
		/// will be shown.
		/// </summary>
		public void FileEmailsToServer()
		{			
			const string METHOD_NAME = "MJ825";

			if (Count <= 0) throw new SageAdvException("List of emails is empty", "MJ827", SageExceptionImportanceLevel.ilMajorError, false);

			string l_SID	= CrmOutlookPlugin.Instance().GetSessionID();
			if (l_SID.Equals(""))
			{
				CrmOutlookPlugin.Logger.Log("MJ828", "No session active - exiting");
				return;
			}

			int						 l_BytesUploaded = 0;
			
			// Compile and transfer attachments first
			foreach(CrmFileEmail email in this)
			{
				try
				{
					foreach (CrmMailAttachment a in email.RandomizedAttachments)
						a.TransferToCrm(l_SID);
				}
				catch (Exception E)
				{
					CrmOutlookPlugin.Logger.HandleException(METHOD_NAME, E, SageExceptionImportanceLevel.ilMinorError);
				}
			}
			string l_XML	= CompileXML();

			string				response		= CrmOutlookPlugin.Instance().BrowseCrm(CrmServletType.stDo, "Act=1348", l_XML, l_SID);
			if (int.TryParse(response, out l_BytesUploaded))
			{
				if (l_BytesUploaded <= 0)
					throw new SageAdvException(string.Format("Transfer failed; bytes to send: {0}, bytes received by server: {1}", l_XML.Length, l_BytesUploaded), "MJ830", SageExceptionImportanceLevel.ilMajorError, false);
			}
			else
				throw new SageAdvException(string.Format("Unrecognized server response:\"{0}\"", response), "MJ829", SageExceptionImportanceLevel.ilMajorError, false);

			string l_FileEmailsFor = "";
			if (this[0].Sent)
			{
				if (this[0].Recipients.To.Count > 0)
					l_FileEmailsFor = this[0].Recipients.To[0].ToString();
			}
			else
				l_FileEmailsFor = this[0].Recipients.From;

			// Redirect to FILE SUCCESS
			System.Text.StringBuilder l_URLBuilder =  CrmOutlookPlugin.Instance().ComposeStandardCrmUrl(CrmServletType.stOtl, l_SID);
			SageUtilities.AddParamToUrl(l_URLBuilder, "Act", "1347");
			SageUtilities.AddParamToUrl(l_URLBuilder, "Mode", "1");
			SageUtilities.AddParamToUrl(l_URLBuilder, "ActionFromOutlook", "Y");
			SageUtilities.AddParamToUrl(l_URLBuilder, "pSentItem", SageUtilities.BoolToXML(this[0].Sent));
			SageUtilities.AddParamToUrl(l_URLBuilder, "pFileEmailFor", l_FileEmailsFor);
			SageUtilities.AddParamToUrl(l_URLBuilder, "pSubject", this[0].OutlookEmail.Subject);
			SageUtilities.AddParamToUrl(l_URLBuilder, "pMsgCount", Count.ToString());
			SageUtilities.AddParamToUrl(l_URLBuilder, "pBody200", SageUtilities.Cut(this[0].OutlookEmail.Body, 200));
			CrmOutlookPlugin.Instance().NavigateNew(l_URLBuilder.ToString());
		}
	}
}
