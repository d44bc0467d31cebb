/*
 * Converts transaction actions between the CRM TransactionAction values, the
 * ERPTransactionActionEnum values and plain strings. The class is abstract and has only static
 * members, so it serves as a holder for these conversions.
 */
using Sage.Web.Services.Framework; 
using System;

internal abstract class TransactionActionConversion
{
    private const string ENUM_CREATED = "created";
    private const string ENUM_UPDATED = "updated";
    private const string ENUM_DELETED = "deleted";

    /// <summary>
    /// Maps Created, Updated and Deleted one to one. Any other value throws
    /// ArgumentOutOfRangeException.
    /// </summary>
    internal static ERPTransactionActionEnum CRMToERP(TransactionAction from)
    {
        switch (from)
        {
            case TransactionAction.Created: return ERPTransactionActionEnum.Created;
            case TransactionAction.Updated: return ERPTransactionActionEnum.Updated;
            case TransactionAction.Deleted: return ERPTransactionActionEnum.Deleted;
            default: throw new ArgumentOutOfRangeException("Unexpected Transaction Type encountered");
        }
    }

    /// <summary>
    /// This is the reverse of CRMToERP, and it throws the same way for any value outside the three
    /// actions.
    /// </summary>
    internal static TransactionAction ERPToCRM(ERPTransactionActionEnum from)
    {
        switch (from)
        {
            case ERPTransactionActionEnum.Created:   return TransactionAction.Created;
            case ERPTransactionActionEnum.Updated:   return TransactionAction.Updated;
            case ERPTransactionActionEnum.Deleted:   return TransactionAction.Deleted;
            default: throw new ArgumentOutOfRangeException("Unexpected Transaction Type encountered");
        }
    }

    internal static TransactionAction StringToCRM(string updatedType)
    {
        // Lower-casing makes matching case-insensitive, so "Deleted" and "DELETED" both give
        // Deleted. A null string throws here.
        updatedType = updatedType.ToLower();
        TransactionAction transactionType = TransactionAction.Updated;
        switch (updatedType)
        {
            case ENUM_CREATED: transactionType = TransactionAction.Created; break;
            case ENUM_UPDATED: transactionType = TransactionAction.Updated; break;
            case ENUM_DELETED: transactionType = TransactionAction.Deleted; break;
            // Unknown text throws rather than falling back to Updated. For example, "Removed"
            // produces "Unknown Transaction Type: removed".
            default: throw new Exception("Unknown Transaction Type: " + updatedType);
        }
        return transactionType;
    }
}
