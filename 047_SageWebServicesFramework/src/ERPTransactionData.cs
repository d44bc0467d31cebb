using System;

namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Interface designates that a class is a reprensentative of a
    /// "Real World Data" data item that can be serailized for transport between
    /// a web service interface and commanding client.
    /// </summary>
    public interface IDataItem
    {
        /// <summary>
        /// The XML representation of the object.
        /// </summary>
        string Xml { get; set; } 
    }

    /// <summary>
    /// An device agnostic representation of a measurement of time.
    /// </summary>
    /// <remarks>Microsoft operating systems have a notion of DateTime, use of DateStamp will
    /// identify those questionable arguements of DateTimes across multiple operating systems.
    /// This is struct because it is ultimately a Value that needs to travelled around and is not
    /// best viewed as an reference.  This class has a Private Data Member to allow reference assignment
    /// for speed, but never mutate the content.</remarks>
    public struct DateStamp
    {
        public override string ToString()
        {
            // After a failed parse, or on a default instance, the field is null and this returns
            // an empty string.
            return _timeStampCalendar ?? String.Empty;
        }

        #region Construction

        /// <summary>
        /// Parses the input, converts it to UTC and stores it in the sortable "s" format. Example:
        /// "2001-02-03 10:00" in a UTC+1 zone becomes "2001-02-03T09:00:00".
        /// </summary>
        public DateStamp(String datetime)
        {
            _timeStampCalendar = null;

            try
            {
                // An input with no offset is read as local time before conversion.
                _timeStampCalendar = DateTime.Parse(datetime).ToUniversalTime().ToString("s");
            }
            catch (Exception crx)
            {
                Console.WriteLine("Invalid DateTime expression : " + crx.Message);
            }
        }
        #endregion
        #region Private Members

        private readonly String _timeStampCalendar;
        #endregion
    }
    
    /// <summary>
    /// Base class for records exchanged with the accounting system; the Xml member holds the
    /// serialized form of the object.
    /// </summary>
    public class ERPTransactionData : IDataItem
    {
        #region Properties

        /// <summary>
        /// ERP Identifier
        /// </summary>
        public string ERPId
        {
            get { return _erpId; }
            set { _erpId = value; }
        }

        /// <summary>
        /// ERP reference
        /// </summary>
        public string ERPReference
        {
            get { return _erpReference; }
            set { _erpReference = value; }
        }

        /// <summary>
        /// Flag indicating if the object has been deleted by an external action
        /// </summary>
        public ERPTransactionActionEnum Action
        {
            get { return _action; }
            set { _action = value; }
        }

        /// <summary>
        /// Xml message if synchronisation has a failure otherwise empty
        /// </summary>
        public string SynchMessage
        {
            get { return _synchMessage; }
            set { _synchMessage = value; }
        }

        /// <summary>
        /// Schema version
        /// </summary>
        public string SchemaVersion
        {
            get { return _schemaVersion; }
            set { _schemaVersion = value; }
        }
        public string Xml
        {
            get
            {
                return _xmlData;
            }
            set
            {
                _xmlData = value;
            }
        }


        #endregion

        #region Private Properties

        private string _erpId;
        private string _erpReference;
        private ERPTransactionActionEnum _action;
        private string _synchMessage;
        private string _schemaVersion;
        private string _xmlData;

        #endregion
    }

}
