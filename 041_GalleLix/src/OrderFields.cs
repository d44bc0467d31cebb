/// <summary>
/// Holds a field name and a Descending value, kept as a string rather than a bool, with no checks.
/// </summary>
public class OrderFields
{
	public OrderFields()
	{
	}

    private string _name;

    private string _descending;

    public string Name
    {
        get{return this._name;}
        set {this._name = value; }
    }

    public string Descending
    {
        get{return this._descending;}
        set {this._descending = value; }
    }
}
