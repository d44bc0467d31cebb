/*
 * Builds an SOSF_IntegratedContact from one XML node of contact data. CreateSageIntegratedContact
 * makes a new contact and passes it, with the node, to ReadContactDetails. That method copies each
 * named child value through the typed SageUtilities readers into the contact's own fields and into
 * its address and phone sub-objects. The Deleted flag is read early on purpose: the later reads of
 * the email address and of the phone country codes tolerate one specific reader exception only
 * when the contact is already marked deleted.
 */
using System.Xml;
using Microsoft.Office.Interop.Outlook;
using Sage.Utilities;
using Sage.Utilities.Localization;
using Sage.ExceptionHandling;
using Sage.OtlSyncFramework;

namespace Sage.CrmOtlPlugin
{
    public class CrmSOSF_IntegratedContactFactory
    {
        private CrmSOSF_IntegratedContactFactory()
        {
        }

        /// <summary>
        /// Always builds a new contact. Anything ReadContactDetails throws propagates, so no
        /// contact is returned and the End log line is skipped.
        /// </summary>
        public static SOSF_IntegratedContact CreateSageIntegratedContact(XmlNode aXmlNode)
        {
            SOSF_OutlookIntegrator.Logger.Log("MML96", "SageIntegratedContactFactory->CreateSageIntegratedContact: Begin");

            SOSF_IntegratedContact result = new SOSF_IntegratedContact();
            ReadContactDetails(result, aXmlNode);

            SOSF_OutlookIntegrator.Logger.Log("MML97", "SageIntegratedContactFactory->CreateSageIntegratedContact: End");
            return result;
        }

        /// <summary>
        /// Fills aSageContact in place from aXmlNode. A null contact is left untouched and only the
        /// two log lines are written. Reading stops at the first exception that no try block below
        /// absorbs, so fields after that point keep whatever values the contact already had.
        /// </summary>
        private static void ReadContactDetails(SOSF_IntegratedContact aSageContact, XmlNode aXmlNode)
        {
            SOSF_OutlookIntegrator.Logger.Log("MML11", "SageIntegratedContactFactory->ReadContactDetails: Begin");

            if (aSageContact != null)
            {
                aSageContact.SageServerID = SageUtilities.GetSafeXMLNodeValueAsInt(aXmlNode, "sageServerID");
                aSageContact.OutlookUniqueID = SageUtilities.GetSafeXMLNodeValueAsUInt(aXmlNode, "sageOtlUniqueID");
                aSageContact.CreationDate = SageUtilities.GetSafeXMLNodeValueAsDateTime(aXmlNode, "sageCreatedDate");
                aSageContact.ModificationDate = SageUtilities.GetSafeXMLNodeValueAsDateTime(aXmlNode, "sageUpdatedDate");
                aSageContact.ModifiedBy = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageUpdatedUserEmail");
                // Must stay ahead of the try blocks below, because their catch filters test
                // Deleted. If this read moved later, those blocks would rethrow for deleted
                // contacts too.
                aSageContact.Deleted = SageUtilities.GetSafeXMLNodeValueAsBoolean(aXmlNode, "sageIsDeleted");
                aSageContact.FirstName = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sagePersonFirstName");
                aSageContact.MiddleName = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sagePersonMiddleName");
                aSageContact.LastName = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sagePersonLastName");
                aSageContact.Suffix = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sagePersonSuffix");
                aSageContact.Department = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sagePersonDepartment");
                // A SageAdvException from the email read is swallowed only when the contact is
                // flagged deleted and the exception number is MJ1227. For example, a deleted
                // contact with that error keeps its previous EmailAddressPrimary and reading
                // continues, while a live contact or any other number rethrows.
                try
                {
                    aSageContact.EmailAddressPrimary = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sagePersonEmailAddress");
                }
                catch (SageAdvException e)
                {
                    if ((!aSageContact.Deleted) || (e.ExceptionNumber != "MJ1227"))
                        throw;
                }
                aSageContact.Title = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sagePersonSalutation");
                aSageContact.JobTitle = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sagePersonJobTitle");
                aSageContact.WebPage = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sagePersonWebSite");
                aSageContact.CompanyName = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageCompanyName");
                // The address parts are written into the contact's existing BusinessAddress object
                // rather than a new one, so the contact must already hold that object.
                aSageContact.BusinessAddress.Street1 = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageStreet");
                aSageContact.BusinessAddress.Street2 = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageStreet2");
                aSageContact.BusinessAddress.Street3 = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageStreet3");
                aSageContact.BusinessAddress.Street4 = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageStreet4");
                aSageContact.BusinessAddress.City = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageCity");
                aSageContact.BusinessAddress.Province = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageState");
                aSageContact.BusinessAddress.PostCode = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sagePostCode");
                aSageContact.BusinessAddress.Country = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageCountry");
                // Each phone number is read as country, area and local parts. Only the
                // country-code read is wrapped, with the same deleted-contact rule as the email
                // but keyed on exception number MJ1228. A failure on the area or local part always
                // propagates out of this method.
                try
                {
                    aSageContact.BusinessFaxNumber.CountryCode = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageBusinessFaxCountryCode");
                }
                catch (SageAdvException e)
                {
                    if ((!aSageContact.Deleted) || (e.ExceptionNumber != "MJ1228"))
                        throw;
                }
                aSageContact.BusinessFaxNumber.AreaCode = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageBusinessFaxAreaCode");
                aSageContact.BusinessFaxNumber.LocalNumber = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageBusinessFaxNumber");
                try
                {
                    aSageContact.BusinessTelephoneNumber.CountryCode = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageBusinessPhoneCountryCode");
                }
                catch (SageAdvException e)
                {
                    if ((!aSageContact.Deleted) || (e.ExceptionNumber != "MJ1228"))
                        throw;
                }
                aSageContact.BusinessTelephoneNumber.AreaCode = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageBusinessPhoneAreaCode");
                aSageContact.BusinessTelephoneNumber.LocalNumber = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageBusinessPhoneNumber");
                try
                {
                    aSageContact.HomeTelephoneNumber.CountryCode = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageHomePhoneCountryCode");
                }
                catch (SageAdvException e)
                {
                    if ((!aSageContact.Deleted) || (e.ExceptionNumber != "MJ1228"))
                        throw;
                }
                aSageContact.HomeTelephoneNumber.AreaCode = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageHomePhoneAreaCode");
                aSageContact.HomeTelephoneNumber.LocalNumber = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageHomePhoneNumber");
                try
                {
                    aSageContact.MobileTelephoneNumber.CountryCode = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageMobilePhoneCountryCode");
                }
                catch (SageAdvException e)
                {
                    if ((!aSageContact.Deleted) || (e.ExceptionNumber != "MJ1228"))
                        throw;
                }
                aSageContact.MobileTelephoneNumber.AreaCode = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageMobilePhoneAreaCode");
                aSageContact.MobileTelephoneNumber.LocalNumber = SageUtilities.GetSafeXMLNodeValueAsString(aXmlNode, "sageMobilePhoneNumber");
            }
            SOSF_OutlookIntegrator.Logger.Log("MML12", "SageIntegratedContactFactory->ReadContactDetails: End");
        }
    }
}
