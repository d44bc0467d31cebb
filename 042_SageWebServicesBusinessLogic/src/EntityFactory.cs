/*
 * Turns an entity name into a concrete Entity, matching case-insensitively against a fixed switch
 * of known names and then against registered extension names, which yield an ExternalDataEntity.
 * GetAllEntityNames builds the list of names from the fixed EntityList followed by extension
 * names. GetEntityConfigurations walks that list, creating each entity and collecting its XML
 * configuration under one root element. Create returns null for a name it cannot place, and
 * GetEntityConfigurations skips such names.
 */
namespace Sage.Web.Services.BusinessLogic
{
    using System;
    using System.Xml;
    using System.Collections.Generic;

    using Sage.Web.Services.BusinessLogic;

    public class EntityFactory
    {
        /// <summary>
        /// These names come first in GetAllEntityNames, so these are the entities whose
        /// configuration is gathered; each lowercases to a switch case in Create, while cases such
        /// as customer, supplier, currency and priceserviceentity can be created but are not listed
        /// here.
        /// </summary>
        private static string[] EntityList = 
        { "ProductFamily"
        , "UOMFamily"
        , "PricingList"
        , "UOM"
        , "Products"
        , "Pricing"
        , "Account"
        , "TaxRate"
        , "CountryCode"
        , "AccountType"
        , "PaymentTermsBasis"
        , "CustomerDiscountGroup"
        , "ValueDiscountGroup"
        , "Warehouse"
        , "ERPSettings"
        , "StockItemUnit"
        , "Orders"
        , "Quotes"
        };

        public Entity Create(string name)
        {
            // A null name and an empty name both throw ArgumentNullException.
            if (String.IsNullOrEmpty(name)) { throw new ArgumentNullException("name"); }

            Entity result = null;
            bool isExternalDataEntity;
            List<string> availableEntities;

            // ToLowerInvariant ignores the current culture, so an "I" in the name matches these
            // lowercase keys under any culture.
            switch (name.ToLowerInvariant())
            {
                // Keys are lowercase, so "PricingList" from EntityList becomes "pricinglist" and
                // yields a PriceBands.
                case "pricinglist":
                    result = new PriceBands();
                    break;
                case "productfamily":
                    result = new ProductFamily();
                    break;
                case "uomfamily":
                    result = new UnitOfMeasureFamily();
                    break;
                case "uom":
                    result = new UnitOfMeasure();
                    break;
                case "products":
                    result = new StockItem();
                    break;
                case "pricing":
                    result = new StockItemPrice();
                    break;
                case "account":
                    result = new Account();
                    break;
                case "customer":
                    result = new Customer();
                    break;
                case "supplier":
                    result = new Supplier();
                    break;
                case "taxrate":
                    result = new TaxRate();
                    break;
                case "accounttype":
                    result = new AccountType();
                    break;
                case "currency":
                    result = new Currency();
                    break;
                case "countrycode":
                    result = new CountryCode();
                    break;
                case "paymenttermsbasis":
                    result = new PaymentTermsBasis();
                    break;
                case "customerdiscountgroup":
                    result = new DiscountGroup();
                    break;
                case "valuediscountgroup":
                    result = new ValueDiscountGroup();
                    break;
                case "priceserviceentity":
                    result = new PriceServiceEntity();
                    break;
                case "warehouse":
                    result = new Warehouse();
                    break;
                case "orders":
                    result = new SalesOrder();
                    break;
                case "quotes":
                    result = new Quote();
                    break;
                case "erpsettings":
                    result = new ERPSettingsEntity();
                    break;
                case "stockitemunit":
                    result = new StockItemUnitEntity();
                    break;
                // Only names absent from the switch reach this point, so an extension that shares
                // a name with a fixed entity, such as Account, still gets the fixed class.
                default:
                    // One last check - is its name consistent with one of our "Sage 200 extensions"....
                    isExternalDataEntity = false;
                    availableEntities = GetAllEntityNames();

                    foreach (string availableEntity in availableEntities)
                    {
                        // The match ignores case, but the ExternalDataEntity below receives the
                        // name exactly as the caller spelled it.
                        if (name.Equals(availableEntity, StringComparison.InvariantCultureIgnoreCase))
                        {
                            isExternalDataEntity = true;
                            break;
                        }
                    }
                    
                    if (isExternalDataEntity)
                    {
                        result = new ExternalDataEntity(name);
                    }

                    break;
            }

            // Null when neither the switch nor any extension name matches; an unknown name raises
            // no exception.
            return result;
        }

