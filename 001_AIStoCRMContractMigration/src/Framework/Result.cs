namespace AIStoCRMContractMigration.Framework
{
    /// <summary>
    /// The outcome of a database step: whether it succeeded, the message shown to the user, the
    /// underlying error text and the value the step produced.
    /// </summary>
    public class Result
    {
        public bool Succeeded { get; set; }

        public string Message { get; set; }

        public string AdditionalDetail { get; set; }

        public object ReturnValue { get; set; }
    }
}
