using System;
using System.Web; 
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
using Sage.Web.Services.Framework.Data;


/// <summary>
/// This is a static-only mapping between transaction statuses. It is abstract so it cannot be
/// created, and any status not listed throws ArgumentOutOfRangeException in both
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
            // A recoverable CRM error maps to RecoverableError on the ERP side, and the reverse
            // mapping restores it.
            case TransactionStatus.RecoverableError:
                return ERPTransactionStatusEnum.RecoverableError;
            case TransactionStatus.FatalError:
                return ERPTransactionStatusEnum.FatalError;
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
            case ERPTransactionStatusEnum.RecoverableError:
                return TransactionStatus.RecoverableError;
            case ERPTransactionStatusEnum.UnrecoverableError:
            case ERPTransactionStatusEnum.FatalError:
                return TransactionStatus.FatalError;
            default:
                throw new System.ArgumentOutOfRangeException("Unexpected Transaction Status encountered");
        }
    }
}
