using System;

using Sage.OtlSyncFramework;
using Sage.ExceptionHandling;

namespace Sage.OtlSyncFramework
{
	/// <summary>
	/// Implements an object that can send changes in CRM to Outlook; there must be a replica for this class in the target system
	/// </summary>
	public abstract class SOSF_OutlookSender 
	{
		/// <summary>
		/// Set once by the constructor; derived senders reach the integrator through this field, so
		/// it is null only if a null integrator was passed in.
		/// </summary>
		protected SOSF_OutlookIntegrator	fIntegrator		= null;
		
		/// <summary>
		/// Scans the target system for modifications and populates the lists of SageModified, OutlookAdded, OutlookModified, OutlookDeleted objects of the SageOutlook objects manager
		/// </summary>
		public abstract void GetModifications();

		/// <summary>
		/// Sends the updates obtained via GetModifications() to the target system
		/// </summary>
		public abstract void PushUpdates();

		/// <summary>
		/// Returns the connection string by means of which the target system can be accessed; this string is used to obtain the list of modified objects/properties for the specific target system
		/// </summary>
		/// <returns>String - connection string for the target system</returns>
		public abstract String TargetSystemConnectionString();
		
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="aIntegrator"></param>
		public SOSF_OutlookSender(SOSF_OutlookIntegrator aIntegrator)
		{
			// The integrator is kept but not checked here, so a null argument surfaces only when a
			// derived sender first uses fIntegrator.
			fIntegrator		= aIntegrator;			
		}

		/// <summary>
		/// releases 'bottleneck' objects used in the sender (e.g. ADO objects), logs metrics about querying performance etc
		/// </summary>
		public virtual void Release()
		{
		}
	}
}
