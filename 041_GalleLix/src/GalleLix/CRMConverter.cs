#region Using
using System;
using System.Xml;
using System.Collections;
using Sage.Web.Services;
using Sage.Web.Services.Framework;
using System.Collections.Generic;
using Sage.Web.Services.DataObjects;
using Sage.Common;
#endregion
namespace GalleLix
{
	public abstract class CRMConverter
	{
		#region Fields

		protected const string FIELD_ID = "id";
		protected const string FIELD_NAME = "name";
		protected const string FIELD_DESCRIPTION = "description";
		protected const string FIELD_CODE = "code";
		protected const string FIELD_STATE = "state";
		protected const string FIELD_CREATED = "Created";
		protected const string FIELD_DELETED = "Deleted";
		protected const string FIELD_ACTIVE = "Active";
		protected const string FIELD_NO = "No";
		protected const string FIELD_YES = "Yes";
		protected const string FIELD_CRMID = "crmid";
		protected const string FIELD_DEFAULTVALUE = "defaultvalue";
		protected const string FIELD_ERPDEFAULTVALUE = "erpdefaultvalue";

		private static DateTime invalidDateTime = DateTime.Parse("01/01/0001");

		#endregion

		#region Properties

		/// <summary>
		/// This name is used as the root element name of each change log entry, so it must be a
		/// valid XML name.
		/// </summary>
		protected abstract string CrmEntityName { get; }

		#endregion

		#region Abstract Methods

		/// <summary>
		/// Converts a CRM request to an ERP one.
		/// </summary>
		/// <param name="name">The name of the element being processed (only sent with certain objects)</param>
		/// <param name="value">The value asssigned to this property</param>
		/// <returns>If one is created then a DictionaryEntry object is returned which will be pair of name-value pairs</returns>
		protected abstract System.Collections.DictionaryEntry? GetTransactionRequestEntry(string name, string value);

		/// <summary>
		/// Converts the created entry of a changelog into a more readable format.
		/// </summary>
		/// <param name="erpData">The ERPData entry wich contains the data in its raw format.</param>
		/// <param name="document">The XMLDocument that the adds are going to attached to.</param>
		/// <param name="element">The XMLNode into which the entries will be stored.</param>
		protected abstract void ConvertChangeLogCreated(ERPData erpData, XmlDocument document, XmlElement element);

		#endregion

		#region Methods

		/// <summary>
		/// Retrieves the state from the provided XmlNode. This value
		/// is held in the FIELD_STATE attribute.
		/// </summary>
		/// <param name="node">The node containing a reference to the from the FIELD_STATE attribute.</param>
		/// <returns>The state of the change we are dealing with.</returns>
		protected ERPTransactionActionEnum GetAction(XmlNode node)
		{
			if (node == null)
			{
				throw new ArgumentNullException("node");
			}

			XmlNode attrib = node.Attributes[CRMConverter.FIELD_STATE];

			// In this instance, the default is NONE because we may be dealing with
			// an element of the request object that has no state attribute.
			if (attrib == null)
			{
				return ERPTransactionActionEnum.None;
			}
			else
			{
				string key = attrib.InnerText;
				// Enum.Parse ignores case here, so "created" and "CREATED" give the same action,
				// but a state text that is no member name throws ArgumentException and stops the
				// whole request.
				return (ERPTransactionActionEnum)Enum.Parse(typeof(ERPTransactionActionEnum), key, true);
			}
		}

