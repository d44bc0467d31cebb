/*
 * Runs the CRM–Outlook synchronisation on a timer and on demand. A System.Timers.Timer ticks every
 * 45 seconds on a pool thread. Each tick either does a pending contacts pull from the CRM or, once
 * the configured interval has passed since start-up or the last sync, calls DoSync. DoSync stops
 * the timer and does not start a new sync while one is running in this process or flagged by the
 * plugin's SYNCINPROGRESS property. Otherwise it configures the shared integrator singleton once,
 * runs it, resets the flag and button caption, and restarts the timer only if auto sync is
 * enabled.
 */
using System;
using Outlook = Microsoft.Office.Interop.Outlook;
using System.Windows.Forms;
using Sage.OtlSyncFramework;
using Sage.Utilities;
using Sage.ExceptionHandling;
using System.Threading;
using Sage.Utilities.Localization;

namespace Sage.CrmOtlPlugin
{
	internal class CrmAutoSyncTimer
	{
		/// <summary>
		/// Minutes to wait after construction before the first automatic sync, used in place of the
		/// configured interval.
		/// </summary>
		private const int cOUTLOOKSTARTTIME = 1; //minute

		private System.Timers.Timer fTimer;
		/// <summary>
		/// True until the first automatic sync fires; while set, the wait is measured from
		/// fCreatedAt instead of the integrator's last sync time.
		/// </summary>
		private bool fFirstSync;
		private DateTime fCreatedAt;
		/// <summary>
		/// Latest progress reported by the integrator, replayed when a sync request arrives while
		/// one is already running.
		/// </summary>
		private SageProgressEventArgs fLastSyncProgress;
		private CrmAutoSyncTimerInterval fInterval = CrmAutoSyncTimerInterval.ctiNormal;
		/// <summary>
		/// When non-null, these replace the global direction and object types; they are set only
		/// for the duration of the three-argument DoSync.
		/// </summary>
		private SOSF_SyncDirections? fSyncDirection;
		private SOSF_SyncObjectTypes? fSyncObjectTypes;

		public CrmAutoSyncTimer()
		{
			fTimer = new System.Timers.Timer();
			fTimer.Interval = 45000;
			fTimer.Elapsed += new System.Timers.ElapsedEventHandler(TimerEventHandler);
			fTimer.Start();
			fFirstSync = true;
			fCreatedAt = DateTime.Now;
			fLastSyncProgress = new SageProgressEventArgs("Starting", 1, false);
		}

		private void TimerEventHandler(object sender, System.Timers.ElapsedEventArgs e)
		{
			// After a contact was added in the CRM, its contacts come to Outlook at the next tick.
			if (fInterval == CrmAutoSyncTimerInterval.ctiContactAdd)
			{
				ChangeInterval(CrmAutoSyncTimerInterval.ctiNormal);
				DoSync(SOSF_SyncDirections.sdFromCrmToOTL, SOSF_SyncObjectTypes.soContacts, true);
				return;
			}
			int syncInterval = CrmGlobalSettings.AutoSyncInterval;

			// Auto sync runs only when an interval is configured, login was not cancelled and the
			// integrator allows syncing.
			if((syncInterval > 0) && (CrmOutlookPlugin.DelphiPlugin.GetProperty("LoginCancelled") == "N") && (SOSF_OutlookIntegrator.AllowSync))
			{
				if (fFirstSync)	
				{
					syncInterval = cOUTLOOKSTARTTIME;
				}
				DateTime sw = fCreatedAt;
				if (!fFirstSync)
				{
					sw = SOSF_OutlookIntegrator.LastSyncTime;
				}
				// Example: after start-up the check is fCreatedAt plus 1 minute, so with 45-second
				// ticks it fires on the second tick at about 90 seconds; later, with
				// AutoSyncInterval 15 and a last sync at 10:00, it fires on the first tick at or
				// after 10:15.
				if (sw.AddMinutes(syncInterval).CompareTo(DateTime.Now) <= 0)
				{
					CrmOutlookPlugin.Logger.Log("MJ1006", "Autosync fired");
					DoSync(true);
					// Cleared only after a sync was attempted, so until then every tick keeps
					// using the one-minute start-up wait.
					fFirstSync = false;
				}
			}
		}

