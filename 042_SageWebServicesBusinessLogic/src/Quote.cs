using System;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.BusinessLogic
{
    public class Quote : Entity
    {
        public Quote()
		{
		}

		/// <summary>
		/// The Sage 200 Data Wrapper.
		/// </summary>
		override protected CyraliaDataWrapper DataAccessor
		{
			// A new SOPQuote wrapper is created on each access. Create and Delete build their own.
			get { return new SOPQuote(); }
		}

		/// <summary>
        /// A public implementation of the entity name.
        /// </summary>
        override public string Name
        {
            get
            {
                // Name throws, so quotes cannot be looked up by entity name.
                throw new Exception("The method or operation is not implemented.");
            }
        }

        /// <summary>
        /// Create Remote entities.
        /// </summary>
        override public void CreateEntities()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        override public ERPTransactionResult Create
         (DataChange dataChange,
             string foreignID
        ) {
            // The incoming change and ID are logged before validation, so rejected calls still
            // appear in the debug log.
            Logger.Debug(String.Format("Sage.Web.Services.BusinessLogic.Quote.Create({0}, {1})", dataChange, foreignID));
            
            // Check that the input data are valid
            // (but not whether the transaction can take place yet)
            // throw an exception if the data are not suitable
			if (dataChange == null) {
			    // The parameter is reported as "detailsToUpdate", although the argument is named
			    // dataChange.
			    throw new ArgumentNullException("detailsToUpdate");
			}
			if (foreignID == null) {
			    throw new ArgumentNullException("foreignID");
			}
			// An empty foreignID gets ArgumentException, which is separate from the null case
			// above.
			if (foreignID.Length < 1) {
			    throw new ArgumentException("Parameter must be specified.", "foreignID");
			}

			try
			{
				SOPQuote oQuote = new SOPQuote();
				ERPTransactionResult oERPTransactionResult = oQuote.Create
				 (dataChange,
					 foreignID
				);

				Logger.Debug("Sage.Web.Services.BusinessLogic.Quote.Create called successfully.");
				return oERPTransactionResult;
			}
			catch (Exception e)
            {
                Logger.Error(String.Format("Error in Sage.Web.Services.BusinessLogic.Quote.Create: {0}", e.Message), e);
                // "throw e" resets the stack trace to this line. The error has already been logged
                // with its full details.
                throw e;
            }
        }
        /// <summary>
        /// Update an existing entity in ERP system.
        /// </summary>
        /// <param name="detailsToUpdate">The details to update the entity.</param>
        /// <returns>An ERPTransactionResult.</returns>
        override public ERPTransactionResult Update(DataChange detailsToUpdate)
        {
            // Quotes can be created and deleted but never updated.
            throw new Exception("The method or operation is not implemented.");
        }
        /// <summary>
        /// Delete an existing entity.
        /// </summary>
        /// <param name="detailsToDelete">The details to delete the entity.</param>
        /// <returns>An ERPTransactionResult</returns>
        override public ERPTransactionResult Delete(DataChange detailsToDelete)
        {
			SOPQuote oQuote = new SOPQuote();
			// Delete passes the change straight to the wrapper, without the argument checks or
			// logging that Create does.
			return oQuote.Delete(detailsToDelete);
        }

		public override ERPData GetInformation(string reference)
		{
			return base.GetInformation(reference);
		}

    }
}
