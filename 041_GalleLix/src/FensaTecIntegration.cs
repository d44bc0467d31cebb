using System;
using System.IO;
using System.Configuration;
using System.Text;
using System.Xml;
using System.Collections.Generic;

using Sage.Web.Services.Framework;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.BusinessLogic;

using Sage.Web.Services.Framework.Data;
using Sage.Web.Services.OrderProcessing.OrderCreation;


/// <summary>
/// Methods in the class are called from CRMIntegration.asmx
/// </summary>
public class FensaTecIntegration
{
    #region Constructors & Members

    private const string PRODUCT_NAME = "Sage 200 ERP Integration";
    private const string FIRSTIDENTIY = "00000000";
    private const string FIRSTTOKEN = "0,0,0,0,0,0,0,0";
    private const string PATH_TO_CUSTOMISATIONS = @"\App_Code\FensaTec\Configuration\";
    private const string CUSTOMISATION_FILENAME = "CustomisationDataExtensions.xml";
    private const string SCHEMA_FILENAME = "SchemaExtensions.xml";

    private Configuration _oConfiguraton;
    private CyraliaIntegrator cyralia;
    private ERPCustomisations _oCustomisations;
    private string _applicationPath;

    /// <summary>
    /// Initializes a new instance of the FensaTecIntegration class.
    /// </summary>
    public FensaTecIntegration(string applicationPath)
    {
        if (applicationPath == null)
        {
            throw new ArgumentNullException("applicationPath");
        }
        ApplicationPath = applicationPath;
        cyralia = CyraliaIntegrator.Instance;
        CyraliaIntegrator.ApplicationPath = applicationPath;
    }

    #endregion Constructors & Members

    #region Internal Methods

    private Configuration configuration
    {
        get
        {
            if (_oConfiguraton == null)
            {
                _oConfiguraton = new Configuration();
            }
            return _oConfiguraton;
        }
    }

    public string ApplicationPath
    {
        get { return _applicationPath; }
        set { _applicationPath = value; }
    }

    private ERPCustomisations Customisations
    {
        get
        {
            if (_oCustomisations == null)
            {
                _oCustomisations = new ERPCustomisations();
            }
            return _oCustomisations;
        }
    }

    #endregion Internal Methods

    #region GetConfiguration Methods (Internal)

    /// <summary>
    /// Builds and returns the Schema
    /// </summary>
    private XmlNode GetSyncSchema()
    {
        Logger.Debug("GetSyncSchema called");
        XmlDocument oSchema = new XmlDocument();

        try
        {
            EntityFactory entityCustomisations = new EntityFactory();
            // Entity extensions are dropped before the configurations are read, so each schema
            // request is rebuilt from scratch and does not pile up entries from earlier calls.
            entityCustomisations.DropEntityExtensions();
            XmlNode node = entityCustomisations.GetEntityConfigurations();
            ConfigurationConverter converter = new ConfigurationConverter();
            return converter.ConvertToConfigSchema(node);
        }
        catch (XmlException e)
        {
            Logger.Error("GetSyncSchema failed to read resource file");
            throw new XmlException("Failed to Load schema from Resource", e);
        }
        catch (Exception e)
        {
            Logger.Error("GetSyncSchema failed to read resource file");
            throw new Exception("Failed to Load schema from Resource", e);
        }
    }


