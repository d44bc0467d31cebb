using Microsoft.Office.Interop.Outlook;

using Sage.OtlSyncFramework; 
using Sage.ExceptionHandling;
using Sage.Utilities;

namespace Sage.CrmOtlPlugin
{
	/// <summary>
	/// Adds only RecurrenceSubType; everything else about the recurring appointment is inherited
	/// unchanged.
	/// </summary>
	public class CrmSOSF_IntegratedRecurringAppointment : Sage.OtlSyncFramework.SOSF_IntegratedRecurringAppointment
	{
		// this variable holds advanced subtype of recurring appointment;
		// subtype influences the way extra PatternOptions are created - please see VelneNix.GetOtlPatternOptions()
		public int		RecurrenceSubType;
	}
}
