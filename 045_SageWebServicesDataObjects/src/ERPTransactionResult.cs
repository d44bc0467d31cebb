using System;
using System.Collections.Generic;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Outcome of one attempted update. It can hold nested results for further updates it led to,
    /// each with its own status, name and message.
    /// </summary>
    public class ERPTransactionResult
    {

        #region fields

        ERPTransactionStatusEnum transactionStatus;
        string entityName;
        string messageField;
        ERPTransactionActionEnum transactionAction;
        string foreignID;
        string erpID;

        /// <summary>
        /// Has this transaction resulted in sub-transactions?
        /// </summary>
        private List<ERPTransactionResult> subResults = new List<ERPTransactionResult>();

        #endregion

        #region properties

        /// <summary>
        /// Status of the Result
        /// </summary>
        public ERPTransactionStatusEnum Status
        {
            get { return transactionStatus; }
            set { transactionStatus = value; }
        }

        /// <summary>
        /// Name of the Entity which has been Updated
        /// </summary>
        public string Name
        {
            get { return entityName; }
            set { entityName = value; }
        }

        /// <summary>
        /// Message returned to the transaction
        /// </summary>
        public string Message
        {
            get { return messageField; }
            set { messageField = value; }
        }


        /// <summary>
        /// Action carried out on the IERP Entity 
        /// </summary>
        public ERPTransactionActionEnum Action
        {
            get { return transactionAction; }
            set { transactionAction = value; }
        }

        /// <summary>
        /// Unique ID of the Entity that has been updated in the CRM system
        /// </summary>
        public string ForeignID
        {
            get { return foreignID; }
            set { foreignID = value; }
        }

        /// <summary>
        /// Token, representing an ID generated within the ERP system - for instance for an entity that has been created as a primary key within the parent ID.
        /// </summary>
        public string ERPID
        {
            get { return erpID; }
            set { erpID = value; }
        }

        /// <summary>
        /// True once AddSubResult has been called at least once, whatever was passed.
        /// </summary>
        public bool HasSubResults
        {
            get { return subResults.Count > 0; }
        }

        #endregion

        #region constructor

        public ERPTransactionResult()
        {
        }

        #endregion

        #region methods

        /// <summary>
        /// Results are kept in the order added; null and repeated entries are accepted without
        /// checks.
        /// </summary>
        public void AddSubResult(ERPTransactionResult result)
        {
            subResults.Add(result);
        }

        /// <summary>
        /// Returns a new array each call, so changing it does not affect this result. Add entries
        /// through AddSubResult.
        /// </summary>
        public ERPTransactionResult[] GetSubResults()
        {
            return subResults.ToArray();
        }
        #endregion
    }


}
