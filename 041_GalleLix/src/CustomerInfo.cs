/*
 * Holds a customer's reference, credit limit, available credit, outstanding balance and on-hold
 * flag as plain settable values, with no checks or derivation between them, and implements
 * IDisposable so it can be released through Dispose.
 */
using System;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Data.SqlClient;
using System.Web;
using Sage.Web.Services.BusinessLogic;

public class CustomerInfo : IDisposable
{
      private string _customerReference;
      private double _creditLimit;
      /// <summary>
      /// Stored independently of the limit and balance, so setting one never updates the others.
      /// </summary>
      private double _availableCredit;
      private double _outstandingBalance;
      private bool   _onHold;

      // Flag: Has Dispose already been called?
        bool _bDisposed = false;

      #region  Constructor
      public CustomerInfo()
      {
      }
      #endregion
      #region Public Properties   

      public string CustomerReference
      {
         get { return _customerReference; }
         set { _customerReference = value; }
      }
      public double CreditLimit
      {
         get { return _creditLimit; }
         set { _creditLimit = value; }
      }
      public double AvailableCredit
      {
         get { return _availableCredit; }
         set { _availableCredit = value; }
      }
      public double OutstandingBalance
      {
          get { return _outstandingBalance; }
          set { _outstandingBalance = value; }
      }
      public bool OnHold
      {
         get { return _onHold; }
         set { _onHold = value; }
      }
      #endregion

      #region Public Methods - Dispose

      public void Dispose()
      {
            // Dispose of unmanaged resources
            Dispose(true);
            // Suppress finalization.
            GC.SuppressFinalize(this);
      }

      /// <summary>
      /// Private and non-virtual, so a subclass cannot add its own cleanup through this overload.
      /// </summary>
      private void Dispose(bool disposing)
      {
            // Check to see if Dispose has already been called.
            if(!this._bDisposed)
            {
            }

            // Set after the check, so repeated Dispose calls just set true again and have no other
            // effect.
            _bDisposed = true;
      }

      #endregion
   }
