using System;

namespace MMSAPI.Exceptions
{
    /// <summary>A warehouse load (ETL) procedure failed; the inner exception says why.</summary>
    public class ETLSprocException : Exception
    {
        public ETLSprocException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
