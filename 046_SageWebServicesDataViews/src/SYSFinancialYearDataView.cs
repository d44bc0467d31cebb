using System;
using System.Collections.Generic;
using System.ComponentModel;
using Sage.Common.DataAccess;
using Sage.Common.Data;
using Sage.ObjectStore;
using Sage.Common.Expressions;
using Sage.Web.Services.DataViews.ObjectStoreViews;

namespace Sage.Web.Services.DataViews
{
    /// <summary>
    /// Dataview of Financial Years.
    /// </summary>
    public class SYSFinancialYearDataView : DataView
    {
        public const string DATAVIEWNAME = "SYSFinancialYearDataView";
        private ERPCollection<SYSFinancialYearView> _dataObject;

        //file Name
        private static string _xmlFileName = "Sage.Web.Services.DataViews.SYSFinancialYearDataView.xml";
        /// <summary>
        /// These names must match the SYSFinancialYearView properties and the XML field list.
        /// </summary>
        static string[] _fields = new string[]{"SYSFinancialYearID",			    //Primary Key for the Financial Year Record
                                               "FinancialYearStartDate",            //Start Date of the Financial Year
											   "YearRelativeToCurrentYear",			//SYSFinancialYear relative to the current year?
											   "NumberOfPeriodsInYear"				//The number of periods in the SYSFinancialYear
											    };

        /// <summary>
        /// Constructor of the object
        /// </summary>
        public SYSFinancialYearDataView()
        {
            // DataObject defines the fieldsthat are in the view
            _dataObject = new ERPCollection<SYSFinancialYearView>(null);
             
        } 

        /// <summary>
        /// Dataview Name
        /// </summary>
        public override string Name
        {
            get
            {
                return DATAVIEWNAME;
            }
        }

        /// <summary>
        /// DataView ForeignID
        /// </summary>
        public override string ForeignID
        {
            get
            {
                // The foreign ID is the year's own primary key, so filtering by foreign ID picks a
                // single year.
                return "SYSFinancialYearID";
            }
        }

        /// <summary>
        /// Data Object of the DataView
        /// </summary>
        protected override Sage.Common.DataAccess.ViewCollection DataObject
        {
            get
            {
                return _dataObject;
            }
        }

        /// <summary>
        /// Array of Fields
        /// </summary>
        protected override string[] Fields
        {
            get
            {
                return _fields;
            }
        }

        /// <summary>
        /// Xml File for Field List
        /// </summary>
        protected override string XMLFileName
        {
            get
            {
                return _xmlFileName;
            }
        }

    }
}
