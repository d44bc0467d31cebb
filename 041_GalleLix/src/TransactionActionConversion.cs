using Sage.Web.Services.Framework; 
using System;

internal abstract class TransactionActionConversion
{
    private const string ENUM_CREATED = "created";
    private const string ENUM_UPDATED = "updated";
    private const string ENUM_DELETED = "deleted";

    /// <summary>
    /// One-to-one mapping. Any value not listed throws ArgumentOutOfRangeException.
    /// </summary>
    internal static ERPTransactionActionEnum CRMToERP(TransactionAction from)
    {
        switch (from)
        {
            case TransactionAction.Created: return ERPTransactionActionEnum.Create;
            case TransactionAction.Updated: return ERPTransactionActionEnum.Update;
            case TransactionAction.Deleted: return ERPTransactionActionEnum.Delete;
            default: throw new ArgumentOutOfRangeException("Unexpected Transaction Type encountered");
        }
    }

    /// <summary>
    /// Inverse of CRMToERP. Keep both switches in step when a new action is added.
    /// </summary>
    internal static TransactionAction ERPToCRM(ERPTransactionActionEnum from)
    {
        switch (from)
        {
            case ERPTransactionActionEnum.Create:   return TransactionAction.Created;
            case ERPTransactionActionEnum.Update:   return TransactionAction.Updated;
            case ERPTransactionActionEnum.Delete:   return TransactionAction.Deleted;
            default: throw new ArgumentOutOfRangeException("Unexpected Transaction Type encountered");
        }
    }

    /// <summary>
    /// Lowercasing first makes the match case-insensitive, so "Deleted" gives Deleted. A null
    /// argument throws NullReferenceException and unknown text throws Exception.
    /// </summary>
    internal static TransactionAction StringToCRM(string updatedType)
    {
        updatedType = updatedType.ToLower();
        // Every path either reassigns this value or throws, so this initial value is never
        // returned.
        TransactionAction transactionType = TransactionAction.Updated;
        switch (updatedType)
        {
            case ENUM_CREATED: transactionType = TransactionAction.Created; break;
            case ENUM_UPDATED: transactionType = TransactionAction.Updated; break;
            case ENUM_DELETED: transactionType = TransactionAction.Deleted; break;
            default: throw new Exception("Unknown Transaction Type: " + updatedType);
        }
        return transactionType;
    }
}