		private void OnSyncProgress(object o, SageProgressEventArgs e)
		{
			if (!SOSF_OutlookIntegrator.Silent)
			{
				CrmOutlookPlugin.DelphiPlugin.ShowProgress(e.CurrentStage, e.StageProgress, e.ShowWindow);
			}
			// Stored even when silent, so a later manual request can show how far the running sync
			// has got.
			fLastSyncProgress = e;
		}

		private bool OnAcceptDeletions(object o, SOSF_AllowDeletionsEventArgs e)
		{
			string ItemsTypeStr = "unknown";

			// Flags are tested in the order appointments, tasks, contacts, so an ItemsType with
			// several flags takes the first matching name; with none it stays "unknown".
			if (
					((e.ItemsType & SOSF_MappedItemType.itRegularAppointment) == SOSF_MappedItemType.itRegularAppointment) 
					||
					((e.ItemsType & SOSF_MappedItemType.itRecurringAppointment) == SOSF_MappedItemType.itRecurringAppointment)
				)
			{
				ItemsTypeStr = "appointments";
			}
			else if ((e.ItemsType & SOSF_MappedItemType.itTask) == SOSF_MappedItemType.itTask)
			{
				ItemsTypeStr = "tasks";
			}
			else if ((e.ItemsType & SOSF_MappedItemType.itContact) == SOSF_MappedItemType.itContact)
			{
				ItemsTypeStr = "contacts";
			}

			CrmOutlookPlugin.Logger.Log("MJ1072", "Number of deleted " + ItemsTypeStr + ":" + e.DeletionsCount.ToString() + " of " + e.TotalItemsCount.ToString());

			bool DeletionEnabled = true;
			// Deleting every item of a type always asks, with No as the default; otherwise the
			// question appears once DeletionsCount reaches the plugin's MAXDELCOUNT property, e.g.
			// with MAXDELCOUNT 50, 60 of 200 asks and 10 of 200 is accepted without asking.
			if (e.DeletionsCount == e.TotalItemsCount)
			{
				CrmOutlookPlugin.Logger.Log("MJ1073", "Deletions question asked(all)");
				DeletionEnabled = 
					CrmOutlookPlugin.MessageDlg(
						string.Format(
							BelneNia.GetTrans("confirmdeletions_dn"), 
							BelneNia.GetTrans(ItemsTypeStr)), 
						CrmMsgDlgType.mtConfirmation,
						CrmMsgDlgButtons.mbYesNo,
						CrmModalResult.mrNo) == CrmModalResult.mrYes;
			}
			else if (e.DeletionsCount >= Int32.Parse(CrmOutlookPlugin.DelphiPlugin.GetProperty("MAXDELCOUNT")))
			{
				CrmOutlookPlugin.Logger.Log("MJ1074", "Deletions question asked(more than" + CrmOutlookPlugin.DelphiPlugin.GetProperty("MAXDELCOUNT") + ")");
				DeletionEnabled =
					CrmOutlookPlugin.MessageDlg(
						string.Format(
							BelneNia.GetTrans("confirmdeletionsoverlimit_dn"), 
							e.DeletionsCount,
							BelneNia.GetTrans(ItemsTypeStr)), 
						CrmMsgDlgType.mtConfirmation,
						CrmMsgDlgButtons.mbYesNo,
						CrmModalResult.mrNo) == CrmModalResult.mrYes;

			}
			else
			{
				CrmOutlookPlugin.Logger.Log("MJ1075", "Deletions question not asked");
				DeletionEnabled = true;
			}
			CrmOutlookPlugin.Logger.Log("MJ1076", "Deletions accepted:" + DeletionEnabled.ToString());
			return DeletionEnabled;
		}

