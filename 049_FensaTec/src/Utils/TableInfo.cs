/*
 * Exposes read-only metadata for one table by passing each property through to the ICrmTableInfo
 * given to the internal constructor. Nothing is cached, so each read goes to the wrapped object.
 * The finalizer releases that object only when it is a COM object.
 */
using System;
using FensaTec.Wrapper;

namespace FensaTec.Utils
{
	public class TableInfo
	{
		private ICrmTableInfo _tableInfo;

		/// <summary>
		/// A null argument is stored as it is. The finalizer then skips the release, and every
		/// property getter throws NullReferenceException.
		/// </summary>
		internal TableInfo(ICrmTableInfo ASetTableInfo)
		{
			_tableInfo = ASetTableInfo;
		}

		~TableInfo()
		{
			try
			{
				// A plain .NET implementation is left to the garbage collector. Failures are
				// logged rather than rethrown, because an exception that escapes a finalizer ends
				// the process.
				if (_tableInfo != null) if (System.Runtime.InteropServices.Marshal.IsComObject(_tableInfo)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_tableInfo);
			}
			catch (System.Exception ex)
			{
				// Position 1 = procedure name, 2 = error id, 3 = error description
				CRMWrapper.LogDotNetErrorMessage("TableInfo", "Destructor", ex.Message);
			}
		}

		public string Caption {
			get {
				return _tableInfo.Caption;
			}
		}

		public string CompanyField {
			get {
				return _tableInfo.CompanyField;
			}
		}

		public int Id {
			get {
				return _tableInfo.Id;
			}
		}

		public string IdField {
			get {
				return _tableInfo.IdField;
			}
		}

		public string Name {
			get {
				return _tableInfo.Name;
			}
		}

		public int Key {
			get {
				return _tableInfo.key;
			}
		}

		public string PersonField {
			get {
				return _tableInfo.PersonField;
			}
		}

		public string Prefix {
			get {
				return _tableInfo.Prefix;
			}
		}

		public bool PrimaryTable {
			get {
				return _tableInfo.PrimaryTable;
			}
		}

		/// <summary>
		/// Reads ChannelField from the wrapped object.
		/// </summary>
		public string TeamField {
			get {
				return _tableInfo.ChannelField;
			}
		}

		public string UserField {
			get {
				return _tableInfo.UserField;
			}
		}

		public int ViewAction {
			get {
				return _tableInfo.ViewAction;
			}
		}

		public string DescriptionField
		{
			get {
				return _tableInfo.DescriptionField;
			}
		}

		public string EntityKind
		{
			get {
				return _tableInfo.EntityKind;
			}
		}

		public string ViewFileName
		{
			get {
				return _tableInfo.ViewFileName;
			}
		}

		public string ViewMethod
		{
			get {
				return _tableInfo.ViewMethod;
			}
		}

	}
}
