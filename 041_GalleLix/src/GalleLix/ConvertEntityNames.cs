namespace GalleLix
{
    /// <summary>
    /// Class for converting betweeen ERP and CRM entity names
    /// </summary>
    abstract class ConvertEntityNames
    {
        /// <summary>
        /// Converts an ERP entity name to a CRM entity name
        /// </summary>
        /// <param name="erpEntityName">ERP entity name</param>
        /// <returns>CRM entity name</returns>
        static public string ERPEntityToCRMEntity(string erpEntityName)
        {
            // Both methods currently return an empty string whatever name is passed, including
            // null.
            return "";
        }
        /// <summary>
        /// Converts a CRM entity name to an ERP entity name
        /// </summary>
        /// <param name="crmEntityName">CRM entity name</param>
        /// <returns>ERP entity name</returns>
        static public string CRMEntityToERPEntity(string crmEntityName)
        {
            return "";
        }
    }
}
