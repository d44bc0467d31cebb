/*
 * Values passed to showStore to choose how the store dialog is set up.
 */
namespace IAStore
{
  public enum eActions
  {
    RunReport = 1,
    Administration = 2,
    PublishCube = 3,
    RunTask = 4,
    OpenReport = 5,
    SaveReport = 6,
    ExportIPAD = 7,
  }
}
