// Members the callers use on some typed sets of the schema stand-in, beside the generated tables.
using System;
using System.Data;

namespace Sage.MMSAdmin.DBSchema.Others
{
    public partial class AsyncTaskStatus
    {
        public const int Running = 0;
        public const int Succeeded = 1;
        public const int Failed = 2;

        public static AsyncTaskStatus Create(Guid task, int status, string message, string result)
        {
            var s = new AsyncTaskStatus();
            tblAsyncTaskRow row = s.tblAsyncTask.NewtblAsyncTaskRow();
            row.TaskGuid = task;
            row.TaskStatus = status;
            row.TaskProgress = status == Running ? 0 : 100;
            if (message != null)
                row.TaskMessage = message;
            if (result != null)
                row.TaskResult = result;
            s.tblAsyncTask.AddtblAsyncTaskRow(row);
            return s;
        }

        public static AsyncTaskStatus CreateError(Guid task, string message) { return Create(task, Failed, message, null); }

        public static AsyncTaskStatus CreateSuccess(Guid task) { return Create(task, Succeeded, null, null); }

        public static AsyncTaskStatus CreateSuccess(Guid task, string result) { return Create(task, Succeeded, null, result); }
    }

    public partial class FeatureList
    {
        public tblFeatureRow GetRowByGuid(string guid)
        {
                foreach (tblFeatureRow row in tblFeature)
                    if (!row.IsFeatureGUIDNull() && string.Equals(row.FeatureGUID, guid, StringComparison.OrdinalIgnoreCase))
                        return row;
                return null;
        }
    }

    public partial class TargetList
    {
        public tblFeatureTargetRow GetRowByGuid(string guid)
        {
                foreach (tblFeatureTargetRow row in tblFeatureTarget)
                    if (!row.IsFeatureTargetGUIDNull() && string.Equals(row.FeatureTargetGUID, guid, StringComparison.OrdinalIgnoreCase))
                        return row;
                return null;
        }
    }
}
