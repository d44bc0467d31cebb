using System;

namespace Sage.OtlSyncFramework
{
  /// <summary>
  /// This class is used when asking the application whether the given
  /// number of deletions may be synchronized
  /// </summary>
  public class SOSF_AllowDeletionsEventArgs : EventArgs
  {
    /// <summary>
    /// Number of deletions waiting to be synced, compared against TotalItemsCount of items of type
    /// ItemsType.
    /// </summary>
    public int DeletionsCount;
    public int TotalItemsCount;
    public SOSF_MappedItemType ItemsType;

    public SOSF_AllowDeletionsEventArgs(int aDeletionsCount, int aTotalItemsCount, 
      SOSF_MappedItemType aItemsType)
    {
      DeletionsCount = aDeletionsCount;
      TotalItemsCount = aTotalItemsCount;
      ItemsType = aItemsType;
    }
  }
};
