using System;
using System.Text;

using Outlook = Microsoft.Office.Interop.Outlook;

using Sage.ExceptionHandling;
using Sage.Utilities;

namespace Sage.OtlSyncFramework
{
  /// <summary>
  /// This is the most common abstract parent class for all types of syncing items.
  /// All the syncing items should be derivative of this class
  /// </summary>
  public abstract class SOSF_IntegratedItem
  {
    #region Properties and variables
    protected SOSF_MappedItem fMapper = null;
    public bool Modified = false;

    private SOSF_MappedItemType fMappedItemType = SOSF_MappedItemType.itUnknown;

    /// <summary>
    /// Creation date
    /// </summary>
    public DateTime CreationDate;
    /// <summary>
    /// Modification date
    /// </summary>
    public DateTime ModificationDate;
    /// <summary>
    /// Who was the last person modifying this object
    /// </summary>
    public string ModifiedBy;
    /// <summary>
    /// This property identifies item from Outlook and is supposed
    /// to be constant throughout whole life of the item
    /// </summary>
    public string OutlookEntryID;
    /// <summary>
    /// This is Outlook Entry ID - it is unique for the given user on the Exchange server
    /// </summary>
    public uint OutlookUniqueID;
    /// <summary>
    /// ID of the server on Sage application database
    /// </summary>
    public int SageServerID;
    /// <summary>
    /// Flag telling whether it has been deleted or not
    /// </summary>
    public bool Deleted;

    #endregion

    #region Abstract methods
    /// <summary>
    /// This function should delete all other items which are duplicate of this (key items such as calendar item for appt)
    /// </summary>
    public abstract bool DeduplicateInOutlook();
    /// <summary>
    /// This method saves current information about the item into the Outlook's item
    /// </summary>
    /// <returns></returns>
    public abstract bool SaveInOutlook();
    /// <summary>
    /// This method should return string containing crc that consists of
    /// all properties we are using to compare whether something was modified 
    /// since last syncronization except: ID's and date stamps
    /// </summary>
    public abstract StringBuilder CRC32String();
    /// <summary>
    /// This method should return string containing crc of the item
    /// containing only properties visible to the user and user can edit
    /// (conflicts are to be found upon these properties)
    /// </summary>
    public abstract StringBuilder CRC32StringForConflicts();
    #endregion

    #region Public methods
    /// <summary>
    /// This method returns MappedItemType for this. It is used when casting...
    /// </summary>
    /// <returns>MappedItemType for this instance</returns>
    public SOSF_MappedItemType MappedItemType()
    {
      // The type is worked out once and cached; an itUnknown result is worked out again on each
      // call.
      if (fMappedItemType == SOSF_MappedItemType.itUnknown)
      {
        // Recurring exceptions must be tested before their base types and stay itUnknown, so
        // SaveItemInMapper rejects them.
        if (this is SOSF_IntegratedRecurringAppointmentException)
          fMappedItemType = SOSF_MappedItemType.itUnknown;
        else
          if (this is SOSF_IntegratedRecurringAppointment)
            fMappedItemType = SOSF_MappedItemType.itRecurringAppointment;
          else
            if (this is SOSF_IntegratedAppointment)
              fMappedItemType = SOSF_MappedItemType.itRegularAppointment;
            else
              if (this is SOSF_IntegratedTask)
                fMappedItemType = SOSF_MappedItemType.itTask;
              else
                if (this is SOSF_IntegratedContact)
                  fMappedItemType = SOSF_MappedItemType.itContact;
                else 
                  fMappedItemType = SOSF_MappedItemType.itUnknown;
      }
      return fMappedItemType;
    }
    #endregion
    #region Properties
    /// <summary>
    /// Sets the mapper for this item
    /// </summary>
    /// <param name="aMapper">the mapper to be set</param>
    protected virtual void SetMapper(SOSF_MappedItem aMapper)
    {
      fMapper = aMapper;
      // A null mapper clears the link but leaves the IDs as they were.
      if(fMapper != null)
      {
        OutlookEntryID = fMapper.OutlookEntryID;
        SageServerID = fMapper.SageServerID;
        OutlookUniqueID = fMapper.OutlookUniqueID;
      }
    }
    /// <summary>
    /// The mapper of this item
    /// </summary>
    public SOSF_MappedItem Mapper
    {
      get { return fMapper; }
      set
      {
        SetMapper(value);
      }
    }
    #endregion

