/// <summary>
/// What a transaction did to its record, as the CRM reads it (see TransactionActionConversion).
/// </summary>
public enum TransactionAction
{
    Created,
    Updated,
    Deleted
}
