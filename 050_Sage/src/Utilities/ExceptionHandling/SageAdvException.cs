using System;

namespace Sage.ExceptionHandling
{
    /// <summary>How serious a handled exception is; ilAsInSourceException keeps the level the exception was raised with.</summary>
    public enum SageExceptionImportanceLevel { ilMajorError, ilMinorError, ilAsInSourceException }

    /// <summary>
    /// An exception that carries the code of the place that raised it (e.g. "MJ836") and its importance.
    /// A wrapped exception keeps its own level when ilAsInSourceException is asked for.
    /// </summary>
    public class SageAdvException : Exception
    {
        private readonly string fExceptionNumber;
        private readonly SageExceptionImportanceLevel fImportanceLevel;
        private readonly bool fShowToUser;

        public SageAdvException(string aMessage, string aExceptionNumber, SageExceptionImportanceLevel aImportanceLevel)
            : this(aMessage, aExceptionNumber, aImportanceLevel, false)
        {
        }

        public SageAdvException(string aMessage, string aExceptionNumber, SageExceptionImportanceLevel aImportanceLevel, bool aShowToUser)
            : base(aMessage)
        {
            fExceptionNumber = aExceptionNumber;
            fImportanceLevel = aImportanceLevel;
            fShowToUser = aShowToUser;
        }

        public SageAdvException(Exception aInnerException, string aExceptionNumber, SageExceptionImportanceLevel aImportanceLevel, bool aShowToUser)
            : base(aInnerException.Message, aInnerException)
        {
            fExceptionNumber = aExceptionNumber;
            fImportanceLevel = aImportanceLevel == SageExceptionImportanceLevel.ilAsInSourceException && aInnerException is SageAdvException
                ? ((SageAdvException)aInnerException).ImportanceLevel : aImportanceLevel;
            fShowToUser = aShowToUser;
        }

        public string ExceptionNumber { get { return fExceptionNumber; } }
        public SageExceptionImportanceLevel ImportanceLevel { get { return fImportanceLevel; } }
        public bool ShowToUser { get { return fShowToUser; } }
    }
}
