/*
 * Declares the account message shape exchanged as XML. ORCAccount extends ERPTransactionData with
 * a method name, reference, application id, account type, arrays of addresses, contacts, contact
 * details and custom fields, an activity, an update mode and an action string. The small address,
 * contact and contact-detail classes and two enums it uses are declared here too. All members are
 * plain get/set properties, and each class has a public parameterless constructor, which
 * XmlSerializer needs to rebuild instances.
 */
using System;
using System.Xml.Serialization;

namespace Sage.Web.Services.Framework
{
	/// <summary>
	/// Update Mode
	/// </summary>
	public enum ERPUpdateMode
	{
		/// <summary>
		/// Create is the zero value, so an ORCAccount whose UpdateMode is never set reads as
		/// Create.
		/// </summary>
		Create,
		Update
	}

	/// <summary>
	/// Addresstypes
	/// </summary>
	[XmlType(AnonymousType=true)] 
	public enum AddressTypeEnum
	{
		/// <summary>
		/// Primary is the zero value. AccountAddress.Type is a string, so that property does not
		/// hold this enum.
		/// </summary>
		Primary = 0,
		Shipping = 1,
	}
	/// <summary>
	/// Address
	/// </summary>
	[XmlType(AnonymousType=true)] 
	public class AccountAddress
	{
		/// <summary>
		/// The empty public constructor lets XmlSerializer create instances; every field starts
		/// null.
		/// </summary>
		public AccountAddress()
		{
		}

		private string _Type;
		private string _Address1;
		private string _Address2;
		private string _Town;
		private string _State;
		private string _Country;
		private string _Postcode;

		public string Type
		{
			get
			{
				return _Type;
			}
			set
			{
				_Type = value;
			}
		}

		public string Address1
		{
			get
			{
				return _Address1;
			}
			set
			{
				_Address1 = value;
			}
		}

		public string Address2
		{
			get
			{
				return _Address2;
			}
			set
			{
				_Address2 = value;
			}
		}

		public string Town
		{
			get
			{
				return _Town;
			}
			set
			{
				_Town = value;
			}
		}

		public string State
		{
			get
			{
				return _State;
			}
			set
			{
				_State = value;
			}
		}

		public string Country
		{
			get
			{
				return _Country;
			}
			set
			{
				_Country = value;
			}
		}

		public string Postcode
		{
			get
			{
				return _Postcode;
			}
			set
			{
				_Postcode = value;
			}
		}
	}

	/// <summary>
	/// Contact
	/// </summary>
	[XmlType(AnonymousType=true)] 
	public class AccountContact
	{
		/// <summary>
		/// Like the other helper classes here, it is marked as an anonymous XML type, so
		/// XmlSerializer gives it no named type of its own in a generated schema.
		/// </summary>
		public AccountContact()
		{
		}

		private string _ParameterType;
		private string _Name;

		public string ParameterType
		{
			get
			{
				return _ParameterType;
			}
			set
			{
				_ParameterType = value;
			}
		}

		public string Name
		{
			get
			{
				return _Name;
			}
			set
			{
				_Name = value;
			}
		}
	}

	/// <summary>
	/// Contact detail
	/// </summary>
	[XmlType(AnonymousType=true)] 
	public class ContactDetail
	{
		public ContactDetail()
		{
		}

		/// <summary>
		/// Branch starts at 0 when it is not supplied.
		/// </summary>
		private int _branch;
		private string _job_title;

		public int Branch
		{
			get
			{
				return _branch;
			}
			set
			{
				_branch = value;
			}
		}

		public string JobTitle
		{
			get
			{
				return _job_title;
			}
			set
			{
				_job_title = value;
			}
		}
	}

	/// <summary>
	/// Account
	/// </summary>
	[XmlType(AnonymousType=true)] 
    public class ORCAccount : ERPTransactionData
	{
		// serial method
        private string _method;

		// document ID
		private string _Reference;

        // external application id
        private string _AppId;
		private string _AccountType;
		private AccountAddress[] _Addresses;
		private AccountContact[] _Contacts;
		private ContactDetail[] _ContactDetails;
		private CustomField[] _CustomFields;
		private ActivityDetail _Activity;
		private ERPUpdateMode _UpdateMode;
        /// <summary>
        /// Backs the string Action property below, which hides the enum-typed Action inherited from
        /// ERPTransactionData. Code that holds the object as ERPTransactionData reads and writes
        /// the base enum instead, so the two values are independent.
        /// </summary>
        private string _action;

		public ORCAccount() 
		{
            // Every new instance starts with this method name, and the setter can replace it.
            _method = "ORC_ACCOUNT";
		}

		/// <summary>
		/// Method title
		/// </summary>
		public string Method 
		{
			get
			{
                return _method;
			}

			set
			{
                _method = value;
			}
		}

		/// <summary>
		/// Reference
		/// </summary>
		public string Reference
		{
			get
			{
				return _Reference;
			}
			set
			{
				_Reference = value;
			}
		}

        /// <summary>
        /// BusinessEntityId
        /// </summary>
        public string AppId
        {
            // AppId is separate from the inherited ERPId and ERPReference; setting one leaves the
            // others unchanged.
            get
            {
                return _AppId;
            }

            set
            {
                _AppId = value;
            }
        }

		/// <summary>
		/// Account type
		/// </summary>
		public string AccountType
		{
			get
			{
				return _AccountType;
			}
			set
			{
				_AccountType = value;
			}
		}

		/// <summary>
		/// Address
		/// </summary>
		public AccountAddress[] Addresses
		{
			get
			{
				// The arrays stay null until assigned, so readers must handle a missing Addresses,
				// Contacts, ContactDetails or CustomFields list.
				return _Addresses;
			}
			set
			{
				_Addresses = value;
			}
		}

		/// <summary>
		/// Contact
		/// </summary>
		public AccountContact[] Contacts
		{
			get
			{
				return _Contacts;
			}
			set
			{
				_Contacts = value;
			}
		}

		/// <summary>
		/// Contact details
		/// </summary>
		public ContactDetail[] ContactDetails
		{
			get
			{
				return _ContactDetails;
			}
			set
			{
				_ContactDetails = value;
			}
		}

		/// <summary>
		/// Custom fields
		/// </summary>
		public CustomField[] CustomFields
		{
			get
			{
				return _CustomFields;
			}
			set
			{
				_CustomFields = value;
			}
		}

		/// <summary>
		/// Activity
		/// </summary>
		public ActivityDetail Activity
		{
			get
			{
				return _Activity;
			}
			set
			{
				_Activity = value;
			}
		}
		
		/// <summary>
		/// update mode CREATE or UPDATE
		/// </summary>
		public ERPUpdateMode UpdateMode
		{
			get
			{
				return _UpdateMode;
			}
			set
			{
				_UpdateMode = value;
			}
		}

        /// <summary>
        /// Action
        /// </summary>
        public string Action
        {
            get
            {
                return _action;
            }

            set
            {
                _action = value;
            }
        }

	}
}
