/*
 * Stores tabular results column by column. AddField defines each column as an IAField, and AddRow
 * pushes one value into each field in field order. The Move methods keep a single row cursor in
 * step across all fields, and EOF becomes true once the cursor reaches the row count.
 */
using System;
using System.Runtime.InteropServices;
using IAEngine.IAEngineEnum;
using IAEngine.IAEngineMDX;
namespace IAEngine.IAUserCommand
{
    //**************************************************************************************************
    [ClassInterface(ClassInterfaceType.AutoDual),
    ComVisible(true)]
    public class IARecordSet : IARootCollection, IIARecordSet
    //**************************************************************************************************
    {
        IAFields _theFields;
        int _cursor;
        int _recordcount;
        public IARecordSet(IARoot sender) : base(sender) { }
        /// <summary>
        /// Element i goes to the i-th field, so the array needs at least as many entries as there
        /// are fields; extra entries are ignored.
        /// </summary>
        public void AddRow(object[] a)
        {
            if (_theFields == null) _theFields = new IAFields(this);
            int i = 0;
            foreach (IAField aField in _theFields)
            {
                aField.NextValue = a[i++];
            }
            _recordcount++;
        }

        public void AddField(object[] a)
        {
            if (_theFields == null) _theFields = new IAFields(this);
            _theFields.Add(new IAField(this, a));
        }
        /// <summary>
        /// MoveTo and MoveFirst assign _cursor inside the loop, so with an empty field collection
        /// the cursor stays where it was.
        /// </summary>
        public void MoveTo(int aRow)
        {
            foreach (IAField aField in _theFields)
            {
                aField.__cursor = _cursor = aRow;
            }
        }
        public void MoveNext()
        {
            _cursor++;
            foreach (IAField aField in _theFields)
            {
                aField.__cursor = _cursor;
            }
        }
        public void MoveFirst()
        {
            foreach (IAField aField in _theFields)
            {
                aField.__cursor = _cursor = 0;
            }

        }
        public IAFields Fields { get { return _theFields; } }
        public Int32 RecordCount { get { return _recordcount; } }
        /// <summary>
        /// With three rows, MoveFirst sets the cursor to 0 and EOF is false; after three MoveNext
        /// calls the cursor is 3 and EOF is true.
        /// </summary>
        public bool EOF { get { return _cursor >= _recordcount; } }
    }
}