    /// <summary>
    /// Builds and Returns the customisations list
    /// </summary>
    private XmlNode GetCustomisations()
    {
        Logger.Debug("Private GetCustomisations called");
        XmlDocument oCustomisations = new XmlDocument();
        XmlDocument oOutput = new XmlDocument();

        string customisationXml = null;

        try
        {
            string customisationList = FileHelper.ReadFromResource("Sage.Web.Services.Resources", "Sage.Web.Services.Resources.CRM.XML.CRMCustomisations.CRMCustomisationList.txt");
            char[] cellValueSeperator = { '\r', '\n' };
            string[] arrFilename = customisationList.Split(cellValueSeperator, StringSplitOptions.RemoveEmptyEntries);

            oCustomisations.LoadXml("<?xml version=\"1.0\" encoding=\"utf-8\" ?><getcustomisationsresponse/>");

            //Loop round files we want to load
            foreach (string xmlFile in arrFilename)
            {
                // Split already drops empty entries, but a line holding only spaces survives the
                // split and becomes empty only after Trim, so it is skipped here.
                string fileName = xmlFile.Trim();
                if (fileName.Length < 1)
                {
                    continue;
                }
                else if (fileName.StartsWith("//"))
                {
                    continue;
                }
                try
                {
                    customisationXml = FileHelper.ReadFromResource("Sage.Web.Services.Resources", "Sage.Web.Services.Resources.CRM.XML.CRMCustomisations." + fileName);
                }
                catch (Exception e)
                {
                    // Naming the file in the message lets a bad entry in the list be traced; the
                    // outer catch wraps it again, so look in the inner exception for the name.
                    throw new Exception(string.Format("Failed to Load customisation \"{0}\" from Resource", fileName), e);
                }                

                // oOutput is reused for every listed file; LoadXml replaces its whole contents, so
                // nothing from an earlier file carries over into the next merge.
                oOutput.LoadXml(customisationXml);
                // Every listed resource is merged under the same root element, so the order of
                // names in the list file is the order in which their nodes are appended.
                XMLHelper.MergeDocuments(oCustomisations, oOutput.DocumentElement, "/getcustomisationsresponse");
            }
        }
        catch (Exception e)
        {
            throw new Exception("Failed to Load customisations from Resource", e);
        }

        {
            DataView realtimeDataView = new DataView();
            {
                // Create new collection of CustomisationNode items  from view customisations 
                List<DataViewCustomisation> viewCustomisations = realtimeDataView.GetViewCustomisations();
                {
                    SchemaConverter converter = new SchemaConverter();
                    // View customisations are converted straight into oCustomisations, so they
                    // come after the resource file entries and before the App_Code extension file
                    // entries.
                    converter.ConvertRTDVCustomisations(viewCustomisations, oCustomisations);

                    // Append the customisations from our file, to the Resource file
                    oOutput = new XmlDocument();
                    {
                        // The path is made by plain concatenation, so ApplicationPath must not end
                        // with a backslash; PATH_TO_CUSTOMISATIONS already begins with one.
                        StringBuilder customisationsFilename = new StringBuilder(ApplicationPath);
                        customisationsFilename.Append(PATH_TO_CUSTOMISATIONS);
                        customisationsFilename.Append(CUSTOMISATION_FILENAME);

                        // Check that the file exists in our App_Code folder
                        if (File.Exists(customisationsFilename.ToString()))
                        {
                            try
                            {
                                oOutput.LoadXml(FileHelper.ReadFromFile(customisationsFilename.ToString()));
                                XMLHelper.MergeDocuments(oCustomisations, oOutput.DocumentElement, "/getcustomisationsresponse");
                            }
                            catch (Exception e)
                            {
                                Logger.Error("GetCustomisations Failed merging external xml file", e);
                                throw new Exception("Failed to merge CustomisationDataExtensions.xml", e);
                            }
                        }
                        else
                        {
                            Logger.Debug(customisationsFilename.ToString() + " does not exist.");
                        }

                        Logger.Debug("Private GetCustomisations completed successfully");

                        return oCustomisations.DocumentElement;
                    }
                }
            }
        }
    }

    #endregion GetConfiguration Methods (Internal)

    #region GetConfiguration Methods (External)

    // Added support to get RTDV schemas and merge with sync schemas
    /// <summary>
    /// Gets all the RTDV view schemas
    /// </summary>
    private XmlNode GetRealTimeDataViewSchema()
    {
        // Create the data view
        DataView realtimeDataView = new DataView();

        // Get all of the views schema information
        XmlNode viewSchemaNodes = realtimeDataView.GetViewSchemas();

        // Convert to schema
        SchemaConverter converter = new SchemaConverter();

        // Added to include entities from unlisted tables in the RTDV - 11/07/2013
        XmlNode convertedNode = converter.ConvertToRTDVSchema(viewSchemaNodes);

        // The attribute is created from the converted node's own document, because an attribute
        // made by another XmlDocument cannot be appended to this node.
        XmlAttribute xmlnsAttrib = convertedNode.OwnerDocument.CreateAttribute("xmlns");

        // The value for the namespace attribute needs to correspond to the image schema upload value
        xmlnsAttrib.Value = "http://tempuri.org/RTDV.xsd";

        convertedNode.Attributes.Append(xmlnsAttrib);

        return convertedNode;
    }    

