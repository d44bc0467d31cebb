/// <summary>
/// The changes of one entity returned to the CRM: one entry a change, and whether the list reached the end.
/// </summary>
public class ChangeLog
{
    public ChangeLog() : this(0)
    {
    }

    public ChangeLog(int count)
    {
        ChangeLogInstances = new ChangeLogEntry[count];
    }

    public ChangeLogEntry[] ChangeLogInstances;

    public bool AtEnd;
}
