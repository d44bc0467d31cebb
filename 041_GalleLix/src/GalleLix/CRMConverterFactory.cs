/*
 * Creates a new converter for a CRM entity name. Create switches on exact, case-sensitive string
 * matches to build one of the built-in converters. A name with no matching case goes to the
 * default branch. There it is looked up, ignoring case, in the entity list from EntityFactory: a
 * match yields an ExternalDataObjectConverter that carries the name, and anything else throws.
 * Every call returns a fresh instance, and the factory keeps no state between calls.
 */
using System;
using System.Collections.Generic;

using Sage.Web.Services.Framework;
using Sage.Web.Services.BusinessLogic;

namespace GalleLix
{
	/// <summary>
	/// Summary description for CRMConverterFactory
	/// </summary>
	public class CRMConverterFactory
	{
        /// <summary>
        /// Returns a new converter for entityName, or throws ArgumentOutOfRangeException when
        /// neither the switch nor EntityFactory recognises the name.
        /// </summary>
        public CRMConverter Create(string entityName)
		{
			CRMConverter converter = null;

			// Cases compare with ordinal, case-sensitive equality, so "Account" misses the
			// "account" case and falls through to the EntityFactory lookup. A null entityName
			// matches no case, reaches default, and ends in the exception because no entity
			// compares equal to null.
			switch (entityName)
			{
				// Cases written as a converter's CRMENTITYNAME constant stay in step with that
				// converter's CrmEntityName; the string-literal cases have to be kept in line by
				// hand.
				case ProductGroupConverter.CRMENTITYNAME:
					converter = new ProductGroupConverter();
					break;
				case "products":
					converter = new ProductConverter();
					break;
                case "pricinglist":
                    converter = new PriceBandConverter();
                	break;
                case "pricing":
                    converter = new PricingConverter();
                    break;
                case "uom":
					converter = new UnitOfMeasureConverter();
					break;
                case UnitOfMeasureFamilyConverter.CRMENTITYNAME:
					converter = new UnitOfMeasureFamilyConverter();
					break;
                case "account":
					converter = new AccountConverter();
					break;
				case "addresses":
					converter = new AddressesConverter();
					break;
				case "address":
					converter = new AddressConverter();
					break;
				case PeopleConverter.CRMENTITYNAME:
					converter = new PeopleConverter();
					break;
				case "person":
					converter = new PersonConverter();
					break;
				case "emails":
					converter = new EmailsConverter();
					break;
				case "email":
					converter = new EmailConverter();
					break;
				case "phones":
					converter = new PhonesConverter();
					break;
				case "phone":
					converter = new PhoneConverter();
					break;
                case TaxRateConverter.CRMENTITYNAME:
					converter = new TaxRateConverter();
					break;
                case "currency":
					converter = new CurrencyConverter();
					break;
                case "countrycode":
					converter = new CountryCodeConverter();
					break;
                case "accounttype":
					converter = new AccountTypeConverter();
					break;
                case "paymenttermsbasis":
					converter = new PaymentTermsBasisConverter();
					break;
                 case "customerdiscountgroup":
					converter = new DiscountGroupConverter();
					break;
                case "valuediscountgroup":
					converter = new ValueDiscountGroupConverter();
					break;
                case WarehouseConverter.CRMENTITYNAME:
					converter = new WarehouseConverter();
					break;
                case "quotes":
					converter = new SOPQuoteConverter();
					break;
                case "orders":
					converter = new SOPOrderConverter();
					break;
                case "orderitems":
					converter = new SOPOrderItemLineConverter();
					break;
                case SOPQuoteItemLineConverter.CRMENTITYNAME:
					converter = new SOPQuoteItemLineConverter();
					break;
                case ERPSettingsConverter.CRMENTITYNAME:
                    converter = new ERPSettingsConverter();
                    break;
                case "stockitemunit":
                  converter = new StockItemUnitConverter();
                  break;
                default:
                    {
                        // Only the name list is needed here; the factory object is created afresh
                        // on every miss in the switch.
                        bool entityFound = false;
                        EntityFactory factory = new EntityFactory();
                        List<string> allEntities = factory.GetAllEntityNames();
                        foreach (string entity in allEntities)
                        {
                            // The match ignores case, so "Project" matches an entity listed as
                            // "project". The loop stops at the first match.
                            if (entity.Equals(entityName, StringComparison.InvariantCultureIgnoreCase))
                            {
                                entityFound = true;
                                break;
                            }
                        }
                        if (entityFound)
                        {
                            // The caller's spelling of the name is passed on, not the spelling in
                            // the entity list.
                            converter = new ExternalDataObjectConverter(entityName);
                        }
                        else
                        {
                            // The message includes the rejected name, and the parameter name is
                            // reported as "entityName".
                            throw new ArgumentOutOfRangeException("entityName", "Cannot create Converter. Unexpected Entity " + 
                                  "Name: " + entityName);
                        }
                        break;
                    }
			}

			return converter;
		}
	}
}