    #endregion GetConfiguration Methods (External)

    #region Authentication Methods

    /// <summary>
    /// Checks the Authentication scheme.
    /// </summary>
    /// <param name="checkHeader">CheckHeader object containing CRM logon details</param>
    /// <returns>AuthenticationResult containing various authentication properties.</returns>
    public AuthenticationResult GetAuthenticationScheme(CheckHeader checkHeader)
    {
        Logger.GetLogger().Debug(string.Empty);
        
        try
        {
            AuthenticationResult authenticationResult = new AuthenticationResult();
            // Credentials are checked on every call and the password is sent as clear text; the
            // checkHeader argument is not read here.
            authenticationResult.AuthenticationOnEveryCall = true;
            authenticationResult.PasswordHandling = PasswordType.ClearText;
            
            Logger.GetLogger().Debug("Complete");
            return authenticationResult;
        }
        catch (Exception ex)
        {
            Logger.GetLogger().Error(ex.Message, ex);
            throw new Exception("Error in FensaTecIntegration.GetAuthenticationScheme: " + ex.Message);
        }
    }

    #endregion Authentication Methods

    #region Mapping Methods

    /// <summary>
    /// Builds and returns the Schema
    /// </summary>
    /// <param name="checkHeader">CRM main check header</param>
    public Configuration GetConfiguration(CheckHeader checkHeader)
    {
        Logger.Debug("GetConfiguration called");
        
        try
        {
            // The configuration object is created lazily and kept for this instance, so every call
            // overwrites the same object's fields and returns it.
            configuration.ProductName = PRODUCT_NAME;

            // Both version numbers come from ConfigurationService, while GetCustomisations reads
            // CustomisationVersionNumber straight from AppSettings; the two sources must hold the
            // same value.
            configuration.SchemaVersion = ConfigurationService.GetString("SchemaVersionNumber");
            configuration.ContractVersion = ConfigurationService.GetString("CustomisationVersionNumber");

            // The sync schema is built before the view schema; if either fails, the fields set
            // before the failure stay on the cached configuration object.
            configuration.SyncSchema = GetSyncSchema();

            // Add RTDV view schemas
            configuration.RTDSchema = GetRealTimeDataViewSchema();

        }
        catch (Exception e)
        {
            Logger.Error("GetConfiguration failed: " + e.Message, e);
            throw new Exception("GetConfiguration failed", e);
        }

        Logger.Debug("GetConfiguration completed successfully");
        return configuration;
    }

    /// <summary>
    /// Returns a list of user customisations 
    /// </summary>
    /// <param name="checkHeader">CRM main check header</param>
    public ERPCustomisations GetCustomisations(CheckHeader checkHeader)
    {
        Logger.Debug("GetCustomisations called");

        try
        {
            // Calls the parameterless private overload, which reads every source again on each
            // request; only the container object is cached.
            Customisations.CustomisationData = GetCustomisations();
        }
        catch (Exception e)
        {
            Logger.Error("GetCustomisations failed: " + e.Message, e);
            throw new Exception("GetCustomisations failed", e);
        }

        // The version is set only after the data loads successfully, since a failed load throws
        // before this line is reached.
        Customisations.Version = ConfigurationManager.AppSettings["CustomisationVersionNumber"];

        Logger.Debug("GetCustomisations completed successfully");
        return Customisations;
    }

    #endregion Mapping Methods

    #region Session Methods

