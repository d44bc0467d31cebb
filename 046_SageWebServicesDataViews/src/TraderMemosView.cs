using Sage.Common.DataAccess;							// For 'View'.
using Sage.ObjectStore;									// For 'Field'.
using Sage.ObjectStore.Builder;
using System;											// For 'DateTime'.

namespace Sage.Web.Services.DataViews 
{
	/// <summary>
	/// Base for memo views on a trader table; a subclass declares the table and maps these
	/// protected fields with MetaDataField attributes naming the field by its string name.
	/// </summary>
	public abstract class TraderMemosView : View 
	{
		#region Consts
		/// <summary>
		/// A database field identifier for accessing memo text.
		/// </summary>
		public const string FIELD_MEMOTEXT = "MemoText";

		/// <summary>
		/// A database field identifier for accessing the memo initiator.
		/// </summary>
		public const string FIELD_MEMOCREATEDBY = "MemoCreatedBy";

		/// <summary>
		/// A database field identifier for accessing the time and date the memo
		/// was created.
		/// </summary>
		public const string FIELD_MEMOCREATEDDATETIME = "MemoCreatedDateTime";

		/// <summary>
		/// A database field identifier for accessing whether the is marked as 
		/// active or inactive.
		/// </summary>
		public const string FIELD_MEMOISACTIVE = "MemoIsActive";
		#endregion

		#region Fields
		/// <summary>
		/// Describes the memo's text body.
		/// </summary>
		protected Field _oMemoText;

		/// <summary>
		/// Describes the memo's initiator.
		/// </summary>
		protected Field _oMemoCreatedBy;

		/// <summary>
		/// Describes the time and date of the memo's creation.
		/// </summary>
		protected Field _oMemoCreatedDateTime;

		/// <summary>
		/// Describes whether the memo is active or inactive.
		/// </summary>
		protected Field _oMemoIsActive;
		#endregion

		#region Properties
		/// <summary>
		/// String memo body text.
		/// </summary>
		public abstract string MemoText { get; }

		/// <summary>
		/// String memo initiator.
		/// </summary>
		public abstract string MemoCreatedBy { get; }

		/// <summary>
		/// DateTime memo creation.
		/// </summary>
		public abstract DateTime MemoCreatedDateTime { get; }

		/// <summary>
		/// Boolean memo activation.
		/// </summary>
		public abstract bool MemoIsActive { get; }
		#endregion
	}
}