		/// <summary>
		/// Converts the data change into an XmlNode instance holding a representation
		/// of the entity.
		/// </summary>
		/// <param name="erpData">Contains the actual data.</param>
		/// <returns>A ChangeLogEntry containing the desired data.</returns>
		protected virtual ChangeLogEntry ConvertChangeLogEntry(ERPData erpData)
		{
			Logger.GetLogger().Debug(String.Format("({0})", erpData));

			try
			{
				XmlDocument document = new XmlDocument();
				XmlElement element = document.CreateElement(this.CrmEntityName);

				// Get the change type.
				ERPChangeTypeEnum changeType = erpData.ChangeType;
				// Change types other than ADD and DELETE give an element with no attributes and no
				// state, but an entry is still returned carrying the token.
				switch (changeType)
				{
					case ERPChangeTypeEnum.ChangeCreateUpdate:
						this.ConvertChangeLogCreated(erpData, document, element);
						// The state is set after the subclass fills the element, so it overwrites
						// any state attribute that ConvertChangeLogCreated may have set.
						element.SetAttribute(FIELD_STATE, FIELD_CREATED);
						break;
					case ERPChangeTypeEnum.ChangeDelete:
						element.SetAttribute(FIELD_ID, erpData.GetString(ERPData.FOREIGN_ID));
						element.SetAttribute(FIELD_STATE, FIELD_DELETED);
						element.SetAttribute(FIELD_ACTIVE, FIELD_NO);
						break;
				}

				// Create the record that is going to hold the XML wrapper and the token value.
				ChangeLogEntry entry = new ChangeLogEntry();
				entry.Instance = element;
				entry.Token = erpData.Token;

				Logger.GetLogger().Debug("Complete");

				return entry;
			}
			catch (Exception exception)
			{
				Logger.GetLogger().Error(exception.Message, exception);
				// The exception is wrapped after logging, so callers get a plain Exception whose
				// InnerException holds the original type and stack trace.
				throw new Exception(exception.Message, exception);
			}
		}

		/// <summary>
		/// Creates a child element for the provided node with come details about the
		/// specified node. This element will then be appended
		/// to the provided XmlNode instance.
		/// </summary>
		/// <param name="parentNode">The parent node to which the new node will be added.</param>
		/// <param name="elementName">The name of the element</param>
		/// <param name="innerValue">The data that the node will hold.</param>
		protected void CreateChildElement(XmlNode parentNode, string elementName, object innerValue)
		{
			Logger.GetLogger().Debug(String.Format("({0}, {1}, {2})", parentNode, elementName, innerValue));

			XmlElement elementToAdd = parentNode.OwnerDocument.CreateElement(elementName);

			string innerText = innerValue as string;
			// Null becomes an empty element, so a missing value still shows up in the output.
			// Strings are used as they are, and other types go through ToString.
			if (innerValue == null)
			{
				innerText = "";
			}
			else if (innerText == null)
			{
				innerText = innerValue.ToString();
			}

			elementToAdd.InnerText = innerText;

			parentNode.AppendChild(elementToAdd);

			Logger.GetLogger().Debug(String.Format("Complete."));
		}

		/// <summary>
		/// Checks if the provided string is present as a key in the
		/// dictionary and adds a new CRM custom field using the data retrieved
		/// from it.
		/// </summary>
		/// <param name="element">The element for which we add in the data.</param>
		/// <param name="erpName">The ERP field name.</param>
		/// <param name="crmName">The CRM field name.</param>
		/// <param name="datalist">The current list of data.</param>
		protected void CheckAndCreateChildElement(XmlElement element, string erpName, string crmName, Dictionary<string, object> datalist)
        {
            Logger.GetLogger().Debug(String.Format("({0}, {1}, {2}, {3})", element, erpName, crmName, datalist));

            if (element == null)
            {
                throw new ArgumentNullException("element", "Cannot process a Null XmlElement.");
            }

            if (String.IsNullOrEmpty(erpName)) 
            {
                throw new ArgumentNullException("erpName", "Cannot process a Null string.");
            }

            if (String.IsNullOrEmpty(crmName))
            {
                throw new ArgumentNullException("crmName", "Cannot process a Null string.");
            }

            if (datalist == null)
            {
                throw new ArgumentNullException("datalist", "Cannot process a Null Dictionary<string, object>.");
            }

			try
			{
				object key = Sage.Web.Services.Framework.Utilities.GetNamedValue(erpName, datalist);

				// A null value from the lookup means no element is written, which is not the same
				// as writing an empty one.
				if (key != null)
				{
					if (key is DateTime)
                    {
                        // Check if the datetime we have received is our invalid date.
                        DateTime dt = Convert.ToDateTime(key);
			            // The DateTime.Parse("01/01/0001") value, which equals DateTime.MinValue,
			            // is the marker for "no date", and it is replaced with the current local
			            // time.
			            if (dt == invalidDateTime)
                        {
                            dt = DateTime.Now;
                        }

                        // The "Z" in this format is a literal, so the value is converted to UTC
                        // first; local and unspecified times are treated as local time.
                        key = dt.ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ssZ");
                    }

                    this.CreateChildElement(element, crmName, key);
				}

				Logger.GetLogger().Debug(String.Format("Complete."));
			}
			catch (Exception exception)
			{
				Logger.Error(String.Format("Error: {0}", exception.Message), exception);
				// "throw exception" resets the stack trace to this point, and the original trace
				// is kept only in the logged entry.
				throw exception;
			}
		}