    /// <summary>
    /// Gets the 200 database integration context. (Old Session based Logon)
    /// </summary>
    /// <param name="username">Sage 200 username</param>
    /// <param name="password">Sage 200 password</param>
    /// <param name="companyName">Sage 200 company name</param>
    /// <param name="sessionID">Session ID</param>
    /// <returns>The valid Sage 200 database context</returns>
    public CyraliaSessionContext OpenSession(string username, string password, string companyName, string sessionID)
    {
        if (username == null)
        {
            throw new ArgumentNullException("username");
        }
        if (password == null)
        {
            throw new ArgumentNullException("password");
        }
        if (companyName == null)
        {
            throw new ArgumentNullException("companyName");
        }
        if (sessionID == null)
        {
            throw new ArgumentNullException("sessionID");
        }
        // An empty password is allowed; only a null password is rejected.
        if (username.Length < 1)
        {
            throw new ArgumentException("username must not be blank.", "username");
        }
        if (companyName.Length < 1)
        {
            throw new ArgumentException("companyName must not be blank.", "companyName");
        }
        if (sessionID.Length < 1)
        {
            throw new ArgumentException("sessionID must not be blank.", "sessionID");
        }
        
        // The password is always logged as a fixed mask; the other three values are written in
        // full.
        Logger.GetLogger().Debug(string.Format("({0}, {1}, {2}, {3})", username, "********", companyName, sessionID));
        CyraliaSessionContext sessionContext = cyralia.Connect(username, password, companyName, sessionID);
        Logger.GetLogger().Debug("Complete");
        return sessionContext;
    }

    /// <summary>
    /// Called to recreate the session context for subsequent calls.
    /// </summary>
    /// <param name="sessionContext">Orignal Database Integration Object</param>
    /// <param name="sessionID">The session ID</param>
    public void ResetSessionContext(CyraliaSessionContext sessionContext, string sessionID)
    {
        Logger.Debug("FensaTecIntegration.ResetSessionContext(" + sessionContext + ", " + sessionID + ")");
        // A null context or session ID means there is nothing to reset, so the call returns
        // quietly instead of throwing, unlike the other session methods.
        if (sessionContext == null)
        {
            return;
        }
        if (sessionID == null)
        {
            return;
        }

        cyralia.ResetSessionContext(sessionContext, sessionID);
        Logger.Debug("FensaTecIntegration.ResetSessionContext complete.");
    }

    /// <summary>
    /// Closes the session and clears the session database.
    /// </summary>
    /// <param name="sessionKey">Session key to close</param>
    public void CloseSession(string sessionKey)
    {
        if (sessionKey == null)
        {
            throw new ArgumentNullException("sessionKey");
        }
        if (sessionKey.Length < 1)
        {
            throw new ArgumentException("sessionKey must not be blank.", "sessionKey");
        }
        Logger.Debug("FensaTecIntegration.CloseSession(" + sessionKey + ")");
        
        cyralia.Disconnect(sessionKey);

        Logger.Debug("FensaTecIntegration.CloseSession complete.");
    }

    #endregion  Session Methods

    #region Call Backs Methods (External)

    /// <summary>
    /// Gets all entities that have been changed in Cyralia and need to be updated in CRM
    /// </summary>
    /// <param name="sessionContext">The current Sage 200 database context</param>
    /// <param name="entityName">Name of the entity</param>
    /// <param name="token">The highest tokenId we have so far</param>
    /// <param name="lastIdentity">The database id of the last record to be returned</param>
    /// <returns>ChangeLog entity data</returns>
    public ChangeLog GetChangeLog(CyraliaSessionContext sessionContext, string entityName, string token, string lastIdentity)
    {
        if (sessionContext == null)
        {
            throw new ArgumentNullException("sessionContext");
        }
        if (string.IsNullOrEmpty(entityName))
        {
            throw new ArgumentNullException("entityName");
        }
        // An entity name with no matching entity returns an empty ChangeLog instead of an error,
        // so unknown names look to the caller like "no changes".
        Entity entity = new EntityFactory().Create(entityName);
        if (entity == null)
        {
            return new ChangeLog();
        }
        // A missing or empty identity or token restarts from the very first record, so a client
        // that sends nothing gets the whole change log from the beginning.
        lastIdentity = string.IsNullOrEmpty(lastIdentity) ? FIRSTIDENTIY : lastIdentity;
        // The token is a comma-separated list of eight zeros, so any token passed in must keep
        // that same comma-separated shape for entity.GetChanges to read it.
        token = string.IsNullOrEmpty(token) ? FIRSTTOKEN : token;

        // The session context is checked for null but is not passed on; the change query runs
        // through a new CyraliaApplication.
        CyraliaApplication app = new CyraliaApplication();

        ERPDataList changes = entity.GetChanges(app, token);

        // MaxRecords is read from configuration only once per process and falls back to 0 if that
        // read fails; the change list is paginated to that size before conversion.
        changes.Paginate(MaxRecords);

        // The converter is used without a null check here, unlike ExecuteTransactions, which
        // returns null when no converter exists.
        GalleLix.CRMConverter converter = new GalleLix.CRMConverterFactory().Create(entityName);
        return converter.ConvertChangeLog(changes);
    }

