using System;
using System.Text;
using Microsoft.Office.Interop.Outlook;
using Sage.ExceptionHandling;
using Sage.Utilities;

namespace Sage.OtlSyncFramework
{
    /// <summary>
    /// A contact as it is synchronised: the person, the business address and four phone numbers.
    /// A contact is a CRM contact once it carries the SOSFITEMID user property and is in the mapping.
    /// </summary>
    public class SOSF_IntegratedContact : SOSF_IntegratedItem
    {
        public string FirstName = "";
        public string MiddleName = "";
        public string LastName = "";
        public string Suffix = "";
        public string Department = "";
        public string EmailAddressPrimary = "";
        public string Title = "";
        public string JobTitle = "";
        public string WebPage = "";
        public string CompanyName = "";
        public SageAddress BusinessAddress;
        public SagePhoneNumber BusinessFaxNumber;
        public SagePhoneNumber BusinessTelephoneNumber;
        public SagePhoneNumber HomeTelephoneNumber;
        public SagePhoneNumber MobileTelephoneNumber;

        public SOSF_IntegratedContact()
        {
            BusinessAddress = new SageAddress();
            BusinessFaxNumber = new SagePhoneNumber();
            BusinessTelephoneNumber = new SagePhoneNumber();
            HomeTelephoneNumber = new SagePhoneNumber();
            MobileTelephoneNumber = new SagePhoneNumber();
        }

        /// <summary>The SOSFITEMID user property of the contact, 0 when it has none.</summary>
        public static uint ReadOutlookUniqueIdFromContactItem(ContactItem aContact)
        {
            UserProperty lUP = aContact.UserProperties.Find(SageOtlConstants.UP_ITEMID, true);
            return lUP == null || lUP.Value == null ? 0 : UInt32.Parse(lUP.Value.ToString());
        }

        public bool IsSageContact(ContactItem aContact)
        {
            uint lUniqueID = ReadOutlookUniqueIdFromContactItem(aContact);
            SOSF_MappedItemsList lMappings = SOSF_MappedItemsList.Instance();
            return lUniqueID != 0 && lMappings.Initialised && lMappings.FindUsingOutlookUniqueID(lUniqueID) != null;
        }

        public void ReadFromContactItem(ContactItem aContact)
        {
            OutlookEntryID = aContact.EntryID;
            FirstName = SageUtilities.Null2String(aContact.FirstName);
            MiddleName = SageUtilities.Null2String(aContact.MiddleName);
            LastName = SageUtilities.Null2String(aContact.LastName);
            Suffix = SageUtilities.Null2String(aContact.Suffix);
            Department = SageUtilities.Null2String(aContact.Department);
            EmailAddressPrimary = TorviVex.GetEmailAddressForContact(aContact, SOSF_OutlookIntegrator.Logger);
            Title = SageUtilities.Null2String(aContact.Title);
            JobTitle = SageUtilities.Null2String(aContact.JobTitle);
            WebPage = SageUtilities.Null2String(aContact.WebPage);
            CompanyName = SageUtilities.Null2String(aContact.CompanyName);
            BusinessAddress.OTLStreet = aContact.BusinessAddressStreet;
            BusinessAddress.City = SageUtilities.Null2String(aContact.BusinessAddressCity);
            BusinessAddress.Province = SageUtilities.Null2String(aContact.BusinessAddressState);
            BusinessAddress.PostCode = SageUtilities.Null2String(aContact.BusinessAddressPostalCode);
            BusinessAddress.OTLCountry = SageUtilities.Null2String(aContact.BusinessAddressCountry);
            BusinessFaxNumber.OTLNumber = aContact.BusinessFaxNumber;
            BusinessTelephoneNumber.OTLNumber = aContact.BusinessTelephoneNumber;
            HomeTelephoneNumber.OTLNumber = aContact.HomeTelephoneNumber;
            MobileTelephoneNumber.OTLNumber = aContact.MobileTelephoneNumber;
            CreationDate = aContact.CreationTime;
            ModificationDate = aContact.LastModificationTime;
            if (OutlookUniqueID == 0)
                OutlookUniqueID = ReadOutlookUniqueIdFromContactItem(aContact);
        }

        public override StringBuilder CRC32String()
        {
            StringBuilder rValue = new StringBuilder();
            rValue.Append("first:" + FirstName + "middle:" + MiddleName + "last:" + LastName + "suffix:" + Suffix);
            rValue.Append("dept:" + Department + "email:" + EmailAddressPrimary + "title:" + Title + "job:" + JobTitle);
            rValue.Append("web:" + WebPage + "company:" + CompanyName);
            rValue.Append("street:" + BusinessAddress.OTLStreet + "city:" + BusinessAddress.City + "state:" + BusinessAddress.Province);
            rValue.Append("post:" + BusinessAddress.PostCode + "country:" + BusinessAddress.Country);
            rValue.Append("fax:" + BusinessFaxNumber.OTLNumber + "phone:" + BusinessTelephoneNumber.OTLNumber);
            rValue.Append("home:" + HomeTelephoneNumber.OTLNumber + "mobile:" + MobileTelephoneNumber.OTLNumber);
            return rValue;
        }