        /// <summary>
        /// Coverts the response from the ERPTransactionResult object
        /// into the format required by CRM.
        /// </summary>
        /// <param name="transaction">The results from the transaction.</param>
        /// <returns>A populated TransactionResult object.</returns>
        protected TransactionResult ConvertTransactionsResponse(ERPTransactionResult transaction)
        {
            TransactionResult result = new TransactionResult();
            result.Action = TransactionActionConversion.ERPToCRM(transaction.Action);
            result.CRMID = transaction.ForeignID;
            result.EntityName = transaction.Name;
            result.ID = transaction.ERPID;
            result.Message = transaction.Message;
            result.Status = TransactionStatusConversion.ERPToCRM(transaction.Status);

            return result;
        }

		#endregion

		#region Public Methods

		/// <summary>
		/// Convert a ERPDataList into a ChangeLog record.
		/// </summary>
		/// <param name="changes">ERPDataList to convert.</param>
		/// <returns>Converted results.</returns>
		public ChangeLog ConvertChangeLog(ERPDataList changes)
		{
			// The array has one slot for each change. An entry that fails to convert throws, so
			// the log is never returned partly filled.
			ChangeLog log = new ChangeLog(changes.DataList.Count);
			int count = 0;

			//------------------------------------------------------------------
			//  Loop and process each change log entry.
			//------------------------------------------------------------------
			foreach (ERPData data in changes.DataList)
			{
				log.ChangeLogInstances[count] = ConvertChangeLogEntry(data);
				count++;
			}

			log.AtEnd = changes.AtEnd;

			return log;
		}

		/// <summary>
		/// Converts the data coming from the CRM server into a suitable
		/// format for the ERP component LAN.
		/// </summary>
		/// <param name="transactions">The Transactions object that should contain the data.</param>
		/// <returns>The TransactionList with the data contained.</returns>
		public TransactionList ConvertTransactionsRequest(Transaction[] transactions)
		{
			if (transactions == null)
			{
				throw new ArgumentNullException("transactions");
			}

			TransactionList transactionList = new TransactionList();

            foreach (Transaction trans in transactions)
            {
                // The top-level action is read from each instance's own state attribute. With no
                // attribute the action is NONE.
                ERPTransactionActionEnum action = this.GetAction(trans.Instance);

                // Call the CRMConverterand then pass on the data change.
                DataChange erpChange = this.ConvertTransactionRequest(trans.Instance, trans.Instance.Name, action);

                // Add the new record in
                transactionList.TransactionsList.Add(erpChange);
            }

			return transactionList;
		}