        /// <summary>
        /// Fixed names come first in EntityList order, then extension names in the order the
        /// coordinator returns them.
        /// </summary>
        public List<string> GetAllEntityNames()
        {
            List<string> result = new List<string>();

            // First, add all of our hard coded entities..
            foreach (string entityName in EntityList)
            {
                // List.Contains compares strings exactly, so a duplicate is dropped only when its
                // casing matches too; an extension named "account" would be added beside
                // "Account".
                if (!result.Contains(entityName))
                {
                    result.Add(entityName);
                }
            }

            // Second, add all of the "Sage 200 extension" entities...
            List<Sage.Web.Services.Framework.EntityExtension> erpDataAccessList = Sage.Web.Services.Framework.EntityExtensionsCoordinator.Extensions.GetAllExtensions();
            foreach (Sage.Web.Services.Framework.EntityExtension erpExtension in erpDataAccessList)
            {
                if (!result.Contains(erpExtension.EntityName))
                {
                    result.Add(erpExtension.EntityName);
                }
            }
            
            return result;
        }
        
        public XmlNode GetEntityConfigurations()
        {
            try
            {
                Sage.Web.Services.Framework.Logger.Debug("Entering EntityFactory::GetEntityConfigurations");

                // Each call builds a fresh document with one SchemaRoot element, and every
                // Configuration element is appended to it.
                XmlDocument xmlDocument = new XmlDocument();
                XmlNode xmlRootNode = xmlDocument.CreateElement("SchemaRoot");
                xmlDocument.AppendChild(xmlRootNode);

                List<string> entityNames = GetAllEntityNames();

                foreach (string entityName in entityNames)
                {
                    Entity entity = Create(entityName);
                    // A name for which Create gives null, or whose entity returns no
                    // configuration, leaves no trace in the output.
                    if (entity != null)
                    {
                        XmlNode configurationNode = entity.GetConfiguration();
                        if (configurationNode != null)
                        {
                            XmlNode xmlEntityConfig = xmlDocument.CreateElement("Configuration");

                            // The Name attribute keeps the spelling from the name list, for
                            // example Name="ProductFamily" rather than the lowercase switch key.
                            XmlAttribute nameAttribute = xmlDocument.CreateAttribute("Name");
                            nameAttribute.Value = entityName;
                            xmlEntityConfig.Attributes.Append(nameAttribute);                                  

                            // Setting InnerXml from OuterXml reparses the configuration as text
                            // inside this document, so a node owned by another XmlDocument can be
                            // added without ImportNode.
                            xmlEntityConfig.InnerXml = configurationNode.OuterXml;

                            xmlRootNode.AppendChild(xmlEntityConfig);
                        }
                    }
                }

                // Returns the SchemaRoot element, which has no children when no entity supplies a
                // configuration.
                return xmlDocument.DocumentElement;
            }
            catch (Exception ex)
            {
                // The failure is logged and rethrown, and the finally block logs the exit on both
                // paths.
                Sage.Web.Services.Framework.Logger.Error("Unable to Get Entity Configurations: " + ex.Message, ex);
                throw ex;
            }
            finally
            {
                Sage.Web.Services.Framework.Logger.Debug("Leaving EntityFactory::GetEntityConfigurations");
            }
        }

        public void DropEntityExtensions()
        {
            // Forwards to the same shared extension coordinator whose list GetAllEntityNames
            // reads.
            Sage.Web.Services.Framework.EntityExtensionsCoordinator.Extensions.DropEntityExtensions();
        }
    }
}