    /// <summary>
    /// Executes a transaction on the account
    /// </summary>
    /// <param name="entityName">Name of entity</param>
    /// <param name="transactionData">Array of TransactionData</param>
    /// <param name="checkHeader">CRM main check header</param>
    /// <returns>Array of TransactionResult</returns>
    public TransactionResult[] ExecuteTransactions(string entityName, Transaction[] transactionData, CheckHeader checkHeader)
    {
        if (entityName == null)
        {
            throw new ArgumentNullException("entityName");
        }
        if (checkHeader == null)
        {
            throw new ArgumentNullException("checkHeader");
        }
        Logger.Debug("FensaTecIntegration.ExecuteTransactions(" + entityName + ", " + transactionData + ", " + checkHeader + ")");

        // The converter is resolved before the entity, and any null along the way returns null to
        // the caller rather than throwing.
        GalleLix.CRMConverter converter = new GalleLix.CRMConverterFactory().Create(entityName);
        if (converter == null)
        {
            return null;
        }
        
        Entity entity = new EntityFactory().Create(entityName);
        if (entity == null)
        {
            return null;
        }

        TransactionList ts = converter.ConvertTransactionsRequest(transactionData);
        if (ts == null)
        {
            return null;
        }
        // Transactions run only after the whole request has been converted, so a conversion
        // failure leaves no transaction partly applied by this method.
        ERPTransactionResult[] transactionResponse = entity.ExecuteTransactions(ts);

        if (transactionResponse == null)
        {
            return null;
        }

        TransactionResult[] transactionResult = converter.ConvertTransactionsResponse(transactionResponse);

        Logger.Debug("FensaTecIntegration.ExecuteTransactions complete.");
        return transactionResult;
    }

    #endregion Call Backs Methods (External)

    #region Real Time Data View Methods

    /// <summary>
    /// Gets the search, sort and result set by performing the specified realtime query and returns it to the user
    /// </summary>
    /// <param name="entityName">Name of entity</param>
    /// <param name="selectFields">Array of strings containing field names to select</param>
    /// <param name="searchFields">Array of SearchFields containing search information to perform on the view</param>
    /// <param name="orderByFields">Array of OrderByFields containing order information to sort the view</param>
    /// <param name="rowsPerPage">The number of rows to return per page</param>
    /// <param name="pageNumber">The page number</param>
    /// <param name="checkHeader">CRM main check header</param>
    /// <returns>ViewRealTimeDataResult containing rows of data along with various properties for client feedback</returns>
    public ViewRealTimeDataResult ViewRealTimeData( string entityName, 
                                                    string[] selectFields, 
                                                    SearchField[] searchFields, 
                                                    OrderFields[] orderByFields, 
                                                    int rowsPerPage, 
                                                    int pageNumber, 
                                                    CheckHeader checkHeader)
    {
        string callingMethod = "FensaTecIntegration.ViewRealTimeData";

        Logger.Debug(string.Format("{0}({1}, {2}, {3}, {4}, {5}, {6}, {7})", callingMethod, entityName, selectFields, searchFields, orderByFields, rowsPerPage, pageNumber, checkHeader));

        try
        {
            // Create the data view
            DataView realtimeDataView = new DataView();

            // Converts the search and sort information into CyraliaERP format
            SchemaConverter converter = new SchemaConverter();

            // Gets the prefix to use for select commands from the view
            DataViewPrefix prefix = realtimeDataView.GetViewPrefixInformation(entityName);

            List<OrderBy> orderFields = converter.ConvertOrderFields(orderByFields, prefix);
            List<FilterBy> filterFields = converter.ConvertSearchFields(searchFields, prefix, entityName, realtimeDataView);

            // Load the data
            ERPDataList dataView = realtimeDataView.GetDataViewResults(entityName, orderFields, filterFields);

            // Convert the data to the CRM format
            ViewRealTimeDataResult crmData = converter.ConvertDataResults(entityName, dataView, rowsPerPage, pageNumber, prefix);

            Logger.Debug(string.Format("{0} complete.",callingMethod));
            return crmData;
        }
        catch (Exception e)
        {
            string errorMsg = string.Format("Exception in {0}: {1}",callingMethod, e.Message);
            Logger.Error(errorMsg);
            throw new Exception(errorMsg, e);
        }
    }

