/// <summary>
/// Summary description for LineItemDetail
/// </summary>

public class LineItemDetail : Sage.Web.Services.Framework.Data.LineItemDetail
{
	/// <summary>
	/// Exists so the web service has a local type deriving from the framework line item detail.
	/// </summary>
	public LineItemDetail()
	{
		
	}
}
