namespace Sage.Web.Services.BusinessLogic
{
	using System;
	using Sage.Web.Services.DataObjects;
	using Sage.Web.Services.Framework;
	
	/// <summary>
	/// The factory hands this class out for "orders". Writes are passed to a new SOPOrder data
	/// object on each call.
	/// </summary>
	public class SalesOrder : Entity
	{
	    #region Access to Data Object Layer - done
	
		protected override CyraliaDataWrapper DataAccessor
		{
			get { return new SOPOrder(); }
		}
		#endregion
		public SalesOrder() { }

		#region Entity Identification - done
		/// <summary>
		/// Property to get the name of the entity
		/// </summary>
		/// <value>The name of the entity as a string</value>
		public override string Name
		{
			get { throw new Exception("The method or operation is not implemented."); }
		}
		#endregion
	
		#region Data Import Methods - done via inheritance
		/// <summary>
		/// This is a generic method to create entities of this type in our entity repository
		/// </summary>
		public override void CreateEntities()
		{
			throw new Exception("The method or operation is not implemented.");
		}
		#endregion Data Import Methods
	
		#region Data Update Methods
		/// <summary>
		/// This method supports the creation of ERP objects of this particular entity type.
		/// Currently this method expects the details to create object to be of a particular
		/// type - a list of key-value pairs, with the key being the sop interface object field 
		/// name and the value the value we wish to set.  
		/// </summary>
		/// <param name="detailsToCreate">details to update</param>
		/// <param name="foreignID">mSASIDORef</param>
		/// <returns>transaction details detailing whether the creation was successful</returns>
		public override ERPTransactionResult Create(DataChange dataChange, string foreignID)
		{
			// Name of this method, used for logging and error handling.
			string methodName = "Sage.Web.Services.BusinessLogic.SalesOrder.Create";
	
		    Logger.Debug(String.Format("{0}({1}, {2})", methodName, dataChange, foreignID));
	        
			if ( dataChange == null )
	        {
	            // The name passed to the exception does not match the dataChange parameter.
	            throw new ArgumentNullException("detailsToUpdate");
	        }
	
			if ( foreignID == null )
	        {
	            throw new ArgumentNullException("foreignID");
	        }

	        if ( foreignID.Length < 1 )
	        {
	            throw new ArgumentException("Parameter must be specified.", "foreignID");
	        }
	
			try
	        {
	            SOPOrder sopOrderDAO = new SOPOrder();
			    ERPTransactionResult result = sopOrderDAO.Create(dataChange, foreignID);
		
		        ERPTransactionStatusEnum status = result.Status;
			    
		        Logger.Debug(String.Format("{0} called successfully.", methodName));
	
			    return result;
			}
			catch (Exception ex)
			{
	            Logger.Error(String.Format("Error in {0}: {1}", methodName, ex.Message), ex);
				// Writing throw (ex) resets the exception's stack trace to this line. The log
				// entry above keeps the original.
				throw (ex);
			}
		}
	
		/// <summary>
		/// This method supports the update of ERP objects of this particular entity type.
		/// Currently this method expects the details to create object to be of a particular
		/// type - a list of key-value pairs, with the key being the interface object field 
		/// name and the value the value we wish to set.  
		/// </summary>
		/// <param name="detailsToUpdate">details to update</param>
		/// <returns>transaction details detailing whether the update was successful</returns>
		public override ERPTransactionResult Update(DataChange dataChange)
		{
			// Name of this method, used for logging and error handling.
			string methodName = "Sage.Web.Services.BusinessLogic.SalesOrder.Update";
			            
            Logger.Debug(String.Format("{0}({1})", methodName, dataChange));
           
            if ( dataChange == null )
            {
                throw new ArgumentNullException("dataChange");
            }

            try
            {
                SOPOrder sopOrderDAO = new SOPOrder();
                ERPTransactionResult result = sopOrderDAO.Update(dataChange);

                ERPTransactionStatusEnum status = result.Status;

                Logger.Debug(String.Format("{0} called successfully.", methodName));

                return result;
            }
            catch (Exception ex)
            {
                Logger.Error(String.Format("Error in {0}: {1}", methodName, ex.Message), ex);
                throw (ex);
            }
		}
	
		/// <summary>
		/// This method supports the deletion of ERP objects of this particular entity type.
		/// Currently this method expects the details to create object to be of a particular
		/// type - a list of key-value pairs, with the key being the interface object field 
		/// name and the value the value we wish to set.
		/// </summary>
		/// <param name="detailsToDelete">details to delete</param>
		/// <returns>transaction details detailing whether the delete was successful</returns>
		public override ERPTransactionResult Delete(DataChange detailsToDelete)
		{
			// No null check or logging here. Validation is left entirely to SOPOrder.Delete.
			SOPOrder salesDAO = new SOPOrder();
			return salesDAO.Delete(detailsToDelete);
		}
	
		#endregion Data Update Methods

        public override Sage.Web.Services.Framework.ERPData GetInformation(string reference)
        {
            return base.GetInformation(reference);
        }
	}
}
