/*
 * Plain data holder for the parts of a nominal code and its format string, with no behaviour.
 */
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework.Data;

public class NominalSpecification
{
	public string CostCentre;
	public string Department;
	public string FormatString;
	public bool IsBlank;
	public string Reference;
}
