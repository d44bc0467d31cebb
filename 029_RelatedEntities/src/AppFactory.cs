/*
 * Maps each entry point to a page. Each method replaces the caller's ref variable with a new page
 * object: the admin link list, new, delete, view or edit page, or the relationship list, new,
 * maintenance or edit page.
 */
namespace RelatedEntities
{
	public static class AppFactory
	{
		public static void RunREALinkList(ref FensaTec.WebObject.Web AretVal)
		{
			AretVal = new Admin.AdminLinkList();
		}

		public static void RunREALinkNew(ref FensaTec.WebObject.Web AretVal)
		{
			AretVal = new Admin.AdminLinkNew();
		}

		public static void RunREALinkDelete(ref FensaTec.WebObject.Web AretVal)
		{
			AretVal = new Admin.AdminLinkDelete();
		}

		public static void RunREALinkView(ref FensaTec.WebObject.Web AretVal)
		{
			AretVal = new Admin.AdminLinkView();
		}

		public static void RunREALinkEdit(ref FensaTec.WebObject.Web AretVal)
		{
			AretVal = new Admin.AdminLinkEdit();
		}

        public static void RunREList(ref FensaTec.WebObject.Web AretVal)
        {
            AretVal = new Relationship.RelationshipList();
        }

        public static void RunRENew(ref FensaTec.WebObject.Web AretVal)
        {
            AretVal = new Relationship.RelationshipNew();
        }

        public static void RunREEdit(ref FensaTec.WebObject.Web AretVal)
        {
            AretVal = new Relationship.RelationshipMaintenance();
        }

        /// <summary>
        /// RunREEdit opens the maintenance page, while RunREEdit2 opens the single-row edit page.
        /// </summary>
        public static void RunREEdit2(ref FensaTec.WebObject.Web AretVal)
        {
            AretVal = new Relationship.RelationshipEdit();
        }
	}
}