        public override StringBuilder CRC32StringForConflicts()
        {
            return CRC32String();
        }

        /// <summary>Finds the Outlook contact of a CRM contact by entry id, by SOSFITEMID, then by name and e-mail.</summary>
        public override bool DeduplicateInOutlook()
        {
            ContactItem lContactOTL = null;
            Mapper = SOSF_OutlookIntegrator.IDMapper.FindUsingServerID(SageServerID, SOSF_MappedItemType.itContact);
            if (Mapper != null)
                lContactOTL = (ContactItem)FindOutlookItemUsingOutlookEntryID(OutlookEntryID, SOSF_OutlookIntegrator.Instance().ContactsFolder, SOSF_OutlookIntegrator.Instance().MapiNamespace);
            if (lContactOTL == null && OutlookUniqueID != 0)
                lContactOTL = (ContactItem)FindOutlookItemUsingCondition(
                    string.Format("[{0}]='{1}'", SageOtlConstants.UP_ITEMID, OutlookUniqueID), SOSF_OutlookIntegrator.Instance().ContactsFolder);
            if (lContactOTL == null)
                lContactOTL = (ContactItem)FindOutlookItemUsingCondition(string.Format("[FirstName] = \"{0}\" and [LastName] = \"{1}\" and [Email1Address] = \"{2}\"",
                    FirstName.Replace("\"", "\"\""), LastName.Replace("\"", "\"\""), EmailAddressPrimary.Replace("\"", "\"\"")), SOSF_OutlookIntegrator.Instance().ContactsFolder);
            if (lContactOTL != null)
                OutlookEntryID = lContactOTL.EntryID;
            return lContactOTL != null;
        }

        public override bool SaveInOutlook()
        {
            bool rValue = true;
            ContactItem lContactOTL = (ContactItem)FindOutlookItemUsingOutlookEntryID(OutlookEntryID, SOSF_OutlookIntegrator.Instance().ContactsFolder, SOSF_OutlookIntegrator.Instance().MapiNamespace);
            try
            {
                if (Deleted)
                {
                    if (lContactOTL != null)
                        lContactOTL.Delete();
                }
                else
                {
                    Modified = Modified || (lContactOTL == null);
                    if (lContactOTL == null)
                        lContactOTL = (ContactItem)SOSF_OutlookIntegrator.Instance().ContactsFolder.Items.Add(OlItemType.olContactItem);
                    lContactOTL.FirstName = FirstName;
                    lContactOTL.MiddleName = MiddleName;
                    lContactOTL.LastName = LastName;
                    lContactOTL.Suffix = Suffix;
                    lContactOTL.Department = Department;
                    lContactOTL.Email1Address = EmailAddressPrimary;
                    lContactOTL.Title = Title;
                    lContactOTL.JobTitle = JobTitle;
                    lContactOTL.WebPage = WebPage;
                    lContactOTL.CompanyName = CompanyName;
                    lContactOTL.BusinessAddressStreet = BusinessAddress.OTLStreet.Trim();
                    lContactOTL.BusinessAddressCity = BusinessAddress.City;
                    lContactOTL.BusinessAddressState = BusinessAddress.Province;
                    lContactOTL.BusinessAddressPostalCode = BusinessAddress.PostCode;
                    lContactOTL.BusinessAddressCountry = BusinessAddress.OTLCountry;
                    lContactOTL.BusinessFaxNumber = BusinessFaxNumber.OTLNumber;
                    lContactOTL.BusinessTelephoneNumber = BusinessTelephoneNumber.OTLNumber;
                    lContactOTL.HomeTelephoneNumber = HomeTelephoneNumber.OTLNumber;
                    lContactOTL.MobileTelephoneNumber = MobileTelephoneNumber.OTLNumber;
                    if (!SOSF_OutlookEvents.UpdateContactUserProperties(lContactOTL, OutlookUniqueID))
                        lContactOTL.Save();
                    uint lUniqueID = ReadOutlookUniqueIdFromContactItem(lContactOTL);
                    Modified = Modified || OutlookEntryID != lContactOTL.EntryID || OutlookUniqueID != lUniqueID;
                    OutlookEntryID = lContactOTL.EntryID;
                    OutlookUniqueID = lUniqueID;
                }
            }
            catch (System.Exception lEx)
            {
                rValue = false;
                SOSF_OutlookIntegrator.Logger.HandleException("MML125", lEx, SageExceptionImportanceLevel.ilMinorError);
            }
            if (rValue)
            {
                if (Deleted)
                    RemoveItemFromMapper();
                else
                    SaveItemInMapper();
            }
            return rValue;
        }

        public override string ToString()
        {
            return "TYPE:SageIntegratedContact;" + base.ToString() + ";Name:" + FirstName + " " + LastName + ";Email:" + EmailAddressPrimary + "ENDTYPE:SageIntegratedContact;";
        }
    }
}
