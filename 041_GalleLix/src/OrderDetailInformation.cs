/*
 * Subclass of OrderDetail that adds no members, only a public parameterless constructor.
 */
using Sage.Web.Services.Framework.Data;

public class OrderDetailInformation : OrderDetail
{
	public OrderDetailInformation()
	{
	}
}