    #endregion Real Time Data View Methods

    #region Pricing Methods


    // Added pricing integration methods
    /// <summary>
    /// Checks the price.
    /// </summary>
    /// <param name="pricing">Pricing object containing pricing information</param>
    /// <param name="checkHeader">CheckHeader object containing CRM logon details</param>
    /// <returns>Pricing object containing Cyralia pricing information</returns>
    public Pricing CheckPrice(Pricing pricing, CheckHeader checkHeader)
    {
        string callingMethod = "FensaTecIntegration.CheckPrice";
        Logger.Debug(string.Format("{0}({1}, {2})", callingMethod, pricing, checkHeader));
        try
        {
            GalleLix.PricingConverter converter = new GalleLix.PricingConverter();
            ERPData erpPricing = converter.ConvertCheckPriceRequest(pricing);
            PriceServiceEntity priceService = new PriceServiceEntity();
            ERPData executeResult = priceService.CheckPrice(erpPricing);
            // The original request is passed back in so the response can be built on the caller's
            // pricing values, with the ERP result laid over them.
            Pricing crmPricing = converter.ConvertCheckPriceResponse(pricing, executeResult);
            Logger.Debug(string.Format("{0} complete.",callingMethod));
            return crmPricing;
        }
        catch (Exception e)
        {
            string errorMsg = string.Format("Exception in {0}: {1}", callingMethod, e.Message);
            Logger.Error(errorMsg);
            throw new Exception(errorMsg, e);
        }
    }

    /// <summary>
    /// Gets the pricing details.
    /// </summary>
    /// <param name="orderDetails">OrderCritieria object containing Cyralia credit limit information</param>
    /// <param name="checkHeader">CheckHeader object containing CRM logon details</param>
    /// <param name="oSessionContext">The CyraliaIntegrator object</param>
    /// <returns>Pricing object containing Cyralia pricing information</returns>
    public PricingDetail GetPricingDetails(OrderDetailInformation orderDetails, CheckHeader checkHeader, CyraliaSessionContext oSessionContext)
    {
        string callingMethod = "FensaTecIntegration.GetPricingDetails";
        Logger.Debug(string.Format("{0}({1}, {2}, {3})", callingMethod, orderDetails, checkHeader, oSessionContext));
        PricingDetail pricingDetail = null;
        try
        {
            PriceServiceEntity priceService = new PriceServiceEntity();
            // The direct cast throws if the object is not an OrderDetail; that exception is caught
            // below like any other failure.
            pricingDetail = priceService.GetPricingDetails((Sage.Web.Services.Framework.Data.OrderDetail)orderDetails);
            Logger.Debug(string.Format("{0} complete.", callingMethod));
            pricingDetail.Result = true;
            return pricingDetail;
        }
        catch (Exception e)
        {
            string errorMsg = string.Format("Exception in {0}: {1}", callingMethod, e.Message);
            Logger.Error(errorMsg);
            pricingDetail = new PricingDetail();
            pricingDetail.ErrorMessage = errorMsg;
            pricingDetail.Result = false;
            return pricingDetail;
        }
    }

    #endregion Pricing Methods

    #region Customer Items Methods