    /// <summary>
    /// CRC32 processing to determine whether synched item has been changed on either server or Outlook side
    /// </summary>
    /// <returns></returns>
    public uint CRC32()
    {
      StringBuilder builder = CRC32String();
      SOSF_OutlookIntegrator.Logger.Log("MJ898", "Building CRC32 for item; CRC string:" +
        builder.ToString());
      SageCrc32 crc = new SageCrc32();
      // The checksum is over the text, so changing the field order or format in CRC32String makes
      // every item look modified on the next sync.
      uint result = crc.ComputeChecksum(builder.ToString().ToCharArray());
      SOSF_OutlookIntegrator.Logger.Log("MJ899", "CRC:" + result);
      return result;
    }

    /// <summary>
    /// CRC32 processing to determine whether synched item have conflicting
    /// data (2 users changed the same item simultanously - meaning they
    /// need to have the same value of CRC, if items are matched)
    /// </summary>
    /// <returns>CRC 32 code of the item computed from fields that
    /// can be edited by the user</returns>
    public uint CRC32ForConflicts()
    {
      // Deleted items always give 0 and so never look like a conflict.
      uint result = 0;
      //deleted items don't relate to conflicts anyhow
      if (!Deleted)
      {
        StringBuilder builder = CRC32StringForConflicts();
        SOSF_OutlookIntegrator.Logger.Log("MJ1086", "Building CRC32 (conflicts) for item; CRC string:" +
          builder.ToString());
        SageCrc32 crc = new SageCrc32();
        result = crc.ComputeChecksum(builder.ToString().ToCharArray());
        SOSF_OutlookIntegrator.Logger.Log("MJ1087", "CRC:" + result);
      }
      return result;
    }
    #region Methods
    
    /// <summary>
    /// This method finds the Outlook item using its entry ID inside the
    /// store of the given folder
    /// </summary>
    /// <param name="aOutlookEntryID">Outlook item ID</param>
    /// <param name="aMAPIFolder">Folder where to look for</param>
    /// <param name="aMapiNamespace">Namespace of the folder</param>
    /// <returns>Found item to identify OR NULL if cannot be found</returns>
    protected virtual object FindOutlookItemUsingOutlookEntryID(string aOutlookEntryID,
      Outlook.MAPIFolder aMAPIFolder, Outlook.NameSpace aMapiNamespace)
    {
      object result = null;
      // A missing folder or namespace is a setup error and is thrown, unlike lookup failures,
      // which give null.
      if (aMAPIFolder == null || aMapiNamespace == null)
        throw new SageAdvException("ValroTo.Instance() not initialized properly", "MJ881",
          SageExceptionImportanceLevel.ilMajorError, false);
      try
      {
        SOSF_OutlookIntegrator.Logger.Log("MJ877", "About to get item from Outlook");
        if (aOutlookEntryID != null)
          result = aMapiNamespace.GetItemFromID(aOutlookEntryID, aMAPIFolder.StoreID);
      }
      catch (Exception e)
      {
        SOSF_OutlookIntegrator.Logger.HandleException("MML55", e, 
          SageExceptionImportanceLevel.ilMinorError);
      }
      return result;
    }

    /// <summary>
    /// This method is to be used when you need to find some item using given type of the
    /// condition. It would probably be QueryByExample, but it is extremely slow and might
    /// be causing crashes, so we're using search with conditions like:
    /// [Start] > '2007-06-20 11:01 AM' And  [Start] <= '2007-06-29 11:01 AM' And 
    /// [Duration] = 180  - remember Outlook is able to compare around minutes only!!!
    /// </summary>
    /// <param name="aCondition">Condition by which to find</param>
    /// <param name="aMAPIFolder">Folder where to look for</param>
    /// <returns>Found item to identify OR NULL if cannot be found</returns>
    protected virtual object FindOutlookItemUsingCondition(string aCondition,
        Outlook.MAPIFolder aMAPIFolder)
    {
      object result = null;
      if (aMAPIFolder == null)
        throw new SageAdvException("ValroTo.Instance() not initialized properly", "MJ881",
          SageExceptionImportanceLevel.ilMajorError, false);
      try
      {
        // Restrict errors, for example a bad condition, are logged with the condition and give
        // null.
        Microsoft.Office.Interop.Outlook.Items filteredItems = aMAPIFolder.Items.Restrict(aCondition);
        if (filteredItems != null)
          result = filteredItems.GetFirst();
      }
      catch(Exception e)
      {
        SOSF_OutlookIntegrator.Logger.LogF("MJ1088", "Search condition:" + aCondition);
        SOSF_OutlookIntegrator.Logger.HandleException("MML77", e,
          SageExceptionImportanceLevel.ilMinorError);
      }
      return result;
    }

