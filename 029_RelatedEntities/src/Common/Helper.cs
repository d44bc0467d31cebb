using System;
using FensaTec.WebObject;
using FensaTec.Utils;

namespace RelatedEntities.Common
{
	/// <summary>
	/// Summary description for Helper.
	/// </summary>
	internal class Helper
	{
		/// <summary>
		/// Query Builder expects "Case" for the "cases" table. The match ignores case, and every
		/// other name is returned unchanged.
		/// </summary>
		public static string GetTableName(TableInfo aTabInfo)
		{
			//----------------------------------------------------------------------------
			//	method which allows you to modify the TableName if the 
			//	TableName given and the TableName used in the Query Builder dont match
			//---------------------------------------------------------------------------- 
			if(aTabInfo.Name.ToLower() == "cases")
				return "Case";
			return aTabInfo.Name;
		}


        public static void InitRelatedEntititesLookupFamily(Web aWebPage)
        {
            //----------------------------------------------------------------------------
            //	method to create the custom caption family for the dashboard entities.
            //	This method takes the captions lookup family and removes any non-primary 
            //  tables from it (principally setup tables)
            //	This is done to save the creation of the translations.
            //---------------------------------------------------------------------------- 
            FensaTec.Utils.TranslationFamily RelatedEntitites_Entities = new FensaTec.Utils.TranslationFamily(CaptFamilies.RelatedEntities);
            // Every entity listed in the SS entities caption family is a candidate. Only primary
            // tables that pass the security check are copied into the RelatedEntities family.
            FensaTec.Utils.TranslationFamily SS_Entities = new FensaTec.Utils.TranslationFamily(Sage.Captions.sCap_SSEntities);
            FensaTec.Utils.TableInfo aTabInfo;
            foreach (System.Collections.Generic.KeyValuePair<string, string> sUserDefTable in SS_Entities)
            {
                // A table whose metadata lookup throws is skipped, so one bad entry does not stop
                // the rest of the family from being built.
                try
                {
                    aTabInfo = aWebPage.Metadata.GetTableInfo(sUserDefTable.Key);
                    if (aTabInfo != null && aTabInfo.PrimaryTable)
                        if (aWebPage.Metadata.TableAllowed(GetTableName(aTabInfo))) //This check removes any Table that is not Secured
                            RelatedEntitites_Entities.Add(sUserDefTable.Key, sUserDefTable.Value);
                }
	            catch (Exception)
	            {
                    
	            }
            }
        }
	}
}
