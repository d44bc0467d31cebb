using System;
using System.Text;
using System.IO;

/// <summary>
/// This file contains SageTemporaryFolder class
/// </summary>
namespace Sage.Utilities
{
  /// <summary>
  /// This class is used for creatign randomly named Temporary folder and
  /// deleting it afterwards
  /// </summary>
  public class SageTemporaryFolder
  {
    private bool fDeleteFolderOnDestruction;
    private string fPath;
    private static readonly Random sRandom = new Random();

    /// <summary>
    /// This function generates random text of the given length
    /// It uses only upper case characters from A to Z, both inclusive
    /// </summary>
    /// <param name="aLength">Length of the random text</param>
    /// <returns>Random ASCII text</returns>
    public static string GenerateRandomText(int aLength)
    {
      StringBuilder builder = new StringBuilder(aLength);
      // One shared Random is used for all calls, so calls made close together get different text.
      lock (sRandom)
      {
        for (int i = 0; i < aLength; i++)
        {
          // The upper bound is exclusive, so 65..90 gives 'A' through 'Z'.
          int next = sRandom.Next(65, 91);
          builder.Append((char)next);
        }
      }
      return builder.ToString();
    }

    /// <summary>
    /// Generates random name (for folder or for file if aIncludeExtenstion is set to true)
    /// </summary>
    /// <param name="aIncludeExtention">Should it contain only text, like "ADFKLRM" or text and extension like "AGGFETG.ABC"</param>
    /// <returns>The random name</returns>
    public static string GenerateRandomFileName(bool aIncludeExtention)
    {
      // The capacity 11 is the 7 name characters plus a dot plus 3 extension characters.
      StringBuilder fileName = new StringBuilder(11);
      //correspoinding to system directory random name - we want it to be the same number of characters
      fileName.Append(GenerateRandomText(7));
      //correspoinding to system directory random ename - we want it to be the same number of characters
      if (aIncludeExtention)
      {
        fileName.Append(".");
        fileName.Append(GenerateRandomText(3));
      }
      return fileName.ToString();
    }

    /// <summary>
    /// Property which returns the path to the folder generated
    /// </summary>
    public string Path
    {
      get { return fPath; }
    }

    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="aDeleteFolderOnDestruction">True if it should delete the folder we just created on destruction fo the object</param>
    public SageTemporaryFolder(bool aDeleteFolderOnDestruction)
    {
      fDeleteFolderOnDestruction = aDeleteFolderOnDestruction;
      // A random 7-letter name under the user's temp path; a clash with an existing folder is not
      // checked, and CreateDirectory then reuses it.
      fPath = SageUtilities.DirCat(System.IO.Path.GetTempPath(), GenerateRandomFileName(false));
      Directory.CreateDirectory(fPath);
    }

    /// <summary>
    /// Destructor of the object
    /// </summary>
    ~SageTemporaryFolder()
    {
      if(fDeleteFolderOnDestruction)
      {
        // Deletion runs on the finalizer thread at an undetermined time; recursive delete removes
        // everything put in the folder, and errors here are ignored.
        try
        {
          Directory.Delete(fPath, true);
        }
        catch (IOException)
        {
        }
        catch (UnauthorizedAccessException)
        {
        }
      }
    }
  }
}
