/*
 * Turns customer delivery addresses and their deletion log entries into ERPData change messages.
 * ProcessEntity maps one CustDeliveryAddress to a create-or-update message under a token the
 * caller supplies. GetDeleted queries the DeleteLogs store for entries newer than a token and
 * hands each one to ProcessDeletion, which turns it into a delete message. The entity name that
 * picks the log entries comes from the virtual DeleteLogEntityName, and the class keeps no
 * instance state. Failures on the deletion path are logged and rethrown wrapped in a plain
 * Exception.
 */
using System;
using Sage.Accounting.Integration.CRM;
using Sage.Accounting.SOP;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    public class CustomerDeliveryAddressDataWrapper
    {
        #region Constants
         // The public members used to identify the names of values within the DataList for the CustomerDeliveryAddressDataWrapper class
		public static string CHANGE_PRIMARYKEY = "PrimaryKey";
        /// <summary>
        /// Sent as false for every address ProcessEntity builds, so a delivery address is never
        /// reported as the primary one.
        /// </summary>
        public const string CHANGE_PRIMARYADDRESS = "PrimaryAddress";
        public const string CHANGE_ADDRESSTYPE = "Type";  // Of course there is only really one type so we can hard code this.          
		public static string CHANGE_ADDRESS1 = "AddressLine1";
		public static string CHANGE_ADDRESS2 = "AddressLine2";
		public static string CHANGE_ADDRESS3 = "AddressLine3";
		public static string CHANGE_ADDRESS4 = "AddressLine4";
        public static string CHANGE_ADDRESSCOUNTRYCODE = "AddressCountryCode";
		public static string CHANGE_ADDRESSPOSTCODE = "AddressPostCode";
		public static string CHANGE_ADDRESSCITY = "AddressCity";
		public static string CHANGE_ADDRESSSTATE = "AddressState";

        #endregion

        # region GalleLixs wrapper implementation

        protected virtual string DeleteLogEntityName
        {
            // GetDeleted filters the log's EntityName column on this value, so a subclass that
            // overrides it makes the same query return another entity's deletions.
            get { return DeleteLog.DELMSG_CUSTOMERDELIVERYADDRESS; }
        }

        #endregion

        /// <summary>
        /// Builds a create-or-update message for one delivery address under the given token. Most
        /// keys reuse the Address class's constants, the primary flag and type use this class's,
        /// and the postal contact fields use literal names. County is sent under the state key. A
        /// null address, primary key or country code throws NullReferenceException while the list
        /// is built.
        /// </summary>
        public ERPData ProcessEntity(CustDeliveryAddress address, string token)
        {
            return new ERPData(token, ERPChangeTypeEnum.ChangeCreateUpdate)
            {
                DataList =
                    {
                        {
                            Address.CHANGE_PRIMARYKEY, address.PrimaryKey.GetDbKey().ToString()
                        },
                        {
                            CHANGE_PRIMARYADDRESS, false
                        },
                        {
                            CHANGE_ADDRESSTYPE, "Shipping"
                        },
                        {
                            Address.CHANGE_ADDRESS1, address.AddressLine1
                        },
                        {
                            Address.CHANGE_ADDRESS2, address.AddressLine2
                        },
                        {
                            Address.CHANGE_ADDRESS3, address.AddressLine3
                        },
                        {
                            Address.CHANGE_ADDRESS4, address.AddressLine4
                        },
                        {
                            Address.CHANGE_ADDRESSCITY,address.City
                        },
                        {
                            Address.CHANGE_ADDRESSSTATE,address.County
                        },
                        {
                            Address.CHANGE_ADDRESSCOUNTRY, address.AddressCountryCode.Code
                        },
                        {
                            Address.CHANGE_ADDRESSPOSTCODE, address.PostCode
                        },                        
                        {
                            "AddressPostalName", address.PostalName
                        },
                        {
                            "AddressPostalContact", address.Contact
                        },
                        {
                            "AddressPostalTelephone", address.TelephoneNo
                        },
                        {
                            "AddressPostalFax", address.FaxNo
                        },
                        {
                            "AddressPostalEmail", address.EmailAddress
                        }                        
                    }
            };
        }

        /// <summary>
        /// Returns a delete message for each log entry of this entity whose OpLock is greater than
        /// lastToken, optionally limited to one parent. An empty match gives an empty list, not
        /// null.
        /// </summary>
        public ERPDataList GetDeleted(CyraliaApplication application, string lastToken, object parentKey)
        {
            // Formats the debug trace of the call and its three arguments; a null parentKey prints
            // as nothing.
            const string FORMATTING_COMMANDTEXT = "{0}({1}, {2}, {3})";
            const string COMPLETE = "Sage.Web.Services.DataObjects.CustomerDeliveryAddressDataWrapper.GetDeleted complete.";
            const string EXCEPTION = "Exception in Sage.Web.Services.DataObjects.CustomerDeliveryAddressDataWrapper.GetDeleted: {0}";
            const string COMMANDTEXT = "Sage.Web.Services.DataObjects.CustomerDeliveryAddressDataWrapper.GetDeleted";

            ERPDataList deletedResults;
            DeleteLogs deletedLogs;

            Logger.Debug(string.Format(FORMATTING_COMMANDTEXT, COMMANDTEXT, application, lastToken, parentKey));

            try
            {
                //Setup the containers for the retrieved data
                deletedResults = new ERPDataList();
                deletedLogs = DeleteLogsFactory.Factory.CreateNew();

                // Set the data selection criteria
                deletedLogs.Query.Filters.Add(new Sage.ObjectStore.Filter("OpLock", Sage.Common.Data.FilterOperator.GreaterThan, ConversionHelper.StringToByteArray( lastToken)));
                deletedLogs.Query.Filters.Add(new Sage.ObjectStore.Filter("EntityName", Sage.Common.Data.FilterOperator.Equal, DeleteLogEntityName));
                // A null parentKey adds no parent filter, so deletions under every parent are
                // returned; otherwise the key is compared in its string form.
                if (parentKey != null)
                {
                    deletedLogs.Query.Filters.Add(new Sage.ObjectStore.Filter("ParentKey", Sage.Common.Data.FilterOperator.Equal, parentKey.ToString()));
                }

                // Sorting on OpLock orders the delete messages by their tokens, since each token
                // is built from that same oplock.
                deletedLogs.Query.Sorts.Add(new Sage.ObjectStore.Sort("OpLock", true));
                deletedLogs.Find();

                // Guards the loop so that an empty query result leaves deletedResults empty rather
                // than being iterated.
                if (deletedLogs.First != null)
                {
                    //Process the deletions in turn
                    foreach (DeleteLog log in deletedLogs)
                        deletedResults.DataList.Add(ProcessDeletion(log));
                }
                Logger.Debug(COMPLETE);
                return deletedResults;
            }
            catch (Exception ex)
            {
                string formattedExceptionMessage = string.Format(EXCEPTION, ex.Message);
                Logger.Error(formattedExceptionMessage);
                // The original exception stays as the inner one. Because ProcessDeletion wraps its
                // own failures the same way, an error X there reaches the caller as "Exception in
                // …GetDeleted: Exception in …ProcessDeletion: X".
                throw new Exception(formattedExceptionMessage, ex);

            }
        }

        /// <summary>
        /// Each deletion becomes a ChangeDelete message carrying only the deleted record's foreign ID.
        /// The token is the log entry's oplock, the same value GetDeleted compares lastToken
        /// against.
        /// </summary>
        protected ERPData ProcessDeletion(DeleteLog deletion)
        {
            const string COMMANDTEXT = "Sage.Web.Services.DataObjects.Person.ProcessDeletion";
            const string COMPLETE = "Sage.Web.Services.DataObjects.Person.ProcessDeletion complete.";
            const string EXCEPTION = "Exception in Sage.Web.Services.DataObjects.Person.ProcessDeletion: {0}";
            
            string token;
            ERPData erpData;
            Logger.Debug(string.Format("{0}({1})", COMMANDTEXT, deletion));
            // Checked outside the try, so a null entry raises ArgumentNullException directly here;
            // when called from GetDeleted it is still wrapped by that method's catch.
            if (deletion == null)
            {
                throw (new ArgumentNullException("deletion", "Cannot process Null Delete Log entry"));
            }

            try
            {
                //create the token that represents this entry so that C# can ID the record being dealt with.
                token = ConversionHelper.ByteArrayToString(deletion.OpLock);

                //Create an object to hold the data for the changed entity and the token that represents it
                erpData = new ERPData(token, ERPChangeTypeEnum.ChangeDelete);
                // The message carries nothing but FOREIGN_ID, copied from the log entry as stored.
                erpData.DataList.Add(ERPData.FOREIGN_ID, deletion.ForeignID);
                Logger.Debug(COMPLETE);
                return erpData;
            }
            catch (Exception ex)
            {
                string formattedExceptionMessage = string.Format(EXCEPTION, ex.Message); 
                Logger.Error(formattedExceptionMessage);
                throw new Exception(formattedExceptionMessage, ex);
            }

        }


    }
}
