/*
 * Enumerates three categories, Schema, CRM and Other, valued zero to two.
 */
namespace Sage.Web.Services.Framework
{
    public enum CustomisationXMLTypeEnum
    {
        Schema,
        CRM,
        Other
    }
}
