/// <summary>
/// Outcome of one transaction as the CRM reads it (see TransactionStatusConversion).
/// </summary>
public enum TransactionStatus
{
    Success,
    RecoverableError,
    FatalError
}
