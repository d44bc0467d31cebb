using System.Collections.Generic;

namespace Sage.CrmOtlPlugin
{
    /// <summary>Message box kinds, buttons and answers of the CRM plugin's dialog, numbered as its VCL dialog reads them.</summary>
    public enum CrmMsgDlgType { mtWarning = 0, mtError = 1, mtInformation = 2, mtConfirmation = 3 }
    public enum CrmMsgDlgButtons { mbYesNo = 0, mbOK = 3 }
    public enum CrmModalResult { mrNone = 0, mrOk = 1, mrYes = 6, mrNo = 7 }

    /// <summary>How soon the auto-sync timer looks again: ctiNormal every 45 s, ctiContactAdd soon after a contact was added in the CRM.</summary>
    public enum CrmAutoSyncTimerInterval { ctiNormal, ctiContactAdd }

    public class CrmButtonsList : List<CrmButton>
    {
        public CrmButton GetCrmButton(string aId)
        {
            return Find(b => b.id == aId);
        }
    }

    public class CrmTopMenuItemsList : List<CrmTopMenuItem>
    {
    }
}