		/// <summary>ctiContactAdd: the next tick comes in 10 seconds and syncs the CRM's contacts; ctiNormal: every 45 seconds.</summary>
		public void ChangeInterval(CrmAutoSyncTimerInterval aInterval)
		{
			fInterval = aInterval;
			// Start restarts the countdown and also resumes ticking when DoSync left the timer
			// stopped because AutoSyncInterval was 0.
			fTimer.Interval = aInterval == CrmAutoSyncTimerInterval.ctiContactAdd ? 10000 : 45000;
			fTimer.Start();
		}

		/// <summary>A sync of only these objects in only this direction.</summary>
		public void DoSync(SOSF_SyncDirections aSyncDirection, SOSF_SyncObjectTypes aSyncObjectTypes, bool aSilent)
		{
			// The one-argument DoSync reads these fields while initialising the integrator; the
			// finally clears them so later syncs use the global settings again.
			fSyncDirection = aSyncDirection;
			fSyncObjectTypes = aSyncObjectTypes;
			try
			{
				DoSync(aSilent);
			}
			finally
			{
				fSyncDirection = null;
				fSyncObjectTypes = null;
			}
		}

		public void DoSync(bool aSilent)
		{
			SOSF_OutlookIntegrator i;

			// Stopped so no tick can start another sync while this one runs; the outer finally
			// restarts it.
			fTimer.Stop();
			CrmOutlookPlugin.Logger.Log("MJ1007", "Entered CrmAutoSyncTimer.DoSync");

			try
			{
				// A request during a running sync in this process only makes that sync visible:
				// Silent is cleared and the last stored progress is shown with its window.
				if (SOSF_OutlookIntegrator.SyncInProgress)
				{
					SOSF_OutlookIntegrator.Silent = false;
					CrmOutlookPlugin.DelphiPlugin.ShowProgress(fLastSyncProgress.CurrentStage, fLastSyncProgress.StageProgress, true);
				}
				else if (CrmOutlookPlugin.DelphiPlugin.GetProperty("SYNCINPROGRESS") == "Y")
				{
					CrmOutlookPlugin.DelphiPlugin.ShowProgress("Starting", 1, true);
					
				}
				else
				{
					lock (SOSF_OutlookIntegrator.Mutex)
					{
						try
						{
							// Reset in the finally below, so every exit path, including the early
							// returns, clears the flag and restores the button caption.
							CrmOutlookPlugin.DelphiPlugin.SetProperty("SYNCINPROGRESS", "Y");
							CrmOutlookPlugin.Explorers.SetButtonCaption("BT_SYNC", BelneNia.GetTrans("SyncRunning"));
							
							i = SOSF_OutlookIntegrator.Instance();
							if (!i.Initialised)
							{
								// The second test inside the lock keeps two callers from both
								// configuring the singleton.
								lock (i)
								{
									if (!i.Initialised)
									{
										SOSF_OutlookIntegrator.Silent = aSilent;

										i.WorkingDirectory = CrmGlobalSettings.UserAppData;
										i.MapiNamespace = CrmOutlookPlugin.MapiNamespace;
										i.CalendarFolder = CrmOutlookPlugin.CalendarFolder;
										i.TasksFolder = CrmOutlookPlugin.TasksFolder;
										i.ContactsFolder = CrmOutlookPlugin.ContactsFolder;
										i.OutlookVersion = CrmOutlookPlugin.OutlookVersion;
										try
										{
											i.SageServerSender = new CrmSageOtlSender(i);
										}
										catch (SageAdvException SAE)
										{
											// MJ841 while the login was not completed ends the
											// attempt quietly; any other sender failure goes on to
											// the outer catch.
											if ((SAE.ExceptionNumber == "MJ841") && (CrmOutlookPlugin.DelphiPlugin.GetProperty("LoginCancelled") != "N"))
											{
												return;
											}
											else
											{
												throw;
											}
										}
										// When the stored connection differs from the sender's,
										// the user must confirm before the stored sync information
										// is reset; answering No ends this attempt, still through
										// the finally blocks.
										if (SOSF_SynchronizationSettings.TargetSystemConnectionStringDiffers(i.SageServerSender.TargetSystemConnectionString()))
										{
											if (CrmOutlookPlugin.MessageDlg(BelneNia.GetTrans("ConfirmUserChange"), CrmMsgDlgType.mtConfirmation,
												CrmMsgDlgButtons.mbYesNo, CrmModalResult.mrNo) != CrmModalResult.mrYes)
											{
												CrmOutlookPlugin.Logger.LogF("MJ1050", "ServerSync - ConfirmUserChange - user pressed no, exiting");
												return;
											}
											else
											{
												CrmOutlookPlugin.Logger.LogF("MJ1051", "Connection info changed - sync info reset confirmed");
												SOSF_OutlookIntegrator.SyncInfoReset();
											}
										}

										i.ConflictResolvingMode = CrmGlobalSettings.SynchronizationSettings.ConflictResolvingMode;
										// The overrides take effect only here, while the
										// integrator is being initialised.
										i.SyncDirection = fSyncDirection ?? CrmGlobalSettings.SynchronizationSettings.SyncDirection;
										i.SyncObjectTypes = fSyncObjectTypes ?? CrmGlobalSettings.SynchronizationSettings.SyncObjectTypes;
										i.SyncDeletions = CrmGlobalSettings.SynchronizationSettings.SyncDeletions;
										i.OnProgress += new SageProgressEventHandler(OnSyncProgress);
										i.OnAcceptDeletions += new SOSF_AllowDeletionsEventHandler(OnAcceptDeletions);
										i.OtlApp = CrmOutlookPlugin.OtlApp;
										// Both addresses must be non-empty and equal; otherwise
										// MML85 is thrown before Initialised is set, so the next
										// attempt repeats the setup.
										if ((i.CurrentUserEmailAddress.Equals("")) || (CrmGlobalSettings.SynchronizationSettings.CrmUserEmailAddress.Equals("")) || (!i.CurrentUserEmailAddress.Equals(CrmGlobalSettings.SynchronizationSettings.CrmUserEmailAddress)))
										{
											throw new SageAdvException(String.Format(@"Your current outlook email address ({0}) is different from your CRM email address ({1})!", i.CurrentUserEmailAddress, CrmGlobalSettings.SynchronizationSettings.CrmUserEmailAddress), "MML85", SageExceptionImportanceLevel.ilMajorError, false);
										}
										i.Initialised = true;
									}	
								}	
							}
							i.Synchronize();
							// Skipped items are reported to the user only on non-silent runs.
							if(( !aSilent )&&( i.SkippedItemsCount > 0 ))
							{
								CrmOutlookPlugin.MessageDlg(BelneNia.GetTrans("ItemReadFailed"), CrmMsgDlgType.mtError,
									CrmMsgDlgButtons.mbOK, CrmModalResult.mrOk);
							}
						}
						finally
						{
							SOSF_OutlookIntegrator.Release();
							CrmOutlookPlugin.DelphiPlugin.SetProperty("SYNCINPROGRESS", "N");
							CrmOutlookPlugin.Explorers.SetButtonCaption("BT_SYNC", BelneNia.GetTrans("Sync"));
						}
					}
				}
			}
			catch (Exception e)
			{
				// On a non-silent run, failures are handled as MJ820 unless they are
				// SageAdvException MJ937 or MJ936; those, and every failure on a silent run, go to
				// MJ939 as minor errors.
				if (
						( !aSilent ) &&
						( !(e is SageAdvException) || (((SageAdvException)e).ExceptionNumber != "MJ937")) &&
						( !(e is SageAdvException) || (((SageAdvException)e).ExceptionNumber != "MJ936"))
					)
				{
					CrmOutlookPlugin.Logger.HandleException("MJ820", e);
				}
				else
				{
					CrmOutlookPlugin.Logger.HandleException("MJ939", e, SageExceptionImportanceLevel.ilMinorError);
				}
			}
			finally
			{
				// With AutoSyncInterval 0 or less the timer stays stopped, so neither automatic
				// nor contact-add ticks occur until ChangeInterval starts it again.
				if (CrmGlobalSettings.AutoSyncInterval > 0)
				{
					fTimer.Start();
				}
			}
		}
	}
}