    /// <summary>
    /// Reads information about this item from the Outlook
    /// </summary>
    public virtual void ReadFromOutlook()
    {
      SOSF_OutlookIntegrator.Logger.Log("MJ900", "Reading item from Outlook - entry ID:" +
        OutlookEntryID);
      // OutlookEntryID must be set; a null one throws NullReferenceException on Trim.
      if (OutlookEntryID.Trim().Equals(""))
      {
        throw new SageAdvException("OutlookEntryID not set", "MJ901",
          SageExceptionImportanceLevel.ilMajorError, false);
      }
      Mapper = SOSF_OutlookIntegrator.IDMapper.FindUsingOutlookEntryID(OutlookEntryID);
    }

    /// <summary>
    /// Saves this item information inside the Mapper
    /// </summary>
    public virtual void SaveItemInMapper()
    {
      SOSF_OutlookIntegrator.Logger.Log("MML43", "SaveItemInMapper()->Performing operations on mapper - Begin");
      if(MappedItemType() == SOSF_MappedItemType.itUnknown)
      {
        throw new SageAdvException("Unknown item type", "MJ1069",
          SageExceptionImportanceLevel.ilMajorError, false);
      }
      // Lookup order is the current mapper first, then the Outlook entry ID, then the server ID
      // with the item type, and a new entry only when all three fail.
      SOSF_MappedItem mapper = fMapper;
      if (mapper == null && OutlookEntryID != null && OutlookEntryID != "")
      {
        mapper = SOSF_OutlookIntegrator.IDMapper.FindUsingOutlookEntryID(OutlookEntryID);
      }
      if (mapper == null && SageServerID != 0)
      {
        mapper =
          SOSF_OutlookIntegrator.IDMapper.FindUsingServerID(SageServerID,
            MappedItemType());
      }
      //create new item inside the mapper
      if (mapper == null)
      {
        SOSF_OutlookIntegrator.Logger.Log("MML44", "SaveItemInMapper()->Adding mapper entry");
        mapper = new SOSF_MappedItem();
        mapper.SetMappingProperties(MappedItemType(), this);
        // AddMapping is used for new entries; updates call Save explicitly.
        SOSF_MappedItemsList.Instance().AddMapping(mapper);
      }
      else //or modify existing item inside the mapper
      {
        SOSF_OutlookIntegrator.Logger.Log("MML45", "SaveItemInMapper()->Updating mapper entry");
        mapper.SetMappingProperties(MappedItemType(), this);
        SOSF_MappedItemsList.Instance().Save();
      }
      SOSF_OutlookIntegrator.Logger.Log("MML46", "SaveItemInMapper()->Performing operations on mapper - End");
    }

    /// <summary>
    /// Removes item from the Mapper
    /// </summary>
    public virtual void RemoveItemFromMapper()
    {
      SOSF_OutlookIntegrator.Logger.Log("MML47", "Remove all entries from mapper file for that item");
      bool removed = false;
      // Zero means the ID is not set; the Outlook unique ID is used only when removal by server ID
      // removed nothing.
      if (SageServerID != 0)
      {
        removed = SOSF_OutlookIntegrator.IDMapper.RemoveMappingUsingSageServerID(SageServerID);
      }
      if (!removed)
      {
        if (OutlookUniqueID != 0)
        {
          SOSF_OutlookIntegrator.IDMapper.RemoveMappingUsingOutlookUniqueID(OutlookUniqueID);
        }
      }
      SOSF_OutlookIntegrator.Logger.Log("MML48", "All entries removed");
    }
    #endregion

    #region Overriden methods
    /// <summary>
    /// Converts this item into string (mainly to be used to debug purposes)
    /// </summary>
    /// <returns></returns>
    public override string ToString()
    {
      return "TYPE:SageIntegratedItem;" +
        "EntryID:" + OutlookEntryID + ";" +
        "Sage Server ID:" + SageServerID  + 
        "ENDTYPE:SageIntegratedItem;";
    }
    #endregion
  }
}