		/// <summary>
		/// Convert an XmlNode into a DataChange record.
		/// This methods is recurive if the incoming XmlNode has sub-levels.
		/// </summary>
		/// <param name="instance">XmlNode that is being processed.</param>
		/// <param name="name">The name of the elment being processed.</param>
		/// <param name="action">The action to be performed.</param>
		/// <returns>Converted results.</returns>
		public DataChange ConvertTransactionRequest(XmlNode instance, string name, ERPTransactionActionEnum action)
		{
			Logger.GetLogger().Debug(String.Format("CRMConverter.ConvertTransactionRequest({0}, {1}, {2})", instance, name, action));

			if (instance == null)
			{
				throw new ArgumentNullException("instance");
			}

			if (name == null)
			{
				throw new ArgumentNullException(CRMConverter.FIELD_NAME);
			}

			if (name.Length < 1)
			{
				throw new ArgumentException(@"Argument ""name"" must be specified.", CRMConverter.FIELD_NAME);
			}

			DataChange change = new DataChange(name, action);

			// We need to check to see if the XmlNode has the crmid and id attribtues.
			// If so, we need to grab them out because when we have nested entities
			// we do not send the crmid and id over as parameters in the request.
			if (instance.Attributes[CRMConverter.FIELD_ID] != null)
			{
				change.ChangeList.Add(CyraliaDataWrapper.CHANGES_LOCALID, instance.Attributes[CRMConverter.FIELD_ID].InnerText);
			}

			if (instance.Attributes[CRMConverter.FIELD_CRMID] != null)
			{
				change.ChangeList.Add(CyraliaDataWrapper.CHANGES_FOREIGNID, instance.Attributes[CRMConverter.FIELD_CRMID].InnerText);
			}

			// Now let's loop through the XmlNode instance.
			// The DataChange object we have been left with is mostly made up with default values
			// and we need to add in the vital data here.
			foreach (XmlNode item in instance.ChildNodes)
			{
				//------------------------------------------------------------------
				//  If we have something to add, let's add it now.
				//	Handle each add as follows, any sub node will return
				//	a record which we will then add to a separate table.
				//
				//	for example :
				//		name   = "test",
				//		value  = "1234",
				//		values = List<string>
				//------------------------------------------------------------------

                // Ignore any Whitespace elements that have been returned.
                if (item.NodeType == XmlNodeType.Whitespace)
                {
                    continue;
                }

				// A child with no child nodes and no attributes, such as an empty element, is
				// skipped, so no change entry is made for it.
				if ((item.HasChildNodes) || (item.Attributes.Count >= 1))
				{
					// Only a first child that is text makes a field. An element holding child
					// elements, or only attributes, is treated as a nested entity and converted on
					// its own.
					if ((item.HasChildNodes) && (item.FirstChild.NodeType == XmlNodeType.Text))
					{
                        // We have something that has a name-value pairing.
                        // In this instance there is no state attribute because if 
                        // we created an object it would be empty and we don't need
                        // to send over null objects to the ERP.

                        // At this point we can inspect whether we have a custom element, a core element
                        // or a DefaultValue element.
                        System.Collections.DictionaryEntry? dictionaryEntry = this.GetTransactionRequestEntry(item.Name.ToLowerInvariant(), item.InnerText);
                        if (dictionaryEntry != null)
                        {
                            change.ChangeList.Add(dictionaryEntry.Value.Key.ToString(), dictionaryEntry.Value.Value);
                        }
					}
					else
					{
						// Create an appropriate CRM API Transaction.
						CRMConverter converter = new CRMConverterFactory().Create(item.Name);

                        // We need to get the action for this row in order to process each of the changes here.
                        ERPTransactionActionEnum actionValue = this.GetAction(item);
						DataChange dr = converter.ConvertTransactionRequest(item, item.Name, actionValue);

                        List<DataChange> dataChangeList = null;
                        // Repeated child elements with the same name build up one List<DataChange>
                        // under that name. This cast assumes the key was never first added as a
                        // plain field; if it was, the cast throws InvalidCastException.
                        if (change.ChangeList.ContainsKey(item.Name))
                        {
                            // In this case we already have a key with the node name that we are trying
                            // to being entering. We need to get the existing list and then add this next element to it.
                            dataChangeList = ((List<DataChange>)change.ChangeList[item.Name]);
                            dataChangeList.Add(dr);
                        }
                        else
                        {
                            dataChangeList = new List<DataChange>();
                            dataChangeList.Add(dr);
                            change.ChangeList.Add(item.Name, dataChangeList);
                        }

					}
				}
			}

            Logger.GetLogger().Debug("CRMConverter.ConvertTransactionRequest called successfully.");

			return change;
		}

