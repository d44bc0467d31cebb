/*
 * Runs an add-on install or uninstall as a background job and stores the outcome as an async task
 * status for the named server, keyed by the task GUID. The IsInstallation flag chooses Install or
 * Uninstall on AddOnInstallationInternal. A static flag marks a run in progress. It is set under a
 * static lock and cleared in finally. A call that finds the flag set records an AddOnProcessing
 * error instead of running.
 */
namespace Sage.MMSAdmin.AddOns {
	using System;
	using AdminAPI = Sage.MMSAdmin.AdminAPI;
	using DBSchema = Sage.MMSAdmin.DBSchema;
	using DBLayer = Sage.MMSAdmin.DBLayer;

	internal sealed class AddOnAsyncTask
	{
		#region Fields (2) 

		private static object _oLock = new object();
		static bool _bAddOnProcessing = false;

		#endregion Fields 

		#region Properties (1) 

		public static bool AddOnProcessing
		{
			[System.Diagnostics.DebuggerStepThrough()]
			get
			{
				return _bAddOnProcessing;
			}
		}

		#endregion Properties 

		#region Methods (1) 

		public static void InstallAsync(object parameters)
		{
			// The cast throws if any other type is passed, and it does so before any status is
			// written.
			AddOnInstallationParameters addOnInstallationParameters
				= (AddOnInstallationParameters)parameters;

			if (_bAddOnProcessing == false)
			{
				lock (_oLock)
				{
					_bAddOnProcessing = true;
					try
					{
						if (addOnInstallationParameters.IsInstallation)
						{
							AddOnInstallationInternal.Install(
								addOnInstallationParameters.IsCoreComponentMode,
								addOnInstallationParameters.AddOnFile,
								addOnInstallationParameters.Conflicts);
						}
						else
						{
							AddOnInstallationInternal.Uninstall(
								addOnInstallationParameters.AddOnID,
								addOnInstallationParameters.Conflicts);
						}

						DBSchema.Others.AsyncTaskStatus ats =
							DBSchema.Others.AsyncTaskStatus.CreateSuccess(
							addOnInstallationParameters.TaskGuid);

						DBLayer.AsyncTasks.UpdateTaskStatus(
							addOnInstallationParameters.ServerName,
							ats);
					}
					catch (Exception e)
					{
						System.Diagnostics.Trace.WriteLine(e.ToString());

						AdminAPI.ResultInfo resultInfo = new AdminAPI.ResultInfo(e);

						// A ResultException carries its own result code, which is copied onto the
						// serialized error.
						if (e is AdminAPI.ResultException)
							resultInfo.ResultID = ((AdminAPI.ResultException)e).ResultID;

						DBSchema.Others.AsyncTaskStatus ats =
							DBSchema.Others.AsyncTaskStatus.CreateError(
								addOnInstallationParameters.TaskGuid,
								resultInfo.Serialize());

						DBLayer.AsyncTasks.UpdateTaskStatus(
							addOnInstallationParameters.ServerName,
							ats);
					}
					finally
					{
						// This runs even when writing the error status throws, so later calls are
						// not rejected for good.
						_bAddOnProcessing = false;
					}
				}
			}
			else
			{
				try
				{
					// The rejection is raised and then caught so that it is serialized through the
					// same ResultInfo path as a failed run.
					AdminAPI.ResultException.Throw(AdminAPI.ResultCode.AddOnProcessing);
				}
				catch (Exception e)
				{
					AdminAPI.ResultInfo resultInfo = new AdminAPI.ResultInfo(e);

					if (e is AdminAPI.ResultException)
						resultInfo.ResultID = ((AdminAPI.ResultException)e).ResultID;

					DBSchema.Others.AsyncTaskStatus ats =
						DBSchema.Others.AsyncTaskStatus.CreateError(
							addOnInstallationParameters.TaskGuid,
							resultInfo.Serialize());

					DBLayer.AsyncTasks.UpdateTaskStatus(
						addOnInstallationParameters.ServerName,
						ats);
				}
			}
		}

		#endregion Methods 
	}
}
