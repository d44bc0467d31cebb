/*
 * Four transaction outcomes, Success to FatalError, valued zero to three by default.
 */
namespace Sage.Web.Services.Framework
{
    public enum ERPTransactionStatusEnum
    {
        Success,

        RecoverableError,

        UnrecoverableError,

        FatalError
    } 
}
