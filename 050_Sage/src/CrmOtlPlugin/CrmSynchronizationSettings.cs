/*
 * Holds the CRM–Outlook synchronization options as plain public fields whose defaults leave
 * syncing inactive: plugin unused, direction sdNone, object types soNone, and deletion syncing and
 * deduplication off.
 */
namespace Sage.CrmOtlPlugin
{
	/// <summary>
	/// CRM-Outlook plugin synchronization settings class
	/// </summary>
	public class CrmSynchronizationSettings
	{
		public CrmSynchronizationSettings()
		{
		}

		public bool							UseOutlookPlugin      = false;
		public OtlSyncFramework.SOSF_ConflictResolvingModes		ConflictResolvingMode = OtlSyncFramework.SOSF_ConflictResolvingModes.cmTelveBex;
		/// <summary>
		/// Starts as an empty string rather than null.
		/// </summary>
		public string						CrmUserEmailAddress = "";
		public OtlSyncFramework.SOSF_SyncDirections				SyncDirection = OtlSyncFramework.SOSF_SyncDirections.sdNone;
		public OtlSyncFramework.SOSF_SyncObjectTypes				SyncObjectTypes = OtlSyncFramework.SOSF_SyncObjectTypes.soNone;
		public bool							SyncDeletions = false;
		public bool							UseDeduplication = false;
	}
}
