using System;

namespace Sage.Utilities
{
  /// <summary>
  /// This is generic singletone list class
  /// </summary>
  class SageSingletoneList
  {
    private static volatile SageSingletoneList fSageSingletoneList;
    private static object fMutex = new Object();
    private System.Collections.ArrayList fList;

    /// <summary>
    /// Private constructor
    /// </summary>
    private SageSingletoneList()
    {
      fList = new System.Collections.ArrayList();
    }

    /// <summary>
    /// Returns instance of the singletone object
    /// </summary>
    /// <returns>instance of the singletone object</returns>
    public static SageSingletoneList Instance()
    {
      // Double-checked locking; the volatile field keeps other threads from seeing a half-built
      // instance.
      if(fSageSingletoneList == null)
      {
        lock(fMutex)
        {
          if(fSageSingletoneList == null)
          {
            fSageSingletoneList = new SageSingletoneList();
          }
        }
      }
      return fSageSingletoneList;
    }

    /// <summary>
    /// Adds new object to the list
    /// </summary>
    /// <param name="aObject">Object to be added to the list</param>
    public int Add(object aObject)
    {
      // Returns the index of the new element, which Get takes.
      return fList.Add(aObject);
    }

    /// <summary>
    /// Gets element out of the list using it's index
    /// </summary>
    /// <param name="aIndex">Element index</param>
    /// <returns>Element that is in the list under given index</returns>
    public object Get(int aIndex)
    {
      // Throws ArgumentOutOfRangeException for an index outside 0..count-1.
      return fList[aIndex];
    }

    /// <summary>
    /// Clears the list
    /// </summary>
    public void Clear()
    {
      // A new list is made rather than the old one cleared, so earlier indexes no longer resolve.
      fList = new System.Collections.ArrayList();
    }
  }
}