    /// <summary>
    /// Gets the customer info.
    /// </summary>
    /// <param name="sessionContext">The CyraliaIntegrator object</param>
    /// <param name="customerReference">The customer reference.</param>
    /// <returns>CustomerInfo object containing customer information</returns>
    public CustomerInfo GetCustomerInfo(CyraliaSessionContext sessionContext, string customerReference)
    {
        if (sessionContext == null)
        {
            throw new ArgumentNullException("sessionContext");
        }
        if (string.IsNullOrEmpty(customerReference))
        {
            throw new ArgumentNullException("customerReference");
        }
        CustomerInfo customerInfo = null;
        // The entity name is fixed; if the factory has no Customer entity, an empty CustomerInfo
        // is returned.
        Entity entity = new EntityFactory().Create("Customer");
        if (entity == null)
        {
            return new CustomerInfo();
        }
        ERPData erpData = entity.GetInformation(customerReference);
        CustomerConverter customerConverter = new CustomerConverter();
        customerInfo = customerConverter.ConvertCustomerInfo(erpData);
        return customerInfo;
    }

    #endregion Customer Items Methods

    #region Price Service Methods

    /// <summary>
    /// Gets the price service information.
    /// </summary>
    /// <param name="sessionContext">The CyraliaIntegrator object</param>
    /// <param name="priceInformation">The price service information</param>
    /// <returns>PriceServiceResponse object containing price service information</returns>
    public Sage.Web.Services.PriceServiceResponse GetPriceServiceInformation(CyraliaSessionContext sessionContext, Sage.Web.Services.PriceServiceInformation priceInformation)
    {
        if (sessionContext == null)
        {
            throw new ArgumentNullException("sessionContext");
        }
        // priceInformation itself is not checked for null, so a null argument fails here with a
        // NullReferenceException instead of an ArgumentNullException.
        if (string.IsNullOrEmpty(priceInformation.CustomerAccountNumber))
        {
            throw new ArgumentNullException("CustomerAccountNumber");
        }
        if (string.IsNullOrEmpty(priceInformation.StockItemCode))
        {
            throw new ArgumentNullException("StockItemCode");
        }
        if (priceInformation.Quantity <= 0)
        {
            throw new ArgumentException("Quantity Must Be Greater Than Zero");
        }


        // The direct cast throws if the factory returns some other entity type, so the null check
        // below only covers a missing entity.
        PriceServiceEntity priceService = (PriceServiceEntity)new EntityFactory().Create("priceserviceentity");
        if (priceService == null)
        {
            return new Sage.Web.Services.PriceServiceResponse();
        }

        ERPData response = new ERPData(string.Empty, ERPChangeTypeEnum.Read);
        ERPData request = new ERPData(string.Empty, ERPChangeTypeEnum.Read);
        request.DataList.Add("CustomerAccountNumber", priceInformation.CustomerAccountNumber);
        request.DataList.Add("StockItemCode", priceInformation.StockItemCode);

        // Quantity goes into the response object, not the request; GetInformation fills in the
        // rest of the response around it.
        response.DataList.Add("Quantity", priceInformation.Quantity);

        priceService.GetInformation(request, response);

        PriceServiceConverter priceServiceConverter = new PriceServiceConverter();
        return priceServiceConverter.ConvertPriceServiceInfo(response);
    }

    #endregion Price Service Methods

    #region Maximum Records Methods

    /// <summary>
    /// int.MinValue marks "not loaded yet". After the first read the value is cached for the life
    /// of the process, so a configuration change needs a restart to take effect.
    /// </summary>
    private static int _maxRecords = int.MinValue;

    private static int MaxRecords
    {
        get
        {
            // This check is not locked, so two first calls at the same time may both read
            // configuration; both store the same value, so the outcome matches.
            if (_maxRecords == int.MinValue)
            {
                try
                {
                    _maxRecords = ConfigurationService.GetInt("PaginationMaxRecordsToReturn");
                }
                catch (Exception e)
                {
                    // A failed configuration read stores 0 rather than rethrowing, so GetChangeLog
                    // keeps working and the lookup is never retried.
                    _maxRecords = 0;
                    Logger.Warn(e.Message, e);
                }
            }
            return _maxRecords;
        }
    } 

    #endregion Maximum Records Methods

    #region Order Methods

