/*
 * Holds an oplock string together with a sales ledger customer so the two can be passed around as
 * one value; the constructor and both properties store and return them unchecked, nulls included.
 */
namespace Sage.Web.Services.DataObjects
{
    public class CustomerAndDeliveryOplock
    {
        private string _opLock;
        private Sage.Accounting.SalesLedger.Customer _customer;

        public CustomerAndDeliveryOplock(string opLock, Sage.Accounting.SalesLedger.Customer Customer)
        {
            _opLock = opLock;
            _customer = Customer;
        }

        public string OpLock
        {
            get { return _opLock; }
            set { _opLock = value; }
        }

        public Sage.Accounting.SalesLedger.Customer Customer
        {
            get { return _customer; }
            set { _customer = value; }
        }
    }
}
