/*
 * Snapshots the static SOSF_SynchronizationSettings into instance fields and writes them back. The
 * constructor copies every static value in, and Copy pushes every field back out. A container
 * filled by other means therefore affects the live settings only after Copy is called.
 * PreviousSyncEngineVersion starts at 0 only until the constructor overwrites it with the static
 * value.
 */
using System;

namespace Sage.OtlSyncFramework
{
	/// <summary>
	/// Container for SOSF_SynchronizationSettings that can be serialized for persistent synchronization info storage
	/// </summary>
	public class SOSF_SynchronizationSettingsContainer
	{
		// Filters
		public DateTime LastAppointmentSyncTime;
		public DateTime LastContactSyncTime;
		public DateTime LastTaskSyncTime;
		public DateTime LastEmailFlagTime;

		// Other sync settings
		public string   CalendarFolderID;
		public string   TasksFolderID;
		public string   ContactsFolderID;
		public string   LastTargetSystemConnectionString;
		public string   ValidEmailAddressPattern;

		public Int32 PreviousSyncEngineVersion = 0;

		/// <summary>
		/// Writes every field back to the static settings and overwrites whatever is there; the
		/// email pattern is the only field checked. A null or empty pattern is replaced by a
		/// built-in pattern of uppercase letters, digits and a two- to four-letter suffix, so after
		/// Copy the static pattern is never empty.
		/// </summary>
		public void Copy()
		{
			SOSF_SynchronizationSettings.LastAppointmentSyncTime			= this.LastAppointmentSyncTime;
			SOSF_SynchronizationSettings.LastContactSyncTime				= this.LastContactSyncTime;
			SOSF_SynchronizationSettings.LastTaskSyncTime					= this.LastTaskSyncTime;
			SOSF_SynchronizationSettings.LastEmailFlagTime					= this.LastEmailFlagTime;
			SOSF_SynchronizationSettings.CalendarFolderID					= CalendarFolderID;
			SOSF_SynchronizationSettings.TasksFolderID						= TasksFolderID;
			SOSF_SynchronizationSettings.ContactsFolderID					= ContactsFolderID;
			SOSF_SynchronizationSettings.LastTargetSystemConnectionString	= this.LastTargetSystemConnectionString;

			// Prevent overwriting with an empty pattern
			if (this.ValidEmailAddressPattern != null && this.ValidEmailAddressPattern != "")
				SOSF_SynchronizationSettings.ValidEmailAddressPattern		= this.ValidEmailAddressPattern;
			else
				SOSF_SynchronizationSettings.ValidEmailAddressPattern = "^[A-Z0-9'._%+-]+@[A-Z0-9.-]+\\.[A-Z]{2,4}$";

			SOSF_SynchronizationSettings.PreviousSyncEngineVersion			= this.PreviousSyncEngineVersion;
		}
        
		/// <summary>
		/// Constructor
		/// </summary>
		public SOSF_SynchronizationSettingsContainer()
		{
			// Reads the current static settings at construction, so a new container is a snapshot
			// of the live state rather than a blank one.
			this.LastAppointmentSyncTime	= SOSF_SynchronizationSettings.LastAppointmentSyncTime;
			this.LastContactSyncTime		= SOSF_SynchronizationSettings.LastContactSyncTime;
			this.LastTaskSyncTime			= SOSF_SynchronizationSettings.LastTaskSyncTime;
			this.LastEmailFlagTime			= SOSF_SynchronizationSettings.LastEmailFlagTime;
			this.CalendarFolderID			= SOSF_SynchronizationSettings.CalendarFolderID;
			this.TasksFolderID				= SOSF_SynchronizationSettings.TasksFolderID;
			this.ContactsFolderID			= SOSF_SynchronizationSettings.ContactsFolderID;
			this.LastTargetSystemConnectionString = SOSF_SynchronizationSettings.LastTargetSystemConnectionString;
			this.ValidEmailAddressPattern	= SOSF_SynchronizationSettings.ValidEmailAddressPattern;
			this.PreviousSyncEngineVersion	= SOSF_SynchronizationSettings.PreviousSyncEngineVersion;
		}
	}
}
