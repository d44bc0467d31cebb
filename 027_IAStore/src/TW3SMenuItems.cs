using ValmeVex.Utility;

namespace IAStore
{
  /// <summary>
  /// The text types of the store's report-set messages, as TerminologyManager._MSG_ takes them.
  /// </summary>
  public static class TW3SMenuItems
  {
    public const TerminologyManager.TextType Error = TerminologyManager.TextType.Error;
    public const TerminologyManager.TextType HaveRunReportSet = TerminologyManager.TextType.Message;
  }
}
