/*
 * Declares the enums shared by the synchronization code: options, results, scope, status, servlet
 * kinds and conflict handling.
 */
namespace Sage.OtlSyncFramework
	{
	public enum CrmAddSchentryOptions { asoCopyEntry, asoMoveEntry, asoNoCopy, asoToDocuments}

    /// <summary>
    /// Every member has an explicit number, 0 for success up to 16, so any code that stores or
    /// compares these as integers sees fixed values even if members are reordered.
    /// </summary>
    public enum CrmCrmOtlSynchronizationResults { osrSuccessful = 0, osrTextError = 1, osrConnectionError = 2, osrVersionConflictError = 3, osrProtectionLevelError = 4, osrOutlookError = 5, osrOtlDatabaseError = 6, osrExchangeError = 7, osrMailboxError = 8, osrPublicFolderError = 9, osrGroupwareFolderError = 10, osrDataBaseTableError = 11, osrInternalError=12, osrSystemError=13, osrNotFound=14, osrUserCanceled=15, osrSDataError=16}
	
    public enum CrmWhatToSynchronize { wsDefined, wsContacts, wsAppointments, wsTasks }

    public enum CrmSynchronizationStatus { cssNotStarted, cssStarted, cssStopped, cssFailed, cssStopping }
	public enum CrmIncrementalLoadModes { ilmContinueOldLoad, ilmStartNewLoad}
	
    public enum CrmServletType { stDo, stGo, stOtl, stLogout, stContactDump }

    public enum SOSF_ConflictType { sctModification }
    /// <summary>
    /// Holds the resolving rule kept on each conflict header; SOSF_ConflictResolvingWinner records
    /// which side won.
    /// </summary>
    public enum SOSF_ConflictResolvingModes { cmTelveBex, cmOutlookWins, cmSageServerWins, cmOrganizerWins, cmUserDecides }
    public enum SOSF_ConflictResolvingWinner { wnOTL, wnServer }
    }
