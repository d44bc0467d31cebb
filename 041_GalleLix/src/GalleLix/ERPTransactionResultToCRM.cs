/*
 * Copies an ERP transaction result field by field into a CRM TransactionResult, translating the
 * action and status through their conversion classes.
 */
using System;

namespace GalleLix
{
    /// <summary>
    /// Converts ERP 'TransactionResult' into an CRM 'TransactionResult'
    /// </summary>
    public abstract class ERPTransactionResultToCRM
    {
        public static TransactionResult Convert(Sage.Web.Services.DataObjects.ERPTransactionResult erpResult)
        {
            TransactionResult fensaTecResult = new TransactionResult();

            fensaTecResult.Action = TransactionActionConversion.ERPToCRM(erpResult.Action);
            // The IDs swap viewpoint: the ERP record's foreign ID becomes the CRM ID, and its ERP
            // ID becomes the result's own ID.
            fensaTecResult.CRMID = erpResult.ForeignID;
            fensaTecResult.EntityName = erpResult.Name;
            fensaTecResult.ID = erpResult.ERPID;
            fensaTecResult.Message = erpResult.Message;
            fensaTecResult.Status = TransactionStatusConversion.ERPToCRM(erpResult.Status);

            return fensaTecResult;
        }
    }
}
