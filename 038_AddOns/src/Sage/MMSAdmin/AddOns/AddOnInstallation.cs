using System;
using System.Data;
using System.Configuration;
using Sage.MMSAdmin.AddOnPackager;
using Sage.MMSAdmin.Menus;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.DBSchema;
using Sage.MMSAdmin.ManifestSchema;
using Sage.MMSAdmin.ManifestSchema.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;
using OB = Sage.ObjectStore.Builder;
using Sage.MMSAdmin.AdminAPI;

namespace Sage.MMSAdmin.AddOns
{
	/// <summary>
	/// Private class - used to pass in parameters to the Install method.
	/// </summary>
	internal sealed class AddOnInstallationParameters
	{
		#region Private Fields

		private string _strServerName;
		private System.Guid _gTaskGuid;
		private bool _bIsInstallation;
		private bool _bIsCoreComponentMode;
		private byte[] _byAddOnFile;
		/// <summary>
		/// Defaults to -1 so that an installation, which never sets it, carries no add-on ID.
		/// </summary>
		private int _iAddOnID = -1;
		private System.Data.DataSet _dsConflicts;
		#endregion

		#region Parameters for the Async Installation - DO NOT ALTER
		public string ServerName { [System.Diagnostics.DebuggerStepThrough] get { return _strServerName; } [System.Diagnostics.DebuggerStepThrough] set { _strServerName = value; } }
		public System.Guid TaskGuid { [System.Diagnostics.DebuggerStepThrough] get { return _gTaskGuid; } [System.Diagnostics.DebuggerStepThrough] set { _gTaskGuid = value; } }
		public bool IsInstallation { [System.Diagnostics.DebuggerStepThrough] get { return _bIsInstallation; } [System.Diagnostics.DebuggerStepThrough] set { _bIsInstallation = value; } }
		public bool IsCoreComponentMode { [System.Diagnostics.DebuggerStepThrough] get { return _bIsCoreComponentMode; } [System.Diagnostics.DebuggerStepThrough] set { _bIsCoreComponentMode = value; } }
		public byte[] AddOnFile { [System.Diagnostics.DebuggerStepThrough] get { return _byAddOnFile; } [System.Diagnostics.DebuggerStepThrough] set { _byAddOnFile = value; } }
		public int AddOnID { [System.Diagnostics.DebuggerStepThrough] get { return _iAddOnID; } [System.Diagnostics.DebuggerStepThrough] set { _iAddOnID = value; } }
		public System.Data.DataSet Conflicts { [System.Diagnostics.DebuggerStepThrough] get { return _dsConflicts; } [System.Diagnostics.DebuggerStepThrough] set { _dsConflicts = value; } }
		#endregion
	}

	/// <summary>
	/// Installs an add-on. The message buses will be rebuilt according to what the
	/// installation modified.
	/// </summary>
	public sealed class AddOnInstallation
	{
		#region Public Properties

		internal static string ServerName
		{
			// Read from appSettings on every access. This returns null when the key is missing.
			get { return System.Configuration.ConfigurationManager.AppSettings["ConfigurationSQLServerName"]; }
		}
		#endregion

		#region Public Methods

		/// <summary>
		/// Install an addon.
		/// </summary>
		/// <param name="gTask">GUID of a task record used to track progress.</param>
		/// <param name="bCoreComponentMode">If True, only Business Object Schema will be imported.
		/// False = non-core installation.</param>
		/// <param name="byAddOnFile">Uncompressed add-on file.</param>
		/// <param name="dsAll">Conflicts found.</param>
		/// <remarks>Throws Exceptions - but the exception can be thrown later
		/// since this call is asynchronous.</remarks>
		public static void Install(System.Guid gTask, bool bCoreComponentMode, byte[] byAddOnFile,
			System.Data.DataSet dsAll)
		{
			// Only one add-on job may run at a time. While one is processing, the call is refused
			// with ANNOTATION_PROCESSING and no task is started.
			if (AddOnAsyncTask.AddOnProcessing)
				Sage.MMSAdmin.AdminAPI.ResultException.Throw(ResultCode.ANNOTATION_PROCESSING);

			AddOnInstallationParameters p = new AddOnInstallationParameters();
			p.AddOnFile = byAddOnFile;
			p.Conflicts = dsAll;
			p.IsCoreComponentMode = bCoreComponentMode;
			// Install and Uninstall both hand off to InstallAsync, so this flag is what tells the
			// background task which way to go.
			p.IsInstallation = true;
			// The server name is captured now, on the calling thread, and travels with the
			// parameters to the background task.
			p.ServerName = ServerName;
			p.TaskGuid = gTask;

			// This method calls the delegate (async method).
			AsyncTasks.StartTask(ServerName, gTask, new AsyncTaskMethod(AddOnAsyncTask.InstallAsync), p);
		}

		/// <summary>
		/// Uninstall an addon.
		/// </summary>
		/// <remarks>Throws Exceptions - but the exception can be thrown later
		/// since this call is asynchronous.</remarks>
		public static void Uninstall(System.Guid gTask, int iAddonID, System.Data.DataSet dsAll)
		{
			// Uses the same single-job guard as Install. The check and the task start are separate
			// steps, so the guard is not atomic.
			if (AddOnAsyncTask.AddOnProcessing)
				Sage.MMSAdmin.AdminAPI.ResultException.Throw(ResultCode.ANNOTATION_PROCESSING);

			// AddOnFile and IsCoreComponentMode stay unset here, because a removal is identified
			// by AddOnID alone.
			AddOnInstallationParameters p = new AddOnInstallationParameters();
			p.Conflicts = dsAll;
			p.IsInstallation = false;
			p.ServerName = ServerName;
			p.TaskGuid = gTask;
			p.AddOnID = iAddonID;

			// This method calls the delegate (async method).
			AsyncTasks.StartTask(ServerName, gTask, new AsyncTaskMethod(AddOnAsyncTask.InstallAsync), p);
		}

		/// <summary>
		/// Queries a task that was given a GUID.
		/// </summary>
		/// <param name="gTask">The Task (GUID) to query.</param>
		/// <returns>Return True. Function is obsolete - always returns a value.</returns>
		public static bool GetTaskStatus(System.Guid gTask)
		{
			// Takes no account of gTask and always reports true.
			return true;
		}

		/// <summary>
		/// Gets the Add-on processing status (i.e. is it busy).
		/// </summary>
		/// <returns>Boolean True/False</returns>
		public static bool GetProcessingStatus()
		{
			return AddOnAsyncTask.AddOnProcessing;
		}
		#endregion
	}
}
