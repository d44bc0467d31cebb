using System;
using System.Web; 
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
using Sage.Web.Services.Framework.BusinessLogic;
using Sage.Web.Services.Framework.Data;
using Sage.Web.Services.Framework.Logging;

using GalleLix.Util;

/// <summary>
/// This is a static-only mapping between transaction statuses. It is abstract so it cannot be
/// created, and any status other than the three listed throws ArgumentOutOfRangeException in both
/// directions.
/// </summary>
internal abstract class TransactionStatusConversion
{
    internal static ERPTransactionStatusEnum CRMToERP(TransactionStatus from)
    {
        switch (from)
        {
            case TransactionStatus.Success:
                return ERPTransactionStatusEnum.Success;
            // A recoverable CRM error maps to partial success on the ERP side, and the reverse
            // mapping restores it.
            case TransactionStatus.RecoverableError:
                return ERPTransactionStatusEnum.PartialSuccess;
            case TransactionStatus.FatalError:
                return ERPTransactionStatusEnum.Failure;
            default:
                throw new System.ArgumentOutOfRangeException("Unexpected Transaction Status encountered");
        }
    }
    
    internal static TransactionStatus ERPToCRM(ERPTransactionStatusEnum from)
    {
        switch (from)
        {
            case ERPTransactionStatusEnum.Success:
                return TransactionStatus.Success;
            case ERPTransactionStatusEnum.PartialSuccess:
                return TransactionStatus.RecoverableError;
            case ERPTransactionStatusEnum.Failure:
                return TransactionStatus.FatalError;
            default:
                throw new System.ArgumentOutOfRangeException("Unexpected Transaction Status encountered");
        }
    }
}
