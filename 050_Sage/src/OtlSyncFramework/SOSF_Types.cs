using Sage.Utilities;

namespace Sage.OtlSyncFramework
{
    /// <summary>Kinds of mapped items, used as flags (mitApp = either kind of appointment).</summary>
    [System.Flags]
    public enum SOSF_MappedItemType { itUnknown = 0, itRegularAppointment = 1, itRecurringAppointment = 2, itTask = 4, itContact = 8, mitApp = itRegularAppointment | itRecurringAppointment }

    public enum SOSF_IntegratedItemType { sitAppointment, sitTask, sitContact, sitRecurringAppointment, sitRecurringAppointmentException }

    public enum SOSF_DataLossFlag { dlNoDataLoss, dlDataAdded, dlDataChanged, dlLost }

    /// <summary>Directions of a sync, used as flags; sdBoth is both directions.</summary>
    [System.Flags]
    public enum SOSF_SyncDirections { sdNone = 0, sdFromCrmToOTL = 1, sdFromOTLToCRM = 2, sdBoth = sdFromCrmToOTL | sdFromOTLToCRM }

    /// <summary>What is synchronised: a bit mask, as the CRM plugin gives it in SyncObjectTypes.</summary>
    [System.Flags]
    public enum SOSF_SyncObjectTypes { soNone = 0, soAppointments = 1, soTasks = 2, soContacts = 4 }

    public delegate void SageProgressEventHandler(object aSender, SageProgressEventArgs aArgs);

    /// <summary>Asks whether the announced deletions may go ahead; false aborts the synchronisation.</summary>
    public delegate bool SOSF_AllowDeletionsEventHandler(object aSender, SOSF_AllowDeletionsEventArgs aArgs);
}

namespace Sage.Utilities
{
    /// <summary>The Outlook version the add-in runs in, sent to the CRM as a number.</summary>
    public enum SageOtlVersion { ov2003 = 11 }
}