        /// <summary>
        /// Converts the response from the ERPTransactionResult object
        /// into the format required by CRM.
        /// </summary>
        /// <param name="erpResults">Any results returned from the transaction call.</param>
        /// <returns>Instantiated TransactionResult object.</returns>
        public TransactionResult[] ConvertTransactionsResponse(ERPTransactionResult[] erpResults)
        {
            List<TransactionResult> tResults = new List<TransactionResult>();
            ConvertAndAddERPTransactionResultArray(ref tResults, erpResults);
            return tResults.ToArray();
        }

        /// <summary>
        /// Passing the list by ref is not needed for the recursion to work, since the same list
        /// instance is shared at every level.
        /// </summary>
        private void ConvertAndAddERPTransactionResultArray(ref List<TransactionResult> crmResults, ERPTransactionResult[] erpResults)
        {
            // The search is depth first, and sub-results are added before their parent, so with a
            // parent P and children A and B the output order is A, B, P.
            foreach (ERPTransactionResult tResult in erpResults)
            {
                if (tResult.HasSubResults)
                {
                    ConvertAndAddERPTransactionResultArray(ref crmResults, tResult.GetSubResults());
                }

                // Always add the main transaction result.
                TransactionResult result = ConvertTransactionsResponse(tResult);
                crmResults.Add(result);
            }
        }

        /// <summary>
        /// Checks if any extensions exist for the provided entity type. If so, then the entries are entered
        /// here.
        /// </summary>
        /// <param name="element">The element for which we add in the data.</param>
        /// <param name="erpData">The data being added.</param>
        /// <param name="entity">The name of the entity.</param>
        protected void AddEntriesForExtensions(XmlElement element, ERPData erpData, string entity)
        {
            Logger.GetLogger().Debug(String.Format("({0}, {1}, {2})", element, erpData, entity));

            EntityExtension extension = EntityExtensionsCoordinator.Extensions.GetExtensionsForEntity(entity);
            if (extension != null)
            {
                // we have some extension fields.
                Object result = null;
                foreach (FieldExtension fi in extension.Fields)
                {
                    // Every extension field is written, even when it has no value in the data,
                    // because CreateChildElement writes null as an empty element.
                    result = Utilities.GetNamedValue(fi.FieldName, erpData.DataList);

                    this.CreateChildElement(element, fi.FieldName, result);
                }
            }

            Logger.GetLogger().Debug(String.Format("Complete."));
        }

        protected FieldExtension GetFieldExtension(string entityName, string fieldName)
        {
            FieldExtension fe = null;

            EntityExtension extension = EntityExtensionsCoordinator.Extensions.GetExtensionsForEntity(entityName);
            if (extension != null)
            {
                // we have some extension fields.
                if ((extension.Fields != null) && (extension.Fields.Length > 0))
                {
                    foreach (FieldExtension fi in extension.Fields)
                    {
                        // Field names are matched with culture-invariant rules and without regard
                        // to case. The first match wins, and null means there is no such
                        // extension.
                        if (fi.FieldName.Equals(fieldName, StringComparison.InvariantCultureIgnoreCase))
                        {
                            fe = fi;
                            break;
                        }
                    }
                }
            }

            return fe;
        }

		#endregion

	}
}