    /// <summary>
    /// Calls the OrderHeaderUtilities EvaulateOrderHeader Method.
    /// </summary>
    /// <param name="sessionContext">The Sage 200 database integration</param>
    /// <param name="header">The order header to evaulate</param>
    /// <returns>OrderHeader containing Cyralia evaluated order header </returns>
    public OrderHeader EvaulateOrderHeader(CyraliaSessionContext sessionContext, OrderHeader header)
    {
        Logger.Debug(string.Format("FensaTecIntegration.EvaulateOrderHeader({0}, {1})", sessionContext, header));
        if (header == null)
        {
            throw new ArgumentNullException("header");
        }
        try
        {
            OrderHeaderConverter converter = new OrderHeaderConverter();
            ERPData erpData = converter.ConvertHeaderRequest(header);

            OrderHeaderUtilities oh = new OrderHeaderUtilities();
            oh.EvaulateOrderHeader(erpData);
            OrderHeader headerOut = converter.ConvertHeaderResponse(erpData);

            Logger.Debug(string.Format("FensaTecIntegration.EvaulateOrderHeader complete."));
            return headerOut;
        }
        catch (Exception e)
        {
            string errorMessage = string.Format("Error in FensaTecIntegration.EvaulateOrderHeader: {0}", e.Message);
            Logger.Error(errorMessage, e);
            throw new Exception(errorMessage, e);
        }
    }

    /// <summary>
    /// Calls the OrderLineUtilities GetOrderLineValues Method.
    /// </summary>
    /// <param name="sessionContext">The Sage 200 database integration</param>
    /// <param name="orderLineValues">Information to be sent to Sage 200 regarding the order line</param>
    /// <returns>OrderLine containing Cyralia evaluated order line </returns>
    public OrderLineValuesResponse GetOrderLineValues(CyraliaSessionContext sessionContext, OrderLineValues orderLineValues)
    {
        if (sessionContext == null)
        {
            throw new ArgumentNullException("sessionContext");
        }
        // Zero is allowed for every value checked here, unlike GetPriceServiceInformation, which
        // requires a quantity above zero.
        if (orderLineValues.Quantity < 0)
        {
            throw new ArgumentException("Quantity must Be Greater Than or Equal to Zero");
        }
        if (orderLineValues.UnitPrice < 0)
        {
            throw new ArgumentException("Unit Price must Be Greater Than or Equal to Zero");
        }
        if (orderLineValues.TaxCode < 0)
        {
            throw new ArgumentException("Tax Code must Be Greater Than or Equal to Zero");
        }
        if (orderLineValues.UnitDiscount < 0)
        {
            throw new ArgumentException("Unit Discount must Be Greater Than or Equal to Zero");
        }
        if (orderLineValues.TradingMultipleOfStock < 0)
        {
            throw new ArgumentException("Trading Multiple of Stock Unit must Be Greater Than or Equal to Zero");
        }
        if (orderLineValues.PricingMultipleOfStock < 0)
        {
            throw new ArgumentException("Pricing Multiple of Stock Unit must Be Greater Than or Equal to Zero");
        }

        ERPData erpOrderLineValues = new ERPData(string.Empty, ERPChangeTypeEnum.Read);
        // These lowercase keys are the names CalculateValues reads, and the converter reads the
        // results under names of its own.
        erpOrderLineValues.DataList.Add("linequantity", orderLineValues.Quantity);
        erpOrderLineValues.DataList.Add("unitprice", orderLineValues.UnitPrice);
        erpOrderLineValues.DataList.Add("taxcode", orderLineValues.TaxCode);
        erpOrderLineValues.DataList.Add("unitdiscount", orderLineValues.UnitDiscount);
        erpOrderLineValues.DataList.Add("unitdiscountispercent", orderLineValues.UnitDiscountIsPercent);
        erpOrderLineValues.DataList.Add("tradingmultipleofstockunit", orderLineValues.TradingMultipleOfStock);
        erpOrderLineValues.DataList.Add("pricingmultipleofstockunit", orderLineValues.PricingMultipleOfStock);

        // CalculateValues works on the same ERPData in place, so the converter reads the
        // calculated values from erpOrderLineValues.
        Sage.Web.Services.DataObjects.OrderLineValuesUtilities.CalculateValues(erpOrderLineValues);

        OrderLineValuesConverter orderLineConverter = new OrderLineValuesConverter();

        return orderLineConverter.ConvertOrderLineInfo(erpOrderLineValues);
    } 

    #endregion Order Methods

}
