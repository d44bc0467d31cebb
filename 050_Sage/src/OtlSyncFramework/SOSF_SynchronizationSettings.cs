using System;
using System.Xml.Serialization;
using System.IO;
using Sage.ExceptionHandling;
using Sage.Utilities;

namespace Sage.OtlSyncFramework
{
  /// <summary>
  /// This class handles saving and loading basic data about syncing inside
  /// a settings file like what time was previous syncronization etc.
  /// </summary>
  public class SOSF_SynchronizationSettings
  {
    /// <summary>
    /// Bump this when an UpgradeToNNNN step is added; Upgrade runs the steps when the saved version
    /// is lower.
    /// </summary>
    public const int CurrentSyncEngineVersion = 6201;
    public static int PreviousSyncEngineVersion = 0;

    /// <summary>
    /// The default value of ValidEmailAddressPattern, in case we decide
    /// to change it or clean settings
    /// </summary>
    public const string DefaultValidEmailAddressPattern = @"^[A-Z0-9'._%+-]+@[A-Z0-9.-]+\.[A-Z]{2,4}$";
    /// <summary>
    /// We use regular expression to check which emails are valid
    /// </summary>
    public static string ValidEmailAddressPattern = DefaultValidEmailAddressPattern;

    /// <summary>
    /// Last appointment sync time
    /// </summary>
    public static DateTime LastAppointmentSyncTime = DateTime.MinValue;

    /// <summary>
    /// Last contact sync time
    /// </summary>
    public static DateTime LastContactSyncTime = DateTime.MinValue;

    /// <summary>
    /// Last task sync time
    /// </summary>
    public static DateTime LastTaskSyncTime = DateTime.MinValue;

    /// <summary>
    /// Last time when we looked for items with updated flag
    /// </summary>
    public static DateTime LastEmailFlagTime = DateTime.MinValue;

    /// <summary>
    /// ID of the calendar folder we use
    /// </summary>
    public static string CalendarFolderID;

    /// <summary>
    /// ID of the tasks folder we use
    /// </summary>
    public static string TasksFolderID;

    /// <summary>
    /// ID of the contacts folder we use
    /// </summary>
    public static string ContactsFolderID;

    /// <summary>
    /// Last Target system connection string
    /// </summary>
    public static string LastTargetSystemConnectionString;

    /// <summary>
    /// File where to save and load this data
    /// </summary>
    private static string fFile;

    /// <summary>
    /// Logger object
    /// </summary>
    public static SageLogger Logger = null;

    /// <summary>
    /// Resets data about synchronization
    /// </summary>
    public static void ResetData()
    {
      // The current file is backed up before it is overwritten by Save below.
      Logger.LogF("MJ1045", "Resetting SageSynchronizationSettings");
      SageUtilities.BackupFile(fFile);
      LastAppointmentSyncTime = DateTime.MinValue;

      LastContactSyncTime = DateTime.MinValue;

      LastTaskSyncTime = DateTime.MinValue;

      LastEmailFlagTime = DateTime.MinValue;

      CalendarFolderID = "";

      TasksFolderID = "";

      ContactsFolderID = "";

      LastTargetSystemConnectionString = "";

      ValidEmailAddressPattern = DefaultValidEmailAddressPattern;

      // After a reset the settings count as current, so no upgrade runs on the reset data.
      PreviousSyncEngineVersion = CurrentSyncEngineVersion;

      Save();
    }

    /// <summary>
    /// Checks whether Target System Connection string differs
    /// </summary>
    /// <param name="aTargetSystemConnectionString">Target system connection string</param>
    /// <returns>True if differs, false if otherwise</returns>
    public static bool TargetSystemConnectionStringDiffers(string aTargetSystemConnectionString)
    {
      // An empty last string means nothing is known yet, so it never counts as differing. The
      // check ignores case, and a null argument throws.
      return (LastTargetSystemConnectionString != "") &&
        (LastTargetSystemConnectionString.ToLower() !=
        aTargetSystemConnectionString.ToLower());
    }

    /// <summary>
    /// Private default constructor - we don't want anybody to create
    /// this object
    /// </summary>
    private SOSF_SynchronizationSettings()
    {
    }

