/*
 * Declares a COM-visible grid: title and navigation display settings, rows per screen, separate
 * select and count SQL, and its column set. It also has check-box column settings and a select-all
 * button with its click script.
 */
using System.Runtime.InteropServices;
using FensaTec.Wrapper;

namespace FensaTec.Wrapper
{
	[System.Runtime.InteropServices.ComVisible(true)]
	[System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
	public interface ICrmGrid
	{
		string ExtraRowContent {get; set;}

		bool ShowNavigationButtons {get; set;}

		bool ShowTitle {get; set;}

		string Title {get; set;}

		string CaptionFamily {get; set;}

		bool PadBottom {get; set;}

		int RowsPerScreen {get; set;}

		string SelectSql {get; set;}

		string CountSql {get; set;}

		bool RemoveGridCol(string AFieldName);
		string GetViewHtml(string ASQl);
		ICrmGridCol GetGridCol(string AFieldName);
		ICrmGridCol GetColumnByIndex(int index);

		/// <summary>
		/// AddGridCol takes the column, a position and a replace flag, and together with
		/// GetColumnCount and GetColumnByIndex it matches the entry handling on ICrmEntryGroup.
		/// </summary>
		bool AddGridCol(ICrmGridCol AGridCol, int index, bool replace);

		int GetColumnCount();
	
		string CheckBoxColumn{ get; set; }

		bool ShowSelectUnselectAllBtn { get; set; }
		
		string SelectUnselectButtonOnClickScript { get; set; }
		
	}
}
