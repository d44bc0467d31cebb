using System;
using System.Threading;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.DBSchema.Others;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Sage.MMSAdmin.WebService.Tests
{
    /// <summary>The admin service as a client holding a Manager session sees it.</summary>
    static class AdminSession
    {
        public static Service Open(string login = "Manager", string password = "")
        {
            UserInfo user = new Service().Login(login, password);
            Assert.NotNull(user);
            return new Service { LogonInfoHeader = new LogonInfo { SessionID = user.SessionID, UserName = login } };
        }

        /// <summary>Polls an asynchronous task until it leaves the running state.</summary>
        public static AsyncTaskStatus.tblAsyncTaskRow WaitForTask(Service admin, string server, Guid task)
        {
            for (int i = 0; i < 600; i++)
            {
                var status = AsyncTaskStatus.NewMerged(admin.GetAsyncTaskStatus(server, task.ToString()));
                if (status.tblAsyncTask.Count > 0 && status.tblAsyncTask[0].TaskStatus != AsyncTaskStatus.Running)
                    return status.tblAsyncTask[0];
                Thread.Sleep(100);
            }
            throw new TimeoutException("task " + task);
        }
    }
}