    /// <summary>
    /// Loads data from the given file, Backup is part of this functionality
    /// </summary>
    /// <param name="aFileName">The file</param>
    public static void Load(string aFileName)
    {
      // The file name is kept even if loading fails, so Save and ResetData write back to it.
      fFile = aFileName;
      if (File.Exists(fFile))
      {
        Logger.Log("MJ1043", "Loading SageSynchronizationSettings from file:" + fFile);
        try
        {
          FileStream fileReader = new FileStream(fFile, FileMode.Open);
          try
          {
            XmlSerializer deserializer = new XmlSerializer(
              typeof(SOSF_SynchronizationSettingsContainer));
            SOSF_SynchronizationSettingsContainer container =
              (SOSF_SynchronizationSettingsContainer)
              deserializer.Deserialize(fileReader);
            // Copy moves the container's values into the static fields.
            container.Copy();
          }
          finally
          {
            fileReader.Close();
          }
          //upgrade settings to the current version if necessary
          Upgrade();
        }
        catch(Exception e)
        {
          Logger.HandleException("MJ886", e, SageExceptionImportanceLevel.ilMinorError);
          // A file that cannot be read or does not parse is backed up, and defaults are written in
          // its place.
          ResetData();
          //we just continue because we already handled it appropriately
        }
      }
      else
      {
        Logger.Log("MJ855", "File :'" + fFile + "' does not exist. Clearing data.");
        ResetData();
      }
    }

    /// <summary>
    /// Saves current variable values of this object into a given file
    /// </summary>
    public static void Save()
    {
      // fFile is set only by Load, so Save before Load throws.
      if(fFile == null || fFile == "")
      {
        throw new SageAdvException("Call Load first", "MJ1044",
          SageExceptionImportanceLevel.ilMajorError, false);
      }

      Logger.Log("MJ887", "Saving sync settings into:" + fFile);
      // StreamWriter truncates the file at once, so a failure in serialization leaves it empty or
      // partial.
      TextWriter writer = new StreamWriter(fFile);
      try
      {
        // The container is built from the current static values, so a new field must also be added
        // to it to be saved.
        SOSF_SynchronizationSettingsContainer container =
          new SOSF_SynchronizationSettingsContainer();
        XmlSerializer serializer = new XmlSerializer(
          typeof(SOSF_SynchronizationSettingsContainer));
        serializer.Serialize(writer, container);
      }
      finally
      {
        writer.Close();
      }
    }
    #region Upgrading procedures
    /// <summary>
    /// This function makes sure that all the upgrades from older versions
    /// are performed
    /// </summary>
    private static void Upgrade()
    {
      try
      {
        // Steps are chosen by the stored version; a newer step needs its own check here, in
        // ascending order.
        if(PreviousSyncEngineVersion < CurrentSyncEngineVersion)
        {
          UpgradeTo6201();
        }
      }
      finally
      {
        //version doesn't track this variable so we can't put
        //it inside the upgradeTo######() function
        PreviousSyncEngineVersion = CurrentSyncEngineVersion;
        // The version is set and saved even if an upgrade step throws, so that step is not retried
        // on the next load.
        Save();
      }
    }

    /// <summary>
    /// Upgrade to Sync Engine version 6201
    /// </summary>
    private static void UpgradeTo6201()
    {
      //reset all synchronization times -- it might happen that we deleted
      //all items in a particular folder and received a message like
      //"desktop deletions are much higher than 10% threshold, so we aren't
      //syncing them back" -- as user had many of them in the mapper file
      //Resetting time will force it to get them all
      //(this will also take care about appoointments having recurring
      //exceptions like weekdays instead of days
      LastAppointmentSyncTime = DateTime.MinValue;
      //Tasks have the same issues as appointments (not so much with
      //calendar item types, but with users being able to drag&drop
      //any email as task, which will count for bigger number of items
      //in task folder without them being deleted)
      LastTaskSyncTime = DateTime.MinValue;
      // Only the old built-in pattern, which has no apostrophe, is replaced; a pattern the user
      // customised is kept.
      if (ValidEmailAddressPattern == @"^[A-Z0-9._%+-]+@[A-Z0-9.-]+\.[A-Z]{2,4}$")
      {
        ValidEmailAddressPattern = DefaultValidEmailAddressPattern;
      }
    }
    #endregion
  }
}
