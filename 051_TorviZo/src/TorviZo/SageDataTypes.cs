/*
 * Holds data types of the sync layer. AlbeRo is a list of SageIntegratedItem that deduplicates and
 * saves its items in Outlook one by one, reporting progress through the ValroTo singleton. It can
 * also find an item by Outlook unique id or entry id. The other classes carry phone numbers,
 * addresses and event arguments for progress and deletion confirmation, plus the abstract sender
 * that a target system implements.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace TorviZo
{
	public class AlbeRo : List<SageIntegratedItem>
	{
		public void DeduplicateInOutlook()
		{
			ValroTo.Instance().FireOnProgress("DeduplicatingInOutlook", 0, false);
			int totalCount = this.Count, currentCount=0;
			foreach (SageIntegratedItem i in this)
			{
				// Post-increment makes the first item report 0 and the last Count-1.
				ValroTo.Instance().FireOnProgress("DeduplicatingInOutlook", currentCount++, totalCount);
				i.DeduplicateInOutlook();
			}
		}

		public void SaveInOutlook()
		{
			ValroTo.Instance().FireOnProgress("WritingToOtl", 0, false);
			int totalCount = this.Count, currentCount=0;
			foreach (SageIntegratedItem i in this)
			{
				// Each item is guarded on its own, so a failing save is logged as skipped with
				// MJ1032 and handled as a minor error while the loop goes on.
				try
				{
					ValroTo.Instance().FireOnProgress("WritingToOtl", currentCount++, totalCount);
					i.SaveInOutlook();
				}
				catch (Exception e)
				{
					ValroTo.Instance().LogSkippedItem(i, "Exception raised: " + e.Message, "Writing to Outlook", "MJ1032");
					ValroTo.HandleException("MJ1030", e, Sage.ExceptionHandling.SageExceptionImportanceLevel.ilMinorError);
				}
			}
		}

		/// <summary>
		/// Returns the first item whose id matches, or null.
		/// </summary>
		public SageIntegratedItem FindUsingOutlookUniqueId(UInt32 aOtlUniqueId)
		{
			SageIntegratedItem result = null;
			foreach (SageIntegratedItem si in this)
			{
				if (si.OutlookUniqueID == aOtlUniqueId)
				{
					result = si;
					break;
				}
			}
			return result;
		}

		public SageIntegratedItem FindUsingOutlookEntryID(string aOutlookEntryID)
		{
			SageIntegratedItem result = null;
			// An empty id returns null without scanning, so items whose OutlookEntryID is empty
			// are never found this way.
			if (aOutlookEntryID != "")
			{
				foreach (SageIntegratedItem si in this)
				{
					if (si.OutlookEntryID == aOutlookEntryID)
					{
						result = si;
						break;
					}
				}
			}
			return result;
		}

		public override string ToString()
		{
			StringBuilder sb = new StringBuilder();
			sb.Append("TYPE:AlbeRo;");
			sb.Append("Items count:" + Count + ";");
			foreach (SageIntegratedItem si in this)
			{
				sb.Append(si.ToString());
			}
			sb.Append("ENDTYPE:AlbeRo;");
			return sb.ToString();
		}
	}

	public class SagePhoneNumber
	{
		public string CountryCode;
		public string AreaCode;
		public string LocalNumber;
		public string Extension;

		public override string ToString()
		{
			// Parts are joined without separators, e.g. "44", "20", "1234" and an empty extension
			// give "44201234".
			return "TYPE:SagePhoneNumber;Phone number:" + CountryCode + AreaCode + LocalNumber + Extension + ";ENDTYPE:SagePhoneNumber;";
		}
	}

	public class SageAddress
	{
		public string Street;
		public string City;
		public string Province;
		public string PostCode;
		public string Country;

		public override string ToString()
		{
			return "TYPE:SageAddress;" + 
				";Country:" + Country + ";Post code:" + PostCode + ";Province:" + Province + ";City:" + City + ";Street:" + Street + ";ENDTYPE:SageAddress;";
		}
	}

	public abstract class SageOtlSender
	{
		/// <summary>
		/// Set by the constructor, so every subclass works against the integrator it was created
		/// for.
		/// </summary>
		protected ValroTo fIntegrator;
		public abstract void GetModifications();

		public abstract void PushUpdates();

		// used for detecting connection info change
		public abstract string TargetSystemConnectionString();

		public SageOtlSender(ValroTo aIntegrator)
		{
			fIntegrator = aIntegrator;
		}

		/// <summary>
		/// Does nothing by default; subclasses with resources to free can override it.
		/// </summary>
		public virtual void Release()
		{}
	}

	public class DeletedItemsReport
	{
		/// <summary>
		/// Starts as an empty list, so readers can iterate without a null check.
		/// </summary>
		public AlbeRo DeletedItems = new AlbeRo();
	}

	public class ProgressEventArgs : EventArgs
	{
		public readonly string CurrentStage;
		public readonly int StageProgress;
		public readonly bool ShowWindow;
		public ProgressEventArgs(string aCurrentStage, int aStageProgress, bool aShowWindow)
		{
			CurrentStage = aCurrentStage;
			StageProgress = aStageProgress;
			ShowWindow = aShowWindow;
		}
	}

	public class AllowDeletionsEventArgs : EventArgs
	{
		/// <summary>
		/// Unlike ProgressEventArgs, these fields are writable after construction.
		/// </summary>
		public int DeletionsCount;
		public int TotalItemsCount;
		public OutlookMappedItemType ItemsType;
		public AllowDeletionsEventArgs(int aDeletionsCount, int aTotalItemsCount, OutlookMappedItemType aItemsType)
		{
			DeletionsCount = aDeletionsCount;
			TotalItemsCount = aTotalItemsCount;
			ItemsType = aItemsType;
		}
	}
}
