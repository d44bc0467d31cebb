using System;
using System.Collections.Generic;
using System.Text;

namespace Sage.Utilities
{
	/// <summary>
	/// A list of synchronized items
	/// </summary>
	public class SOSF_IntegratedItemsList: List<Sage.OtlSyncFramework.SOSF_IntegratedItem> 
	{
		/// <summary>
		/// Merges duplicated items into one in Outlook
		/// </summary>
		public void DeduplicateInOutlook()
		{
			OtlSyncFramework.SOSF_OutlookIntegrator.Instance().FireOnProgress("DeduplicatingInOutlook", 0, false);
			int iCount = this.Count;
			int ix = 0;

			// Delete and clear all IDs for all items that will then synchronize automatically as new
			foreach(OtlSyncFramework.SOSF_IntegratedItem item in this)
			{
				OtlSyncFramework.SOSF_OutlookIntegrator.Instance().FireOnProgress("DeduplicatingInOutlook", ix++, iCount);
				item.DeduplicateInOutlook();
			}

			// Clear all OTL-entryIDs of items apart from one that will be preserved for every OTL-entryID

			Sage.OtlSyncFramework.SOSF_IntegratedItem item1;
			// Runs after every item has had its own deduplication pass, so the entry IDs compared
			// here are the ones that pass left behind.
			foreach(OtlSyncFramework.SOSF_IntegratedItem item in this)
			{
				item1 = item;
				// Check for empty ID
				string outlookEntryID = item1.OutlookEntryID;
				// Items with a null or empty entry ID are never grouped. Empty IDs would otherwise
				// all match each other and be treated as one duplicate set.
				if (outlookEntryID != null && outlookEntryID != "")
				{
					List<Sage.OtlSyncFramework.SOSF_IntegratedItem> itemsList = FindAllUsingOutlookEntryID(outlookEntryID);
					// If more items have duplicated entry IDs, they need to be deduplicated
					if (itemsList.Count > 1)
					{
						// Only one item per entry ID keeps that ID. An item that already has a
						// nonzero unique ID is preferred; otherwise the first in list order wins.
						OtlSyncFramework.SOSF_IntegratedItem copyWithUniqueId = null;
						// 1. Find one bearing Unique ID
						foreach(OtlSyncFramework.SOSF_IntegratedItem item2 in itemsList)
						{
							uint UID = item2.OutlookUniqueID;
							if (item2.OutlookUniqueID != 0)
							{
								copyWithUniqueId = item2;
								break;
							}
						}
						// 2. If none found, take the first one
						if (copyWithUniqueId == null)
							copyWithUniqueId = itemsList[0];

						// 3. Clear entryIDs of all others
						foreach(OtlSyncFramework.SOSF_IntegratedItem item2 in itemsList)
						{
							if (item2 != copyWithUniqueId)
							{
								// The cleared items then no longer match this entry ID, so later
								// loop iterations will not pick them up again.
								item2.OutlookEntryID = "";
								item2.Mapper = null; // To mark that the Mapper should be re-created from scratch
							}
						}
					}
				}
			}			
		}

		/// <summary>
		/// Saves all contents of list to Outlook systems
		/// </summary>
		public void SaveInOutlook()
		{
			OtlSyncFramework.SOSF_OutlookIntegrator.Instance().FireOnProgress("WritingToOtl",0, false);
			int iCount = this.Count;
			int index = 0;
			foreach(OtlSyncFramework.SOSF_IntegratedItem item in this)
			{
				try
				{
					// Progress runs from 0 to Count-1. It is raised before the save, so a failing
					// item still counts toward it.
					OtlSyncFramework.SOSF_OutlookIntegrator.Instance().FireOnProgress("WritingToOtl", index ++, iCount);
					item.SaveInOutlook();
				}
				catch (Exception e)
				{
					// Skip this item and notify developers
					OtlSyncFramework.SOSF_OutlookIntegrator.Instance().LogSkippedItem(item, "Exception raised: " + e.Message, "Writing to Outlook", "MJ1032");
					// A failure on one item is logged and rated minor, and the loop carries on
					// with the remaining items.
					OtlSyncFramework.SOSF_OutlookIntegrator.HandleException("MJ1030", e, Sage.ExceptionHandling.SageExceptionImportanceLevel.ilMinorError);
				}
			}
		}

		/// <summary>
		/// Finds an item in the list using a given ID
		/// </summary>
		/// <param name="aOtlUniqueId">ItemID to find</param>
		/// <returns>Found item or null if not found</returns>
		public OtlSyncFramework.SOSF_IntegratedItem FindUsingOutlookUniqueId(uint aOtlUniqueId)
		{
			Sage.OtlSyncFramework.SOSF_IntegratedItem foundItem = null;
			foreach(Sage.OtlSyncFramework.SOSF_IntegratedItem item in this)
			{
				// Returns the first match only. Passing 0 will match any item that has no unique
				// ID set.
				if (item.OutlookUniqueID == aOtlUniqueId)
				{
					foundItem = item;
					break;
				}
			}

			return foundItem;
		}

		/// <summary>
		/// Finds an item in the list using EntryID
		/// </summary>
		/// <param name="aOutlookEntryID">EntryID to find</param>
		/// <returns>Found item or null if not found</returns>
		public OtlSyncFramework.SOSF_IntegratedItem FindUsingOutlookEntryID(string aOutlookEntryID)
		{
			Sage.OtlSyncFramework.SOSF_IntegratedItem foundItem = null;
			// An empty ID returns null without scanning the list. A null ID is still compared
			// against each item.
			if (aOutlookEntryID != "") // Check for empty ID
				foreach(Sage.OtlSyncFramework.SOSF_IntegratedItem item in this)
				{
					if (item.OutlookEntryID == aOutlookEntryID)
					{
						foundItem = item;
						break;
					}
				}

			return foundItem;
		}

		/// <summary>
		/// Finds all items with a given Entry ID
		/// </summary>
		/// <param name="aOutlookEntryID">EntryID to find</param>
		/// <returns>A list of items with the original Entry ID</returns>
		public List<Sage.OtlSyncFramework.SOSF_IntegratedItem> FindAllUsingOutlookEntryID(string aOutlookEntryID)
		{
			List<Sage.OtlSyncFramework.SOSF_IntegratedItem> foundItems = new List<Sage.OtlSyncFramework.SOSF_IntegratedItem>();
			// An empty ID gives an empty list, never null, so callers can check Count directly.
			if (aOutlookEntryID != "") // Check for empty ID
				foreach(Sage.OtlSyncFramework.SOSF_IntegratedItem item in this)
				{
					if (item.OutlookEntryID == aOutlookEntryID)
						foundItems.Add(item);
				}

			return foundItems;
		}

		/// <summary>
		/// String representation of the list
		/// </summary>
		/// <returns>String representation of the list's content</returns>
		public override string ToString()
		{
			StringBuilder str = new StringBuilder();
			// The item strings are wrapped between matching TYPE and ENDTYPE markers, with the
			// item count written first.
			str.Append("TYPE:AlbeRo;");
			str.Append("Items count:" + this.Count + ";");
			foreach(Sage.OtlSyncFramework.SOSF_IntegratedItem item in this)
			{
				str.Append(item.ToString());
			}

			str.Append("ENDTYPE:AlbeRo;");

			return str.ToString();
		}


		public SOSF_IntegratedItemsList()
		{
		}
	}
}
