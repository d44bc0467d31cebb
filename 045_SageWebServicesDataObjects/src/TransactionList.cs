/*
 * Holds a list of DataChange entries that the constructor creates empty and the property exposes
 * by reference, so callers add to it directly.
 */
using Sage.ObjectStore;
using System.Collections.Generic;


namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Encapsulates a TransactionList
    /// </summary>
    public class TransactionList
    {
        private List<DataChange> transactionsList;

        public TransactionList()
        {
            this.transactionsList = new List<DataChange>();
        }


        public List<DataChange> TransactionsList
        {
            get { return this.transactionsList; }
        }
    }
}
