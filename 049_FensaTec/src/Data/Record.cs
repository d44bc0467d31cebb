/*
 * Wraps a wrapper record object, providing typed field reads and writes, row navigation and
 * saving. The record comes either from an existing wrapper object or from the web page wrapper by
 * table and machine name. The public constructors throw if nothing is created. Reads convert the
 * raw field value with System.Convert, writes first check that a record exists, and the finalizer
 * releases the underlying COM object.
 */
using System;
using System.Runtime.InteropServices;
using FensaTec.Wrapper;

namespace FensaTec.Data
{
    public class Record
    {
        internal IeWareRecord _record;

        internal Record(IeWareRecord record)
        {
            _record = record;
        }

        /// <summary>
        /// With throwError false, a failed creation leaves _record null instead of throwing. Later
        /// member calls then throw, and SetField and SetWorkflowInfo throw with their own message.
        /// </summary>
        internal Record(string tableName, string machineName, bool throwError)
        {
            _record =
                CRMWrapper.ICrmWebPage.CreateRecord(tableName, machineName);

            if (_record==null)
                if (throwError)
			        throw new Exception("Error when try to create the Record. please verify the table name: " + tableName);
        }

        /// <summary>
        /// An empty machine name is passed on unchanged, and this path throws when creation fails.
        /// </summary>
        public Record(string tableName) : this(tableName, "")
        {
        }

        public Record(string tableName, string machineName) : this(tableName, machineName, true)
        {
        }

        /// <summary>
        /// Releases the object only when it really is a COM object, since ReleaseComObject throws
        /// on managed objects. Any failure is logged rather than rethrown, because an exception
        /// escaping a finalizer would end the process.
        /// </summary>
        ~Record()
        {
            try 
            {
                if(_record != null) 
                    if (System.Runtime.InteropServices.Marshal.IsComObject(_record)) Marshal.ReleaseComObject(_record);

            }
             catch(Exception ex)
            {
			    CRMWrapper.LogDotNetErrorMessage("Record","Destructor", ex.Message);
            }
        }

        public bool DeleteRecord
        {
            set{_record.DeleteRecord = value;}
        }

        public bool Eof()
        {
            return _record.eof;
        }

        public string IdField
        {
            get{return _record.IdField;}
        }

        public int RecordCount
        {
            get{return _record.RecordCount;}
        }

        public int RecordId
        {
            get{return _record.RecordID;}
        }

        public string OrderBy
        {
            get{return _record.OrderBy;}
            set{_record.OrderBy = value;}
        }

        public string GetFieldAsString(string fieldName)
        {
           // Convert.ToString turns a null reference into an empty string. The DateTime, int and
           // double readers below give their type's default for null, but throw on text that
           // cannot be parsed, such as "abc" for an int.
           return Convert.ToString(_record[fieldName]);
        }

        public DateTime GetFieldAsDateTime(string fieldName)
        {
            return Convert.ToDateTime(_record[fieldName]);
        }

        public object GetFieldAsObject(string fieldName)
        {
            return _record[fieldName];
        }

        public int GetFieldAsInt(string fieldName)
        {
            return Convert.ToInt32(_record[fieldName]);
        }

        public double GetFieldAsDouble(string fieldName)
        {
            return Convert.ToDouble(_record[fieldName]);
        }

        public void SetField(string fieldName, string fieldValue)
        {
            if(_record == null)
			    throw new Exception("Exception in SetField (string) - [" + fieldName + "] no valbeRenRecord");

            _record[fieldName] = fieldValue;
            _record[fieldName] = fieldValue;
        }

        public void SetField(string fieldName, double fieldValue)
        {
            if(_record == null)
			    throw new Exception("Exception in SetField (double) - [" + fieldName + "] no valbeRenRecord");

            _record[fieldName] = fieldValue;
        }

        public void SetField(string fieldName, DateTime fieldValue)
        {
            if(_record == null)
			    throw new Exception("Exception in SetField (date) - [" + fieldName + "] no valbeRenRecord");

            _record[fieldName] = fieldValue;
        }

        public void SetField(string fieldName, int fieldValue)
        {
            if(_record == null)
			    throw new Exception("Exception in SetField (int) - [" + fieldName + "] no valbeRenRecord");

            _record[fieldName ] = fieldValue;
        }

        /// <summary>
        /// Set workflow name and state for new contacts/companies only
        /// </summary>
        public void SetWorkflowInfo(string workflowName, string workflowState)
        {
            if(_record == null)
			    throw new Exception("Exception in SetWorkflowInfo ["+ workflowName+", "+workflowState+"] no valbeRenRecord");

            _record.SetWorkflowInfo(workflowName,workflowState);
		}

        public void SaveChanges()
        {
            _record.SaveChanges();
        }

        public void GoToFirst()
        {
            // GoToFirst, GoToNext and Eof together walk a multi-row record: move to the first row,
            // then advance until Eof reports true.
            _record.FirstRecord();
        }

        public void GoToNext()
        {
            _record.NextRecord();
        }

        internal IeWareRecord GetInternalEntity()
        {
            return _record;
        }
    }
}
