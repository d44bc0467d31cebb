/*
 * Records one synchronization conflict between an Outlook item and a server item: who changed it,
 * when each side changed, which side won and under which rule. The per-field details go in the
 * Fields list. The class is serializable, and after deserialization OnDeserialization points each
 * detail's Owner back at this header, because that link is not set while the fields are being
 * restored.
 */
using System;
using System.Collections;
using System.Runtime.Serialization;

namespace Sage.OtlSyncFramework
    {
    [Serializable]
    public class SOSF_ConflictHeader : IDeserializationCallback
        {
        /// <summary>
        /// Leaves every field at its default, including Fields, which stays null until it is
        /// assigned.
        /// </summary>
        public SOSF_ConflictHeader()
            {
            }

        public SOSF_ConflictHeader(string aSessionID, DateTime aLogDate, string aModifiedBy, SOSF_IntegratedItemType aTypeOfObject, string aDescription, SOSF_ConflictResolvingWinner aWhoWon, SOSF_ConflictType aConflictType, DateTime aOTLModificationDate, DateTime aSageServerModificationTime, string aSageServerID, string aOtlID, SOSF_ConflictResolvingModes aConflictResolvingMode)
            {
            fSessionID = aSessionID;
            // A new GUID string is made on every construction, so two headers built from the same
            // arguments still get different IDs.
            fID = Guid.NewGuid().ToString();
            fConflictType = aConflictType;
            fLogDate = aLogDate;
            fModifiedBy = aModifiedBy;
            fTypeOfObject = aTypeOfObject;
            fDescription = aDescription;
            fWhoWon = aWhoWon;
            fOTLModificationDate = aOTLModificationDate;
            fSageServerModificationTime = aSageServerModificationTime;
            fSageServerID = aSageServerID;
            fOtlID = aOtlID;
            fConflictResolvingMode = aConflictResolvingMode;
            // Starts empty; callers add SOSF_ConflictDetails items.
            fFields = new ArrayList();
            }

        private string fID;
		public string SessionID
			{
			get { return fSessionID; }
			set { fSessionID = value; }
			}
		public string ID
			{
            get { return fID; }
            set { fID = value; }
            }
        private DateTime fLogDate;
        public DateTime LogDate
            {
            get { return fLogDate; }
            set { fLogDate = value; }
            }
        private string fModifiedBy;
        public string ModifiedBy
            {
            get { return fModifiedBy; }
            set { fModifiedBy = value; }
            }
        private SOSF_IntegratedItemType fTypeOfObject;
        public SOSF_IntegratedItemType TypeOfObject
            {
            get { return fTypeOfObject; }
            set { fTypeOfObject = value; }
            }
        private string fDescription;
        public string Description
            {
            get { return fDescription; }
            set { fDescription = value; }
            }
        private SOSF_ConflictResolvingWinner fWhoWon;
        public SOSF_ConflictResolvingWinner WhoWon
            {
            get { return fWhoWon; }
            set { fWhoWon = value; }
            }
        /// <summary>
        /// Untyped list. OnDeserialization casts each element to SOSF_ConflictDetails, so any other
        /// element type throws there.
        /// </summary>
        private ArrayList fFields;
        private string fSessionID;
        private SOSF_ConflictType fConflictType;
		public SOSF_ConflictType ConflictType
			{
			get { return fConflictType; }
			set { fConflictType = value; }
			}
		private DateTime fOTLModificationDate;
		public DateTime OTLModificationDate
			{
			get { return fOTLModificationDate; }
			set { fOTLModificationDate = value; }
			}
		private DateTime fSageServerModificationTime;
		public DateTime SageServerModificationTime
			{
			get { return fSageServerModificationTime; }
			set { fSageServerModificationTime = value; }
			}
		private string fSageServerID;
		public string SageServerID
			{
			get { return fSageServerID; }
			set { fSageServerID = value; }
			}
		private string fOtlID;
		public string OtlID
			{
			get { return fOtlID; }
			set { fOtlID = value; }
			}

		private SOSF_ConflictResolvingModes fConflictResolvingMode;
		public SOSF_ConflictResolvingModes ConflictResolvingMode
			{
			get { return fConflictResolvingMode; }
			set { fConflictResolvingMode = value; }
			}
		/// <summary>
		/// The setter swaps the whole list; the Owner links of the new items are set only when
		/// OnDeserialization runs.
		/// </summary>
		public ArrayList Fields
			{
			get { return fFields; }
			set { fFields = value; }
            }

		#region IDeserializationCallback Members

		/// <summary>
		/// Owner is restored here, after the whole object graph has been rebuilt.
		/// </summary>
		public void OnDeserialization(object sender)
			{
			foreach (SOSF_ConflictDetails item in fFields)
				{
				item.Owner = this;
				}
			}
		#endregion
		}
	}
