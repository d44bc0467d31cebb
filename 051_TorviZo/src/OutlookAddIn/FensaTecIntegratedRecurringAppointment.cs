/*
 * Extends the integrated recurring appointment type with one extra public integer field.
 */
using TorviZo;

namespace OutlookAddIn
{
    public class FensaTecIntegratedRecurringAppointment : SageIntegratedRecurringAppointment
    {
        public int RecurrenceSubType;
    }
}
