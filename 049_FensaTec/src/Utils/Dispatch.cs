/*
 * Exposes request-level services of the CRM host, such as transactions, record locks, cookies,
 * request fields and server variables, by forwarding each call to the dispatch interface that
 * CRMWrapper holds in a static field. Nothing is cached here: every property and method reads
 * CRMWrapper.ICrmDispatch at call time, so results follow whichever interface LoadCoreInterfaces
 * last stored.
 */
using System;
using FensaTec.Wrapper;
using FensaTec.Errors;

namespace FensaTec.Utils
{
    public class Dispatch
    {
        /// <summary>
        /// Internal so that only this assembly creates it; CRMWrapper.InitializeObjects builds the
        /// shared instance.
        /// </summary>
        internal Dispatch()
        {
        }

        public string DatabaseName { get { return Wrapper.CRMWrapper.ICrmDispatch.Database; } }

        public string Host { get { return Wrapper.CRMWrapper.ICrmDispatch.Host; } }

        public string InstallName { get { return Wrapper.CRMWrapper.ICrmDispatch.InstallName; } }

        public string Version { get { return Wrapper.CRMWrapper.ICrmDispatch.GetVersionInfo(); } }

        public string TabGroupName { get { return Wrapper.CRMWrapper.ICrmDispatch.TabGroupName; } }

        #region Methods
        /// <summary>
        /// Commit, Rollback and StartTransaction only forward to the host interface; pairing a
        /// start with a commit or rollback is left to the caller.
        /// </summary>
        public void Commit()
        {
            Wrapper.CRMWrapper.ICrmDispatch.Commit();
        }


        public string ContentField(string fieldName)
        {
            return CRMWrapper.ICrmDispatch.ContentField(fieldName);
        }


        /// <summary>
        /// Returns whatever the host's EitherField gives for the name; SearchPage reads the
        /// TargetAction request field through this method.
        /// </summary>
        public string EitherField(string fieldName)
        {
            return CRMWrapper.ICrmDispatch.EitherField(fieldName);
        }


        public void FreeLocks()
        {
            CRMWrapper.ICrmDispatch.FreeLocks();
        }


        public string GetCookieValue(string cookieName)
        {
            return CRMWrapper.ICrmDispatch.GetCookie(cookieName);
        }


        public string GetLock(string tableName, int recordId)
        {
            return CRMWrapper.ICrmDispatch.GetLock(tableName, recordId);
        }


        public void Redirect(string url)
        {
            CRMWrapper.ICrmDispatch.Redirect(url);
        }


        public void Rollback()
        {
            CRMWrapper.ICrmDispatch.Rollback();
        }


        public string ServerVariable(string variableName)
        {
            return CRMWrapper.ICrmDispatch.ServerVariable(variableName);
        }


        public void SetCookieValue(string cookieName, string value)
        {
            CRMWrapper.ICrmDispatch.SetCookie(cookieName, value);
        }


        public void StartTransaction()
        {
            CRMWrapper.ICrmDispatch.StartTransaction();
        }


        public string QueryField(string fieldName)
        {
            return CRMWrapper.ICrmDispatch.QueryField(fieldName);
        }
        #endregion


    }
}
