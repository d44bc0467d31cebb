using System;
using System.Collections.Generic;
using System.Diagnostics;

using Sage.OtlSyncFramework;
using Sage.ExceptionHandling;

using Microsoft.Office.Core;
using Microsoft.Office.Interop.Outlook;

namespace Sage.CrmOtlPlugin
{
	/// <summary>
	/// This class holds a list of all the explorers 
	/// 
	/// </summary>
#if DEBUG
	[System.Diagnostics.DebuggerDisplay("CrmExplorersList {Count}")]
#endif
	public class CrmExplorersList : List<CrmExplorer>
	{
		// A copy of Explorers object returned by the Application should be held in the object
		// to enable Sage Plugin handle buggy Explorers objects.
		// To do that Sage Plugin must own a copy of Outlook.Explorers object (cause Explorer objects
		// in HandleExplorersIsClosed procedure are wrong)
		public Explorers	PhysicalExplorers;

		/// <summary>
		/// Checks whether an explorer is in the collection
		/// </summary>
		/// <param name="aExplorer">Outlook explorer</param>
		/// <returns></returns>
		public virtual bool Contains(Explorer aExplorer)
		{
			bool result = false;
			foreach(CrmExplorer outlookExplorer in this)
			{
				if (outlookExplorer.explorer == aExplorer)
				{
					result = true;
					break;
				}
			}
			return result;
		}

		/// <summary>
		/// Returns index of the explorer in the collection based on Outlook.Explorer object
		/// </summary>
		/// <param name="aExplorer">Outlook explorer</param>
		/// <returns>Index of the explorer in the collection or -1 if no match is found</returns>
		public virtual int IndexOf(Explorer aExplorer)
		{
			int result = -1;
			for(int n = 0; n < this.Count; n++)
			{
				CrmExplorer explorer = this[n];
				if (explorer.explorer == aExplorer) 
				{
					result = n;
					break;
				}
			}
			return result;
		}

		/// <summary>
		/// Returns references to a CrmExplorer object based on a reference to the Outlook(Explorer) object
		/// </summary>
		/// <param name="aExplorer"></param>
		/// <returns></returns>
		public CrmExplorer GetCrmExplorer(Explorer aExplorer)
		{
			int index = this.IndexOf(aExplorer);
			if (index < 0) 
				return null;
			return this[index];
		}

		/// <summary>
		/// Updates captions on all toolbar buttons with aButtonID in all explorers in the collection with aCaption
		/// </summary>
		/// <param name="aButtonID"></param>
		/// <param name="aCaption"></param>
		public void SetButtonCaption(string aButtonID, string aCaption)
		{
			CrmButton button = null;

			foreach(CrmExplorer explorer in this)
			{
				button = explorer.crmCommandBar.buttons.GetCrmButton(aButtonID);
				if (button != null)
					button.button.Caption = aCaption;
			}
		}
	}
}
