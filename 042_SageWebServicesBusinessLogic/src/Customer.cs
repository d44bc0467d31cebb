using System;
using System.Collections.Generic;
using Sage.Web.Services.Framework;
using Sage.Web.Services.DataObjects;


namespace Sage.Web.Services.BusinessLogic
{
    public class Customer : Entity
    {
        /// <summary>
        /// The Sage 200 Data Wrapper.
        /// </summary>
        override protected CyraliaDataWrapper DataAccessor
        {
            // A new Customers wrapper is created on each access. Create, Update and Delete also
            // build their own instances instead of sharing this one.
            get { return new Customers(); }
        }

        /// <summary>
        /// A public implementation of the entity name.
        /// </summary>
        public Customer()
		{
		}

		/// <summary>
		/// Customer and Supplier both return "account", so Name alone cannot tell them apart.
		/// </summary>
		override public string Name
        {
			get { return entityName; }
        }

        /// <summary>
        /// Create a new entity in ERP system.
        /// </summary>
        /// <param name="detailsToCreate">The details to create the entity.</param>
        /// <param name="foreignID">The foreign ID for the entity.</param>
        /// <returns>An ERPTransactionResult.</returns>
        override public ERPTransactionResult Create(DataChange detailsToCreate, string foreignID)
        {
			Customers oCustomers = new Customers();
			// Validation of the input and of foreignID is left to Customers.Create.
			return oCustomers.Create(detailsToCreate, foreignID);
        }
        /// <summary>
        /// Update an existing entity in ERP system.
        /// </summary>
        /// <param name="detailsToUpdate">The details to update the entity.</param>
        /// <returns>An ERPTransactionResult.</returns>
        override public ERPTransactionResult Update(DataChange detailsToUpdate)
        {
			Customers oCustomers = new Customers();
			return oCustomers.Update(detailsToUpdate);
        }
        /// <summary>
        /// Delete an existing entity.
        /// </summary>
        /// <param name="detailsToDelete">The details to delete the entity.</param>
        /// <returns>An ERPTransactionResult</returns>
        override public ERPTransactionResult Delete(DataChange detailsToDelete)
        {
			Customers oCustomers = new Customers();
			return oCustomers.Delete(detailsToDelete);
        }

        /// <summary>
        /// Create Remote entities.
        /// </summary>
        override public void CreateEntities()
        {
            // Bulk creation of remote customers is not supported.
            throw new Exception("The method or operation is not implemented.");
        }
		/// <summary>
		/// Gets the customer object in an ERPData
		/// </summary>
		/// <param name="reference"></param>
		/// <returns>ERPData Object</returns>
		public override ERPData GetInformationAsObject(string reference)
		{
			// Debug is the change type for read-only results, and the key is empty. The object is
			// built before the argument check, but it is only used once the check passes.
			ERPData data = new ERPData(string.Empty, ERPChangeTypeEnum.Read);
            if (reference == null || reference == string.Empty)
            {
                // An empty string is rejected with the same exception as null.
                throw new ArgumentNullException("reference");
            }
			Customers oCustomers = new Customers();
			// The result is stored under the key "Customer", and callers read it back with that
			// key.
			data.DataList.Add("Customer",oCustomers.GetCustomerObject(reference));

			return data;
			
		}

		public override ERPData GetInformation(string reference)
		{
			ERPData data = new ERPData(string.Empty, ERPChangeTypeEnum.Read);
			// Only exact account-number matches are fetched, and no sort order is applied.
			IDataView view = DataViewFactory.Factory.GetView("CustomerDataView");            
			List<OrderBy> sortBy = new List<OrderBy>();
			List<FilterBy> RestrictBy = new List<FilterBy>();
			FilterBy f = new FilterBy();
			f.Name = "CustomerAccountNumber";
			f.Operator = FilterOperator.Equal;
			f.Value = reference;            
			RestrictBy.Add(f);
			ERPDataList dataList = view.FetchData(sortBy, RestrictBy);
			if (dataList.DataList.Count != 0)
			{
				// When more than one row matches, only the first is used. With no match, the empty
				// Debug record is returned instead of null.
				data = dataList.DataList[0];
			}
			return data;
		}

		private static string entityName = "account";
    }
}
